''' <summary>The call-backs the program hands the notices forms.</summary>
Public Delegate Function DPSNextFileName(ByVal Typ As String, ByVal PN As String, ByRef FN As String) As String
''' <summary>
''' Like DPSNextFileName, but the caller also passes the folder and the extension; frmDPSExp uses it
''' both for notice files and for CSV files.
''' </summary>
Public Delegate Function DPSNextFileNameA(ByVal Fldr As String, ByVal Typ As String, ByVal PR As String, ByVal ext As String, ByRef FN As String) As String
Public Delegate Function ValidateFolder(ByVal Typ As String, ByVal Caption As String) As Boolean
Public Delegate Sub MoveDPS(ByVal Typ As String)
Public Delegate Sub MoveDPSA(ByVal Typ As String, ByVal Fldr As String)
''' <summary>
''' Fills SN, SP, tr and HWM for payroll i through the ByRef arguments; cDPS passes the notice kind
''' as Typ, or "" when it needs only tr.
''' </summary>
Public Delegate Sub LoadPRDataForDPS(ByRef i As Integer, ByRef SN As String, ByRef SP As String, ByRef tr As String, ByRef HWM As Integer, ByRef Typ As String)
