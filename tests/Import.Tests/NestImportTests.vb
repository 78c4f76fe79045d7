Imports System.IO
Imports Mono.Data.Sqlite
Imports NPOI.XSSF.UserModel
Imports ValneRia
Imports VELROLIXBase
Imports Xunit

''' <summary>
''' NEST employer details read from a spreadsheet or a CSV file by 011's cNestImport, through the
''' VELROLIXBase column matching and the Excel stand-in, against an empty payroll database made
''' from the shipped blank script.
''' </summary>
Public Class NestImportTests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets its own folder under the temp path, so no two tests share a
    ''' database; Dispose deletes it.
    ''' </summary>
    Private ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "ImportTests" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' The importer is pointed at this file only after the constructor's upgrade step has passed.
    ''' </summary>
    Private ReadOnly Db As String = Path.Combine(Dir, "Settings", "Database", "Payrolls.mdb")
    ''' <summary>
    ''' Same order as the values in each row of Data; the first test reads the fields back in this
    ''' order.
    ''' </summary>
    Private ReadOnly Hdrs As String() = {"NEST Employer Reference Number", "Organisation Name", "NEST Username", "NEST Password", "PAYE Ref"}
    ''' <summary>
    ''' The second organisation name contains a comma, so WriteCsv quotes it, and the CSV import
    ''' must honour the quotes to return the same row.
    ''' </summary>
    Private ReadOnly Data As String()() = {
        New String() {"EMP123456789", "Acme Widgets Ltd", "acme.user", "Secret1", "123/AB456"},
        New String() {"EMP987654321", "Bolt & Nut, Co", "bolt.user", "Secret2", "321/ZX9"}}

    Public Sub New()
        Directory.CreateDirectory(Dir)
        Dim Root As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        ' Walks up from the test output folder until it reaches one that holds
        ' data/BlankPayrolls.sql.
        Do Until File.Exists(Path.Combine(Root.FullName, "data", "BlankPayrolls.sql"))
            Root = Root.Parent
        Loop
        Directory.CreateDirectory(Path.Combine(Dir, "Settings", "Database"))
        Directory.CreateDirectory(Path.Combine(Dir, "Settings", "xml"))
        File.WriteAllText(Path.Combine(Dir, "Settings", "xml", "UserSettings.xml"), "<HSDRTI/>")
        Using C As New SqliteConnection("Data Source=" & Path.Combine(Dir, "Settings", "Database", "Blank Payrolls.mdb"))
            C.Open()
            Using Cmd As SqliteCommand = C.CreateCommand()
                ' The whole script is sent as one command text to fill Blank Payrolls.mdb.
                Cmd.CommandText = File.ReadAllText(Path.Combine(Root.FullName, "data", "BlankPayrolls.sql"))
                Cmd.ExecuteNonQuery()
            End Using
        End Using
        ' The program upgrades the blank database at its start.
        Assert.True(New LantaLio.Converter(Dir, False, "").BeginDBOnly())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Pooled SQLite connections can keep the database file open; clearing the pools first lets
        ' Directory.Delete remove the folder.
        SqliteConnection.ClearAllPools()
        Directory.Delete(Dir, True)
    End Sub

    Private Function NewImporter() As cNestImport
        ' Only the data connection is given a value; the other constructor arguments are Nothing
        ' or empty strings.
        Dim Imp As New cNestImport(Nothing, New AlveNia.DataConnection(Db, ""), "", "", "")
        Imp.PB = New ProgressBar
        Imp.Lbl = New Label
        ' The comma delimiter and the headings setting match the files that WriteCsv writes: comma
        ' separated, with a heading row first.
        Imp.Sheet = 1
        Imp.CSV_Delimeter = ","
        Imp.CSV_IncHdrs = True
        Return Imp
    End Function

    Private Function WriteXlsx(Name As String, Rows As IEnumerable(Of String())) As String
        Dim F As String = Path.Combine(Dir, Name)
        Dim WB As New XSSFWorkbook
        Dim WS = WB.CreateSheet("Employers")
        Dim R As Integer = 0
        For Each Row As String() In Rows
            Dim SR = WS.CreateRow(R)
            For C As Integer = 0 To Row.Length - 1
                ' Every cell is written as a string, so the references keep their exact text.
                SR.CreateCell(C).SetCellValue(Row(C))
            Next
            R += 1
        Next
        Using FS As New FileStream(F, FileMode.Create)
            ' False leaves the stream open, and the Using block closes it.
            WB.Write(FS, False)
        End Using
        Return F
    End Function

    Private Function WriteCsv(Name As String, Rows As IEnumerable(Of String())) As String
        Dim F As String = Path.Combine(Dir, Name)
        ' Only values that contain a comma are wrapped in quotes, e.g. "Bolt & Nut, Co"; the
        ' others are written as they are.
        File.WriteAllLines(F, Rows.Select(Function(Row) String.Join(",", Row.Select(Function(V) If(V.Contains(","), """" & V & """", V)))))
        Return F
    End Function

    ' Answers the dialogs the import shows, as the user would, while the import waits on them.
    Private Function Answering(Of T)(Answer As Action(Of Form), Import As Func(Of T)) As T
        ' A WinForms timer raises Tick on the UI thread, so it fires only while the import pumps
        ' messages, such as inside a modal dialog's loop.
        Dim Tmr As New Timer With {.Interval = 100}
        AddHandler Tmr.Tick, Sub()
                                 ' The open forms are copied first, because Answer may close one
                                 ' and change the collection while it is being walked.
                                 For Each F As Form In Application.OpenForms.Cast(Of Form).ToArray()
                                     ' Only visible forms are passed on, and the check runs every
                                     ' 100 ms, so a dialog can be answered on more than one tick
                                     ' until it closes.
                                     If F.Visible Then Answer(F)
                                 Next
                             End Sub
        Tmr.Start()
        Try
            Return Import()
        Finally
            ' The timer is stopped in Finally, so a failing import leaves no timer answering forms
            ' in later tests.
            Tmr.Stop()
        End Try
    End Function

    <Fact>
    Public Sub SpreadsheetAndCsvGiveTheSameRows()
        Dim FromSheet As cNestImport = NewImporter()
        Dim FromCsv As cNestImport = NewImporter()

        ' Every heading matches, so no dialog should open; one that does is dismissed.
        Assert.True(Answering(Sub(F) F.Close(), Function() FromSheet.ProcessSheet(WriteXlsx("employers.xlsx", {Hdrs}.Concat(Data)), False)))
        Assert.True(Answering(Sub(F) F.Close(), Function() FromCsv.ProcessSheet(WriteCsv("employers.csv", {Hdrs}.Concat(Data)), True)))

        ' Each row is read back in the same five-field order as Hdrs, so the arrays are equal only
        ' if every value landed in its own field.
        Dim Read = Function(Imp As cNestImport) Imp.Rows.Select(Function(R) {R.NESTEmployerRefNo, R.OrgName, R.NestUserID, R.NestPassword, R.PAYERef}).ToArray()
        Assert.Equal(Data, Read(FromSheet))
        Assert.Equal(Data, Read(FromCsv))
    End Sub

    <Fact>
    Public Sub HeadingsAreMatchedPairedByTheUserOrReportedMissing()
        ' "Employer Ref" matches no field, so the user pairs it with the reference number in the
        ' column dialog; the password column is absent, which a new employer may not leave out.
        Dim Sheet As String = WriteXlsx("renamed.xlsx", {
            New String() {"Employer Ref", "Organisation Name", "NEST Username", "PAYE Ref"},
            New String() {"EMP123456789", "Acme Widgets Ltd", "acme.user", "123/AB456"}})
        Dim Excs As New List(Of String)

        Dim OK As Boolean = Answering(Sub(F)
                                          If TypeOf F Is frmColHdrs Then
                                              Dim H = DirectCast(F, frmColHdrs)
                                              ' The field is selected in lvPairings and the
                                              ' heading in lstH before PairBtn is clicked; OKBtn
                                              ' then accepts the pairing.
                                              H.lvPairings.Items.Cast(Of ListViewItem).First(Function(I) I.Text = "NEST Employer Reference Number").Selected = True
                                              H.lstH.SelectedIndex = H.lstH.Items.IndexOf("Employer Ref")
                                              DirectCast(H.Controls("PairBtn"), Button).PerformClick()
                                              DirectCast(H.Controls("OKBtn"), Button).PerformClick()
                                          ElseIf TypeOf F Is frmExc Then
                                              For Each I As ListViewItem In DirectCast(F, frmExc).lvExcs.Items
                                                  ' Each exception is kept as its first two columns
                                                  ' joined by a space, e.g. 2:EMP123456789 and Missing
                                                  ' [NEST Password].
                                                  Excs.Add(I.Text & " " & I.SubItems(1).Text)
                                              Next
                                              F.Close()
                                          End If
                                      End Sub, Function() NewImporter().ProcessSheet(Sheet, False))

        ' The missing password makes ProcessSheet return False, and the 2 in the message is the
        ' row just below the headings.
        Assert.False(OK)
        Assert.Equal({"2:EMP123456789 Missing [NEST Password]."}, Excs)
    End Sub

End Class
