''' <summary>
''' One employee as the Employees table holds it; every value is text except the two keys.
''' Touched_X is True while X differs from its value at the last SetOrigs, so a save can write
''' only what changed.
''' </summary>
Public Class Employee

    ''' <summary>
    ''' ID is the row key and has no baseline, so SetOrigs never copies it and no Touched_ flag
    ''' reports a change to it. PRID, the other key, is tracked through o_PRID and Touched_PRID.
    ''' </summary>
    Public ID, PRID As Long
    ''' <summary>
    ''' Only the text fields that have a matching o_ field below also have a Touched_ flag. PrtnrTtl
    ''' to PrtnrNINO, NILetter, StudentLoan, SrtrStudentLoan, HoursWorked, IsDirector, DirectorsNIC,
    ''' ApptOfDirector, StartDec, Stay183DaysOrMore, StayLessThan183Days, InOutUK, EEACitizen, EPM6,
    ''' the IsReg/Reg hours and days fields, TaxWkOfApptOfDirector, SCON, OffPRWrkr,
    ''' StrPostGradLoan, WorkPlacePC and the PFTD fields after PFTDTax have none, so no flag ever
    ''' reports a change to them.
    ''' </summary>
    Public PaymentToNonInd, Ttl, Fore1, Fore2, Initials, Sur, Gender, BirthDate, NINO, PayId As String
    Public PassportNumber, Line1, Line2, Line3, Line4, UKPostcode, ForeignCountry, PrtnrTtl As String
    Public PrtnrFore1, PrtnrFore2, PrtnrInitials, PrtnrSur, PrtnrBirthDate, PrtnrNINO, TaxCode As String
    Public BasisNonCumulative, IncBHC, OrigSortCode, RecSortCode, NILetter, StudentLoan As String
    Public SrtrStudentLoan, PayFreq, HoursWorked, IsDirector, DirectorsNIC, ApptOfDirector As String
    Public NoStarter, StartDate, LeavingDateSubmitted, LeavingDate, Bereaved, occPenAmount, Notes As String
    Public OccPenInd, StartDec, Stay183DaysOrMore, StayLessThan183Days, InOutUK, EEACitizen, EPM6 As String
    ''' <summary>
    ''' The P45 fields and StartingForm are tracked. Like every field here they hold text, so "0"
    ''' and "0.00" count as different values to their Touched_ flags.
    ''' </summary>
    Public P45TaxCode, P45BasisNonCumulative, P45TotalPay, P45TotalTax, P45LeavingDate, StartingForm As String
    Public regPayAmount, IsRegHours, RegNoHours, RegHourRate, IsRegDays, RegNoDays, RegDayRate As String
    Public TaxWkOfApptOfDirector, PFTDTaxYearEndDate, PFTDGross, PFTDTax, RegTxblAmt, RegNonTxblAmt As String
    Public RegPaytTyp, SCON, OffPRWrkr, StrPostGradLoan, WorkPlacePC, PFTDSMP, PFTDSPP, PFTDSAP As String
    Public PFTDShPP, PFTDSL, PFTDSPBP, PFTDSNCP, PFTDBenTaxedViaPR, PFTDEmpeePenContsUPNA As String
    Public PFTDEmpeePenContsNUPNA, PFTDPGLoan, PNonNICTermPayt, PFTDNILetter, PFTDLEL, PFTDLELToPT As String
    Public PFTDPTToUEL, PFTDEmployerNI, PFTDEmployeeNI, PFTDGrossForNI As String

    ''' <summary>
    ''' Baseline for PRID. It stays 0 until SetOrigs runs, so on an object that has never been
    ''' through SetOrigs or InitNew, any non-zero PRID reads as touched.
    ''' </summary>
    Private o_PRID As Long
    ''' <summary>
    ''' String baselines, written only by SetOrigs. They start as Nothing. VB's = treats Nothing and
    ''' "" as equal, so before any SetOrigs a field holding "" reads as untouched, while one holding
    ''' "A" reads as touched.
    ''' </summary>
    Private o_PaymentToNonInd, o_Ttl, o_Fore1, o_Fore2, o_Initials, o_Sur, o_Gender, o_BirthDate As String
    Private o_NINO, o_PayId, o_PassportNumber, o_Line1, o_Line2, o_Line3, o_Line4, o_UKPostcode As String
    Private o_ForeignCountry, o_TaxCode, o_BasisNonCumulative, o_IncBHC, o_OrigSortCode As String
    Private o_RecSortCode, o_PayFreq, o_NoStarter, o_StartDate, o_LeavingDateSubmitted As String
    Private o_LeavingDate, o_Bereaved, o_occPenAmount, o_Notes, o_OccPenInd, o_P45TaxCode As String
    Private o_P45BasisNonCumulative, o_P45TotalPay, o_P45TotalTax, o_P45LeavingDate, o_StartingForm As String
    Private o_regPayAmount, o_PFTDTaxYearEndDate, o_PFTDGross, o_PFTDTax, o_RegTxblAmt As String
    Private o_RegNonTxblAmt, o_RegPaytTyp As String

    Public ReadOnly Property Touched_PRID As Boolean
        Get
            ' Only the current value and the baseline are compared, so a PRID changed from 3 to 5
            ' and back to 3 reports False: the steps in between are not remembered.
            Return Not (o_PRID = PRID)
        End Get
    End Property
    Public ReadOnly Property Touched_PaymentToNonInd As Boolean
        Get
            ' String comparison follows the file's Option Compare setting. Under Binary, a change
            ' of case alone, such as "a" to "A", makes the flag True.
            Return Not (o_PaymentToNonInd = PaymentToNonInd)
        End Get
    End Property
    Public ReadOnly Property Touched_Ttl As Boolean
        Get
            Return Not (o_Ttl = Ttl)
        End Get
    End Property
    Public ReadOnly Property Touched_Fore1 As Boolean
        Get
            Return Not (o_Fore1 = Fore1)
        End Get
    End Property
    Public ReadOnly Property Touched_Fore2 As Boolean
        Get
            Return Not (o_Fore2 = Fore2)
        End Get
    End Property
    Public ReadOnly Property Touched_Initials As Boolean
        Get
            Return Not (o_Initials = Initials)
        End Get
    End Property
    Public ReadOnly Property Touched_Sur As Boolean
        Get
            Return Not (o_Sur = Sur)
        End Get
    End Property
    Public ReadOnly Property Touched_Gender As Boolean
        Get
            Return Not (o_Gender = Gender)
        End Get
    End Property
    Public ReadOnly Property Touched_BirthDate As Boolean
        Get
            Return Not (o_BirthDate = BirthDate)
        End Get
    End Property
    Public ReadOnly Property Touched_NINO As Boolean
        Get
            Return Not (o_NINO = NINO)
        End Get
    End Property
    Public ReadOnly Property Touched_PayId As Boolean
        Get
            Return Not (o_PayId = PayId)
        End Get
    End Property
    Public ReadOnly Property Touched_PassportNumber As Boolean
        Get
            Return Not (o_PassportNumber = PassportNumber)
        End Get
    End Property
    Public ReadOnly Property Touched_Line1 As Boolean
        Get
            Return Not (o_Line1 = Line1)
        End Get
    End Property
    Public ReadOnly Property Touched_Line2 As Boolean
        Get
            Return Not (o_Line2 = Line2)
        End Get
    End Property
    Public ReadOnly Property Touched_Line3 As Boolean
        Get
            Return Not (o_Line3 = Line3)
        End Get
    End Property
    Public ReadOnly Property Touched_Line4 As Boolean
        Get
            Return Not (o_Line4 = Line4)
        End Get
    End Property
    Public ReadOnly Property Touched_UKPostcode As Boolean
        Get
            Return Not (o_UKPostcode = UKPostcode)
        End Get
    End Property
    Public ReadOnly Property Touched_ForeignCountry As Boolean
        Get
            Return Not (o_ForeignCountry = ForeignCountry)
        End Get
    End Property
    Public ReadOnly Property Touched_TaxCode As Boolean
        Get
            ' The text is compared as it stands, with no trimming. A TaxCode changed from "1257L"
            ' to "1257L " (with a trailing space) reads as touched.
            Return Not (o_TaxCode = TaxCode)
        End Get
    End Property
    Public ReadOnly Property Touched_BasisNonCumulative As Boolean
        Get
            Return Not (o_BasisNonCumulative = BasisNonCumulative)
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
    Public ReadOnly Property Touched_PayFreq As Boolean
        Get
            Return Not (o_PayFreq = PayFreq)
        End Get
    End Property
    Public ReadOnly Property Touched_NoStarter As Boolean
        Get
            Return Not (o_NoStarter = NoStarter)
        End Get
    End Property
    Public ReadOnly Property Touched_StartDate As Boolean
        Get
            ' Dates are stored as text, so two spellings of the same date with different digits or
            ' separators read as touched even though they mean the same day.
            Return Not (o_StartDate = StartDate)
        End Get
    End Property
    Public ReadOnly Property Touched_LeavingDateSubmitted As Boolean
        Get
            Return Not (o_LeavingDateSubmitted = LeavingDateSubmitted)
        End Get
    End Property
    Public ReadOnly Property Touched_LeavingDate As Boolean
        Get
            Return Not (o_LeavingDate = LeavingDate)
        End Get
    End Property
    Public ReadOnly Property Touched_Bereaved As Boolean
        Get
            Return Not (o_Bereaved = Bereaved)
        End Get
    End Property
    Public ReadOnly Property Touched_occPenAmount As Boolean
        Get
            Return Not (o_occPenAmount = occPenAmount)
        End Get
    End Property
    Public ReadOnly Property Touched_Notes As Boolean
        Get
            Return Not (o_Notes = Notes)
        End Get
    End Property
    Public ReadOnly Property Touched_OccPenInd As Boolean
        Get
            Return Not (o_OccPenInd = OccPenInd)
        End Get
    End Property
    Public ReadOnly Property Touched_P45TaxCode As Boolean
        Get
            Return Not (o_P45TaxCode = P45TaxCode)
        End Get
    End Property
    Public ReadOnly Property Touched_P45BasisNonCumulative As Boolean
        Get
            Return Not (o_P45BasisNonCumulative = P45BasisNonCumulative)
        End Get
    End Property
    Public ReadOnly Property Touched_P45TotalPay As Boolean
        Get
            Return Not (o_P45TotalPay = P45TotalPay)
        End Get
    End Property
    Public ReadOnly Property Touched_P45TotalTax As Boolean
        Get
            Return Not (o_P45TotalTax = P45TotalTax)
        End Get
    End Property
    Public ReadOnly Property Touched_P45LeavingDate As Boolean
        Get
            Return Not (o_P45LeavingDate = P45LeavingDate)
        End Get
    End Property
    Public ReadOnly Property Touched_StartingForm As Boolean
        Get
            Return Not (o_StartingForm = StartingForm)
        End Get
    End Property
    Public ReadOnly Property Touched_regPayAmount As Boolean
        Get
            ' Amounts are stored as text too: regPayAmount changed from "100" to "100.00" reads as
            ' touched although the figure is the same.
            Return Not (o_regPayAmount = regPayAmount)
        End Get
    End Property
    Public ReadOnly Property Touched_PFTDTaxYearEndDate As Boolean
        Get
            ' Of the PFTD fields, only PFTDTaxYearEndDate, PFTDGross and PFTDTax have baselines;
            ' the rest are left out of change tracking.
            Return Not (o_PFTDTaxYearEndDate = PFTDTaxYearEndDate)
        End Get
    End Property
    Public ReadOnly Property Touched_PFTDGross As Boolean
        Get
            Return Not (o_PFTDGross = PFTDGross)
        End Get
    End Property
    Public ReadOnly Property Touched_PFTDTax As Boolean
        Get
            Return Not (o_PFTDTax = PFTDTax)
        End Get
    End Property
    Public ReadOnly Property Touched_RegTxblAmt As Boolean
        Get
            Return Not (o_RegTxblAmt = RegTxblAmt)
        End Get
    End Property
    Public ReadOnly Property Touched_RegNonTxblAmt As Boolean
        Get
            Return Not (o_RegNonTxblAmt = RegNonTxblAmt)
        End Get
    End Property
    Public ReadOnly Property Touched_RegPaytTyp As Boolean
        Get
            ' A tracked field needs three matching parts: its o_ field, a Touched_ property and an
            ' assignment in SetOrigs. Without the SetOrigs line the baseline never moves, and the
            ' flag stays True once the value differs.
            Return Not (o_RegPaytTyp = RegPaytTyp)
        End Get
    End Property

    ''' <summary>
    ''' Takes the current values as the baseline that the Touched_ flags compare against.
    ''' </summary>
    Public Sub SetOrigs()
        ' Copies each tracked field into its o_ baseline. Strings are immutable, so later
        ' assignments to the public field leave the baseline as it was. Right after this call
        ' every Touched_ flag is False, and the flags go back to False only when SetOrigs runs
        ' again.
        o_PRID = PRID : o_PaymentToNonInd = PaymentToNonInd : o_Ttl = Ttl : o_Fore1 = Fore1 : o_Fore2 = Fore2
        o_Initials = Initials : o_Sur = Sur : o_Gender = Gender : o_BirthDate = BirthDate : o_NINO = NINO
        o_PayId = PayId : o_PassportNumber = PassportNumber : o_Line1 = Line1 : o_Line2 = Line2
        o_Line3 = Line3 : o_Line4 = Line4 : o_UKPostcode = UKPostcode : o_ForeignCountry = ForeignCountry
        o_TaxCode = TaxCode : o_BasisNonCumulative = BasisNonCumulative : o_IncBHC = IncBHC
        o_OrigSortCode = OrigSortCode : o_RecSortCode = RecSortCode : o_PayFreq = PayFreq
        o_NoStarter = NoStarter : o_StartDate = StartDate : o_LeavingDateSubmitted = LeavingDateSubmitted
        o_LeavingDate = LeavingDate : o_Bereaved = Bereaved : o_occPenAmount = occPenAmount : o_Notes = Notes
        o_OccPenInd = OccPenInd : o_P45TaxCode = P45TaxCode : o_P45BasisNonCumulative = P45BasisNonCumulative
        o_P45TotalPay = P45TotalPay : o_P45TotalTax = P45TotalTax : o_P45LeavingDate = P45LeavingDate
        o_StartingForm = StartingForm : o_regPayAmount = regPayAmount
        o_PFTDTaxYearEndDate = PFTDTaxYearEndDate : o_PFTDGross = PFTDGross : o_PFTDTax = PFTDTax
        ' The copies here match the o_ fields one to one, ending with RegPaytTyp. ID and the
        ' untracked fields are not copied.
        o_RegTxblAmt = RegTxblAmt : o_RegNonTxblAmt = RegNonTxblAmt : o_RegPaytTyp = RegPaytTyp
    End Sub

    ''' <summary>
    ''' Blanks every field for a record that is not saved yet and takes that as the baseline.
    ''' </summary>
    Public Sub InitNew()
        ' Sets both keys to 0 and every public field, tracked or not, to "" rather than leaving it
        ' Nothing. Code that calls String methods on any of them after InitNew therefore finds an
        ' empty string, not a null reference.
        ID = 0 : PRID = 0 : PaymentToNonInd = "" : Ttl = "" : Fore1 = "" : Fore2 = "" : Initials = "" : Sur = ""
        Gender = "" : BirthDate = "" : NINO = "" : PayId = "" : PassportNumber = "" : Line1 = "" : Line2 = ""
        Line3 = "" : Line4 = "" : UKPostcode = "" : ForeignCountry = "" : PrtnrTtl = "" : PrtnrFore1 = ""
        PrtnrFore2 = "" : PrtnrInitials = "" : PrtnrSur = "" : PrtnrBirthDate = "" : PrtnrNINO = ""
        TaxCode = "" : BasisNonCumulative = "" : IncBHC = "" : OrigSortCode = "" : RecSortCode = ""
        NILetter = "" : StudentLoan = "" : SrtrStudentLoan = "" : PayFreq = "" : HoursWorked = ""
        IsDirector = "" : DirectorsNIC = "" : ApptOfDirector = "" : NoStarter = "" : StartDate = ""
        LeavingDateSubmitted = "" : LeavingDate = "" : Bereaved = "" : occPenAmount = "" : Notes = ""
        OccPenInd = "" : StartDec = "" : Stay183DaysOrMore = "" : StayLessThan183Days = "" : InOutUK = ""
        EEACitizen = "" : EPM6 = "" : P45TaxCode = "" : P45BasisNonCumulative = "" : P45TotalPay = ""
        P45TotalTax = "" : P45LeavingDate = "" : StartingForm = "" : regPayAmount = "" : IsRegHours = ""
        RegNoHours = "" : RegHourRate = "" : IsRegDays = "" : RegNoDays = "" : RegDayRate = ""
        TaxWkOfApptOfDirector = "" : PFTDTaxYearEndDate = "" : PFTDGross = "" : PFTDTax = "" : RegTxblAmt = ""
        RegNonTxblAmt = "" : RegPaytTyp = "" : SCON = "" : OffPRWrkr = "" : StrPostGradLoan = ""
        WorkPlacePC = "" : PFTDSMP = "" : PFTDSPP = "" : PFTDSAP = "" : PFTDShPP = "" : PFTDSL = ""
        PFTDSPBP = "" : PFTDSNCP = "" : PFTDBenTaxedViaPR = "" : PFTDEmpeePenContsUPNA = ""
        PFTDEmpeePenContsNUPNA = "" : PFTDPGLoan = "" : PNonNICTermPayt = "" : PFTDNILetter = "" : PFTDLEL = ""
        PFTDLELToPT = "" : PFTDPTToUEL = "" : PFTDEmployerNI = "" : PFTDEmployeeNI = "" : PFTDGrossForNI = ""
        ' SetOrigs comes last so that the blanks become the baseline. Every flag is then False,
        ' and any field the caller fills afterwards, for example Sur set to "X", reads as touched,
        ' while fields left blank do not.
        SetOrigs()
    End Sub

End Class
