' Turns imported FPS rows into HmrcRtiXml.cFPS documents and writes them to disk. It also checks
' fields, builds ID text for messages and moves the counters on PB and GenPB. Each of the three
' generators opens a document through OpenObj, passes rows to AddRecToFPS along with one
' SubmitterStats per file, and then hands the document to CloseFile, which finishes, saves and
' records it. When no fixed filename is given, CloseFile adds one slot per file to Ret, FN, SubRC
' and the Gen*, Stats and RecCount members, so one index finds all of a file's details. Row-based
' generation uses FPSRow arrays already in memory, while file-based generation re-reads delimited
' files and parses each line with GetRows2013.
Imports Microsoft.VisualBasic.FileIO

Partial Public Class cFPSImport
    Inherits VELROLIXBase._IImport


#Region "Properties"
#End Region
#Region "ProgressBar Routines"
#End Region
#Region "FPS Import Attributes"
#End Region
#Region "Out string Fields and Private properties"
#End Region
#Region "Delegates"
#End Region
#Region "Validation"
    ''' <summary>
    ''' Fails only when a director's tax week of appointment is given but the director's NIC field
    ''' is empty; every other combination, including both empty, passes.
    ''' </summary>
    Private Function ValidDirFlds(P As PDETS) As Boolean
        Dim ret As Boolean = True
        If P.EtNIliabDirectorsNIC = "" And P.EtNIliabTaxWkOfApptOfDirector <> "" Then
            ret = False
        End If
        Return ret
    End Function
    Private Function ValidateNIL(P As PDETS) As Boolean
        ' Blank letters are replaced by distinct placeholders "1" to "4" so that two empty slots
        ' never count as a duplicate. For example "A","","","" passes, but "A","","A","" fails
        ' because b1 equals b3.
        Dim b1 As String = IIf(P.EtNILnVNIletter(1) <> "", P.EtNILnVNIletter(1), "1")
        Dim b2 As String = IIf(P.EtNILnVNIletter(2) <> "", P.EtNILnVNIletter(2), "2")
        Dim b3 As String = IIf(P.EtNILnVNIletter(3) <> "", P.EtNILnVNIletter(3), "3")
        Dim b4 As String = IIf(P.EtNILnVNIletter(4) <> "", P.EtNILnVNIletter(4), "4")
        If ((b1 = b2 Or b1 = b3 Or b1 = b4) Or b2 = b3 Or b2 = b4 Or b3 = b4) Then
            Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' Returns True only if every payment's flag reads as yes under YesNoVal. It stops at the first
    ''' one that does not, and a row with no payments passes.
    ''' </summary>
    Private Function PToNI(R As FPSRow) As Boolean
        Dim ret As Boolean = True
        For i = 0 To R.Payts.Length - 1
            If Not YesNoVal(R.Payts(i).EtPaymentToANonIndividual) Then
                ret = False
                Exit For
            End If
        Next
        Return ret
    End Function
    ''' <summary>
    ''' Matching is case-insensitive through UCase, so "yes", "Y" and "1" all count as True;
    ''' anything else, including an empty string, gives False.
    ''' </summary>
    Private Function YesNoVal(ByRef S As String) As Boolean
        Dim ret As Boolean = False
        Select Case UCase(S)
            Case "TRUE", "YES", "T", "Y", "1"
                ret = True
        End Select
        Return ret
    End Function
#End Region
#Region "Get ID String"
    ''' <summary>
    ''' Always starts with the row index. When SF is set it appends ": " and then the NINO and the
    ''' name joined by "-". Forenames are used in preference to initials. For example, with Ri 5, an
    ''' empty EDNINO, title "Mr", EDFore1 "A" and EDSur "B", the result is "5: Mr A B"; if EDNINO
    ''' were "N1" it would be "5: N1-Mr A B".
    ''' </summary>
    Public Function GetID(ByVal SF As Boolean, ByVal R As FPSRow, ByVal Ri As Integer) As String
        Dim ret As String = CStr(Ri)
        If SF Then
            Dim id As String = R.EDNINO
            Dim nm As String = R.EDTtl
            If R.EDFore1 <> "" Or R.EDFore2 <> "" Then
                If R.EDFore1 <> "" Then
                    nm &= IIf(nm <> "", " ", "") & R.EDFore1
                End If
                If R.EDFore2 <> "" Then
                    nm &= IIf(nm <> "", " ", "") & R.EDFore2
                End If
            ElseIf R.EDInitials <> "" Then
                nm &= IIf(nm <> "", " ", "") & R.EDInitials
            End If
            If R.EDSur <> "" Then
                nm &= IIf(nm <> "", " ", "") & R.EDSur
            End If
            Dim t As String = id
            If nm <> "" Then t &= IIf(t <> "", "-", "") & nm
            If t <> "" Then
                ret &= ": " & t
            End If
        End If
        Return ret
    End Function
    Public Function GetID(ByVal SF As Boolean, ByVal R As FPSRow, ByVal Ri As Integer, ByVal i As Integer) As String
        ' Adds a one-based payment number only when the row has more than one payment. For
        ' example, Ri 5 with i 0 and two payments gives "5-1", but with a single payment it gives
        ' just "5".
        Dim ret As String = CStr(Ri) & IIf(R.Payts.Length > 1, "-" & CStr(i + 1), "")
        If SF Then
            Dim id As String = R.EDNINO
            Dim nm As String = R.EDTtl
            If R.EDFore1 <> "" Or R.EDFore2 <> "" Then
                If R.EDFore1 <> "" Then
                    nm &= IIf(nm <> "", " ", "") & R.EDFore1
                End If
                If R.EDFore2 <> "" Then
                    nm &= IIf(nm <> "", " ", "") & R.EDFore2
                End If
            ElseIf R.EDInitials <> "" Then
                nm &= IIf(nm <> "", " ", "") & R.EDInitials
            End If
            If R.EDSur <> "" Then
                nm &= IIf(nm <> "", " ", "") & R.EDSur
            End If
            Dim t As String = id
            If nm <> "" Then t &= IIf(t <> "", "-", "") & nm
            If t <> "" Then
                ret &= ": " & t
            End If
        End If
        Return ret
    End Function
#End Region
#Region "PB Routines"
    Private Sub InitPB(Optional ByRef GO As Boolean = False)
        PB.Minimum = 0
        ' A split file uses a single step; otherwise GO picks 2 steps instead of 4.
        If FPS_SplitFile Then
            PB.Maximum = 1
        Else
            PB.Maximum = IIf(GO, 2, 4)
        End If
        PB.Value = 0
    End Sub
    Private Sub UpdateInitPB(m As Integer, n As Integer)
        ' Maximum is set before Value so that n is checked against the new upper bound.
        PB.Maximum = m
        PB.Value = n
    End Sub
    Private Sub InitPB(ByVal M As Integer)
        PB.Minimum = 0
        PB.Maximum = M
        PB.Value = 0
    End Sub
    Private Sub SetPB(ByVal M As Integer)
        ' 0 resets to the minimum and 2 jumps to the maximum. Any other value advances one step
        ' and wraps back to the minimum once the maximum is reached.
        Select Case M
            Case 0
                PB.Value = PB.Minimum
            Case 2
                PB.Value = PB.Maximum
            Case Else
                If PB.Maximum > PB.Value Then
                    PB.Value += 1
                Else
                    PB.Value = PB.Minimum
                End If
        End Select

    End Sub
#End Region


    Private Function IsLastFile(ByVal i As Integer, ByVal RC As Integer, ByVal NR As Integer) As Boolean
        ' Treats chunk start i as the last chunk when NR more records reach or pass RC. For
        ' example, with i 200, NR 100 and RC 250, 300 >= 250 gives True.
        If i + NR >= RC Then Return True
        Return False
    End Function


#Region "XML File Generation"
#Region "Generate M files"

    Private Function GenerateXML2013MultiPayrolls(ByRef RS() As FPSRow, ByRef RC As Integer, ByRef PI() As String, ByRef FN() As String, ByRef AddPI As Boolean, ByRef SubRC() As Integer, ByVal NoRC() As Long) As String()
        Dim Ret() As String = Nothing
        Dim b As Boolean = Me.GenPB IsNot Nothing
        Dim li As Long = UBound(PI)
        If b Then
            ' Every row is scanned once per payroll, so the total number of steps is rows times
            ' payrolls; for example, 100 rows and 3 payrolls give 300.
            GenPB.Maximum = RC * (1 + li)
            GenPB.Minimum = 0
            GenPB.Value = 0
        End If
        For i = 0 To li
            WrapperFileProg()
            Dim Rc2 As Integer = 0
            ' Compression is decided per payroll from that payroll's own record count in NoRC.
            Dim Comp As Boolean = NoRC(i) >= FPS_COMPRESS
            If b Then
                GenLbl.Text = "Generating File " & CStr(i + 1) & " of " & CStr(li + 1)
            End If
            Dim [CObj] As HmrcRtiXml.cFPS = OpenObj(CInt(PI(i)), True, Comp)
            Dim fileStats As New VELROLIXSubmitter.SubmitterStats([CObj].HMRCOfficeRef, [CObj].HMRCOfficeNo)
            For j = 0 To RC - 1
                If b Then IncGPB()
                IsCancelled()
                ' Only rows whose PRID matches this payroll are written, and Rc2 counts just those
                ' rows for SubRC.
                If PI(i) = RS(j).PRID Then
                    AddRecToFPS([CObj], RS(j), fileStats)
                    Rc2 += 1
                End If
                IsCancelled()
            Next
            ' SetRet is True here, so the generated XML text of each payroll's file is also
            ' returned in Ret.
            CloseFile([CObj], FN, AddPI, Ret, SubRC, Rc2, True, "", 0, FPSFolder, fileStats)
            [CObj] = Nothing
        Next
        If b Then GenPB.Value = GenPB.Maximum
        Return Ret
    End Function
    Private Function GenerateXML2013OnFiles(ByVal Files() As String, ByRef RC As Integer, ByRef PI As Integer, ByRef FN() As String, ByRef AddPI As Boolean, ByRef SubRC() As Integer) As String()
        Dim Ret() As String = Nothing, k = -1, l = -1
        If Files IsNot Nothing Then
            l = UBound(Files)
        End If
        GenPB.Maximum = RC
        GenPB.Minimum = 0
        For j = 0 To l
            GenLbl.Text = "Generating File " & CStr(j + 1) & " of " & CStr(l + 1)
            GenLbl.Refresh()
            Dim Comp As Boolean = FPS_Rec(j) >= FPS_COMPRESS
            ' Only the final file in the list is opened with the last-file flag set.
            Dim [CObj] As HmrcRtiXml.cFPS = OpenObj(PI, j = UBound(Files), Comp)
            Dim fileStats As New VELROLIXSubmitter.SubmitterStats([CObj].HMRCOfficeRef, [CObj].HMRCOfficeNo)
            Using CP As New TextFieldParser(Files(j))
            Dim X() As String
            Dim CSVL = True
            If FPS_IsCSV Then
                CP.TextFieldType = FieldType.Delimited
                CP.SetDelimiters(CSV_Delimeter)
                CP.HasFieldsEnclosedInQuotes = CSV_DataEnc
            Else
                CP.TextFieldType = FieldType.Delimited
                CP.SetDelimiters(",")
            End If
            ' CSVL is always True, so the first line of each file is read and discarded; each file
            ' is therefore expected to start with a header row.
            If CSVL Then
                If Not CP.EndOfData Then
                    X = CP.ReadFields()
                End If
            End If
            Dim rc2 As Integer = 0
            Do Until CP.EndOfData
                ' k runs across all files rather than restarting per file, so every parsed row
                ' gets a unique running index.
                k += 1
                X = CP.ReadFields
                Dim R As FPSRow = GetRows2013(X, FPS_IsCSV, k)
                AddRecToFPS([CObj], R, fileStats)
                IncGPB()
                rc2 += 1
            Loop

            CloseFile([CObj], FN, AddPI, Ret, SubRC, rc2, False, "", 0, FPSFolder, fileStats)
            End Using

            [CObj] = Nothing
        Next
        GenPB.Value = GenPB.Maximum
        Return Ret
    End Function
    Private Sub IncGPB()
        ' The counter never goes past Maximum. Application.DoEvents runs every 25 steps so pending
        ' window messages are handled during long runs without paying for it on every record.
        If GenPB IsNot Nothing AndAlso GenPB.Value < GenPB.Maximum Then
            GenPB.Value += 1
            If GenPB.Value Mod 25 = 0 Then
                Application.DoEvents()
            End If
        End If
    End Sub
    Private Function GenerateXML2013OnRows(ByRef RS() As FPSRow, ByRef RC As Integer, ByRef PI As Integer, ByRef FN() As String, ByRef AddPI As Boolean, ByRef SubRC() As Integer, ByVal IsRegen As Boolean) As String()
        Dim Ret() As String = Nothing
        ' A regeneration always compresses, whatever the record count.
        Dim Comp As Boolean = RC >= FPS_COMPRESS Or IsRegen
        Dim [CObj] As HmrcRtiXml.cFPS = OpenObj(PI, True, Comp)
        Dim rc2 As Integer = 0
        Dim fileStats As New VELROLIXSubmitter.SubmitterStats([CObj].HMRCOfficeRef, [CObj].HMRCOfficeNo)

        ' The extra step above RC is only filled by the final assignment after CloseFile.
        GenPB.Maximum = RC + 1
        GenPB.Minimum = 0
        Dim fn2 As String = ""
        If IsRegen Then
            ' Swaps the last four characters of the first filename for "_Comp.xml"; for example,
            ' "out.xml" becomes "out_Comp.xml". Ret is given slot 0 because CloseFile writes into
            ' the override index 0 instead of adding a slot.
            fn2 = Mid(FN(0), 1, Len(FN(0)) - 4) & "_Comp.xml"
            ReDim Preserve Ret(0)
        End If

        Dim mess As String = "Processing  "
        If IsRegen Then
            mess = "Compressing  "
        End If
        For i = 0 To RC - 1
            GenLbl.Text = mess & CStr(i + 1) & " of " & CStr(RC) & " records"
            GenLbl.Refresh()

            AddRecToFPS([CObj], RS(i), fileStats)
            rc2 += 1
            ' After a row has been written into this single document, its File field is set to
            ' "0".
            RS(i).File = "0"
            IncGPB()
        Next
        CloseFile([CObj], FN, AddPI, Ret, SubRC, rc2, False, fn2, 0, FPSFolder, fileStats)
        [CObj] = Nothing
        GenerateXML2013OnRows = Ret
        GenPB.Value = GenPB.Maximum
    End Function

#End Region
#Region "Open\close File"
    Private Function OpenObj(ByRef PI As Integer, ByVal LastFile As Boolean, ByVal Compress As Boolean) As HmrcRtiXml.cFPS
        Dim Ret As New HmrcRtiXml.cFPS
        ' Init runs before GenBody2013 so that the header body is written onto an initialised
        ' object.
        Ret.Init()
        GenBody2013(Ret, PI, LastFile, Compress)
        OpenObj = Ret
    End Function
    Private Sub CloseFile(ByVal xmlObj As HmrcRtiXml.cFPS, ByRef FN() As String, ByRef AddPI As Boolean, ByRef Ret() As String, ByRef SubRC() As Integer, ByVal fRC As Integer, ByVal SetRet As Boolean, ByVal FixedFilename As String, ByVal OverRideC As Long, ByVal FixedFilenameFldr As String, ByVal StatRec As VELROLIXSubmitter.SubmitterStats)
        ' The document is finished with the size limit before any name is chosen or any save
        ' happens.
        xmlObj.EndDocument2013(Properties.MaxFileSize)
        Dim C As Integer = 0
        If FixedFilename = "" Then
            ' Without a fixed name, C is the count of existing entries (0 when Ret is Nothing), so
            ' Ret, FN and SubRC each grow by exactly one slot.
            If Ret IsNot Nothing Then C = UBound(Ret) + 1
            ReDim Preserve Ret(C)
            Ret(C) = ""
            ReDim Preserve FN(C)
            FN(C) = ""
            ReDim Preserve SubRC(C)
            SubRC(C) = fRC
        Else
            ' With a fixed name, nothing is grown, so the caller must already have a slot at
            ' OverRideC in Ret, FN and every Gen*, Stats and RecCount array.
            C = OverRideC
        End If
        Dim FileName As String = ""
        If FixedFilename = "" Then
            FileName = NextFileName("FPS", xmlObj.PayRollName, FN(C))
        Else
            FileName = FixedFilenameFldr
            If FileName.EndsWith("\") = False Then
                FileName &= "\"
            End If
            FileName &= FixedFilename
            FN(C) = FixedFilename
        End If
        If FPSFolder = "" Then
            ' The folder is found by cutting FN(C)'s length off the end of the full path; for
            ' example, "C:\out\a.xml" with FN(C) "a.xml" gives "C:\out\".
            FPSFolder = Mid(FileName, 1, Len(FileName) - Len(FN(C)))
        End If
        If SetRet = True Then
            Ret(C) = xmlObj.XML
        Else
            Ret(C) = ""
        End If

        If AddPI = True Then
            MoveFPS()

            Dim cSSFile As String
            ' Picks the stylesheet from the newest threshold down. A year end of 2027 takes the
            ' first branch, 2016 matches only the equality branch, and anything below 2016 falls
            ' to the last.
            If UseTaxYearEnd >= 2026 Then
                cSSFile = "FPS 20250406.xsl"
            ElseIf UseTaxYearEnd >= 2025 Then
                cSSFile = "FPS 20240406.xsl"
            ElseIf UseTaxYearEnd >= 2024 Then
                cSSFile = "FPS 20230406.xsl"
            ElseIf UseTaxYearEnd >= 2023 Then
                cSSFile = "FPS 20220406.xsl"
            ElseIf UseTaxYearEnd >= 2022 Then
                cSSFile = "FPS 20210406.xsl"
            ElseIf UseTaxYearEnd >= 2021 Then
                cSSFile = "FPS 20200406.xsl"
            ElseIf UseTaxYearEnd >= 2020 Then
                cSSFile = "FPS 20190406.xsl"
            ElseIf UseTaxYearEnd >= 2019 Then
                cSSFile = "FPS 20180406.xsl"
            ElseIf UseTaxYearEnd >= 2018 Then
                cSSFile = "FPS 20170406.xsl"
            ElseIf UseTaxYearEnd >= 2017 Then
                cSSFile = "FPS 20160406.xsl"
            ElseIf UseTaxYearEnd = 2016 Then
                cSSFile = "FPS 20150406.xsl"
            Else
                cSSFile = "FPS 20130406.xsl"
            End If
            xmlObj.SaveWithSS(FileName, cSSFile)
        Else
            xmlObj.Save(FileName)
        End If


        ' These per-file arrays grow together with Ret, so index C holds this file's class,
        ' IRmark, date range, office details, stats and record count.
        If FixedFilename = "" Then
            ReDim Preserve Me.GenClass(C), Me.GenIRMark(C), Me.GenMinDt(C), Me.GenMaxDt(C), Me.GenOffNo(C), Me.GenOffRef(C)
            ReDim Preserve Me.Stats(C), Me.RecCount(C)
        End If
        Me.GenClass(C) = xmlObj.GenClass
        Me.GenIRMark(C) = xmlObj.GenIRMArk
        Me.GenMinDt(C) = xmlObj.GenMinDate
        Me.GenMaxDt(C) = xmlObj.GenMaxDate
        Me.GenOffNo(C) = xmlObj.GenHMRCOffNo
        Me.GenOffRef(C) = xmlObj.GenHMRCOffRef
        Me.Stats(C) = StatRec
        Me.RecCount(C) = VELROLIXDataClasses.GlobalProcs.CLongS(StatRec.RC)
    End Sub
#End Region
#End Region
End Class
