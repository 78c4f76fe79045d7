''' <summary>
''' Calls the forms and importers make back into the program that opens them (017, 012, 008).
''' </summary>
Public Delegate Sub LoadPRData(ByRef i As Integer, ByRef SN As String, ByRef SP As String, ByRef HOR As String, ByRef HON As String, ByRef PN As String, ByRef tr As String, ByRef A1 As String, ByRef A2 As String, ByRef A3 As String, ByRef A4 As String, ByRef PC As String, ByRef CT As String, ByRef CF1 As String, ByRef CF2 As String, ByRef CS As String, ByRef CTN As String, ByRef ST As String, ByRef ECON As String, ByRef SAUTR As String, ByRef COTAXRef As String)
''' <summary>
''' EPS calls this with "EPS" and its own caption before it checks any field; False stops generation
''' with no further message from the form.
''' </summary>
Public Delegate Function NextFileName(Typ As String, PN As String, ByRef FN As String) As String
Public Delegate Function ValidateFolder(Typ As String, Caption As String) As Boolean
Public Delegate Function ValidSenderDetails(PRID As Integer) As Boolean
Public Delegate Sub MoveEPS()
Public Delegate Sub MoveEYU()
Public Delegate Sub MoveFPS()
Public Delegate Sub MoveNVR()
Public Delegate Sub MoveEXB()
Public Delegate Sub ShowEPSImport()
''' <summary>
''' EPS.LoadEPS passes the ApprLevy and AnnALAmt text properties as the ByRef strings, so VB copies
''' whatever the callee writes back into those boxes.
''' </summary>
Public Delegate Sub LoadALData(PRID As Integer, ByRef ApprLevy As String, ByRef AnnALAmt As String)
Public Delegate Function IsALNotReq(PRID As Integer) As Boolean
Public Delegate Sub SetBoxs(frm As EPSDecReq)

Namespace [Delegate]
    ''' <summary>
    ''' Delegate is a keyword in VB, so the namespace name needs square brackets.
    ''' </summary>
    Public Delegate Sub IncFileProg(IncTag As Boolean)
End Namespace
