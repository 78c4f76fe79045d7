Imports System.IO
Imports NPOI.XSSF.UserModel
Imports Xunit

''' <summary>
''' The NEST jobs as the program joins them: employers imported from a sheet through 011's RefsCol
''' (the NEST employers form's Import) and edited in 009's form; workers enrolled and contributions
''' updated through 014's NEST imports, sent by cNESTSubmit to the NEST stand-in and recorded.
''' </summary>
Partial Public Class NestTests
    Implements IDisposable

    ''' <summary>
    ''' The field is Shared, so the NEST service starts once when the class's shared fields are
    ''' first initialised. Every test, including those in the other part of this partial class, then
    ''' posts to the same root.
    ''' </summary>
    Private Shared ReadOnly Server As String = StartService()
    ''' <summary>
    ''' Each test instance gets its own folder, so tests never share settings or sheets. The folder
    ''' name is a hyphen-free GUID, which keeps it usable inside the backslash-joined paths the
    ''' constructor builds. Dispose deletes it.
    ''' </summary>
    Private ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "NestTests" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Each instance opens a fresh database from PayrollDb.Upgraded(), so imported employers never
    ''' carry over between tests.
    ''' </summary>
    Private ReadOnly DC As New AlveNia.DataConnection(PayrollDb.Upgraded(), "secret")
    ''' <summary>
    ''' The header row comes first, so the first employer sits on sheet row 2. That is why a refused
    ''' row's message starts with "2" in AnEmployerWithAnEmptyReferenceIsRefused.
    ''' </summary>
    Private ReadOnly Employers As String()() = {
        New String() {"NEST Employer Reference Number", "Organisation Name", "NEST Username", "NEST Password", "PAYE Ref"},
        New String() {"EMP123456789", "Acme Widgets Ltd", "acme.user", "Secret1", "123/AB456"},
        New String() {"EMP987654321", "Bolt Co", "bolt.user", "Secret2", "321/ZX9"}}

    ''' <summary>
    ''' Returns the service root plus "nest/". Submit hands this to SubmitFile together with an
    ''' endpoint name such as "EnrolWorkers".
    ''' </summary>
    Private Shared Function StartService() As String
        Dim Root As String = Returns.FreeLoopback()
        NestService.NestService.Start(Root)
        Return Root & "nest/"
    End Function

    ''' <summary>
    ''' Builds the Settings\xml folder under Dir. RegExps.xml is copied from the repository, and
    ''' Settings.xml and UserSettings.xml are written holding only an empty HSDRTI root.
    ''' </summary>
    Public Sub New()
        ' The settings the program keeps under its data folder, laid out as 014 names them.
        Dim Xml As String = Dir & "\Settings\xml\"
        Directory.CreateDirectory(Xml)
        ' Starts at the test binary's folder and climbs one parent at a time. It stops at the
        ' first ancestor whose data folder holds RegExps.xml.
        Dim Root As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        Do Until File.Exists(Path.Combine(Root.FullName, "data", "RegExps.xml"))
            Root = Root.Parent
        Loop
        File.Copy(Path.Combine(Root.FullName, "data", "RegExps.xml"), Xml & "RegExps.xml")
        File.WriteAllText(Xml & "Settings.xml", "<HSDRTI/>")
        File.WriteAllText(Xml & "UserSettings.xml", "<HSDRTI/>")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The delete is recursive and removes the sheet, the CSVs and the generated files
        ' together.
        Directory.Delete(Dir, True)
    End Sub

    ''' <summary>
    ''' Rows(0) becomes sheet row 0, the first row Excel shows. Every call writes to the same
    ''' employers.xlsx, and FileMode.Create replaces any earlier sheet.
    ''' </summary>
    Private Function Sheet(Rows As String()()) As String
        Dim F As String = Path.Combine(Dir, "employers.xlsx")
        Dim WB As New XSSFWorkbook
        Dim WS = WB.CreateSheet("Employers")
        For R As Integer = 0 To Rows.Length - 1
            Dim SR = WS.CreateRow(R)
            For C As Integer = 0 To Rows(R).Length - 1
                SR.CreateCell(C).SetCellValue(Rows(R)(C))
            Next
        Next
        Using FS As New FileStream(F, FileMode.Create)
            WB.Write(FS, False)
        End Using
        Return F
    End Function

    ' Answers the dialogs a job shows, as the user would (Yes to the import, OK to the messages), and
    ' keeps the exceptions listed.
    Private Function Answering(Of T)(Job As Func(Of T), Optional Excs As List(Of String) = Nothing) As T
        ' This is a Windows Forms timer, so Tick runs on the UI thread. Job runs on that thread
        ' too, and the modal dialogs it opens pump messages, so the ticks still fire while a
        ' dialog waits and can answer it.
        Dim Tmr As New Timer With {.Interval = 100}
        AddHandler Tmr.Tick, Sub()
                                 ' The list is snapshotted with ToArray because closing a form
                                 ' changes Application.OpenForms during the loop.
                                 For Each F As Form In Application.OpenForms.Cast(Of Form).ToArray()
                                     If TypeOf F Is VELROLIXBase.frmExc Then
                                         ' Each listed exception is kept as its first column, a
                                         ' space and its second column. An example is "2 Invalid
                                         ' or missing [NEST Employer Reference Number]."
                                         For Each I As ListViewItem In DirectCast(F, VELROLIXBase.frmExc).lvExcs.Items
                                             If Excs IsNot Nothing Then Excs.Add(I.Text & " " & I.SubItems(1).Text)
                                         Next
                                         F.Close()
                                     ElseIf F.Modal Then
                                         ' Only the form's direct child buttons are searched. The
                                         ' first one reading Yes or OK, with or without its "&"
                                         ' accelerator, is clicked. A modal form with no such
                                         ' button is left open.
                                         Dim B = F.Controls.OfType(Of Button).FirstOrDefault(Function(X) {"Yes", "&Yes", "OK", "&OK"}.Contains(X.Text))
                                         If B IsNot Nothing Then B.PerformClick()
                                     End If
                                 Next
                             End Sub
        Tmr.Start()
        Try
            Return Job()
        Finally
            ' Stopping the timer in Finally means it stops answering forms even when Job throws.
            Tmr.Stop()
        End Try
    End Function

    ''' <summary>
    ''' The import writes into Into when one is given, otherwise into this instance's DC. AndAlso
    ''' runs ImportData only after Validate passes, so a refused sheet returns False and imports
    ''' nothing.
    ''' </summary>
    Private Function ImportEmployers(Rows As String()(), Optional Excs As List(Of String) = Nothing, Optional Into As AlveNia.DataConnection = Nothing) As Boolean
        Dim Refs As New ValneRia.RefsCol(Dir, "", Nothing, Dir, If(Into, DC), "", "RTISUB")
        Refs.OpenDoc(Sheet(Rows))
        Return Answering(Function() Refs.Validate(New ProgressBar, New Label) AndAlso Refs.ImportData(), Excs)
    End Function

    Private Function Ctl(Of T As Control)(F As Form, Name As String) As T
        ' Find searches nested containers. A missing name throws on the (0) index, and a control
        ' of another type fails the cast.
        Return DirectCast(F.Controls.Find(Name, True)(0), T)
    End Function

    <Fact>
    Public Sub EmployersImportedFromASheetAndOneEditedInTheForm()
        Assert.True(ImportEmployers(Employers))

        Dim Frm As New TorneTia.NESTEmployers With {.DataCon = DC}
        Frm.Show()
        Frm.PrepForm()
        Dim LV As ListView = Ctl(Of ListView)(Frm, "lvEmps")
        ' The names are sorted before comparing, so the list view's own order does not matter.
        Assert.Equal({"Acme Widgets Ltd", "Bolt Co"}, LV.Items.Cast(Of ListViewItem).Select(Function(I) I.Text).OrderBy(Function(S) S).ToArray())

        ' PopulateNestIDList is keyed by NEST employer reference, and its value is the stored
        ' employer's ID.
        Dim ID As Long = CLng(DC.PopulateNestIDList()("EMP123456789"))
        Frm.ShowEmployer(ID)
        ' The credentials the import stored encrypted come back plain in the form.
        Assert.Equal("acme.user", Ctl(Of TextBox)(Frm, "NESTUserID").Text)
        ' The office number is the part of the sheet's PAYE Ref before the slash.
        Assert.Equal("123", Ctl(Of TextBox)(Frm, "PAYEOffNo").Text)
        Ctl(Of TextBox)(Frm, "OrganizationName").Text = "Acme Widgets (North) Ltd"
        ' The Save click runs under Answering so any confirmation it raises is answered OK instead
        ' of blocking the test.
        Answering(Function()
                      Ctl(Of Button)(Frm, "SaveBtn").PerformClick()
                      Return True
                  End Function)
        Frm.Close()

        Dim Saved = DC.GetNestEmployer(ID)
        Assert.Equal("Acme Widgets (North) Ltd", Saved.OrganizationName)
        ' The stored user ID differs from the plain value the form showed, because only the form
        ' decrypts it.
        Assert.NotEqual("acme.user", Saved.NESTUserID)
        ' Still two employers, so the edit updated the existing record rather than adding one.
        Assert.Equal(2, DC.PopulateNestIDList().Count)
    End Sub

    <Fact>
    Public Sub AnEmployerWithAnEmptyReferenceIsRefused()
        Dim Excs As New List(Of String)
        ' There is one data row with a blank reference. It is sheet row 2, which gives the leading
        ' "2" in the expected message.
        Assert.False(ImportEmployers({Employers(0), New String() {"", "No Ref Ltd", "x.user", "Secret3", "123/AB1"}}, Excs))
        Assert.Equal({"2 Invalid or missing [NEST Employer Reference Number]."}, Excs)
        Assert.Empty(DC.PopulateNestIDList())
    End Sub

    ' Two workers of the first employer enrolled, then their contributions (monthly).
    Private Shared ReadOnly Enrol As String = "NEST Employer Ref,Title,Forename,Surname,Date Of Birth,NI Number,Address 1,Town Or City,PostCode,Country Name,Gender,Enrolment Type,Group Name,Payment Source,Start Date,Is Member Overseas National Awaiting NI Number" & vbLf &
            "EMP123456789,MR,John,Smith,01/02/1980,AB123456C,1 High St,Leeds,LS1 1AA,UK,Male,AE,Staff,Payroll,01/04/2025,N" & vbLf &
            "EMP123456789,Mrs,Jane,Jones,03/04/1985,CE654321A,2 Low St,Leeds,LS2 2BB,UK,F,AE,Staff,Payroll,01/04/2025,N"
    ''' <summary>
    ''' Both rows are monthly (M1). Their contributions add up to 60 + 40 + 45 + 30 = 175.00, the
    ''' schedule total checked at the end of the send test.
    ''' </summary>
    Private Shared ReadOnly Update As String = "NEST Employer Ref,Payment Source,Frequency,Earnings Period End Date,Earnings Period Start Date,Payment Due Date,Surname,NI Number,Pensionable Earnings,Employer Contribution,Member Contribution" & vbLf &
            "EMP123456789,Payroll,M1,30/04/2025,01/04/2025,22/05/2025,Smith,AB123456C,2000.00,60.00,40.00" & vbLf &
            "EMP123456789,Payroll,M1,30/04/2025,01/04/2025,22/05/2025,Jones,CE654321A,1500.00,45.00,30.00"

    ' One import sent as 017's RefsCol sends it: validated, files generated and stored on the NEST
    ' connection, submitted; the response handed to OnAnswer.
    Private Function Submit(Imp As ElriLor.cNESTBase, Csv As String, Typ As String, Endpoint As String, OnAnswer As VELROLIXSubmitter.cNESTSubmit.ProcessFile) As String
        Dim F As String = Path.Combine(Dir, Typ & ".csv")
        File.WriteAllText(F, Csv)
        Imp.DataCon = DC
        Imp.AppDataPath = Dir
        Imp.NESTAEFolder = Path.Combine(Dir, "NESTAE")
        ' The comma delimiter, the headings flag and the day-first date format match the CSV
        ' constants above.
        Imp.CSV_Delimeter = "," : Imp.CSV_IncHdrs = True : Imp.CSV_DateForm = "dd/mm/yyyy"
        Imp.PB = New ProgressBar : Imp.Lbl = New Label
        Dim Excs As New List(Of String)
        ' The sheet is processed under Answering, and any exception it lists fails the send before
        ' a file is generated.
        Answering(Function() Imp.ProcessSheet2013(F, False, True), Excs)
        Assert.Empty(Excs)
        Dim AEFiles(), EmpRef(), UIDs(), Pwds(), Names(), Rec(), Errs(), Subs() As String
        Dim NoRecs(), SubIDs(), Owners() As Long
        Dim IsRA() As Boolean = Nothing
        Dim Lst As List(Of ListViewItem) = Nothing
        DC.OpenNestDBCon()
        ' GenerateFile fills the arrays declared above, one entry per generated file. The Nest
        ' database connection has to be open around the call.
        Dim XML() As String = Imp.GenerateFile(DC, AEFiles, NoRecs, EmpRef, UIDs, Pwds, SubIDs, Typ, Owners, Names, False, "", False, "")
        DC.CloseNestDBCon()
        ' A single file holding both CSV rows is expected.
        Assert.Equal({2L}, NoRecs)
        ' The generated XML is posted to Server plus Endpoint. Rec receives the path of each
        ' response file, and OnAnswer is passed through for the response.
        Assert.True(VELROLIXSubmitter.cNESTSubmit.SubmitFile(Server, Endpoint, AEFiles, UIDs, Pwds, "RTI", "1.0", XML, False, False, "", NoRecs, "", "", "", True, "", "",
            EmpRef, Rec, Typ, OnAnswer, IsRA, False, SubIDs, Nothing, Owners, Errs, Subs, Names, Lst, "", Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing))
        Assert.Equal({True}, IsRA)
        ' Returns the path of the first file's response, which the test reads back from disk.
        Return Rec(0)
    End Function

    <Fact>
    Public Sub TwoWorkersEnrolledThenTheirContributionsSentAndTheScheduleRecorded()
        Assert.True(ImportEmployers(Employers))
        ' The enrolment is sent with no call-back, so its response is only checked for two members
        ' enrolled.
        Dim EnrolRec As String = Submit(New ElriLor.cNESTEnrEmpImport, Enrol, "NstEnrlWrk", "EnrolWorkers", Nothing)
        Assert.Contains("<ewp:MembersEnrolled>2</ewp:MembersEnrolled>", File.ReadAllText(EnrolRec))

        ' The stand-in answers with the schedule; the program's call-back stores it, as 017's
        ' NESTMods.ProcessNESTFile does.
        Dim Store As VELROLIXSubmitter.cNESTSubmit.ProcessFile =
            Sub(Typ, Rec, Owner)
                Dim X As New Xml.XmlDocument
                X.Load(Rec)
                ' V matches elements by local-name() so namespace prefixes are ignored. It reads
                ' the first match in document order.
                Dim V = Function(N As String) X.SelectSingleNode("//*[local-name()='" & N & "']").InnerText
                DC.OpenNestDBCon()
                ' Val parses the leading number with a dot as the decimal separator and yields 0
                ' for text it cannot read. CDec then gives the decimal that is stored.
                DC.SaveNESTContSchedule(V("NESTEmployerReferenceNumber"), V("ScheduleRefNumber"), CDec(Val(V("TotalAmountPayable"))), "AWAITING_APPROVAL",
                                        V("EarningsPeriodEndDate"), V("EarningsPeriodStartDate"), V("DueDate"), V("PaymentSourceName"), V("PaymentFrequency"))
                DC.CloseNestDBCon()
            End Sub
        Dim UpdRec As String = Submit(New ElriLor.cNESTUpdContImport, Update, "NstUpdCnts", "UpdateContributions", Store)
        ' The contributions response must hold no msg:Record element.
        Assert.DoesNotContain("msg:Record", File.ReadAllText(UpdRec))

        Dim LV As New ListView
        DC.ListContSchedules(LV, "", "", "", "")
        ' Only the first three characters of the schedule reference are compared. The pound sign
        ' is stripped, so 175.00 is checked independent of currency formatting.
        Assert.Equal({"EMP123456789", "Acme Widgets Ltd", "SCH", "175.00", "AWAITING_APPROVAL"},
                     {LV.Items(0).Text, LV.Items(0).SubItems(1).Text, Left(LV.Items(0).SubItems(2).Text, 3), LV.Items(0).SubItems(3).Text.Replace("£", ""), LV.Items(0).SubItems(5).Text})
    End Sub

End Class
