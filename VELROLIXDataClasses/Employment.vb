''' <summary>
''' One payment (a row of the payments table) of an employee. Amounts, dates and period numbers are
''' kept as text; NILV and the statutory payment IDs are not stored in the row.
''' </summary>
Public Class Employment

    ''' <summary>
    ''' ID is the row key and has no baseline or flag; EmpID is tracked through o_EmpID and
    ''' Touched_EmpID.
    ''' </summary>
    Public ID, EmpID As Long
    ''' <summary>
    ''' Both Booleans are tracked. Their baselines start as False, so before any SetOrigs a value of
    ''' True reads as touched.
    ''' </summary>
    Public FPSSubmitted, Refunded As Boolean
    Public RefundID, PayId, FTD_GrossPay, FTD_TaxablePay, FTD_TotalTax, IncBHC, OrigSortCode As String
    Public RecSortCode, BACSRndStr, PayFreq, PmtDate, LateReason, WeekNo, MonthNo, PeriodsCovered As String
    Public HoursWorked, TaxCode, BasisNonCumulative, GrossPay, GrossPayExcTCP, TaxablePay As String
    Public NonTaxOrNICPmt, DednsFromNetPay, PayAfterStatDedns, TaxDeductedOrRefunded As String
    ''' <summary>
    ''' SCON, on this line, has no baseline, so unlike the other fields on this line no Touched_
    ''' flag reports a change to it.
    ''' </summary>
    Public TrivialCommutationPayment, TCPType, SCON, UCFPLSNonTax, UCFPLSTot, UseEmeTaxCode, PaytTyp As String
    ''' <summary>
    ''' NILV and the five ID arrays on the next line have no baselines or flags. InitNew sets them
    ''' to Nothing, not to empty arrays, so code reading them must test for Nothing before it uses
    ''' Length or an index.
    ''' </summary>
    Public NILV As NILettersV()
    Public SSPID, SMPID, OSPPID, ASPPID, SAPID As Long()
    ''' <summary>
    ''' From here on ExtRef is the only tracked field. IsDirector through NonNICTermPayt, including
    ''' every YTD figure, have no Touched_ flag.
    ''' </summary>
    Public ExtRef, IsDirector, DirectorsNIC, DRIncome, slPlanType, DEA, OnStrike As String
    Public BenefitsTaxedViaPayroll, EmpeeContribnsPaid, EmpeeContribnsNotPaid As String
    Public ItemsSubjectToClass1NIC, StudentLoanRecovered, PostGradLoan, SSPYTD, SMPYTD, OSPPYTD As String
    Public SAPYTD, ASPPYTD, ShPPYTD, SPBPYTD, SNCPYTD, NonNICTermPayt As String

    Private o_EmpID As Long
    ''' <summary>
    ''' Boolean baselines start as False, and the string baselines below start as Nothing, which
    ''' VB's = treats as equal to "".
    ''' </summary>
    Private o_FPSSubmitted, o_Refunded As Boolean
    Private o_RefundID, o_PayId, o_FTD_GrossPay, o_FTD_TaxablePay, o_FTD_TotalTax, o_IncBHC As String
    Private o_OrigSortCode, o_RecSortCode, o_BACSRndStr, o_PayFreq, o_PmtDate, o_LateReason As String
    Private o_WeekNo, o_MonthNo, o_PeriodsCovered, o_HoursWorked, o_TaxCode, o_BasisNonCumulative As String
    Private o_GrossPay, o_GrossPayExcTCP, o_TaxablePay, o_NonTaxOrNICPmt, o_DednsFromNetPay As String
    Private o_PayAfterStatDedns, o_TaxDeductedOrRefunded, o_TrivialCommutationPayment, o_TCPType As String
    Private o_UCFPLSNonTax, o_UCFPLSTot, o_UseEmeTaxCode, o_PaytTyp, o_ExtRef As String

    Public ReadOnly Property Touched_EmpID As Boolean
        Get
            Return Not (o_EmpID = EmpID)
        End Get
    End Property
    Public ReadOnly Property Touched_FPSSubmitted As Boolean
        Get
            ' Once SetOrigs has run while FPSSubmitted was False, setting it to True makes this
            ' flag True until SetOrigs is called again.
            Return Not (o_FPSSubmitted = FPSSubmitted)
        End Get
    End Property
    Public ReadOnly Property Touched_Refunded As Boolean
        Get
            Return Not (o_Refunded = Refunded)
        End Get
    End Property
    Public ReadOnly Property Touched_RefundID As Boolean
        Get
            Return Not (o_RefundID = RefundID)
        End Get
    End Property
    Public ReadOnly Property Touched_PayId As Boolean
        Get
            Return Not (o_PayId = PayId)
        End Get
    End Property
    Public ReadOnly Property Touched_FTD_GrossPay As Boolean
        Get
            ' The FTD amounts are compared as text: "1000" and "1000.00" differ, so the flag is
            ' True although the figure has not changed.
            Return Not (o_FTD_GrossPay = FTD_GrossPay)
        End Get
    End Property
    Public ReadOnly Property Touched_FTD_TaxablePay As Boolean
        Get
            Return Not (o_FTD_TaxablePay = FTD_TaxablePay)
        End Get
    End Property
    Public ReadOnly Property Touched_FTD_TotalTax As Boolean
        Get
            Return Not (o_FTD_TotalTax = FTD_TotalTax)
        End Get
    End Property
    Public ReadOnly Property Touched_IncBHC As Boolean
        Get
            Return Not (o_IncBHC = IncBHC)
        End Get
    End Property
    Public ReadOnly Property Touched_OrigSortCode As Boolean
        Get
            Return Not (o_OrigSortCode = OrigSortCode)
        End Get
    End Property
    Public ReadOnly Property Touched_RecSortCode As Boolean
        Get
            Return Not (o_RecSortCode = RecSortCode)
        End Get
    End Property
    Public ReadOnly Property Touched_BACSRndStr As Boolean
        Get
            Return Not (o_BACSRndStr = BACSRndStr)
        End Get
    End Property
    Public ReadOnly Property Touched_PayFreq As Boolean
        Get
            Return Not (o_PayFreq = PayFreq)
        End Get
    End Property
    Public ReadOnly Property Touched_PmtDate As Boolean
        Get
            Return Not (o_PmtDate = PmtDate)
        End Get
    End Property
    Public ReadOnly Property Touched_LateReason As Boolean
        Get
            Return Not (o_LateReason = LateReason)
        End Get
    End Property
    Public ReadOnly Property Touched_WeekNo As Boolean
        Get
            ' WeekNo and MonthNo are text too, so "1" changed to "01" reads as touched.
            Return Not (o_WeekNo = WeekNo)
        End Get
    End Property
    Public ReadOnly Property Touched_MonthNo As Boolean
        Get
            Return Not (o_MonthNo = MonthNo)
        End Get
    End Property
    Public ReadOnly Property Touched_PeriodsCovered As Boolean
        Get
            Return Not (o_PeriodsCovered = PeriodsCovered)
        End Get
    End Property
    Public ReadOnly Property Touched_HoursWorked As Boolean
        Get
            Return Not (o_HoursWorked = HoursWorked)
        End Get
    End Property
    Public ReadOnly Property Touched_TaxCode As Boolean
        Get
            Return Not (o_TaxCode = TaxCode)
        End Get
    End Property
    Public ReadOnly Property Touched_BasisNonCumulative As Boolean
        Get
            Return Not (o_BasisNonCumulative = BasisNonCumulative)
        End Get
    End Property
    Public ReadOnly Property Touched_GrossPay As Boolean
        Get
            Return Not (o_GrossPay = GrossPay)
        End Get
    End Property
    Public ReadOnly Property Touched_GrossPayExcTCP As Boolean
        Get
            Return Not (o_GrossPayExcTCP = GrossPayExcTCP)
        End Get
    End Property
    Public ReadOnly Property Touched_TaxablePay As Boolean
        Get
            Return Not (o_TaxablePay = TaxablePay)
        End Get
    End Property
    Public ReadOnly Property Touched_NonTaxOrNICPmt As Boolean
        Get
            Return Not (o_NonTaxOrNICPmt = NonTaxOrNICPmt)
        End Get
    End Property
    Public ReadOnly Property Touched_DednsFromNetPay As Boolean
        Get
            Return Not (o_DednsFromNetPay = DednsFromNetPay)
        End Get
    End Property
    Public ReadOnly Property Touched_PayAfterStatDedns As Boolean
        Get
            Return Not (o_PayAfterStatDedns = PayAfterStatDedns)
        End Get
    End Property
    Public ReadOnly Property Touched_TaxDeductedOrRefunded As Boolean
        Get
            Return Not (o_TaxDeductedOrRefunded = TaxDeductedOrRefunded)
        End Get
    End Property
    Public ReadOnly Property Touched_TrivialCommutationPayment As Boolean
        Get
            Return Not (o_TrivialCommutationPayment = TrivialCommutationPayment)
        End Get
    End Property
    Public ReadOnly Property Touched_TCPType As Boolean
        Get
            Return Not (o_TCPType = TCPType)
        End Get
    End Property
    Public ReadOnly Property Touched_UCFPLSNonTax As Boolean
        Get
            Return Not (o_UCFPLSNonTax = UCFPLSNonTax)
        End Get
    End Property
    Public ReadOnly Property Touched_UCFPLSTot As Boolean
        Get
            Return Not (o_UCFPLSTot = UCFPLSTot)
        End Get
    End Property
    Public ReadOnly Property Touched_UseEmeTaxCode As Boolean
        Get
            Return Not (o_UseEmeTaxCode = UseEmeTaxCode)
        End Get
    End Property
    Public ReadOnly Property Touched_PaytTyp As Boolean
        Get
            Return Not (o_PaytTyp = PaytTyp)
        End Get
    End Property
    Public ReadOnly Property Touched_ExtRef As Boolean
        Get
            ' ExtRef is tracked, even though it is declared among the untracked fields; its
            ' baseline is the last one SetOrigs copies.
            Return Not (o_ExtRef = ExtRef)
        End Get
    End Property

    ''' <summary>
    ''' Takes the current values as the baseline that the Touched_ flags compare against.
    ''' </summary>
    Public Sub SetOrigs()
        ' Copies each tracked field into its baseline, after which every Touched_ flag reads
        ' False. ID, SCON, the arrays and the fields after ExtRef are not copied.
        o_EmpID = EmpID : o_FPSSubmitted = FPSSubmitted : o_Refunded = Refunded : o_RefundID = RefundID
        o_PayId = PayId : o_FTD_GrossPay = FTD_GrossPay : o_FTD_TaxablePay = FTD_TaxablePay
        o_FTD_TotalTax = FTD_TotalTax : o_IncBHC = IncBHC : o_OrigSortCode = OrigSortCode
        o_RecSortCode = RecSortCode : o_BACSRndStr = BACSRndStr : o_PayFreq = PayFreq : o_PmtDate = PmtDate
        o_LateReason = LateReason : o_WeekNo = WeekNo : o_MonthNo = MonthNo : o_PeriodsCovered = PeriodsCovered
        o_HoursWorked = HoursWorked : o_TaxCode = TaxCode : o_BasisNonCumulative = BasisNonCumulative
        o_GrossPay = GrossPay : o_GrossPayExcTCP = GrossPayExcTCP : o_TaxablePay = TaxablePay
        o_NonTaxOrNICPmt = NonTaxOrNICPmt : o_DednsFromNetPay = DednsFromNetPay
        o_PayAfterStatDedns = PayAfterStatDedns : o_TaxDeductedOrRefunded = TaxDeductedOrRefunded
        o_TrivialCommutationPayment = TrivialCommutationPayment : o_TCPType = TCPType
        o_UCFPLSNonTax = UCFPLSNonTax : o_UCFPLSTot = UCFPLSTot : o_UseEmeTaxCode = UseEmeTaxCode
        o_PaytTyp = PaytTyp : o_ExtRef = ExtRef
    End Sub

    ''' <summary>
    ''' Blanks every field for a record that is not saved yet and takes that as the baseline.
    ''' </summary>
    Public Sub InitNew()
        ' Sets both keys to 0, both Booleans to False and every text field, tracked or not, to "".
        ' The NILV and ID arrays become Nothing.
        ID = 0 : EmpID = 0 : FPSSubmitted = False : Refunded = False : RefundID = "" : PayId = ""
        FTD_GrossPay = "" : FTD_TaxablePay = "" : FTD_TotalTax = "" : IncBHC = "" : OrigSortCode = ""
        RecSortCode = "" : BACSRndStr = "" : PayFreq = "" : PmtDate = "" : LateReason = "" : WeekNo = ""
        MonthNo = "" : PeriodsCovered = "" : HoursWorked = "" : TaxCode = "" : BasisNonCumulative = ""
        GrossPay = "" : GrossPayExcTCP = "" : TaxablePay = "" : NonTaxOrNICPmt = "" : DednsFromNetPay = ""
        PayAfterStatDedns = "" : TaxDeductedOrRefunded = "" : TrivialCommutationPayment = "" : TCPType = ""
        SCON = "" : UCFPLSNonTax = "" : UCFPLSTot = "" : UseEmeTaxCode = "" : PaytTyp = "" : NILV = Nothing
        SSPID = Nothing : SMPID = Nothing : OSPPID = Nothing : ASPPID = Nothing : SAPID = Nothing : ExtRef = ""
        IsDirector = "" : DirectorsNIC = "" : DRIncome = "" : slPlanType = "" : DEA = "" : OnStrike = ""
        BenefitsTaxedViaPayroll = "" : EmpeeContribnsPaid = "" : EmpeeContribnsNotPaid = ""
        ItemsSubjectToClass1NIC = "" : StudentLoanRecovered = "" : PostGradLoan = "" : SSPYTD = "" : SMPYTD = ""
        OSPPYTD = "" : SAPYTD = "" : ASPPYTD = "" : ShPPYTD = "" : SPBPYTD = "" : SNCPYTD = ""
        NonNICTermPayt = ""
        ' Called last so that the cleared values are the baseline. Any field assigned after
        ' InitNew, for example PmtDate, then reads as touched.
        SetOrigs()
    End Sub

End Class

''' <summary>
''' One payment line of the P11 deductions working sheet, every figure as text.
''' </summary>
Public Class P11Employment

    ''' <summary>
    ''' Has no baselines and no InitNew, so every field is Nothing until it is assigned. Calling a
    ''' String member such as Length on an unassigned field throws a NullReferenceException, while
    ''' VB's = and &amp; treat it as "".
    ''' </summary>
    Public PmtDate, WeekNo, MonthNo, GROSS, LEL, PT, ST, LELPT, PTUAP, UAPUEL, TOTALCONT, EMPEECONT As String
    ''' <summary>
    ''' Every figure is text, so they have to be converted before arithmetic: with + on two strings,
    ''' "10" and "5" give "105", not 15.
    ''' </summary>
    Public EMPERCONT, SSP, SMP, OSPP, ASPP, SAP, SLD, PAYINCSTAT, PAYTD, TAX As String

End Class
