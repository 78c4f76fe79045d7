Imports System.IO
Imports System.Reflection
Imports Xunit

' The forms are drawn through libgdiplus and Pango, which are not safe to use from two threads at
' once (two test classes side by side corrupted the heap): the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The print jobs of 017's P45 and P60 dialogs: cP45Import.PrintData and cP60Import.PrintData on
''' a CSV of the payroll chosen, the program's data folder made for the test (its own product
''' name), the payroll database as the Converter upgrades it. No printer is installed here, so
''' the forms are the PNG pages in "Printed Forms".
''' </summary>
Public Class PrintJobsTests
    Implements IDisposable

    ''' <summary>
    ''' The field initialiser runs before the constructor body, so the data folder exists when
    ''' Upgrade is called on it; xUnit builds a new instance for each test, so every test gets its
    ''' own folder and database.
    ''' </summary>
    Private ReadOnly Data As String = PayrollDb.NewDataFiles()
    ''' <summary>
    ''' This is the program's own application data folder, read from RTISub.Properties after the
    ''' product name is changed; the printed PNGs, settings and templates all go under it, and
    ''' Dispose removes it.
    ''' </summary>
    Private ReadOnly AppData As String
    Private ReadOnly DBFile As String
    Private ReadOnly DC As AlveNia.DataConnection
    Private ReadOnly PRID As Integer

    Public Sub New()
        ' The returned path is the one both this DataConnection and the AdvSettings in AsProgram
        ' open, so the code under test and the test see the same rows.
        DBFile = PayrollDb.Upgrade(Data)
        DC = New AlveNia.DataConnection(DBFile, "secret")
        Dim PR As New VELROLIXDataClasses.Payroll
        PR.InitNew(False)
        PR.payrollName = "Acme Ltd" : PR.HMRCOfficeNo = "123" : PR.HMRCOfficeRef = "AB45678"
        PR.empName = "Acme Ltd" : PR.empAddress1 = "2 Mill Lane" : PR.empPostcode = "XY9 8ZW"
        DC.SavePayroll(PR)
        ' The ID is read only after SavePayroll and is the payroll every PrintData call below
        ' prints for.
        PRID = PR.ID
        ' No licence: the refused start leaves its licence number empty.
        Dim Lic As Type = Type.GetType("RenveRa.Licensing, RenveRa", True)
        ' This is set before AppDataPath is read, and a new Guid each time means no two test
        ' instances share a product name or its folder.
        Lic.GetField("ProductName").SetValue(Nothing, "RTI Submission Tests " & Guid.NewGuid().ToString("N"))
        Lic.GetField("LicNo").SetValue(Nothing, "")
        ' Backslashes are turned to forward slashes so that this path and every path combined from
        ' it use one separator on this host.
        AppData = CStr(Friendly("RTISub.Properties").GetProperty("AppDataPath").GetValue(Nothing)).Replace("\", "/")
        Directory.CreateDirectory(Path.Combine(AppData, "Settings", "xml"))
        ' The only user setting written is the EPS folder, kept inside AppData so whatever lands
        ' there goes with the folder in Dispose.
        File.WriteAllText(Path.Combine(AppData, "Settings", "xml", "UserSettings.xml"), "<HSDRTI><Folders><EPS>" & Path.Combine(AppData, "EPS") & "</EPS></Folders></HSDRTI>")
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Settings.xml"), Path.Combine(AppData, "Settings", "xml", "Settings.xml"))
        ' As the start hands the settings files to 012's modules (the statistics read them).
        Dim X As String = Path.Combine(AppData, "Settings", "xml") & "/"
        ' The file paths are plain concatenations on X, which ends in a slash for that reason.
        Dim Start As New BraroLix.cAutoFolder(X & "UserSettings.xml", X & "Settings.xml", X, "", "", "RTISUB", Path.Combine(AppData, "Settings"), AppData, "")
        ' The shipped templates are copied into the same Settings/PrintTemplates layout under
        ' AppData that TemplatePrinterTests lays under its own folder.
        Directory.CreateDirectory(Path.Combine(AppData, "Settings", "PrintTemplates"))
        For Each F As String In Directory.GetFiles(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PrintTemplates"))
            File.Copy(F, Path.Combine(AppData, "Settings", "PrintTemplates", Path.GetFileName(F)))
        Next
    End Sub

    ''' <summary>
    ''' Both trees are removed recursively, taking the printed pages, the CSV and the database with
    ''' them.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(AppData, True)
        Directory.Delete(Data, True)
    End Sub

    ''' <summary>
    ''' With throwOnError True, a name missing from the RTISub assembly raises an exception at once
    ''' instead of giving Nothing.
    ''' </summary>
    Private Shared Function Friendly(ByVal Name As String) As Type
        Return GetType(RTISub.cP45Import).Assembly.GetType(Name, True)
    End Function

    ''' <summary>Runs a job as the program runs it, with its database open in My.Application.</summary>
    Private Sub AsProgram(ByVal Job As Action)
        PayrollDb.Within(Sub()
                             ' My.Application is reached through MyProject's static Application
                             ' property, with binding flags that find it whether or not it is
                             ' public. Its DataCon and AdvSetting fields are filled before Job
                             ' runs, so the forms and importers find this test's database and user
                             ' settings.
                             Dim App As Object = Friendly("RTISub.My.MyProject").GetProperty("Application", BindingFlags.Static Or BindingFlags.NonPublic Or BindingFlags.Public).GetValue(Nothing)
                             App.GetType().GetField("DataCon").SetValue(App, DC)
                             App.GetType().GetField("AdvSetting").SetValue(App, New VELROLIXAdvancedSettings.AdvSettings("RTIPRO1", Path.Combine(AppData, "Settings", "xml", "UserSettings.xml"), DBFile, False))
                             Job()
                         End Sub)
    End Sub

    Private Function Printed() As String()
        ' Only file names are kept, sorted because Directory.GetFiles promises no order; the P60
        ' test relies on that order, with Hand before Worker. If nothing was printed the folder
        ' may be absent, and GetFiles then throws.
        Dim P() As String = Directory.GetFiles(Path.Combine(AppData, "Printed Forms"), "*.png").Select(Function(F) Path.GetFileName(F)).ToArray()
        Array.Sort(P)
        Return P
    End Function

    Private Function CSV(ByVal ParamArray Lines() As String) As String
        ' Each call overwrites the same file in this instance's data folder.
        Dim F As String = Path.Combine(Data, "forms.csv")
        File.WriteAllLines(F, Lines)
        Return F
    End Function

    <Fact>
    Public Sub P45ForALeaverIsPrintedOnThePlainPaperForm()
        ' Week1/Month1 and Week No are left empty in the row, which the blank-box check below
        ' relies on.
        Dim F As String = CSV("NINO,Title,Forename,Surname,Address 1,Address 2,Address 3,Address 4,Postcode,Birthdate,Gender,PayID,Tax Code,Week1/Month1,Week No,Month No,P11 Total Pay To Date,P11 Tax To Date,Total Pay In This Employment,Total Tax In This Employment,Has Student Loan,Leaving Date,P45 Date",
                              "ab123456c,MR,John,Leaver,1 High Street,Town,,,AB1 2CD,01/02/1980,M,E001,1257L,,,9,30000.00,3500.00,30000.00,3500.00,Y,31/12/2025,02/01/2026")
        Dim OK As Boolean
        AsProgram(Sub()
                      ' The date format matches the CSV's dd/mm/yyyy birth, leaving and P45 dates.
                      Dim Imp As New RTISub.cP45Import With {.CSV_Delimeter = ",", .CSV_IncHdrs = True, .CSV_DateForm = "dd/mm/yyyy"}
                      OK = Imp.PrintData(F, PRID, True, "Acme Ltd")
                  End Sub)
        Assert.True(OK)
        ' Three parts of one P45: 1A, 2 and 3.
        Assert.Equal(3, Printed().Length)
        Assert.All(Printed(), Sub(N) Assert.StartsWith("P45FULL Leaver John ", N))
        For Each N As String In Printed()
            Dim Pg As String = Path.Combine(AppData, "Printed Forms", N)
            ' Boxes are in millimetres on a 150 dpi page, skipping 1 mm at each edge. For example,
            ' X 100 and W 26 scan pixel columns CInt(101*150/25.4) = 596 to CInt(125*150/25.4) =
            ' 738.
            Assert.True(TemplatePrinterTests.Inked(Pg, 100, 26, 50, 8), "NINO on " & N)
            Assert.True(TemplatePrinterTests.Inked(Pg, 35, 43, 70, 8), "surname on " & N)
            ' Nothing is printed in a box the row leaves blank (week number).
            Assert.False(TemplatePrinterTests.Inked(Pg, 10, 94, 15, 8), "week number on " & N)
        Next
    End Sub

    <Fact>
    Public Sub P60sArePrintedForTwoEmployeesAndOneWithoutANINOIsReported()
        ' The third row has an empty NINO, so only two pages are expected.
        Dim F As String = CSV("NINO,Surname,Forename,PayID,Tax Code,Pay In This Employment,Tax In This Employment,NI Letter,Employee NICs",
                              "AB123456C,Worker,Ann,E001,1257L,20000.00,2000.00,A,594.40",
                              "AB654321D,Hand,Bob,E002,1257L,18000.00,1600.00,A,434.40",
                              ",Newstart,Cy,E003,1257L,5000.00,0.00,A,0.00")
        Dim OK As Boolean
        Dim Reported As New List(Of String)
        AsProgram(Sub()
                      ' This is a Windows Forms timer, so it ticks only while messages are pumped,
                      ' as a shown dialog does. Each tick harvests every open frmExc's rows and
                      ' closes it, so the report window cannot hold up PrintData.
                      Dim T As New Timer With {.Interval = 200}
                      AddHandler T.Tick, Sub()
                                             ' ToList copies the open forms first, because closing
                                             ' one inside the loop changes Application.OpenForms.
                                             For Each Frm As VELROLIXBase.frmExc In Application.OpenForms.OfType(Of VELROLIXBase.frmExc).ToList()
                                                 For Each I As ListViewItem In Frm.lvExcs.Items
                                                     Reported.Add(I.Text & ": " & I.SubItems(1).Text)
                                                 Next
                                                 Frm.Close()
                                             Next
                                         End Sub
                      T.Start()
                      ' No date format is set because this CSV carries no dates.
                      Dim Imp As New RTISub.cP60Import With {.UseTaxYearEnd = 2026, .CSV_Delimeter = ",", .CSV_IncHdrs = True}
                      OK = Imp.PrintData(F, PRID, True, "Acme Ltd")
                      T.Stop()
                  End Sub)
        Assert.True(OK)
        ' The two employees with a NINO give one page each; the one without prints nothing and is
        ' only reported.
        Assert.Equal(2, Printed().Length)
        Assert.StartsWith("P60 Hand Bob ", Printed()(0))
        Assert.StartsWith("P60 Worker Ann ", Printed()(1))
        Assert.Equal({"4: No National Insurance number for Cy Newstart: the P60 was not printed"}, Reported.ToArray())
    End Sub

    Private Shared Function Ctl(ByVal F As Form, ByVal Name As String) As Control
        ' Find searches all nested controls; with no match, index 0 throws, so a renamed control
        ' fails the test.
        Return F.Controls.Find(Name, True)(0)
    End Function

    <Fact>
    Public Sub InactivityReportListsThePayrollsWithAGapAndTakesThemToTheirEPS()
        Dim PR As New VELROLIXDataClasses.Payroll
        PR.InitNew(False)
        PR.payrollName = "Bravo Ltd" : PR.HMRCOfficeNo = "456" : PR.HMRCOfficeRef = "CD12345"
        ' A second payroll with no payments, so the report has two schemes to list.
        DC.SavePayroll(PR)
        Dim Listed As New List(Of String), InEPS As New List(Of String), Shown As New List(Of String), XML As New List(Of String)
        AsProgram(Sub()
                      Dim T As New Timer With {.Interval = 200}
                      AddHandler T.Tick, Sub()
                                             For Each Frm As Form In Application.OpenForms.Cast(Of Form).ToList()
                                                 ' The message box's form is matched by its type
                                                 ' name, and its text is read from a non-public
                                                 ' field, because neither is reached through a public
                                                 ' type.
                                                 If Frm.GetType().Name = "MessageBoxForm" Then
                                                     Shown.Add(Frm.Text & ": " & CStr(Frm.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Frm)))
                                                     Frm.Close()
                                                 ElseIf TypeOf Frm Is ElriLor.MEPS AndAlso InEPS.Count = 0 Then
                                                     For Each I As ListViewItem In CType(Ctl(Frm, "lvAll"), ListView).Items
                                                         InEPS.Add(I.Text & " " & I.SubItems(1).Text)
                                                     Next
                                                     For Each I As ListViewItem In CType(Ctl(Frm, "lvFiltered"), ListView).Items
                                                         I.Checked = True
                                                     Next
                                                     ' Clicked once this tick is over, so the next ones close its message boxes.
                                                     Dim M As Form = Frm
                                                     ' The fifth column of each lvAll row is then
                                                     ' collected as that payroll's generated XML, which
                                                     ' the assertions search.
                                                     M.BeginInvoke(Sub()
                                                                       CType(Ctl(M, "GFileBtn"), Button).PerformClick()
                                                                       For Each I As ListViewItem In CType(Ctl(M, "lvAll"), ListView).Items
                                                                           XML.Add(I.SubItems(4).Text)
                                                                       Next
                                                                       M.Close()
                                                                   End Sub)
                                                 End If
                                             Next
                                         End Sub
                      T.Start()
                      Dim F As New RTISub.reportPOI
                      F.Show()
                      ' 05/05/2025 is the end of the first tax month of 2025-26, which gives the
                      ' expected period 2025-04-06 to 2025-05-05 and RelatedTaxYear 25-26.
                      Ctl(F, "endDay").Text = "05" : Ctl(F, "endMonth").Text = "05" : Ctl(F, "endYear").Text = "2025"
                      CType(Ctl(F, "listBtn"), Button).PerformClick()
                      For Each I As ListViewItem In CType(Ctl(F, "lvRptF"), ListView).Items
                          Listed.Add(I.Text & " " & I.SubItems(1).Text)
                          ' Every listed row is checked, so genBtn takes both payrolls to the EPS
                          ' form.
                          I.Checked = True
                      Next
                      CType(Ctl(F, "genBtn"), Button).PerformClick()
                      T.Stop()
                      F.Close()
                  End Sub)
        ' The listing order is not under test, so both lists are sorted before comparing.
        Listed.Sort() : InEPS.Sort()
        Assert.Equal({"123/AB45678 Acme Ltd", "456/CD12345 Bravo Ltd"}, Listed.ToArray())
        Assert.Equal({"123/AB45678 Acme Ltd", "456/CD12345 Bravo Ltd"}, InEPS.ToArray())
        Assert.Equal({"Generate File: The EPS files were successfully generated and are now ready to view or submit."}, Shown.ToArray())
        ' Each EPS says the scheme paid nobody from the start to the end of the tax month.
        Assert.Equal(2, XML.Count)
        Assert.All(XML, Sub(X) Assert.Contains("<NoPaymentForPeriod>yes</NoPaymentForPeriod><NoPaymentDates><From>2025-04-06</From><To>2025-05-05</To></NoPaymentDates><RelatedTaxYear>25-26</RelatedTaxYear>", X))
    End Sub

    <Fact>
    Public Sub ReportsMenuOpensTheEmploymentAllowanceReportOfSchemesNotYetClaimed()
        Dim PR As VELROLIXDataClasses.Payroll = DC.GetPayroll(PRID)
        ' Marking the scheme as applicable and not yet claimed is what puts it on the report; it
        ' is the only payroll in this instance's database.
        PR.EAApplicable = "Y" : PR.EAClaimed = "N"
        DC.SavePayroll(PR)
        Dim Listed As New List(Of String)
        AsProgram(Sub()
                      Dim T As New Timer With {.Interval = 200}
                      AddHandler T.Tick, Sub()
                                             For Each Frm As RTISub.reportEA In Application.OpenForms.OfType(Of RTISub.reportEA).ToList()
                                                 ' The list is built inside the tick because the menu
                                                 ' click opens the report and returns only when it
                                                 ' closes.
                                                 CType(Ctl(Frm, "listBtn"), Button).PerformClick()
                                                 For Each I As ListViewItem In CType(Ctl(Frm, "lvRptF"), ListView).Items
                                                     Listed.Add(I.Text & " " & I.SubItems(1).Text)
                                                 Next
                                                 Frm.Close()
                                             Next
                                         End Sub
                      T.Start()
                      ' The nonPublic argument lets Activator use a constructor that is not
                      ' public. The window is never shown; PerformClick on its menu item still
                      ' runs the handler.
                      Dim Main As Form = Activator.CreateInstance(Friendly("RTISub.mainMenu"), True)
                      Dim Reports As ToolStripMenuItem = CType(Ctl(Main, "MainMenu1"), MenuStrip).Items("ReportsToolStripMenuItem")
                      Reports.DropDownItems("EmploymentAllowanceToolStripMenuItem").PerformClick()
                      T.Stop()
                  End Sub)
        Assert.Equal({"123/AB45678 Acme Ltd"}, Listed.ToArray())
    End Sub

End Class
