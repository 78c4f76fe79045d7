Imports Microsoft.VisualBasic.Compatibility.VB6

''' <summary>
''' What the two notices windows share: the payroll, the kinds of notice (those with a folder set),
''' the notices kept for the payroll, and retrieving the new ones from the notices service.
''' </summary>
Public MustInherit Class frmDPSBase
    Inherits Form
    Public TestMode As Boolean
    ''' <summary>
    ''' Each kind's folder, set by the caller before the form loads; a kind whose folder is unset or
    ''' "" is not offered.
    ''' </summary>
    Public RTINOTFolder, P9NOTFolder, P6NOTFolder, SL1NOTFolder, SL2NOTFolder, PGL1NOTFolder, PGL2NOTFolder, ARNOTFolder, NOTNOTFolder As String
    Public SERVSTAT, VENDORID, SettingsFile, AppSettingsFile As String
    Public ValidateFolder As ValidateFolder
    Public MenuForm As Form
    ''' <summary>
    ''' Handed to cDPS in Load, so it must be set before the form is shown.
    ''' </summary>
    Public LoadPRDataForDPS As LoadPRDataForDPS
    Protected WithEvents cbPayroll As New ComboBox With {.Dock = DockStyle.Top, .DropDownStyle = ComboBoxStyle.DropDownList}
    Protected clbTypes As New CheckedListBox With {.Dock = DockStyle.Left, .Width = 110, .CheckOnClick = True}
    Protected WithEvents lvNotices As New ListView With {.Dock = DockStyle.Fill, .View = View.Details, .FullRowSelect = True, .MultiSelect = False}
    Protected pnlButtons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 36, .FlowDirection = FlowDirection.RightToLeft}
    Private WithEvents btnClose As New Button With {.Text = "Close", .Width = 110}
    Private WithEvents btnView As New Button With {.Text = "View", .Width = 110}
    Protected DPS As cDPS
    ''' <summary>
    ''' DPS and Folders stay Nothing until Load runs; the payroll handler checks DPS so that earlier
    ''' selection changes list nothing.
    ''' </summary>
    Protected Folders As Dictionary(Of String, String)

    ''' <summary>
    ''' Each form supplies its own connection field, which Load reads.
    ''' </summary>
    Protected MustOverride ReadOnly Property Con As AlveNia.DataConnection

    Public Sub New()
        Size = New Size(780, 460)
        StartPosition = FormStartPosition.CenterParent
        For Each H As String In {"Type", "No.", "Issued", "Details", "File"}
            ' Details gets 300 pixels, File 200 and every other column 70.
            lvNotices.Columns.Add(H, If(H = "Details", 300, If(H = "File", 200, 70)))
        Next
        pnlButtons.Controls.AddRange({btnClose, btnView})
        ' Docked controls take their space in reverse order of adding, so pnlButtons takes the
        ' bottom, then the label and the payroll list the top, clbTypes the left, and lvNotices
        ' fills the rest.
        Controls.Add(lvNotices)
        Controls.Add(clbTypes)
        Controls.Add(cbPayroll)
        Controls.Add(New Label With {.Text = "Payroll:", .Dock = DockStyle.Top, .Height = 18})
        Controls.Add(pnlButtons)
    End Sub

    Private Sub frmDPSBase_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If MenuForm IsNot Nothing Then Icon = MenuForm.Icon
        ' Built at load so that it picks up folder fields the caller set after construction.
        Folders = New Dictionary(Of String, String) From {{"RTI", RTINOTFolder}, {"P6", P6NOTFolder}, {"P9", P9NOTFolder}, {"SL1", SL1NOTFolder},
            {"SL2", SL2NOTFolder}, {"PGL1", PGL1NOTFolder}, {"PGL2", PGL2NOTFolder}, {"AR", ARNOTFolder}, {"NOT", NOTNOTFolder}}
        For Each T As String In cDPS.Types
            ' Each kind offered starts ticked.
            If Folders(T) <> "" Then clbTypes.Items.Add(T, True)
        Next
        DPS = New cDPS(AppSettingsFile, VENDORID, Con, LoadPRDataForDPS)
        Con.PopulatePRCB(cbPayroll, True)
        ListNotices()
    End Sub

    Protected ReadOnly Property PRID As Integer
        Get
            ' Reads the item data of the selected payroll entry as its id; with no selection it
            ' gives 0, for which cDPS.List returns nothing.
            Return If(cbPayroll.SelectedIndex < 0, 0, GetItemData(cbPayroll, cbPayroll.SelectedIndex))
        End Get
    End Property

    ''' <summary>The notices kept for the payroll, every kind offered.</summary>
    Protected Sub ListNotices()
        lvNotices.Items.Clear()
        ' Lists every kind offered, ticked or not.
        For Each T As String In clbTypes.Items
            For Each F As String In DPS.List(PRID, Folders(T))
                Dim D As New XmlDocument
                D.Load(F)
                Dim Det As New List(Of String)
                For Each C As XmlElement In D.DocumentElement.SelectNodes("*")
                    Det.Add(C.LocalName & ": " & C.InnerText.Trim())
                Next
                Dim I As ListViewItem = lvNotices.Items.Add(T)
                ' Details joins each child as "name: value" with "; ", so two children give "Code:
                ' X; Amount: 10".
                I.SubItems.AddRange({D.DocumentElement.GetAttribute("SequenceNumber"), D.DocumentElement.GetAttribute("Issued"), String.Join("; ", Det.ToArray()), IO.Path.GetFileName(F)})
                ' Tag keeps the full path, which View opens.
                I.Tag = F
            Next
        Next
    End Sub

    ''' <summary>
    ''' The new notices of each kind ticked, each kept in the file NextFile(kind) names; Moved(kind)
    ''' after a kind brought any. Gives how many came.
    ''' </summary>
    Protected Function Retrieve(ByVal NextFile As Func(Of String, String), ByVal Moved As Action(Of String)) As Integer
        Dim N As Integer = 0
        ' The Finally restores the cursor even when a Fetch throws; such an error stops the later
        ' kinds, while the earlier kinds keep their saved files and moved marks.
        Cursor = Cursors.WaitCursor
        Try
            For Each T As String In clbTypes.CheckedItems
                ' A kind whose folder ValidateFolder rejects is skipped and adds nothing to the
                ' count.
                If Not ValidateFolder(T & "NOT", Text) Then Continue For
                ' The lambda passes this kind to NextFile for each notice saved.
                Dim Kept As List(Of String) = DPS.Fetch(PRID, T, Function() NextFile(T))
                If Kept.Count > 0 Then Moved(T)
                N += Kept.Count
            Next
        Finally
            Cursor = Cursors.Default
        End Try
        Return N
    End Function

    Private Sub cbPayroll_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbPayroll.SelectedIndexChanged
        ' Lists the new payroll's notices once Load has created DPS.
        If DPS IsNot Nothing Then ListNotices()
    End Sub

    Private Sub btnView_Click(sender As Object, e As EventArgs) Handles btnView.Click, lvNotices.DoubleClick
        ' The View button and a double-click on a row both open the file named in the selected
        ' row's Tag.
        If lvNotices.SelectedItems.Count > 0 Then VELROLIXXmlViewer.HSDXMLViewer.ShowXML(CStr(lvNotices.SelectedItems(0).Tag), False)
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Close()
    End Sub
End Class
