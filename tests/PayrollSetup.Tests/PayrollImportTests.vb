Imports System.IO
Imports VELROLIXDataClasses
Imports VELROLIXPayrollImport
Imports Xunit

''' <summary>
''' Payrolls imported from a file through the RefsCol the import menu works with: a row whose
''' PAYE reference is on file updates that payroll, any other adds one.
''' </summary>
Public Class PayrollImportTests
    Implements IDisposable

    ''' <summary>
    ''' Setup.DataFiles supplies a separate data folder per instance, and Dispose deletes it.
    ''' </summary>
    Private ReadOnly Dir As String = Setup.DataFiles()
    Private ReadOnly DC As New AlveNia.DataConnection(Path.Combine(Dir, "Settings", "Database", "Payrolls.mdb"), "secret")
    Private ReadOnly Adv As New VELROLIXAdvancedSettings.AdvSettings("RTISUB", Path.Combine(Dir, "Settings", "xml", "UserSettings.xml"), "", False)
    ''' <summary>
    ''' Refs shares DC and Adv with the assertions, so sender IDs it stores can be decrypted with
    ''' Adv.StringDec.
    ''' </summary>
    Private ReadOnly Refs As New RefsCol(Dir, Path.Combine(Dir, "Settings", "xml", "UserSettings.xml"), Adv, Dir, DC, Dir, "RTISUB")
    ''' <summary>
    ''' Seen collects exception lines across every Import call in one test.
    ''' </summary>
    Private ReadOnly Seen As New List(Of String)

    Public Sub Dispose() Implements IDisposable.Dispose
        Mono.Data.Sqlite.SqliteConnection.ClearAllPools()
        Directory.Delete(Dir, True)
    End Sub

    ' Validates and imports Lines as a CSV file, answering Yes/OK and noting the exceptions listed.
    Private Function Import(ParamArray Lines As String()) As Boolean
        Dim F As String = Path.Combine(Dir, "payrolls.csv")
        ' The header row comes first, so data lines start at file row 2, the number that begins
        ' each exception message.
        File.WriteAllLines(F, {"Payroll Name,PAYE Ref,Accounts Office Ref,Employer Name,Sender ID"}.Concat(Lines))
        Refs.OpenDoc(F)
        Dim OK As Boolean
        ' The handler records any listed exceptions and then clicks Yes or OK, ignoring "&", or
        ' else closes the form. OK is assigned inside the job closure.
        Setup.Answering(Sub(Fm)
                            If TypeOf Fm Is VELROLIXBase.frmExc Then
                                For Each I As ListViewItem In DirectCast(Fm, VELROLIXBase.frmExc).lvExcs.Items
                                    Seen.Add(I.Text & " " & I.SubItems(1).Text)
                                Next
                            End If
                            Dim B = Fm.Controls.OfType(Of Button).FirstOrDefault(Function(C) C.Text.Replace("&", "") = "Yes" OrElse C.Text.Replace("&", "") = "OK")
                            If B IsNot Nothing Then B.PerformClick() Else Fm.Close()
                        End Sub, Sub() OK = Refs.Validate(New ProgressBar, New Label) AndAlso Refs.ImportData())
        Return OK
    End Function

    <Fact>
    Public Sub RowsUpdateThePayrollWithTheirPAYERefOrAddOne()
        Dim PR As New Payroll
        PR.InitNew(False)
        PR.payrollName = "Alpha Ltd" : PR.HMRCOfficeNo = "123" : PR.HMRCOfficeRef = "AB456" : PR.TaxRef = "123PA00045678"
        DC.SavePayroll(PR)

        ' The first row's reference differs only in case from the saved payroll's office number
        ' and reference, so it updates that payroll. Its blank Accounts Office Ref leaves TaxRef
        ' as it was. The second row adds a new payroll.
        Assert.True(Import("Alpha Trading,123/ab456,,Alpha Widgets,", "Gamma Ltd,321/ZX9,321PA00012345,Gamma plc,gamma.sender"))

        Assert.Equal(2L, DC.GetNumberOfPayrolls())
        Dim Alpha As Payroll = DC.GetPayroll(PR.ID)
        Assert.Equal({"Alpha Trading", "Alpha Widgets", "123PA00045678"}, {Alpha.payrollName, Alpha.empName, Alpha.TaxRef})
        ' PopulatePRList is keyed by PAYE reference, and its value is the payroll ID.
        Dim Gamma As Payroll = DC.GetPayroll(CLng(DC.PopulatePRList()("321/ZX9")))
        Assert.Equal({"Gamma Ltd", "321PA00012345"}, {Gamma.payrollName, Gamma.TaxRef})
        Assert.Equal("gamma.sender", Adv.StringDec(Gamma.SenderID))
    End Sub

    <Fact>
    Public Sub RowsWithoutPAYERefOrNewWithoutNameAreRefused()
        Assert.False(Import("Beta Ltd,,,Beta plc,", ",555/QQ1,,Nameless plc,"))
        ' The row missing its PAYE Ref is row 2. The new row without a name is row 3, and its
        ' message also gives its reference.
        Assert.Equal({"2 Invalid or missing [PAYE Ref].", "3:555/QQ1 Missing [Payroll Name]."}, Seen)
        ' With a refused row, nothing is imported.
        Assert.Equal(0L, DC.GetNumberOfPayrolls())
    End Sub

End Class
