''' <summary>
''' The table layout the controls' forms are laid out on, drawn double-buffered so it does not
''' flicker while it resizes.
''' </summary>
Public Class BaseTableLayoutPanel
    Inherits TableLayoutPanel

    Public Sub New()
        DoubleBuffered = True
    End Sub
End Class
