' Validation helpers and XML generation for a partial import class that handles earlier-year
' update rows. Message text varies with UseTaxYearEnd. Boolean helpers test payment flags, NI
' letter rows and start-date conditions, and read numbered properties by name through GetProp.
' GetID builds row labels for messages, and GenerateXML2013 feeds rows into builders, closing and
' reopening them to split output into batches.
Imports VELROLIXBase

Imports Misc = VELROLIXBase.Misc
Imports VELROLIXSubmitter

Partial Public Class cEYUImport
    Inherits _IImport
#Region "NIL Scon VALIDATIONS"

    ''' <summary>
    ''' Text for a missing SCON: from a tax year end of 2016 onward, the list of letters is longer
    ''' and the temporary-SCON advice is dropped.
    ''' </summary>
    Private ReadOnly Property ReqSCon() As String
        Get
            If UseTaxYearEnd >= 2016 Then
                Return ("There must be an entry in [SCON] if [NILetter] is one of 'D', 'E', 'I', 'K', 'L', 'N', 'O' or 'V'. If you do not know the relevant SCON you can find it on your Employer's Contracting-out Certificate or by contacting your Pension Scheme Provider.")
            Else
                Return ("There must be an entry in [SCON] if [NILETTER] is one of 'D', 'E', 'L', 'N', 'O'. Please check. If the SCON is not yet known please enter S2769999P - This will be valid on a temporary basis so please contact your pension scheme administrator to obtain the correct SCON.")
            End If
        End Get
    End Property
    Private ReadOnly Property InvalidScon() As String
        Get
            If UseTaxYearEnd >= 2016 Then
                Return ("The SCON must be valid against the Modulus 19 Check. Please check. If you do not know the relevant SCON you can find it on your Employer's Contracting-out Certificate or by contacting your Pension Scheme Provider.")
            Else
                Return ("The SCON must be valid against the Modulus 19 Check. Please check. If the SCON is not yet known please enter S2769999P - This will be valid on a temporary basis so please contact your pension scheme administrator to obtain the correct SCON.")
            End If
        End Get
    End Property
    ''' <summary>
    ''' Case-insensitive match against the temporary SCON that the pre-2016 messages offer.
    ''' </summary>
    Private Function NonAllowedSCON(ByVal fSCON As String) As Boolean
        Return UCase(fSCON) = "S2769999P"
    End Function

#End Region

    ''' <summary>
    ''' True only when every payment's non-individual flag reads as yes, and an empty Payts array
    ''' also gives True.
    ''' </summary>
    Private Function PToNI(ByVal R As EYURow) As Boolean
        Dim T As Boolean = True
        For i As Integer = 0 To R.Payts.Length - 1
            If YesNoVal(R.Payts(i).EtPaymentToANonIndividual) = False Then
                T = False
                Exit For
            End If
        Next
        Return T
    End Function
    ''' <summary>
    ''' True when letter row N is blank but one of its amount fields is filled. For example, N=2
    ''' reads EtNILnVNIletter2, then EtNILnVAtLEL2 and so on. A filled letter always gives False.
    ''' </summary>
    Private Function IsNILReqExc(ByVal P As PDETS, ByVal N As Long, ByVal Y As Long) As Boolean
        Dim T As Boolean = False
        If GetProp(P, "EtNILnVNIletter" & N) = "" Then
            Dim L() As String = {"EtNILnVAtLEL", "EtNILnVLELtoPT", "EtNILnVPTtoUAP", "EtNILnVUAPtoUEL", "EtNILnVTotalEmpNIC", "EtNILnVEmpeeContribns", "EtNILnVNICRefund"}
            For i As Integer = 0 To L.Length - 1
                If GetProp(P, L(i) & N) <> "" Then
                    T = True
                    Exit For
                End If
            Next
        End If
        Return T
    End Function
    ''' <summary>
    ''' Reads the property through late binding. Any exception, such as a name with no matching
    ''' property, yields an empty string, so an absent field counts as blank.
    ''' </summary>
    Private Function GetProp(ByVal P As PDETS, ByVal N As String) As String
        Try
            Return (CallByName(P, N, vbGet))
        Catch ex As Exception
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' True only when a start date is present, the seconded fields do not mark the employee as
    ''' seconded, and there is no occupational pension amount.
    ''' </summary>
    Public Function IsSDR(ByVal P As PDETS) As Boolean
        Dim T As Boolean = True
        If P.EtStrStartDate = "" Then
            T = False
        ElseIf Validation.IsSeconded(P.EtStrSecondedStayOver6Months, P.EtStrSecondedStayLessThan6Months, P.EtStrSecondedInOutUK) Then
            T = False
        ElseIf P.EtStrOccPensionAmount <> "" Then
            T = False
        Else
            T = True
        End If
        Return T
    End Function
    Public Function IsSDR2014(ByVal P As PDETS) As Boolean
        Dim T As Boolean = False
        If P.EtStrStartDate <> "" Then
            T = True
            If Validation.IsSeconded(P.EtStrSecondedStayOver6Months, P.EtStrSecondedStayLessThan6Months, P.EtStrSecondedInOutUK) Then
                T = False
            ElseIf P.EtStrOccPensionAmount <> "" Then
                T = False
            End If
        End If
        Return T
    End Function
    ''' <summary>
    ''' Returns the row index alone, or with SF set, appends the NINO and name. For example, Ri=5
    ''' with title Dr, Fore1 A, surname B and no NINO gives "5: Dr A B". Initials are used only when
    ''' both forenames are blank.
    ''' </summary>
    Public Function GetID(ByVal SF As Boolean, ByVal R As EYURow, ByVal Ri As Integer) As String
        Dim S As String = CStr(Ri)
        If SF Then
            Dim NINO As String = R.EDNINO
            Dim Name As String = R.EDTtl
            If (R.EDFore1 <> "") Or (R.EDFore2 <> "") Then
                If R.EDFore1 <> "" Then
                    Name = Name & Misc.IIf(Name <> "", " ", "") & R.EDFore1
                End If
                If R.EDFore2 <> "" Then
                    Name = Name & Misc.IIf(Name <> "", " ", "") & R.EDFore2
                End If
            ElseIf R.EDInitials <> "" Then
                Name = Name & Misc.IIf(Name <> "", " ", "") & R.EDInitials
            End If
            If R.EDSur <> "" Then
                Name = Name & Misc.IIf(Name <> "", " ", "") & R.EDSur
            End If
            Dim L As String = NINO
            If Name <> "" Then L = L & Misc.IIf(L <> "", "-", "") & Name
            If L <> "" Then S &= ": " & L
        End If
        Return S
    End Function
    Public Function GetID(ByVal SF As Boolean, ByVal R As EYURow, ByVal Ri As Integer, ByVal i As Integer) As String
        ' The 1-based payment suffix is added only when the row has more than one payment, so
        ' Ri=7, i=0 with two payments gives "7-1".
        Dim S As String = CStr(Ri) & Misc.IIf(R.Payts.Length > 1, "-" & i + 1, "")
        If SF Then
            Dim NINO As String = R.EDNINO
            Dim Name As String = R.EDTtl
            If (R.EDFore1 <> "") Or (R.EDFore2 <> "") Then
                If R.EDFore1 <> "" Then
                    Name = Name & Misc.IIf(Name <> "", " ", "") & R.EDFore1
                End If
                If R.EDFore2 <> "" Then
                    Name = Name & Misc.IIf(Name <> "", " ", "") & R.EDFore2
                End If
            ElseIf R.EDInitials <> "" Then
                Name = Name & Misc.IIf(Name <> "", " ", "") & R.EDInitials
            End If
            If R.EDSur <> "" Then
                Name = Name & Misc.IIf(Name <> "", " ", "") & R.EDSur
            End If
            Dim L As String = NINO
            If Name <> "" Then L = L & Misc.IIf(L <> "", "-", "") & Name
            If L <> "" Then S &= ": " & L
        End If
        Return S
    End Function
    ''' <summary>
    ''' Each blank letter is replaced by its slot digit, so blank slots never match each other. The
    ''' result is False when any two of slots 1 to 4 match: "A","","A","" becomes A,2,A,4 and fails.
    ''' </summary>
    Private Function ValidateNIL(ByVal P As PDETS) As Boolean
        Dim NL(4) As String, i As Integer
        For i = 1 To 4
            NL(i) = Misc.IIf(P.EtNILnVNIletter(i) <> "", P.EtNILnVNIletter(i), CStr(i) & "")
        Next
        Return Not (((NL(1) = NL(2)) OrElse (NL(1) = NL(3)) OrElse (NL(1) = NL(4))) Or (NL(2) = NL(3)) OrElse (NL(2) = NL(4)) OrElse (NL(3) = NL(4)))
    End Function
    ''' <summary>
    ''' A refund is allowed only with negative employee contributions, and with no refund the
    ''' contributions must be zero or more. Val of a blank is 0, so NR "10" with EC "-5" passes and
    ''' NR "10" with EC "5" fails.
    ''' </summary>
    Private Function ValidateNICRefund(ByVal EC As String, ByVal NR As String) As Boolean
        Dim T As Boolean = False
        If (NR = "") And (EC = "") Then
            T = True
        ElseIf (NR <> "") And (Val(EC) < 0) Then
            T = True
        ElseIf (NR = "") And (Val(EC) >= 0) Then
            T = True
        End If
        Return T
    End Function
    ''' <summary>
    ''' The check ignores case, and any value other than TRUE, YES, T, Y or 1, blank included, gives
    ''' False.
    ''' </summary>
    Private Function YesNoVal(ByRef S As String) As Boolean
        Dim R As String = UCase(S), T As Boolean = False
        If (R = "TRUE") OrElse (R = "YES") OrElse (R = "T") OrElse (R = "Y") OrElse (R = "1") Then T = True
        Return T
    End Function
    Private Function GenerateXML2013(ByRef RS() As EYURow, ByRef RC As Integer, ByRef PI As Integer, Optional ByRef FN() As String = Nothing) As String()
        ' RI is the batch size: every row goes to one builder unless SplitFiles switches to
        ' RecordsPerFile.
        Dim RI As Integer = RC
        Dim d As String() = Nothing
        If SplitFiles Then
            RI = RecordsPerFile
        End If
        Dim P As HmrcRtiXml.EarlierYearUpdateBuilder = OpenObj(PI)
        Dim SBMTRStats As New SubmitterStats(P.HMRCOfficeRef, P.HMRCOfficeNo)
        Dim E As Long = 0
        For i As Object = 0 To RC - 1
            AddEmployee(P, RS(i), E, SBMTRStats)
            ' A batch closes after every RI rows except the last row, which the final CloseFile
            ' covers. With RC=5 and 2 per file, batches of 2, 2 and 1 result, each with a fresh
            ' builder, stats and E.
            If (i < RC - 1) AndAlso (((i + 1) Mod RI) = 0) Then
                CloseFile(P, FN, d, UseTaxYearEnd >= 2014, E = 1, SBMTRStats)
                P = OpenObj(PI)
                SBMTRStats = New SubmitterStats(P.HMRCOfficeRef, P.HMRCOfficeNo)
                E = 0
            End If
        Next
        ' This call also runs when RC is 0 and closes the builder opened before the loop.
        CloseFile(P, FN, d, UseTaxYearEnd >= 2014, E = 1, SBMTRStats)
        P = Nothing
        Return (d)
    End Function
End Class
