' A wizard page form that collects NI contribution figures arranged in rows, each with a P box, a
' C box and an A box, plus an NI letter and a refunded choice. On load it fills the letter list
' from UseTaxYearEnd and then hands itself to the LoadData delegate. Whenever a row's P or C box
' changes, CalcValues writes C minus P into that row's A box. Back and Next run the ValidateData
' delegate, record a Direction and close, so the caller reads Direction once the form has closed.
' The caller must assign UseTaxYearEnd and the delegates before the form loads.
Option Explicit On 

Imports EYUWizard
Imports WizardValidation

Public Class WizNIC

  ''' <summary>
  ''' Built in WizNIC_Load from UseTaxYearEnd and bound to cboNILtr, so the letter list depends on
  ''' the year set before loading.
  ''' </summary>
  Private _NICLst As Lists.NICList

  Public SaveData As EYUWizard.SaveWizNIC
  ''' <summary>
  ''' Called with this form by both Back and Next; because of the AndAlso, when no delegate is
  ''' assigned neither button closes the form.
  ''' </summary>
  Public ValidateData As EYUWizard.ValidateWizNIC
  ''' <summary>
  ''' Invoked once from WizNIC_Load, after the letter list exists, so it can set NILetter and the
  ''' amount boxes.
  ''' </summary>
  Public LoadData As EYUWizard.LoadWizNIC
  ''' <summary>
  ''' NextPage and PrevPage are invoked by NNILBtn and PNILBtn with this form, and the form stays
  ''' open, so they can reload its fields for another letter.
  ''' </summary>
  Public NextPage As EYUWizard.NextNICPage
  Public PrevPage As EYUWizard.PrevNICPage

  ''' <summary>
  ''' True only while LoadData runs, so the TextChanged handlers skip CalcValues and the A boxes
  ''' keep their loaded values instead of being recomputed from half-filled rows.
  ''' </summary>
  Private fgLoading As Boolean = False

  ''' <summary>
  ''' Starts as Cancelled, so a close through CancelBtn or the window's own close box is reported to
  ''' the caller as Cancelled.
  ''' </summary>
  Private m_Direction As EYUWizard.NextStep = EYUWizard.NextStep.Cancelled
  ''' <summary>
  ''' Must be set before the form loads because it is passed to the NICList constructor in
  ''' WizNIC_Load.
  ''' </summary>
  Public UseTaxYearEnd As Integer

  ''' <summary>
  ''' The getter returns the Text of the selected ListFld, or "" when nothing is selected, so
  ''' NNILBtn can test for a chosen letter.
  ''' </summary>
  Public Property NILetter() As String
    Get
      Dim fld As Lists.ListFld = cboNILtr.SelectedItem

      If fld Is Nothing Then Return ""

      Return fld.Text

    End Get
    Set(ByVal Value As String)
      Dim i As Integer

      ' Clearing first means a value with no matching item leaves the combo empty rather than
      ' keeping the old letter.
      cboNILtr.SelectedIndex = -1

      For i = 0 To cboNILtr.Items.Count - 1
        ' CompareMethod.Text makes the match case-insensitive, so setting "a" selects an item
        ' whose Text is "A"; the loop stops at the first match, so later duplicates are never
        ' chosen.
        If StrComp(CType(cboNILtr.Items(i), Lists.ListFld).Text, Value, CompareMethod.Text) = 0 Then
          cboNILtr.SelectedIndex = i
          Exit Property
        End If
      Next
    End Set
  End Property
  ''' <summary>
  ''' The getter returns the selected item as a string, or "" when none is selected, so a blank
  ''' choice round-trips as "".
  ''' </summary>
  Public Property NICRefunded() As String
    Get
      If cboNIRef.SelectedItem Is Nothing Then Return ""

      Return cboNIRef.SelectedItem

    End Get

    Set(ByVal Value As String)
      cboNIRef.SelectedIndex = -1

      ' An empty value leaves the combo blank; otherwise SToB decides, with a true result
      ' selecting item 0 and any other result selecting item 1.
      If Value <> "" Then
        If SToB(Value) Then
          cboNIRef.SelectedIndex = 0
        Else
          cboNIRef.SelectedIndex = 1
        End If
      End If
    End Set
  End Property

  ''' <summary>
  ''' Read by the caller after the form closes to decide which wizard step to show next.
  ''' </summary>
  Public ReadOnly Property Direction() As EYUWizard.NextStep
    Get
      Return m_Direction
    End Get
  End Property
  Private Sub WizNIC_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    _NICLst = New Lists.NICList(UseTaxYearEnd)
    ' The list must be bound before LoadData runs, otherwise the NILetter setter would find no
    ' items and leave the letter blank.
    Lists.InitList(cboNILtr, _NICLst)

    fgLoading = True
    LoadData(Me)
    fgLoading = False

  End Sub


  Private Sub CancelBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelBtn.Click
    Me.Close()
  End Sub

  Private Sub BackBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BackBtn.Click

    ' When validation fails, the form stays open and m_Direction keeps its previous value.
    If Not ValidateData Is Nothing AndAlso ValidateData(Me) Then

      m_Direction = EYUWizard.NextStep.Back

      Me.Close()

    End If
  End Sub
  Private Sub NextBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NextBtn.Click

    If Not ValidateData Is Nothing AndAlso ValidateData(Me) Then

      m_Direction = EYUWizard.NextStep.Forward

      Me.Close()

    End If
  End Sub

  ''' <summary>
  ''' Each KeyPress handler passes its own box to ValidateAmountTB, which can filter keystrokes
  ''' through the event args before they reach the box.
  ''' </summary>
  Private Sub PtoLEL_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles PtoLEL.KeyPress
    ValidateAmountTB(PtoLEL, e)
  End Sub

  ''' <summary>
  ''' On leaving a box, non-empty text that IsNumber accepts is rewritten in CFSDec form and
  ''' anything else is cleared; e.Cancel is never set, so focus always moves on. Rewriting Text
  ''' raises TextChanged, which recomputes the row's A box.
  ''' </summary>
  Private Sub PtoLEL_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles PtoLEL.Validating
    If PtoLEL.Text <> "" Then
      If IsNumber(PtoLEL.Text) Then
        PtoLEL.Text = CFSDec(PtoLEL.Text)
      Else
        PtoLEL.Text = ""
      End If
    End If
  End Sub

  Private Sub PAboveLEL_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles PAboveLEL.KeyPress
    ValidateAmountTB(PAboveLEL, e)
  End Sub

  Private Sub PAboveLEL_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles PAboveLEL.Validating
    If PAboveLEL.Text <> "" Then
      If IsNumber(PAboveLEL.Text) Then
        PAboveLEL.Text = CFSDec(PAboveLEL.Text)
      Else
        PAboveLEL.Text = ""
      End If
    End If
  End Sub


  Private Sub PEmpeeNI_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles PEmpeeNI.KeyPress
    ValidateAmountTB(PEmpeeNI, e)
  End Sub

  Private Sub PEmpeeNI_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles PEmpeeNI.Validating
    If PEmpeeNI.Text <> "" Then
      If IsNumber(PEmpeeNI.Text) Then
        PEmpeeNI.Text = CFSDec(PEmpeeNI.Text)
      Else
        PEmpeeNI.Text = ""
      End If
    End If
  End Sub

  Private Sub PUAPtoUEL_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles PUAPtoUEL.KeyPress
    ValidateAmountTB(PUAPtoUEL, e)
  End Sub

  Private Sub PUAPtoUEL_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles PUAPtoUEL.Validating
    If PUAPtoUEL.Text <> "" Then
      If IsNumber(PUAPtoUEL.Text) Then
        PUAPtoUEL.Text = CFSDec(PUAPtoUEL.Text)
      Else
        PUAPtoUEL.Text = ""
      End If
    End If
  End Sub

  Private Sub PEmperNI_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles PEmperNI.KeyPress
    ValidateAmountTB(PEmperNI, e)
  End Sub

  Private Sub PEmperNI_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles PEmperNI.Validating
    If PEmperNI.Text <> "" Then
      If IsNumber(PEmperNI.Text) Then
        PEmperNI.Text = CFSDec(PEmperNI.Text)
      Else
        PEmperNI.Text = ""
      End If
    End If
  End Sub

  Private Sub PPTtoUAP_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles PPTtoUAP.KeyPress
    ValidateAmountTB(PPTtoUAP, e)
  End Sub

  Private Sub PPTtoUAP_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles PPTtoUAP.Validating
    If PPTtoUAP.Text <> "" Then
      If IsNumber(PPTtoUAP.Text) Then
        PPTtoUAP.Text = CFSDec(PPTtoUAP.Text)
      Else
        PPTtoUAP.Text = ""
      End If
    End If
  End Sub

  Private Sub PPTtoUEL_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles PPTtoUEL.KeyPress
    ValidateAmountTB(PPTtoUEL, e)
  End Sub

  Private Sub PPTtoUEL_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles PPTtoUEL.Validating
    If PPTtoUEL.Text <> "" Then
      If IsNumber(PPTtoUEL.Text) Then
        PPTtoUEL.Text = CFSDec(PPTtoUEL.Text)
      Else
        PPTtoUEL.Text = ""
      End If
    End If
  End Sub

  Private Sub PGE_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles PGE.KeyPress
    ValidateAmountTB(PGE, e)
  End Sub
  Private Sub PGE_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles PGE.Validating
    If PGE.Text <> "" Then
      If IsNumber(PGE.Text) Then
        PGE.Text = CFSDec(PGE.Text)
      Else
        PGE.Text = ""
      End If
    End If
  End Sub

  Private Sub CtoLEL_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles CtoLEL.KeyPress
    ValidateAmountTB(CtoLEL, e)
  End Sub

  Private Sub CtoLEL_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles CtoLEL.Validating
    If CtoLEL.Text <> "" Then
      If IsNumber(CtoLEL.Text) Then
        CtoLEL.Text = CFSDec(CtoLEL.Text)
      Else
        CtoLEL.Text = ""
      End If
    End If
  End Sub

  Private Sub CAboveLEL_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles CAboveLEL.KeyPress
    ValidateAmountTB(CAboveLEL, e)
  End Sub

  Private Sub CAboveLEL_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles CAboveLEL.Validating
    If CAboveLEL.Text <> "" Then
      If IsNumber(CAboveLEL.Text) Then
        CAboveLEL.Text = CFSDec(CAboveLEL.Text)
      Else
        CAboveLEL.Text = ""
      End If
    End If
  End Sub

  ''' <summary>
  ''' Qualifies the module names that the other handlers call unqualified; the calls are the same.
  ''' </summary>
  Private Sub CEmpeeNI_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles CEmpeeNI.KeyPress
    WizardValidation.ValidateAmountTB(CEmpeeNI, e)
  End Sub

  Private Sub CEmpeeNI_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles CEmpeeNI.Validating
    If CEmpeeNI.Text <> "" Then
      If WizardValidation.IsNumber(CEmpeeNI.Text) Then
        CEmpeeNI.Text = Converters.CFSDec(CEmpeeNI.Text)
      Else
        CEmpeeNI.Text = ""
      End If
    End If
  End Sub

  Private Sub CUAPtoUEL_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles CUAPtoUEL.KeyPress
    ValidateAmountTB(CUAPtoUEL, e)
  End Sub

  Private Sub CUAPtoUEL_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles CUAPtoUEL.Validating
    If CUAPtoUEL.Text <> "" Then
      If IsNumber(CUAPtoUEL.Text) Then
        CUAPtoUEL.Text = CFSDec(CUAPtoUEL.Text)
      Else
        CUAPtoUEL.Text = ""
      End If
    End If
  End Sub

  Private Sub CEmperNI_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles CEmperNI.KeyPress
    ValidateAmountTB(CEmperNI, e)
  End Sub

  Private Sub CEmperNI_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles CEmperNI.Validating
    If CEmperNI.Text <> "" Then
      If IsNumber(CEmperNI.Text) Then
        CEmperNI.Text = CFSDec(CEmperNI.Text)
      Else
        CEmperNI.Text = ""
      End If
    End If
  End Sub

  Private Sub CPTtoUAP_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles CPTtoUAP.KeyPress
    ValidateAmountTB(CPTtoUAP, e)
  End Sub

  Private Sub CPTtoUAP_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles CPTtoUAP.Validating
    If CPTtoUAP.Text <> "" Then
      If IsNumber(CPTtoUAP.Text) Then
        CPTtoUAP.Text = CFSDec(CPTtoUAP.Text)
      Else
        CPTtoUAP.Text = ""
      End If
    End If
  End Sub

  Private Sub CPTtoUEL_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles CPTtoUEL.KeyPress
    ValidateAmountTB(CPTtoUEL, e)
  End Sub

  Private Sub CPTtoUEL_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles CPTtoUEL.Validating
    If CPTtoUEL.Text <> "" Then
      If IsNumber(CPTtoUEL.Text) Then
        CPTtoUEL.Text = CFSDec(CPTtoUEL.Text)
      Else
        CPTtoUEL.Text = ""
      End If
    End If
  End Sub

  Private Sub CGE_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles CGE.KeyPress
    ValidateAmountTB(CGE, e)
  End Sub
  Private Sub CGE_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles CGE.Validating
    If CGE.Text <> "" Then
      If IsNumber(CGE.Text) Then
        CGE.Text = CFSDec(CGE.Text)
      Else
        CGE.Text = ""
      End If
    End If
  End Sub

  Private Sub AtoLEL_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles AtoLEL.KeyPress
    ValidateAmountTB(AtoLEL, e)
  End Sub

  Private Sub AtoLEL_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles AtoLEL.Validating
    If AtoLEL.Text <> "" Then
      ' The A boxes call IsNumber with a second argument of True, which is also what CalcValues
      ' passes, while the P and C Validating handlers use the one-argument form.
      If IsNumber(AtoLEL.Text, True) Then
        AtoLEL.Text = CFSDec(AtoLEL.Text)
      Else
        AtoLEL.Text = ""
      End If
    End If
  End Sub

  Private Sub AAboveLEL_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles AAboveLEL.KeyPress
    ValidateAmountTB(AAboveLEL, e)
  End Sub

  Private Sub AAboveLEL_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles AAboveLEL.Validating
    If AAboveLEL.Text <> "" Then
      If IsNumber(AAboveLEL.Text, True) Then
        AAboveLEL.Text = CFSDec(AAboveLEL.Text)
      Else
        AAboveLEL.Text = ""
      End If
    End If
  End Sub

  Private Sub AEmpeeNI_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles AEmpeeNI.KeyPress
    WizardValidation.ValidateAmountTB(AEmpeeNI, e)
  End Sub

  Private Sub AEmpeeNI_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles AEmpeeNI.Validating
    If AEmpeeNI.Text <> "" Then
      If WizardValidation.IsNumber(AEmpeeNI.Text, True) Then
        AEmpeeNI.Text = Converters.CFSDec(AEmpeeNI.Text)
      Else
        AEmpeeNI.Text = ""
      End If
    End If
  End Sub
  Private Sub AUAPtoUEL_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles AUAPtoUEL.KeyPress
    ValidateAmountTB(AUAPtoUEL, e)
  End Sub

  Private Sub AUAPtoUEL_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles AUAPtoUEL.Validating
    If AUAPtoUEL.Text <> "" Then
      If IsNumber(AUAPtoUEL.Text, True) Then
        AUAPtoUEL.Text = CFSDec(AUAPtoUEL.Text)
      Else
        AUAPtoUEL.Text = ""
      End If
    End If
  End Sub

  Private Sub AEmperNI_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles AEmperNI.KeyPress
    ValidateAmountTB(AEmperNI, e)
  End Sub

  Private Sub AEmperNI_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles AEmperNI.Validating
    If AEmperNI.Text <> "" Then
      If IsNumber(AEmperNI.Text, True) Then
        AEmperNI.Text = CFSDec(AEmperNI.Text)
      Else
        AEmperNI.Text = ""
      End If
    End If
  End Sub

  Private Sub APTtoUAP_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles APTtoUAP.KeyPress
    ValidateAmountTB(APTtoUAP, e)
  End Sub

  Private Sub APTtoUAP_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles APTtoUAP.Validating
    If APTtoUAP.Text <> "" Then
      If IsNumber(APTtoUAP.Text, True) Then
        APTtoUAP.Text = CFSDec(APTtoUAP.Text)
      Else
        APTtoUAP.Text = ""
      End If
    End If
  End Sub

  Private Sub APTtoUEL_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles APTtoUEL.KeyPress
    ValidateAmountTB(APTtoUEL, e)
  End Sub

  Private Sub APTtoUEL_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles APTtoUEL.Validating
    If APTtoUEL.Text <> "" Then
      If IsNumber(APTtoUEL.Text, True) Then
        APTtoUEL.Text = CFSDec(APTtoUEL.Text)
      Else
        APTtoUEL.Text = ""
      End If
    End If
  End Sub

  Private Sub AGE_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles AGE.KeyPress
    ValidateAmountTB(AGE, e)
  End Sub
  Private Sub AGE_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles AGE.Validating
    If AGE.Text <> "" Then
      If IsNumber(AGE.Text, True) Then
        AGE.Text = CFSDec(AGE.Text)
      Else
        AGE.Text = ""
      End If
    End If
  End Sub

  ''' <summary>
  ''' Writes the C value minus the P value into the A box, formatted by FormatC. For example, P
  ''' "1200" and C "1500" put FormatC(300) in A, and C "1000" gives FormatC(-200). Nothing changes
  ''' while loading or when either box fails IsNumber(..., True), so A keeps its last value.
  ''' </summary>
  Private Sub CalcValues(ByVal PV As TextBox, ByVal CV As TextBox, ByVal AV As TextBox)

    If Not fgLoading And IsNumber(PV.Text, True) And IsNumber(CV.Text, True) Then
      ' Both texts are parsed with CDecS on every call, so the result always reflects the current
      ' P and C text, including values rewritten by the Validating handlers.
      AV.Text = FormatC(CDecS(CV.Text) - CDecS(PV.Text))
    End If

  End Sub

  ''' <summary>
  ''' Each row handler listens to both its P and C boxes, so editing either one recomputes that
  ''' row's A box; the A boxes trigger nothing, so a typed A value stays until P or C next changes.
  ''' </summary>
  Private Sub ToLEL_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CtoLEL.TextChanged, PtoLEL.TextChanged
    CalcValues(PtoLEL, CtoLEL, AtoLEL)
  End Sub

  Private Sub AboveLEL_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CAboveLEL.TextChanged, PAboveLEL.TextChanged
    CalcValues(PAboveLEL, CAboveLEL, AAboveLEL)
  End Sub

  Private Sub EmpeeNI_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PEmpeeNI.TextChanged, CEmpeeNI.TextChanged
    CalcValues(PEmpeeNI, CEmpeeNI, AEmpeeNI)
  End Sub

  Private Sub UAPtoUEL_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CUAPtoUEL.TextChanged, PUAPtoUEL.TextChanged
    CalcValues(PUAPtoUEL, CUAPtoUEL, AUAPtoUEL)
  End Sub

  Private Sub EmperNI_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CEmperNI.TextChanged, PEmperNI.TextChanged
    CalcValues(PEmperNI, CEmperNI, AEmperNI)
  End Sub

  Private Sub PTtoUAP_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CPTtoUAP.TextChanged, PPTtoUAP.TextChanged
    CalcValues(PPTtoUAP, CPTtoUAP, APTtoUAP)
  End Sub

  ''' <summary>
  ''' Despite its prefix, this handler serves the PTtoUEL row like the others.
  ''' </summary>
  Private Sub EPCPTtoUEL_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CPTtoUEL.TextChanged, PPTtoUEL.TextChanged
    CalcValues(PPTtoUEL, CPTtoUEL, APTtoUEL)
  End Sub

  Private Sub GE_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CGE.TextChanged, PGE.TextChanged
    CalcValues(PGE, CGE, AGE)
  End Sub

  ''' <summary>
  ''' Runs PrevPage without ValidateData, so the current entries go to the delegate as they stand.
  ''' </summary>
  Private Sub PNILBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PNILBtn.Click
    PrevPage(Me)
  End Sub

  Private Sub NNILBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NNILBtn.Click
    ' Moves to the next letter only when one is selected in cboNILtr; with nothing selected the
    ' click does nothing.
    If NILetter <> "" Then NextPage(Me)
  End Sub

  Private Sub SkipBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SkipBtn.Click
    ' Skips ValidateData entirely and reports Forward, unlike NextBtn, which reports Forward only
    ' after validation passes.
    m_Direction = EYUWizard.NextStep.Forward
    Me.Close()
  End Sub
End Class
