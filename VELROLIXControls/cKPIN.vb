''' <summary>
''' A PIN entry box, shown masked.
''' </summary>
Public Class cKPIN
    Inherits UserControl

    Private Box As New TextBox

    Public Sub New()
        Box.PasswordChar = "*"c
        Box.Dock = DockStyle.Fill
        Controls.Add(Box)
    End Sub

    Public ReadOnly Property PIN As String
        Get
            Return Box.Text
        End Get
    End Property
End Class
