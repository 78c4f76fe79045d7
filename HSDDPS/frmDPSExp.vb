''' <summary>
''' Export Notifications: retrieves the new notices for a payroll into their folders, then writes the
''' notices kept of each kind ticked to a CSV file in the chosen folder.
''' </summary>
Public Class frmDPSExp
    Inherits frmDPSBase
    ''' <summary>
    ''' Con returns this field, so it must be set before the form is shown.
    ''' </summary>
    Public DataCon As AlveNia.DataConnection
    ''' <summary>
    ''' Unlike frmDPS, these call-backs take the folder, so each kind's notices go to its own entry
    ''' in Folders.
    ''' </summary>
    Public DPSNextFileName As DPSNextFileNameA
    Public MoveDPS As MoveDPSA
    Public DefPath, CSVDateFormat As String
    Private txtPath As New TextBox With {.Width = 300}
    Private WithEvents btnBrowse As New Button With {.Text = "Folder...", .Width = 80}
    Private WithEvents btnExport As New Button With {.Text = "Export", .Width = 110}

    Public Sub New()
        Text = "Export Notifications"
        pnlButtons.Controls.AddRange({btnExport, btnBrowse, txtPath})
    End Sub

    Protected Overrides ReadOnly Property Con As AlveNia.DataConnection
        Get
            Return DataCon
        End Get
    End Property

    Private Sub frmDPSExp_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        txtPath.Text = DefPath
    End Sub

    Private Sub btnBrowse_Click(sender As Object, e As EventArgs) Handles btnBrowse.Click
        Using D As New FolderBrowserDialog With {.SelectedPath = txtPath.Text}
            If D.ShowDialog(Me) = DialogResult.OK Then txtPath.Text = D.SelectedPath
        End Using
    End Sub

    Private Sub btnExport_Click(sender As Object, e As EventArgs) Handles btnExport.Click
        ' The path typed is kept in DefPath even when it proves invalid.
        DefPath = txtPath.Text
        If DefPath = "" OrElse Not IO.Directory.Exists(DefPath) Then
            MsgBox("Choose the folder to export to.", MsgBoxStyle.Exclamation, Text)
            Exit Sub
        End If
        Try
            ' Notices are retrieved first so the export includes any just fetched; their files are
            ' named with the kind plus "NOT" and "xml", in the kind's folder.
            Retrieve(Function(T) DPSNextFileName(Folders(T), T & "NOT", cbPayroll.Text, "xml", ""), Sub(T) MoveDPS(T, Folders(T)))
            ListNotices()
            Dim Made As New List(Of String)
            ' One CSV per ticked kind; a kind with no notices kept for the payroll makes no file.
            For Each T As String In clbTypes.CheckedItems
                Dim Files As List(Of String) = DPS.List(PRID, Folders(T))
                If Files.Count = 0 Then Continue For
                ' The CSV name comes from the same call-back, with the export folder, the bare
                ' kind and "csv".
                Dim F As String = DPSNextFileName(DefPath, T, cbPayroll.Text, "csv", "")
                cDPS.ExportCSV(Files, F, CSVDateFormat)
                Made.Add(F)
            Next
            MsgBox(If(Made.Count = 0, "There are no notifications to export.", "Exported to:" & vbCrLf & String.Join(vbCrLf, Made.ToArray())), MsgBoxStyle.Information, Text)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, Text)
        End Try
    End Sub
End Class
