''' <summary>
''' Wizard page form that collects rows of paired amount boxes, a yes/no answer and a pair of
''' mutually exclusive tax-region check boxes, and hands loading and validation to delegates
''' supplied by the caller. On Load, LoadData fills the controls while fgLoading is set, so the
''' automatic arithmetic stays quiet and loaded values survive. Each amount box filters keystrokes
''' through WizardValidation.ValidateAmountTB and, when focus leaves it, is normalised with CFSDec
''' or cleared if its text is not numeric. Whenever a P or C box in a row changes, CalcValues writes
''' C minus P into that row's A box. Back and Next close the form only when ValidateData approves,
''' and record the chosen move in Direction for the caller to read after the form closes.
''' </summary>
Public Class WizPayAndDeds

#Region "Declarations"

  Public SaveData As SaveWizPnDDets
  ''' <summary>
  ''' Checked by Back and Next; if it is left as Nothing, both buttons do nothing, so the form can
  ''' then only be left by Cancel or the window's close box.
  ''' </summary>
  Public ValidateData As ValidateWizPnDDets

  ''' <summary>
  ''' Called on Load with no Nothing check, so the caller must assign it before showing the form; it
  ''' receives the form itself and fills its controls.
  ''' </summary>
  Public LoadData As LoadWizPnDDets

  ''' <summary>
  ''' True only while LoadData runs; CalcValues checks it so that setting P and C boxes during load
  ''' does not overwrite the loaded A box with a recomputed difference.
  ''' </summary>
  Private fgLoading As Boolean = False

#End Region

#Region "Properties"

  ''' <summary>
  ''' Maps the pair of radio buttons to "Yes", to "No", or to "" when neither is checked. An empty
  ''' string written here leaves the question unanswered, so reading it back gives "" again.
  ''' </summary>
  Public Property W1M1() As String
    Get
      If optW1M1Yes.Checked Then
        Return "Yes"
      ElseIf optw1m1No.Checked Then
        Return "No"
      Else
        Return ""
      End If
    End Get

    Set(ByVal Value As String)
      ' Both buttons are cleared first so a previous answer never survives a new assignment. Any
      ' non-empty value then goes through SToB to pick Yes or No.
      optW1M1Yes.Checked = False
      optw1m1No.Checked = False

      If Value <> "" Then
        If SToB(Value) Then
          optW1M1Yes.Checked = True
        Else
          optw1m1No.Checked = True
        End If
      End If
    End Set
  End Property

  ''' <summary>
  ''' Starts as Cancelled and changes only on a successful Back or Next, so closing through Cancel
  ''' or the close box reports Cancelled.
  ''' </summary>
  Private m_Direction As NextStep = NextStep.Cancelled
  Public ReadOnly Property Direction() As NextStep
    Get
      Return m_Direction
    End Get
  End Property

#End Region

#Region "Form Events"

  ''' <summary>
  ''' Setting the flag before LoadData and clearing it after brackets every TextChanged event the
  ''' load raises. If LoadData throws, the flag stays True and later edits no longer recompute the A
  ''' boxes.
  ''' </summary>
  Private Sub WizPayAndDeds_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    fgLoading = True
    LoadData(Me)
    fgLoading = False
  End Sub

  ''' <summary>
  ''' Leaves Direction as Cancelled, so the caller sees no move.
  ''' </summary>
  Private Sub CancelBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelBtn.Click
    Me.Close()
  End Sub

  ''' <summary>
  ''' Validation runs before going back as well as forward, so the page cannot be left in either
  ''' direction with data ValidateData rejects. On rejection the form stays open.
  ''' </summary>
  Private Sub BackBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BackBtn.Click
    If ValidateData IsNot Nothing Then
      If ValidateData(Me) Then
        m_Direction = NextStep.Back
        Me.Close()
      End If
    End If
  End Sub

  ''' <summary>
  ''' Same gate as Back; only a True result from ValidateData sets Forward and closes the form.
  ''' </summary>
  Private Sub NextBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NextBtn.Click
    If ValidateData IsNot Nothing Then
      If ValidateData(Me) Then
        m_Direction = NextStep.Forward
        Me.Close()
      End If
    End If
  End Sub


  ''' <summary>
  ''' Keystroke filtering for every amount box goes to the shared ValidateAmountTB. It receives the
  ''' box and the event args, so the decision about each key is made there.
  ''' </summary>
  Private Sub PTaxPay_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles PTaxPay.KeyPress
    WizardValidation.ValidateAmountTB(PTaxPay, e)
  End Sub

  ''' <summary>
  ''' Runs when focus leaves the box. Numeric text is rewritten by CFSDec, and anything else is
  ''' wiped rather than cancelling the event, so focus always moves on. Rewriting Text raises
  ''' TextChanged, which recalculates the row's A box.
  ''' </summary>
  Private Sub PTaxPay_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles PTaxPay.Validating
    If PTaxPay.Text <> "" Then
      If IsNumber(PTaxPay.Text, False) Then
        PTaxPay.Text = CFSDec(PTaxPay.Text)
      Else
        PTaxPay.Text = ""
      End If
    End If
  End Sub


  Private Sub PTaxDed_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles PTaxDed.KeyPress
    WizardValidation.ValidateAmountTB(PTaxDed, e)
  End Sub

  Private Sub PTaxDed_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles PTaxDed.Validating
    If PTaxDed.Text <> "" Then
      If IsNumber(PTaxDed.Text, False) Then
        PTaxDed.Text = CFSDec(PTaxDed.Text)
      Else
        PTaxDed.Text = ""
      End If
    End If
  End Sub


  Private Sub PSLR_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles PSLR.KeyPress
    WizardValidation.ValidateAmountTB(PSLR, e)
  End Sub

  Private Sub PSLR_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles PSLR.Validating
    If PSLR.Text <> "" Then
      If IsNumber(PSLR.Text, False) Then
        PSLR.Text = CFSDec(PSLR.Text)
      Else
        PSLR.Text = ""
      End If
    End If
  End Sub

  Private Sub PPGL_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles PPGL.KeyPress
    WizardValidation.ValidateAmountTB(PPGL, e)
  End Sub

  Private Sub PPGL_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles PPGL.Validating
    If PPGL.Text <> "" Then
      If IsNumber(PPGL.Text, False) Then
        PPGL.Text = CFSDec(PPGL.Text)
      Else
        PPGL.Text = ""
      End If
    End If
  End Sub

  Private Sub PEPCViaNPA_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles PEPCViaNPA.KeyPress
    WizardValidation.ValidateAmountTB(PEPCViaNPA, e)
  End Sub

  Private Sub PEPCViaNPA_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles PEPCViaNPA.Validating
    If PEPCViaNPA.Text <> "" Then
      If IsNumber(PEPCViaNPA.Text, False) Then
        PEPCViaNPA.Text = CFSDec(PEPCViaNPA.Text)
      Else
        PEPCViaNPA.Text = ""
      End If
    End If
  End Sub

  Private Sub PEPCNotNPA_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles PEPCNotNPA.KeyPress
    WizardValidation.ValidateAmountTB(PEPCNotNPA, e)
  End Sub

  Private Sub PEPCNotNPA_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles PEPCNotNPA.Validating
    If PEPCNotNPA.Text <> "" Then
      If IsNumber(PEPCNotNPA.Text, False) Then
        PEPCNotNPA.Text = CFSDec(PEPCNotNPA.Text)
      Else
        PEPCNotNPA.Text = ""
      End If
    End If
  End Sub

  Private Sub PBensTaxed_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles PBensTaxed.KeyPress
    WizardValidation.ValidateAmountTB(PBensTaxed, e)
  End Sub

  Private Sub PBensTaxed_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles PBensTaxed.Validating
    If PBensTaxed.Text <> "" Then
      If IsNumber(PBensTaxed.Text, False) Then
        PBensTaxed.Text = CFSDec(PBensTaxed.Text)
      Else
        PBensTaxed.Text = ""
      End If
    End If
  End Sub
  ''' <summary>
  ''' The C boxes follow the same keystroke and Validating pattern as the P boxes, including the
  ''' False passed to IsNumber.
  ''' </summary>
  Private Sub CTaxPay_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles CTaxPay.KeyPress
    WizardValidation.ValidateAmountTB(CTaxPay, e)
  End Sub

  Private Sub CTaxPay_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles CTaxPay.Validating
    If CTaxPay.Text <> "" Then
      If IsNumber(CTaxPay.Text, False) Then
        CTaxPay.Text = CFSDec(CTaxPay.Text)
      Else
        CTaxPay.Text = ""
      End If
    End If
  End Sub


  Private Sub CTaxDed_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles CTaxDed.KeyPress
    WizardValidation.ValidateAmountTB(CTaxDed, e)
  End Sub

  Private Sub CTaxDed_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles CTaxDed.Validating
    If CTaxDed.Text <> "" Then
      If IsNumber(CTaxDed.Text, False) Then
        CTaxDed.Text = CFSDec(CTaxDed.Text)
      Else
        CTaxDed.Text = ""
      End If
    End If
  End Sub

  Private Sub CSLR_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles CSLR.KeyPress
    WizardValidation.ValidateAmountTB(CSLR, e)
  End Sub

  Private Sub CSLR_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles CSLR.Validating
    If CSLR.Text <> "" Then
      If IsNumber(CSLR.Text, False) Then
        CSLR.Text = CFSDec(CSLR.Text)
      Else
        CSLR.Text = ""
      End If
    End If
  End Sub

  Private Sub CPGL_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles CPGL.KeyPress
    WizardValidation.ValidateAmountTB(CPGL, e)
  End Sub

  Private Sub CPGL_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles CPGL.Validating
    If CPGL.Text <> "" Then
      If IsNumber(CPGL.Text, False) Then
        CPGL.Text = CFSDec(CPGL.Text)
      Else
        CPGL.Text = ""
      End If
    End If
  End Sub

  Private Sub CEPCViaNPA_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles CEPCViaNPA.KeyPress
    WizardValidation.ValidateAmountTB(CEPCViaNPA, e)
  End Sub

  Private Sub CEPCViaNPA_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles CEPCViaNPA.Validating
    If CEPCViaNPA.Text <> "" Then
      If IsNumber(CEPCViaNPA.Text, False) Then
        CEPCViaNPA.Text = CFSDec(CEPCViaNPA.Text)
      Else
        CEPCViaNPA.Text = ""
      End If
    End If
  End Sub

  Private Sub CEPCNotNPA_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles CEPCNotNPA.KeyPress
    WizardValidation.ValidateAmountTB(CEPCNotNPA, e)
  End Sub

  Private Sub CEPCNotNPA_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles CEPCNotNPA.Validating
    If CEPCNotNPA.Text <> "" Then
      If IsNumber(CEPCNotNPA.Text, False) Then
        CEPCNotNPA.Text = CFSDec(CEPCNotNPA.Text)
      Else
        CEPCNotNPA.Text = ""
      End If
    End If
  End Sub

  Private Sub CBensTaxed_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles CBensTaxed.KeyPress
    WizardValidation.ValidateAmountTB(CBensTaxed, e)
  End Sub

  Private Sub CBensTaxed_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles CBensTaxed.Validating
    If CBensTaxed.Text <> "" Then
      If IsNumber(CBensTaxed.Text, False) Then
        CBensTaxed.Text = CFSDec(CBensTaxed.Text)
      Else
        CBensTaxed.Text = ""
      End If
    End If
  End Sub

  ''' <summary>
  ''' A boxes are normally filled by CalcValues but stay editable. A value typed here is kept only
  ''' until the row's P or C box next changes.
  ''' </summary>
  Private Sub ATaxPay_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles ATaxPay.KeyPress
    WizardValidation.ValidateAmountTB(ATaxPay, e)
  End Sub

  Private Sub ATaxPay_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ATaxPay.Validating
    If ATaxPay.Text <> "" Then
      ' A boxes pass True to IsNumber where their P and C boxes pass False; CalcValues also uses
      ' True when it reads P and C.
      If IsNumber(ATaxPay.Text, True) Then
        ATaxPay.Text = CFSDec(ATaxPay.Text)
      Else
        ATaxPay.Text = ""
      End If
    End If
  End Sub

  Private Sub ATaxDed_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles ATaxDed.KeyPress
    WizardValidation.ValidateAmountTB(ATaxDed, e)
  End Sub

  Private Sub ATaxDed_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ATaxDed.Validating
    If ATaxDed.Text <> "" Then
      If IsNumber(ATaxDed.Text, True) Then
        ATaxDed.Text = CFSDec(ATaxDed.Text)
      Else
        ATaxDed.Text = ""
      End If
    End If
  End Sub

  Private Sub ASLR_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles ASLR.KeyPress
    WizardValidation.ValidateAmountTB(ASLR, e)
  End Sub

  Private Sub ASLR_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ASLR.Validating
    If ASLR.Text <> "" Then
      If IsNumber(ASLR.Text, True) Then
        ASLR.Text = CFSDec(ASLR.Text)
      Else
        ASLR.Text = ""
      End If
    End If
  End Sub

  Private Sub APGL_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles APGL.KeyPress
    WizardValidation.ValidateAmountTB(APGL, e)
  End Sub

  Private Sub APGL_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles APGL.Validating
    If APGL.Text <> "" Then
      If IsNumber(APGL.Text, True) Then
        APGL.Text = CFSDec(APGL.Text)
      Else
        APGL.Text = ""
      End If
    End If
  End Sub

  Private Sub AEPCViaNPA_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles AEPCViaNPA.KeyPress
    WizardValidation.ValidateAmountTB(AEPCViaNPA, e)
  End Sub

  Private Sub AEPCViaNPA_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles AEPCViaNPA.Validating
    If AEPCViaNPA.Text <> "" Then
      If IsNumber(AEPCViaNPA.Text, True) Then
        AEPCViaNPA.Text = CFSDec(AEPCViaNPA.Text)
      Else
        AEPCViaNPA.Text = ""
      End If
    End If
  End Sub

  Private Sub AEPCNotNPA_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles AEPCNotNPA.KeyPress
    WizardValidation.ValidateAmountTB(AEPCNotNPA, e)
  End Sub

  Private Sub AEPCNotNPA_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles AEPCNotNPA.Validating
    If AEPCNotNPA.Text <> "" Then
      If IsNumber(AEPCNotNPA.Text, True) Then
        AEPCNotNPA.Text = CFSDec(AEPCNotNPA.Text)
      Else
        AEPCNotNPA.Text = ""
      End If
    End If
  End Sub

  Private Sub ABensTaxed_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles ABensTaxed.KeyPress
    WizardValidation.ValidateAmountTB(ABensTaxed, e)
  End Sub

  Private Sub ABensTaxed_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ABensTaxed.Validating
    If ABensTaxed.Text <> "" Then
      If IsNumber(ABensTaxed.Text, True) Then
        ABensTaxed.Text = CFSDec(ABensTaxed.Text)
      Else
        ABensTaxed.Text = ""
      End If
    End If
  End Sub

  ''' <summary>
  ''' The DRI row is wired like the others: its P and C boxes pass False to IsNumber, and its A box
  ''' passes True.
  ''' </summary>
  Private Sub PDRI_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles PDRI.KeyPress
    WizardValidation.ValidateAmountTB(PDRI, e)
  End Sub

  Private Sub PDRI_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles PDRI.Validating
    If PDRI.Text <> "" Then
      If IsNumber(PDRI.Text, False) Then
        PDRI.Text = CFSDec(PDRI.Text)
      Else
        PDRI.Text = ""
      End If
    End If
  End Sub

  Private Sub CDRI_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles CDRI.KeyPress
    WizardValidation.ValidateAmountTB(CDRI, e)
  End Sub

  Private Sub CDRI_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles CDRI.Validating
    If CDRI.Text <> "" Then
      If IsNumber(CDRI.Text, False) Then
        CDRI.Text = CFSDec(CDRI.Text)
      Else
        CDRI.Text = ""
      End If
    End If
  End Sub

  Private Sub ADRI_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles ADRI.KeyPress
    WizardValidation.ValidateAmountTB(ADRI, e)
  End Sub

  Private Sub ADRI_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ADRI.Validating
    If ADRI.Text <> "" Then
      If IsNumber(ADRI.Text, True) Then
        ADRI.Text = CFSDec(ADRI.Text)
      Else
        ADRI.Text = ""
      End If
    End If
  End Sub

  ''' <summary>
  ''' Writes C minus P into the A box, formatted by FormatC. For example, P 1000 and C 1250 give
  ''' 250, while P 1250 and C 1000 give -250. Nothing is written while loading, or when either P or
  ''' C fails IsNumber, so the A box then keeps its previous text rather than being cleared.
  ''' </summary>
  Private Sub CalcValues(ByVal PV As TextBox, ByVal CV As TextBox, ByVal AV As TextBox)
    ' And does not short-circuit, so both IsNumber calls run even when fgLoading is True; only the
    ' combined result decides.
    If fgLoading = False And IsNumber(PV.Text, True) And IsNumber(CV.Text, True) Then
      AV.Text = FormatC(CDecS(CV.Text) - CDecS(PV.Text))
    End If
  End Sub

  ''' <summary>
  ''' One handler serves both the P and the C box of a row, so editing either side refreshes the
  ''' difference. Each handler below passes its own row's three boxes in P, C, A order; swapping P
  ''' and C would flip the sign of the result.
  ''' </summary>
  Private Sub TaxPay_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PTaxPay.TextChanged, CTaxPay.TextChanged
    CalcValues(PTaxPay, CTaxPay, ATaxPay)
  End Sub

  Private Sub TaxDed_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PTaxDed.TextChanged, CTaxDed.TextChanged
    CalcValues(PTaxDed, CTaxDed, ATaxDed)
  End Sub

  Private Sub SLR_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PSLR.TextChanged, CSLR.TextChanged
    CalcValues(PSLR, CSLR, ASLR)
  End Sub

  Private Sub PGLR_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PPGL.TextChanged, CPGL.TextChanged
    CalcValues(PPGL, CPGL, APGL)
  End Sub

  Private Sub EPCViaNPA_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PEPCViaNPA.TextChanged, CEPCViaNPA.TextChanged
    CalcValues(PEPCViaNPA, CEPCViaNPA, AEPCViaNPA)
  End Sub

  Private Sub EPCNotNPA_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PEPCNotNPA.TextChanged, CEPCNotNPA.TextChanged
    CalcValues(PEPCNotNPA, CEPCNotNPA, AEPCNotNPA)
  End Sub

  Private Sub BensTaxed_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PBensTaxed.TextChanged, CBensTaxed.TextChanged
    CalcValues(PBensTaxed, CBensTaxed, ABensTaxed)
  End Sub

  ''' <summary>
  ''' Last row. No A box is listed as a sender in any of these handlers, so writing to an A box
  ''' never loops back into CalcValues.
  ''' </summary>
  Private Sub DRIncome_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PDRI.TextChanged, CDRI.TextChanged
    CalcValues(PDRI, CDRI, ADRI)
  End Sub


  Private Sub ATaxPay_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ATaxPay.TextChanged

  End Sub

  Private Sub taxCode_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles taxCode.TextChanged

  End Sub

#End Region

#Region "Private methods"

  ''' <summary>
  ''' Together with the handler below, this keeps at most one of the two tax-region boxes checked;
  ''' both may be clear. Unchecking the other box raises that box's handler with Checked False,
  ''' which does nothing, so the two handlers do not bounce.
  ''' </summary>
  Private Sub chkScotTR_CheckedChanged(sender As Object, e As EventArgs) Handles chkScotTR.CheckedChanged
    If chkScotTR.Checked = True Then
      chkWelshTR.Checked = False
    End If
  End Sub

  ''' <summary>
  ''' Mirror of the handler above, keeping chkScotTR and chkWelshTR exclusive from this side.
  ''' </summary>
  Private Sub chkWelshTR_CheckedChanged(sender As Object, e As EventArgs) Handles chkWelshTR.CheckedChanged
    If chkWelshTR.Checked = True Then
      chkScotTR.Checked = False
    End If
  End Sub

#End Region

End Class
