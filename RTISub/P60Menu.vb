' Menu for P60 documents that is driven by a tax-year combo. On load, the list of years is filled
' and a year is chosen from today's date. Each button sets Refs.Typ to "P60" and
' Refs.UseTaxYearEnd from the selected year, then asks Refs to create, open or print documents.
' Refs must be assigned before any button is used.
#Region "Imports"
Imports HSDRTIPrinting
Imports ElriLor
Imports VB = Microsoft.VisualBasic
Imports VELROLIXLicense

#End Region


Public Class P60Menu
    Dim _Years As New Lists.TaxYearsList(True, True)
    Public Refs As RefsCol

    Sub New()
        InitializeComponent()
    End Sub

    ReadOnly Property TaxYr() As String
        Get
            ' Gives the selected year's Ref as text, or "0" when nothing is selected.
            Return PTY
        End Get
    End Property

    Sub LoadList()
        Lists.InitList(Me.cboTY, _Years)


        'pre-select appropriate year normally current or next
        Dim dt As Date = Now.Date
        Dim dtTaxYearEnd As Date
        ' The tax year ends on 5 April. After that date, the year ending next April is
        ' chosen, e.g. 10 May 2024 gives 2025 and 3 March 2024 gives 2024.
        dtTaxYearEnd = New Date(dt.Year, 4, 5)

        ' Now.Date has no time part, so on 5 April itself the dates are equal and that year's end
        ' is kept.
        If dtTaxYearEnd < dt Then
            dtTaxYearEnd = dtTaxYearEnd.AddYears(1)
        End If

        ' Limits the preselection to the 2016–2026 range, so a date in 2030 still selects 2026.
        Select Case dtTaxYearEnd.Year
            Case Is <= 2016
                PTY = 2016
            Case Is >= 2026
                PTY = 2026
            Case Else
                PTY = dtTaxYearEnd.Year
        End Select

    End Sub

    Private Property PTY() As Integer
        Get
            ' Stays 0 when no item is selected, so callers then pass 0 as the tax year end.
            Dim Ref As Integer = 0
            Dim Itm As Lists.ListFld = Me.cboTY.SelectedItem
            If Itm IsNot Nothing Then
                Ref = Itm.Ref
            End If
            Return Ref
        End Get
        Set(ByVal Value As Integer)
            Dim i As Integer
            ' Cleared first, so a value with no matching item leaves the combo with nothing
            ' selected.
            Me.cboTY.SelectedIndex = -1
            For i = 0 To Me.cboTY.Items.Count - 1
                Dim Itm As Lists.ListFld = Me.cboTY.Items.Item(i)
                ' Either reference can match, and the first item that matches wins.
                If Itm.Ref = Value Or Itm.AltRef = Value Then
                    Me.cboTY.SelectedIndex = i
                    Exit For
                End If
            Next
        End Set
    End Property

    Private Sub P60NewDocBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles P60NewDocBtn.Click
        NewP60Doc()
    End Sub

    Private Sub P60ExsDocBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles P60ExsDocBtn.Click
        ExistP60Doc()
    End Sub

    Private Sub PrintP60Btn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PrintP60Btn.Click
        PrintP60()
    End Sub

    Private Sub NewP60Doc()
        ' Does nothing when RTI.ValidateFolder reports that the DOCS folder is not usable.
        If RTI.ValidateFolder("DOCS", "New Document") = False Then Exit Sub

        Me.Cursor = Cursors.WaitCursor
        Refs.Typ = "P60"
        Refs.UseTaxYearEnd = PTY
        Refs.NewDoc()
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub ExistP60Doc()
        Dim File As String


        Refs.Typ = "P60"
        ' The type and year are set before the dialog opens, so they apply whether the user opens
        ' a file or cancels.
        Refs.UseTaxYearEnd = PTY

        mainMenu.P60CDGOpen.AddExtension = True
        mainMenu.P60CDGOpen.CheckFileExists = True
        mainMenu.P60CDGOpen.Multiselect = False
        mainMenu.P60CDGOpen.DefaultExt = My.Application.DefExt
        mainMenu.P60CDGOpen.Filter = My.Application.FilterTextNoXML(True)
        mainMenu.P60CDGOpen.FilterIndex = My.Application.FilterIndexNoXML(True)

        If mainMenu.P60CDGOpen.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            File = mainMenu.P60CDGOpen.FileName
            Me.Cursor = Cursors.WaitCursor

            ' The extension is compared case-insensitively, so ".CSV" also goes to the CSV reader,
            ' and every other extension goes to OpenDoc.
            If mainMenu.P60CDGOpen.FileName.EndsWith(".csv", StringComparison.OrdinalIgnoreCase) Then
                Refs.OpenCSVDoc(File)
            Else
                Refs.OpenDoc(File)
            End If
            Me.Cursor = Cursors.Default
        End If
    End Sub

    Private Sub PrintP60()
        Refs.UseTaxYearEnd = PTY
        Refs.Typ = "P60"
        Refs.PrintForms()

    End Sub

    Private Sub CloseBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseBtn.Click
        Me.Close()
    End Sub

    Private Sub P60Menu_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        LoadList()
    End Sub

    Private Sub cboTY_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboTY.SelectedIndexChanged

    End Sub
End Class
