Imports System.IO
Imports System.Reflection
Imports Mono.Data.Sqlite
Imports Xunit

' 017's settings, connection and licence details are shared, and message boxes are found among
' all open forms: the jobs run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' RTISub (or 008's ElreVex) as its start leaves it behind the licence check, on a data folder of
''' its own (a product name made for the test unless one is given, laid by data/install.sh, the
''' database upgraded by the program's UpgradeDB, the connection and advanced settings in
''' My.Application, the document folders set); Settings.xml points at the gateway stand-in, started
''' here on 127.0.0.1. Message boxes are noted and closed, other dialogs handed to the test, as a
''' person would answer them.
''' </summary>
Public Class Returns
    Implements IDisposable

    Private Shared ReadOnly URL As String = StartGateway()
    Public ReadOnly AppData As String
    Public ReadOnly App As Object
    Public ReadOnly DC As AlveNia.DataConnection
    ''' <summary>The ids of the two payrolls made: Acme Ltd, Bravo Ltd.</summary>
    Public ReadOnly PRIDs As New List(Of Long)
    ''' <summary>The captions of the message boxes shown, and the rows of any exceptions list, in order.</summary>
    Public ReadOnly Shown As New List(Of String)
    ''' <summary>The program whose start this is: RTISub (017), or ElreVex (008).</summary>
    Public ReadOnly Program As String
    Private ReadOnly APP_REF As Object

    Private Shared Function StartGateway() As String
        Dim Root As String = FreeLoopback()
        Gateway.Gateway.Start(Root)
        Return Root & "submission"
    End Function

    ''' <summary>The root address of a free port on 127.0.0.1, for a stand-in started by a test.</summary>
    Public Shared Function FreeLoopback() As String
        Dim L As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        L.Start()
        Dim Port As Integer = CType(L.LocalEndpoint, Net.IPEndPoint).Port
        L.Stop()
        Return "http://127.0.0.1:" & Port & "/"
    End Function

    ''' <summary>A type of a program, found in the assembly its namespace names.</summary>
    Public Shared Function Friendly(ByVal Name As String) As Type
        Return Type.GetType(Name & ", " & Name.Split("."c)(0), True)
    End Function

    Public Function Prop(ByVal Name As String) As Object
        Return Friendly(Program & ".Properties").GetProperty(Name).GetValue(Nothing)
    End Function

    ''' <param name="Product">The product, whose data folder this is; by default one made for the test.</param>
    Public Sub New(Optional ByVal Program As String = "RTISub", Optional ByVal Product As String = Nothing)
        Me.Program = Program
        ' The program reads and writes dates as a UK machine does.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-GB")
        ' A PRO start (for 008 its own product, as its start names it) with no licence number (not a
        ' test licence).
        Dim Lic As Type = Type.GetType("RenveRa.Licensing, RenveRa", True)
        APP_REF = Lic.GetField("APP_REF").GetValue(Nothing)
        Lic.GetMethod("SetDetails").Invoke(Nothing, {If(Program = "ElreVex", "EXPBEN", "P")})
        If Product Is Nothing Then Product = "RTI Submission Tests " & Guid.NewGuid().ToString("N")
        Lic.GetField("ProductName").SetValue(Nothing, Product)
        Lic.GetField("LicNo").SetValue(Nothing, "")
        AppData = CStr(Prop("AppDataPath")).Replace("\", "/")
        Dim Root As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        Do Until File.Exists(Path.Combine(Root.FullName, "data", "install.sh"))
            Root = Root.Parent
        Loop
        Using P As Process = Process.Start(New ProcessStartInfo("bash", """" & Path.Combine(Root.FullName, "data", "install.sh") & """ """ & Product & """") With {.UseShellExecute = False})
            P.WaitForExit()
            Assert.Equal(0, P.ExitCode)
        End Using
        Dim SF As String = Path.Combine(AppData, "Settings", "xml", "Settings.xml")
        Dim SD As New XmlDocument
        SD.Load(SF)
        SD.SelectSingleNode("HSDRTI/Servers/Main").InnerText = URL
        SD.SelectSingleNode("HSDRTI/Servers/Test").InnerText = URL
        SD.Save(SF)

        ' The start's steps behind the check (017's StartLicensed, 008's Startup), on this product's folder.
        App = Friendly(Program & ".My.MyProject").GetProperty("Application", BindingFlags.Static Or BindingFlags.NonPublic Or BindingFlags.Public).GetValue(Nothing)
        Dim Up As Boolean
        PayrollDb.Within(Sub() Up = App.UpgradeDB(True))
        Assert.True(Up)
        Dim X As String = CStr(Prop("xmlPath"))
        Dim Start As New BraroLix.cAutoFolder(X & "UserSettings.xml", X & "Settings.xml", X, "", "", Lic.GetField("APP_REF").GetValue(Nothing), CStr(Prop("AppSettingsPath")), CStr(Prop("AppDataPath")), "")
        Dim RTI As Type = Friendly(Program & ".RTI")
        RTI.GetField("CurrentTaxYearStartDate").SetValue(Nothing, RTI.GetMethod("GetCurrentTaxYearStartDate").Invoke(Nothing, Nothing))
        App.AdvSetting = New VELROLIXAdvancedSettings.AdvSettings(Lic.GetField("AppRef").GetValue(Nothing), CStr(Prop("UserSettingsFile")), CStr(Prop("PayrollsFile")), False)
        App.GetType().GetMethod("SetDefaults", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(App, Nothing)
        DC = New AlveNia.DataConnection(CStr(Prop("PayrollsFile")), "DATABASE-KEY-PLACEHOLDER")
        DC.Open()
        App.DataCon = DC
        For Each T As String In {"EPS", "EYU", "NVR", "EXB"}
            Friendly(Program & ".Properties").GetProperty(T & "Folder").SetValue(Nothing, AppData & "/UserDocs/" & T)
            Directory.CreateDirectory(AppData & "/UserDocs/" & T)
        Next
        For Each P In {({"Acme Ltd", "123", "AB45678"}), ({"Bravo Ltd", "456", "CD12345"})}
            Dim PR As New VELROLIXDataClasses.Payroll
            PR.InitNew(False)
            PR.payrollName = P(0) : PR.HMRCOfficeNo = P(1) : PR.HMRCOfficeRef = P(2) : PR.TaxRef = P(1) & "PA00045678" : PR.CorpTaxRef = "1234567890"
            ' The sender details, as Payroll Details keeps them.
            PR.senderType = "Employer" : PR.SenderID = App.AdvSetting.StringEnc("ISV123") : PR.SenderPassword = App.AdvSetting.StringEnc("testing1")
            DC.SavePayroll(PR)
            PRIDs.Add(PR.ID)
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        DC.Close()
        SqliteConnection.ClearAllPools()
        Directory.Delete(AppData, True)
        Type.GetType("RenveRa.Licensing, RenveRa").GetField("APP_REF").SetValue(Nothing, APP_REF)
    End Sub

    ''' <summary>A file of the job written into the data folder.</summary>
    Public Function Write(ByVal Name As String, ByVal Text As String) As String
        Dim F As String = Path.Combine(AppData, Name)
        File.WriteAllText(F, Text)
        Return F
    End Function

    ''' <summary>The files the job left in the folder of a return type.</summary>
    Public Function Made(ByVal Typ As String) As String()
        Return Directory.GetFiles(Path.Combine(AppData, "UserDocs", Typ), Typ & "*.xml").Select(Function(F) File.ReadAllText(F)).ToArray()
    End Function

    ''' <summary>
    ''' Runs a job; each message box it shows is noted (caption) and closed (or answered with its
    ''' button Answer, where it has one), an exceptions list is noted row by row and closed, any
    ''' other dialog is handed to OnDialog once.
    ''' </summary>
    Public Sub Run(ByVal Job As Action, Optional ByVal OnDialog As Action(Of Form) = Nothing, Optional ByVal Answer As String = "")
        Dim T As New Timer With {.Interval = 100}
        Dim Seen As New List(Of Form)
        AddHandler T.Tick, Sub()
                               For Each O As Form In Application.OpenForms.Cast(Of Form).ToArray()
                                   If O.GetType().Name = "MessageBoxForm" Then
                                       Dim B As Button = O.Controls.OfType(Of Button).FirstOrDefault(Function(X) X.Text.Replace("&", "") = Answer)
                                       Shown.Add(O.Text)
                                       If B Is Nothing Then O.Close() Else B.PerformClick()
                                   ElseIf O.Name = "frmExc" AndAlso O.Visible Then
                                       For Each I As ListViewItem In CType(O.Controls.Find("lvExcs", True)(0), ListView).Items
                                           Shown.Add(I.Text & ": " & I.SubItems(1).Text)
                                       Next
                                       O.Close()
                                   ElseIf OnDialog IsNot Nothing AndAlso O.Modal AndAlso O.Visible AndAlso Not Seen.Contains(O) Then
                                       Seen.Add(O)
                                       ' Handled from the dialog's own message loop, so the boxes it shows are closed here meanwhile.
                                       Dim D As Form = O
                                       O.BeginInvoke(Sub()
                                                         Try
                                                             OnDialog(D)
                                                         Catch Ex As Exception
                                                             Shown.Add(Ex.ToString()) : D.Close()
                                                         End Try
                                                     End Sub)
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

    Public Shared Sub Press(ByVal F As Form, ByVal Name As String)
        CType(F.Controls.Find(Name, True)(0), Button).PerformClick()
    End Sub

    ''' <summary>A menu form of 017 as mainMenu opens it, with its RefsCol.</summary>
    Public Function Menu(ByVal Name As String, ByVal Refs As RTISub.RefsCol) As Form
        Dim M As Form = Activator.CreateInstance(Friendly("RTISub." & Name), True)
        M.GetType().GetField("Refs").SetValue(M, Refs)
        M.Show()
        Application.DoEvents()
        Return M
    End Function

    ''' <summary>The receipt the gateway sent back, read from the file the form kept.</summary>
    Public Shared Function Receipt(ByVal RecFile As String) As XmlDocument
        Dim R As New XmlDocument
        R.Load(RecFile)
        Return R
    End Function

End Class
