''' <summary>
''' The licence progress form: shown while cLicence talks to the licence server, Label12 giving
''' the step (Public, as cLicence.GetExpDate reaches it late-bound), and closed when the answer is in.
''' </summary>
Public Class frmProcess

    Private m_ExpDate As String = ""

    ''' <summary>
    ''' The expiry date the server gave to GetExpDate, or "" when it gave none.
    ''' </summary>
    Public ReadOnly Property ExpDate As String
        Get
            Return m_ExpDate
        End Get
    End Property

    ''' <summary>
    ''' Runs the online licence test for L; True only when the server accepted it.
    ''' </summary>
    Public Function CheckTest(ByVal L As cLicence) As Boolean
        Dim Pin As String = "", SerNo As String = "", LicNo As String = "", FullLicNo As String = ""
        Dim ErrMsg As String = "", PackedCompName As String = ""
        Dim ErrNo As Long = 0
        Show()
        CheckTest = L.InternalCheckTest(Me, Pin, SerNo, LicNo, FullLicNo, ErrMsg, ErrNo, PackedCompName)
        Close()
    End Function

    ''' <summary>
    ''' Asks the server for L's expiry date and keeps it in ExpDate.
    ''' </summary>
    Public Sub GetExpDate(ByVal L As cLicence)
        Dim ErrMsg As String = ""
        Dim ErrNo As Long = 0
        Dim D As String = ""
        Show()
        If L.GetExpDate(Me, ErrMsg, ErrNo, D) Then m_ExpDate = D
        Close()
    End Sub

End Class
