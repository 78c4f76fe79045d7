Imports AlveNia
Imports VELROLIXDataClasses
Imports DorveTor
Imports VELROLIXBase
Imports System.Windows.Forms
Imports VELROLIXSubmissions

Partial Public Class cFPSImport
    Inherits VELROLIXBase._IImport

    ''' <summary>
    ''' Gathers the unsubmitted employees of each payroll that needs a submission and whose tax year
    ''' ends in UseTaxYearEnd, grows Rows to hold them, and fills each new row through
    ''' LoadEmployeeDetails2013. On success RC is left as the row count, or 0 when nothing was
    ''' added. Any exception is shown in a message box and reported as False.
    ''' </summary>
    Private Function LoadPayrollFile2013(DataCon As DataConnection) As Boolean
        Try
            Dim EmpCnt As Long = 0
            ' EmpCnt is later used as the progress bar's maximum, so it is taken to be the
            ' employee total across all the returned payrolls.
            Dim PIDs() As Long = DataCon.GetPayrollsThatReqSubs(EmpCnt)
            ' No payroll needs a submission, so the call returns success before RC or Rows are
            ' touched.
            If PIDs Is Nothing Then Return True
            RC = 0

            Dim NewRecsStartInd As Integer
            Dim AddedRecs As Boolean = False

            For T As Integer = 0 To PIDs.Length - 1
                Dim Pay As Payroll = DataCon.GetPayroll(PIDs(T), Nothing)

                ' The tax year end defaults to the one containing today. It is replaced by the
                ' payroll's own stored end date when that is set.
                Dim UseCurrTaxYrEndDate As String = GlobalProcs.FormatXD(Misc.GetTaxYrEndDate(Now().Date))
                If Pay.CurrTaxYrEndDate <> "" Then UseCurrTaxYrEndDate = Pay.CurrTaxYrEndDate
                ' CDate throws on an unparsable stored date, and the Catch below turns that into a
                ' message box and False.
                Dim CntTaxYrEnd As Integer = CDate(UseCurrTaxYrEndDate).Year
                ' Payrolls in any other tax year are skipped entirely and add no rows.
                If CntTaxYrEnd = Me.UseTaxYearEnd Then
                    Dim newTYED As Date
                    ' The start date falls back to CurrentTaxYearStartDate. If the payroll's end
                    ' date parses, the start is the day after it, one year back. For example, 5
                    ' April 2014 gives 6 April 2014, which becomes 6 April 2013. When parsing
                    ' fails, newTYED keeps the default Date value and is passed on like that.
                    Dim bd As Date = Me.CurrentTaxYearStartDate
                    If Date.TryParse(Pay.CurrTaxYrEndDate, newTYED) Then
                        bd = newTYED.AddDays(1).AddYears(-1)
                    End If
                    Dim Emps As Employee() = DataCon.GetNonSubmiittedEmployees(PIDs(T))
                    If Not Emps Is Nothing Then
                        Dim RecsToAdd As Integer = Emps.Length

                        ' New rows go after the existing ones. For example, with RC = 3 and 5
                        ' employees, Rows becomes 0..7, RC becomes 8, and the new indices are
                        ' 3..7.
                        NewRecsStartInd = RC
                        ReDim Preserve Rows(RC + RecsToAdd - 1)
                        RC = Rows.Length

                        Dim UsProgB As Boolean = False
                        ' The progress bar is only used when more than 50 employees, across all
                        ' the payrolls, need submitting and a bar has been assigned.
                        If EmpCnt > 50 And Not Me.ProgBar Is Nothing Then
                            UsProgB = True
                            Me.ProgBar.Minimum = 0
                            Me.ProgBar.Maximum = EmpCnt
                            Me.ProgBar.Value = 0
                            Me.ProgBar.Visible = True
                        End If
                        For U As Integer = 0 To Emps.Length - 1
                            If UsProgB Then Me.ProgBar.Value = NewRecsStartInd + U
                            ' Each employee is written into its own new slot in Rows, and that
                            ' slot's overall index is passed along with it.
                            LoadEmployeeDetails2013(DataCon, PIDs(T), Emps(U), Rows(NewRecsStartInd + U), NewRecsStartInd + U, Pay, bd, newTYED)
                            If UsProgB Then Me.ProgBar.Value = U + 1
                        Next U
                        If UsProgB Then Me.ProgBar.Value = RC
                        AddedRecs = True
                    Else
                        ' A payroll with no unsubmitted employees resets RC to 0, but only while
                        ' no earlier payroll has added rows.
                        If Not AddedRecs Then RC = 0
                    End If
                End If
            Next T
            ' RC ends as Rows.Length only when this run added rows. Otherwise it is 0, even if
            ' Rows still holds older entries.
            If AddedRecs And Not Rows Is Nothing Then
                RC = Rows.Length
            Else
                RC = 0
            End If

            Return True
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "   Full Payment Submission")
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Walks PR in order, grouping records by the tax year start of their PmtDate. It returns True
    ''' at the first record that opens a new tax year group (the first record included) and is not
    ''' Submitted. For example, records in 2013-14 (submitted), 2013-14 (unsubmitted) and 2014-15
    ''' (unsubmitted) give True only at the third. An empty array has upper bound -1, so the loop is
    ''' skipped and the result is False.
    ''' </summary>
    Private Function RequirePartnerDetails(PR() As cFPSImport.PRecs) As Boolean
        Dim Cnt As Integer = 0
        Dim CurrentTaxYearBeginDate As Date
        Dim RequirePD As Boolean = False
        For N As Integer = 0 To PR.GetUpperBound(0)
            If N = 0 Then
                CurrentTaxYearBeginDate = GetTaxYrStartDate(PR(N).PmtDate)
                If Not PR(N).Submitted Then
                    RequirePD = True
                    Exit For
                Else
                    Cnt = 1
                End If
            Else
                Dim T As Date = GetTaxYrStartDate(PR(N).PmtDate)
                If T <> CurrentTaxYearBeginDate Then
                    CurrentTaxYearBeginDate = T
                    If Not PR(N).Submitted Then
                        RequirePD = True
                        Exit For
                    Else
                        Cnt = 1
                    End If
                Else
                    Cnt = Cnt + 1
                End If
            End If
        Next N
        Return RequirePD
    End Function

    ''' <summary>
    ''' True when an unsubmitted record has a positive ASPP year-to-date that was not positive on
    ''' the record before it, or that is on the first record. For example, values 0, 120, 240 with
    ''' index 1 unsubmitted give True. If only index 2 is unsubmitted, the result is False because
    ''' 120 precedes it. A Nothing array gives False.
    ''' </summary>
    Private Function RequirePD(R() As PRecs) As Boolean
        Dim ReqPD As Boolean = False
        If Not R Is Nothing Then
            For U As Integer = 0 To R.Length - 1
                If Not R(U).Submitted Then
                    If Converters.CDecS(R(U).EtPymtASPPYTD) > 0 Then
                        If U = 0 OrElse Converters.CDecS(R(U - 1).EtPymtASPPYTD) <= 0 Then ReqPD = True
                    End If
                End If
            Next U
        End If
        Return ReqPD
    End Function

    Private Function SaveSubRec(RecID As String) As Boolean
        Try
            ' The sender's deferred date is cleared before the employee is marked submitted. An
            ' exception in either call shows a message box and returns False.
            Dim tSenderID As Long = m_DataCon.GetSenderIDforSub(RecID)
            m_DataCon.ClearDefDate(tSenderID)

            m_DataCon.SetEmployeeSubmitted(CDecI(RecID))
            Return True
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "   Full Payment Submission")
            Return False
        End Try
    End Function
    Private Function ClearSubRec(RecID As String) As Boolean
        Try
            ' RecID is converted with CDecI, so a non-numeric id raises here and is reported
            ' through the message box.
            m_DataCon.ClearSubmitted(CDecI(RecID))
            Return True
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "   Full Payment Submission")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The public wrappers discard the Boolean result, so callers learn of a failure only from the
    ''' message box.
    ''' </summary>
    Public Sub SetSubmitted(RecID As String)
        SaveSubRec(RecID)
    End Sub
    Public Sub ClearSubmitted(RecID As String)
        ClearSubRec(RecID)
    End Sub

    ''' <summary>
    ''' P is ByRef so the caller's PDETS receives the header values.
    ''' </summary>
    Private Sub SetUpEmpHdr(ByRef P As cFPSImport.PDETS, E As Employee, OPID As String, NPID As String)

        If Me.IsPensions Then
            P.EtOccPenInd = "yes"
        End If

        ' A pension death benefit that is wholly non-taxable (taxable amount 0, non-taxable above
        ' 0) records only the bereaved flag with a "0.00" amount and a blank start date. The
        ' remaining starter data is then skipped.
        Dim AddROtherData As Boolean = True
        If Me.IsPensions Then
            If Not SToB(E.NoStarter) Then
                If E.RegPaytTyp = "DEATHBEN" Then
                    If CDecS(E.RegTxblAmt) = 0 AndAlso CDecS(E.RegNonTxblAmt) > 0 Then
                        P.EtStrOccPensionBereaved = E.Bereaved
                        P.EtStrOccPensionAmount = "0.00"
                        P.EtStrStartDate = ""
                        AddROtherData = False
                    End If
                End If

            End If
        End If
        ' Starter details are copied only when the employee is not flagged NoStarter and has a
        ' non-empty start date.
        If AddROtherData AndAlso Not SToB(E.NoStarter) Then
            If E.StartDate <> "" Then
                P.EtStrStartDate = toDBDt(E.StartDate)
                P.EtStrStartDec = E.StartDec
                P.EtStrStudentLoan = E.SrtrStudentLoan
                P.HasPostGrad = E.StrPostGradLoan
                P.EtStrSecondedStayOver6Months = E.Stay183DaysOrMore
                P.EtStrSecondedStayLessThan6Months = E.StayLessThan183Days
                P.EtStrSecondedInOutUK = E.InOutUK
                P.EtStrSecondedEEACommCit = E.EEACitizen
                P.EtStrSecondedEPM6 = E.EPM6
                If Me.IsPensions Then
                    P.EtStrOccPensionBereaved = E.Bereaved
                    P.EtStrOccPensionAmount = E.occPenAmount
                End If
            End If
        End If

        P.EtPayId = NPID
        ' The changed-ID indicator needs both IDs non-empty and different. For example, "A1" then
        ' "A2" gives "yes" with old ID "A1", while "" then "A2" leaves both fields blank.
        If (NPID <> OPID) And (OPID <> "") And (NPID <> "") Then
            P.EtPayIdChgdPayrollIdChangedIndicator = "yes"
            P.EtPayIdChgdOldPayrollId = OPID
        Else
            P.EtPayIdChgdPayrollIdChangedIndicator = ""
            P.EtPayIdChgdOldPayrollId = ""
        End If

        If SToB(E.PaymentToNonInd) Then
            P.EtPaymentToANonIndividual = "yes"
        Else
            P.EtPaymentToANonIndividual = ""
        End If
        P.EtLeavingDate = toDBDt(E.LeavingDate)
        P.EtLeavingDateSubmitted = E.LeavingDateSubmitted
        P.EtOffPayrollWorker = E.OffPRWrkr

    End Sub
    ''' <summary>
    ''' Taxable pay and total tax are always written, even when zero. The other year-to-date figures
    ''' are blank when zero unless IncludeIfRefund is set.
    ''' </summary>
    Private Sub SetUpEmpHdrFTD(ByRef P As cFPSImport.PDETS, FTD As CalcHdrYTD, IncludeIfRefund As Boolean)
        P.EtFTDTaxablePay = Format(FTD.TaxablePay, "0.00")
        P.EtFTDTotalTax = Format(FTD.TotalTax, "0.00")
        P.EtFTDStudentLoansTD = formatNZ(FTD.StudentLoans, "0.00", IncludeIfRefund)
        ' A negative postgraduate total leaves PostGradTD at whatever P already held.
        If FTD.PostGradLoans >= 0 Then
            P.PostGradTD = (formatNZ(FTD.PostGradLoans, "0.00", IncludeIfRefund))
        End If

        P.EtFTDBenefitsTaxedViaPayrollYTD = formatNZ(FTD.BenefitsTaxedViaPayroll, "0.00", IncludeIfRefund)
        P.EtFTDEmpeePenContribnsPaidYTD = formatNZ(FTD.EmpeePenContribnsPaid, "0.00", IncludeIfRefund)
        P.EtFTDEmpeePenContribnsNotPaidYTD = formatNZ(FTD.EmpeePenContribnsNotPaid, "0.00", IncludeIfRefund)

    End Sub

    ''' <summary>
    ''' Zero becomes "" unless IncludeIfRefund is set. For example, 0 gives "", 0 with the flag
    ''' gives "0.00", and 12.5 gives "12.50".
    ''' </summary>
    Private Function formatNZ(D As Decimal, frmt As String, IncludeIfRefund As Boolean) As String
        If D = 0 AndAlso Not IncludeIfRefund Then Return ""
        Return Format(D, frmt)
    End Function
    Private Function formatNZ(D As String, frmt As String, IncludeIfRefund As Boolean) As String
        Return formatNZ(CDecS(D), frmt, IncludeIfRefund)
    End Function

    Private Sub SetUpPayment(ByRef P As cFPSImport.PDETS, PR As cFPSImport.PRecs, FTD As cFPSImport.CalcHdrYTD, IsFeMale As Boolean, WPPC As String)
        P.WorkplacePostcode = WPPC

        ' Irregular employment is flagged only for pay frequency "IR".
        P.EtIrrEmp = IIf(PR.EtPymtPayFreq = "IR", "yes", "")

        P.EtNIliabDirectorsNIC = PR.EtNIliabDirectorsNIC
        P.EtNIliabTaxWkOfApptOfDirector = PR.EtNIliabTaxWkOfApptOfDirector

        P.EtPymtBacsString = PR.EtPymtBacsString
        P.EtPymtBacsOrigSortCode = PR.EtPymtBacsOrigSortCode
        P.EtPymtBacsRecSortCode = PR.EtPymtBacsRecSortCode
        P.EtPymtBacsAmountInPence = PR.EtPymtBacsAmountInPence
        ' The hash is computed from the values just copied into P, so it matches the BACS fields P
        ' carries.
        P.EtPymtBacsHashCode = GenBHash(P.EtPymtBacsString, P.EtPymtBacsOrigSortCode, P.EtPymtBacsRecSortCode, P.EtPymtBacsAmountInPence)

        P.EtPymtPayFreq = PR.EtPymtPayFreq
        P.EtPymtPmtDate = toDBDt(PR.EtPymtPmtDate)
        P.EtPymtLateReason = PR.EtPymtLateReason
        P.EtPymtWeekNo = PR.EtPymtWeekNo
        P.EtPymtMonthNo = PR.EtPymtMonthNo

        ' Frequencies "IR" and "IO" always report one period covered.
        If PR.EtPymtPayFreq = "IR" Or PR.EtPymtPayFreq = "IO" Then
            P.EtPymtPeriodsCovered = 1
        Else
            P.EtPymtPeriodsCovered = PR.EtPymtPeriodsCovered
        End If

        P.EtPymtAggregatedEarnings = PR.EtPymtAggregatedEarnings
        P.EtPymtPmtAfterLeaving = PR.EtPymtPmtAfterLeaving
        P.EtPymtHoursWorked = PR.EtPymtHoursWorked

        P.EtPymtTaxCode = PR.EtPymtTaxCode
        P.EtPymtTaxCodeBasisNonCumulative = PR.EtPymtTaxCodeBasisNonCumulative

        P.EtPymtTaxablePay = PR.EtPymtTaxablePay

        P.EtPymtNonTaxOrNICPmt = formatNZ(PR.EtPymtNonTaxOrNICPmt, "0.00", False)
        ' Deductions from net pay combine three strings: the stored deductions, the unpaid
        ' employee pension contributions and DEA.
        P.EtPymtDednsFromNetPay = formatNZ(addValStrings(PR.EtPymtDednsFromNetPay, PR.EtPymtEmpeePenContribnsNotPaid, PR.DEA), "0.00", False)
        P.EtPymtPayAfterStatDedns = PR.EtPymtPayAfterStatDedns

        P.EtPymtBenefitsTaxedViaPayroll = formatNZ(PR.EtPymtBenefitsTaxedViaPayroll, "0.00", False)
        P.EtPymtEmpeePenContribnsPaid = formatNZ(PR.EtPymtEmpeePenContribnsPaid, "0.00", False)

        P.EtPymtItemsSubjectToClass1NIC = formatNZ(PR.EtPymtItemsSubjectToClass1NIC, "0.00", False)
        ' The Class 1A year-to-date and the postgraduate loan amount keep a zero value when the
        ' payment is refunded.
        P.EtPymtClass1ANICsYTD = formatNZ(FTD.Class1ANNICsYTD, "0.00", PR.Refunded)
        P.EtPymtEmpeePenContribnsNotPaid = formatNZ(PR.EtPymtEmpeePenContribnsNotPaid, "0.00", False)

        P.EtPymtStudentLoanRecovered = formatNZ(PR.EtPymtStudentLoanRecovered, "0.00", False)
        If CDecS(PR.EtPymtPostGradLoanRecovered) <> 0 Then
            P.PostGrad = formatNZ(PR.EtPymtPostGradLoanRecovered, "0.00", PR.Refunded)
        End If

        P.EtPymtStudentLoanPlanType = PR.slPlanType

        P.EtPymtTaxDeductedOrRefunded = PR.EtPymtTaxDeductedOrRefunded

        P.EtPymtOnStrike = PR.EtPymtOnStrike
        P.EtPymtUnpaidAbsence = PR.EtPymtUnpaidAbsence

        ' Statutory payment year-to-date totals are sent only for non-pension payrolls, and SMP
        ' only when IsFeMale is set.
        If Not Me.IsPensions Then
            P.EtPymtSSPYTD = Format(FTD.SSPYTD, "0.00")
            If IsFeMale Then P.EtPymtSMPYTD = Format(FTD.SMPYTD, "0.00")
            P.EtPymtOSPPYTD = Format(FTD.OSPPYTD, "0.00")
            P.EtPymtSAPYTD = Format(FTD.SAPYTD, "0.00")
            P.EtPymtASPPYTD = Format(FTD.ASPPYTD, "0.00")
            P.EtPymtSPBPYTD = Format(FTD.SPBPYTD, "0.00")
            P.SNCPYTD = Format(FTD.SNCPYTD, "0.00")
        End If

        P.EtPymtTrivialCommutationPayment1 = FormatCS(PR.EtPymtTrivialCommutationPayment1)
        P.EtPymtTrivialCommutationPayment2 = FormatCS(PR.EtPymtTrivialCommutationPayment2)
        P.EtPymtTrivialCommutationPayment3 = FormatCS(PR.EtPymtTrivialCommutationPayment3)

        P.EtPymtTrivialCommutationPaymentType1 = PR.EtPymtTrivialCommutationPaymentType1
        P.EtPymtTrivialCommutationPaymentType2 = PR.EtPymtTrivialCommutationPaymentType2
        P.EtPymtTrivialCommutationPaymentType3 = PR.EtPymtTrivialCommutationPaymentType3

        ' The flexible pension fields are cleared first so that only the flags valid for the year
        ' are filled in. In 2016 only the flexible access flag applies. From 2017 the death
        ' benefit flag and the drawdown amounts apply too, and from 2018 the serious ill health
        ' flag as well.
        P.FlexiblyAccessingPensionRights = ""
        P.PensionDeathBenefit = ""
        P.FlexibleDrawDownTaxablePayment = ""
        P.FlexibleDrawDownNonTaxablePayment = ""
        If Me.UseTaxYearEnd = 2016 Then
            If SToB(PR.FAPR) Then
                P.FlexiblyAccessingPensionRights = "yes"
            End If
        ElseIf Me.UseTaxYearEnd >= 2017 Then
            If Me.UseTaxYearEnd >= 2018 And SToB(PR.SerIllHealth) Then
                P.SerIllHlthLS = "yes"
            End If
            If SToB(PR.FAPR) Then
                P.FlexiblyAccessingPensionRights = "yes"
            End If
            If SToB(PR.PenDthBen) Then
                P.PensionDeathBenefit = "yes"
            End If
            ' The drawdown amounts are written when any of the three flags is set, including the
            ' serious ill health flag in 2017.
            If SToB(PR.FAPR) OrElse SToB(PR.PenDthBen) OrElse SToB(PR.SerIllHealth) Then
                P.FlexibleDrawDownTaxablePayment = Format(CDecS(PR.FDTaxPaymt), "0.00")
                P.FlexibleDrawDownNonTaxablePayment = Format(CDecS(PR.FDNonTaxPaymt), "0.00")
            End If
        End If
        P.IsRefund = PR.Refunded

        ' DRincome is sent only for tax years ending up to 2021 and only when positive.
        If Me.UseTaxYearEnd <= 2021 AndAlso CDecS(PR.DRIncome) > 0 Then
            P.DRincome = FormatCS(PR.DRIncome)
        Else
            P.DRincome = ""
        End If

        Dim C As cFPSImport.LnV

        ' At most four NI letter rows are copied, or fewer when FTD holds fewer. P's arrays are
        ' indexed from 1, while FTD is indexed from 0.
        Dim ppc As Integer = 4
        If ppc > FTD.NILnVC Then ppc = FTD.NILnVC
        For Letc As Integer = 1 To ppc
            C = FTD(Letc - 1)
            P.EtNILnVNIletter(Letc) = C.EtNILnVNIletter
            P.EtNILnVPaySubjectToNIC(Letc) = Format(C.EtNILnVPaySubjectToNIC, "0.00")
            P.EtNILnVGEForNICsYTD(Letc) = Format(C.EtNILnVGEForNICsYTD, "0.00")
            P.EtNILnVAtLEL(Letc) = Format(C.EtNILnVAtLEL, "0.00")
            P.EtNILnVLELtoPT(Letc) = Format(C.EtNILnVLELtoPT, "0.00")
            P.EtNILnVPTtoUAP(Letc) = ""
            P.EtNILnVUAPtoUEL(Letc) = ""
            P.EtNILnVPTtoUEL(Letc) = Format(C.EtNILnVPTtoUEL, "0.00")
            P.EtNILnVTotalEmpNIC(Letc) = Format(C.EtNILnVTotalEmpNIC, "0.00")
            P.EtNILnVTotalEmpNICYTD(Letc) = Format(C.EtNILnVTotalEmpNICYTD, "0.00")
            P.EtNILnVEmpeeContribns(Letc) = Format(C.EtNILnVEmpeeContribns, "0.00")
            P.EtNILnVEmpeeContribnsYTD(Letc) = Format(C.EtNILnVEmpeeContribnsYTD, "0.00")
            ' SCON is kept only for the listed NI letters and is blanked for every other letter.
            Select Case C.EtNILnVNIletter
                Case "D", "E", "I", "K", "L", "N", "O", "V"
                    P.ETNILnVSCON(Letc) = C.EtNILnVSCON
                Case Else
                    P.ETNILnVSCON(Letc) = ""
            End Select
        Next Letc


    End Sub

    ''' <summary>
    ''' A non-empty numeric string is negated to two decimals, for example "12.5" gives "-12.50".
    ''' Anything else is returned unchanged.
    ''' </summary>
    Private Function NegString(S1 As String) As String
        If S1 <> "" And IsNumeric(S1) Then
            Return Format(-CDecS(S1), "0.00")
        Else
            Return S1
        End If
    End Function

    ''' <summary>
    ''' When one value is empty, the other is returned as it stands without reformatting. For
    ''' example, "1.5" and "" give "1.5", "1.5" and "2" give "3.50", and two empties give "".
    ''' </summary>
    Private Function addValStrings(S1 As String, S2 As String) As String
        Dim val As String = ""
        If S1 = "" And S2 <> "" Then
            val = S2
        ElseIf S1 <> "" And S2 = "" Then
            val = S1
        ElseIf S1 <> "" And S2 <> "" Then
            val = Format(CDecS(S1) + CDecS(S2), "0.00")
        End If
        Return val
    End Function
    ''' <summary>
    ''' Exactly one non-empty value is returned unchanged. Two or more are summed through CDecS and
    ''' formatted, for example "1", "2", "3" give "6.00".
    ''' </summary>
    Private Function addValStrings(S1 As String, S2 As String, S3 As String) As String
        Dim val As String = ""
        If S1 <> "" And S2 = "" And S3 = "" Then
            val = S1
        ElseIf S1 = "" And S2 <> "" And S3 = "" Then
            val = S2
        ElseIf S1 = "" And S2 = "" And S3 <> "" Then
            val = S3
        ElseIf S1 <> "" Or S2 <> "" Or S3 <> "" Then
            val = Format(CDecS(S1) + CDecS(S2) + CDecS(S3), "0.00")
        End If
        Return val
    End Function
    ''' <summary>
    ''' Entries that are "" or "-" are ignored. A single remaining value is returned as it stands,
    ''' while several are summed. For example, "5", "-", "2.5" give "7.50", and "-", "4" give "4".
    ''' </summary>
    Private Function addValStringsR(ParamArray S() As String) As String
        Dim val As String = ""
        Dim cnt As Integer = 0
        Dim tot As Decimal = 0
        If Not S Is Nothing Then
            For U As Integer = 0 To UBound(S)
                If S(U) <> "" And S(U) <> "-" Then
                    val = S(U)
                    cnt = cnt + 1
                    tot = tot + CDecS(S(U))
                End If
            Next U
        End If
        If cnt > 1 Then val = Format(tot, "0.00")
        Return val
    End Function
End Class
