' Builds the in-memory rows for a Full Payment Submission from stored payroll data and checks them
' before use. LoadPayrollFile is the entry point. It stores the payroll id and connection in
' shared fields, clears Dict, and fills Rows and RC by choosing a LoadPayrollFile2013 overload
' according to MultiFPS. The payroll-id overload calls LoadEmployeeDetails2013 once for each
' employee it fetches. That method turns the employee's records from GetPaymentRecs into one PDETS
' entry per unsubmitted payment, or into a single no-payment entry, and then attaches payrolled
' cars. After loading, a row that needs partner details but has none blocks the run, and
' validation exceptions are shown in a dialog; either case makes the result False.
Imports VELROLIXBase.VELROLIXUtilities
Imports VELROLIXDataClasses
Imports AlveNia
Imports VELROLIXBase.Utilities

Partial Public Class cFPSImport : Inherits VELROLIXBase._IImport

    Private Function GetPaymentRecs(ByVal DataCon As DataConnection, ByVal prID As Long, ByVal empID As Long, ByVal LDS As Boolean, ByVal TaxWkOfApptOfDirector As String) As PRecs()
        Dim PRS As Employment()

        PRS = DataCon.GetEmployments(prID, empID)

        ' An empty array with upper bound -1; it is replaced by Nothing below when there are no
        ' employments.
        Dim Rtn(-1) As PRecs
        If PRS IsNot Nothing Then
            ReDim Rtn(PRS.Length - 1)
            For Ix = 0 To PRS.Length - 1
                Rtn(Ix).I = Ix
                Rtn(Ix).Refunded = PRS(Ix).Refunded
                Rtn(Ix).Submitted = PRS(Ix).FPSSubmitted

                ' The four BACS hash fields are filled only when both the employment's IncBHC flag
                ' and PRFileGenBACSHash are true; otherwise all four are set to empty.
                If SToB(PRS(Ix).IncBHC) And PRFileGenBACSHash Then
                    Rtn(Ix).EtPymtBacsOrigSortCode = PRS(Ix).OrigSortCode
                    Rtn(Ix).EtPymtBacsRecSortCode = PRS(Ix).RecSortCode
                    Rtn(Ix).EtPymtBacsString = PRS(Ix).BACSRndStr
                    Rtn(Ix).EtPymtBacsAmountInPence = CalcAmtInPence(PRS(Ix))
                Else
                    Rtn(Ix).EtPymtBacsString = ""  '  PWE-4307: switch off (was True)
                    Rtn(Ix).EtPymtBacsOrigSortCode = ""
                    Rtn(Ix).EtPymtBacsRecSortCode = ""
                    Rtn(Ix).EtPymtBacsAmountInPence = ""
                End If
                Rtn(Ix).PayId = PRS(Ix).PayId
                Rtn(Ix).PmtDate = toDBDt(PRS(Ix).PmtDate)
                Rtn(Ix).EtPymtPayFreq = PRS(Ix).PayFreq
                Rtn(Ix).EtPymtPmtDate = PRS(Ix).PmtDate
                Rtn(Ix).EtPymtLateReason = PRS(Ix).LateReason
                Rtn(Ix).EtPymtWeekNo = PRS(Ix).WeekNo
                Rtn(Ix).EtPymtMonthNo = PRS(Ix).MonthNo
                Rtn(Ix).EtPymtPeriodsCovered = PRS(Ix).PeriodsCovered
                Rtn(Ix).EtPymtAggregatedEarnings = ""
                ' The same leaving-date-submitted flag is applied to every record of the employee.
                Rtn(Ix).EtPymtPmtAfterLeaving = LDS
                Rtn(Ix).EtPymtHoursWorked = PRS(Ix).HoursWorked
                Rtn(Ix).EtPymtTaxCode = PRS(Ix).TaxCode
                Rtn(Ix).EtPymtTaxCodeBasisNonCumulative = PRS(Ix).BasisNonCumulative
                Rtn(Ix).EtPymtTaxablePay = PRS(Ix).TaxablePay
                Rtn(Ix).EtPymtNonTaxOrNICPmt = PRS(Ix).NonTaxOrNICPmt
                Rtn(Ix).EtPymtDednsFromNetPay = PRS(Ix).DednsFromNetPay
                Rtn(Ix).EtPymtPayAfterStatDedns = PRS(Ix).PayAfterStatDedns
                Rtn(Ix).EtPymtBenefitsTaxedViaPayroll = PRS(Ix).BenefitsTaxedViaPayroll
                Rtn(Ix).EtPymtBenefitsSubjectToClass1NIC = ""
                Rtn(Ix).EtPymtBenefitsNotSubjectToClass1NIC = ""
                Rtn(Ix).EtPymtEmpeePenContribnsPaid = PRS(Ix).EmpeeContribnsPaid
                Rtn(Ix).EtPymtItemsSubjectToClass1NIC = PRS(Ix).ItemsSubjectToClass1NIC
                Rtn(Ix).EtPymtEmpeePenContribnsNotPaid = PRS(Ix).EmpeeContribnsNotPaid
                Rtn(Ix).EtPymtStudentLoanRecovered = PRS(Ix).StudentLoanRecovered
                ' The postgraduate loan is copied only when it is non-zero; otherwise the field
                ' keeps its default value.
                If CDecS(PRS(Ix).PostGradLoan) <> 0 Then
                    Rtn(Ix).EtPymtPostGradLoanRecovered = PRS(Ix).PostGradLoan
                End If
                Rtn(Ix).EtPymtTaxDeductedOrRefunded = PRS(Ix).TaxDeductedOrRefunded
                Rtn(Ix).EtPymtSSPYTD = PRS(Ix).SSPYTD
                Rtn(Ix).EtPymtSMPYTD = PRS(Ix).SMPYTD
                Rtn(Ix).EtPymtOSPPYTD = PRS(Ix).OSPPYTD
                Rtn(Ix).EtPymtSAPYTD = PRS(Ix).SAPYTD
                Rtn(Ix).EtPymtOnStrike = PRS(Ix).OnStrike

                ' ASPP and ShPP year-to-date values are merged into this one field, which HasASPP
                ' and LoadPayrollFile read.
                Rtn(Ix).EtPymtASPPYTD = addValStrings(PRS(Ix).ASPPYTD, PRS(Ix).ShPPYTD)  ' combined two fields

                Rtn(Ix).EtPymtBenefitsClass1ANNICsYTD = PRS(Ix).NonNICTermPayt
                Rtn(Ix).EtPymtSPBPYTD = PRS(Ix).SPBPYTD
                ' SNCPYTD is copied only for tax years ending in 2026 or later.
                If UseTaxYearEnd >= 2026 Then
                    Rtn(Ix).EtPymtSNCPYTD = PRS(Ix).SNCPYTD
                End If

                ' FAPR is "Yes" only from the tax year ending 2016 and only for payment type
                ' FLEXIDD.
                If UseTaxYearEnd >= 2016 AndAlso PRS(Ix).PaytTyp = "FLEXIDD" Then
                    Rtn(Ix).FAPR = "Yes"
                Else
                    Rtn(Ix).FAPR = ""
                End If
                ' Before the year ending 2017, the ill-health, death-benefit and FD amount fields
                ' are all blank. From 2017 the death-benefit flag applies, and ill health needs
                ' 2018. Because FAPR can already be "Yes" in 2016, the FD amounts are filled only
                ' from 2017.
                If UseTaxYearEnd >= 2017 Then
                    If UseTaxYearEnd >= 2018 AndAlso PRS(Ix).PaytTyp = "ILL" Then
                        Rtn(Ix).SerIllHealth = "Yes"
                    Else
                        Rtn(Ix).SerIllHealth = ""
                    End If
                    If PRS(Ix).PaytTyp = "DEATHBEN" Then
                        Rtn(Ix).PenDthBen = "Yes"
                    Else
                        Rtn(Ix).PenDthBen = ""
                    End If
                    ' When any of the three flags reads true, the FD amounts copy the record's
                    ' taxable and non-taxable payment values.
                    If SToB(Rtn(Ix).PenDthBen) Or SToB(Rtn(Ix).FAPR) Or SToB(Rtn(Ix).SerIllHealth) Then
                        Rtn(Ix).FDTaxPaymt = PRS(Ix).TaxablePay
                        Rtn(Ix).FDNonTaxPaymt = PRS(Ix).NonTaxOrNICPmt
                    Else
                        Rtn(Ix).FDTaxPaymt = ""
                        Rtn(Ix).FDNonTaxPaymt = ""
                    End If
                Else
                    Rtn(Ix).SerIllHealth = ""
                    Rtn(Ix).PenDthBen = ""
                    Rtn(Ix).FDTaxPaymt = ""
                    Rtn(Ix).FDNonTaxPaymt = ""
                End If
                If UseTaxYearEnd >= 2019 Then
                    Rtn(Ix).slPlanType = PRS(Ix).slPlanType
                Else
                    Rtn(Ix).slPlanType = ""
                End If
                Rtn(Ix).DRIncome = PRS(Ix).DRIncome ' PWE-4270 - put the director's income here
                ' NICs
                Dim NI As NILettersV() = PRS(Ix).NILV
                Dim NHC As Integer = 0
                If NI IsNot Nothing Then NHC = NI.Length
                Dim ir As Integer = -1
                For ba = 0 To NHC - 1
                    If CDecS(NI(ba).EmrConts) <> 0 Or CDecS(NI(ba).EmeConts) <> 0 Or CDecS(NI(ba).LEL) <> 0 Or
                        CDecS(NI(ba).STtoPT) <> 0 Or CDecS(NI(ba).UAP) <> 0 Or CDecS(NI(ba).LELtoST) <> 0 Or CDecS(NI(ba).UEL) <> 0 Or
                        NI(ba).Letter = "X" Then

                        ir += 1
                        ReDim Preserve Rtn(Ix).NIS(ir)
                        Rtn(Ix).NIS(ir).EtNILnVNISCON = NI(ba).SCON
                        Rtn(Ix).NIS(ir).EtNILnVNIletter = NI(ba).Letter
                        Rtn(Ix).NIS(ir).EtNILnVPaySubjectToNIC = FormatC(NI(ba).GrossForNI)
                        ' The PTtoUEL value depends on the year. From 2020 it is the UEL field
                        ' alone. From 2016 to 2019 it is UAP plus STtoPT plus UEL. Before 2016 it
                        ' is UAP plus UEL.
                        If UseTaxYearEnd >= 2020 Then
                            Rtn(Ix).NIS(ir).EtNILnVAtLEL = CStr(NI(ba).LEL)
                            Rtn(Ix).NIS(ir).EtNILnVLELtoPT = NI(ba).LELtoPT
                            Rtn(Ix).NIS(ir).EtNILnVPTtoUEL = NI(ba).UEL
                        ElseIf UseTaxYearEnd >= 2016 Then ' UAP = leltopt + pttouel
                            Rtn(Ix).NIS(ir).EtNILnVAtLEL = CStr(NI(ba).LEL)
                            Rtn(Ix).NIS(ir).EtNILnVLELtoPT = NI(ba).LELtoPT
                            Rtn(Ix).NIS(ir).EtNILnVPTtoUEL = CStr(NI(ba).UAP + NI(ba).STtoPT + NI(ba).UEL)
                        Else
                            Rtn(Ix).NIS(ir).EtNILnVAtLEL = CStr(NI(ba).LEL)
                            Rtn(Ix).NIS(ir).EtNILnVLELtoPT = NI(ba).LELtoPT
                            Rtn(Ix).NIS(ir).EtNILnVPTtoUEL = CStr(NI(ba).UAP + NI(ba).UEL)
                        End If
                        Rtn(Ix).NIS(ir).EtNILnVTotalEmpNIC = CStr(NI(ba).EmrConts)
                        Rtn(Ix).NIS(ir).EtNILnVEmpeeContribns = CStr(NI(ba).EmeConts)
                        Rtn(Ix).NIS(ir).EtNILnVDef = NI(ba).DefermentRefunds
                        Rtn(Ix).NIS(ir).EtNILnVGEForNICsYTD = CStr(NI(ba).GrossForNIYTD)

                    End If
                Next

                ' Director NIC and week of appointment are set only for directors. The week
                ' arrives empty unless the caller found an appointment date within the current tax
                ' year.
                If SToB(PRS(Ix).IsDirector) Then
                    Rtn(Ix).EtNIliabDirectorsNIC = PRS(Ix).DirectorsNIC
                    Rtn(Ix).EtNIliabTaxWkOfApptOfDirector = TaxWkOfApptOfDirector
                End If

                ' Only the first trivial commutation slot carries data. Slots 2 and 3 are always
                ' blank, so their formatting checks below never run.
                Rtn(Ix).EtPymtTrivialCommutationPayment1 = PRS(Ix).TrivialCommutationPayment
                Rtn(Ix).EtPymtTrivialCommutationPaymentType1 = PRS(Ix).TCPType
                Rtn(Ix).EtPymtTrivialCommutationPayment2 = "" ' Only one TCP at the moment
                Rtn(Ix).EtPymtTrivialCommutationPaymentType2 = ""
                Rtn(Ix).EtPymtTrivialCommutationPayment3 = "" ' Only one TCP at the moment
                Rtn(Ix).EtPymtTrivialCommutationPaymentType3 = ""
                ' A non-empty amount is cut to whole pounds with ".00" added. For example,
                ' "123.45" gives Int 123 and becomes "123.00". Int rounds down, so a negative
                ' fraction moves further from zero.
                If Rtn(Ix).EtPymtTrivialCommutationPayment1 <> "" Then
                    Rtn(Ix).EtPymtTrivialCommutationPayment1 = CStr(Int(CDecS(Rtn(Ix).EtPymtTrivialCommutationPayment1))) + ".00"
                End If
                If Rtn(Ix).EtPymtTrivialCommutationPayment2 <> "" Then
                    Rtn(Ix).EtPymtTrivialCommutationPayment2 = CStr(Int(CDecS(Rtn(Ix).EtPymtTrivialCommutationPayment2))) + ".00"
                End If
                If Rtn(Ix).EtPymtTrivialCommutationPayment3 <> "" Then
                    Rtn(Ix).EtPymtTrivialCommutationPayment3 = CStr(Int(CDecS(Rtn(Ix).EtPymtTrivialCommutationPayment3))) + ".00"
                End If
                Rtn(Ix).DEA = PRS(Ix).DEA
            Next
        Else
            Rtn = Nothing
        End If
        Return Rtn
    End Function

    ''' <summary>
    ''' Returns True as soon as one record has a positive combined ASPP/ShPP year-to-date value.
    ''' Returns False for Nothing or an empty array.
    ''' </summary>
    Private Function HasASPP(ByVal R() As PRecs) As Boolean
        Dim Rtn As Boolean = False
        If R IsNot Nothing Then
            For ix = 0 To R.Length - 1
                If CDecS(R(ix).EtPymtASPPYTD) > 0 Then
                    Rtn = True
                    Exit For
                End If
            Next
        End If
        Return Rtn
    End Function

    ''' <summary>
    ''' Builds a new FPSRow into R, which is ByRef so the caller's Rows slot is replaced. It fills
    ''' identity, address and partner details, then creates payment entries from the employee's
    ''' payment records.
    ''' </summary>
    Private Sub LoadEmployeeDetails2013(ByVal Datacon As DataConnection, ByVal prID As Long, ByVal Empee As Employee, ByRef R As FPSRow,
                                        ByVal RowID As Long, ByVal Payroll As Payroll, ByVal TYSD As Date, TYED As Date)

        AddPayrollRef(Datacon, prID, Payroll.HMRCOfficeNo + "/" + Payroll.HMRCOfficeRef, prID)
        R = New FPSRow()
        R.RowID = RowID
        R.PAYEREF = Payroll.HMRCOfficeNo + "/" + Payroll.HMRCOfficeRef
        R.PRID = Payroll.ID
        R.PTNI = SToB(Empee.PaymentToNonInd)

        ' Sending the address starts from the NoFPSAddress setting. The checks below can only turn
        ' it on, never off.
        Dim sendAddress As Boolean = Not Properties.NoFPSAddress

        If Empee.NINO <> "" Then
            ' Spaces are removed and the result is forced to exactly 9 characters. A longer value
            ' is cut, and a shorter one is padded with trailing spaces.
            R.EDNINO = Left(Replace(Empee.NINO, " ", "").PadRight(9, " "c), 9) ' Force all NINO's to be 9 in length
        Else
            R.EDNINO = ""
        End If

        ' An all-space result counts as no NINO, which then forces the address to be sent.
        If Trim(R.EDNINO) = "" Then R.EDNINO = ""

        If R.EDNINO = "" Then sendAddress = True ' send address if no NINO (as per schema5)

        ' added 7May24
        If Not SToB(Empee.NoStarter) AndAlso Empee.StartDate <> "" Then sendAddress = True

        ' send address if TCP
        If Empee.StartingForm = "TCP" Then sendAddress = True

        R.EDTtl = Empee.Ttl
        R.EDFore1 = Empee.Fore1
        R.EDFore2 = Empee.Fore2
        R.EDInitials = Empee.Initials
        R.EDSur = Empee.Sur


        If sendAddress Then

            R.EDAddLine1 = Empee.Line1
            R.EDAddLine2 = Empee.Line2
            R.EDAddLine3 = Empee.Line3
            R.EDAddLine4 = Empee.Line4
            R.EDAddUKPostcode = Empee.UKPostcode
            R.EDAddForeignCountry = Empee.ForeignCountry

        End If
        R.EDBirthDate = toDBDt(Empee.BirthDate)
        R.EDGender = Empee.Gender
        R.EDPassportNumber = Empee.PassportNumber

        ' tADoD gets the tax week of appointment only for a director whose appointment date parses
        ' and falls on or after the tax year start; otherwise it stays empty.
        Dim tADoD As String = ""
        If SToB(Empee.IsDirector) Then

            Dim d As Date
            If Date.TryParse(Empee.ApptOfDirector, d) Then
                If d >= TYSD Then
                    tADoD = Empee.TaxWkOfApptOfDirector
                End If
            End If
        End If

        Dim PRecsV() As PRecs = GetPaymentRecs(Datacon, prID, Empee.ID, SToB(Empee.LeavingDateSubmitted), tADoD)
        ' RequirePD decides whether partner details are copied. LoadPayrollFile later rejects any
        ' row where this is set but all five partner fields are blank.
        R.NeedPD = RequirePD(PRecsV)

        If R.NeedPD Then
            R.EDPtnrNINO = Empee.PrtnrNINO
            R.EDPtnrFore1 = Empee.PrtnrFore1
            R.EDPtnrFore2 = Empee.PrtnrFore2
            R.EDPtnrInitials = Empee.PrtnrInitials
            R.EDPtnrSur = Empee.PrtnrSur
        End If

        Dim workPlacePC As String = ""
        ' The date literal is month/day/year. The workplace postcode is passed on only when the
        ' tax year starts on or after that date; rebuilding TYSD drops any time part before the
        ' comparison.
        If New Date(TYSD.Year, TYSD.Month, TYSD.Day) >= #04/05/2025# Then
            workPlacePC = Empee.WorkPlacePC
        End If
        ' When GetNoSubmitted returns a positive count, each record not yet submitted is
        ' processed. Refunded ones are skipped in the first pass and only counted.
        Dim NoSubmitted As Integer = GetNoSubmitted(PRecsV)
        Dim nptrecs As Integer = 0
        If NoSubmitted > 0 Then
            Dim ns As Integer = 0
            Dim refundCount As Integer = 0
            For pre = 0 To PRecsV.GetUpperBound(0)
                If PRecsV(pre).Submitted Then Continue For

                If Not PRecsV(pre).Refunded Then
                    ns += 1
                    ReDim Preserve R.Payts(nptrecs)
                    R.Payts(nptrecs) = New PDETS
                    ' get last but one paymade as NOT first payment (PWE-665)
                    Dim pid As String = PRecsV(pre).PayId
                    ' The previous PayId is the prior record's PayId. For the first record, its
                    ' own PayId is used for both arguments.
                    If pre > 0 Then pid = PRecsV(pre - 1).PayId
                    SetUpEmpHdr(R.Payts(nptrecs), Empee, pid, PRecsV(pre).PayId)
                    Dim FTd = GetFTD(PRecsV, PRecsV(pre).PmtDate, pre, Empee)
                    SetUpEmpHdrFTD(R.Payts(nptrecs), FTd, PRecsV(pre).Refunded)
                    SetUpPayment(R.Payts(nptrecs), PRecsV(pre), FTd, Empee.Gender = "F", workPlacePC)
                    ' For a TCP starter with no leaving date, the payment date is used as the
                    ' leaving date. This happens only in the first pass.
                    If R.Payts(nptrecs).EtLeavingDate = "" And (Empee.StartingForm = "TCP") Then
                        R.Payts(nptrecs).EtLeavingDate = R.Payts(nptrecs).EtPymtPmtDate
                    End If
                    nptrecs += 1 ' increments if they have payments
                    R.NoPayt = False
                Else ' refunded
                    refundCount += 1
                End If
            Next
            ' Refunded payments are output only when no unsubmitted non-refunded payment exists.
            ' When such payments exist, refunds are left out of this row.
            If ns = 0 And refundCount > 0 Then ' only refunds
                For pre = 0 To PRecsV.GetUpperBound(0)
                    If PRecsV(pre).Submitted Then Continue For
                    If PRecsV(pre).Refunded Then
                        ReDim Preserve R.Payts(nptrecs)
                        R.Payts(nptrecs) = New PDETS
                        ' get last but one paymade as NOT first payment (PWE-665)
                        Dim pid As String = PRecsV(pre).PayId
                        If pre > 0 Then pid = PRecsV(pre - 1).PayId
                        SetUpEmpHdr(R.Payts(nptrecs), Empee, pid, PRecsV(pre).PayId)
                        Dim FTd = GetFTD(PRecsV, PRecsV(pre).PmtDate, pre, Empee)
                        SetUpEmpHdrFTD(R.Payts(nptrecs), FTd, PRecsV(pre).Refunded)
                        SetUpPayment(R.Payts(nptrecs), PRecsV(pre), FTd, Empee.Gender = "F", workPlacePC)
                        nptrecs += 1
                        R.NoPayt = False
                    End If
                Next

            End If

        Else
            ' With no count from GetNoSubmitted, exactly one no-payment entry is built. Its
            ' previous PayId comes from the last payment record when one exists.
            ReDim R.Payts(0)
            R.Payts(0) = New PDETS
            Dim dtf As String = ""
            Dim hwf As String = ""


            Dim payId As String = Empee.PayId
            Dim prevpayId As String = payId
            If PRecsV IsNot Nothing AndAlso PRecsV.Length > 0 Then
                prevpayId = PRecsV(PRecsV.Length - 1).PayId
            End If
            SetUpEmpHdr(R.Payts(0), Empee, prevpayId, payId)


            ' Index -1 and the current time are passed because this entry is tied to no specific
            ' payment record.
            Dim aFTD As CalcHdrYTD = GetFTD(PRecsV, Now, -1, Empee)
            SetUpEmpHdrFTD(R.Payts(0), aFTD, False)


            ' Finds the latest non-empty payment date and the hours worked on it. dtf stays empty
            ' when no record has a date. CDate requires each non-empty date string to parse.
            If PRecsV IsNot Nothing Then
                For Each p In PRecsV
                    Dim dt As String = p.EtPymtPmtDate
                    Dim hw As String = p.EtPymtHoursWorked
                    If dt = "" Then Continue For
                    If dtf = "" OrElse CDate(dt) > CDate(dtf) Then
                        dtf = dt
                        hwf = hw
                    End If
                Next
            End If
            R.NoPayt = True

            SetUpNoPayment(R.Payts(0), aFTD, Empee, dtf, hwf, Empee.Gender = "F", TYED)
        End If

        ' Payrolled cars are attached only to the first payment entry.
        If R.Payts IsNot Nothing Then SetUpPayrollCars(Datacon, R, Empee.ID)
    End Sub

    ''' <summary>
    ''' Resets the car count on the first payment entry, then grows its Cars array by one slot for
    ''' each car returned, keeping NoCars equal to the number added.
    ''' </summary>
    Private Sub SetUpPayrollCars(ByVal Datacon As DataConnection, ByVal R As FPSRow, ByVal empID As Long)
        Dim PCC As List(Of PayrolledCar) = Datacon.GetPayrollCarsThatRequireSubmission(empID)
        R.Payts(0).NoCars = 0
        For Each Car In PCC
            Dim Nc As Integer = R.Payts(0).NoCars
            ReDim Preserve R.Payts(0).Cars(Nc)
            With R.Payts(0).Cars(Nc)
                .Amendment = Car.Amendment
                .DateFirstRegistered = Car.Date1stReg
                .ZeroEmissionsMileage = Car.ZeroEmissionsMiles
                .Make = Car.Make
                .CO2 = Car.CO2
                .Fuel = Car.Fuel
                .ID = Car.ID
                .Price = Car.Price
                .AvailFrom = Car.AvailFrom
                .CashEquiv = Car.CashEquiv
                .AvailTo = Car.AvailTo
                .FreeFuelProv = Car.FreeFuelProvided
                .FreeFuelCashEquiv = Car.FreeFuelCashEquiv
                .FreeFromWithD = Car.FreeFuelWithdrawn
            End With
            R.Payts(0).NoCars += 1
        Next


    End Sub
    ''' <summary>
    ''' Returns True only when loading succeeds, no row lacks required partner details, and
    ''' validation reports no exceptions.
    ''' </summary>
    Public Function LoadPayrollFile(ByVal DataCon As DataConnection, ByVal pr As Long) As Boolean
        Dim Rtn As Boolean = False
        m_prID = pr
        m_DataCon = DataCon
        ' Dict is emptied at the start of each load.
        Dict.Clear()
        If MultiFPS Then
            Rtn = LoadPayrollFile2013(DataCon)
        Else
            Rtn = LoadPayrollFile2013(DataCon, pr)
        End If
        If Rtn Then

            For r As Integer = 0 To RC - 1

                For p = 0 To Rows(r).Payts.Length - 1
                    If CDecS(Rows(r).Payts(p).EtPymtASPPYTD) > 0 Then Exit For  ' 6/1/20 PWE-7101
                Next

                ' A row that needs partner details but has all five partner fields blank stops
                ' generation. The message names the employee by surname and, unless PTNI is set,
                ' adds ", " and the joined forenames, falling back to initials.
                If Rows(r).NeedPD AndAlso Rows(r).EDPtnrNINO = "" AndAlso Rows(r).EDPtnrFore1 = "" AndAlso Rows(r).EDPtnrFore2 = "" AndAlso
                Rows(r).EDPtnrInitials = "" AndAlso Rows(r).EDPtnrSur = "" Then
                    Dim ex As String = ""

                    ex = Rows(r).EDSur

                    If Rows(r).PTNI = False Then
                        Dim f1 = Trim(Rows(r).EDFore1)
                        Dim f2 = Trim(Rows(r).EDFore2)
                        Dim init As String = Trim(Rows(r).EDInitials)
                        Dim s1 As String = f1 + IIf(f1 <> "" And f2 <> "", " ", "") + f2
                        If s1 = "" Then s1 = init
                        If s1 <> "" Then
                            If ex <> "" Then ex += ", "
                            ex += s1
                        End If
                    End If
                    MsgBox("FPS return cannot be generated as '" + ex + "' is receiving ShPP and the partner details need to be entered on the employee details screen.", MsgBoxStyle.Exclamation, "   Full Payment Submission")
                    Rtn = False
                    ' Only the first offending row is reported before the result becomes False.
                    Exit For

                End If
            Next
        End If
        If Rtn Then
            Dim H As VELROLIXBase.Exceptions() = Nothing
            Dim ec As Integer = 0
            ' Validation2013NoMsg fills H and ec. Each exception is listed with its row and
            ' message in a modal dialog, which is disposed afterwards, and any exception makes the
            ' load fail.
            Validation2013NoMsg(Rows, RC, H, ec) ' Validation check
            If ec > 0 Then
                Dim ef As New frmExc
                ef.Text = "   Full Payment Submission Exceptions"
                ef.lvExcs.Items.Clear()

                For ex = 0 To ec - 1
                    Dim lvi As ListViewItem = ef.lvExcs.Items.Add(H(ex).R)
                    lvi.Text = H(ex).R
                    lvi.SubItems.Add(H(ex).Msg)
                Next
                ef.ShowDialog()
                ef.Dispose()
                Rtn = False
            End If

        End If
        Return Rtn
    End Function

    ''' <summary>
    ''' Any exception during loading is shown in a message box and returns False. Rows may then be
    ''' only partly filled.
    ''' </summary>
    Private Function LoadPayrollFile2013(ByVal DataCon As DataConnection, ByVal prID As Long) As Boolean

        Try
            Dim Payroll As Payroll = DataCon.GetPayroll(prID, Nothing)
            ' PWE-6803 TSD/TED calculation should be as per tax year start date (GIT) and not on tax period start/end (PWE)
            Dim TYSD As Date = CurrentTaxYearStartDate
            Dim TYED As Date
            ' The tax year start is taken from the payroll's current tax year end. For example, an
            ' end of 5 April 2025 plus one day is 6 April 2025, and minus one year is 6 April
            ' 2024. If the end date does not parse, TYSD keeps CurrentTaxYearStartDate and TYED
            ' keeps the default Date.
            If Date.TryParse(Payroll.CurrTaxYrEndDate, TYED) Then TYSD = TYED.AddDays(1).AddYears(-1)
            Dim Empees As Employee() = DataCon.GetNonSubmiittedEmployees(prID)

            If Empees IsNot Nothing Then
                ' Rows is sized to the employee count and RC mirrors it. When no employees are
                ' returned, RC becomes 0 and Rows is left unchanged.
                ReDim Rows(Empees.Length - 1)
                RC = Rows.Length
                Dim DoProgBar As Boolean = False

                ' The progress bar is used only for more than 50 employees and only when one is
                ' assigned.
                If RC > 50 And ProgBar IsNot Nothing Then
                    DoProgBar = True
                    ProgBar.Minimum = 0
                    ProgBar.Maximum = RC
                    ProgBar.Value = 0
                    ProgBar.Visible = True
                End If
                For Ix As Integer = 0 To RC - 1
                    If DoProgBar Then ProgBar.Value = Ix
                    LoadEmployeeDetails2013(DataCon, prID, Empees(Ix), Rows(Ix), Ix, Payroll, TYSD, TYED)
                    If DoProgBar Then ProgBar.Value = Ix + 1
                Next
                If DoProgBar Then ProgBar.Value = RC
            Else
                RC = 0
            End If
            Return True

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "   Full Payment Submission")
            Return False
        End Try


    End Function

End Class
