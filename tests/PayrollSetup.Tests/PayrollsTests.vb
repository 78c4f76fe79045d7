Imports System.IO
Imports VELROLIXPayrollUser
Imports Xunit

''' <summary>
''' Payroll setup through the Payrolls form as the Setup menu opens it: the buttons the user
''' presses, against a database the Converter made.
''' </summary>
Public Class PayrollsTests
    Implements IDisposable

    Private ReadOnly Dir As String = Setup.DataFiles()
    Private ReadOnly DC As New AlveNia.DataConnection(Path.Combine(Dir, "Settings", "Database", "Payrolls.mdb"), "secret")
    Private ReadOnly Adv As New VELROLIXAdvancedSettings.AdvSettings("RTISUB", Path.Combine(Dir, "Settings", "xml", "UserSettings.xml"), "", False)
    ''' <summary>
    ''' One form serves the whole test, so every Press works on the same open window.
    ''' </summary>
    Private ReadOnly Fm As New Payrolls
    Private ReadOnly Msgs As New List(Of String)

    ''' <summary>
    ''' DataCon, AppDataPath, AdvSetting and the tax year start are set before PrepForm and
    ''' ShowPayrollV2 run.
    ''' </summary>
    Public Sub New()
        Fm.DataCon = DC
        Fm.AppDataPath = Dir
        Fm.AdvSetting = Adv
        Fm.CurrentTaxYearStartDate = #4/6/2025#
        Fm.PrepForm()
        Fm.ShowPayrollV2()
        Fm.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The form is disposed before the pools are cleared and the folder is deleted, so nothing
        ' still holds the database file.
        Fm.Dispose()
        Mono.Data.Sqlite.SqliteConnection.ClearAllPools()
        Directory.Delete(Dir, True)
    End Sub

    ' Presses B, answering any message box with its button Answer and noting its caption.
    Private Sub Press(B As Button, Optional Answer As String = "OK")
        ' Every dialog's trimmed caption is recorded. Any direct child button whose text, without
        ' "&", equals Answer is clicked.
        Setup.Answering(Sub(F)
                            Msgs.Add(Trim(F.Text))
                            For Each C As Control In F.Controls
                                If TypeOf C Is Button AndAlso C.Text.Replace("&", "") = Answer Then DirectCast(C, Button).PerformClick()
                            Next
                        End Sub, Sub() B.PerformClick())
    End Sub

    Private Sub Enter(Name As String, Ref As String, Sender As String)
        Fm.payrollName.Text = Name
        Fm.HMRCOfficeNo.Text = "123"
        Fm.HMRCOfficeRef.Text = Ref
        Fm.TaxRef.Text = "123PA00045678"
        Fm.SenderID.Text = Sender
        ' The password is derived from the sender ID, so each payroll's expected decrypted
        ' password is known.
        Fm.SenderPassword.Text = "pw-" & Sender
    End Sub

    Private Function Names() As String()
        Return Fm.lvPayrolls.Items.Cast(Of ListViewItem).Select(Function(I) I.Text).ToArray()
    End Function

    <Fact>
    Public Sub AddTwoEditOneDeleteOne()
        Enter("Alpha Ltd", "AB456", "alpha.sender")
        Press(Fm.SaveBtn)
        ' AddNewBtn clears the form, so the next Save adds a second payroll instead of overwriting
        ' the first.
        Press(Fm.AddNewBtn)
        Enter("Beta Ltd", "CD789", "beta.sender")
        Press(Fm.SaveBtn)
        Assert.Equal({"Alpha Ltd", "Beta Ltd"}, Names())
        Assert.Equal(2L, DC.GetNumberOfPayrolls())

        ' Each list item's Tag holds its payroll ID as a Long.
        Dim Alpha As Long = CLng(Fm.lvPayrolls.Items(0).Tag)
        Fm.ShowPayroll(Alpha)
        Fm.empName.Text = "Alpha Widgets"
        Press(Fm.SaveBtn)
        Dim PR = DC.GetPayroll(Alpha)
        Assert.Equal("Alpha Widgets", PR.empName)
        ' The sender details are kept encrypted as the returns read them.
        Assert.NotEqual("alpha.sender", PR.SenderID)
        Assert.Equal("alpha.sender", Adv.StringDec(PR.SenderID))
        Assert.Equal("pw-alpha.sender", Adv.StringDec(PR.SenderPassword))

        ' The delete confirmation is answered Yes. The shown payroll, the first one, is removed.
        Press(Fm.DeleteBtn, "Yes")
        Assert.Equal({"Beta Ltd"}, Names())
        Assert.Equal(1L, DC.GetNumberOfPayrolls())
        ' After the delete, the form shows the remaining payroll.
        Assert.Equal("Beta Ltd", Fm.payrollName.Text)
        ' Apart from the delete confirmation, no dialog appeared during the saves.
        Assert.Empty(Msgs.Where(Function(M) M <> "Delete Payroll"))
    End Sub

    <Fact>
    Public Sub PayrollWithoutNameIsRefused()
        Enter("", "AB456", "alpha.sender")
        Press(Fm.SaveBtn)
        ' An empty name raises a single dialog captioned "Missing Value", and nothing is saved.
        Assert.Equal({"Missing Value"}, Msgs)
        Assert.Equal(0L, DC.GetNumberOfPayrolls())
    End Sub

End Class
