' Runs one wizard step that gathers four groups of amounts, each made of three text boxes, where
' the third box of a group is recalculated as the second minus the first. The caller must assign
' the LoadData, ValidateData and SaveData delegates before showing the form. The form then reports
' through Direction whether the user went back, went forward or cancelled. LoadData fills the
' controls while fgLoading is set, so the automatic recalculation stays off during loading.
' ValidateData must return True before Back or Next will close the form.
Imports VELROLIXXml.Structures
Public Class WizStat
    Public SaveData As EYUWizard.SaveWizStatDets
    Public ValidateData As EYUWizard.ValidateWizStatDets
    Public LoadData As EYUWizard.LoadWizStatDets


    ''' <summary>
    ''' True only while LoadData runs. CalcValues checks it so that boxes filled during loading keep
    ''' the values the loader gave them.
    ''' </summary>
    Dim fgLoading As Boolean = False

    ''' <summary>
    ''' Read by the caller after the form closes. Back and Next set it only after validation passes,
    ''' and Skip sets Forward with no validation.
    ''' </summary>
    Public ReadOnly Property Direction() As EYUWizard.NextStep
        Get
            Return m_Direction
        End Get
    End Property
    ''' <summary>
    ''' Starts as Cancelled, so closing through Cancel or the window frame reports Cancelled.
    ''' </summary>
    Dim m_Direction As EYUWizard.NextStep = EYUWizard.NextStep.Cancelled


    Private Sub WizStat_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        fgLoading = True

        ' Called with no Nothing check, so LoadData must be assigned before the form loads. The
        ' flag is cleared afterwards, which means TextChanged events raised by the loader do
        ' nothing.
        LoadData(Me)

        fgLoading = False

    End Sub


    ''' <summary>
    ''' Leaves m_Direction untouched, so the caller reads the default Cancelled.
    ''' </summary>
    Private Sub CancelBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelBtn.Click
        Me.Close()
    End Sub


    Private Sub BackBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BackBtn.Click
        ' When ValidateData is Nothing, neither Back nor Next can close the form. Only Cancel and
        ' Skip still work.
        If Not ValidateData Is Nothing Then
            If ValidateData(Me) Then
                m_Direction = EYUWizard.NextStep.Back
                Me.Close()
            End If
        End If
    End Sub

    Private Sub NextBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NextBtn.Click
        If Not ValidateData Is Nothing Then
            If ValidateData(Me) Then
                m_Direction = EYUWizard.NextStep.Forward
                Me.Close()
            End If
        End If
    End Sub


    ''' <summary>
    ''' Each amount box has a KeyPress handler that hands the key to ValidateAmountTB, which can
    ''' filter the keystroke through e.
    ''' </summary>
    Private Sub PSMP_KeyPress(sender As Object, e As KeyPressEventArgs) Handles PSMP.KeyPress
        ValidateAmountTB(PSMP, e)
    End Sub

    Private Sub PSMP_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles PSMP.Validating
        ' On leaving a box, non-empty text that IsNumber accepts is rewritten through CFSDec, and
        ' any other text is cleared. Rewriting the text raises TextChanged, so the group's
        ' difference is recalculated. The first and second boxes of each group pass False to
        ' IsNumber, while the third boxes pass True.
        If PSMP.Text <> "" Then
            If IsNumber(PSMP.Text, False) Then
                PSMP.Text = CFSDec(PSMP.Text)
            Else
                PSMP.Text = ""
            End If
        End If


    End Sub

    Private Sub POSPP_KeyPress(sender As Object, e As KeyPressEventArgs) Handles POSPP.KeyPress
        ValidateAmountTB(POSPP, e)
    End Sub

    Private Sub POSPP_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles POSPP.Validating
        If POSPP.Text <> "" Then
            If IsNumber(POSPP.Text, False) Then
                POSPP.Text = CFSDec(POSPP.Text)
            Else
                POSPP.Text = ""
            End If
        End If


    End Sub

    Private Sub PASPP_KeyPress(sender As Object, e As KeyPressEventArgs) Handles PASPP.KeyPress
        ValidateAmountTB(PASPP, e)
    End Sub

    Private Sub PASPP_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles PASPP.Validating
        If PASPP.Text <> "" Then
            If IsNumber(PASPP.Text, False) Then
                PASPP.Text = CFSDec(PASPP.Text)
            Else
                PASPP.Text = ""
            End If
        End If

    End Sub

    Private Sub PPSAP_KeyPress(sender As Object, e As KeyPressEventArgs) Handles PSAP.KeyPress
        ValidateAmountTB(PSAP, e)
    End Sub

    Private Sub PPSAP_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles PSAP.Validating
        If PSAP.Text <> "" Then
            If IsNumber(PSAP.Text, False) Then
                PSAP.Text = CFSDec(PSAP.Text)
            Else
                PSAP.Text = ""
            End If
        End If

    End Sub

    Private Sub CSMP_KeyPress(sender As Object, e As KeyPressEventArgs) Handles CSMP.KeyPress
        ValidateAmountTB(CSMP, e)
    End Sub

    Private Sub CSMP_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles CSMP.Validating
        If CSMP.Text <> "" Then
            If IsNumber(CSMP.Text, False) Then
                CSMP.Text = CFSDec(CSMP.Text)
            Else
                CSMP.Text = ""
            End If
        End If

    End Sub

    Private Sub COSPP_KeyPress(sender As Object, e As KeyPressEventArgs) Handles COSPP.KeyPress
        ValidateAmountTB(COSPP, e)
    End Sub

    Private Sub COSPP_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles COSPP.Validating
        If COSPP.Text <> "" Then
            If IsNumber(COSPP.Text, False) Then
                COSPP.Text = CFSDec(COSPP.Text)
            Else
                COSPP.Text = ""
            End If
        End If

    End Sub

    Private Sub CASPP_KeyPress(sender As Object, e As KeyPressEventArgs) Handles CASPP.KeyPress
        ValidateAmountTB(CASPP, e)
    End Sub

    Private Sub CASPP_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles CASPP.Validating
        If CASPP.Text <> "" Then
            If IsNumber(CASPP.Text, False) Then
                CASPP.Text = CFSDec(CASPP.Text)
            Else
                CASPP.Text = ""
            End If
        End If

    End Sub

    Private Sub CPSAP_KeyPress(sender As Object, e As KeyPressEventArgs) Handles CSAP.KeyPress
        ValidateAmountTB(CSAP, e)
    End Sub

    Private Sub CPSAP_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles CSAP.Validating
        If CSAP.Text <> "" Then
            If IsNumber(CSAP.Text, False) Then
                CSAP.Text = CFSDec(CSAP.Text)
            Else
                CSAP.Text = ""
            End If
        End If

    End Sub

    Private Sub ASMP_KeyPress(sender As Object, e As KeyPressEventArgs) Handles ASMP.KeyPress
        ValidateAmountTB(ASMP, e)
    End Sub

    Private Sub ASMP_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ASMP.Validating
        If ASMP.Text <> "" Then
            ' The result boxes pass True here, the same argument CalcValues uses.
            If IsNumber(ASMP.Text, True) Then
                ASMP.Text = CFSDec(ASMP.Text)
            Else
                ASMP.Text = ""
            End If
        End If

    End Sub

    Private Sub AOSPP_KeyPress(sender As Object, e As KeyPressEventArgs) Handles AOSPP.KeyPress
        ValidateAmountTB(AOSPP, e)
    End Sub

    Private Sub AOSPP_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles AOSPP.Validating
        If AOSPP.Text <> "" Then
            If IsNumber(AOSPP.Text, True) Then
                AOSPP.Text = CFSDec(AOSPP.Text)
            Else
                AOSPP.Text = ""
            End If
        End If

    End Sub

    Private Sub AASPP_KeyPress(sender As Object, e As KeyPressEventArgs) Handles AASPP.KeyPress
        ValidateAmountTB(AASPP, e)
    End Sub

    Private Sub AASPP_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles AASPP.Validating
        If AASPP.Text <> "" Then
            If IsNumber(AASPP.Text, True) Then
                AASPP.Text = CFSDec(AASPP.Text)
            Else
                AASPP.Text = ""
            End If
        End If

    End Sub

    Private Sub APSAP_KeyPress(sender As Object, e As KeyPressEventArgs) Handles ASAP.KeyPress
        ValidateAmountTB(ASAP, e)
    End Sub

    Private Sub APSAP_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ASAP.Validating
        If ASAP.Text <> "" Then
            If IsNumber(ASAP.Text, True) Then
                ASAP.Text = CFSDec(ASAP.Text)
            Else
                ASAP.Text = ""
            End If
        End If

    End Sub

    ''' <summary>
    ''' Works out AV as CV minus PV, but only after loading and only when IsNumber accepts both
    ''' inputs. For example, PV "100" and CV "150" give AV = FormatC(50). When either input is
    ''' rejected, AV keeps its previous text. VB's And does not short-circuit, so both IsNumber
    ''' calls run even while loading.
    ''' </summary>
    Private Sub CalcValues(PV As TextBox, CV As TextBox, AV As TextBox)

        If fgLoading = False And IsNumber(PV.Text, True) And IsNumber(CV.Text, True) Then
            AV.Text = FormatC(CDecS(CV.Text) - CDecS(PV.Text))
        End If

    End Sub

    ''' <summary>
    ''' Each handler listens to both input boxes of its group, so editing either one refreshes the
    ''' result box. Any text the user typed into that result box is then overwritten.
    ''' </summary>
    Private Sub SMP_TextChanged(sender As Object, e As EventArgs) Handles PSMP.TextChanged, CSMP.TextChanged
        CalcValues(PSMP, CSMP, ASMP)
    End Sub

    Private Sub OSPP_TextChanged(sender As System.Object, e As System.EventArgs) Handles POSPP.TextChanged, COSPP.TextChanged
        CalcValues(POSPP, COSPP, AOSPP)
    End Sub

    Private Sub ASPP_TextChanged(sender As Object, e As EventArgs) Handles PASPP.TextChanged, CASPP.TextChanged
        CalcValues(PASPP, CASPP, AASPP)
    End Sub

    Private Sub PSAP_TextChanged(sender As Object, e As EventArgs) Handles PSAP.TextChanged, CSAP.TextChanged
        CalcValues(PSAP, CSAP, ASAP)
    End Sub

    ''' <summary>
    ''' Moves forward without calling ValidateData, so any invalid or empty entries are left as they
    ''' are.
    ''' </summary>
    Private Sub SkipBtn_Click(sender As Object, e As EventArgs) Handles SkipBtn.Click
        m_Direction = EYUWizard.NextStep.Forward
        Me.Close()
    End Sub
End Class
