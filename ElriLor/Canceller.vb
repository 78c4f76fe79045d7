' Holds a cancel flag that long-running loops poll.
Imports System.Windows.Forms
Public Class Canceller
    Protected m_Cancelled As Boolean
    Public Sub New()
        m_Cancelled = False
    End Sub

    Public ReadOnly Property IsCancelled() As Boolean
        Get
            ' Lets a queued Cancel click run and set the flag before it is read.
            Application.DoEvents()
            Return m_Cancelled
        End Get
    End Property

    Public Sub Cancel()
        m_Cancelled = True
    End Sub
End Class
