Imports AllaTix
Imports VELROLIXAdvancedSettings
Imports Xunit

' The settings forms of 002 as the Setup menus open them: each test changes options through the
' form, closes it, and reads them back as the program does after a restart (a new AdvSettings,
' the settings files, the form opened again).
Partial Public Class AllaTixFormsTests
    Implements IDisposable

    Private ReadOnly AppData As String = IO.Path.Combine(IO.Path.GetTempPath(), "AllaTixTests-" & Guid.NewGuid.ToString("N"))
    Private ReadOnly USF As String = AppData & "\Settings\xml\UserSettings.xml"
    Private ReadOnly SF As String = AppData & "\Settings\xml\Settings.xml"

    Public Sub New()
        My.Computer.FileSystem.CreateDirectory(AppData & "\Settings\xml")
        IO.File.WriteAllText(USF, "<?xml version=""1.0"" encoding=""utf-8""?><HSDRTI></HSDRTI>")
        IO.File.WriteAllText(SF, "<?xml version=""1.0"" encoding=""utf-8""?><HSDRTI></HSDRTI>")
        ' what the program's frmSetup.AppDataPath hands to the library
        GetType(IEFileSet).Assembly.GetType("AllaTix.Properties").GetProperty("AppDataPath").SetValue(Nothing, AppData)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        My.Computer.FileSystem.DeleteDirectory(AppData, FileIO.DeleteDirectoryOption.DeleteAllContents)
    End Sub

    Private Function Find(Of T As Control)(F As Form, Name As String) As T
        Return CType(F.Controls.Find(Name, True)(0), T)
    End Function

    <Fact>
    Public Sub ImportOptionsAreKeptAfterRestart()
        Dim F As New IEFileSet With {.AdvSetting = New AdvSettings("RTIPRO1", USF, "", False)}
        F.Show()
        F.optCSV.Checked = True
        F.chkIDF.Checked = True
        F.chkUPR.Checked = True
        Find(Of TextBox)(F, "DateFormat").Text = "YYYY-MM-DD"
        F.Close()

        Dim Adv As New AdvSettings("RTIPRO1", USF, "", False)
        Assert.True(Adv.IgnoreFormat)
        Assert.True(Adv.UsePAYERefFromSS)
        Assert.False(Adv.GenBACSRes)
        Assert.Equal("YYYY-MM-DD", Adv.DateFormat)
        Dim F2 As New IEFileSet With {.AdvSetting = Adv}
        F2.Show()
        Assert.True(F2.optCSV.Checked)
        F2.Close()
    End Sub

    <Fact>
    Public Sub EYUImportTypeAndDateFormatAreKept()
        Dim F As New EYUIEFileSet With {.AdvSetting = New AdvSettings("RTIEYU1", USF, "", False)}
        F.Show()
        F.optXML.Checked = True
        Find(Of TextBox)(F, "DateFormat").Text = "DD.MM.YYYY"
        F.Close()

        Dim F2 As New EYUIEFileSet With {.AdvSetting = New AdvSettings("RTIEYU1", USF, "", False)}
        F2.Show()
        Assert.True(F2.optXML.Checked)
        Assert.Equal("DD.MM.YYYY", Find(Of TextBox)(F2, "DateFormat").Text)
        F2.Close()
    End Sub

    ' The namespace goes where the EXB builder reads it (Settings.xml HSDRTI/NamesSpaces/EXB).
    <Fact>
    Public Sub EXBNamespaceIsStoredForTheBuilder()
        Dim F As New EXBNamespace
        F.Show()
        Find(Of TextBox)(F, "DateFormat").Text = "https://example.org/EXB/26-27/1" ' the box EXBNameSpace is named so
        F.Close()

        Dim Doc As New Xml.XmlDocument
        Doc.Load(SF)
        Assert.Equal("https://example.org/EXB/26-27/1", Doc.SelectSingleNode("HSDRTI/NamesSpaces/EXB").InnerText)
    End Sub

    ' Stored where the P45 print job reads them (PrePrintedP45, XOffSet/YOffSet("P45")).
    <Fact>
    Public Sub PrintingOptionsAreStoredForThePrintJobs()
        Dim F As New PrintingSetup
        F.Show()
        Find(Of CheckBox)(F, "chkPrePrintedP45").Checked = True
        Find(Of NumericUpDown)(F, "nudX").Value = 2.5D
        F.CloseBtn.PerformClick()

        Dim Doc As New Xml.XmlDocument
        Doc.Load(USF)
        Assert.Equal("1", Doc.SelectSingleNode("HSDRTI/PrintSettings/PrePrintedP45").InnerText)
        Assert.Equal(2.5D, CDec(Doc.SelectSingleNode("HSDRTI/Offsets/P45/X").InnerText))
        Dim F2 As New PrintingSetup
        F2.Show()
        Assert.True(Find(Of CheckBox)(F2, "chkPrePrintedP45").Checked)
        F2.Close()
    End Sub

End Class
