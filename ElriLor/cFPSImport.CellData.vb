' Turns one input row, already split into a string array of cells, into an FPSRow holding a single
' payment record, and also writes values back to a CSV field array or an Excel worksheet. Each
' named reader looks up a field name through Keys, DCols and SCols to get a 1-based source column.
' A field with no mapped source column (SrcCol below zero), or a column past the row's end, is
' read as an empty string. GetRows2013 calls the typed readers field by field and skips fields
' according to UseTaxYearEnd and the CalcTax, CalcNI, CalcSL and CalcDEA flags. IsNILReqExc and
' GetProp then look into a built PDETS by property name.
Imports VELROLIXBase
Imports VELROLIXBase.ColMatching.Frmts
Imports VELROLIXBase.Misc
Imports HmrcRtiXml
Imports System.Text.RegularExpressions
Imports VELROLIXBase.SpreadsheetCols

Partial Public Class cFPSImport
    Inherits _IImport

    ''' <summary>
    ''' Builds a row with exactly one payment element and fills it from the mapped columns. New
    ''' PDETS(0) {} has upper bound 0, so its length is 1. Most fields are read for every year, and
    ''' others depend on UseTaxYearEnd. For example, with UseTaxYearEnd = 2020 the off-payroll and
    ''' Class 1A YTD fields are skipped, cars are read without registration date or zero-emission
    ''' mileage, and post-graduate loan fields are read. Money fields pass True so a pound sign is
    ''' removed, and dates go through GetCellDataDt so CSV text is reformatted.
    ''' </summary>
    Private Function GetRows2013(ByVal Flds() As String, ByVal CSV As Boolean, ByVal RID As Long) As FPSRow
        Dim R As New FPSRow
        R.Payts = New PDETS(0) {}
        R.Payts(0) = New PDETS

        R.RowID = RID

        ' When UsePR is off, the PAYE reference and payroll ID are not read and are set to empty
        ' strings instead.
        If UsePR Then
            R.PAYEREF = GetCellData(Flds, "PAYEREF")
            R.PRID = GetPRID(R.PAYEREF)  'NB payeref as payroll id if used
        Else
            R.PAYEREF = ""
            R.PRID = ""
        End If

        ' NINO values go through GetCellDataN, so they are upper-cased and padded; the partner
        ' NINO below uses the same reader.
        R.EDNINO = GetCellDataN(Flds, "EmployeeDetails.NINO")
        R.EDTtl = GetCellData(Flds, "EmployeeDetails.Name.Ttl")
        R.EDFore1 = GetCellData(Flds, "EmployeeDetails.Name.Fore1")
        R.EDFore2 = GetCellData(Flds, "EmployeeDetails.Name.Fore2")
        R.EDInitials = GetCellData(Flds, "EmployeeDetails.Name.Initials")
        R.EDSur = GetCellData(Flds, "EmployeeDetails.Name.Sur")

        R.EDAddLine1 = GetCellData(Flds, "EmployeeDetails.Address.Line1")
        R.EDAddLine2 = GetCellData(Flds, "EmployeeDetails.Address.Line2")
        R.EDAddLine3 = GetCellData(Flds, "EmployeeDetails.Address.Line3")
        R.EDAddLine4 = GetCellData(Flds, "EmployeeDetails.Address.Line4")
        R.EDAddUKPostcode = GetCellData(Flds, "EmployeeDetails.Address.UKPostcode")
        R.EDAddForeignCountry = GetCellData(Flds, "EmployeeDetails.Address.ForeignCountry")

        R.EDBirthDate = GetCellDataDt(Flds, "EmployeeDetails.BirthDate", CSV)
        ' Coded values such as gender, start declaration, pay frequency, tax code and NI letters
        ' are upper-cased on read, so input in either case gives the same stored value.
        R.EDGender = UCase(GetCellData(Flds, "EmployeeDetails.Gender"))
        R.EDPassportNumber = GetCellData(Flds, "EmployeeDetails.PassportNumber")

        R.EDPtnrNINO = GetCellDataN(Flds, "EmployeeDetails.PartnerDetails.NINO")
        R.EDPtnrFore1 = GetCellData(Flds, "EmployeeDetails.PartnerDetails.Name.Fore1")
        R.EDPtnrFore2 = GetCellData(Flds, "EmployeeDetails.PartnerDetails.Name.Fore2")
        R.EDPtnrInitials = GetCellData(Flds, "EmployeeDetails.PartnerDetails.Name.Initials")
        R.EDPtnrSur = GetCellData(Flds, "EmployeeDetails.PartnerDetails.Name.Sur")

        If UseTaxYearEnd >= 2021 Then R.Payts(0).EtOffPayrollWorker = GetCellData(Flds, "Employment.OffPayrollWorker")
        If UseTaxYearEnd >= 2026 Then R.Payts(0).WorkplacePostcode = GetCellData(Flds, "Employment.WorkPlacepostCode")

        R.Payts(0).EtOccPenInd = GetCellData(Flds, "Employment.OccPenInd")
        R.Payts(0).EtStrStartDate = GetCellDataDt(Flds, "Employment.Starter.StartDate", CSV)
        R.Payts(0).EtStrStartDec = UCase(GetCellData(Flds, "Employment.Starter.StartDec"))
        R.Payts(0).EtStrStudentLoan = GetCellData(Flds, "Employment.Starter.StudentLoan")
        R.Payts(0).EtStrSecondedStayOver6Months = GetCellData(Flds, "Employment.Starter.Seconded.StayOver183Days")
        R.Payts(0).EtStrSecondedStayLessThan6Months = GetCellData(Flds, "Employment.Starter.Seconded.StayLessThan183Days")
        R.Payts(0).EtStrSecondedInOutUK = GetCellData(Flds, "Employment.Starter.Seconded.InOutUK")
        R.Payts(0).EtStrSecondedEEACommCit = GetCellData(Flds, "Employment.Starter.Seconded.EEACitizen")
        R.Payts(0).EtStrSecondedEPM6 = GetCellData(Flds, "Employment.Starter.Seconded.EPM6")
        R.Payts(0).EtStrOccPensionBereaved = GetCellData(Flds, "Employment.Starter.OccPension.Bereaved")
        R.Payts(0).EtStrOccPensionAmount = GetCellData(Flds, "Employment.Starter.OccPension.Amount", True)

        R.Payts(0).EtPayId = GetCellData(Flds, "Employment.PayId")
        R.Payts(0).EtPayIdChgdPayrollIdChangedIndicator = GetCellData(Flds, "Employment.PayIdChgd.PayrollIdChangedIndicator")
        R.Payts(0).EtPayIdChgdOldPayrollId = GetCellData(Flds, "Employment.PayIdChgd.OldPayrollId")
        R.Payts(0).EtPaymentToANonIndividual = GetCellData(Flds, "Employment.PaymentToANonInd")
        R.Payts(0).EtIrrEmp = GetCellData(Flds, "Employment.IrrEmp")

        R.Payts(0).EtLeavingDate = GetCellDataDt(Flds, "Employment.LeavingDate", CSV)

        'Figures to date - note these are the same used for each payment, so no need to select latest
        R.Payts(0).EtFTDTaxablePay = GetCellData(Flds, "Employment.FiguresToDate.TaxablePay", True)
        R.Payts(0).EtFTDTotalTax = GetCellData(Flds, "Employment.FiguresToDate.TotalTax", True)
        R.Payts(0).EtFTDStudentLoansTD = GetCellData(Flds, "Employment.FiguresToDate.StudentLoansTD", True)

        R.Payts(0).EtFTDBenefitsTaxedViaPayrollYTD = GetCellData(Flds, "Employment.FiguresToDate.BenefitsTaxedViaPayrollYTD", True)
        R.Payts(0).EtFTDEmpeePenContribnsPaidYTD = GetCellData(Flds, "Employment.FiguresToDate.EmpeePenContribnsPaidYTD", True)
        R.Payts(0).EtFTDEmpeePenContribnsNotPaidYTD = GetCellData(Flds, "Employment.FiguresToDate.EmpeePenContribnsNotPaidYTD", True)

        'note these are used from hashed values in some cases so only get if used
        If UseTaxYearEnd < 2025 Then
            ' Before 2025 the four BACS parts are read from their own columns. Sort codes pass
            ' through SetSC, so 12-34-56 becomes 123456.
            R.Payts(0).EtPymtBacsString = GetCellData(Flds, "Employment.Payment.BACSRandomString")
            R.Payts(0).EtPymtBacsOrigSortCode = GetCellDataSC(Flds, "Employment.Payment.BACSOrigSortCode")
            R.Payts(0).EtPymtBacsRecSortCode = GetCellDataSC(Flds, "Employment.Payment.BACSRecSortCode")
            R.Payts(0).EtPymtBacsAmountInPence = GetCellData(Flds, "Employment.Payment.BACSAmountInPence")
        End If

        ' The hash is computed for every row. From 2025 the four inputs are not read above, so it
        ' is built from whatever those fields hold on a new PDETS. A separately supplied hash is
        ' read later into HashedBacsHashCode.
        R.Payts(0).EtPymtBacsHashCode = GenBHash(R.Payts(0).EtPymtBacsString, R.Payts(0).EtPymtBacsOrigSortCode, R.Payts(0).EtPymtBacsRecSortCode, R.Payts(0).EtPymtBacsAmountInPence)

        R.Payts(0).EtPymtPayFreq = UCase(GetCellData(Flds, "Employment.Payment.PayFreq"))
        R.Payts(0).EtPymtPmtDate = GetCellDataDt(Flds, "Employment.Payment.PmtDate", CSV)
        R.Payts(0).EtPymtLateReason = UCase(GetCellData(Flds, "Employment.Payment.LateReason"))
        R.Payts(0).EtPymtWeekNo = GetCellData(Flds, "Employment.Payment.WeekNo")
        R.Payts(0).EtPymtMonthNo = GetCellData(Flds, "Employment.Payment.MonthNo")
        R.Payts(0).EtPymtPeriodsCovered = GetCellData(Flds, "Employment.Payment.PeriodsCovered")
        R.Payts(0).EtPymtAggregatedEarnings = GetCellData(Flds, "Employment.Payment.AggregatedEarnings")
        R.Payts(0).EtPymtPmtAfterLeaving = GetCellData(Flds, "Employment.Payment.PmtAfterLeaving")
        R.Payts(0).EtPymtHoursWorked = UCase(GetCellData(Flds, "Employment.Payment.HoursWorked"))
        R.Payts(0).EtPymtTaxCode = UCase(GetCellData(Flds, "Employment.Payment.TaxCode"))
        R.Payts(0).EtPymtTaxCodeBasisNonCumulative = GetCellData(Flds, "Employment.Payment.TaxCode.BasisNonCumulative")
        If UseTaxYearEnd >= 2017 Then R.Payts(0).EtPymtTaxRegime = UCase(GetCellData(Flds, "Employment.Payment.TaxRegime"))

        R.Payts(0).EtPymtTaxablePay = GetCellData(Flds, "Employment.Payment.TaxablePay", True)
        R.Payts(0).EtPymtNonTaxOrNICPmt = GetCellData(Flds, "Employment.Payment.NonTaxOrNICPmt", True)
        R.Payts(0).EtPymtDednsFromNetPay = GetCellData(Flds, "Employment.Payment.DednsFromNetPay", True)
        R.Payts(0).EtPymtPayAfterStatDedns = GetCellData(Flds, "Employment.Payment.PayAfterStatDedns", True)
        R.Payts(0).EtPymtBenefitsTaxedViaPayroll = GetCellData(Flds, "Employment.Payment.BenefitsTaxedViaPayroll", True)
        If UseTaxYearEnd >= 2021 Then R.Payts(0).EtPymtClass1ANICsYTD = GetCellData(Flds, "Employment.Payment.Class1ANICsYTD", True)
        R.Payts(0).EtPymtEmpeePenContribnsPaid = GetCellData(Flds, "Employment.Payment.EmpeePenContribnsPaid", True)
        R.Payts(0).EtPymtItemsSubjectToClass1NIC = GetCellData(Flds, "Employment.Payment.ItemsSubjectToClass1NIC", True)
        R.Payts(0).EtPymtEmpeePenContribnsNotPaid = GetCellData(Flds, "Employment.Payment.EmpeePenContribnsNotPaid", True)
        R.Payts(0).EtPymtStudentLoanRecovered = GetCellData(Flds, "Employment.Payment.StudentLoanRecovered", True)
        If UseTaxYearEnd >= 2019 Then R.Payts(0).EtPymtStudentLoanPlanType = GetCellData(Flds, "Employment.Payment.StudentLoanRecovered.PlanType")
        R.Payts(0).EtPymtTaxDeductedOrRefunded = GetCellData(Flds, "Employment.Payment.TaxDeductedOrRefunded", True)

        R.Payts(0).EtPymtOnStrike = GetCellData(Flds, "Employment.Payment.OnStrike")
        R.Payts(0).EtPymtUnpaidAbsence = GetCellData(Flds, "Employment.Payment.UnpaidAbsence")

        R.Payts(0).EtPymtSMPYTD = GetCellData(Flds, "Employment.Payment.SMPYTD", True)
        R.Payts(0).EtPymtOSPPYTD = GetCellData(Flds, "Employment.Payment.SPPYTD", True)
        R.Payts(0).EtPymtSAPYTD = GetCellData(Flds, "Employment.Payment.SAPYTD", True)
        R.Payts(0).EtPymtASPPYTD = GetCellData(Flds, "Employment.Payment.ShPPYTD", True)
        If UseTaxYearEnd >= 2021 Then R.Payts(0).EtPymtSPBPYTD = GetCellData(Flds, "Employment.Payment.SPBPYTD", True)
        If UseTaxYearEnd >= 2026 Then R.Payts(0).SNCPYTD = GetCellData(Flds, "Employment.Payment.SNCPYTD", True)

        R.Payts(0).EtPymtTrivialCommutationPayment1 = GetCellData(Flds, "Employment.Payment.TrivialCommutationPayment1", True)
        R.Payts(0).EtPymtTrivialCommutationPaymentType1 = UCase(GetCellData(Flds, "Employment.Payment.TrivialCommutationPayment.Type1"))
        R.Payts(0).FlexiblyAccessingPensionRights = GetCellData(Flds, "FlexiblyAccessingPensionRights")

        If UseTaxYearEnd <= 2021 Then R.Payts(0).DRincome = GetCellData(Flds, "DRincome", True)

        Dim DV As Decimal
        ' A DRincome that parses as zero is cleared, so 0.00 is stored the same as a blank cell.
        ' Non-numeric text is kept as it is.
        If Decimal.TryParse(R.Payts(0).DRincome, DV) AndAlso DV = 0 Then R.Payts(0).DRincome = ""

        If UseTaxYearEnd >= 2017 Then
            R.Payts(0).PensionDeathBenefit = GetCellData(Flds, "PensionDeathBenefit")
            R.Payts(0).FlexibleDrawDownTaxablePayment = GetCellData(Flds, "FlexibleDrawdownTaxablePayment", True)
            R.Payts(0).FlexibleDrawDownNonTaxablePayment = GetCellData(Flds, "FlexibleDrawdownNonTaxablePayment", True)
        End If
        If UseTaxYearEnd >= 2018 Then R.Payts(0).SerIllHlthLS = GetCellData(Flds, "Seriousillhealthlumpsum")
        ' In a single-line If, both colon-separated assignments belong to the If, so PCELS and
        ' SALS are read only from 2026.
        If UseTaxYearEnd >= 2026 Then R.Payts(0).PCELS = GetCellData(Flds, "PCELS") : R.Payts(0).SALS = GetCellData(Flds, "SALS")

        'NB Letters paired with Values below
        For X As Integer = 1 To 4
            ' Column names take the suffix X. For example, X = 2 reads
            ' Employment.NIlettersAndValues.NIletter2 into index 2 of the letter array, and the
            ' same index is used for that slot's amounts.
            R.Payts(0).EtNILnVNIletter(X) = UCase(GetCellData(Flds, "Employment.NIlettersAndValues.NIletter" & X))
            R.Payts(0).EtNILnVPaySubjectToNIC(X) = GetCellData(Flds, "Employment.NIlettersAndValues.GrossEarningsInPeriod" & X, True)  'EtNILnVGrossEarningsInPeriodN
            R.Payts(0).EtNILnVAtLEL(X) = GetCellData(Flds, "Employment.NIlettersAndValues.AtLELYTD" & X, True)
            R.Payts(0).EtNILnVLELtoPT(X) = GetCellData(Flds, "Employment.NIlettersAndValues.LELtoPTYTD" & X, True)
            ' Before 2017 the band above the primary threshold is split at UAP into two fields.
            ' From 2017 a single PTtoUEL field is read instead, and SCON is read only before 2017.
            If UseTaxYearEnd < 2017 Then
                R.Payts(0).EtNILnVPTtoUAP(X) = GetCellData(Flds, "Employment.NIlettersAndValues.PTtoUAPYTD" & X, True)
                R.Payts(0).EtNILnVUAPtoUEL(X) = GetCellData(Flds, "Employment.NIlettersAndValues.UAPtoUELYTD" & X, True)
            Else
                R.Payts(0).EtNILnVPTtoUEL(X) = GetCellData(Flds, "Employment.NIlettersAndValues.PTtoUELYTD" & X, True)
            End If
            R.Payts(0).EtNILnVTotalEmpNIC(X) = GetCellData(Flds, "Employment.NIlettersAndValues.TotalEmpNICInPd" & X, True)
            R.Payts(0).EtNILnVTotalEmpNICYTD(X) = GetCellData(Flds, "Employment.NIlettersAndValues.TotalEmpNICYTD" & X, True)
            R.Payts(0).EtNILnVEmpeeContribns(X) = GetCellData(Flds, "Employment.NIlettersAndValues.EmpeeContribnsInPd" & X, True)
            R.Payts(0).EtNILnVEmpeeContribnsYTD(X) = GetCellData(Flds, "Employment.NIlettersAndValues.EmpeeContribnsYTD" & X, True)
            If UseTaxYearEnd < 2017 Then
                R.Payts(0).ETNILnVSCON(X) = GetCellData(Flds, "Employment.NIlettersAndValues.SCON" & X)  'not 2017
            End If
            R.Payts(0).EtNILnVGEForNICsYTD(X) = GetCellData(Flds, "Employment.NIlettersAndValues.GrossEarningsForNICsYTD" & X, True)
        Next

        'NB liability data also used in Nonleaf section, but not amounts
        R.Payts(0).EtNIliabDirectorsNIC = GetCellData(Flds, "Employment.DirectorsNIC")
        R.Payts(0).EtNIliabTaxWkOfApptOfDirector = GetCellData(Flds, "Employment.TaxWkOfApptOfDirector")

        ' This value is read from the fixed BHCol position rather than through the field-name
        ' lookup.
        R.Payts(0).HashedBacsHashCode = GetBHData(Flds)

        'taxcalc/taxupd data
        If CalcTax Then
            R.Payts(0).PrevPayInEmp = GetCellData(Flds, "PrevPayInEmp", True)
            R.Payts(0).PrevTaxInEmp = GetCellData(Flds, "PrevTaxInEmp", True)
            R.Payts(0).PrevPayInPrevEmp = GetCellData(Flds, "PrevPayInPrevEmp", True)
            R.Payts(0).PrevTaxInPrevEmp = GetCellData(Flds, "PrevTaxInPrevEmp", True)
            R.Payts(0).PrevPaymentDate = GetCellData(Flds, "PrevPaymentDate", True)
        End If

        If CalcNI Then
            For X As Integer = 1 To 4
                R.Payts(0).PrevGrossEarningsForNICsYTD(X) = GetCellData(Flds, "PrevGrossEarningsForNICsYTD" & X, True)
                R.Payts(0).PrevEmployerNICToDate(X) = GetCellData(Flds, "PrevEmployerNICToDate" & X, True)
                R.Payts(0).PrevEmployeeNICToDate(X) = GetCellData(Flds, "PrevEmployeeNICToDate" & X, True)
                R.Payts(0).PrevLELYTD(X) = GetCellData(Flds, "PrevLELYTD" & X, True)
                R.Payts(0).PrevLELtoPTYTD(X) = GetCellData(Flds, "PrevLELtoPTYTD" & X, True)
                R.Payts(0).PrevPTtoUELYTD(X) = GetCellData(Flds, "PrevPTtoUELYTD" & X, True)
            Next
        End If

        If CalcSL Then
            R.Payts(0).PrevStudLoanRec = GetCellData(Flds, "PrevStudLoanRec", True)
            R.Payts(0).CalcStudLoanDeds = GetCellData(Flds, "CalcStudLoanDeds")
            ' Before 2019 the plan type is read only when student loans are calculated. From 2019
            ' it has already been read for every row above.
            If UseTaxYearEnd < 2019 Then R.Payts(0).EtPymtStudentLoanPlanType = GetCellData(Flds, "Employment.Payment.StudentLoanRecovered.PlanType")
        End If

        If CalcDEA Then
            R.Payts(0).DirectEarningsAttachment = GetCellData(Flds, "DirectEarningsAttachment")
            R.Payts(0).DEARate = GetCellData(Flds, "DEARate")
            R.Payts(0).GrossEarningsforDEA = GetCellData(Flds, "GrossEarningsforDEA", True)
            R.Payts(0).DEADeductions = GetCellData(Flds, "DEADeductions", True)
        End If

        ' Cars is reset to Nothing first, so rows before 2018 carry no car array.
        R.Payts(0).Cars = Nothing
        If UseTaxYearEnd >= 2018 Then
            R.Payts(0).Cars = New CarBenefits(14) {}  'NB Max re paystruct
            R.Payts(0).NoCars = 15
            ' L runs from 1 to 15 to match the column suffixes, while the array index is L - 1.
            ' All 15 entries are created, and NoCars is 15 whether or not their cells are filled.
            For L As Integer = 1 To 15
                R.Payts(0).Cars(L - 1) = New CarBenefits
                R.Payts(0).Cars(L - 1).Make = GetCellData(Flds, "Make" & L)
                If UseTaxYearEnd >= 2021 Then
                    R.Payts(0).Cars(L - 1).DateFirstRegistered = GetCellDataDt(Flds, "DateFirstRegistered" & L, CSV)
                    R.Payts(0).Cars(L - 1).ZeroEmissionsMileage = GetCellData(Flds, "ZeroEmissionsMileage" & L)
                End If

                R.Payts(0).Cars(L - 1).CO2 = UCase(GetCellData(Flds, "CO2" & L))  'can have suffix eg g
                R.Payts(0).Cars(L - 1).Fuel = UCase(GetCellData(Flds, "Fuel" & L))
                R.Payts(0).Cars(L - 1).ID = GetCellData(Flds, "ID" & L)
                R.Payts(0).Cars(L - 1).Amendment = GetCellData(Flds, "Amendment" & L)
                R.Payts(0).Cars(L - 1).Price = GetCellData(Flds, "Price" & L, True)
                R.Payts(0).Cars(L - 1).AvailFrom = GetCellDataDt(Flds, "AvailFrom" & L, CSV)
                R.Payts(0).Cars(L - 1).CashEquiv = GetCellData(Flds, "CashEquiv" & L, True)
                R.Payts(0).Cars(L - 1).AvailTo = GetCellDataDt(Flds, "AvailTo" & L, CSV)
                R.Payts(0).Cars(L - 1).FreeFuelProv = GetCellDataDt(Flds, "FreeFuelProv" & L, CSV)
                R.Payts(0).Cars(L - 1).FreeFuelCashEquiv = GetCellData(Flds, "FreeFuelCashEquiv" & L, True)
                R.Payts(0).Cars(L - 1).FreeFromWithD = GetCellDataDt(Flds, "FreeFromWithD" & L, CSV)
            Next
        End If

        If UseTaxYearEnd >= 2019 Then R.Payts(0).C1ANICtermination = GetCellData(Flds, "C1ANICTermination", True)
        If UseTaxYearEnd >= 2019 Then R.Payts(0).C1ANICterminationYTD = GetCellData(Flds, "C1ANICTerminationYTD", True)

        If UseTaxYearEnd >= 2020 Then
            R.Payts(0).HasPostGrad = GetCellData(Flds, "HasPostGradLoan")
            R.Payts(0).PostGrad = GetCellData(Flds, "PostGradLoan", True)
            R.Payts(0).PostGradTD = GetCellData(Flds, "PostGradLoanYTD", True)
        End If

        Return R
    End Function

    ''' <summary>
    ''' Reads a date cell with the same lookup as GetCellData. When CSV is set, the raw text is
    ''' passed to GenDateString with CSV_DateForm; otherwise the cell text is returned as found. A
    ''' result that is only whitespace becomes empty.
    ''' </summary>
    Private Function GetCellDataDt(ByVal Flds() As String, ByVal N As String, ByVal CSV As Boolean) As String
        GetCellDataDt = ""
        ' need to convert CSV to use same dt format as xml
        Dim K As Long = Keys.Item(UCase(N))
        Dim DT As Frmts = DCols(K)
        If DT.SrcCol >= 0 Then
            ' ColId is 1-based, so 1 is subtracted to index the 0-based Flds array. For example,
            ' ColId 3 reads Flds(2).
            Dim C As Integer = SCols(DT.SrcCol).ColId - 1
            If C < Flds.Length Then GetCellDataDt = Flds(C)
            If CSV Then GetCellDataDt = GenDateString(GetCellDataDt, CSV_DateForm)
        End If
        If Trim(GetCellDataDt) = "" Then GetCellDataDt = ""
    End Function
    ''' <summary>
    ''' Unlike the named readers, this uses BHCol directly as a 0-based index. A negative BHCol, or
    ''' one past the row's end, gives an empty string. The result is lower-cased, so AB12 and ab12
    ''' are stored alike.
    ''' </summary>
    Private Function GetBHData(ByVal Flds() As String) As String
        GetBHData = ""
        Dim C As Integer = BHCol
        If C >= 0 And C < Flds.Length Then
            GetBHData = Flds(C)
            If Trim(GetBHData) = "" Then GetBHData = ""
        End If

        GetBHData = LCase(GetBHData)
    End Function


    ''' <summary>
    ''' Generic text reader. Values are not trimmed, but cells holding only whitespace become empty.
    ''' StripOutPS removes only the pound sign, so £1,250.00 becomes 1,250.00 with the comma kept.
    ''' </summary>
    Private Function GetCellData(ByVal Flds() As String, ByVal N As String, Optional ByVal StripOutPS As Boolean = False) As String
        GetCellData = ""
        Dim K As Long = Keys.Item(UCase(N))
        Dim DT As Frmts = DCols(K)
        If DT.SrcCol >= 0 Then
            Dim C As Integer = SCols(DT.SrcCol).ColId - 1
            If C < Flds.Length Then GetCellData = Flds(C)
            If StripOutPS Then GetCellData = Replace(GetCellData, "£", "")
        End If
        If Trim(GetCellData) = "" Then GetCellData = ""
    End Function
    ''' <summary>
    ''' Writes V into the CSV field array at the mapped column, and does nothing for unmapped
    ''' fields. Because Flds is ByRef, the caller sees the array after any resize.
    ''' </summary>
    Private Sub SetCellDatacsv(ByRef Flds() As String, ByVal R As Integer, ByVal N As String, ByVal V As String)
        Dim K As Long = Keys.Item(UCase(N))
        Dim DT As Frmts = DCols(K)
        If DT.SrcCol >= 0 Then
            Dim C As Integer = SCols(DT.SrcCol).ColId - 1
            ' ReDim Preserve Flds(C) sets the upper bound to C. For example, a 4-element row
            ' written at C = 6 grows to 7 elements, with elements 4 and 5 left as Nothing.
            If C >= Flds.Length Then ReDim Preserve Flds(C)
            Flds(C) = V
        End If
    End Sub
    ''' <summary>
    ''' Excel counterpart of SetCellDatacsv, writing to row R. ColId is used without subtracting 1
    ''' because worksheet Cells indices are 1-based.
    ''' </summary>
    Private Sub SetCellData(ByRef WS As Microsoft.Office.Interop.Excel.Worksheet, ByVal R As Integer, ByVal N As String, ByVal V As String)
        Dim K As Long = Keys.Item(UCase(N))
        Dim DT As Frmts = DCols(K)
        If DT.SrcCol >= 0 Then
            Dim C As Integer = SCols(DT.SrcCol).ColId
            WS.Cells(R, C) = V
        End If
    End Sub

    ''' <summary>
    ''' Reads a sort-code cell and normalises it through SetSC, so unlike GetCellData the value also
    ''' comes back trimmed.
    ''' </summary>
    Private Function GetCellDataSC(ByVal Flds() As String, ByVal N As String) As String
        Dim W As String = ""
        Dim K As Long = Keys.Item(UCase(N))
        Dim DT As Frmts = DCols(K)
        If DT.SrcCol >= 0 Then
            Dim C As Integer = SCols(DT.SrcCol).ColId - 1
            If C < Flds.Length Then W = Flds(C)
        End If
        Return SetSC(W)
    End Function

    ''' <summary>
    ''' Only values made up solely of digits and hyphens are changed: hyphens are removed and short
    ''' results are left-padded with zeros. For example, 1-23-45 with surrounding spaces trims to
    ''' 1-23-45, then becomes 12345 and then 012345. Any other text, such as 12 34 56, is returned
    ''' trimmed but otherwise unchanged, and longer digit strings are not cut.
    ''' </summary>
    Private Function SetSC(ByVal tmp As String) As String
        SetSC = Trim(tmp)
        If SetSC <> "" AndAlso Regex.IsMatch(SetSC, "^[0-9\-]*$") Then
            SetSC = Replace(SetSC, "-", "")
            If SetSC.Length < 6 Then SetSC = SetSC.PadLeft(6, "0"c)
        End If
    End Function

    ''' <summary>
    ''' Reads a NI-number cell and upper-cases it before padding. Unlike GetCellData, there is no
    ''' step that turns whitespace into an empty string, so the padded result is returned as it is.
    ''' </summary>
    Private Function GetCellDataN(ByVal Flds() As String, ByVal N As String) As String
        Dim V As String = ""
        Dim K As Long = Keys.Item(UCase(N))
        Dim DT As Frmts = DCols(K), C As Integer
        If DT.SrcCol >= 0 Then
            C = SCols(DT.SrcCol).ColId - 1
            If C < Flds.Length Then V = UCase(Flds(C))
        End If

        'pad to 9 chars
        GetCellDataN = PadString(V, 9, " ")
    End Function

    'state is same as passed param if this amount field exists in input but letter blank
    'does not check if Letter actually has a value
    Private Function IsNILReqExc(ByVal P As PDETS, ByVal N As Long, ByVal Y As Long) As Boolean
        ' Returns True only when letter slot N is blank and at least one listed amount field in
        ' that slot is not blank. When a letter is present, or all amounts are blank, it stays
        ' False. Y picks the field list: years before 2013 check nine fields, and later years add
        ' SCON and GrossEarningsForNICsYTD.
        IsNILReqExc = False  'ie an exception not raised as letter present
        Dim F() As String
        If GetProp(P, "EtNILnVNIletter", N) = "" Then
            'check relevant vars to see if any contain 'N' - NB not checking validity here just that letter mciht be required
            If Y < 2013 Then
                F = {"EtNILnVPaySubjectToNIC", "EtNILnVAtLEL", "EtNILnVLELtoPT", "EtNILnVPTtoUAP", "EtNILnVUAPtoUEL", "EtNILnVTotalEmpNIC", "EtNILnVTotalEmpNICYTD", "EtNILnVEmpeeContribns", "EtNILnVEmpeeContribnsYTD"}

            Else
                'removed EtNILnVPTtoUEL added ETNILnVSCON EtNILnVGEForNICsYTD 2013
                F = {"EtNILnVPaySubjectToNIC", "EtNILnVAtLEL", "EtNILnVLELtoPT", "EtNILnVPTtoUAP", "EtNILnVUAPtoUEL", "EtNILnVTotalEmpNIC", "EtNILnVTotalEmpNICYTD", "EtNILnVEmpeeContribns", "EtNILnVEmpeeContribnsYTD", "ETNILnVSCON", "EtNILnVGEForNICsYTD"}
            End If

            ' The loop stops at the first non-blank field, since one is enough to return True. A
            ' field the year does not support reads as blank through GetProp.
            For X As Integer = 0 To F.Length - 1
                If GetProp(P, F(X), N) <> "" Then
                    IsNILReqExc = True
                    Exit For
                End If
            Next
        End If
    End Function

    Private Function GetProp(ByVal P As PDETS, ByVal N As String, ByVal i As Long) As String
        Try
            ' Reads indexed property N of P by late binding, passing i as the index argument. For
            ' example, GetProp(P, "EtNILnVAtLEL", 2) returns the value in slot 2. Any exception,
            ' including one from an unknown property name, returns an empty string, so a missing
            ' property and a blank one look the same to callers.
            Return CallByName(P, N, CallType.Get, i)
        Catch ex As Exception
            Return ""  'eg if not supported in selected tax year (reqs matching bits in nonleafclass)
        End Try
    End Function
End Class
