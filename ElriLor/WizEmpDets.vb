''' <summary>
''' First step of the EYU wizard: the employee's (or pensioner's) name, birth date, gender, NINO,
''' works and passport numbers and address. The caller supplies LoadData, ValidateData and
''' SaveData, and reads Direction after the form closes to decide where to go next.
''' </summary>
Public Class WizEmpDets

    Public SaveData As EYUWizard.SaveWizEmpDets
    Public ValidateData As EYUWizard.ValidateWizEmpDets
    Public LoadData As EYUWizard.LoadWizEmpDets

    ''' <summary>
    ''' Stays Cancelled unless Back or Next sets it, so closing by Cancel or the title bar reports a
    ''' cancel.
    ''' </summary>
    Private m_Direction As EYUWizard.NextStep = EYUWizard.NextStep.Cancelled
    Public ReadOnly Property Direction() As EYUWizard.NextStep
        Get
            Return m_Direction
        End Get
    End Property

    ''' <summary>
    ''' "M" or "F" as the EYU holds it; "" while neither is chosen. Any other value clears both.
    ''' </summary>
    Public Property Gender() As String
        Get
            If optMale.Checked Then
                Return "M"
            ElseIf optFemale.Checked Then
                Return "F"
            End If
            Return ""
        End Get
        Set(ByVal Value As String)
            optMale.Checked = False
            optFemale.Checked = False
            Select Case UCase(Microsoft.VisualBasic.Left(Value, 1))
                Case "M"
                    optMale.Checked = True
                Case "F"
                    optFemale.Checked = True
            End Select
        End Set
    End Property

    Private Sub WizEmp1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' LoadData is invoked without a Nothing check, so it must be set before the form loads.
        LoadData(Me)
    End Sub

    Private Sub CancelBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelBtn.Click
        Me.Close()
    End Sub

    Private Sub BackBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BackBtn.Click
        ' With no validator set, Back does nothing and the form stays open.
        If ValidateData IsNot Nothing Then
            If ValidateData(Me) Then
                m_Direction = EYUWizard.NextStep.Back
                Me.Close()
            End If
        End If
    End Sub

    Private Sub NextBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NextBtn.Click
        ' Next closes only once ValidateData accepts the fields.
        If ValidateData IsNot Nothing Then
            If ValidateData(Me) Then
                m_Direction = EYUWizard.NextStep.Forward
                Me.Close()
            End If
        End If
    End Sub

    Private Sub Fore_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Fore1.KeyPress, Fore2.KeyPress
        WizardValidation.ValidateTB(CType(sender, TextBox), e, "FORE")
    End Sub

    Private Sub Init_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Init.KeyPress
        WizardValidation.ValidateTB(Init, e, "INIT")
    End Sub

    Private Sub Surname_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Surname.KeyPress
        WizardValidation.ValidateTB(Surname, e, "SUR")
    End Sub

    Private Sub NINO_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles NINO.KeyPress
        WizardValidation.ValidateNINOTB(NINO, e)
    End Sub

    Private Sub DOB_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles DOB.KeyPress
        WizardValidation.WizValidateDate(DOB, e)
    End Sub

    Private Sub DOB_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles DOB.Validating
        ' Text that is not a date is cleared without a message; a valid one is rewritten as dd/MM/yyyy.
        If DOB.Text <> "" Then
            If IsDate(DOB.Text) Then
                DOB.Text = Format(CDate(DOB.Text), "dd/MM/yyyy")
            Else
                DOB.Text = ""
            End If
        End If
    End Sub

End Class
