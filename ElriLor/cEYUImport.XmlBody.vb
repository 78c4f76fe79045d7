' Reads Earlier Year Update employee records out of XML nodes into EYURow and PDETS values, checks
' them, and submits the finished XML files. The elements it reads depend on UseTaxYearEnd: newer
' years add fields, rename some, or move them under FlexibleDrawdown. SetRTY or SetPerEnd fill RTY
' and PerEnd, and GenBody2013 then copies them with the payroll sender and contact data onto the
' document builder before StartDoc2013 is called. Before submission, ValidateECON may open a
' dialog that stores validEconEntered, which GenBody2013 later writes out. AutoSub checks IR marks
' and then hands either every file or only the flagged ones to SubmitXML.
Imports VELROLIXBase
Imports System.Xml

Partial Public Class cEYUImport
    Inherits _IImport

    ''' <summary>
    ''' Holds a target string so that Matcher can serve as the predicate delegate for Array.Exists
    ''' in IsInArr.
    ''' </summary>
    Private Class StringFdr
        Public Str As String
        Public Sub New(ByVal S As String)
            Str = S
        End Sub

        ''' <summary>
        ''' Uses the VB "=" operator, under which Nothing and an empty string compare equal.
        ''' </summary>
        Public Function Matcher(ByVal S As String) As Boolean
            Return S = Str
        End Function
    End Class

    ''' <summary>
    ''' Orders rows by employee birth date, then by RowID, so rows with the same birth date keep a
    ''' fixed order.
    ''' </summary>
    Private Class EYUComp
        Inherits Comparer(Of EYURow)

        ''' <summary>
        ''' A result of 0 comes back only when both the dates and the RowIDs are equal.
        ''' </summary>
        Public Overrides Function Compare(x As EYURow, y As EYURow) As Integer
            Dim R As Integer
            Dim resSort As Integer = CompareDates(x.EDBirthDate, y.EDBirthDate)

            If resSort = 0 Then
                If x.RowID < y.RowID Then
                    R = -1
                ElseIf x.RowID = y.RowID Then
                    R = 0
                Else
                    R = 1
                End If
            Else
                R = resSort
            End If

            Return R
        End Function


        ''' <summary>
        ''' Compares as dates only when both strings parse with IsDate. Otherwise it falls back to
        ''' String.Compare, so "" sorts before any non-empty value, for example "" against
        ''' "1980-01-01".
        ''' </summary>
        Private Function CompareDates(ByVal D1 As String, ByVal D2 As String) As Integer
            Dim R As Integer

            If IsDate(D1) And IsDate(D2) Then
                R = Date.Compare(CDate(D1), CDate(D2))
            Else
                R = String.Compare(D1, D2)
            End If
            Return R
        End Function

    End Class

    ''' <summary>
    ''' Fills the EYU document header from the payroll identified by prID, and takes the year,
    ''' period-end and ECON values from this object's state.
    ''' </summary>
    Private Sub GenBody2013(ByRef obj As HmrcRtiXml.EarlierYearUpdateBuilder, ByRef prID As Integer)
        Dim PRN As String = ""
        Dim L As String = ""
        Dim CN As String = ""
        Dim Pas As String = ""
        Dim CT As String = ""
        Dim ETax As String = ""
        Dim Sur As String = ""
        Dim Fore1 As String = ""
        Dim V As String = ""
        Dim X As String = ""
        Dim Z As String = ""
        Dim Y As String = ""
        Dim W As String = ""
        Dim Ttl As String = ""
        Dim Fore2 As String = ""
        Dim Tel As String = ""
        Dim SndT As String = ""
        Dim Idx As String = ""
        Dim T As String = ""
        Dim U As String = ""

        ' LoadPRData receives the locals positionally, so the argument order must match its
        ' parameter list exactly.
        Call LoadPRData(prID, CN, Pas, L, CT, PRN, ETax, Z, Y, X, W, V, Ttl, Fore1, Fore2, Sur, Tel, SndT, Idx, T, U)

        obj.SenderType = SndT
        obj.SndrName = CN
        obj.SndrPassword = Pas
        obj.HMRCOfficeRef = L
        obj.HMRCOfficeNo = CT
        obj.PayRollName = PRN
        obj.TaxRef = ETax
        obj.URI = VENDORID
        obj.PROD = PRODNM
        obj.VER = PRODVER
        obj.TS = SERVSTAT
        obj.TESTINLIVE = TESTINLIVE
        obj.TIMESTAMP = TIMESTAMP
        obj.PeriodEnd = PerEnd
        obj.DocumentNS = Properties.EYUNS(UseTaxYearEnd)
        obj.ContTtl = Ttl
        obj.ContFore1 = Fore1
        obj.ContFore2 = Fore2
        obj.ContSur = Sur
        obj.ContTelNo = Tel

        obj.RelatedTaxYear = RTY
        ' From tax year end 2017 onwards the ECON is always written blank, whatever the user
        ' entered. This matches ValidateECON, which only prompts before 2017.
        If UseTaxYearEnd >= 2017 Then
            obj.ECON = ""
        Else
            obj.ECON = validEconEntered
        End If

        ' Every header property is set before StartDoc2013 is called.
        obj.StartDoc2013()
    End Sub

    ''' <summary>
    ''' Derives the tax year that ends on 5 April from a return date. For "2014-06-10", 2014-04-05
    ''' is earlier, so the end becomes 2015-04-05, RTY becomes "14-15" and PerEnd becomes
    ''' "2015-04-05". A date of exactly 5 April stays in that year. CDate parses using the current
    ''' culture.
    ''' </summary>
    Public Sub SetRTY(ByRef retDate As String)
        mretDate = retDate

        Dim rti As Date = CDate(retDate)
        Dim relatedTaxYearEnd As Date

        relatedTaxYearEnd = DateSerial(Year(rti), 4, 5)
        If relatedTaxYearEnd < rti Then relatedTaxYearEnd = DateAdd(DateInterval.Year, 1, relatedTaxYearEnd)

        relatedTaxYear = Format(relatedTaxYearEnd, "yyyy-MM-dd")

        rti = relatedTaxYearEnd
        Dim CRT2 As Date = DateAdd(DateInterval.Year, -1, rti)
        RTY = Format(CRT2, "yy") & "-" & Format(rti, "yy")
        PerEnd = relatedTaxYear
    End Sub

    ''' <summary>
    ''' Works the opposite way to SetRTY: it expects a "yy-yy" string. For "14-15", characters 4-5
    ''' give "15", so PerEnd becomes "2015-04-05" and RTY is set to "14-15".
    ''' </summary>
    Public Sub SetPerEnd(ByRef retDate As String)
        Dim strYY2 As String = "20" & Mid(retDate, 4, 2)

        PerEnd = strYY2 & "-04-05"
        RTY = retDate
    End Sub

    ''' <summary>
    ''' Rebuilds the column mapping from the list view. Each item's Tag holds a destination column
    ''' index, and sub-item 1 holds the source column name, with that column's index in its Tag. An
    ''' item with Tag "3", text "Surname" and sub-tag "5" sets DCols(3) to SrcName "Surname" and
    ''' SrcCol 5.
    ''' </summary>
    Public Overrides Sub GetResData(ByRef lv As ListView)
        Dim I As Integer
        Dim D As Integer
        Dim S As Integer
        ' Clears all earlier mappings first, so columns not listed in the view end up unmapped
        ' (-1).
        For I = 0 To SC - 1
            SCols(I).FID = -1
        Next
        For I = 0 To DC - 1
            DCols(I).SrcCol = -1
            DCols(I).SrcName = ""
        Next
        For I = 0 To lv.Items.Count - 1
            D = Val(lv.Items(I).Tag)
            S = -1
            If lv.Items(I).SubItems.Count > 0 Then
                ' A blank source name leaves SrcCol at -1, which marks the column as unmapped.
                If lv.Items(I).SubItems(1).Text <> "" Then
                    S = Val(lv.Items(I).SubItems(1).Tag)
                End If
            End If
            DCols(D).SrcName = lv.Items(I).SubItems(1).Text
            DCols(D).SrcCol = S
        Next
    End Sub

    ''' <summary>
    ''' Returns "" unless all four parts are non-empty. BRS is space-padded to 4 and the rest
    ''' zero-padded to 6, 6 and 11, so "12","345","67","89" gives "  12000345000067" followed by
    ''' "00000000089", 27 characters in all.
    ''' </summary>
    Private Function GenBHash(ByRef BRS As String, ByRef OSC As String, ByRef RSC As String, ByRef AIP As String) As String
        Dim BH As String = ""
        If BRS <> "" And OSC <> "" And RSC <> "" And AIP <> "" Then
            BH = PadL(BRS, 4, " ") & PadL(OSC, 6, "0") & PadL(RSC, 6, "0") & PadL(AIP, 11, "0")
        End If
        Return BH
    End Function

    ''' <summary>
    ''' Left-pads S to length L with the first character of C. A string already at least L long is
    ''' returned unchanged, not cut short.
    ''' </summary>
    Private Function PadL(ByRef S As String, ByRef L As Integer, ByRef C As String) As String
        Dim R As String
        If L > Len(S) Then
            R = New String(C, L - Len(S)) & S
        Else
            R = S
        End If
        Return R
    End Function

    ''' <summary>
    ''' True only when every source column has an FID other than -1. With SC = 0 it returns True.
    ''' </summary>
    Private Function PerfectMatch() As Boolean
        Dim R As Boolean = True
        Dim I As Integer
        For I = 0 To SC - 1
            If SCols(I).FID = -1 Then
                R = False
                Exit For
            End If
        Next
        Return R
    End Function

    ''' <summary>
    ''' With BypassCheck set, IR-mark validation is skipped entirely, because OrElse short-circuits.
    ''' If validation fails with errors, only the files whose Val flag is True are submitted.
    ''' </summary>
    Public Sub AutoSub(ByVal XMLFile() As String, ByVal XMLConts() As String, ByVal S() As String, ByVal SubRC() As Integer, ByVal AutoClose As Boolean)
        If Not XMLFile Is Nothing Then
            Dim Val() As Boolean = Nothing
            Dim er As Integer = 0
            ' ValidateIRMarks1 fills Val with one flag per file and er with an error count. Both
            ' are read below when it returns False.
            If BypassCheck OrElse ValidateIRMarks1("EYU", True, NVRFolder, XMLFile, GenIRMark, Val, er, Nothing, Nothing) Then
                Call SubmitXML(XMLConts, XMLFile, S, RC, AutoClose)
            Else
                If er > 0 AndAlso Not Val Is Nothing Then
                    Dim XMLF() As String = Nothing
                    Dim XMLCo() As String = Nothing
                    ' This local RC counts the files kept and hides the class member RC, which the
                    ' branch above passes as the record count.
                    Dim RC As Int64 = 0
                    Dim Senders() As String = Nothing
                    Dim SubThisProc As Integer = 0
                    ' Compacts the kept files, contents and senders into parallel arrays and adds
                    ' up their record counts. With Val {True, False, True} and SubRC {10, 4, 6},
                    ' files 0 and 2 are sent and SubThisProc is 16.
                    For I As Integer = 0 To UBound(Val)
                        If Val(I) Then
                            ReDim Preserve XMLF(RC)
                            XMLF(RC) = XMLFile(I)
                            ReDim Preserve XMLCo(RC)
                            XMLCo(RC) = XMLConts(I)
                            ReDim Preserve Senders(RC)
                            Senders(RC) = S(I)
                            SubThisProc += SubRC(I)
                            RC += 1
                        End If
                    Next
                    If RC > 0 Then
                        ' KeepFlagged receives the same Val flags and the generated IR-mark data
                        ' before submission, so it runs against the original file positions.
                        KeepFlagged(Val, GenClass, GenIRMark, GenMinDt, GenMaxDt, GenOffNo, GenOffRef, Stats)
                        Call SubmitXML(XMLCo, XMLF, Senders, SubThisProc, AutoClose)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Resets every employee-detail field to "" and removes the payment list, so a reused row
    ''' carries nothing from an earlier record.
    ''' </summary>
    Private Sub InitR(ByRef R As EYURow)
        R.EDNINO = ""
        R.EDTtl = ""
        R.EDFore1 = ""
        R.EDFore2 = ""
        R.EDInitials = ""
        R.EDSur = ""
        R.EDAddLine1 = ""
        R.EDAddLine2 = ""
        R.EDAddLine3 = ""
        R.EDAddLine4 = ""
        R.EDAddUKPostcode = ""
        R.EDAddForeignCountry = ""
        R.EDBirthDate = ""
        R.EDGender = ""
        R.EDPassportNumber = ""
        R.EDPtnrNINO = ""
        R.EDPtnrFore1 = ""
        R.EDPtnrFore2 = ""
        R.EDPtnrInitials = ""
        R.EDPtnrSur = ""
        R.Payts = Nothing
    End Sub

    ''' <summary>
    ''' Returns the first non-empty start date across the row's employments. It returns "" when P is
    ''' Nothing or no employment has one.
    ''' </summary>
    Private Function GetStartDate(ByVal P() As PDETS) As String
        Dim R As String

        R = ""
        If Not P Is Nothing Then
            For I As Integer = 0 To P.Length - 1
                If P(I).EtStrStartDate <> "" Then
                    R = P(I).EtStrStartDate
                    Exit For
                End If
            Next
        End If
        Return R
    End Function

    ''' <summary>
    ''' Reads one employee node into R. When UsePR is set, the payroll ID is looked up from the
    ''' employer reference held in the loaded XML.
    ''' </summary>
    Private Sub GetEmpDets(ByVal N As System.Xml.XmlNode, ByRef R As EYURow)
        Dim XMLS() As String = Nothing

        If UsePR Then
            R.PAYEREF = Loaded_XML_EmpRefTaxOff
            R.PRID = GetPRID(R.PAYEREF)
        End If

        R.EDNINO = ""
        R.EDTtl = ""
        R.EDFore1 = ""
        R.EDFore2 = ""
        R.EDInitials = ""
        R.EDSur = ""
        R.EDAddLine1 = ""
        R.EDAddLine2 = ""
        R.EDAddLine3 = ""
        R.EDAddLine4 = ""
        R.EDAddUKPostcode = ""
        R.EDAddForeignCountry = ""
        R.EDBirthDate = ""
        R.EDGender = ""
        R.EDPassportNumber = ""
        R.EDPtnrNINO = ""
        R.EDPtnrFore1 = ""
        R.EDPtnrFore2 = ""
        R.EDPtnrInitials = ""
        R.EDPtnrSur = ""


        ' NI numbers go through GetXMLValNINO, while the other single values use GetXMLVal.
        R.EDNINO = GetXMLValNINO(N, "EmployeeDetails/NINO")
        R.EDTtl = GetXMLVal(N, "EmployeeDetails/Name/Ttl")
        ' GetXMLVals is called with the count of values wanted. The indexing below relies on it
        ' returning at least that many entries.
        XMLS = GetXMLVals(N, "EmployeeDetails/Name/Fore", 2)
        R.EDFore1 = XMLS(0)
        R.EDFore2 = XMLS(1)
        R.EDInitials = GetXMLVal(N, "EmployeeDetails/Name/Initials")
        R.EDSur = GetXMLVal(N, "EmployeeDetails/Name/Sur")
        XMLS = GetXMLVals(N, "EmployeeDetails/Address/Line", 4)
        R.EDAddLine1 = XMLS(0)
        R.EDAddLine2 = XMLS(1)
        R.EDAddLine3 = XMLS(2)
        R.EDAddLine4 = XMLS(3)
        R.EDAddUKPostcode = GetXMLVal(N, "EmployeeDetails/Address/UKPostcode")
        R.EDAddForeignCountry = GetXMLVal(N, "EmployeeDetails/Address/ForeignCountry")
        R.EDBirthDate = GetXMLVal(N, "EmployeeDetails/BirthDate")
        R.EDGender = GetXMLVal(N, "EmployeeDetails/Gender")
        R.EDPassportNumber = GetXMLVal(N, "EmployeeDetails/PassportNumber")
        R.EDPtnrNINO = GetXMLValNINO(N, "EmployeeDetails/PartnerDetails/NINO")
        XMLS = GetXMLVals(N, "EmployeeDetails/PartnerDetails/Name/Fore", 2)
        R.EDPtnrFore1 = XMLS(0)
        R.EDPtnrFore2 = XMLS(1)
        R.EDPtnrInitials = GetXMLVal(N, "EmployeeDetails/PartnerDetails/Name/Initials")
        R.EDPtnrSur = GetXMLVal(N, "EmployeeDetails/PartnerDetails/Name/Sur")

        ' Payments are read last, after the personal details.
        R.Payts = GetEmploymentDets(N)
    End Sub

    ''' <summary>
    ''' Builds one PDETS for each Employment child of N. With no Employment nodes, ReDim R(-1) gives
    ''' an empty array rather than Nothing.
    ''' </summary>
    Private Function GetEmploymentDets(N As XmlNode) As PDETS()
        Dim R() As PDETS = Nothing
        Dim XMLS() As String = Nothing
        Dim Typs() As String

        Dim PL As XmlNodeList = N.SelectNodes("Employment")
        ReDim R(PL.Count - 1)
        For I As Integer = 0 To PL.Count - 1
            R(I) = New PDETS()
            R(I).EtStrStartDate = GetXMLVal(PL.Item(I), "Starter/StartDate")
            R(I).EtStrStartDec = GetXMLVal(PL.Item(I), "Starter/StartDec")
            R(I).EtStrStudentLoan = GetXMLVal(PL.Item(I), "Starter/StudentLoan")
            ' Postgraduate loan fields are read only from tax year end 2020.
            If UseTaxYearEnd >= 2020 Then
                R(I).HasPostGrad = GetXMLVal(PL.Item(I), "Starter/PostgradLoan")
            End If
            R(I).EtStrSecondedStayOver6Months = GetXMLVal(PL.Item(I), "Starter/Seconded/Stay183DaysOrMore")
            R(I).EtStrSecondedStayLessThan6Months = GetXMLVal(PL.Item(I), "Starter/Seconded/StayLessThan183Days")
            R(I).EtStrSecondedInOutUK = GetXMLVal(PL.Item(I), "Starter/Seconded/InOutUK")
            R(I).EtStrSecondedEEACommCit = GetXMLVal(PL.Item(I), "Starter/Seconded/EEACitizen")
            R(I).EtStrSecondedEPM6 = GetXMLVal(PL.Item(I), "Starter/Seconded/EPM6")
            R(I).EtStrOccPensionBereaved = GetXMLVal(PL.Item(I), "Starter/OccPension/Bereaved")
            R(I).EtStrOccPensionAmount = GetXMLVal(PL.Item(I), "Starter/OccPension/Amount")
            R(I).EtPayId = GetXMLVal(PL.Item(I), "PayId")
            R(I).EtPaymentToANonIndividual = GetXMLVal(PL.Item(I), "PaymentToANonIndividual")
            R(I).EtLeavingDate = GetXMLVal(PL.Item(I), "LeavingDate")
            R(I).EtPymtTaxCode = GetXMLVal(PL.Item(I), "Payment/TaxCode")
            If UseTaxYearEnd >= 2017 Then
                ' From 2017 the tax regime is read from an attribute of TaxCode. The
                ' BasisNonCumulative attribute, read next, goes through GetXMLAttr instead.
                R(I).TaxRegime = GetXMLVal(PL.Item(I), "Payment/TaxCode/@TaxRegime")
            End If
            R(I).EtPymtTaxCodeBasisNonCumulative = GetXMLAttr(PL.Item(I), "Payment/TaxCode/@BasisNonCumulative")
            R(I).EtPymtTaxablePay = GetXMLVal(PL.Item(I), "Payment/TaxablePay")
            R(I).EtPymtBenefitsTaxedViaPayroll = GetXMLVal(PL.Item(I), "Payment/BenefitsTaxedViaPayroll")
            R(I).EtPymtEmpeePenContribnsPaid = GetXMLVal(PL.Item(I), "Payment/EmpeePenContribnsPaid")
            R(I).EtPymtEmpeePenContribnsNotPaid = GetXMLVal(PL.Item(I), "Payment/EmpeePenContribnsNotPaid")
            R(I).EtPymtStudentLoanRecovered = GetXMLVal(PL.Item(I), "Payment/StudentLoanRecovered")
            If UseTaxYearEnd >= 2020 Then
                R(I).PostGrad = GetXMLVal(PL.Item(I), "Payment/PostgradLoanRecovered")
            End If
            R(I).EtPymtTaxDeductedOrRefunded = GetXMLVal(PL.Item(I), "Payment/Tax")
            R(I).EtPymtSSPYTD = GetXMLVal(PL.Item(I), "Payment/SSP")
            R(I).EtPymtSMPYTD = GetXMLVal(PL.Item(I), "Payment/SMP")
            ' From 2016 the SPP and ShPP elements are read first. The older OSPP and ASPP names
            ' are used only when the newer element is empty.
            If UseTaxYearEnd >= 2016 Then
                R(I).EtPymtOSPPYTD = GetXMLVal(PL.Item(I), "Payment/SPP")
                If R(I).EtPymtOSPPYTD = "" Then
                    R(I).EtPymtOSPPYTD = GetXMLVal(PL.Item(I), "Payment/OSPP")
                End If
            Else
                R(I).EtPymtOSPPYTD = GetXMLVal(PL.Item(I), "Payment/OSPP")
            End If
            R(I).EtPymtSAPYTD = GetXMLVal(PL.Item(I), "Payment/SAP")
            If UseTaxYearEnd >= 2016 Then
                R(I).EtPymtASPPYTD = GetXMLVal(PL.Item(I), "Payment/ShPP")
                If R(I).EtPymtASPPYTD = "" Then
                    R(I).EtPymtASPPYTD = GetXMLVal(PL.Item(I), "Payment/ASPP")
                End If
            Else
                R(I).EtPymtASPPYTD = GetXMLVal(PL.Item(I), "Payment/ASPP")
            End If

            ' Up to three trivial commutation payments are read, and each value is paired by
            ' position with its type attribute.
            XMLS = GetXMLVals(PL.Item(I), "Payment/TrivialCommutationPayment", 3)
            Typs = GetXMLVals(PL.Item(I), "Payment/TrivialCommutationPayment/@type", 3)
            R(I).EtPymtTrivialCommutationPayment1 = XMLS(0)
            R(I).EtPymtTrivialCommutationPaymentType1 = Typs(0)
            R(I).EtPymtTrivialCommutationPayment2 = XMLS(1)
            R(I).EtPymtTrivialCommutationPaymentType2 = Typs(1)
            R(I).EtPymtTrivialCommutationPayment3 = XMLS(2)
            R(I).EtPymtTrivialCommutationPaymentType3 = Typs(2)

            ' From 2017 the drawdown values sit under a FlexibleDrawdown element, and 2018 adds
            ' the serious ill-health lump sum. For 2016 only the flag is read, directly under
            ' Payment. Before 2016 none of these are read.
            If UseTaxYearEnd >= 2017 Then
                R(I).FlexiblyAccessingPensionRights = GetXMLVal(PL.Item(I), "Payment/FlexibleDrawdown/FlexiblyAccessingPensionRights")
                R(I).PensionDeathBenefits = GetXMLVal(PL.Item(I), "Payment/FlexibleDrawdown/PensionDeathBenefit")
                R(I).FDTaxable = GetXMLVal(PL.Item(I), "Payment/FlexibleDrawdown/TaxablePayment")
                R(I).FDNonTaxable = GetXMLVal(PL.Item(I), "Payment/FlexibleDrawdown/NontaxablePayment")
                If UseTaxYearEnd >= 2018 Then
                    R(I).SerIllHlthLS = GetXMLVal(PL.Item(I), "Payment/FlexibleDrawdown/SeriousIllHealthLumpSum")
                End If
            ElseIf UseTaxYearEnd >= 2016 Then
                R(I).FlexiblyAccessingPensionRights = GetXMLVal(PL.Item(I), "Payment/FlexiblyAccessingPensionRights")
            End If

            If UseTaxYearEnd >= 2019 Then
                R(I).DRincome = GetXMLVal(PL.Item(I), "Payment/DRincome")
            End If

            Dim NLs As XmlNodeList = PL.Item(I).SelectNodes("NIlettersAndValues")

            ' Always fills four NI-letter slots. With two NIlettersAndValues nodes, slots 1-2 get
            ' their values and slots 3-4 are blanked through SetNIL's defaults.
            For NCount As Integer = 0 To 3
                If NCount >= NLs.Count Then
                    SetNIL(R(I), NCount)
                Else
                    Dim nloc1 As String = ""
                    Dim nloc2 As String = ""
                    Dim nloc3 As String = ""
                    Dim nloc4 As String = ""

                    ' From 2017 the single PTtoUEL band is read. Earlier years read the split
                    ' PTtoUAP/UAPtoUEL bands and SCON instead, and the unused ones stay "".
                    If UseTaxYearEnd >= 2017 Then
                        nloc3 = GetXMLVal(NLs.Item(NCount), "PTtoUEL")
                    Else
                        nloc1 = GetXMLVal(NLs.Item(NCount), "PTtoUAP")
                        nloc2 = GetXMLVal(NLs.Item(NCount), "UAPtoUEL")
                        nloc4 = GetXMLVal(NLs.Item(NCount), "SCON")
                    End If

                    SetNIL(R(I), NCount,
                           GetXMLVal(NLs.Item(NCount), "NIletter"),
                           GetXMLVal(NLs.Item(NCount), "AtLEL"),
                           GetXMLVal(NLs.Item(NCount), "LELtoPT"),
                           nloc1,
                           nloc2,
                           GetXMLVal(NLs.Item(NCount), "TotalEmpNIC"),
                           GetXMLVal(NLs.Item(NCount), "EmpeeContribns"),
                           GetXMLVal(NLs.Item(NCount), "NICRefund"),
                           nloc4,
                           GetXMLVal(NLs.Item(NCount), "GrossEarningsForNICs"),
                           nloc3
                           )
                End If


            Next

        Next
        Return R
    End Function

    ''' <summary>
    ''' Takes a zero-based slot i and writes to index i + 1 of the NI arrays, which are used from 1
    ''' to 4. Omitted arguments blank the slot.
    ''' </summary>
    Private Sub SetNIL(ByRef P As PDETS, ByVal i As Int64, Optional ltr As String = "", Optional LEL As String = "",
                       Optional PT As String = "", Optional UAP As String = "", Optional UEL As String = "",
                       Optional TE As String = "", Optional EC As String = "", Optional NR As String = "",
                       Optional SCON As String = "", Optional GEforNICs As String = "", Optional PTtoUEL As String = "")

        P.EtNILnVNIletter(i + 1) = ltr
        P.EtNILnVAtLEL(i + 1) = LEL
        P.EtNILnVLELtoPT(i + 1) = PT
        P.EtNILnVPTtoUAP(i + 1) = UAP
        P.EtNILnVPTtoUEL(i + 1) = PTtoUEL
        P.EtNILnVUAPtoUEL(i + 1) = UEL
        P.EtNILnVTotalEmpNIC(i + 1) = TE
        P.EtNILnVEmpeeContribns(i + 1) = EC
        P.EtNILnVNICRefund(i + 1) = NR
        P.ETNILnVSCON(i + 1) = SCON
        P.EtNILnVGEForNICsYTD(i + 1) = GEforNICs
    End Sub

    ''' <summary>
    ''' The letter list here follows the same tax-year switch as the pattern in ValidateECON.
    ''' </summary>
    Public ReadOnly Property ECONMessaged As String
        Get
            Dim msg As String = ""
            If UseTaxYearEnd >= 2016 Then
                msg = "[ECON] is mandatory if any [NILetter] is one of 'D', 'E', 'I', 'K', 'L', 'N', 'O' or 'V'."
            Else
                msg = "The ECON must be supplied if any of the NI letters are D, E, L, N or O.  Please enter this on the [Payroll Details] screen."
            End If

            Return msg
        End Get
    End Property

    ''' <summary>
    ''' Same text as ECONMessaged, without the instruction about the payroll screen. GetValidEcon
    ''' shows this version in its dialog.
    ''' </summary>
    Public ReadOnly Property ECONMessaged2 As String
        Get
            Dim msg As String = ""
            If UseTaxYearEnd >= 2016 Then
                msg = "[ECON] is mandatory if any [NILetter] is one of 'D', 'E', 'I', 'K', 'L', 'N', 'O' or 'V'."
            Else
                msg = "The ECON must be supplied if any of the NI letters are D, E, L, N or O."
            End If

            Return msg
        End Get
    End Property

    Public Sub ClearECON()
        validEconEntered = ""
    End Sub

    ''' <summary>
    ''' Returns True unless the check runs and the user cancels the ECON dialog. The check runs only
    ''' before tax year end 2017, when no ECON is stored yet and RC &gt; 0.
    ''' </summary>
    Public Function ValidateECON(ByVal ECON As String) As Boolean
        Dim Good As Boolean = True
        ValidateECON = True

        ' The pattern matches exactly one allowed letter, so "D" matches but "DA" or "" does not.
        Dim criteriaRE = "^[DELNO]$"
        If UseTaxYearEnd >= 2016 Then
            criteriaRE = "^[DEIKLNOV]$"
        End If

        If (UseTaxYearEnd < 2017 AndAlso validEconEntered = "") And RC > 0 Then
            For i As Integer = 0 To Rows.Length - 1
                For P As Integer = 0 To Rows(i).Payts.Length - 1
                    With Rows(i).Payts(P)
                        ' A Nothing letter is treated as "". The first match opens the dialog
                        ' once, and scanning then stops.
                        If Text.RegularExpressions.Regex.IsMatch(If(.EtNILnVNIletter(1), ""), criteriaRE) OrElse
                            Text.RegularExpressions.Regex.IsMatch(If(.EtNILnVNIletter(2), ""), criteriaRE) OrElse
                            Text.RegularExpressions.Regex.IsMatch(If(.EtNILnVNIletter(3), ""), criteriaRE) OrElse
                            Text.RegularExpressions.Regex.IsMatch(If(.EtNILnVNIletter(4), ""), criteriaRE) Then
                            Good = False
                            ValidateECON = GetValidEcon()
                            Exit For
                        End If
                    End With
                Next
                ' The inner Exit For leaves only the payment loop, so Good is checked here to stop
                ' the row loop too.
                If Not Good Then
                    Exit For
                End If
            Next
        End If
    End Function


    ''' <summary>
    ''' Shows the modal ECON dialog and stores the entered ECON only when the user confirms. The
    ''' form is disposed only after its values have been read.
    ''' </summary>
    Private Function GetValidEcon() As Boolean
        Dim Res As Boolean = False
        Dim f As New frmECON
        f.Label1.Text = ECONMessaged2

        f.ShowDialog()

        If f.IsOK Then
            validEconEntered = f.ECON
            Res = True
        Else
            Res = False
        End If
        f.Dispose()
        Return Res
    End Function

    ''' <summary>
    ''' Validates each row and reports its position as I + 1 for XML input or I + 2 otherwise, plus
    ''' OfSet. With non-XML input and OfSet 0, the first row is reported as 2.
    ''' </summary>
    Public Sub Validation2013(ByVal R() As EYURow, ByVal RC As Long, ByRef E() As Exceptions, ByRef EC As Integer, ByVal IsXML As Boolean, ByVal OfSet As Integer)
        Dim I As Long

        For I = 0 To RC - 1
            Call Validate2013(R(I), I + Misc.IIf(IsXML, 1, 2) + OfSet, E, EC, IsXML)
            ' Progress is updated only when a label has been supplied.
            If Not Lbl Is Nothing Then
                Lbl.Text = "Validation: Earlier Year Update: Record - " & (I + 1) & " of " & RC
                Lbl.Refresh()
                IncPB()
                Lbl.Refresh()
            End If
        Next

        ' An empty input that raised no other exception still gets one, so it cannot pass
        ' validation.
        If EC = 0 And RC = 0 Then
            AddExc(E, EC, 0, "No Records To Be Submitted")
        End If
    End Sub

    ''' <summary>
    ''' True when any element of A equals S under StringFdr.Matcher.
    ''' </summary>
    Private Function IsInArr(ByVal A() As String, ByVal S As String) As Boolean
        Dim F As New StringFdr(S)
        Return Array.Exists(A, AddressOf F.Matcher)
    End Function

    ''' <summary>
    ''' Looks the reference up in upper case, so it matches only keys stored in upper case. It
    ''' returns "" when there is no lookup table or no matching entry.
    ''' </summary>
    Public Function GetPRID(ByVal Ref As String) As String
        Dim R As String = ""
        If PayrollIDLookup IsNot Nothing AndAlso PayrollIDLookup.ContainsKey(UCase(Ref)) Then
            R = PayrollIDLookup(UCase(Ref))
        End If
        Return R
    End Function

    ''' <summary>
    ''' Sets up a submitter with the generated IR-mark data and the sender list, then sends all
    ''' files in one call. fRC appears only in the message body as the record count.
    ''' </summary>
    Private Sub SubmitXML(ByRef xml() As String, ByRef FN() As String, ByVal S() As String, ByVal fRC As Long, ByVal CloseScreen As Boolean)
        Dim xmls As New VELROLIXSubmitter.cSubmit

        Dim MsgBody As String = "Report Type: Earlier Year Update" & vbCrLf &
                                "No Records: " & fRC
        Dim ErrList() As String = Nothing
        xmls.ComsFldr = Properties.XMLComsFldr("EYU")
        xmls.AppPath = AppDataPath
        xmls.RegPath = APP_REF
        xmls.DOCDESC = "EYU"
        xmls.SubTyp = SubTyp
        xmls.IsVista = IsVista
        xmls.Senders = S
        ' Sizes CorrID to one slot per file.
        ReDim xmls.CorrID(UBound(FN))
        xmls.GenClass = GenClass
        xmls.GenIRMark = GenIRMark
        xmls.GenMaxDt = GenMaxDt
        xmls.GenMinDt = GenMinDt
        xmls.GenOffNo = GenOffNo
        xmls.GenOffRef = GenOffRef
        xmls.Stats = Stats
        Dim Res() As Boolean = xmls.HMRCSubmitXMLString(SubmitStatistics, MoveReceipt, Properties.SubServer, xml, EYUFolder, FN, MsgBody, "EYU", ErrList, CloseScreen)
        ' Submitted is set only when every file reports success.
        If Me.IsAllTrue(Res) Then
            Submitted = True
        End If
        Array.Exists(Of Boolean)(Res, AddressOf Misc.IsTrue)

    End Sub



End Class
