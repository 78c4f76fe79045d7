''' <summary>
''' Centres the form horizontally on the screen under the mouse cursor, a third of the way down.
''' </summary>
Public Class SScrn

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim rect As Rectangle = Screen.GetBounds(Cursor.Position)
        Me.Location = New Point(rect.X + ((rect.Width - Me.Width) / 2), rect.Y + ((rect.Height - Me.Height) / 3))

    End Sub
End Class
