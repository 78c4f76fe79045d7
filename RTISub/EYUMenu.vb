' Shows a chosen tax year and forwards each EYU action (new, open, validate, submit, view receipt)
' to the shared Refs object, stamping it with that year first. The year is held only by the cboTY
' combo and is read and written through the private PTY property, so every action uses whatever is
' selected at click time. LoadList must run first to fill the combo and pick a year, and Refs must
' be assigned by the caller because this class never sets it. The data-entry button drives a
' wizard kept in Properties and stores any receipt path it returns for ViewEYURec.
Imports HMRC.GovTalk
Imports HMRC.Rti
Imports AlveNia
Imports System.ComponentModel

Public Class EYUMenu

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Every button handler dereferences this without a Nothing check.
    ''' </summary>
    Public Refs As RefsCol
#Region "Properties"

    Private _Years As New Lists.TaxYearsList

    Public ReadOnly Property TaxYr() As String
        Get
            ' Returns the selected item's Ref as text, or "0" when nothing is selected.
            Return PTY
        End Get
    End Property

#End Region

#Region "Form Load"
    Public Sub LoadList(ByVal Ref As String)
        InitList(cboTY, _Years)
        ' Default year is the calendar year of the most recent 19 April strictly before today: in
        ' March or on 19 April itself it is last year, and from 20 April it is this year.
        Dim d As Date = Now.Date
        Dim tyend As Date = New Date(d.Year, 4, 19)
        If tyend >= d Then
            tyend = tyend.AddYears(-1)
        End If
        If Ref = "" Then
            PTY = tyend.Year
        Else
            ' If the converted Ref matches no item, the PTY setter leaves SelectedIndex at -1, and
            ' the default year is used instead.
            PTY = CDecI(Ref)
            If cboTY.SelectedIndex = -1 Then
                PTY = tyend.Year
            End If
        End If
    End Sub

    ''' <summary>
    ''' The getter yields the selected item's Ref, or 0 with no selection. The setter matches either
    ''' Ref or AltRef.
    ''' </summary>
    Private Property PTY() As Integer
        Get
            Dim TY As Integer = 0
            Dim flditm As ListFld = cboTY.SelectedItem
            If flditm IsNot Nothing Then TY = flditm.Ref
            Return TY
        End Get
        Set(ByVal value As Integer)

            ' Clearing first means an unmatched year leaves nothing selected rather than keeping
            ' the previous choice.
            cboTY.SelectedIndex = -1
            'Need to manually position the combo or else the selected index is lost when the comboobx is disabled
            For i = 0 To cboTY.Items.Count - 1
                Dim flditm As ListFld = cboTY.Items(i)
                If flditm.Ref = value Or flditm.AltRef = value Then
                    cboTY.SelectedIndex = i
                    Exit For
                End If
            Next
            DataEntryBtn.Enabled = (value >= 2015)
        End Set
    End Property

    Private Sub EYUNewDocBtn_Click(sender As System.Object, e As System.EventArgs) Handles EYUNewDocBtn.Click
        NewEYUDoc()
    End Sub

    Private Sub EYUExsDocBtn_Click(sender As System.Object, e As System.EventArgs) Handles EYUExsDocBtn.Click
        ExistEYUDoc()
    End Sub

    Private Sub EYUValidateBtn_Click(sender As System.Object, e As System.EventArgs) Handles EYUValidateBtn.Click
        ValidEYU()
    End Sub

    Private Sub EYUSubmitBtn_Click(sender As System.Object, e As System.EventArgs) Handles EYUSubmitBtn.Click
        SubmitEYU()
    End Sub

    Private Sub EYUPrtReceiptBtn_Click(sender As System.Object, e As System.EventArgs) Handles EYUPrtReceiptBtn.Click
        ViewEYURec()
    End Sub

    Private Sub NewEYUDoc()
        Dim Folder As String = "EYU"

        ' Nothing is created unless the folder check returns True.
        If ValidateFolder(Folder, "New Document") = True Then

            Me.Cursor = Cursors.WaitCursor
            ' Year and type must be set before NewDoc.
            Refs.UseTaxYearEnd = PTY
            Refs.Typ = "EYU"
            Refs.NewDoc()
            Me.Cursor = Cursors.Default
        End If
    End Sub

    Private Sub ExistEYUDoc()

        Refs.UseTaxYearEnd = PTY
        Refs.Typ = "EYU"

        mainMenu.EYUCDGOpen.AddExtension = True
        mainMenu.EYUCDGOpen.CheckFileExists = True
        mainMenu.EYUCDGOpen.Multiselect = False
        mainMenu.EYUCDGOpen.DefaultExt = My.Application.DefExt
        ' PRO builds get their own filter list and starting filter. Others always start on the
        ' first filter.
        If AppTypeRef = "PRO" Then
            mainMenu.EYUCDGOpen.Filter = My.Application.FilterText(True)
            mainMenu.EYUCDGOpen.FilterIndex = My.Application.FilterIndex(True)
        Else
            mainMenu.EYUCDGOpen.Filter = My.Application.FilterText(False)
            mainMenu.EYUCDGOpen.FilterIndex = 1
        End If

        If mainMenu.EYUCDGOpen.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            Dim FileN As String = mainMenu.EYUCDGOpen.FileName

            Me.Cursor = Cursors.WaitCursor

            ' The extension picks the loader, compared case-insensitively. Any other extension,
            ' including the default one, goes to OpenDoc.
            If mainMenu.EYUCDGOpen.FileName.EndsWith(".xml", StringComparison.OrdinalIgnoreCase) = True Then
                Refs.OpenXMLDoc(FileN)
            ElseIf mainMenu.EYUCDGOpen.FileName.EndsWith(".csv", StringComparison.OrdinalIgnoreCase) = True Then
                Refs.OpenCSVDoc(FileN)
            Else
                Refs.OpenDoc(FileN)
            End If

            Me.Cursor = Cursors.Default
        End If
    End Sub

    ''' <summary>
    ''' Stops a second validation from starting while one is running, for example if Validate lets
    ''' click events be processed.
    ''' </summary>
    Dim IsValidating As Boolean = False

    Private Sub ValidEYU()

        If IsValidating = False Then
            IsValidating = True
            Try
            Refs.UseTaxYearEnd = PTY
            Refs.Validate(Me.ProgressBar1, Me.Label1)
            ' Progress reset is skipped if Validate throws, but the Finally still clears the flag
            ' so validation can be retried.
            Me.Label1.Text = ""
            Me.ProgressBar1.Value = ProgressBar1.Minimum
            Finally
                IsValidating = False
            End Try
        End If
    End Sub

    Private Sub SubmitEYU()

        ' Submits only when CheckTest returns True.
        If CheckTest() Then
            Refs.SubmitData(ProgressBar1, Nothing, Nothing, True)
        End If
    End Sub

    ''' <summary>
    ''' Empty until the wizard returns a receipt file or a caller sets it. ViewEYURec passes it as
    ''' is.
    ''' </summary>
    Public DataEntryRecPth As String
    Private Sub ViewEYURec()

        Refs.ViewRec(DataEntryRecPth, False)
    End Sub

#End Region

    Private Sub EYUMenu_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub DataEntryBtn_Click(sender As System.Object, e As System.EventArgs) Handles DataEntryBtn.Click
        ' The wizard is created once and reused. Every property below is reassigned on each click,
        ' so a changed year or setting reaches an existing wizard.
        If Properties.EYUWizard Is Nothing Then Properties.EYUWizard = New ElriLor.EYUWizard(Properties.AppDataPath)
        Properties.EYUWizard.CDGOpen = mainMenu.EYUCDGOpen
        Properties.EYUWizard.MoveEYU = AddressOf MoveXSL.MoveEYU
        Properties.EYUWizard.SubmitStatistics = AddressOf SubStats.SubmitStatistics
        Properties.EYUWizard.MoveReceipt = AddressOf MoveXSL.MoveReceipt
        Properties.EYUWizard.NextFileName = AddressOf Properties.NextFileName
        Properties.EYUWizard.LoadPRData = AddressOf PayrollsData.LoadPRData

        Properties.EYUWizard.UseTaxYearEnd = PTY
        Properties.EYUWizard.ReqPwd = My.Application.AdvSetting.ReqSenderPassword
        Properties.EYUWizard.ReqSndrID = My.Application.AdvSetting.ReqSenderID
        Properties.EYUWizard.DCon = My.Application.DataCon
        Properties.EYUWizard.ValidateFolder = AddressOf ValidateFolder
        Properties.EYUWizard.ValidSenderDetails = AddressOf ValidSenderDetails
        Properties.EYUWizard.fAppDataPath = Properties.AppDataPath
        Properties.EYUWizard.fAPP_REF = APP_REF
        Properties.EYUWizard.fIsVista = Properties.IsVista
        Properties.EYUWizard.fSubTyp = Properties.SubTyp
        Properties.EYUWizard.fEYUFolder = Properties.EYUFolder
        Properties.EYUWizard.fPRODNM = Properties.PRODNM
        Properties.EYUWizard.fPRODVER = Properties.PRODVER
        Properties.EYUWizard.fSetYearFlag = False
        Properties.EYUWizard.fCurrentTaxYearStartDate = CurrentTaxYearStartDate

        ' Keeps the previous receipt path when the wizard fails or produces no receipt file.
        If Properties.EYUWizard.StartWizard() Then
            'use eyu in eyu folder by default - but load newly created eyu if exists
            If Properties.EYUWizard.RecFile <> "" Then
                DataEntryRecPth = Properties.EYUWizard.RecFile
            End If
        End If

    End Sub

    Private Sub cboTY_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cboTY.SelectedIndexChanged
        Dim bEnabled As Boolean = False
        Dim flditm As ListFld = cboTY.SelectedItem
        If flditm IsNot Nothing Then
            ' Enables data entry only for items whose AltRef is 2015 or later. With nothing
            ' selected the button is disabled.
            If flditm.AltRef >= 2015 Then bEnabled = True
        End If

        DataEntryBtn.Enabled = bEnabled
    End Sub
End Class
