''' <summary>
''' Holds the figures for one printed payslip. Setters store values as given, with no validation or
''' rounding, and no property is computed from another.
''' </summary>
Public Class PaySlipData
    ''' <summary>
    ''' Fields are Protected, so a derived class can write them directly and bypass the properties.
    ''' </summary>
    Protected m_Add As String
    ''' <summary>
    ''' Like m_Add, this string is "" after Init. It becomes Nothing if a caller assigns Nothing
    ''' through the property, because no setter replaces Nothing with "".
    ''' </summary>
    Protected m_PRName As String
    Protected m_GPDesc As String
    ''' <summary>
    ''' GPAmt is independent of GPDesc. Setting a description leaves the amount at 0 until the
    ''' amount is set too, and setting the amount leaves the description unchanged.
    ''' </summary>
    Protected m_GPAmt As Decimal
    Protected m_Stat As Decimal
    Protected m_BenefitsTaxedViaPayroll As Decimal
    Protected m_NonTaxOrNICPmt As Decimal
    Protected m_TaxDeductedOrRefunded As Decimal
    Protected m_EmpeeContribnsInPd As Decimal
    Protected m_StudentLoanRecovered As Decimal
    Protected m_EmpeeContribnsPaid As Decimal
    Protected m_EmpeeContribnsNotPaid As Decimal
    Protected m_DednsFromNetPay As Decimal
    Protected m_ItemsSubjectToClass1NIC As Decimal

    ''' <summary>
    ''' The to-date figures are stored apart from the period figures. Setting TaxablePay does not
    ''' change TaxablePayTD, so callers must set both.
    ''' </summary>
    Protected m_GrossPayTDForPS As Decimal
    Protected m_TaxablePayTD As Decimal
    Protected m_TotalTaxTD As Decimal
    Protected m_EmpeeContribnsYTD As Decimal
    Protected m_StudentLoansTD As Decimal
    Protected m_EmpeeContribnsPaidYTD As Decimal
    Protected m_EmpeeContribnsNotPaidYTD As Decimal
    ''' <summary>
    ''' TaxablePay and GrossPayForPS sit in this group but hold period figures. Each has a matching
    ''' to-date field, TaxablePayTD or GrossPayTDForPS, which must be updated separately.
    ''' </summary>
    Protected m_TaxablePay As Decimal
    Protected m_GrossPayForPS As Decimal
    Protected m_GrossEarningsForNICsInPd As Decimal
    ''' <summary>
    ''' These are held as text with no format check. PmtDate is never parsed, so its layout is
    ''' whatever the caller supplied.
    ''' </summary>
    Protected m_NINO As String
    ''' <summary>
    ''' PerNo and PayId are separate strings, and nothing checks that either one is unique or agrees
    ''' with the other.
    ''' </summary>
    Protected m_PerNo As String
    Protected m_PmtDate As String
    Protected m_TaxCode As String
    Protected m_PayId As String
    Protected m_Name As String
    ''' <summary>
    ''' Decimal keeps exact base-ten values, so an amount such as 1234.56 comes back unchanged, with
    ''' no binary rounding error.
    ''' </summary>
    Protected m_NetPay As Decimal

    ''' <summary>
    ''' Init resets this to 0 like the amounts below it, and no other member of the class reads or
    ''' writes it.
    ''' </summary>
    Protected m_DEA As Decimal
    ''' <summary>
    ''' Basic and Overtime are not derived from BPHours times BPRate or OTHours times OTRate. For
    ''' example, 37.5 hours at 12.00 shows as 450.00 only if the caller sets Basic to 450.00.
    ''' </summary>
    Protected m_Basic As Decimal
    Protected m_Overtime As Decimal
    Protected m_Bonus As Decimal
    ''' <summary>
    ''' PostGradLoan and PostGradLoanTD are independent. Setting a period amount of 25.00 twice
    ''' leaves the to-date value unchanged, so the caller must keep any running total.
    ''' </summary>
    Protected m_PostGradLoan As Decimal
    Protected m_PostGradLoanTD As Decimal

    ''' <summary>
    ''' The hour and rate pairs are plain stored numbers. For example, OTAHours of 4 and OTARate of
    ''' 18.00 do not produce 72.00 anywhere in this class.
    ''' </summary>
    Protected m_BPHours As Decimal
    Protected m_BPRate As Decimal
    Protected m_OTHours As Decimal
    Protected m_OTRate As Decimal
    Protected m_OTAHours As Decimal
    Protected m_OTARate As Decimal
    Protected m_DRIncome As Decimal
    ''' <summary>
    ''' The fields already hold 0 or Nothing before this runs. Calling Init here is what turns the
    ''' string fields from Nothing into "".
    ''' </summary>
    Public Sub New()
        Init()
    End Sub
    ''' <summary>
    ''' Resets every field, strings to "" and numbers to 0. Assigning Nothing to a Decimal gives 0,
    ''' so these fields have no empty state and an unset amount prints as 0. Call Init before
    ''' reusing an instance for another payslip, because nothing else clears old figures.
    ''' </summary>
    Public Sub Init()
        ' The order of lines in Init does not matter, because each line writes one field and none
        ' reads another.
        m_Add = ""
        m_PRName = ""
        m_GPDesc = ""
        ' Nothing and 0 give the same Decimal value, so this block and the later one that assigns
        ' 0 leave their fields in the same state.
        m_GPAmt = Nothing
        m_Stat = Nothing
        m_BenefitsTaxedViaPayroll = Nothing
        m_NonTaxOrNICPmt = Nothing
        m_TaxDeductedOrRefunded = Nothing
        m_EmpeeContribnsInPd = Nothing
        m_StudentLoanRecovered = Nothing
        m_EmpeeContribnsPaid = Nothing
        m_EmpeeContribnsNotPaid = Nothing
        m_DednsFromNetPay = Nothing
        m_ItemsSubjectToClass1NIC = Nothing

        ' Clearing the to-date figures here means a reused instance starts its running totals from
        ' 0, not from the previous payslip's values.
        m_GrossPayTDForPS = Nothing
        m_TaxablePayTD = Nothing
        m_TotalTaxTD = Nothing
        m_EmpeeContribnsYTD = Nothing
        m_StudentLoansTD = Nothing
        m_EmpeeContribnsPaidYTD = Nothing
        m_EmpeeContribnsNotPaidYTD = Nothing
        m_TaxablePay = Nothing
        m_GrossPayForPS = Nothing
        m_GrossEarningsForNICsInPd = Nothing
        ' These become "" rather than Nothing, so calls such as Name.Length on a freshly reset
        ' instance do not fail with a null reference.
        m_NINO = ""
        m_PerNo = ""
        m_PmtDate = ""
        m_TaxCode = ""
        m_PayId = ""
        m_Name = ""
        ' From here on the reset uses the literal 0, which has the same effect as the Nothing
        ' assignments above.
        m_NetPay = 0

        m_DEA = 0
        m_Basic = 0
        m_Overtime = 0
        m_Bonus = 0
        m_PostGradLoan = 0
        m_PostGradLoanTD = 0

        ' Init resets hours and rates as well, so a reused instance shows 0 hours rather than the
        ' previous payslip's hours.
        m_BPHours = 0
        m_BPRate = 0
        m_OTHours = 0
        m_OTRate = 0
        m_OTAHours = 0
        m_OTARate = 0
        m_DRIncome = 0
    End Sub
    ''' <summary>
    ''' Each property below passes straight through to the field of the same name with an m_ prefix.
    ''' A derived class that writes the field directly gives the same value the getter returns.
    ''' </summary>
    Public Property Add As String
        Get
            Return m_Add
        End Get
        Set(value As String)
            ' Any string, including Nothing, "" or text of any length, is stored unchanged, with
            ' no trimming.
            m_Add = value
        End Set
    End Property
    Public Property PRName As String
        Get
            Return m_PRName
        End Get
        Set(value As String)
            m_PRName = value
        End Set
    End Property
    Public Property GPDesc As String
        Get
            Return m_GPDesc
        End Get
        Set(value As String)
            m_GPDesc = value
        End Set
    End Property
    ''' <summary>
    ''' A read returns the last value written, or 0 after Init, with no formatting. Currency symbols
    ''' and decimal places are left to whoever displays the value.
    ''' </summary>
    Public Property GPAmt As Decimal
        Get
            Return m_GPAmt
        End Get
        Set(value As Decimal)
            ' No range check applies, so a negative amount such as -15.00 is stored and returned
            ' with its sign.
            m_GPAmt = value
        End Set
    End Property


    Public Property Stat As Decimal
        Get
            Return m_Stat
        End Get
        Set(value As Decimal)
            m_Stat = value
        End Set
    End Property


    Public Property BenefitsTaxedViaPayroll As Decimal
        Get
            Return m_BenefitsTaxedViaPayroll
        End Get
        Set(value As Decimal)
            m_BenefitsTaxedViaPayroll = value
        End Set
    End Property


    Public Property NonTaxOrNICPmt As Decimal
        Get
            Return m_NonTaxOrNICPmt
        End Get
        Set(value As Decimal)
            m_NonTaxOrNICPmt = value
        End Set
    End Property


    ''' <summary>
    ''' The setter accepts both positive and negative values and keeps the sign as given. The class
    ''' does not decide which sign a case needs.
    ''' </summary>
    Public Property TaxDeductedOrRefunded As Decimal
        Get
            Return m_TaxDeductedOrRefunded
        End Get
        Set(value As Decimal)
            m_TaxDeductedOrRefunded = value
        End Set
    End Property


    Public Property EmpeeContribnsInPd As Decimal
        Get
            Return m_EmpeeContribnsInPd
        End Get
        Set(value As Decimal)
            m_EmpeeContribnsInPd = value
        End Set
    End Property


    Public Property StudentLoanRecovered As Decimal
        Get
            Return m_StudentLoanRecovered
        End Get
        Set(value As Decimal)
            m_StudentLoanRecovered = value
        End Set
    End Property


    Public Property EmpeeContribnsPaid As Decimal
        Get
            Return m_EmpeeContribnsPaid
        End Get
        Set(value As Decimal)
            m_EmpeeContribnsPaid = value
        End Set
    End Property


    Public Property EmpeeContribnsNotPaid As Decimal
        Get
            Return m_EmpeeContribnsNotPaid
        End Get
        Set(value As Decimal)
            m_EmpeeContribnsNotPaid = value
        End Set
    End Property


    Public Property DednsFromNetPay As Decimal
        Get
            Return m_DednsFromNetPay
        End Get
        Set(value As Decimal)
            m_DednsFromNetPay = value
        End Set
    End Property


    Public Property ItemsSubjectToClass1NIC As Decimal
        Get
            Return m_ItemsSubjectToClass1NIC
        End Get
        Set(value As Decimal)
            m_ItemsSubjectToClass1NIC = value
        End Set
    End Property


    ''' <summary>
    ''' Setting this does not add the period figure to it. The caller supplies the whole to-date
    ''' amount, for example 12000.00, not the increase for the period.
    ''' </summary>
    Public Property GrossPayTDForPS As Decimal
        Get
            Return m_GrossPayTDForPS
        End Get
        Set(value As Decimal)
            m_GrossPayTDForPS = value
        End Set
    End Property


    ''' <summary>
    ''' After Init, reading this before it is set returns 0, even when TaxablePay already holds a
    ''' value.
    ''' </summary>
    Public Property TaxablePayTD As Decimal
        Get
            Return m_TaxablePayTD
        End Get
        Set(value As Decimal)
            m_TaxablePayTD = value
        End Set
    End Property


    Public Property TotalTaxTD As Decimal
        Get
            Return m_TotalTaxTD
        End Get
        Set(value As Decimal)
            m_TotalTaxTD = value
        End Set
    End Property


    Public Property EmpeeContribnsYTD As Decimal
        Get
            Return m_EmpeeContribnsYTD
        End Get
        Set(value As Decimal)
            m_EmpeeContribnsYTD = value
        End Set
    End Property


    Public Property StudentLoansTD As Decimal
        Get
            Return m_StudentLoansTD
        End Get
        Set(value As Decimal)
            m_StudentLoansTD = value
        End Set
    End Property


    Public Property EmpeeContribnsPaidYTD As Decimal
        Get
            Return m_EmpeeContribnsPaidYTD
        End Get
        Set(value As Decimal)
            m_EmpeeContribnsPaidYTD = value
        End Set
    End Property


    Public Property EmpeeContribnsNotPaidYTD As Decimal
        Get
            Return m_EmpeeContribnsNotPaidYTD
        End Get
        Set(value As Decimal)
            m_EmpeeContribnsNotPaidYTD = value
        End Set
    End Property


    Public Property TaxablePay As Decimal
        Get
            Return m_TaxablePay
        End Get
        Set(value As Decimal)
            m_TaxablePay = value
        End Set
    End Property


    Public Property GrossPayForPS As Decimal
        Get
            Return m_GrossPayForPS
        End Get
        Set(value As Decimal)
            m_GrossPayForPS = value
        End Set
    End Property


    Public Property GrossEarningsForNICsInPd As Decimal
        Get
            Return m_GrossEarningsForNICsInPd
        End Get
        Set(value As Decimal)
            m_GrossEarningsForNICsInPd = value
        End Set
    End Property


    ''' <summary>
    ''' The value is stored as given, with no check of length or pattern, so any text, including "",
    ''' is returned exactly as supplied.
    ''' </summary>
    Public Property NINO As String
        Get
            Return m_NINO
        End Get
        Set(value As String)
            m_NINO = value
        End Set
    End Property


    Public Property PerNo As String
        Get
            Return m_PerNo
        End Get
        Set(value As String)
            m_PerNo = value
        End Set
    End Property


    Public Property PmtDate As String
        Get
            Return m_PmtDate
        End Get
        Set(value As String)
            ' The text is stored without trimming or parsing, so leading or trailing spaces in the
            ' value are kept.
            m_PmtDate = value
        End Set
    End Property


    Public Property TaxCode As String
        Get
            Return m_TaxCode
        End Get
        Set(value As String)
            m_TaxCode = value
        End Set
    End Property


    Public Property PayId As String
        Get
            Return m_PayId
        End Get
        Set(value As String)
            m_PayId = value
        End Set
    End Property


    Public Property Name As String
        Get
            Return m_Name
        End Get
        Set(value As String)
            ' Nothing assigned here is returned as Nothing, not as "". Init is the only place that
            ' makes this field "".
            m_Name = value
        End Set
    End Property


    ''' <summary>
    ''' NetPay is stored, not worked out from gross pay less deductions, so it can disagree with the
    ''' other amounts if they are set inconsistently.
    ''' </summary>
    Public Property NetPay As Decimal
        Get
            Return m_NetPay
        End Get
        Set(value As Decimal)
            m_NetPay = value
        End Set
    End Property


    ''' <summary>
    ''' Init resets this to 0. Otherwise it changes only through this setter or when a derived class
    ''' writes m_DEA.
    ''' </summary>
    Public Property DEA As Decimal
        Get
            Return m_DEA
        End Get
        Set(value As Decimal)
            m_DEA = value
        End Set
    End Property


    ''' <summary>
    ''' Basic, Overtime and Bonus are separate values, and the class keeps no total of them. Any
    ''' gross figure must be supplied by the caller, for example through GrossPayForPS.
    ''' </summary>
    Public Property Basic As Decimal
        Get
            Return m_Basic
        End Get
        Set(value As Decimal)
            m_Basic = value
        End Set
    End Property


    Public Property Overtime As Decimal
        Get
            Return m_Overtime
        End Get
        Set(value As Decimal)
            m_Overtime = value
        End Set
    End Property


    Public Property Bonus As Decimal
        Get
            Return m_Bonus
        End Get
        Set(value As Decimal)
            m_Bonus = value
        End Set
    End Property


    ''' <summary>
    ''' This is independent of StudentLoanRecovered, so setting one leaves the other unchanged.
    ''' </summary>
    Public Property PostGradLoan As Decimal
        Get
            Return m_PostGradLoan
        End Get
        Set(value As Decimal)
            m_PostGradLoan = value
        End Set
    End Property


    Public Property PostGradLoanTD As Decimal
        Get
            Return m_PostGradLoanTD
        End Get
        Set(value As Decimal)
            m_PostGradLoanTD = value
        End Set
    End Property


    ''' <summary>
    ''' Fractional hours are kept exactly, so 37.5 stays 37.5 with no rounding to whole hours.
    ''' </summary>
    Public Property BPHours As Decimal
        Get
            Return m_BPHours
        End Get
        Set(value As Decimal)
            m_BPHours = value
        End Set
    End Property


    Public Property BPRate As Decimal
        Get
            Return m_BPRate
        End Get
        Set(value As Decimal)
            m_BPRate = value
        End Set
    End Property


    ''' <summary>
    ''' Setting OTHours does not change Overtime. After OTHours = 3 and OTRate = 20.00, Overtime
    ''' keeps whatever value was last set, which is 0 after Init.
    ''' </summary>
    Public Property OTHours As Decimal
        Get
            Return m_OTHours
        End Get
        Set(value As Decimal)
            m_OTHours = value
        End Set
    End Property


    Public Property OTRate As Decimal
        Get
            Return m_OTRate
        End Get
        Set(value As Decimal)
            m_OTRate = value
        End Set
    End Property


    Public Property OTAHours As Decimal
        Get
            Return m_OTAHours
        End Get
        Set(value As Decimal)
            m_OTAHours = value
        End Set
    End Property


    Public Property OTARate As Decimal
        Get
            Return m_OTARate
        End Get
        Set(value As Decimal)
            m_OTARate = value
        End Set
    End Property


    ''' <summary>
    ''' Init resets DRIncome to 0, and no other field depends on it.
    ''' </summary>
    Public Property DRIncome As Decimal
        Get
            Return m_DRIncome
        End Get
        Set(value As Decimal)
            ' Like every setter here, this raises no change notification, so anything displaying
            ' the payslip must read the property again to see a new value.
            m_DRIncome = value
        End Set
    End Property
End Class
