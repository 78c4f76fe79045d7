' Builds Full Payment Submission data and submits it, alongside the checks and helpers for the
' optional calculations. SetUpNoPayment fills a zero-pay payment block from employee details and
' year-to-date figures. The AutoSub overloads validate the IR marks of the generated XML files,
' then pass either every file or only the files flagged in InvSp to a SubmitXML overload. That
' overload drives cSubmit and records success in Submitted and RecFile. HasCalcColumns must run
' before TaxCalc because it creates TaxObj, the calculator that TaxCalc uses.
Imports VELROLIXBase
Imports ElriLor.Translation
Imports DorveTor
Imports VELROLIXSubmitter
Imports ElriLor.Classes
Imports VELROLIXDataClasses

Partial Public Class cFPSImport
    Inherits _IImport

#Region "Calculations"
    ''' <summary>
    ''' Fills P as a payment with no pay for this period. Frequency, tax code and basis come from E,
    ''' statutory-payment year-to-date totals come from FTD, and at most four NI letter rows are
    ''' copied from FTD.
    ''' </summary>
    Private Sub SetUpNoPayment(ByRef P As PDETS, FTD As CalcHdrYTD, E As Employee, MD As String, LastHW As String,
                         IsFeMale As Boolean, TYED As Date)

        ' IIf returns an Object, so P receives "yes" only for the IR frequency and an empty string
        ' for any other frequency.
        P.EtIrrEmp = IIf(E.PayFreq = "IR", "yes", "")

        Dim OldFYED As Date = New Date(Now.Year, 4, 6)
        If OldFYED > Now.Date Then OldFYED.AddYears(-1)

        P.EtPymtPayFreq = E.PayFreq
        ' The payment date is today, but never later than the tax year end TYED. For example, if
        ' today is after TYED, TYED is used. The date is stored as a yyyy-MM-dd string, and that
        ' string is what CalcPerNoOld receives.
        If Now.Date > TYED Then
            P.EtPymtPmtDate = Format(TYED, "yyyy-MM-dd")
        Else
            P.EtPymtPmtDate = Format(Now.Date, "yyyy-MM-dd")
        End If
        ' The period number goes into exactly one of the week or month fields, chosen by
        ' GetPerTyp, and the other field is blanked.
        If GetPerTyp(P.EtPymtPayFreq) = "WeekNo" Then
            P.EtPymtWeekNo = CalcPerNoOld(P.EtPymtPayFreq, P.EtPymtPmtDate)
            P.EtPymtMonthNo = ""
        Else
            P.EtPymtWeekNo = ""
            P.EtPymtMonthNo = CalcPerNoOld(P.EtPymtPayFreq, P.EtPymtPmtDate)
        End If
        P.EtPymtPeriodsCovered = 1
        P.EtPymtPmtAfterLeaving = ""

        ' A previous hours-worked value is carried over when one exists. Otherwise the band
        ' defaults to "E" for tax years ending in 2015 or later and to "D" for earlier years.
        If LastHW <> "" Then
            P.EtPymtHoursWorked = LastHW
        Else
            If UseTaxYearEnd >= 2015 Then
                P.EtPymtHoursWorked = "E"
            Else
                P.EtPymtHoursWorked = "D"
            End If
        End If
        P.EtPymtTaxCode = E.TaxCode
        P.EtPymtTaxCodeBasisNonCumulative = E.BasisNonCumulative

        ' Monetary amounts are written as "0.00" strings, while the optional items in this block
        ' are left as empty strings.
        P.EtPymtTaxablePay = "0.00"
        P.EtPymtNonTaxOrNICPmt = ""
        P.EtPymtDednsFromNetPay = ""
        P.EtPymtPayAfterStatDedns = "0.00"
        P.EtPymtBenefitsTaxedViaPayroll = "0.00"
        P.EtPymtEmpeePenContribnsPaid = "0.00"
        P.EtPymtItemsSubjectToClass1NIC = "0.00"
        P.EtPymtEmpeePenContribnsNotPaid = "0.00"
        P.EtPymtStudentLoanRecovered = ""
        P.EtPymtTaxDeductedOrRefunded = "0.00"
        P.EtPymtStudentLoanPlanType = ""
        P.EtPymtOnStrike = ""
        P.EtPymtUnpaidAbsence = ""
        ' Statutory-payment year-to-date totals are set only for non-pension imports. SMP is set
        ' only when IsFeMale is true, so for anyone else the SMP field keeps whatever value P
        ' already held.
        If Not IsPensions Then
            P.EtPymtSSPYTD = Format(FTD.SSPYTD, "0.00")
            If IsFeMale Then P.EtPymtSMPYTD = Format(FTD.SMPYTD, "0.00")
            P.EtPymtOSPPYTD = Format(FTD.OSPPYTD, "0.00")
            P.EtPymtSAPYTD = Format(FTD.SAPYTD, "0.00")
            P.EtPymtASPPYTD = Format(FTD.ASPPYTD, "0.00")
        End If

        P.EtPymtTrivialCommutationPayment1 = ""
        P.EtPymtTrivialCommutationPayment2 = ""
        P.EtPymtTrivialCommutationPayment3 = ""
        P.EtPymtTrivialCommutationPaymentType1 = ""
        P.EtPymtTrivialCommutationPaymentType2 = ""
        P.EtPymtTrivialCommutationPaymentType3 = ""

        P.FlexiblyAccessingPensionRights = ""

        Dim LV As LnV
        ' NN becomes the smaller of 4 and FTD.NILnVC. For example, six NI letter entries give 4
        ' and two entries give 2. Zero entries skip the loop entirely. FTD is read from index 0,
        ' while the P arrays are filled from index 1.
        Dim NN As Integer = 4
        If FTD.NILnVC < NN Then NN = FTD.NILnVC

        For N As Integer = 1 To NN
            LV = FTD(N - 1)
            P.EtNILnVNIletter(N) = LV.EtNILnVNIletter
            P.EtNILnVPaySubjectToNIC(N) = Format(LV.EtNILnVPaySubjectToNIC, "0.00")
            P.EtNILnVGEForNICsYTD(N) = Format(LV.EtNILnVGEForNICsYTD, "0.00")
            P.EtNILnVAtLEL(N) = Format(LV.EtNILnVAtLEL, "0.00")
            P.EtNILnVLELtoPT(N) = Format(LV.EtNILnVLELtoPT, "0.00")
            ' The PT-to-UAP and UAP-to-UEL bands are written as empty strings for every row.
            P.EtNILnVPTtoUAP(N) = ""
            P.EtNILnVUAPtoUEL(N) = ""
            P.EtNILnVPTtoUEL(N) = Format(LV.EtNILnVPTtoUEL, "0.00")
            P.EtNILnVTotalEmpNIC(N) = Format(LV.EtNILnVTotalEmpNIC, "0.00")
            P.EtNILnVTotalEmpNICYTD(N) = Format(LV.EtNILnVTotalEmpNICYTD, "0.00")
            P.EtNILnVEmpeeContribns(N) = Format(LV.EtNILnVEmpeeContribns, "0.00")
            P.EtNILnVEmpeeContribnsYTD(N) = Format(LV.EtNILnVEmpeeContribnsYTD, "0.00")

            ' SCON is copied only for the listed NI letters; every other letter gets an empty
            ' string.
            Select Case LV.EtNILnVNIletter
                Case "D", "E", "I", "K", "L", "N", "O", "V"
                    P.ETNILnVSCON(N) = LV.EtNILnVSCON
                Case Else
                    P.ETNILnVSCON(N) = ""
            End Select

        Next

    End Sub
#End Region

#Region "AutoSub"
    ''' <summary>
    ''' Split-file overload. If every file passes IR mark validation, all files are submitted. If
    ''' only some entries are flagged in InvSp, just those files are submitted, with their record
    ''' counts from SubRC summed.
    ''' </summary>
    Public Sub AutoSub(XMLFile() As String, XMLConts() As String, fHasSplitFile As Boolean, SubRC() As Integer)

        ' A Nothing file list means there is nothing to submit, so the method exits.
        If XMLFile Is Nothing Then Exit Sub

        If fHasSplitFile Then
            Dim InvSp() As Boolean = Nothing, InvCount As Integer = 0
            If ValidateIRMarks1("FPS", True, FPSFolder, XMLFile, GenIRMark, InvSp, InvCount, Nothing, Nothing) Then
                SubmitXML(XMLConts, XMLFile, RC)
            ElseIf InvCount > 0 Then
                ' A positive InvCount is useless without the flag array, so the method exits
                ' quietly.
                If InvSp Is Nothing Then Exit Sub
                Dim X() As String = Nothing, XF() As String = Nothing, XCnt As Long = 0, XRC As Integer = 0
                For I As Integer = 0 To UBound(InvSp)
                    If InvSp(I) Then
                        ' Each flagged entry grows both arrays by one slot. X collects file names
                        ' and XF collects contents, matching the xml and FN parameter order used
                        ' at the SubmitXML call.
                        ReDim Preserve X(XCnt), XF(XCnt)
                        X(XCnt) = XMLFile(I) : XF(XCnt) = XMLConts(I)
                        XCnt += 1
                        XRC += SubRC(I)
                    End If
                Next
                If XCnt <= 0 Then Exit Sub
                ' KeepFlagged receives the same InvSp, so the Gen arrays and Stats stay aligned
                ' with the reduced file lists before submission.
                KeepFlagged(InvSp, GenClass, GenIRMark, GenMinDt, GenMaxDt, GenOffNo, GenOffRef, Stats)
                SubmitXML(XF, X, XRC)
            End If
        Else
            ' Without a split, only the first file and the first IR mark are validated.
            If ValidateIRMarks1("FPS", True, FPSFolder, XMLFile(0), GenIRMark(0)) Then
                SubmitXML(XMLConts, XMLFile, RC)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Overload that carries a per-file sender in S and an AutoClose flag. Properties.PerformTest
    ''' must pass first, and BypassCheck submits everything without IR mark validation.
    ''' </summary>
    Public Sub AutoSub(XMLFile() As String, XMLConts() As String, S() As String, SubRC() As Integer, AutoClose As Boolean)

        If XMLFile Is Nothing Then Exit Sub
        If Not Properties.PerformTest(AppDataPath, GenOffNo, GenOffRef, RecCount) Then Exit Sub

        Dim InvSp() As Boolean = Nothing, InvCount As Integer = 0
        If BypassCheck Then
            SubmitXML(XMLConts, XMLFile, S, RC, AutoClose)
        ElseIf ValidateIRMarks1("FPS", True, FPSFolder, XMLFile, GenIRMark, InvSp, InvCount, Nothing, Nothing) Then
            SubmitXML(XMLConts, XMLFile, S, RC, AutoClose)
        ElseIf InvCount > 0 Then
            If InvSp Is Nothing Then Exit Sub
            Dim X() As String = Nothing, XF() As String = Nothing, XCnt As Long = 0, XRC As Integer = 0, XS() As String = Nothing
            For I As Integer = 0 To UBound(InvSp)
                If InvSp(I) Then
                    ' XS grows in step with X and XF, so each resubmitted file keeps its own
                    ' sender.
                    ReDim Preserve X(XCnt), XF(XCnt), XS(XCnt)
                    X(XCnt) = XMLFile(I) : XF(XCnt) = XMLConts(I)
                    XS(XCnt) = S(I) : XRC += SubRC(I)
                    XCnt += 1
                End If
            Next
            If XCnt > 0 Then
                KeepFlagged(InvSp, GenClass, GenIRMark, GenMinDt, GenMaxDt, GenOffNo, GenOffRef, Stats)
                SubmitXML(XF, X, XS, XRC, AutoClose)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Configures a cSubmit from this import's folders, sender and Gen arrays. HMRCSubmitXMLString
    ''' then returns one success flag per file in FN.
    ''' </summary>
    Private Sub SubmitXML(ByRef xml() As String, ByRef FN() As String, ByRef RC As Integer)
        '******************************************************************************************
        '*** Create Remit and Submit XML
        '******************************************************************************************

        Dim S As New cSubmit

        '****************************************************************************************
        '*** Get ready to call Submission routine
        Dim StatsText As String = "Report Type: Full Payment Submission" & vbNewLine & "No Records: " & RC
        Dim RecFile() As String = Nothing

        S.ComsFldr = Properties.XMLComsFldr("FPS")
        S.AppPath = AppDataPath
        S.RegPath = APP_REF
        S.DOCDESC = "FPS"
        S.SubTyp = SubTyp

        S.IsVista = IsVista
        S.Sender = SenderID
        ' CorrID gets one slot per entry of FN, so FN must not be Nothing when this runs.
        ReDim S.CorrID(UBound(FN))

        S.GenClass = GenClass
        S.GenIRMark = GenIRMark
        S.GenMaxDt = GenMaxDt
        S.GenMinDt = GenMinDt
        S.GenOffNo = GenOffNo
        S.GenOffRef = GenOffRef
        S.Stats = Stats

        Dim Success() As Boolean = S.HMRCSubmitXMLString(SubmitStatistics, MoveReceipt,
                                                             Properties.SubServer, xml, FPSFolder,
                                                             FN, StatsText, "FPS", RecFile, False)
        ' Import files are deleted only when every file succeeded, but receipts are kept as soon
        ' as any one file succeeds.
        If IsAllTrue(Success) Then
            Submitted = True
            DeleteImportFiles()
        End If
        ' Receipt files are kept if at least one submission succeeded, even when Submitted stays
        ' False.
        If Array.Exists(Success, AddressOf IsTrue) Then Me.RecFile = RecFile

    End Sub

    ''' <summary>
    ''' Same flow as the other SubmitXML overload, except each file has its own sender from S and
    ''' CloseScreen is passed through to the submission screen.
    ''' </summary>
    Private Sub SubmitXML(ByRef xml() As String, ByRef FN() As String, S() As String, fRC As Long, CloseScreen As Boolean)
        '******************************************************************************************
        '*** Create Remit and Submit XML
        '******************************************************************************************

        Dim X As New cSubmit

        '****************************************************************************************
        '*** Get ready to call Submission routine
        Dim RecFile() As String = Nothing
        ' The record count shown in the statistics text is the summed count supplied by the
        ' caller.
        Dim StatsText As String = "Report Type: Full Payment Submission" & vbNewLine & "No Records: " & fRC
        X.ComsFldr = Properties.XMLComsFldr("FPS")
        X.AppPath = AppDataPath
        X.RegPath = APP_REF
        X.DOCDESC = "FPS"
        X.SubTyp = SubTyp
        X.IsVista = IsVista
        ' Senders takes the per-file array in place of the single SenderID used by the other
        ' overload.
        X.Senders = S
        ReDim X.CorrID(UBound(FN))
        X.GenClass = GenClass
        X.GenIRMark = GenIRMark
        X.GenMaxDt = GenMaxDt
        X.GenMinDt = GenMinDt
        X.GenOffNo = GenOffNo
        X.GenOffRef = GenOffRef
        X.Stats = Stats

        Dim Success() As Boolean = X.HMRCSubmitXMLString(SubmitStatistics, MoveReceipt,
                                                             Properties.SubServer, xml, FPSFolder,
                                                             FN, StatsText, "FPS", RecFile, CloseScreen)

        If IsAllTrue(Success) Then
            Submitted = True
            DeleteImportFiles()
        End If
        If Array.Exists(Success, AddressOf IsTrue) Then Me.RecFile = RecFile


    End Sub
#End Region

#Region "Calculations"

    'Tax, NI, and Titheable DEA calculations and their checks

#Region "Calculations u"

    ''' <summary>
    ''' Returns True at once when DoCalcs is off. Otherwise, for each enabled calculation it records
    ''' every missing required column through AddStrings and creates the matching calculator from
    ''' RatesFile. All missing names are reported in one message and False is returned. Calculators
    ''' are still created even when columns are missing.
    ''' </summary>
    Private Function HasCalcColumns() As Boolean

        If Not DoCalcs Then Return True

        Dim CalcCols As String = ""
        Dim HasCols As Boolean = True
        If CalcTax Then
            'check for relevant columns
            If Not HasColumn("PrevPayInEmp") Then CalcCols = AddStrings(CalcCols, "Previous Pay In This Employment") : HasCols = False
            If Not HasColumn("PrevTaxInEmp") Then CalcCols = AddStrings(CalcCols, "Previous Tax In This Employment") : HasCols = False
            'set up tax calculator
            TaxObj = New CTaxCalc
            TaxObj.InitXML(RatesFile)
        End If
        If CalcNI Then
            'check for relevant columns
            If Not HasColumn("PrevEmployeeNICToDate1") Then CalcCols = AddStrings(CalcCols, "Prev Employee NIC To Date 1") : HasCols = False
            If Not HasColumn("PrevEmployeeNICToDate2") Then CalcCols = AddStrings(CalcCols, "Prev Employee NIC To Date 2") : HasCols = False
            If Not HasColumn("PrevEmployeeNICToDate3") Then CalcCols = AddStrings(CalcCols, "Prev Employee NIC To Date 3") : HasCols = False
            If Not HasColumn("PrevEmployeeNICToDate4") Then CalcCols = AddStrings(CalcCols, "Prev Employee NIC To Date 4") : HasCols = False
            If Not HasColumn("PrevEmployerNICToDate1") Then CalcCols = AddStrings(CalcCols, "Prev Employer NIC To Date 1") : HasCols = False
            If Not HasColumn("PrevEmployerNICToDate2") Then CalcCols = AddStrings(CalcCols, "Prev Employer NIC To Date 2") : HasCols = False
            If Not HasColumn("PrevEmployerNICToDate3") Then CalcCols = AddStrings(CalcCols, "Prev Employer NIC To Date 3") : HasCols = False
            If Not HasColumn("PrevEmployerNICToDate4") Then CalcCols = AddStrings(CalcCols, "Prev Employer NIC To Date 4") : HasCols = False
            'set up NI calculator
            NIObj = New CNICalcs
            NIObj.InitXML(RatesFile)
        End If
        If CalcSL Then
            'check for relevant columns
            If Not HasColumn("CalcStudLoanDeds") Then CalcCols = AddStrings(CalcCols, "Calc Student Loan Deductions") : HasCols = False
            If Not HasColumn("PrevStudLoanRec") Then CalcCols = AddStrings(CalcCols, "Prev Student Loan Recovered") : HasCols = False
            If Not HasColumn("Employment.Payment.StudentLoanRecovered.PlanType") Then CalcCols = AddStrings(CalcCols, "Student Loan Plan Type") : HasCols = False
            'if NIObj is nothing - i.e. we didn't set up a NI object within the earlier for NI calcs
            'then set up any appropriate NI calculator
            If NIObj Is Nothing Then
                NIObj = New CNICalcs
                NIObj.InitXML(RatesFile)
            End If
        End If
        If CalcDEA Then
            'check for relevant columns
            If Not HasColumn("DirectEarningsAttachment") Then CalcCols = AddStrings(CalcCols, "Direct Earnings Attachment") : HasCols = False
            If Not HasColumn("DEARate") Then CalcCols = AddStrings(CalcCols, "DEA Rate") : HasCols = False
            If Not HasColumn("GrossEarningsforDEA") Then CalcCols = AddStrings(CalcCols, "Gross Earnings for DEA") : HasCols = False
            'set up DEA calculator
            If DEAObj Is Nothing Then
                DEAObj = New cDEACalc
                DEAObj.InitXML(RatesFile)
            End If
        End If
        If Not HasCols Then
            MsgBox("The selected file does not contain the following columns." & vbNewLine & CalcCols, MsgBoxStyle.Exclamation, "Validate File")
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' The upper-cased name is looked up in Keys to get a DCols index. A SrcCol of zero or more
    ''' means the column was mapped from the source file, and a negative value means it is absent.
    ''' </summary>
    Private Function HasColumn(N As String) As Boolean
        Dim S As Long = Keys(UCase(N))
        If DCols(S).SrcCol >= 0 Then Return True Else Return False
    End Function

    ''' <summary>
    ''' Joins with a newline only between items. For example, "" plus "A" gives "A", and "A" plus
    ''' "B" gives "A", a newline, then "B".
    ''' </summary>
    Private Function AddStrings(S1 As String, S2 As String) As String
        Dim S As String = S1
        If S <> "" Then S &= vbNewLine
        S &= S2
        Return S
    End Function
#End Region

    ''' <summary>
    ''' Works only on Payts(0). Returns False and leaves R untouched when the tax code is invalid
    ''' for UseTaxYearEnd and the regime, when the payment date is not a date, or when the pay
    ''' frequency is invalid. Otherwise it calls TaxObj.CalcPAYE and writes this period's tax and
    ''' the updated totals.
    ''' </summary>
    Private Function TaxCalc(ByRef R As FPSRow) As Boolean
        'check tax code
        Dim OK As Boolean = False

        If Not ValidTaxCode(R.Payts(0).EtPymtTaxCode, UseTaxYearEnd, R.Payts(0).EtPymtTaxRegime) _
            OrElse Not IsDate(R.Payts(0).EtPymtPmtDate) Then
        ElseIf Not ValidPayFreq(R.Payts(0).EtPymtPayFreq) Then
        Else
            Dim PP As String
            PP = R.Payts(0).EtPymtPayFreq
            Dim YTDPay As Decimal, YTDTax As Decimal, PayThisPe As Decimal, TaxThisPE As Decimal
            ' Year-to-date pay and tax combine this employment and the previous one. For example,
            ' 1000 in this employment plus 500 from the previous one gives 1500.
            YTDPay = CDecS(R.Payts(0).PrevPayInEmp) + CDecS(R.Payts(0).PrevPayInPrevEmp)
            YTDTax = CDecS(R.Payts(0).PrevTaxInEmp) + CDecS(R.Payts(0).PrevTaxInPrevEmp)
            PayThisPe = CDecS(R.Payts(0).EtPymtTaxablePay)
            TaxThisPE = 0

            Dim W4 As Short = 0
            Dim PN As Short = CDecI(R.Payts(0).EtPymtPeriodsCovered)
            Dim Period As String = GetPeriodForTaxCalc(PP)
            ' GetPeriodForTaxCalc passes IR and IO through unchanged, so both reach this branch
            ' and are calculated as weekly with one period. On a non-cumulative basis, the week
            ' number is also overridden into W4.
            If Period = "IR" Or Period = "IO" Then       '*** This is used for IR when T and BNC
                If SToB(R.Payts(0).EtPymtTaxCodeBasisNonCumulative) Then
                    If Period = "IO" Then
                        Period = "W"
                        W4 = WeekNoOverride(R)
                        PN = 1
                    ElseIf Period = "IR" Then
                        Period = "W"
                        W4 = WeekNoOverridePP(R)
                        PN = 1
                    End If
                Else
                    Period = "W"
                    PN = 1
                End If
            End If
            Dim PeNo As Integer
            ' The period number is the month number when that field is numeric; otherwise the week
            ' number is used.
            If IsNumeric(R.Payts(0).EtPymtMonthNo) Then
                PeNo = CDecI(R.Payts(0).EtPymtMonthNo)
            Else
                PeNo = CDecI(R.Payts(0).EtPymtWeekNo)
            End If
            Dim LstMon As Integer = 0
            ' LastMonthNo returns 0 when the previous payment date is blank or not a date.
            LstMon = LastMonthNo(PP, R.Payts(0).PrevPaymentDate)
            TaxObj.CalcPAYE(R.Payts(0).EtPymtTaxCode, CDate(R.Payts(0).EtPymtPmtDate), SToB(R.Payts(0).EtPymtTaxCodeBasisNonCumulative),
                                                Period, PeNo,
                                                YTDPay, YTDTax, PayThisPe, 0, TaxThisPE, PN, W4, LstMon)
            R.Payts(0).EtPymtTaxDeductedOrRefunded = Format(TaxThisPE, "0.00")
            ' Unlike the year-to-date figures passed to CalcPAYE, these totals exclude previous
            ' employment. For example, 1000 earlier in this employment plus 250 this period gives
            ' "1250.00".
            R.Payts(0).EtFTDTaxablePay = Format(CDecS(R.Payts(0).PrevPayInEmp) + PayThisPe, "0.00")
            R.Payts(0).EtFTDTotalTax = Format(CDecS(R.Payts(0).PrevTaxInEmp) + TaxThisPE, "0.00")
            OK = True
        End If

        Return OK

    End Function

    ''' <summary>
    ''' Unrecognised codes, including IR and IO, are returned unchanged, and TaxCalc relies on that
    ''' behaviour.
    ''' </summary>
    Public Function GetPeriodForTaxCalc(PP As String) As String
        Select Case UCase(PP)
            Case "W1" : Return "W"
            Case "W2" : Return "TW"
            Case "W4" : Return "FW"
            Case "M1" : Return "M"
            Case "M3" : Return "Q"
            Case "M6" : Return "S"
            Case "MA" : Return "A"
        End Select
        Return PP
    End Function

    ''' <summary>
    ''' Any code not listed, including MA, is named "Annually".
    ''' </summary>
    Public Function GetPeriod(PP As String) As String
        Select Case UCase(PP)
            Case "W1" : Return "Weekly"
            Case "W2" : Return "Two Weekly"
            Case "W4" : Return "Four Weekly"
            Case "M1" : Return "Monthly"
            Case "M3" : Return "Three Monthly"
            Case "M6" : Return "Six Monthly"
            Case "IR" : Return "Irregular"
            Case "IO" : Return "One-off"
            Case Else
                Return "Annually"
        End Select
    End Function

    ''' <summary>
    ''' The date string is converted implicitly when passed on. Weekly-type codes are routed to
    ''' CalcPerNoW and all other codes to CalcPerNoM.
    ''' </summary>
    Private Function LastMonthNo(FREQ As String, Dt As String) As Integer
        '-----------------------------------------------------------------------------------
        '*** Purpose: To find out which month we are in
        '-----------------------------------------------------------------------------------
        '*** Parameters: The Frequency and Date
        '-----------------------------------------------------------------------------------
        '*** Returns: The month number
        '-----------------------------------------------------------------------------------
        Dim MonthNo As Integer = 0
        '-----------------------------------------------------------------------------------
        '*** Exit if blank or invalid Date
        '-----------------------------------------------------------------------------------
        If Not IsDate(Dt) Then
            Exit Function
        End If
        '-----------------------------------------------------------------------------------
        '*** If frequency weekly get weekno
        '-----------------------------------------------------------------------------------
        Select Case FREQ
            Case "W", "TW", "FW", "W1", "W2", "W4"
                MonthNo = CalcPerNoW(FREQ, Dt)
            Case Else
                MonthNo = CalcPerNoM(FREQ, Dt)
        End Select
        Return MonthNo
    End Function

    ''' <summary>
    ''' MA gives 52. Otherwise the first character is the interval and the second digit is the
    ''' multiple, treated as 1 when it is zero or not a digit. Only M codes pass their multiple on,
    ''' so "M3" calls CalcWeekNo with 3, while "W4" calls it with 1.
    ''' </summary>
    Private Function CalcPerNoW(PP As String, Dt As Date) As Integer
        If PP <> "MA" Then
            Dim Interval As String = Mid(PP, 1, 1)
            Dim Intervals As Integer = Val(Mid(PP, 2, 1))
            If Intervals = 0 Then Intervals = 1
            If Interval = "M" Then
                Return CalcWeekNo(Dt, Intervals)
            Else
                Return CalcWeekNo(Dt, 1)
            End If
        Else
            Return 52
        End If
    End Function

    ''' <summary>
    ''' MA gives 12. "M3" calls CalcMonthNo with 3, while a code such as "IR" reads its second
    ''' character as 0, so it becomes 1 and CalcMonthNo is called with 1.
    ''' </summary>
    Private Function CalcPerNoM(PP As String, Dt As Date) As Integer
        If PP <> "MA" Then
            Dim Interval As String = Mid(PP, 1, 1)
            Dim Intervals As Integer = Val(Mid(PP, 2, 1))
            If Intervals = 0 Then Intervals = 1
            If Interval = "M" Then
                Return CalcMonthNo(Dt, Intervals)
            Else
                Return CalcMonthNo(Dt, 1)
            End If
        Else
            Return 12
        End If
    End Function

#End Region

End Class
