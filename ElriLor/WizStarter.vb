''' <summary>
''' A wizard step form that records how an employee starts: a starter type picked from four option
''' buttons, plus follow-up answers shown only for that type. The caller assigns the LoadData and
''' ValidateData delegates. LoadData fills the form through its properties when the form loads, and
''' ValidateData must pass before Back or Next closes the form. Direction then tells the caller
''' which way to move. The getters return a value only when the starter type that owns it is
''' selected, and an empty string otherwise. SetVis shows the matching groups and resizes the
''' details group, the buttons and the form using margins measured at load.
''' </summary>
Public Class WizStarter

    Public SaveData As EYUWizard.SaveWizStarterDets
    ''' <summary>
    ''' Optional: when it is Nothing, Back and Next do nothing and the form stays open.
    ''' </summary>
    Public ValidateData As EYUWizard.ValidateWizStarterDets
    ''' <summary>
    ''' Called unconditionally in the Load handler, so it must be assigned before the form is shown.
    ''' </summary>
    Public LoadData As EYUWizard.LoadWizStarterDets

    Private fgLoading As Boolean = False
    ''' <summary>
    ''' These three margins are measured once from the designer layout in the Load handler, and
    ''' SetVis reuses them so the spacing stays the same after groups are resized.
    ''' </summary>
    Private OffSet As Integer
    Private offsetG As Integer
    Private offSetC As Integer

    ''' <summary>
    ''' Starts as Cancelled, so closing through Cancel or the window's close box reports Cancelled;
    ''' only Back, Next and Skip change it.
    ''' </summary>
    Private m_Direction As EYUWizard.NextStep = EYUWizard.NextStep.Cancelled
    ''' <summary>
    ''' SetVis shows gbPGLD and sizes the group around it only when this is 2020 or more, so it
    ''' should be set before StarterTyp is assigned, since that setter calls SetVis.
    ''' </summary>
    Public UseTaxYearEnd As Integer
    ''' <summary>
    ''' Maps the checked option to a code and back; IPD controls whether the pension option counts.
    ''' The setter ignores case, so setting "nwemp" checks optNew and SetVis then shows gbSD and
    ''' gbSLD; any value it does not recognise, including "", selects optEE.
    ''' </summary>
    Default Public Property StarterTyp(ByVal IPD As Boolean) As String
        Get
            If optEE.Checked Then
                Return "EXSTEMP"
            ElseIf optNew.Checked Then
                Return "NWEMP"
            ElseIf optSecNew.Checked Then
                Return "SECNW"
            ElseIf optNewPen.Checked Then
                If IPD Then
                    Return "NWPEN"
                Else
                    'No starting positions for pensioners on TFL
                    Return ""
                End If
            End If
            ' Reached when none of the four options is checked.
            Return ""
        End Get
        Set(ByVal Value As String)
            Select Case UCase(Value)
                Case "NWPEN"
                    ' With IPD False the value is ignored, so the previously checked option stays
                    ' and only SetVis runs.
                    If IPD Then optNewPen.Checked = True
                Case "SECNW"
                    optSecNew.Checked = True
                Case "NWEMP"
                    optNew.Checked = True
                Case Else
                    optEE.Checked = True
            End Select
            SetVis()
        End Set
    End Property

    ''' <summary>
    ''' A letter is reported only for optNew. The setter clears all three buttons first, so a value
    ''' other than A, B or C leaves none selected and the getter returns "".
    ''' </summary>
    Public Property StarterDec() As String
        Get
            If optNew.Checked Then
                If optSDA.Checked Then
                    Return "A"
                ElseIf optSDB.Checked Then
                    Return "B"
                ElseIf optSDC.Checked Then
                    Return "C"
                Else
                    Return ""
                End If
            Else
                Return ""
            End If
        End Get
        Set(ByVal Value As String)
            optSDA.Checked = False
            optSDB.Checked = False
            optSDC.Checked = False
            Select Case UCase(Value)
                Case "A"
                    optSDA.Checked = True
                Case "B"
                    optSDB.Checked = True
                Case "C"
                    optSDC.Checked = True
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Gives "yes" or "no" only when optSecNew is checked and one of the pair is chosen; EPM6, SL
    ''' and PGL follow the same pattern for their own starter type.
    ''' </summary>
    Public Property EEACommCit() As String
        Get
            Dim ReturnEEACommCit As String = ""
            If optSecNew.Checked Then
                If optEEACommCitY.Checked Then
                    ReturnEEACommCit = "yes"
                ElseIf optEEACommCitN.Checked Then
                    ReturnEEACommCit = "no"
                End If
            End If
            Return ReturnEEACommCit
        End Get
        Set(ByVal Value As String)
            ' Both buttons are cleared first, so an empty value leaves the question unanswered,
            ' while a non-empty value checks exactly one button according to Converters.SToB.
            optEEACommCitY.Checked = False
            optEEACommCitN.Checked = False
            If Value <> "" Then
                optEEACommCitN.Checked = Not Converters.SToB(Value)
                optEEACommCitY.Checked = Converters.SToB(Value)
            End If
        End Set
    End Property

    Public Property EPM6() As String
        Get
            Dim ReturnEPM6 As String = ""
            If optSecNew.Checked Then
                If optEPM6Y.Checked Then
                    ReturnEPM6 = "yes"
                ElseIf optEPM6N.Checked Then
                    ReturnEPM6 = "no"
                End If
            End If
            Return ReturnEPM6
        End Get
        Set(ByVal Value As String)
            optEPM6Y.Checked = False
            optEPM6N.Checked = False
            If Value <> "" Then
                optEPM6N.Checked = Not Converters.SToB(Value)
                optEPM6Y.Checked = Converters.SToB(Value)
            End If
        End Set
    End Property

    Public Property SL() As String
        Get
            Dim ReturnSL As String = ""
            If optNew.Checked Then
                If optSLDYes.Checked Then
                    ReturnSL = "yes"
                ElseIf optSLDNo.Checked Then
                    ReturnSL = "no"
                End If
            End If
            Return ReturnSL
        End Get
        Set(ByVal Value As String)
            optSLDYes.Checked = False
            optSLDNo.Checked = False
            If Value <> "" Then
                optSLDNo.Checked = Not Converters.SToB(Value)
                optSLDYes.Checked = Converters.SToB(Value)
            End If
        End Set
    End Property

    Public Property PGL() As String
        Get
            Dim ReturnPGL As String = ""
            If optNew.Checked Then
                If optPGLDYes.Checked Then
                    ReturnPGL = "yes"
                ElseIf optPGLDNo.Checked Then
                    ReturnPGL = "no"
                End If
            End If
            Return ReturnPGL
        End Get
        Set(ByVal Value As String)
            optPGLDYes.Checked = False
            optPGLDNo.Checked = False
            If Value <> "" Then
                optPGLDNo.Checked = Not Converters.SToB(Value)
                optPGLDYes.Checked = Converters.SToB(Value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Unlike the paired questions, an unchecked box gives "no" rather than "". The setter passes
    ''' the value straight to SToB with no empty-string check; Sec183DayLess and SecInOut behave the
    ''' same way.
    ''' </summary>
    Public Property Sec183DayOrMore() As String
        Get
            Dim retSec183DayOrMore As String = ""
            If optSecNew.Checked Then
                If opt183More.Checked Then
                    retSec183DayOrMore = "yes"
                Else
                    retSec183DayOrMore = "no"
                End If
            End If
            Return retSec183DayOrMore
        End Get
        Set(ByVal Value As String)
            opt183More.Checked = Converters.SToB(Value)
        End Set
    End Property

    Public Property Sec183DayLess() As String
        Get
            Dim retSec183DayLess As String = ""
            If optSecNew.Checked Then
                If opt183Less.Checked Then
                    retSec183DayLess = "yes"
                Else
                    retSec183DayLess = "no"
                End If
            End If
            Return retSec183DayLess
        End Get
        Set(ByVal Value As String)
            opt183Less.Checked = Converters.SToB(Value)
        End Set
    End Property

    Public Property SecInOut() As String
        Get
            Dim retSecInOut As String = ""
            If optSecNew.Checked Then
                If optInOut.Checked Then
                    retSecInOut = "yes"
                Else
                    retSecInOut = "no"
                End If
            End If
            Return retSecInOut
        End Get
        Set(ByVal Value As String)
            optInOut.Checked = Converters.SToB(Value)
        End Set
    End Property

    ''' <summary>
    ''' The date is reported for every type except optEE and is converted with toDBDt; the setter
    ''' formats it regardless of which type is selected.
    ''' </summary>
    Public Property StartDateTxt() As String
        Get
            If optNew.Checked Or optNewPen.Checked Or optSecNew.Checked Then
                Return Converters.toDBDt(StartDate.Text)
            Else
                Return ""
            End If
        End Get
        Set(ByVal Value As String)
            StartDate.Text = Converters.FormatD(Value)
        End Set
    End Property

    ''' <summary>
    ''' Read back through FormatC2 but written through FormatC, and reported only for a new
    ''' pensioner.
    ''' </summary>
    Public Property OccPenAmt() As String
        Get
            If optNewPen.Checked Then
                Return Converters.FormatC2(OccPen.Text)
            Else
                Return ""
            End If
        End Get
        Set(ByVal Value As String)
            OccPen.Text = Converters.FormatC(Value)
        End Set
    End Property

    Public Property IsBereaved() As String
        Get
            If optNewPen.Checked Then
                If chkBereaved.Checked Then
                    Return "yes"
                Else
                    Return "no"
                End If
            Else
                Return ""
            End If
        End Get
        Set(ByVal Value As String)
            chkBereaved.Checked = Converters.SToB(Value)
        End Set
    End Property

    ''' <summary>
    ''' Read by the caller after the form closes to decide the next wizard step.
    ''' </summary>
    Public ReadOnly Property Direction() As EYUWizard.NextStep
        Get
            Return m_Direction
        End Get
    End Property

    ''' <summary>
    ''' The margins are taken before LoadData runs, because LoadData may set StarterTyp, which calls
    ''' SetVis and moves the controls. For example, a form height of 400 with CancelBtn.Top 350 and
    ''' height 25 gives OffSet 25.
    ''' </summary>
    Private Sub WizStarter_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        OffSet = Me.Height - CancelBtn.Top - CancelBtn.Height  'distance from bottom of cancel button to bottom of form
        offsetG = gbNewDets.Height - gbSec.Height - gbSec.Top ' distace from bottom of groupbox to bottom of lowest box in group
        offSetC = CancelBtn.Top - gbNewDets.Top - gbNewDets.Height ' distance between the bottom of the newdets box and the top of the cancel button
        fgLoading = True
        LoadData(Me)
        fgLoading = False
    End Sub

    ''' <summary>
    ''' Closes without touching m_Direction, so Direction stays Cancelled.
    ''' </summary>
    Private Sub CancelBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelBtn.Click
        Close()
    End Sub

    ''' <summary>
    ''' If validation fails the form stays open and Direction is unchanged; Next works the same way.
    ''' </summary>
    Private Sub BackBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BackBtn.Click
        If Not ValidateData Is Nothing Then
            If ValidateData(Me) Then
                m_Direction = EYUWizard.NextStep.Back
                Close()
            End If
        End If
    End Sub

    Private Sub NextBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NextBtn.Click
        If Not ValidateData Is Nothing Then
            If ValidateData(Me) Then
                m_Direction = EYUWizard.NextStep.Forward
                Close()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows the groups for the checked starter type, then shrinks or grows gbNewDets to fit the
    ''' lowest visible child. The buttons and the form follow that size. With optEE checked no
    ''' branch runs, so gbNewDets keeps its last size while hidden and the buttons are still placed
    ''' below it.
    ''' </summary>
    Public Sub SetVis()
        gbNewDets.Visible = optNew.Checked Or optNewPen.Checked Or optSecNew.Checked
        gbSD.Visible = optNew.Checked
        gbSLD.Visible = optNew.Checked
        gbPGLD.Visible = optNew.Checked And (UseTaxYearEnd >= 2020)
        gbEEACommCit.Visible = optSecNew.Checked
        gbEPM6.Visible = optSecNew.Checked
        gbSec.Visible = optSecNew.Checked
        gbOccPen.Visible = optNewPen.Checked
        ' the groubox must have a height which incudes the full height of the lowest box in the group
        If optNew.Checked Then
            ' Leaves the child's left margin on both sides plus one pixel; for example, gbSD.Left
            ' 10 and Width 300 give a width of 321.
            Dim ngbWidth As Integer = 2 * gbSD.Left + gbSD.Width + 1
            Dim ngbHeight As Integer = gbSLD.Top + gbSLD.Height + offsetG
            ' When the year allows gbPGLD, it becomes the bottom reference instead of gbSLD.
            If UseTaxYearEnd >= 2020 Then ngbHeight = gbPGLD.Top + gbPGLD.Height + offsetG
            gbNewDets.Size = New Size(ngbWidth, ngbHeight)
        ElseIf optSecNew.Checked Then
            Dim ngbWidth As Integer = 2 * gbSec.Left + gbSec.Width + 1
            Dim ngbHeight As Integer = gbSec.Top + gbSec.Height + offsetG
            gbNewDets.Size = New Size(ngbWidth, ngbHeight)
        ElseIf optNewPen.Checked Then
            Dim ngbWidth As Integer = 2 * gbOccPen.Left + gbOccPen.Width + 1
            Dim ngbHeight As Integer = gbOccPen.Top + gbOccPen.Height + offsetG
            gbNewDets.Size = New Size(ngbWidth, ngbHeight)
        End If
        'Set up the buttons
        CancelBtn.Top = gbNewDets.Top + gbNewDets.Height + offSetC
        NextBtn.Top = CancelBtn.Top
        BackBtn.Top = CancelBtn.Top
        SkipBtn.Top = CancelBtn.Top
        Me.Height = CancelBtn.Top + CancelBtn.Height + OffSet
    End Sub

    ''' <summary>
    ''' CheckedChanged fires on both the button losing its check and the one gaining it. AndAlso
    ''' binds tighter than OrElse, so SetVis runs once per switch for the newly checked button, or
    ''' when all four are clear so that every group hides.
    ''' </summary>
    Private Sub optST_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optEE.CheckedChanged, optNew.CheckedChanged, optSecNew.CheckedChanged, optNewPen.CheckedChanged
        '09/11/2020 Number of checks reduced to avoid multiple calls to setvis
        If CType(sender, RadioButton).Checked OrElse Not optEE.Checked AndAlso Not optNew.Checked AndAlso Not optSecNew.Checked AndAlso Not optNewPen.Checked Then
            SetVis()
        End If
    End Sub

    Private Sub StartDate_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles StartDate.KeyPress
        WizardValidation.WizValidateDate(StartDate, e)
    End Sub

    ''' <summary>
    ''' A parsable entry is rewritten as dd/MM/yyyy and anything else is cleared; e is never
    ''' cancelled, so focus always moves on.
    ''' </summary>
    Private Sub StartDate_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles StartDate.Validating
        If StartDate.Text <> "" Then
            If IsDate(StartDate.Text) Then
                StartDate.Text = Format(CDate(StartDate.Text), "dd/MM/yyyy")
            Else
                StartDate.Text = ""
            End If
        End If
    End Sub

    Private Sub OccPen_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles OccPen.KeyPress
        WizardValidation.ValidateAmountTB(OccPen, e)
    End Sub

    ''' <summary>
    ''' A numeric entry is normalised through CFSDec and anything else is cleared, without
    ''' cancelling the focus change.
    ''' </summary>
    Private Sub OccPen_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles OccPen.Validating
        If OccPen.Text <> "" Then
            If WizardValidation.IsNumber(OccPen.Text, False) Then
                OccPen.Text = Converters.CFSDec(OccPen.Text)
            Else
                OccPen.Text = ""
            End If
        End If
    End Sub

    ''' <summary>
    ''' Moves forward without calling ValidateData, so this step's answers are not validated.
    ''' </summary>
    Private Sub SkipBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SkipBtn.Click
        m_Direction = EYUWizard.NextStep.Forward
        Close()
    End Sub

End Class
