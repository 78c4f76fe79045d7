Imports System.IO
Imports Mono.Data.Sqlite
Imports Xunit

' The program keeps its settings in shared modules and message boxes are found among all open
' forms: the jobs run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The FPS group of mainMenu as its handlers run it: documents opened in RefsCol, validated by
''' cFPSImport.ProcessSheet2013, submitted through FPS13 or MPFPS13 to the gateway stand-in, the
''' receipt viewed.
''' </summary>
Public Class FpsJobsTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit makes a new instance of this class for each test, so each test starts with a FpsApp of
    ''' its own and Dispose releases it when the test ends.
    ''' </summary>
    Private ReadOnly A As New FpsApp

    Public Sub Dispose() Implements IDisposable.Dispose
        A.Dispose()
    End Sub

    ''' <summary>RefsCol.SubmitData as SubmitFPS calls it, FPS13 answered: the first payroll, generate, submit.</summary>
    Private Sub SubmitOnePayroll()
        ' True is passed as the last argument of SubmitData, as SubmitFPS passes it; the handler
        ' returns early for any form not named FPS13.
        A.Run(Sub() A.Refs.SubmitData(A.PB, A.Lbl, Nothing, True),
              Sub(F)
                  If F.Name <> "FPS13" Then Return
                  ' Index 0 picks the first payroll, and GFileBtn is clicked before SubFileBtn
                  ' because a file must be generated before it can be submitted.
                  CType(F.Controls.Find("lstPayroll", True)(0), ComboBox).SelectedIndex = 0
                  FpsApp.Click(F, "GFileBtn", "SubFileBtn")
              End Sub)
    End Sub

    <Fact>
    Public Sub SheetOfThreeIsValidatedSubmittedAndItsReceiptViewed()
        ' The sheet is opened with no dialog, so Shown must hold exactly one entry, Validate Data;
        ' an error found during validation fails the test here, before any submit.
        A.Refs.OpenDoc(A.Sheet("Three", FpsApp.Three))
        A.Run(Sub() A.Refs.Validate(A.PB, A.Lbl))
        Assert.Equal({"Validate Data"}, A.Shown.ToArray())
        SubmitOnePayroll()
        Dim D As RTISub.RefsCol.Ref = A.Docs().Single()
        ' The failure message carries every message shown and the submit log, so a failed
        ' submission shows why.
        Assert.True(D.Status = RTISub.RefsCol.Ref.DocStatus.Submitted, String.Join("; ", A.Shown) & vbLf & A.SubmitLog())
        Dim Rec As New XmlDocument
        ' RecFile(0) is the receipt of the first submission; in GovTalk a Qualifier of response
        ' marks a completed reply, as opposed to error.
        Rec.Load(D.RecFile(0))
        Assert.Equal("response", Rec.GetElementsByTagName("Qualifier")(0).InnerText)
        Dim Viewed As String = Nothing
        ' ViewRec(False) opens the receipt in a form; its caption is recorded and the form is
        ' closed so it does not stay open into the later steps.
        A.Run(Sub() A.Refs.ViewRec(False), Sub(F)
                                              Viewed = F.Text
                                              F.Close()
                                          End Sub)
        Assert.NotNull(Viewed)
        ' Submission History > View Submission opens the document sent, FPS13 long closed.
        Assert.Contains("JK112233D", History.ViewSubmission(AddressOf A.Run))
    End Sub

    <Fact>
    Public Sub CsvWithItsOptionsIsValidatedAndSubmitted()
        ' Opening a CSV shows its options form before any document is added; the handler sets both
        ' boxes and then moves on with NextBtn.
        A.Run(Sub() A.Refs.OpenCSVDoc(A.Csv("Three", FpsApp.Three)),
              Sub(F)
                  ' CSVProps: comma separated, with headings.
                  CType(F.Controls.Find("chkDataIncHdrs", True)(0), CheckBox).Checked = True
                  CType(F.Controls.Find("chkComma", True)(0), CheckBox).Checked = True
                  FpsApp.Click(F, "NextBtn")
              End Sub)
        ' Single fails if the CSV gave no document or more than one.
        Dim D As RTISub.RefsCol.Ref = A.Docs().Single()
        Assert.True(D.IsCSV)
        A.Run(Sub() A.Refs.Validate(A.PB, A.Lbl))
        Assert.Equal(RTISub.RefsCol.Ref.DocStatus.Validated, D.Status)
        Assert.Equal(3, CInt(D.FPSImporter.RC))
        SubmitOnePayroll()
        Assert.True(D.Status = RTISub.RefsCol.Ref.DocStatus.Submitted, String.Join("; ", A.Shown) & vbLf & A.SubmitLog())
    End Sub

    <Fact>
    Public Sub MissingNinoAndBadDateAreBothReportedAndNothingIsSubmitted()
        ' ToArray gives a new outer array, and rows 1 and 2 are replaced with new rows before any
        ' cell is changed, so FpsApp.Three keeps its own rows for the other tests.
        Dim Rows = FpsApp.Three.ToArray()
        ' Without a NINO the employee must be known by an address: this one has none.
        Rows(1) = FpsApp.Emp("", "Amir", "Khan", "E002", "2000.00", "200.00")
        ' Cells 4 and 5 are emptied as well; with the NINO also blank, this row must produce the
        ' address-line error asserted below.
        Rows(1)(4) = "" : Rows(1)(5) = ""
        ' February has no 31st, so this row must produce the [Birth Date] format error.
        Rows(2) = FpsApp.Emp("JK112233D", "Lucy", "Brown", "E003", "2500.00", "300.00", "31/02/1980")
        A.Refs.OpenDoc(A.Sheet("Bad", Rows))
        A.Run(Sub() A.Refs.Validate(A.PB, A.Lbl))
        Dim D As RTISub.RefsCol.Ref = A.Docs().Single()
        Assert.Equal(RTISub.RefsCol.Ref.DocStatus.Errored, D.Status)
        ' The prefix is the array index plus 2: Rows(1) is reported as 3 and Rows(2) as 4.
        Assert.Contains("3: At least 2 address lines are required if [NI Number] is not supplied.", A.Shown)
        Assert.Contains("4: [Birth Date] is not in correct date format", A.Shown)
        ' Shown is cleared so that the next assertion sees only what the submit attempt shows.
        A.Shown.Clear()
        ' No handler is passed because, with the document errored, only the Submit Data message is
        ' expected and no submission form.
        A.Run(Sub() A.Refs.SubmitData(A.PB, A.Lbl, Nothing, True))
        Assert.Equal({"Submit Data"}, A.Shown.ToArray())
        ' An empty UserDocs/FPS folder shows that no FPS file was generated for the errored
        ' document.
        Assert.Empty(Directory.GetFiles(FpsApp.Data & "/UserDocs/FPS", "*.xml"))
    End Sub

    <Fact>
    Public Sub TwoPayrollsFromTheSheetGoThroughMPFPS13()
        ' With this setting on, payrolls are taken from the sheet's PAYE Ref column instead of
        ' being chosen in a form.
        A.App.AdvSetting.UsePAYERefFromSS = True
        ' Rows 1 and 3 share 123/AB45678, so the three employees fall into two payrolls, which is
        ' why SubmitData opens MPFPS13 below.
        A.Refs.OpenDoc(A.Sheet("Two payrolls", FpsApp.Three, "PAYE Ref", {"123/AB45678", "456/CD12345", "123/AB45678"}))
        A.Run(Sub() A.Refs.Validate(A.PB, A.Lbl))
        Dim D As RTISub.RefsCol.Ref = A.Docs().Single()
        Assert.True(D.Status = RTISub.RefsCol.Ref.DocStatus.Validated, String.Join("; ", A.Shown))
        Dim Listed As Integer = 0
        A.Run(Sub() A.Refs.SubmitData(A.PB, A.Lbl, Nothing, True),
              Sub(F)
                  If F.Name <> "MPFPS13" Then Return
                  Listed = CType(F.Controls.Find("lvFiltered", True)(0), ListView).Items.Count
                  ' The listed count is read before the clicks; SABtn, GFileBtn and SubFileBtn are
                  ' then pressed in that order.
                  FpsApp.Click(F, "SABtn", "GFileBtn", "SubFileBtn")
              End Sub)
        Assert.Equal(2, Listed)
        Assert.True(D.Status = RTISub.RefsCol.Ref.DocStatus.Submitted, String.Join("; ", A.Shown) & vbLf & A.SubmitLog())
        ' There must be one non-empty receipt for each of the two payrolls sent.
        Assert.Equal(2, D.RecFile.Count(Function(R) R <> ""))
    End Sub

    <Fact>
    Public Sub AutomaticRouteValidatesGeneratesAndSubmits()
        ' PRO with AutoProcess: mainMenu's Import File runs AutoExistFPSDoc (validate with the FPSAuto
        ' details, generate, AutoSub).
        FpsApp.App.AdvSetting.AutoProcess = True
        ' The path is kept so that the open-file dialog handler below can type it into the name
        ' box.
        Dim F As String = A.Sheet("Auto", FpsApp.Three)
        ' mainMenu is reached through the non-public static Forms property of RTISub.My.MyProject,
        ' which is VB's My.Forms default instance, so the form shown is the one the program itself
        ' uses.
        Dim MM As Form = CType(GetType(RTISub.RefsCol).Assembly.GetType("RTISub.My.MyProject").GetProperty("Forms", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic).GetValue(Nothing).mainMenu, Form)
        MM.Show()
        ' The handler meets two kinds of form: FPSAuto, where the first payroll is chosen and
        ' GFileBtn clicked, and otherwise the open-file dialog.
        A.Run(Sub() CType(MM.Controls.Find("FPSExsDocBtn", True)(0), Button).PerformClick(),
              Sub(D)
                  If D.Name = "FPSAuto" Then
                      CType(D.Controls.Find("lstPayroll", True)(0), ComboBox).SelectedIndex = 0
                      FpsApp.Click(D, "GFileBtn")
                  Else
                      ' The open file dialog: the file's name typed in, then Open.
                      Dim All = Inside(D).ToArray()
                      ' The name box is taken to be the first ComboBox with DropDown style among
                      ' all the dialog's nested controls.
                      All.OfType(Of ComboBox).First(Function(C) C.DropDownStyle = ComboBoxStyle.DropDown).Text = F
                      Dim Open As Button = All.OfType(Of Button).First(Function(B) B.Text = "Open")
                      ' The click is posted with BeginInvoke, so it runs after the handler has
                      ' returned instead of inside it.
                      D.BeginInvoke(Sub() Open.PerformClick())
                  End If
              End Sub)
        ' The run went through the menu, so the document is read from mainMenu's private Refs
        ' field and then from RefsCol's own private Refs dictionary.
        Dim Refs = CType(MM.GetType().GetField("Refs", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(MM), RTISub.RefsCol)
        ' SingleOrDefault gives Nothing when no document was opened, and the next assertion then
        ' reports the messages that were shown.
        Dim Doc = CType(GetType(RTISub.RefsCol).GetField("Refs", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(Refs), Dictionary(Of String, RTISub.RefsCol.Ref)).Values.SingleOrDefault()
        Assert.True(Doc IsNot Nothing, String.Join("; ", A.Shown))
        Assert.True(Doc.Status = RTISub.RefsCol.Ref.DocStatus.Submitted, String.Join("; ", A.Shown) & vbLf & A.SubmitLog())
        Assert.Contains("<Qualifier>response</Qualifier>", File.ReadAllText(Doc.RecFile(0)))
    End Sub

    <Fact>
    Public Sub SplitFilesSentBeforeAreLeftOutAndTheRestGoWithTheirOwnIRmarks()
        ' The user's settings: one employee a file.
        Dim Props As Type = GetType(RTISub.RefsCol).Assembly.GetType("RTISub.Properties")
        ' These user settings are set through reflection; SplitFiles with RecordsPerFile 1 puts
        ' each employee in a file of its own.
        Props.GetProperty("SplitFiles").SetValue(Nothing, True)
        Props.GetProperty("RecordsPerFile").SetValue(Nothing, 1)
        ' Two employees at one per file give two files sent here; the second run's two new files
        ' bring the total to the four rows counted at the end.
        A.Refs.OpenDoc(A.Sheet("First two", FpsApp.Three.Take(2).ToArray()))
        A.Run(Sub() A.Refs.Validate(A.PB, A.Lbl))
        SubmitOnePayroll()
        ' The first employee's file comes out as before and is listed as sent; No sends the other two.
        A.Refs.OpenDoc(A.Sheet("All three", FpsApp.Three))
        A.Run(Sub() A.Refs.Validate(A.PB, A.Lbl))
        Dim Listed As Integer = 0
        A.Run(Sub() A.Refs.SubmitData(A.PB, A.Lbl, Nothing, True),
              Sub(F)
                  If F.Name = "FPS13" Then
                      CType(F.Controls.Find("lstPayroll", True)(0), ComboBox).SelectedIndex = 0
                      FpsApp.Click(F, "GFileBtn", "SubFileBtn")
                  ElseIf F.Name = "frmIRME" Then
                      Listed = CType(F.Controls.Find("lvE", True)(0), ListView).Items.Count
                      FpsApp.Click(F, "NoBtn")
                  End If
              End Sub)
        Assert.Equal(1, Listed)
        ' Each file sent is recorded with the IRmark it carries.
        Using C As New SqliteConnection("Data Source=" & FpsApp.Data & "/Settings/Database/Payrolls.mdb")
            C.Open()
            Dim Sent As Integer = 0
            Using R = New SqliteCommand("SELECT xmlFile, IRmark FROM submissions", C).ExecuteReader()
                While R.Read()
                    Dim X As New XmlDocument
                    ' A stored path may hold single or doubled backslashes; both are turned into
                    ' forward slashes before the file is loaded.
                    X.Load(R.GetString(0).Replace("\\", "/").Replace("\", "/"))
                    ' Each row's IRmark must equal the IRmark inside the file it names, so every
                    ' split file carries its own mark.
                    Assert.Equal(X.GetElementsByTagName("IRmark")(0).InnerText, R.GetString(1))
                    Sent += 1
                End While
            End Using
            ' Four rows: two files from the first submit plus the two sent after NoBtn; the file
            ' listed as sent before is not recorded a second time.
            Assert.Equal(4, Sent)
        End Using
    End Sub

    ''' <summary>
    ''' Returns every descendant of C depth first, each control followed by its own children, so
    ''' controls nested inside panels are found too.
    ''' </summary>
    Private Shared Function Inside(C As Control) As IEnumerable(Of Control)
        Return C.Controls.Cast(Of Control).SelectMany(Function(X) {X}.Concat(Inside(X)))
    End Function

End Class
