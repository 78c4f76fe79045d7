''' <summary>
''' One month of the P32 employer payment record. NewRec True means the row is not in the P32s table
''' yet, so a save inserts it with every column.
''' </summary>
Public Class P32Rec

    ''' <summary>
    ''' Set by the caller. InitNew leaves it False, and nothing else in this class reads or sets it.
    ''' </summary>
    Public NewRec As Boolean
    ''' <summary>
    ''' Every column is kept as text, so an empty value is "" rather than 0 or a null date. P32ID
    ''' has no baseline and no Touched_ flag, so the row key sits outside change tracking; InitNew
    ''' blanks it to "".
    ''' </summary>
    Public P32ID, PayrollID, MonthNo, TYStartDate, PymtFromDt, PymtToDt, PAYEIncTax, StudLoanDeds As String
    Public GrossNICs, IncTaxSubCont, SSPRec, SMPRec, SMPNIComp, OSPPRec, OSPPNIComp, ASPPRec As String
    Public ASPPNIComp, SAPRec, SAPNIComp, TotDedsFromNICs, NetNICs, AmountDue As String

    ''' <summary>
    ''' These are the baselines for the Touched_ flags, one per tracked field, and only SetOrigs
    ''' writes them. Before the first SetOrigs they are Nothing, which VB's string = treats as equal
    ''' to "", so a field still at "" does not read as touched.
    ''' </summary>
    Private o_PayrollID, o_MonthNo, o_TYStartDate, o_PymtFromDt, o_PymtToDt, o_PAYEIncTax As String
    Private o_StudLoanDeds, o_GrossNICs, o_IncTaxSubCont, o_SSPRec, o_SMPRec, o_SMPNIComp, o_OSPPRec As String
    Private o_OSPPNIComp, o_ASPPRec, o_ASPPNIComp, o_SAPRec, o_SAPNIComp, o_TotDedsFromNICs As String
    Private o_NetNICs, o_AmountDue As String

    ''' <summary>
    ''' Each Touched_ flag compares text, not value. A baseline of "12.50" against a current "12.5"
    ''' reads as touched even though the amount is the same, so amounts need the same format (for
    ''' example FormatC2's "0.00") on both sides.
    ''' </summary>
    Public ReadOnly Property Touched_PayrollID As Boolean
        Get
            Return Not (o_PayrollID = PayrollID)
        End Get
    End Property
    ''' <summary>
    ''' InitNew writes MonthNo with CStr, so month 1 is "1"; a later "01" would read as touched.
    ''' </summary>
    Public ReadOnly Property Touched_MonthNo As Boolean
        Get
            Return Not (o_MonthNo = MonthNo)
        End Get
    End Property
    Public ReadOnly Property Touched_TYStartDate As Boolean
        Get
            Return Not (o_TYStartDate = TYStartDate)
        End Get
    End Property
    Public ReadOnly Property Touched_PymtFromDt As Boolean
        Get
            Return Not (o_PymtFromDt = PymtFromDt)
        End Get
    End Property
    Public ReadOnly Property Touched_PymtToDt As Boolean
        Get
            Return Not (o_PymtToDt = PymtToDt)
        End Get
    End Property
    Public ReadOnly Property Touched_PAYEIncTax As Boolean
        Get
            Return Not (o_PAYEIncTax = PAYEIncTax)
        End Get
    End Property
    Public ReadOnly Property Touched_StudLoanDeds As Boolean
        Get
            Return Not (o_StudLoanDeds = StudLoanDeds)
        End Get
    End Property
    Public ReadOnly Property Touched_GrossNICs As Boolean
        Get
            Return Not (o_GrossNICs = GrossNICs)
        End Get
    End Property
    Public ReadOnly Property Touched_IncTaxSubCont As Boolean
        Get
            Return Not (o_IncTaxSubCont = IncTaxSubCont)
        End Get
    End Property
    Public ReadOnly Property Touched_SSPRec As Boolean
        Get
            Return Not (o_SSPRec = SSPRec)
        End Get
    End Property
    Public ReadOnly Property Touched_SMPRec As Boolean
        Get
            Return Not (o_SMPRec = SMPRec)
        End Get
    End Property
    Public ReadOnly Property Touched_SMPNIComp As Boolean
        Get
            Return Not (o_SMPNIComp = SMPNIComp)
        End Get
    End Property
    Public ReadOnly Property Touched_OSPPRec As Boolean
        Get
            Return Not (o_OSPPRec = OSPPRec)
        End Get
    End Property
    Public ReadOnly Property Touched_OSPPNIComp As Boolean
        Get
            Return Not (o_OSPPNIComp = OSPPNIComp)
        End Get
    End Property
    Public ReadOnly Property Touched_ASPPRec As Boolean
        Get
            Return Not (o_ASPPRec = ASPPRec)
        End Get
    End Property
    Public ReadOnly Property Touched_ASPPNIComp As Boolean
        Get
            Return Not (o_ASPPNIComp = ASPPNIComp)
        End Get
    End Property
    Public ReadOnly Property Touched_SAPRec As Boolean
        Get
            Return Not (o_SAPRec = SAPRec)
        End Get
    End Property
    Public ReadOnly Property Touched_SAPNIComp As Boolean
        Get
            Return Not (o_SAPNIComp = SAPNIComp)
        End Get
    End Property
    ''' <summary>
    ''' TotDedsFromNICs, NetNICs and AmountDue are held as given. Nothing here works them out from
    ''' the other figures, so changing a deduction leaves them and their flags as they were.
    ''' </summary>
    Public ReadOnly Property Touched_TotDedsFromNICs As Boolean
        Get
            Return Not (o_TotDedsFromNICs = TotDedsFromNICs)
        End Get
    End Property
    Public ReadOnly Property Touched_NetNICs As Boolean
        Get
            Return Not (o_NetNICs = NetNICs)
        End Get
    End Property
    Public ReadOnly Property Touched_AmountDue As Boolean
        Get
            Return Not (o_AmountDue = AmountDue)
        End Get
    End Property

    ''' <summary>
    ''' Takes the current values as the baseline that the Touched_ flags compare against.
    ''' </summary>
    Public Sub SetOrigs()
        ' Copies each tracked field into its o_ baseline, after which every Touched_ flag is False
        ' until a field gets new text. Call it once the fields hold what the table holds, after a
        ' load or a save; calling it earlier leaves the loaded values reading as touched. P32ID
        ' and NewRec are not copied.
        o_PayrollID = PayrollID : o_MonthNo = MonthNo : o_TYStartDate = TYStartDate : o_PymtFromDt = PymtFromDt
        o_PymtToDt = PymtToDt : o_PAYEIncTax = PAYEIncTax : o_StudLoanDeds = StudLoanDeds
        o_GrossNICs = GrossNICs : o_IncTaxSubCont = IncTaxSubCont : o_SSPRec = SSPRec : o_SMPRec = SMPRec
        o_SMPNIComp = SMPNIComp : o_OSPPRec = OSPPRec : o_OSPPNIComp = OSPPNIComp : o_ASPPRec = ASPPRec
        o_ASPPNIComp = ASPPNIComp : o_SAPRec = SAPRec : o_SAPNIComp = SAPNIComp
        o_TotDedsFromNICs = TotDedsFromNICs : o_NetNICs = NetNICs : o_AmountDue = AmountDue
    End Sub

    ''' <summary>
    ''' Blanks every field for a record that is not saved yet and takes that as the baseline.
    ''' </summary>
    Public Sub InitNew(ByVal DT As String, ByVal MN As Integer, ByVal pID As Long)
        ' Blanks every column so that no value from an earlier month carries into the new one. The
        ' three key columns are overwritten just after.
        NewRec = False : P32ID = "" : PayrollID = "" : MonthNo = "" : TYStartDate = "" : PymtFromDt = ""
        PymtToDt = "" : PAYEIncTax = "" : StudLoanDeds = "" : GrossNICs = "" : IncTaxSubCont = "" : SSPRec = ""
        SMPRec = "" : SMPNIComp = "" : OSPPRec = "" : OSPPNIComp = "" : ASPPRec = "" : ASPPNIComp = ""
        SAPRec = "" : SAPNIComp = "" : TotDedsFromNICs = "" : NetNICs = "" : AmountDue = ""
        ' A new month belongs to its payroll, tax year start date and month number.
        TYStartDate = DT : MonthNo = CStr(MN) : PayrollID = CStr(pID)
        ' This runs after the key values are set, so they are part of the baseline.
        ' InitNew("2024-04-06", 1, 7) leaves TYStartDate "2024-04-06", MonthNo "1" and PayrollID
        ' "7", with every Touched_ flag False.
        SetOrigs()
    End Sub

End Class
