''' <summary>
''' A wizard page where partner details are entered. Its load and validation behaviour comes from
''' delegates the caller assigns before showing it, and on closing it records which way the wizard
''' should move. Load runs LoadData with a loading flag raised. Back and Next close the form only
''' when ValidateData accepts it, Skip moves forward without validating, and Cancel leaves the
''' direction at Cancelled. Key presses in the name and NINO boxes are filtered through
''' WizardValidation.
''' </summary>
Public Class WizPtnr

    Public SaveData As EYUWizard.SaveWizPtnrDets
    Public ValidateData As EYUWizard.ValidateWizPtnrDets
    Public LoadData As EYUWizard.LoadWizPtnrDets
    Dim fgLoading As Boolean = False
    ''' <summary>
    ''' Starts as Cancelled, so closing through Cancel or the window's own close button reports
    ''' cancellation to the caller.
    ''' </summary>
    Private m_Direction As EYUWizard.NextStep = EYUWizard.NextStep.Cancelled
    Public ReadOnly Property Direction() As EYUWizard.NextStep
        Get
            Return m_Direction
        End Get
    End Property
    Private Sub WizPtnr_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        fgLoading = True
        ' LoadData is called without a Nothing check, so it must be assigned before the form is
        ' shown.
        LoadData(Me)
        fgLoading = False
    End Sub
    Private Sub CancelBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelBtn.Click
        Me.Close()
    End Sub
    Private Sub BackBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BackBtn.Click
        ' If ValidateData is Nothing, Back does nothing and the form stays open. Next behaves the
        ' same way.
        If ValidateData IsNot Nothing Then
            If ValidateData(Me) Then
                m_Direction = EYUWizard.NextStep.Back
                Me.Close()
            End If
        End If
    End Sub
    Private Sub NextBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NextBtn.Click
        If ValidateData IsNot Nothing Then
            If ValidateData(Me) Then
                m_Direction = EYUWizard.NextStep.Forward
                Me.Close()
            End If
        End If
    End Sub
    Private Sub PtnrFore1_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles PtnrFore1.KeyPress
        ' The tag string selects which character rules ValidateTB applies to this box.
        WizardValidation.ValidateTB(PtnrFore1, e, "FORE")
    End Sub
    Private Sub PtnrFore2_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles PtnrFore2.KeyPress
        WizardValidation.ValidateTB(PtnrFore2, e, "FORE")
    End Sub
    Private Sub PtnrInit_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles PtnrInit.KeyPress
        WizardValidation.ValidateTB(PtnrInit, e, "INIT")
    End Sub
    Private Sub PtnrSur_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles PtnrSur.KeyPress
        WizardValidation.ValidateTB(PtnrSur, e, "SUR")
    End Sub
    Private Sub PtnrNINO_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles PtnrNINO.KeyPress
        WizardValidation.ValidateNINOTB(PtnrNINO, e)
    End Sub
    Private Sub SkipBtn_Click(sender As System.Object, e As System.EventArgs) Handles SkipBtn.Click
        ' Skip moves forward without calling ValidateData, so unvalidated field contents can pass
        ' on.
        m_Direction = EYUWizard.NextStep.Forward
        Me.Close()
    End Sub
End Class
