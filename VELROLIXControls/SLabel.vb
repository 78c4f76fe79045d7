''' <summary>
''' A caption and an entry box on one line: LabelSize is the caption's width and BoxSize the box's.
''' Text is what was typed in the box.
''' </summary>
Public Class SLabel
    Inherits UserControl

    Private Caption As New Label
    Private Box As New TextBox

    Public Sub New()
        Caption.Text = "PIN"
        Caption.TextAlign = ContentAlignment.MiddleLeft
        Caption.Dock = DockStyle.Left
        Box.Dock = DockStyle.Right
        Controls.Add(Caption)
        Controls.Add(Box)
    End Sub

    Public Property AutoEllipsis As Boolean
        Get
            Return Caption.AutoEllipsis
        End Get
        Set(value As Boolean)
            Caption.AutoEllipsis = value
        End Set
    End Property

    Public Property LabelSize As Integer
        Get
            Return Caption.Width
        End Get
        Set(value As Integer)
            Caption.Width = value
        End Set
    End Property

    Public Property BoxSize As Integer
        Get
            Return Box.Width
        End Get
        Set(value As Integer)
            Box.Width = value
        End Set
    End Property

    <System.ComponentModel.Browsable(True)>
    Public Overrides Property Text As String
        Get
            Return Box.Text
        End Get
        Set(value As String)
            Box.Text = value
        End Set
    End Property

    Protected Overrides Sub OnGotFocus(e As EventArgs)
        MyBase.OnGotFocus(e)
        Box.Focus()
    End Sub
End Class
