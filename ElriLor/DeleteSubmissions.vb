''' <summary>
''' Deletes named files from one folder, taking the names either from a string array or from one
''' column of a ListView's items. Both routines add a trailing backslash to the folder if it is
''' missing. They skip empty names and files that do not exist, and pump the message loop after each
''' file so a Progress window stays responsive. The window is closed in a Finally block, even if a
''' deletion throws.
''' </summary>
Public Module DeleteSubmissions
    Public Sub DeleteFile(ByVal fldr As String, ByVal fls() As String)
        Dim F As String
        Dim Lp As Integer
        Dim Prg As Progress

        If fls IsNot Nothing Then
            Prg = Nothing
            ' A UBound of 50 or more means at least 51 names. Shorter arrays show no progress
            ' window.
            If UBound(fls) >= 50 Then
                Prg = New Progress
                Prg.Label1.Text = "Deleting Unsubmitted Files"
                Prg.Label1.Refresh()
                Prg.Show()
                Application.DoEvents()
                Prg.Refresh()
                Application.DoEvents()
            End If

            F = fldr
            If Not F.EndsWith("\") Then F = F + "\"
            Try
            For Lp = 0 To UBound(fls)
                If fls(Lp) <> "" Then
                    If My.Computer.FileSystem.FileExists(F + fls(Lp)) Then
                        My.Computer.FileSystem.DeleteFile(F + fls(Lp))
                    End If
                End If
                Application.DoEvents()
            Next
            Finally
            If Prg IsNot Nothing Then Prg.Close()
            End Try
        End If
    End Sub
    Public Sub DeleteFileFromLV(ByVal fldr As String, ByVal lv As ListView, ByVal c As Integer)
        Dim F As String
        Dim fl As String

        If lv IsNot Nothing Then
            Dim Prg As New Progress

            Prg.Label1.Text = "Deleting Unsubmitted Files"
            Prg.Show()
            Application.DoEvents()
            Prg.Refresh()
            Application.DoEvents()

            F = fldr
            If Not F.EndsWith("\") Then F = F + "\"
            Try
            ' Column c is read from every item, so c must be a valid subitem index for each row.
            ' Unlike DeleteFile, the progress window always appears here.
            For Each Item As ListViewItem In lv.Items
                fl = Item.SubItems(c).Text
                If fl <> "" Then
                    If My.Computer.FileSystem.FileExists(F + fl) Then
                        My.Computer.FileSystem.DeleteFile(F + fl)
                    End If
                End If
                Application.DoEvents()
            Next
            Finally
            Prg.Close()
            End Try
        End If
    End Sub
End Module
