Imports System.IO
Imports Xunit

' The 014 importers and forms keep their settings in one shared module, and message boxes are
' found among all open forms: the jobs run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A data folder as the program lays it (settings pointing at the gateway stand-in, started here on
''' 127.0.0.1; the payroll database upgraded by the Converter, with two payrolls), the callbacks 017
''' hands the 014 importers and forms, and the clicking of a form's buttons with its message boxes
''' and dialogs noted and closed.
''' </summary>
Public Class Returns
    Implements IDisposable

    Private Shared ReadOnly URL As String = StartGateway()
    Public ReadOnly Dir As String = PayrollDb.NewDataFiles()
    Public ReadOnly DC As AlveNia.DataConnection
    Public ReadOnly PRIDs As New List(Of Integer)
    ''' <summary>The captions of the message boxes shown, and the rows of any exceptions list, in order.</summary>
    Public ReadOnly Shown As New List(Of String)

    Private Shared Function StartGateway() As String
        Dim L As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        L.Start()
        Dim Port As Integer = CType(L.LocalEndpoint, Net.IPEndPoint).Port
        L.Stop()
        Gateway.Gateway.Start("http://127.0.0.1:" & Port & "/")
        Return "http://127.0.0.1:" & Port & "/submission"
    End Function

    Public Sub New()
        ' The program reads and writes dates as a UK machine does.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-GB")
        Dim Bin As String = AppDomain.CurrentDomain.BaseDirectory
        Dim Xml As String = Path.Combine(Dir, "Settings", "xml")
        For Each F As String In {"RegExps.xml", "TaxRates.xml"}
            File.Copy(Path.Combine(Bin, F), Path.Combine(Xml, F))
        Next
        Dim SD As New XmlDocument
        SD.Load(Path.Combine(Bin, "Settings.xml"))
        SD.SelectSingleNode("HSDRTI/Servers/Main").InnerText = URL
        SD.SelectSingleNode("HSDRTI/Servers/Test").InnerText = URL
        SD.Save(Path.Combine(Xml, "Settings.xml"))
        For Each T As String In {"EPS", "EYU", "NVR"}
            Directory.CreateDirectory(Path.Combine(Dir, T))
        Next
        DC = New AlveNia.DataConnection(PayrollDb.Upgrade(Dir), "secret")
        For Each P In {({"Acme Ltd", "123", "AB45678"}), ({"Bravo Ltd", "456", "CD12345"})}
            Dim PR As New VELROLIXDataClasses.Payroll
            PR.InitNew(False)
            PR.payrollName = P(0) : PR.HMRCOfficeNo = P(1) : PR.HMRCOfficeRef = P(2) : PR.TaxRef = P(1) & "PA00045678" : PR.CorpTaxRef = "1234567890"
            DC.SavePayroll(PR)
            PRIDs.Add(PR.ID)
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        DC.Close()
        Directory.Delete(Dir, True)
    End Sub

    ''' <summary>What 017's RefsCol.SetImporter and Sub* hand the importers and forms, as small working stand-ins.</summary>
    Public Function Folder(ByVal Typ As String) As String
        Return Path.Combine(Dir, Typ) & "\"
    End Function

    Public Function NextFileName(ByVal Typ As String, ByVal PN As String, ByRef FN As String) As String
        FN = Typ & " " & PN & " " & Directory.GetFiles(Path.Combine(Dir, Typ)).Length & ".xml"
        Return Folder(Typ) & FN
    End Function

    Public Sub LoadPRData(ByRef i As Integer, ByRef SN As String, ByRef SP As String, ByRef HOR As String, ByRef HON As String, ByRef PN As String, ByRef tr As String, ByRef A1 As String, ByRef A2 As String, ByRef A3 As String, ByRef A4 As String, ByRef PC As String, ByRef CT As String, ByRef CF1 As String, ByRef CF2 As String, ByRef CS As String, ByRef CTN As String, ByRef ST As String, ByRef ECON As String, ByRef SAUTR As String, ByRef COTAXRef As String)
        Dim PR As VELROLIXDataClasses.Payroll = DC.GetPayroll(i)
        SN = "ISV123" : SP = "testing1" : HOR = PR.HMRCOfficeRef : HON = PR.HMRCOfficeNo : PN = PR.payrollName : tr = PR.TaxRef
        CF1 = "Jane" : CS = "Payne" : CTN = "01234567890" : ST = "Employer"
    End Sub

    Public Function ValidateFolder(ByVal Typ As String, ByVal Caption As String) As Boolean
        Return Directory.Exists(Path.Combine(Dir, Typ))
    End Function

    Public Function ValidSenderDetails(ByVal PRID As Integer) As Boolean
        Return True
    End Function

    Public Sub Nothing0()
    End Sub

    ''' <summary>
    ''' Runs a job of a form; each message box it shows is noted (caption) and closed, an exceptions
    ''' list is noted row by row and closed, any other dialog is handed to OnDialog.
    ''' </summary>
    Public Sub Run(ByVal Job As Action, Optional ByVal OnDialog As Action(Of Form) = Nothing)
        Dim T As New Timer With {.Interval = 100}
        AddHandler T.Tick, Sub()
                               For Each O As Form In Application.OpenForms.Cast(Of Form).ToArray()
                                   If O.GetType().Name = "MessageBoxForm" Then
                                       Shown.Add(O.Text) : O.Close()
                                   ElseIf O.Name = "frmExc" AndAlso O.Visible Then
                                       For Each I As ListViewItem In CType(O.Controls.Find("lvExcs", True)(0), ListView).Items
                                           Shown.Add(I.Text & ": " & I.SubItems(1).Text)
                                       Next
                                       O.Close()
                                   ElseIf OnDialog IsNot Nothing AndAlso O.Modal AndAlso O.Visible AndAlso O.Tag Is Nothing Then
                                       O.Tag = "seen"
                                       ' Handled from the dialog's own message loop, so the boxes it shows are closed here meanwhile.
                                       Dim D As Form = O
                                       O.BeginInvoke(Sub() OnDialog(D))
                                   End If
                               Next
                           End Sub
        T.Start()
        Try
            Job()
        Finally
            T.Stop()
        End Try
    End Sub

    Public Sub Click(ByVal F As Form, ByVal Name As String)
        Run(Sub() CType(F.Controls.Find(Name, True)(0), Button).PerformClick())
    End Sub

    ''' <summary>The receipt the gateway sent back, read from the file the form kept.</summary>
    Public Shared Function Receipt(ByVal RecFile As String) As XmlDocument
        Dim R As New XmlDocument
        R.Load(RecFile)
        Return R
    End Function

End Class
