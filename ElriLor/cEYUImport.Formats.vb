' Builds the list of columns that the import expects, pairing each dotted field path with one or
' more header labels through ColMatching. LoadFormats2013 resets the shared DC counter and Keys
' collection, then registers each field in a fixed order by calling AddFrmt, AddDFrmt or AddCFrmt
' with DCols, DC and Keys. Which fields get registered depends on UseTaxYearEnd, so that value
' must be set before the method runs. Some fields are added only from a given year on, and several
' are swapped for a replacement field at a year boundary. The four numbered NI groups are added in
' a loop, with the group number in each path and label.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports VELROLIXBase

Partial Public Class cEYUImport
    Inherits VELROLIXBase._IImport

    ''' <summary>
    ''' Takes no arguments and returns nothing; its result is the state it leaves in DCols, DC and
    ''' Keys. DC and Keys are reset at the start, but DCols is passed on as it stands.
    ''' </summary>
    Private Sub LoadFormats2013()
        ' DC and Keys are reset together, so each run registers from zero into an empty collection
        ' instead of adding to keys left by an earlier call.
        DC = 0
        Keys = New Collection

        ' Each call pairs a field path with its header label. The Add variant is chosen per field,
        ' and the calls run in the order written, so moving a line changes the order of
        ' registration.
        ColMatching.AddFrmt(DCols, DC, Keys, "EmployeeDetails.NINO", "NINO")
        ColMatching.AddFrmt(DCols, DC, Keys, "EmployeeDetails.Name.Ttl", "Title")
        ColMatching.AddFrmt(DCols, DC, Keys, "EmployeeDetails.Name.Fore1", "Forename 1")
        ColMatching.AddFrmt(DCols, DC, Keys, "EmployeeDetails.Name.Fore2", "Forename 2")
        ColMatching.AddFrmt(DCols, DC, Keys, "EmployeeDetails.Name.Initials", "Initials")
        ColMatching.AddFrmt(DCols, DC, Keys, "EmployeeDetails.Name.Sur", "Surname")
        ColMatching.AddFrmt(DCols, DC, Keys, "EmployeeDetails.Address.Line1", "Address 1")
        ColMatching.AddFrmt(DCols, DC, Keys, "EmployeeDetails.Address.Line2", "Address 2")
        ColMatching.AddFrmt(DCols, DC, Keys, "EmployeeDetails.Address.Line3", "Address 3")
        ColMatching.AddFrmt(DCols, DC, Keys, "EmployeeDetails.Address.Line4", "Address 4")
        ColMatching.AddFrmt(DCols, DC, Keys, "EmployeeDetails.Address.UKPostcode", "Postcode")
        ColMatching.AddFrmt(DCols, DC, Keys, "EmployeeDetails.Address.ForeignCountry", "Country")
        ColMatching.AddDFrmt(DCols, DC, Keys, "EmployeeDetails.BirthDate", "Birthdate")
        ColMatching.AddFrmt(DCols, DC, Keys, "EmployeeDetails.Gender", "Gender")
        ColMatching.AddFrmt(DCols, DC, Keys, "EmployeeDetails.PassportNumber", "Passport Number")
        ColMatching.AddFrmt(DCols, DC, Keys, "EmployeeDetails.PartnerDetails.NINO", "Partners NINO")
        ColMatching.AddFrmt(DCols, DC, Keys, "EmployeeDetails.PartnerDetails.Name.Fore1", "Partners Forename 1")
        ColMatching.AddFrmt(DCols, DC, Keys, "EmployeeDetails.PartnerDetails.Name.Fore2", "Partners Forename 2")
        ColMatching.AddFrmt(DCols, DC, Keys, "EmployeeDetails.PartnerDetails.Name.Initials", "Partners Initials")
        ColMatching.AddFrmt(DCols, DC, Keys, "EmployeeDetails.PartnerDetails.Name.Sur", "Partners Surname")
        ColMatching.AddDFrmt(DCols, DC, Keys, "Employment.Starter.StartDate", "Start Date")
        ColMatching.AddFrmt(DCols, DC, Keys, "Employment.Starter.StartDec", "Start Dec")
        ColMatching.AddFrmt(DCols, DC, Keys, "Employment.Starter.StudentLoan", "Has Student Loan")
        ColMatching.AddFrmt(DCols, DC, Keys, "Employment.Starter.Seconded.StayOver183Days", "Seconded (183 days or more)")
        ColMatching.AddFrmt(DCols, DC, Keys, "Employment.Starter.Seconded.StayLessThan183Days", "Seconded (less than 183 days)")
        ColMatching.AddFrmt(DCols, DC, Keys, "Employment.Starter.Seconded.InOutUK", "Seconded (In Out)")
        ColMatching.AddFrmt(DCols, DC, Keys, "Employment.Starter.Seconded.EEACitizen", "EEA Citizen")
        ColMatching.AddFrmt(DCols, DC, Keys, "Employment.Starter.Seconded.EPM6", "EPM6")
        ColMatching.AddFrmt(DCols, DC, Keys, "Employment.Starter.OccPension.Bereaved", "Occ Pen Bereaved")
        ColMatching.AddCFrmt(DCols, DC, Keys, "Employment.Starter.OccPension.Amount", "Occ Pen Amount")
        ColMatching.AddFrmt(DCols, DC, Keys, "Employment.PayId", "PayID")
        ColMatching.AddDFrmt(DCols, DC, Keys, "Employment.LeavingDt", "Leaving Date")
        ' Year-gated fields exist only for the years the test admits. With UseTaxYearEnd 2013 this
        ' field is skipped; with 2014 or later it is registered.
        If UseTaxYearEnd >= 2014 Then
            ColMatching.AddFrmt(DCols, DC, Keys, "Employment.PaymentToANonInd", "Payment To A Non Individual")
        End If
        ColMatching.AddFrmt(DCols, DC, Keys, "Employment.Payment.TaxCode", "Tax Code")
        ' Tax Regime is registered only from 2017, between Tax Code and Week1/Month1.
        If UseTaxYearEnd >= 2017 Then
            ColMatching.AddFrmt(DCols, DC, Keys, "Employment.Payment.TaxRegime", "Tax Regime")
        End If
        ColMatching.AddFrmt(DCols, DC, Keys, "Employment.Payment.TaxCode.BasisNonCumulative", "Week1/Month1")
        ColMatching.AddCFrmt(DCols, DC, Keys, "Employment.Payment.TaxablePay", "Taxable Pay")
        ColMatching.AddCFrmt(DCols, DC, Keys, "Employment.Payment.StudentLoanRecovered", "Student Loan")
        ColMatching.AddCFrmt(DCols, DC, Keys, "Employment.Payment.Tax", "Tax")
        ' SSP is registered only before 2015, so a year of 2014 includes it and 2015 does not.
        If UseTaxYearEnd < 2015 Then
            ' This three-argument form passes a second label after the first, here the same name
            ' with a YTD suffix.
            ColMatching.AddCFrmt(DCols, DC, Keys, "Employment.Payment.SSP", "SSP", "SSPYTD")
        End If
        ColMatching.AddCFrmt(DCols, DC, Keys, "Employment.Payment.SMP", "SMP", "SMPYTD")
        ' This branch swaps one field for another at 2016. A year of 2015 registers OSPP, and 2016
        ' or later registers SPP, so exactly one of the two is present for any year.
        If UseTaxYearEnd < 2016 Then
            ColMatching.AddCFrmt(DCols, DC, Keys, "Employment.Payment.OSPP", "OSPP", "OSPPYTD")
        Else
            ColMatching.AddCFrmt(DCols, DC, Keys, "Employment.Payment.SPP", "SPP", "SPPYTD")
        End If
        ColMatching.AddCFrmt(DCols, DC, Keys, "Employment.Payment.SAP", "SAP", "SAPYTD")
        ' Uses the same 2016 boundary as above. ASPP applies before 2016 and ShPP from 2016 on, so
        ' exactly one of them is registered.
        If UseTaxYearEnd < 2016 Then
            ColMatching.AddCFrmt(DCols, DC, Keys, "Employment.Payment.ASPP", "ASPP", "ASPPYTD")
        Else
            ColMatching.AddCFrmt(DCols, DC, Keys, "Employment.Payment.ShPP", "ShPP", "ShPPYTD")
        End If

        If UseTaxYearEnd >= 2014 Then
            ColMatching.AddCFrmt(DCols, DC, Keys, "Employment.Payment.BenefitsTaxedViaPayroll", "Benefits Taxed Via Payroll")
            ColMatching.AddCFrmt(DCols, DC, Keys, "Employment.Payment.EmpeePenContribnsPaid", "Employee Pen Cont Paid")
            ColMatching.AddCFrmt(DCols, DC, Keys, "Employment.Payment.EmpeePenContribnsNotPaid", "Employee Pen Cont Not Paid")
            ' Only the first trivial commutation payment and its type take both an unnumbered and
            ' a numbered label. Payments 2 and 3 take only their numbered label.
            ColMatching.AddCFrmt(DCols, DC, Keys, "Employment.Payment.TrivialCommutationPayment1", "Trivial Commutation Payment", "Trivial Commutation Payment 1")
            ColMatching.AddFrmt(DCols, DC, Keys, "Employment.Payment.TrivialCommutationPayment.Type1", "Trivial Commutation Payment Type", "Trivial Commutation Payment Type 1")
            ColMatching.AddCFrmt(DCols, DC, Keys, "Employment.Payment.TrivialCommutationPayment2", "Trivial Commutation Payment 2")
            ColMatching.AddFrmt(DCols, DC, Keys, "Employment.Payment.TrivialCommutationPayment.Type2", "Trivial Commutation Payment Type 2")
            ColMatching.AddCFrmt(DCols, DC, Keys, "Employment.Payment.TrivialCommutationPayment3", "Trivial Commutation Payment 3")
            ColMatching.AddFrmt(DCols, DC, Keys, "Employment.Payment.TrivialCommutationPayment.Type3", "Trivial Commutation Payment Type 3")
        End If

        If UseTaxYearEnd >= 2019 Then
            ' From 2019 this field's path is the bare key DRincome rather than a dotted path.
            ColMatching.AddFrmt(DCols, DC, Keys, "DRincome", "DRincome", "Disguised Remuneration Income")
        End If

        ' Each pass registers one NI group with the group number appended to every path. Over n =
        ' 1 to 4 this gives four of each NI field.
        For n As Integer = 1 To 4
            ' Misc.IIf picks the first label, and the numbered form is always passed as the
            ' second. For n = 1 the labels are "NILetter" and "NILetter 1"; for n = 3 both are
            ' "NILetter 3", and the path ends "NIletter3".
            ColMatching.AddFrmt(DCols, DC, Keys, "Employment.NIlettersAndValues.NIletter" & n, Misc.IIf(n > 1, "NILetter " & n, "NILetter"), "NILetter " & n)
            ColMatching.AddCFrmt(DCols, DC, Keys, "Employment.NIlettersAndValues.AtLEL" & n, Misc.IIf(n > 1, "LEL " & n, "LEL"), "LEL " & n)
            ColMatching.AddCFrmt(DCols, DC, Keys, "Employment.NIlettersAndValues.LELtoPT" & n, Misc.IIf(n > 1, "LEL to PT " & n, "LEL to PT"), "LEL to PT " & n)
            ' Up to 2016 the earnings above PT are split into two bands. From 2017 a single
            ' PTtoUEL field takes their place, so a 2017 group has one band field where 2016 had
            ' two.
            If UseTaxYearEnd <= 2016 Then
                ColMatching.AddCFrmt(DCols, DC, Keys, "Employment.NIlettersAndValues.PTtoUAP" & n, Misc.IIf(n > 1, "PT to UAP " & n, "PT to UAP"), "PT to UAP " & n)
                ColMatching.AddCFrmt(DCols, DC, Keys, "Employment.NIlettersAndValues.UAPtoUEL" & n, Misc.IIf(n > 1, "UAP to UEL " & n, "UAP to UEL"), "UAP to UEL " & n)
            Else
                ColMatching.AddCFrmt(DCols, DC, Keys, "Employment.NIlettersAndValues.PTtoUEL" & n, Misc.IIf(n > 1, "PT to UEL " & n, "PT to UEL"), "PT to UEL " & n)
            End If
            ColMatching.AddCFrmt(DCols, DC, Keys, "Employment.NIlettersAndValues.TotalEmpNICInPd" & n, Misc.IIf(n > 1, "Employer NIC " & n, "Employer NIC"), "Employer NIC " & n)
            ColMatching.AddCFrmt(DCols, DC, Keys, "Employment.NIlettersAndValues.EmpeeContribnsInPd" & n, Misc.IIf(n > 1, "Employee NIC " & n, "Employee NIC"), "Employee NIC " & n)
            ColMatching.AddFrmt(DCols, DC, Keys, "Employment.NIlettersAndValues.NICRefund" & n, Misc.IIf(n > 1, "NIC Refund " & n, "NIC Refund"), "NIC Refund " & n)

            ' Gross earnings are registered per group from 2014. SCON is registered only for the
            ' years 2014 to 2016, because it needs both conditions.
            If UseTaxYearEnd >= 2014 Then
                ColMatching.AddCFrmt(DCols, DC, Keys, "Employment.NIlettersAndValues.GrossEarningsForNICs" & n, Misc.IIf(n > 1, "Gross Earnings For NICs " & n, "Gross Earnings For NICs"), "Gross Earnings For NICs " & n)
                If UseTaxYearEnd <= 2016 Then
                    ColMatching.AddCFrmt(DCols, DC, Keys, "Employment.NIlettersAndValues.SCON" & n, Misc.IIf(n > 1, "SCON " & n, "SCON"), "SCON " & n)
                End If
            End If
        Next

        ' Each of the trailing year gates adds its fields once, after all four NI groups.
        If UseTaxYearEnd >= 2016 Then
            ColMatching.AddFrmt(DCols, DC, Keys, "Employment.Payment.FlexiblyAccessingPensionRights", "Flexibly Accessing Pension Rights")
        End If

        ' From 2017 one plain field and two flexible drawdown fields are added together under this
        ' single gate.
        If UseTaxYearEnd >= 2017 Then
            ColMatching.AddFrmt(DCols, DC, Keys, "Employment.Payment.PensionDeathBenefit", "Pension Death Benefit")
            ColMatching.AddCFrmt(DCols, DC, Keys, "Employment.Payment.FDTaxable", "Flexible drawdown taxable payment")
            ColMatching.AddCFrmt(DCols, DC, Keys, "Employment.Payment.FDNonTaxable", "Flexible drawdown non-taxable payment")
        End If

        If UseTaxYearEnd >= 2018 Then
            ColMatching.AddFrmt(DCols, DC, Keys, "Employment.Payment.Seriousillhealthlumpsum", "Serious ill health lump sum")
        End If

        ' The postgraduate loan pair is registered only from 2020. Like DRincome, these fields use
        ' bare keys rather than dotted paths.
        If UseTaxYearEnd >= 2020 Then
            ColMatching.AddFrmt(DCols, DC, Keys, "HasPostGradLoan", "Has Postgraduate Loan")
            ColMatching.AddCFrmt(DCols, DC, Keys, "PostGradLoan", "Postgraduate Loan")
        End If
    End Sub


End Class
