''' <summary>
''' A wizard step form that gathers a leaving date, three amounts each paired with a type combo, and
''' two drawdown amounts. On load it fills the three combos from their own lists and then calls
''' LoadData to put existing values into the form. Back and Next close the form only when
''' ValidateData returns True, and they record the direction first. Skip moves forward without
''' validation, and Cancel closes the form with the direction left at Cancelled. The caller reads
''' Direction after the form closes to decide which step comes next.
''' </summary>
Public Class WizLeave
  ''' <summary>
  ''' Set to True only for the span of WizLeave_Load, while the lists are filled and LoadData runs.
  ''' </summary>
  Private fgLoading As Boolean = False
  Public SaveData As EYUWizard.SaveWizLeaveDets
  Public ValidateData As EYUWizard.ValidateWizLeaveDets
  Public LoadData As EYUWizard.LoadWizLeaveDets
  Private _TCPTyp1 As New Lists.TCPTypeList
  Private _TCPTyp2 As New Lists.TCPTypeList
  Private _TCPTyp3 As New Lists.TCPTypeList
  ''' <summary>
  ''' The getter returns the Ref of the selected ListFld, or "" when nothing is selected. The setter
  ''' selects the first item whose Ref matches case-insensitively, so "abc" selects an item with Ref
  ''' "ABC". Every combo item must be a ListFld, or the CType fails. TCPTyp2 and TCPTyp3 work the
  ''' same way on their own combos.
  ''' </summary>
  Public Property TCPTyp1() As String
    Get
      Dim li As Lists.ListFld = cboTyp1.SelectedItem
      If li Is Nothing Then Return ""
      Return li.Ref
    End Get
    Set(ByVal Value As String)
      ' Clearing the selection first means a value with no matching item leaves the combo blank,
      ' so the previous choice is not kept.
      cboTyp1.SelectedIndex = -1
      For idx As Integer = 0 To (cboTyp1.Items.Count - 1)
        If StrComp(CType(cboTyp1.Items.Item(idx), Lists.ListFld).Ref, Value, CompareMethod.Text) = 0 Then
          cboTyp1.SelectedIndex = idx
          Exit For
        End If
      Next idx
    End Set
  End Property
  Public Property TCPTyp2() As String
    Get
      Dim li As Lists.ListFld = cboTyp2.SelectedItem
      If li Is Nothing Then Return ""
      Return li.Ref
    End Get
    Set(ByVal Value As String)
      cboTyp2.SelectedIndex = -1
      For idx As Integer = 0 To (cboTyp2.Items.Count - 1)
        If StrComp(CType(cboTyp2.Items.Item(idx), Lists.ListFld).Ref, Value, CompareMethod.Text) = 0 Then
          cboTyp2.SelectedIndex = idx
          Exit For
        End If
      Next idx
    End Set
  End Property
  Public Property TCPTyp3() As String
    Get
      Dim li As Lists.ListFld = cboTyp3.SelectedItem
      If li Is Nothing Then Return ""
      Return li.Ref
    End Get
    Set(ByVal Value As String)
      cboTyp3.SelectedIndex = -1
      For idx As Integer = 0 To (cboTyp3.Items.Count - 1)
        If StrComp(CType(cboTyp3.Items.Item(idx), Lists.ListFld).Ref, Value, CompareMethod.Text) = 0 Then
          cboTyp3.SelectedIndex = idx
          Exit For
        End If
      Next idx
    End Set
  End Property
  ''' <summary>
  ''' Starts as Cancelled, so closing through Cancel or the window's close box reports Cancelled to
  ''' the caller.
  ''' </summary>
  Private m_Direction As EYUWizard.NextStep = EYUWizard.NextStep.Cancelled
  Public ReadOnly Property Direction() As EYUWizard.NextStep
    Get
      Return m_Direction
    End Get
  End Property
  ''' <summary>
  ''' The combos must be filled before LoadData runs, so that any TCPTyp values it sets can find a
  ''' matching item.
  ''' </summary>
  Private Sub WizLeave_Load( ByVal sender As Object, ByVal e As System.EventArgs ) Handles MyBase.Load
    fgLoading = True
    Lists.InitList(cboTyp1, _TCPTyp1)
    Lists.InitList(cboTyp2, _TCPTyp2)
    Lists.InitList(cboTyp3, _TCPTyp3)
    Me.LoadData(Me)
    fgLoading = False
  End Sub
  Private Sub CancelBtn_Click( ByVal sender As System.Object, ByVal e As System.EventArgs ) Handles CancelBtn.Click
    Me.Close()
  End Sub
  Private Sub BackBtn_Click( ByVal sender As System.Object, ByVal e As System.EventArgs ) Handles BackBtn.Click
    ' When ValidateData is not assigned, this test is False and the button does nothing. A failed
    ' validation keeps the form open.
    If (ValidateData IsNot Nothing) AndAlso (ValidateData.Invoke(Me) = True) Then
      m_Direction = EYUWizard.NextStep.Back
      Me.Close()
    End If
  End Sub
  Private Sub NextBtn_Click( ByVal sender As System.Object, ByVal e As System.EventArgs ) Handles NextBtn.Click
    If (ValidateData IsNot Nothing) AndAlso (ValidateData.Invoke(Me) = True) Then
      m_Direction = EYUWizard.NextStep.Forward
      Me.Close()
    End If
  End Sub
  Private Sub LeavingDate_KeyPress( ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs ) Handles LeavingDate.KeyPress
    ' Keystrokes are filtered by WizValidateDate before they reach the box.
    WizardValidation.WizValidateDate(LeavingDate, e)
  End Sub
  Private Sub LeavingDate_Validating( ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs ) Handles LeavingDate.Validating
    ' An empty box is accepted as it is. Text that parses as a date is rewritten as dd/MM/yyyy,
    ' and anything else is cleared. Validation is never cancelled, so focus can always leave the
    ' box.
    If LeavingDate.Text = "" Then Return
    If IsDate(LeavingDate.Text) = True Then
      LeavingDate.Text = Format(CDate(LeavingDate.Text), "dd/MM/yyyy")
    Else
      LeavingDate.Text = ""
    End If
  End Sub
  Private Sub TCP1_KeyPress( ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs ) Handles TCP1.KeyPress
    WizardValidation.ValidateAmountTB(TCP1, e)
  End Sub
  Private Sub TCP1_Validating( ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs ) Handles TCP1.Validating
    If TCP1.Text = "" Then Return
    ' A numeric entry is rewritten through Converters.CFSDec. A non-numeric entry is cleared
    ' instead of blocking focus. The TCP2 and TCP3 handlers follow the same rule.
    If WizardValidation.IsNumber(TCP1.Text, True) Then
      TCP1.Text = Converters.CFSDec(TCP1.Text)
    Else
      TCP1.Text = ""
    End If
  End Sub
  Private Sub TCP2_KeyPress( ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs ) Handles TCP2.KeyPress
    WizardValidation.ValidateAmountTB(TCP2, e)
  End Sub
  Private Sub TCP2_Validating( ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs ) Handles TCP2.Validating
    If TCP2.Text = "" Then Return
    If WizardValidation.IsNumber(TCP2.Text, True) Then
      TCP2.Text = Converters.CFSDec(TCP2.Text)
    Else
      TCP2.Text = ""
    End If
  End Sub
  Private Sub TCP3_KeyPress( ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs ) Handles TCP3.KeyPress
    WizardValidation.ValidateAmountTB(TCP3, e)
  End Sub
  Private Sub TCP3_Validating( ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs ) Handles TCP3.Validating
    If TCP3.Text = "" Then Return
    If WizardValidation.IsNumber(TCP3.Text, True) Then
      TCP3.Text = Converters.CFSDec(TCP3.Text)
    Else
      TCP3.Text = ""
    End If
  End Sub
  ''' <summary>
  ''' Key presses on the two labels are sent to their matching boxes through FDBox. The amount
  ''' filter therefore always acts on a TextBox.
  ''' </summary>
  Private Sub FDText_KeyPress( ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs ) Handles FDTaxable.KeyPress, FDNonTaxable.KeyPress, lblFDTaxable.KeyPress, lblFDNonTaxable.KeyPress
    WizardValidation.ValidateAmountTB(FDBox(sender), e)
  End Sub
  ''' <summary>
  ''' The drawdown box an event is for: the box itself, or the box its label names.
  ''' </summary>
  Private Function FDBox( ByVal sender As Object ) As TextBox
    If sender Is lblFDTaxable Then Return FDTaxable
    If sender Is lblFDNonTaxable Then Return FDNonTaxable
    ' Any sender that is not one of the two labels is cast directly, so the handlers that use
    ' FDBox must be wired only to TextBoxes or to these labels.
    Return CType(sender, TextBox)
  End Function
  ''' <summary>
  ''' Shared by both drawdown boxes and their labels; the box is FDBox(sender).
  ''' </summary>
  Private Sub FDText_Validating( ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs ) Handles FDTaxable.Validating, FDNonTaxable.Validating, lblFDTaxable.Validating, lblFDNonTaxable.Validating
    ' Uses the same rule as the TCP boxes: empty text is kept, numeric text is normalised by
    ' CFSDec, and other text is cleared.
    Dim oTB As TextBox = FDBox(sender)
    If oTB.Text = "" Then Return
    If WizardValidation.IsNumber(oTB.Text, True) Then
      oTB.Text = Converters.CFSDec(oTB.Text)
    Else
      oTB.Text = ""
    End If
  End Sub

  Private Sub Label3_Click( ByVal sender As System.Object, ByVal e As System.EventArgs ) Handles Label3.Click

  End Sub

  Private Sub LeavingDate_TextChanged( ByVal sender As System.Object, ByVal e As System.EventArgs ) Handles LeavingDate.TextChanged

  End Sub

  Private Sub TCP1_TextChanged( ByVal sender As System.Object, ByVal e As System.EventArgs ) Handles TCP1.TextChanged

  End Sub

  Private Sub SkipBtn_Click( ByVal sender As System.Object, ByVal e As System.EventArgs ) Handles SkipBtn.Click
    ' Unlike Next, Skip does not call ValidateData, so the step can be passed even when its
    ' entries are incomplete.
    m_Direction = EYUWizard.NextStep.Forward
    Me.Close()
  End Sub

  Private Sub TCP3_TextChanged( ByVal sender As System.Object, ByVal e As System.EventArgs ) Handles TCP3.TextChanged

  End Sub

  Private Sub chkFPAR_CheckedChanged( ByVal sender As System.Object, ByVal e As System.EventArgs ) Handles chkFPAR.CheckedChanged

  End Sub
End Class
