Imports System.IO
Imports System.Reflection
Imports Mono.Data.Sqlite
Imports NPOI.HSSF.UserModel

''' <summary>
''' RTISub started behind the licence check on a freshly installed data folder (as StartTests),
''' its settings pointing at the gateway stand-in started here on 127.0.0.1, with two payrolls;
''' the FPS documents of mainMenu's RefsCol, and the answering of the program's dialogs.
''' </summary>
Public Class FpsApp
    Implements IDisposable

    Public Const Data As String = "/usr/share/RTI Submission"
    Private ReadOnly Kept As String = Data & " kept " & Guid.NewGuid().ToString("N")
    Private Shared ReadOnly URL As String = StartGateway()
    Public ReadOnly Refs As New RTISub.RefsCol With {.Typ = "FPS", .UseTaxYearEnd = 2026}
    Public ReadOnly PB As New ProgressBar
    Public ReadOnly Lbl As New Label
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

    Private Shared Function Friendly(Asm As String, TypeName As String) As Type
        Return Assembly.Load(Asm).GetType(TypeName, True)
    End Function

    Public Sub New()
        ' Mono's file dialog starts in the last folder it kept here; when that folder is gone, a
        ' full path typed into it is not taken and the automatic route's dialog never closes.
        File.Delete(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), ".mono", "mwf_config"))
        If Directory.Exists(Data) Then Directory.Move(Data, Kept)
        Dim Root As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        Do Until File.Exists(Path.Combine(Root.FullName, "data", "install.sh"))
            Root = Root.Parent
        Loop
        Using P As Process = Process.Start(New ProcessStartInfo("bash", """" & Path.Combine(Root.FullName, "data", "install.sh") & """ ""RTI Submission""") With {.UseShellExecute = False})
            P.WaitForExit()
        End Using
        Dim SD As New XmlDocument
        SD.Load(Data & "/Settings/xml/Settings.xml")
        SD.SelectSingleNode("HSDRTI/Servers/Main").InnerText = URL
        SD.SelectSingleNode("HSDRTI/Servers/Test").InnerText = URL
        SD.Save(Data & "/Settings/xml/Settings.xml")

        Dim Lic As Type = Friendly("RenveRa", "RenveRa.Licensing")
        Lic.GetMethod("SetDetails").Invoke(Nothing, {"P"})
        For Each F As String In {"LicNo", "SerNo", "PinNo"}
            Lic.GetField(F).SetValue(Nothing, "")
        Next
        Dim Args As Object() = {False}
        App.GetType().GetMethod("StartLicensed", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(App, Args)
        If CBool(Args(0)) Then
            Dispose()
            Throw New Exception("the start was cancelled")
        End If
        ' The program reads and writes dates as a UK machine does.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-GB")
        For Each P In {({"Acme Ltd", "123", "AB45678"}), ({"Bravo Ltd", "456", "CD12345"})}
            Dim PR As New VELROLIXDataClasses.Payroll
            PR.InitNew(False)
            PR.payrollName = P(0) : PR.HMRCOfficeNo = P(1) : PR.HMRCOfficeRef = P(2) : PR.TaxRef = P(1) & "PA00045678" : PR.CorpTaxRef = "1234567890"
            PR.SenderID = App.AdvSetting.StringEnc("ISV123") : PR.SenderPassword = App.AdvSetting.StringEnc("testing1")
            DataCon.SavePayroll(PR)
        Next
    End Sub

    Public Shared ReadOnly Property App As Object
        Get
            Return Friendly("RTISub", "RTISub.My.MyProject").GetProperty("Application", BindingFlags.Static Or BindingFlags.NonPublic Or BindingFlags.Public).GetValue(Nothing)
        End Get
    End Property

    Public Shared ReadOnly Property DataCon As AlveNia.DataConnection
        Get
            Return App.DataCon
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        If DataCon IsNot Nothing Then DataCon.Close()
        SqliteConnection.ClearAllPools()
        If Directory.Exists(Data) Then Directory.Delete(Data, True)
        If Directory.Exists(Kept) Then Directory.Move(Kept, Data)
    End Sub

    Public Shared ReadOnly Hdrs As String() = {"NINO", "Title", "Forename 1", "Surname", "Address 1", "Address 2", "Postcode",
        "Birthdate", "Gender", "PayID", "Taxable Pay To Date", "Tax To Date", "Frequency", "Payment Date", "Month No",
        "Periods Covered", "Hours Worked", "Tax Code", "Taxable Pay", "Tax Ded/Ref", "NILetter 1",
        "Gross Earnings For NICs In Period 1", "Gross Earnings For NICs YTD 1", "LEL YTD 1", "LEL to PT YTD 1",
        "PT to UEL YTD 1", "Total NIC 1", "Total NIC To Date 1", "Employee Conts 1", "Employee Conts To Date 1"}

    Public Shared Function Emp(NINO As String, Fore As String, Sur As String, PayID As String, Pay As String, Tax As String, Optional Born As String = "01/01/1980") As String()
        Return {NINO, "Mr", Fore, Sur, "1 High Street", "Newtown", "AB1 2CD", Born, "M", PayID, CStr(CDec(Pay) * 3), CStr(CDec(Tax) * 3), "M1",
                "30/06/2025", "3", "1", "C", "1257L", Pay, Tax, "A", Pay, CStr(CDec(Pay) * 3), "1599.00", "1449.00", "5952.00", "300.00", "900.00", "200.00", "600.00"}
    End Function

    Public Shared ReadOnly Three As String()() = {Emp("AB123456C", "John", "Smith", "E001", "3000.00", "400.00"),
                                                  Emp("CE654321A", "Amir", "Khan", "E002", "2000.00", "200.00"),
                                                  Emp("JK112233D", "Lucy", "Brown", "E003", "2500.00", "300.00")}

    ''' <summary>A payroll spreadsheet (.xls) of the rows under Hdrs (with a first column when given), dates as date cells.</summary>
    Public Function Sheet(Name As String, Rows As String()(), Optional First As String = Nothing, Optional Firsts As String() = Nothing) As String
        Dim F As String = Path.Combine(Path.GetTempPath(), Name & " " & Guid.NewGuid().ToString("N") & ".xls")
        Dim WB As New HSSFWorkbook
        Dim WS = WB.CreateSheet("FPS")
        Dim DateStyle = WB.CreateCellStyle()
        DateStyle.DataFormat = WB.CreateDataFormat().GetFormat("dd/mm/yyyy")
        Dim All As New List(Of String()) From {Hdrs}
        All.AddRange(Rows)
        For R As Integer = 0 To All.Count - 1
            Dim SR = WS.CreateRow(R)
            Dim Off As Integer = 0
            If First IsNot Nothing Then
                SR.CreateCell(0).SetCellValue(If(R = 0, First, Firsts(R - 1)))
                Off = 1
            End If
            For C As Integer = 0 To All(R).Length - 1
                Dim Cell = SR.CreateCell(C + Off)
                Dim D As Date
                If R > 0 AndAlso (Hdrs(C) = "Birthdate" OrElse Hdrs(C) = "Payment Date") AndAlso Date.TryParseExact(All(R)(C), "dd/MM/yyyy", Nothing, Globalization.DateTimeStyles.None, D) Then
                    Cell.SetCellValue(D)
                    Cell.CellStyle = DateStyle
                ElseIf All(R)(C) <> "" Then
                    Cell.SetCellValue(All(R)(C))
                End If
            Next
        Next
        Using FS As New FileStream(F, FileMode.Create)
            WB.Write(FS)
        End Using
        Return F
    End Function

    ''' <summary>The same rows as a CSV file with headings.</summary>
    Public Function Csv(Name As String, Rows As String()()) As String
        Dim F As String = Path.Combine(Path.GetTempPath(), Name & " " & Guid.NewGuid().ToString("N") & ".csv")
        File.WriteAllLines(F, {String.Join(",", Hdrs)}.Concat(Rows.Select(Function(R) String.Join(",", R))))
        Return F
    End Function

    ''' <summary>
    ''' Runs a job; each message box it shows is noted (caption) and closed, an exceptions list is
    ''' noted row by row and closed, any other dialog is handed to OnDialog.
    ''' </summary>
    Public Sub Run(ByVal Job As Action, Optional ByVal OnDialog As Action(Of Form) = Nothing)
        Dim T As New Timer With {.Interval = 100}
        AddHandler T.Tick, Sub()
                               For Each O As Form In Application.OpenForms.Cast(Of Form).ToArray()
                                   If O.GetType().Name = "MessageBoxForm" Then
                                       Shown.Add(O.Text.Trim()) : O.Close()
                                   ElseIf O.Name = "frmExc" AndAlso O.Visible Then
                                       For Each I As ListViewItem In CType(O.Controls.Find("lvExcs", True)(0), ListView).Items
                                           Shown.Add(I.Text & ": " & I.SubItems(1).Text)
                                       Next
                                       O.Close()
                                   ElseIf OnDialog IsNot Nothing AndAlso O.Modal AndAlso O.Visible AndAlso O.Tag Is Nothing AndAlso Not Loading() Then
                                       O.Tag = "seen"
                                       Try
                                           OnDialog(O)
                                       Catch ex As Exception
                                           Shown.Add(O.Name & ": " & ex.Message)
                                           O.Close()
                                       End Try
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

    ''' <summary>
    ''' True while this tick runs inside a dialog's Load (a Load that pumps messages, as MPFPS13's
    ''' does through DoEvents): the dialog is visible but not yet filled, so it is handed over later.
    ''' </summary>
    Private Shared Function Loading() As Boolean
        Dim Names = New StackTrace().GetFrames().Select(Function(F) F.GetMethod().Name)
        Return Names.FirstOrDefault(Function(N) N = "OnLoad" OrElse N = "ShowDialog") = "OnLoad"
    End Function

    ''' <summary>Clicks a dialog's buttons in turn once the dialog handler has returned, so their message boxes are answered too; then closes the dialog.</summary>
    Public Shared Sub Click(ByVal F As Form, ParamArray Names As String())
        F.BeginInvoke(Sub()
                          For Each N As String In Names
                              Dim B As Button = CType(F.Controls.Find(N, True)(0), Button)
                              If F.Visible Then B.PerformClick()
                          Next
                          If F.Visible Then F.Close()
                      End Sub)
    End Sub

    ''' <summary>What the submitter's screens logged (each then closed).</summary>
    Public Function SubmitLog() As String
        Dim L As New List(Of String)
        For Each O As Form In Application.OpenForms.Cast(Of Form).ToArray()
            If O.GetType().Name = "frmSubmit" Then
                L.AddRange(O.Controls.OfType(Of ListBox)().SelectMany(Function(B) B.Items.Cast(Of Object).Select(Function(I) I.ToString())))
                O.Close()
            End If
        Next
        Return String.Join(vbLf, L)
    End Function

    ''' <summary>The documents RefsCol holds.</summary>
    Public Function Docs() As RTISub.RefsCol.Ref()
        Return CType(GetType(RTISub.RefsCol).GetField("Refs", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(Refs), Dictionary(Of String, RTISub.RefsCol.Ref)).Values.ToArray()
    End Function

End Class
