Imports AllaTix
Imports Xunit

Partial Public Class AllaTixFormsTests

    ' A new documents folder: the output folders move under it, keeping what they hold.
    <Fact>
    Public Sub DocsFolderChangeCopiesTheOutputFolders()
        ' Seeds a year subfolder holding one file under the old FPS output folder, so the test can
        ' check that the folder's contents move with it and not just its path.
        My.Computer.FileSystem.CreateDirectory(AppData & "\Docs\FPS\2025")
        IO.File.WriteAllText(AppData & "\Docs\FPS\2025\FPS-1.xml", "<a/>")
        ' UserSettings.xml is rewritten so that DOCS and FPS point at the seeded folders; FPS lies
        ' under DOCS, which is why a new documents folder carries it along.
        IO.File.WriteAllText(USF, "<?xml version=""1.0"" encoding=""utf-8""?><HSDRTI><Folders><DOCS>" & AppData & "\Docs</DOCS><FPS>" & AppData & "\Docs\FPS</FPS></Folders></HSDRTI>")
        ' RefreshExpDate is replaced by a lambda that does nothing, so showing the form runs only
        ' its folder and settings work.
        Dim F As New frmSetup With {.RefreshExpDate = Sub() Return}
        F.AFImp = New BraroLix.cAutoFolder(USF, SF, AppData & "\Settings\xml\", "", "", "RTILITE1", AppData & "\Settings", AppData, "")
        F.AppRef = "RTILITE1"
        F.AppDataPath = AppData
        F.Show()
        ' Picks NewDocs under AppData as the documents folder; the checks below read the disk and
        ' UserSettings.xml only after Close.
        F.ucFolder1.SetFolder(AppData, "NewDocs")
        F.Close()

        Assert.True(IO.File.Exists(AppData & "\NewDocs\FPS\2025\FPS-1.xml"))
        Dim Doc As New Xml.XmlDocument
        Doc.Load(USF)
        Assert.Equal(AppData & "\NewDocs\FPS", Doc.SelectSingleNode("HSDRTI/Folders/FPS").InnerText)
    End Sub

End Class
