''' <summary>
''' Advances the splash progress bar by a given step, capped at its maximum, and shows an optional
''' message, pumping events so the screen repaints.
''' </summary>
Public NotInheritable Class SplashScreen1
    Public Sub IncPB(ByVal M As String, ByVal I As Integer)
        If M <> "" Then
            Me.Label1.Text = M
        End If

        ' Capping avoids the exception that ProgressBar raises when Value is set above Maximum.
        If ProgressBar1.Value + I > ProgressBar1.Maximum Then
            ProgressBar1.Value = ProgressBar1.Maximum

            Application.DoEvents()
        Else
            ProgressBar1.Value = ProgressBar1.Value + I

            Application.DoEvents()
        End If
        ProgressBar1.Refresh()

        Application.DoEvents()
    End Sub

End Class
