Imports System.IO
Imports System.Reflection
Imports Microsoft.VisualBasic.ApplicationServices
Imports Xunit

''' <summary>
''' Backup and Restore from backup as each program's mainMenu runs them, on the program's own data
''' folder (its installed product folder, kept aside meanwhile).
''' </summary>
Public Class MenuBackupTests

    ''' <summary>
    ''' Runs each program's Backup and Restore menu items against that program's real data folder,
    ''' with backups sent to a temporary folder.
    ''' </summary>
    <Theory>
    <InlineData("RTISub", "RTI Submission")>
    <InlineData("ElreVex", "Expenses and Benefits Submissions")>
    Public Sub APayrollAddedAfterTheBackupIsGoneOnceItIsRestored(ByVal Program As String, ByVal Product As String)
        ' The program keeps its data under this product folder, so whatever is already there is
        ' moved to a uniquely named folder for the run and moved back in the Finally block.
        Dim Data As String = "/usr/share/" & Product
        Dim Kept As String = Data & " kept " & Guid.NewGuid().ToString("N")
        If Directory.Exists(Data) Then Directory.Move(Data, Kept)
        Dim BackUps As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        ' W stays Nothing if the constructor throws, so the Finally block only disposes what was
        ' actually made.
        Dim W As Returns = Nothing
        Try
            W = New Returns(Program, Product)
            ' My.Application.Info reads the entry assembly: the program's exe when it runs, here the test host.
            Dim Info As FieldInfo = GetType(ApplicationBase).GetFields(BindingFlags.Instance Or BindingFlags.NonPublic).Single(Function(F) F.FieldType Is GetType(AssemblyInfo))
            ' The field is found by its type, not its name, and Single requires exactly one such
            ' field on ApplicationBase.
            Info.SetValue(W.App, New AssemblyInfo(Assembly.Load(Program)))
            ' BackUpFolder is set through a Shared property (the target is Nothing), so the menu
            ' writes its backups into the temporary folder that is deleted afterwards.
            Returns.Friendly(Program & ".Properties").GetProperty("BackUpFolder").SetValue(Nothing, BackUps)
            ' Passing True lets Activator use a non-public constructor of mainMenu.
            Dim M As Form = Activator.CreateInstance(Returns.Friendly(Program & ".mainMenu"), True)
            ' Fetches a menu item by property name, public or not, so its PerformClick can be
            ' called as a user click would.
            Dim Item = Function(Name As String) CType(M.GetType().GetProperty(Name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).GetValue(M), ToolStripMenuItem)

            W.Run(Sub() Item("BackupToolStripMenuItem").PerformClick(), Answer:="OK")
            ' The backup folder is named after the product and today's date in yyyyMMdd form, and
            ' Single also checks that exactly one backup was made.
            Assert.Equal(Product & " " & Format(Today, "yyyyMMdd"), Path.GetFileName(Directory.GetDirectories(BackUps).Single()))
            Dim PR As New VELROLIXDataClasses.Payroll
            PR.InitNew(False)
            PR.payrollName = "Charlie Ltd"
            W.DC.SavePayroll(PR)
            ' One payroll was added after the backup, so a count of 3 means the backup held 2.
            Assert.Equal(3L, W.DC.GetNumberOfPayrolls())

            W.Run(Sub() Item("RestoreFromBackupToolStripMenuItem").PerformClick(),
                  Sub(F As Form)
                      ' Points the restore form at the one backup folder and ticks settings,
                      ' database and submission files before pressing Restore.
                      F.Controls.Find("RestoreLoc", True)(0).Text = Directory.GetDirectories(BackUps).Single()
                      For Each C As String In {"chkSettings", "chkDatabase", "chkSubFiles"}
                          CType(F.Controls.Find(C, True)(0), CheckBox).Checked = True
                      Next
                      Returns.Press(F, "RestoreBtn")
                      F.Close()
                  End Sub)
            ' The captions are trimmed before comparing: two Create Backup boxes from the backup,
            ' then one RTI Restore box ending the restore.
            Assert.Equal({"Create Backup", "Create Backup", "RTI Restore"}, W.Shown.Select(Function(S) S.Trim()))
            ' Back to 2 payrolls: the payroll saved after the backup is gone.
            Assert.Equal(2L, W.DC.GetNumberOfPayrolls())
        Finally
            If W IsNot Nothing Then W.Dispose()
            If Directory.Exists(BackUps) Then Directory.Delete(BackUps, True)
            If Directory.Exists(Kept) Then Directory.Move(Kept, Data)
        End Try
    End Sub

End Class
