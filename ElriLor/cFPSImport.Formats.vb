' Builds, in a fixed order, the table of FPS elements this import recognises. Each entry pairs an
' XML element path or an internal key with a spreadsheet column heading, and some entries also
' carry a second heading. Every entry goes through AddFrmt, AddDFrmt or AddCFrmt with the shared
' DCols, DC and Keys, so the order of the calls below is the order in which entries are added.
' UseTaxYearEnd decides which year-specific elements are included, DoCalcs adds previous-figure
' and DEA columns, and FPS_SplitFile makes SetPB(1) run between groups. BACS headings that are
' dropped from 2025 go into MissingCols instead.
Imports VELROLIXBase.ColMatching

Partial Public Class cFPSImport
    Inherits VELROLIXBase._IImport

    ''' <summary>
    ''' This one method builds the layout for every year: its UseTaxYearEnd branches range from
    ''' below 2017 up to 2026 and later, so a new year's element is added here behind its own year
    ''' test.
    ''' </summary>
    Private Sub LoadFormats2013()

        ' DC is reset to zero and Keys is replaced before the first Add call, so every call below
        ' starts from an empty set of keys. UsePR is set here as well, and it does not depend on
        ' the tax year.
        DC = 0
        Keys = New Collection
        UsePR = IsAuto OrElse Properties.UsePAYERefFromSS

        ' SetPB(1) is called only when FPS_SplitFile is set, once before each group of entries and
        ' once inside each NI letter pass. Without a split file none of these calls happen.
        If FPS_SplitFile Then SetPB(1)
        ' MissingCols is cleared so it holds only what this run adds, which is currently the four
        ' BACS headings for tax year ends of 2025 and later.
        MissingCols.Clear()
        AddFrmt(DCols, DC, Keys, "PAYEREF", "PAYE Ref") ' Leave out any spaces between later elements
        AddFrmt(DCols, DC, Keys, "EmployeeDetails.NINO", "NINO")
        AddFrmt(DCols, DC, Keys, "EmployeeDetails.Name.Ttl", "Title")
        AddFrmt(DCols, DC, Keys, "EmployeeDetails.Name.Fore1", "Forename 1")
        AddFrmt(DCols, DC, Keys, "EmployeeDetails.Name.Fore2", "Forename 2")
        AddFrmt(DCols, DC, Keys, "EmployeeDetails.Name.Initials", "Initials")
        AddFrmt(DCols, DC, Keys, "EmployeeDetails.Name.Sur", "Surname")

        If FPS_SplitFile Then SetPB(1)

        'Address Master
        AddFrmt(DCols, DC, Keys, "EmployeeDetails.Address.Line1", "Address 1")
        AddFrmt(DCols, DC, Keys, "EmployeeDetails.Address.Line2", "Address 2")
        AddFrmt(DCols, DC, Keys, "EmployeeDetails.Address.Line3", "Address 3")
        AddFrmt(DCols, DC, Keys, "EmployeeDetails.Address.Line4", "Address 4")
        AddFrmt(DCols, DC, Keys, "EmployeeDetails.Address.UKPostcode", "Postcode")
        AddFrmt(DCols, DC, Keys, "EmployeeDetails.Address.ForeignCountry", "Country")

        ' Non Master
        AddDFrmt(DCols, DC, Keys, "EmployeeDetails.BirthDate", "Birthdate")

        AddFrmt(DCols, DC, Keys, "EmployeeDetails.Gender", "Gender")

        'No Passport Master element this year
        AddFrmt(DCols, DC, Keys, "EmployeeDetails.PassportNumber", "Passport Number")

        If FPS_SplitFile Then SetPB(1)

        'These are Partner's Name and NINO Master elements and are all optional
        AddFrmt(DCols, DC, Keys, "EmployeeDetails.PartnerDetails.NINO", "Partners NINO")
        AddFrmt(DCols, DC, Keys, "EmployeeDetails.PartnerDetails.Name.Fore1", "Partners Forename 1")
        AddFrmt(DCols, DC, Keys, "EmployeeDetails.PartnerDetails.Name.Fore2", "Partners Forename 2")
        AddFrmt(DCols, DC, Keys, "EmployeeDetails.PartnerDetails.Name.Initials", "Partners Initials")
        AddFrmt(DCols, DC, Keys, "EmployeeDetails.PartnerDetails.Name.Sur", "Partners Surname")

        ' OffPayrollWorker is added from a tax year end of 2021 onward, and WorkPlacepostCode from
        ' 2026. For 2020 neither entry exists, so everything after this point comes one or two
        ' places earlier in the sequence.
        If UseTaxYearEnd >= 2021 Then
            AddFrmt(DCols, DC, Keys, "Employment.OffPayrollWorker", "Off Payroll Worker") ' was WorkingPat
        End If
        If UseTaxYearEnd >= 2026 Then
            AddFrmt(DCols, DC, Keys, "Employment.WorkPlacepostCode", "Workplace Postcode") ' Workplace Postcode - Master element
        End If

        AddFrmt(DCols, DC, Keys, "Employment.OccPenInd", "Occ Pen Indicator") 'New FPS  'Master element

        If FPS_SplitFile Then SetPB(1)

        AddDFrmt(DCols, DC, Keys, "Employment.Starter.StartDate", "Start Date")


        AddFrmt(DCols, DC, Keys, "Employment.Starter.StartDec", "Start Dec")


        AddFrmt(DCols, DC, Keys, "Employment.Starter.StudentLoan", "Has Student Loan")

        AddFrmt(DCols, DC, Keys, "Employment.Starter.Seconded.StayOver183Days", "Seconded (183 days or more)")
        AddFrmt(DCols, DC, Keys, "Employment.Starter.Seconded.StayLessThan183Days", "Seconded (less than 183 days)")
        AddFrmt(DCols, DC, Keys, "Employment.Starter.Seconded.InOutUK", "Seconded (In Out)")
        ' A second heading string, "EEA Citizen", is passed for this element, alongside the short
        ' heading "EEACommCit".
        AddFrmt(DCols, DC, Keys, "Employment.Starter.Seconded.EEACitizen", "EEACommCit", "EEA Citizen")
        AddFrmt(DCols, DC, Keys, "Employment.Starter.Seconded.EPM6", "EPM6")

        AddFrmt(DCols, DC, Keys, "Employment.Starter.OccPension.Bereaved", "OccPen Bereaved") 'New FPS
        ' Money amounts such as the occupational pension amount and the figures-to-date totals are
        ' passed to AddCFrmt.
        AddCFrmt(DCols, DC, Keys, "Employment.Starter.OccPension.Amount", "Occ Pen Amount") 'New FPS

        If FPS_SplitFile Then SetPB(1)

        AddFrmt(DCols, DC, Keys, "Employment.PayId", "PayID")
        AddFrmt(DCols, DC, Keys, "Employment.PayIdChgd.PayrollIdChangedIndicator", "PayID Changed")
        AddFrmt(DCols, DC, Keys, "Employment.PayIdChgd.OldPayrollId", "Old PayID")

        AddFrmt(DCols, DC, Keys, "Employment.PaymentToANonInd", "Payment To A Non Individual") 'New FPS
        AddFrmt(DCols, DC, Keys, "Employment.IrrEmp", "Irregular Emp")
        AddDFrmt(DCols, DC, Keys, "Employment.LeavingDate", "Leaving Date")
        AddCFrmt(DCols, DC, Keys, "Employment.FiguresToDate.TaxablePay", "Taxable Pay To Date")
        AddCFrmt(DCols, DC, Keys, "Employment.FiguresToDate.TotalTax", "Tax To Date")
        AddCFrmt(DCols, DC, Keys, "Employment.FiguresToDate.StudentLoansTD", "Student Loan To Date")
        AddCFrmt(DCols, DC, Keys, "Employment.FiguresToDate.BenefitsTaxedViaPayrollYTD", "Benefits Taxed Via Payroll YTD") 'Master
        AddCFrmt(DCols, DC, Keys, "Employment.FiguresToDate.EmpeePenContribnsPaidYTD", "Employee Pen Cont Paid YTD") 'Master
        AddCFrmt(DCols, DC, Keys, "Employment.FiguresToDate.EmpeePenContribnsNotPaidYTD", "Employee Pen Cont Not Paid YTD") 'Master
        If FPS_SplitFile Then SetPB(1)


        ' For a tax year end below 2025, the four BACS elements are mapped. From 2025 they are not
        ' mapped, and their headings are recorded in MissingCols under the same names they would
        ' otherwise have had.
        If UseTaxYearEnd < 2025 Then
            AddFrmt(DCols, DC, Keys, "Employment.Payment.BACSRandomString", "BACS Random String")
            AddFrmt(DCols, DC, Keys, "Employment.Payment.BACSOrigSortCode", "Originator Sort Code")
            AddFrmt(DCols, DC, Keys, "Employment.Payment.BACSRecSortCode", "Recipient Sort Code")
            AddFrmt(DCols, DC, Keys, "Employment.Payment.BACSAmountInPence", "Amount In Pence")
        Else
            MissingCols.Add("BACS Random String")
            MissingCols.Add("Originator Sort Code")
            MissingCols.Add("Recipient Sort Code")
            MissingCols.Add("Amount In Pence")
        End If

        AddFrmt(DCols, DC, Keys, "Employment.Payment.PayFreq", "Frequency")
        AddDFrmt(DCols, DC, Keys, "Employment.Payment.PmtDate", "Payment Date")

        ' "Late Reason" is the first heading and "Late Reporting Reason" is passed as a second
        ' heading for the same element.
        AddFrmt(DCols, DC, Keys, "Employment.Payment.LateReason", "Late Reason", "Late Reporting Reason") 'New FPS
        AddFrmt(DCols, DC, Keys, "Employment.Payment.WeekNo", "Week No") 'New FPS
        AddFrmt(DCols, DC, Keys, "Employment.Payment.MonthNo", "Month No") 'New FPS
        AddFrmt(DCols, DC, Keys, "Employment.Payment.PeriodsCovered", "Periods Covered ") 'New FPS
        AddFrmt(DCols, DC, Keys, "Employment.Payment.AggregatedEarnings", "Aggregated Earnings") 'New FPS
        AddFrmt(DCols, DC, Keys, "Employment.Payment.PmtAfterLeaving", "Payment After Leaving") 'New FPS
        AddFrmt(DCols, DC, Keys, "Employment.Payment.HoursWorked", "Hours Worked") 'New FPS

        AddFrmt(DCols, DC, Keys, "Employment.Payment.TaxCode", "Tax Code")
        ' The element path is a child of TaxCode. "Week1/Month1" is passed as a second heading
        ' next to "Basis Non Cumulative".
        AddFrmt(DCols, DC, Keys, "Employment.Payment.TaxCode.BasisNonCumulative", "Basis Non Cumulative", "Week1/Month1") 'Master replaces "Employment.Payment.Wk1Mth1"
        AddFrmt(DCols, DC, Keys, "Employment.Payment.TaxRegime", "Tax Regime") 'New FPS

        AddCFrmt(DCols, DC, Keys, "Employment.Payment.TaxablePay", "Taxable Pay")
        AddCFrmt(DCols, DC, Keys, "Employment.Payment.NonTaxOrNICPmt", "Non Tax Or NI Payments") 'Master
        AddCFrmt(DCols, DC, Keys, "Employment.Payment.DednsFromNetPay", "Deds From Net Pay") 'Master
        AddCFrmt(DCols, DC, Keys, "Employment.Payment.PayAfterStatDedns", "Pay After Deds") 'Master
        AddCFrmt(DCols, DC, Keys, "Employment.Payment.BenefitsTaxedViaPayroll", "Benefits Taxed Via Payroll")
        ' From 2021 the Class1ANICsYTD element is added with two headings. The 2021 year also
        ' still takes DRincome further down, because that entry uses a test of 2021 or below.
        If UseTaxYearEnd >= 2021 Then
            AddCFrmt(DCols, DC, Keys, "Employment.Payment.Class1ANICsYTD", "Class1A NICs YTD", "Termination Class 1A NICs YTD")
        End If
        AddCFrmt(DCols, DC, Keys, "Employment.Payment.EmpeePenContribnsPaid", "Employee Pen Cont Paid")
        AddCFrmt(DCols, DC, Keys, "Employment.Payment.ItemsSubjectToClass1NIC", "Items Subject To Class 1NIC")
        AddCFrmt(DCols, DC, Keys, "Employment.Payment.EmpeePenContribnsNotPaid", "Employee Pen Cont Not Paid")
        AddCFrmt(DCols, DC, Keys, "Employment.Payment.StudentLoanRecovered", "Student Loan Recovered")

        ' From 2019 the plan type is always mapped here. Before 2019 the same key is added only
        ' inside the DoCalcs block, so for any year it appears at most once.
        If UseTaxYearEnd >= 2019 Then
            AddFrmt(DCols, DC, Keys, "Employment.Payment.StudentLoanRecovered.PlanType", "Student Loan Plan Type")
        End If

        AddCFrmt(DCols, DC, Keys, "Employment.Payment.TaxDeductedOrRefunded", "Tax Ded/Ref", "Tax Deducted or Refunded")
        If FPS_SplitFile Then SetPB(1)


        AddFrmt(DCols, DC, Keys, "Employment.Payment.OnStrike", "On Strike")
        AddFrmt(DCols, DC, Keys, "Employment.Payment.UnpaidAbsence", "Unpaid Absence")

        AddCFrmt(DCols, DC, Keys, "Employment.Payment.SMPYTD", "SMPYTD")
        AddCFrmt(DCols, DC, Keys, "Employment.Payment.SPPYTD", "SPPYTD")
        AddCFrmt(DCols, DC, Keys, "Employment.Payment.SAPYTD", "SAPYTD")
        AddCFrmt(DCols, DC, Keys, "Employment.Payment.ShPPYTD", "ShPPYTD")
        ' SPBPYTD is added from 2021 and SNCPYTD from 2026. The four statutory pay YTD entries
        ' above them are added for every year.
        If UseTaxYearEnd >= 2021 Then
            AddCFrmt(DCols, DC, Keys, "Employment.Payment.SPBPYTD", "SPBPYTD")
        End If
        If UseTaxYearEnd >= 2026 Then
            AddCFrmt(DCols, DC, Keys, "Employment.Payment.SNCPYTD", "SNCPYTD") ' SNCPYTD new 2026/27
        End If
        ' The element path ends in "1" while the heading has no number, and the type on the next
        ' line follows the same pattern.
        AddCFrmt(DCols, DC, Keys, "Employment.Payment.TrivialCommutationPayment1", "Trivial Commutation Payment") 'New FPS - using Cash for this field not Amount
        AddFrmt(DCols, DC, Keys, "Employment.Payment.TrivialCommutationPayment.Type1", "Trivial Commutation Payment Type") 'New FPS

        AddFrmt(DCols, DC, Keys, "FlexiblyAccessingPensionRights", "Flexibly accessing pension rights") 'New FPS

        ' Pension death benefit and the two flexible drawdown amounts need a tax year end of 2017
        ' or later. The serious ill health lump sum needs 2018, and PCELS and SALS need 2026.
        If UseTaxYearEnd >= 2017 Then
            AddFrmt(DCols, DC, Keys, "PensionDeathBenefit", "Pension Death Benefit") 'New FPS - for 2017 onwards
            AddCFrmt(DCols, DC, Keys, "FlexibleDrawdownTaxablePayment", "Flexible drawdown taxable payment")
            AddCFrmt(DCols, DC, Keys, "FlexibleDrawdownNonTaxablePayment", "Flexible drawdown non-taxable payment")
        End If

        If UseTaxYearEnd >= 2018 Then
            AddFrmt(DCols, DC, Keys, "Seriousillhealthlumpsum", "Serious ill health lump sum")
        End If

        If UseTaxYearEnd >= 2026 Then
            AddFrmt(DCols, DC, Keys, "PCELS", "PCELS")
            AddFrmt(DCols, DC, Keys, "SALS", "SALS")
        End If

        ' These keys hold previous-pay, previous-tax, student loan and DEA figures, and they are
        ' added only when DoCalcs is set. With DoCalcs off, none of these headings are looked for.
        If DoCalcs Then
            AddCFrmt(DCols, DC, Keys, "PrevPayInEmp", "Previous Pay In This Employment")
            AddCFrmt(DCols, DC, Keys, "PrevTaxInEmp", "Previous Tax In This Employment")
            AddDFrmt(DCols, DC, Keys, "PrevPaymentDate", "Previous Payment Date")
            AddCFrmt(DCols, DC, Keys, "PrevPayInPrevEmp", "Pay In Prev Employment")
            AddCFrmt(DCols, DC, Keys, "PrevTaxInPrevEmp", "Tax In Prev Employment")
            AddCFrmt(DCols, DC, Keys, "PrevStudLoanRec", "Prev Student Loan Recovered")
            AddFrmt(DCols, DC, Keys, "CalcStudLoanDeds", "Calc Student Loan Deductions")
            ' This puts the plan type back for years before 2019, so that CalcStudLoanDeds has it.
            ' For example, a 2018 run with DoCalcs gets the key here, right after
            ' CalcStudLoanDeds, while a 2018 run without DoCalcs never gets it.
            If UseTaxYearEnd < 2019 Then
                AddFrmt(DCols, DC, Keys, "Employment.Payment.StudentLoanRecovered.PlanType", "Student Loan Plan Type") 'back for CalcStudLoanDeds
            End If

            AddFrmt(DCols, DC, Keys, "DirectEarningsAttachment", "Direct Earnings Attachment")
            AddCFrmt(DCols, DC, Keys, "DEARate", "DEA Rate")
            AddCFrmt(DCols, DC, Keys, "GrossEarningsforDEA", "Gross Earnings for DEA")
            AddCFrmt(DCols, DC, Keys, "DEADeductions", "DEA Deductions")
        End If

        If UseTaxYearEnd <= 2021 Then
            ' DRincome has "Disguised Remuneration Income" as a second heading and is added only
            ' for tax year ends of 2021 or below.
            AddCFrmt(DCols, DC, Keys, "DRincome", "DRincome", "Disguised Remuneration Income") 'master field added 2019/20, Disguised Remuneration Income Changed 2020/21
        End If

        ' NI letters and values
        For n As Integer = 1 To 4
            'Xml values to cols 
            AddFrmt(DCols, DC, Keys, "Employment.NIlettersAndValues.NIletter" & n, "NILetter " & n)
            ' The loop runs four passes, one for each NI letter slot, and appends n to both the
            ' key and the heading. For example, n = 3 gives
            ' "Employment.NIlettersAndValues.NIletter3" with the heading "NILetter 3". From 2017
            ' each pass adds 10 entries without DoCalcs. Before 2017 it adds 12, because of the
            ' split PT band entries and SCON.
            AddCFrmt(DCols, DC, Keys, "Employment.NIlettersAndValues.GrossEarningsInPeriod" & n, "Gross Earnings For NICs In Period " & n)  'These are Master elements and are all optional

            AddCFrmt(DCols, DC, Keys, "Employment.NIlettersAndValues.AtLELYTD" & n, "LEL YTD " & n)
            AddCFrmt(DCols, DC, Keys, "Employment.NIlettersAndValues.LELtoPTYTD" & n, "LEL to PT YTD " & n)

            ' Before 2017 the PT band is split into PTtoUAPYTD and UAPtoUELYTD, which makes two
            ' entries. From 2017 it is the single PTtoUELYTD. Across the four letters that is 8
            ' entries against 4.
            If UseTaxYearEnd < 2017 Then
                AddCFrmt(DCols, DC, Keys, "Employment.NIlettersAndValues.PTtoUAPYTD" & n, "PT to UAP YTD " & n)
                AddCFrmt(DCols, DC, Keys, "Employment.NIlettersAndValues.UAPtoUELYTD" & n, "UAP to UEL YTD " & n)
            Else
                AddCFrmt(DCols, DC, Keys, "Employment.NIlettersAndValues.PTtoUELYTD" & n, "PT to UEL YTD " & n)
            End If

            ' The element names say Total or Emp while the second headings say Employer or
            ' Employee NIC. For example, n = 2 passes "Total NIC 2" and "Employer NIC 2".
            AddCFrmt(DCols, DC, Keys, "Employment.NIlettersAndValues.TotalEmpNICInPd" & n, "Total NIC " & n, "Employer NIC " & n)
            AddCFrmt(DCols, DC, Keys, "Employment.NIlettersAndValues.TotalEmpNICYTD" & n, "Total NIC To Date " & n, "Employer NIC To Date " & n)
            AddCFrmt(DCols, DC, Keys, "Employment.NIlettersAndValues.EmpeeContribnsInPd" & n, "Employee Conts " & n, "Employee NIC " & n)
            AddCFrmt(DCols, DC, Keys, "Employment.NIlettersAndValues.EmpeeContribnsYTD" & n, "Employee Conts To Date " & n, "Employee NIC To Date " & n)
            ' SCON is added only for tax year ends below 2017, once for each letter.
            If UseTaxYearEnd < 2017 Then AddFrmt(DCols, DC, Keys, "Employment.NIlettersAndValues.SCON" & n, "SCON " & n)
            AddCFrmt(DCols, DC, Keys, "Employment.NIlettersAndValues.GrossEarningsForNICsYTD" & n, "Gross Earnings For NICs YTD " & n)  'These are Master elements and are all optional
            ' This call runs once per NI letter pass when the file is split, so a split run makes
            ' four calls inside the loop.
            If FPS_SplitFile Then SetPB(1)

            If DoCalcs Then
                ' The second heading drops the number only for the first letter. n = 1 gives "Prev
                ' Gross Earnings For NICs YTD", while n = 2 gives "Prev Gross Earnings For NICs
                ' YTD 2", which matches the first heading. PrevPTtoUELYTD is added for every year,
                ' including years before 2017.
                AddCFrmt(DCols, DC, Keys, "PrevGrossEarningsForNICsYTD" & n, "Prev Gross Earnings For NICs YTD " & n, "Prev Gross Earnings For NICs YTD" & Misc.IIf(n = 1, "", " " & n))
                AddCFrmt(DCols, DC, Keys, "PrevEmployerNICToDate" & n, "Prev Employer NIC To Date " & n, "Prev Employer NIC To Date" & Misc.IIf(n = 1, "", " " & n))
                AddCFrmt(DCols, DC, Keys, "PrevEmployeeNICToDate" & n, "Prev Employee NIC To Date " & n, "Prev Employee NIC To Date" & Misc.IIf(n = 1, "", " " & n))
                AddCFrmt(DCols, DC, Keys, "PrevLELYTD" & n, "Prev LEL YTD " & n, "Prev LEL YTD" & Misc.IIf(n = 1, "", " " & n))
                AddCFrmt(DCols, DC, Keys, "PrevLELtoPTYTD" & n, "Prev LEL to PT YTD " & n, "Prev LEL to PT YTD" & Misc.IIf(n = 1, "", " " & n))
                AddCFrmt(DCols, DC, Keys, "PrevPTtoUELYTD" & n, "Prev PT to UEL YTD " & n, "Prev PT to UEL YTD" & Misc.IIf(n = 1, "", " " & n))
            End If

        Next n

        ' The two director entries come after all four NI letter passes, so they follow the last
        ' letter's entries in the sequence.
        AddFrmt(DCols, DC, Keys, "Employment.DirectorsNIC", "Directors NIC")  'Changed from Employment.NICbasis
        AddFrmt(DCols, DC, Keys, "Employment.TaxWkOfApptOfDirector", "Tax Week Of Appt Of Director")


        'Benefits In kind 
        If UseTaxYearEnd >= 2018 Then

            ' From 2018, fifteen car slots are added. Each slot has 12 entries, or 14 from 2021
            ' when the registration date and zero emissions mileage are included. That gives 180
            ' or 210 entries in total.
            For b As Integer = 1 To 15

                ' Only the first car passes a second heading. The first heading has no number,
                ' such as "CO2 emissions", and the second ends in " 1", such as "CO2 emissions 1".
                ' Cars 2 to 15 get a single numbered heading.
                If b = 1 Then
                    AddFrmt(DCols, DC, Keys, "Make1", "Make and model of car", "Make and model of car 1")
                    If UseTaxYearEnd >= 2021 Then
                        AddDFrmt(DCols, DC, Keys, "DateFirstRegistered1", "Date first registered", "Date first registered 1")
                    End If
                    AddFrmt(DCols, DC, Keys, "CO21", "CO2 emissions", "CO2 emissions 1")
                    If UseTaxYearEnd >= 2021 Then
                        AddFrmt(DCols, DC, Keys, "ZeroEmissionsMileage1", "Zero emissions mileage", "Zero emissions mileage 1")
                    End If
                    AddFrmt(DCols, DC, Keys, "Fuel1", "Fuel type", "Fuel type 1")
                    AddFrmt(DCols, DC, Keys, "ID1", "Car identifier", "Car identifier 1")
                    AddFrmt(DCols, DC, Keys, "Amendment1", "Amendment indicator", "Amendment indicator 1")
                    AddCFrmt(DCols, DC, Keys, "Price1", "Calculated price", "Calculated price 1")
                    AddDFrmt(DCols, DC, Keys, "AvailFrom1", "Date car was available from", "Date car was available from 1")
                    AddCFrmt(DCols, DC, Keys, "CashEquiv1", "Cash equivalent of car", "Cash equivalent of car 1")
                    AddDFrmt(DCols, DC, Keys, "AvailTo1", "Date car was available to", "Date car was available to 1")
                    AddDFrmt(DCols, DC, Keys, "FreeFuelProv1", "Date free fuel provided", "Date free fuel provided 1")
                    AddCFrmt(DCols, DC, Keys, "FreeFuelCashEquiv1", "Cash equivalent of fuel", "Cash equivalent of fuel 1")
                    AddDFrmt(DCols, DC, Keys, "FreeFromWithD1", "Date free fuel withdrawn", "Date free fuel withdrawn 1")
                Else
                    ' For b from 2 to 15 both the key and the heading carry the number. For
                    ' example, b = 7 gives "Fuel7" and "Fuel type 7".
                    AddFrmt(DCols, DC, Keys, "Make" & b, "Make and model of car " & b)
                    If UseTaxYearEnd >= 2021 Then
                        AddDFrmt(DCols, DC, Keys, "DateFirstRegistered" & b, "Date first registered " & b)
                    End If
                    AddFrmt(DCols, DC, Keys, "CO2" & b, "CO2 emissions " & b)
                    If UseTaxYearEnd >= 2021 Then
                        AddFrmt(DCols, DC, Keys, "ZeroEmissionsMileage" & b, "Zero emissions mileage " & b)
                    End If
                    AddFrmt(DCols, DC, Keys, "Fuel" & b, "Fuel type " & b)
                    AddFrmt(DCols, DC, Keys, "ID" & b, "Car identifier " & b)
                    AddFrmt(DCols, DC, Keys, "Amendment" & b, "Amendment indicator " & b)
                    AddCFrmt(DCols, DC, Keys, "Price" & b, "Calculated price " & b)
                    AddDFrmt(DCols, DC, Keys, "AvailFrom" & b, "Date car was available from " & b)
                    AddCFrmt(DCols, DC, Keys, "CashEquiv" & b, "Cash equivalent of car " & b)
                    AddDFrmt(DCols, DC, Keys, "AvailTo" & b, "Date car was available to " & b)
                    AddDFrmt(DCols, DC, Keys, "FreeFuelProv" & b, "Date free fuel provided " & b)
                    AddCFrmt(DCols, DC, Keys, "FreeFuelCashEquiv" & b, "Cash equivalent of fuel " & b)
                    AddDFrmt(DCols, DC, Keys, "FreeFromWithD" & b, "Date free fuel withdrawn " & b)
                End If

            Next
        End If

        ' The two Class 1A termination entries are added from 2019 and come after the car slots.
        If UseTaxYearEnd >= 2019 Then

            AddCFrmt(DCols, DC, Keys, "C1ANICTermination", "C1A NIC Termination")
            AddCFrmt(DCols, DC, Keys, "C1ANICTerminationYTD", "C1A NIC Termination YTD")

        End If

        ' The postgraduate loan indicator and the two amounts are added only from a tax year end
        ' of 2020.
        If UseTaxYearEnd >= 2020 Then
            AddFrmt(DCols, DC, Keys, "HasPostGradLoan", "Has Postgraduate Loan")
            AddCFrmt(DCols, DC, Keys, "PostGradLoan", "Postgraduate Loan Recovered")
            AddCFrmt(DCols, DC, Keys, "PostGradLoanYTD", "Postgraduate Loan To Date")
        End If


        ' SetPB(1) is called one last time after the final group, again only when FPS_SplitFile is
        ' set.
        If FPS_SplitFile Then SetPB(1)

    End Sub

End Class
