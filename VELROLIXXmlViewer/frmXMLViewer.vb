''' <summary>One tab per document or receipt; Save keeps a copy of the shown file when the caller allows it.</summary>
Public Class frmXMLViewer
    Inherits Form
    ''' <summary>
    ''' Each page's Tag holds the path of the file it shows, which Save copies.
    ''' </summary>
    Friend WithEvents Tabs As New TabControl With {.Dock = DockStyle.Fill}
    ''' <summary>
    ''' HSDXMLViewer sets Visible from its SaveXML argument before any page is added.
    ''' </summary>
    Friend WithEvents btnSave As New Button With {.Text = "Save...", .Dock = DockStyle.Bottom}
    Friend WithEvents btnClose As New Button With {.Text = "Close", .Dock = DockStyle.Bottom}

    Public Sub New()
        Text = "View Document"
        Size = New Size(800, 600)
        StartPosition = FormStartPosition.CenterParent
        ' Tabs is added first, so the docked buttons claim the bottom edge and the tabs fill the
        ' rest.
        Controls.Add(Tabs)
        Controls.Add(btnSave)
        Controls.Add(btnClose)
    End Sub

    Public Sub AddPage(ByVal Hdr As String, ByVal File As String, ByVal Content As String)
        ' The page shows rendered text, which may be stylesheet output, so the Tag keeps the file
        ' itself for saving.
        Dim TP As New TabPage(Hdr) With {.Tag = File}
        TP.Controls.Add(New TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both, .WordWrap = False,
                                          .Dock = DockStyle.Fill, .Font = New Font(FontFamily.GenericMonospace, 9), .Text = Content})
        Tabs.TabPages.Add(TP)
    End Sub

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        If Tabs.SelectedTab Is Nothing Then Exit Sub
        Dim Src As String = Tabs.SelectedTab.Tag
        Using D As New SaveFileDialog With {.FileName = IO.Path.GetFileName(Src), .Filter = "XML files (*.xml)|*.xml|All files (*.*)|*.*"}
            ' Copies the source file byte for byte, replacing any file of the chosen name.
            If D.ShowDialog(Me) = DialogResult.OK Then IO.File.Copy(Src, D.FileName, True)
        End Using
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Close()
    End Sub
End Class
