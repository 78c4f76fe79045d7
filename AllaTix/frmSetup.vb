' Turns an application reference into a set of product flags, shows or hides the settings controls
' to match, and writes the folders, payrolls file choice, tax year and other options the user
' picks into the shared Properties store. When the main documents folder changes, it works out
' each product subfolder again and copies what was in the old locations into the new ones. It also
' reads and writes a license expiry date through FileLicense, and can post an XML request to a
' license server and store the expiry date that comes back. AppRef must be set before the form
' loads, because Load and every folder handler branch on the flags it sets.
Imports VELROLIXControls
Imports BraroLix
Imports System.Xml
Imports IxneTo

Public Class frmSetup
    ''' <summary>
    ''' Settings object opened by AFImpoSetBtn; that button does nothing unless this is set and the
    ''' product is Pro.
    ''' </summary>
    Public AFImp As cAutoFolder
    ''' <summary>
    ''' Passed to the import/export file dialogs and opened by AdvanceSettingBtn, so it must be
    ''' assigned before either button is clicked.
    ''' </summary>
    Public AdvSetting As VELROLIXAdvancedSettings.AdvSettings

    ''' <summary>
    ''' Only the AppRef setter assigns these product flags. The comparisons are not case-sensitive
    ''' because of ToUpper. "PRBASIC1P" sets both Payroll (prefix match) and prForP.
    ''' </summary>
    Dim Pro As Boolean
    Dim Lite As Boolean
    Dim Payroll As Boolean
    Dim prForP As Boolean
    Dim Prt As Boolean
    Dim EYU As Boolean
    Dim EXB As Boolean
    ''' <summary>
    ''' Selects the license registry subkey. While it is empty, GetCTServer, SetExpires, GetLicDets
    ''' and SetExpireDate do nothing. If a later AppRef matches no product, the earlier key stays.
    ''' </summary>
    Dim AppKey As String = ""
    ''' <summary>
    ''' Set by GetExpDatFromRegistry to the stored expiry date plus one year, formatted as
    ''' dd/MM/yyyy, and used in the request button text and the confirmation prompt.
    ''' </summary>
    Dim NextTaxYear As String
    ''' <summary>
    ''' The getter checks the two fixed options first, then the historic list, and falls back to
    ''' 2026 when nothing is selected. The setter selects the matching option. For older years it
    ''' searches optTY for the item whose leading year plus one equals the value, and if none
    ''' matches it selects the last item. An empty list gives index -1.
    ''' </summary>
    Public Property TaxYear As Long
        Get
            Dim TY As Long
            If opt2425.Checked Then
                TY = 2025
            ElseIf opt2526.Checked Then
                TY = 2026
            ElseIf optTY.SelectedIndex > -1 Then
                ' Val reads only the leading digits of the first four characters. An item
                ' "2019-20" gives 2019 + 1 = 2020, and a non-numeric item gives 0 + 1 = 1.
                TY = Val(Mid(optTY.SelectedItem, 1, 4)) + 1
            Else
                TY = 2026
            End If
            Return TY
        End Get
        Set(TaxYear As Long)
            If TaxYear >= 2026 Then
                optTY.SelectedIndex = -1 : optHTY.Checked = False : opt2425.Checked = False : opt2526.Checked = True
            ElseIf TaxYear = 2025 Then
                optTY.SelectedIndex = -1 : optHTY.Checked = False : opt2425.Checked = True : opt2526.Checked = False
            Else
                Dim N As Integer = optTY.Items.Count - 1
                For i = 0 To optTY.Items.Count - 1
                    ' Uses the same derivation as the getter, so a value set here reads back
                    ' unchanged whenever a matching item exists.
                    Dim Y As Long = Val(Mid(optTY.Items(i), 1, 4)) + 1
                    If TaxYear = Y Then
                        N = i : Exit For
                    End If
                Next
                optHTY.Checked = True : optTY.SelectedIndex = N
                opt2425.Checked = False : opt2526.Checked = False
            End If
            ' Called directly so that optTY's Enabled state follows optHTY even when Checked did
            ' not change and no event fired.
            optHTY_CheckedChanged(Nothing, Nothing)
        End Set
    End Property

    Public Property AppDataPath() As String
        Get
            Return Properties.AppDataPath
        End Get
        Set(value As String)
            Properties.AppDataPath = value
        End Set
    End Property
    ''' <summary>
    ''' Setting this drives the whole form: it derives the product flags, picks AppKey, sets control
    ''' visibility, and refreshes the license expiry panel.
    ''' </summary>
    Public Property AppRef As String
        Get
            Return Properties.AppRef
        End Get
        Set(value As String)
            Properties.AppRef = value
            Pro = (value.ToUpper = "RTIPRO1")
            Lite = (value.ToUpper = "RTILITE1")
            Payroll = value.ToUpper.StartsWith("PRBASIC1")
            prForP = (value.ToUpper = "PRBASIC1P")
            Prt = (value.ToUpper = "P45PRT")
            EYU = (value.ToUpper = "RTIEYU1")
            EXB = (value.ToUpper = "EXPBEN")
            ' The order matters only for the first match. Pro and Lite share one key, and both
            ' Payroll variants share another.
            If Pro Or Lite Then
                AppKey = "RTISub"
            ElseIf Payroll Or prForP Then
                AppKey = "RTIPayroll"
            ElseIf EYU Then
                AppKey = "RTIEYU"
            ElseIf Prt Then
                AppKey = "P45"
            ElseIf EXB Then
                AppKey = "ElreVex"
            End If
            PrtOptsBtn.Visible = Pro Or Payroll Or Prt
            gbEXB.Visible = EXB
            gbPR.Visible = Pro Or Payroll Or Lite Or Prt Or EYU Or EXB
            gbTY.Visible = Not (Payroll Or Prt Or EYU Or EXB)
            gbBF.Visible = Not Prt
            AdvanceSettingBtn.Visible = Not Prt
            IEFOBtn.Visible = Pro Or Lite Or EYU
            gbCTL.Visible = Not EXB
            AFImpoSetBtn.Visible = Pro
            UpdateEXBNSBtn.Visible = EXB
            ' Run last, because SetExpires needs AppKey to reach the license store.
            SetExpires()
        End Set
    End Property

    ''' <summary>
    ''' Gives "Std" or "Alt" to SavePRL. Load compares the stored type against "Alt", so the two
    ''' strings must stay in step.
    ''' </summary>
    Private ReadOnly Property Type() As String
        Get
            Dim T As String = "Std"
            If prAlt.Checked Then T = "Alt"
            Return T
        End Get
    End Property

    Private Sub CloseBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CloseBtn.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' The old locations are captured first, because every step below rewrites Properties. The
    ''' copies at the end then read the new locations back from Properties, once all the updates
    ''' have run.
    ''' </summary>
    Private Sub ucFolder1_FolderChanged(Sender As Object, e As EventArgs) Handles ucFolder1.FolderChanged
        ' Built from the old documents folder before DOCSFolder is replaced. NSubHis below is
        ' built the same way from the new one.
        Dim SubHis As String = Properties.DOCSFolder
        If Not SubHis.EndsWith("\") Then SubHis &= "\"
        SubHis &= "Submission History"
        Dim ODOC As String = Properties.DOCSFolder
        Dim OEAS As String = Properties.EASFolder
        Dim OFPS As String = Properties.FPSFolder
        Dim OEPS As String = Properties.EPSFolder
        Dim ONVR As String = Properties.NVRFolder
        Dim OEYU As String = Properties.EYUFolder
        Dim ORTINOT As String = Properties.RTINOTFolder
        Dim OP9 As String = Properties.P9NOTFolder
        Dim OP6 As String = Properties.P6NOTFolder
        Dim OSL1 As String = Properties.SL1NOTFolder
        Dim OSL2 As String = Properties.SL2NOTFolder
        Dim OPG1 As String = Properties.PGL1NOTFolder
        Dim OPG2 As String = Properties.PGL2NOTFolder
        Dim OP45 As String = Properties.P45Folder
        Dim OP60 As String = Properties.P60Folder
        Dim OPYRL As String = Properties.PAYROLLFolder
        Dim ONEST As String = Properties.NESTAEFolder
        Dim OEXB As String = Properties.EXBFolder
        Dim DOC As String = ucFolder1.Folder
        Properties.DOCSFolder = DOC
        ' Each subfolder is moved only for the products that show it, using the same flag tests as
        ' Load and the folder handlers.
        If Pro Then fldrEAS.SetFolder(DOC, "EAS")
        If Pro Or Lite Or Payroll Then fldrFPS.SetFolder(DOC, "FPS")
        If Pro Or Lite Or Payroll Then fldrEPS.SetFolder(DOC, "EPS")
        If Pro Or Payroll Then fldrNVR.SetFolder(DOC, "NVR")
        If Pro Or EYU Then fldrEYU.SetFolder(DOC, "EYU")
        If Pro Then fldrRTINOT.SetFolder(DOC, "RTINOT")
        If Pro Then fldrP9NOT.SetFolder(DOC, "P9NOT")
        If Pro Then fldrP6NOT.SetFolder(DOC, "P6NOT")
        If Pro Then fldrSL1NOT.SetFolder(DOC, "SL1NOT")
        If Pro Then fldrSL2NOT.SetFolder(DOC, "SL2NOT")
        If Pro Then fldrPGL1NOT.SetFolder(DOC, "PGL1NOT")
        If Pro Then fldrPGL2NOT.SetFolder(DOC, "PGL2NOT")
        ' Adds a separator only when needed: "D:\Docs" becomes "D:\Docs\P45" and "D:\" becomes
        ' "D:\P45". P45 and P60 are created straight away. The Payroll, NESTAE and EXB folders are
        ' only assigned here.
        If Pro Or Prt Then Properties.P45Folder = DOC & IIf(DOC.EndsWith("\"), "", "\") & "P45" : CreateFolder(Properties.P45Folder)
        If Pro Or Prt Then Properties.P60Folder = DOC & IIf(DOC.EndsWith("\"), "", "\") & "P60" : CreateFolder(Properties.P60Folder)
        If Pro Or Lite Then Properties.PAYROLLFolder = DOC & IIf(DOC.EndsWith("\"), "", "\") & "Payroll"
        If Pro Or Lite Then Properties.NESTAEFolder = DOC & IIf(DOC.EndsWith("\"), "", "\") & "NESTAE"
        If EXB Then Properties.EXBFolder = DOC & IIf(DOC.EndsWith("\"), "", "\") & "EXB"
        If Payroll Then
            Call MoveXSL.MoveDFPS()
            Call MoveXSL.MoveDEPS()
        End If
        Dim NSubHis As String = Properties.DOCSFolder
        If Not NSubHis.EndsWith("\") Then NSubHis &= "\"
        NSubHis &= "Submission History"
        ' Existing contents are copied, not moved, so the old folders stay in place. CopyFolder
        ' skips a source that does not exist, and it never overwrites a file already at the
        ' target.
        If Pro Then CopyFolder(OEAS, Properties.EASFolder)
        If Pro Or Lite Or Payroll Then CopyFolder(OFPS, Properties.FPSFolder)
        If Pro Or Lite Or Payroll Then CopyFolder(OEPS, Properties.EPSFolder)
        If Pro Or Payroll Then CopyFolder(ONVR, Properties.NVRFolder)
        If Pro Or EYU Then CopyFolder(OEYU, Properties.EYUFolder)
        If Pro Then CopyFolder(ORTINOT, Properties.RTINOTFolder)
        If Pro Then CopyFolder(OP9, Properties.P9NOTFolder)
        If Pro Then CopyFolder(OP6, Properties.P6NOTFolder)
        If Pro Then CopyFolder(OSL1, Properties.SL1NOTFolder)
        If Pro Then CopyFolder(OSL2, Properties.SL2NOTFolder)
        If Pro Then CopyFolder(OPG1, Properties.PGL1NOTFolder)
        If Pro Then CopyFolder(OPG2, Properties.PGL2NOTFolder)
        If Pro Or Prt Then CopyFolder(OP45, Properties.P45Folder)
        If Pro Or Prt Then CopyFolder(OP60, Properties.P60Folder)
        If Pro Or Lite Then CopyFolder(OPYRL, Properties.PAYROLLFolder)
        ' Submission history is carried over for Pro, Lite and basic Payroll, but not for the
        ' prForP variant.
        If Pro Or Lite Or (Payroll And Not prForP) Then CopyFolder(SubHis, NSubHis)
        If Pro Or Lite Then CopyFolder(ONEST, Properties.NESTAEFolder)
        If EXB Then CopyFolder(OEXB, Properties.EXBFolder)
    End Sub

    ''' <summary>
    ''' Lists every subdirectory and file below OldLoc recursively. It builds the directory tree
    ''' first so that each target directory exists before CopyFiles writes into it.
    ''' </summary>
    Private Sub CopyFolder(OldLoc As String, NewLoc As String)
        If My.Computer.FileSystem.DirectoryExists(OldLoc) Then
            Dim SubDirectories As System.Collections.ObjectModel.ReadOnlyCollection(Of String) =
                                 My.Computer.FileSystem.GetDirectories(OldLoc,
                                                        FileIO.SearchOption.SearchAllSubDirectories,
                                                        "*")
            Dim Files As System.Collections.ObjectModel.ReadOnlyCollection(Of String) =
                                 My.Computer.FileSystem.GetFiles(OldLoc,
                                                        FileIO.SearchOption.SearchAllSubDirectories,
                                                        "*")


            CreateFolderStruture(SubDirectories, OldLoc, NewLoc)
            CopyFiles(Files, OldLoc, NewLoc)
        End If
    End Sub
    ''' <summary>
    ''' Maps each source directory to the target by replacing the source root with the target root.
    ''' One trailing backslash is trimmed from both roots first. For example, UD "C:\A\" and BLoc
    ''' "D:\B" map "C:\A\X\Y" to "D:\B\X\Y".
    ''' </summary>
    Protected Sub CreateFolderStruture(Fldrs As System.Collections.ObjectModel.ReadOnlyCollection(Of String),
                                       UD As String, BLoc As String)
        Dim OU As String = Mid(UD, 1, Len(UD) - IIf(Strings.Right(UD, 1) = "\", 1, 0))
        Dim OB As String = Mid(BLoc, 1, Len(BLoc) - IIf(Strings.Right(BLoc, 1) = "\", 1, 0))
        For Each F As String In Fldrs
            ' The file system may list paths with "/" where the stored ones have "\", so both are
            ' compared with "\" only.
            Dim NewF As String = Replace(Replace(F, "/", "\"), Replace(OU, "/", "\"), OB)
            If Not My.Computer.FileSystem.DirectoryExists(NewF) Then My.Computer.FileSystem.CreateDirectory(NewF)
        Next
    End Sub

    ''' <summary>
    ''' Uses the same root mapping as CreateFolderStruture. A file already present at the target is
    ''' left as it is, so running this again only adds files that are missing.
    ''' </summary>
    Protected Sub CopyFiles(Files As System.Collections.ObjectModel.ReadOnlyCollection(Of String),
                            UD As String, BLoc As String)
        Dim OU As String = Mid(UD, 1, Len(UD) - IIf(Strings.Right(UD, 1) = "\", 1, 0))
        Dim OB As String = Mid(BLoc, 1, Len(BLoc) - IIf(Strings.Right(BLoc, 1) = "\", 1, 0))
        For Each F As String In Files
            Dim FI As System.IO.FileInfo = My.Computer.FileSystem.GetFileInfo(F)
            Dim NewF As String = Replace(Replace(F, "/", "\"), Replace(OU, "/", "\"), OB)
            If Not My.Computer.FileSystem.FileExists(NewF) Then
                My.Computer.FileSystem.CopyFile(F, NewF, True)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the next free numbered name of the form "Name N.ext" by scanning existing matches.
    ''' For Path "C:\Out", Name "Report.xml", Ext "xml": E becomes ".xml", P becomes "C:\Out\" and N
    ''' becomes "Report". If "Report 1.xml" and "Report 3.xml" exist, the result is "C:\Out\Report
    ''' 4.xml". With no matches, the result is "Report 1.xml".
    ''' </summary>
    Protected Function GetNewFileName(ByVal Path As String, ByVal Name As String, ByVal Ext As String) As String
        Dim E As String = Ext, P As String = Path, N As String = Name
        If E <> "" AndAlso Not E.StartsWith(".") Then E = "." & E
        If P <> "" AndAlso Not P.EndsWith("\") Then P &= "\"
        Dim K As Integer = InStrRev(N, ".")
        ' Removes only the text from the last dot onward, so "a.b.xml" becomes "a.b".
        If K > 0 Then N = Mid(N, 1, K - 1)
        Dim FN As String = Dir(P & N & " *" & E)
        Dim L1 As Integer = Len(N)
        Dim L2 As Integer = Len(E)
        Dim L3 As Integer = L1 + 1
        Dim L4 As Integer = (L1 + L2) - 1
        Dim FNX As Long = 0
        Do While FN <> ""
            Dim S() As String = Split(FN, "\")
            ' Keeps the text after the last backslash, which is the bare file name whether or not
            ' Dir included a folder.
            Dim X As String = S(UBound(S))
            Dim L As Integer = Len(X)
            ' Takes the text between the name and the extension. For "Report 3.xml": L1 = 6, L2 =
            ' 4, L3 = 7 and L = 12, so Mid(X, 7, 2) = " 3", which trims to 3. Text that is not a
            ' number counts as 0.
            Dim XFN As Long = Val(Trim(Mid(X, L3, L - L2 - L3 + 1)))
            If XFN > FNX Then FNX = XFN
            FN = Dir()
        Loop
        FNX += 1

        Return P & N & " " & FNX & E
    End Function

    ''' <summary>
    ''' CreateDirectory also creates any missing parent directories.
    ''' </summary>
    Public Sub CreateFolder(P As String)
        If Not My.Computer.FileSystem.DirectoryExists(P) Then My.Computer.FileSystem.CreateDirectory(P)
    End Sub

    ''' <summary>
    ''' Each folder handler follows the same pattern: store the chosen folder in Properties, then
    ''' call the matching MoveXSL routine. Each is guarded by the same product flags that Load uses
    ''' to fill its control.
    ''' </summary>
    Private Sub fldrEYU_FolderChanged(Sender As Object, e As EventArgs) Handles fldrEYU.FolderChanged
        If Pro Or EYU Then
            Properties.EYUFolder = fldrEYU.Folder()
            Call MoveXSL.MoveEYU()
        End If
    End Sub

    Private Sub fldrEAS_FolderChanged(Sender As Object, e As EventArgs) Handles fldrEAS.FolderChanged
        If Pro Then
            Properties.EASFolder = fldrEAS.Folder()
            Call MoveXSL.MoveEAS()
        End If
    End Sub

    Private Sub fldrFPS_FolderChanged(Sender As Object, e As EventArgs) Handles fldrFPS.FolderChanged
        If Pro Or Lite Or Payroll Then
            Properties.FPSFolder = fldrFPS.Folder()
            Call MoveXSL.MoveFPS()
        End If
    End Sub

    Private Sub fldrEPS_FolderChanged(Sender As Object, e As EventArgs) Handles fldrEPS.FolderChanged
        If Pro Or Lite Or Payroll Then
            Properties.EPSFolder = fldrEPS.Folder()
            Call MoveXSL.MoveEPS()
        End If
    End Sub

    Private Sub fldrNVR_FolderChanged(Sender As Object, e As EventArgs) Handles fldrNVR.FolderChanged
        If Pro Or Payroll Then
            Properties.NVRFolder = fldrNVR.Folder()
            Call MoveXSL.MoveNVR()
        End If
    End Sub

    Private Sub fldrRTINOT_FolderChanged(Sender As Object, e As EventArgs) Handles fldrRTINOT.FolderChanged
        If Pro Then
            Properties.RTINOTFolder = fldrRTINOT.Folder()
            Call MoveXSL.MoveRTI()
        End If
    End Sub

    Private Sub fldrP9NOT_FolderChanged(Sender As Object, e As EventArgs) Handles fldrP9NOT.FolderChanged
        If Pro Then
            Properties.P9NOTFolder = fldrP9NOT.Folder()
            Call MoveXSL.MoveP9()
        End If

    End Sub

    Private Sub fldrP6NOT_FolderChanged(Sender As Object, e As EventArgs) Handles fldrP6NOT.FolderChanged
        If Pro Then
            Properties.P6NOTFolder = fldrP6NOT.Folder()
            Call MoveXSL.MoveP6()
        End If
    End Sub


    Private Sub fldrSL1NOT_FolderChanged(Sender As Object, e As EventArgs) Handles fldrSL1NOT.FolderChanged
        If Pro Then
            Properties.SL1NOTFolder = fldrSL1NOT.Folder()
            Call MoveXSL.MoveSL1()
        End If
    End Sub

    Private Sub fldrSL2NOT_FolderChanged(Sender As Object, e As EventArgs) Handles fldrSL2NOT.FolderChanged
        If Pro Then
            Properties.SL2NOTFolder = fldrSL2NOT.Folder()
            Call MoveXSL.MoveSL2()
        End If
    End Sub

    Private Sub fldrPGL1NOT_FolderChanged(Sender As Object, e As EventArgs) Handles fldrPGL1NOT.FolderChanged
        If Pro Then
            Properties.PGL1NOTFolder = fldrPGL1NOT.Folder()
            Call MoveXSL.MoveSL1()
        End If
    End Sub

    Private Sub fldrPGL2NOT_FolderChanged(Sender As Object, e As EventArgs) Handles fldrPGL2NOT.FolderChanged
        If Pro Then
            Properties.PGL2NOTFolder = fldrPGL2NOT.Folder()
            Call MoveXSL.MoveSL2()
        End If
    End Sub
    Private Sub fldrNOTNOT_FolderChanged(Sender As Object, e As EventArgs) Handles fldrNOTNOT.FolderChanged
        If Pro Then
        End If
    End Sub

    Private Sub fldrARNOT_FolderChanged(Sender As Object, e As EventArgs) Handles fldrARNOT.FolderChanged
        If Pro Then
        End If
    End Sub

    Private Sub FldrEXB_FolderChanged(Sender As Object, e As EventArgs) Handles FldrEXB.FolderChanged
        If EXB Then
            Properties.EXBFolder = FldrEXB.Folder()
            Call MoveXSL.MoveEXB()
        End If
    End Sub


    ''' <summary>
    ''' Stored for every product with no existence check. Load fills this control with SetNEFlder,
    ''' which also keeps folders that do not exist.
    ''' </summary>
    Private Sub UcBackupSettings1_FolderChanged(Sender As Object, e As EventArgs) Handles ucBackupSettings1.FolderChanged
        Properties.BackUpFolder = ucBackupSettings1.Folder()
    End Sub


    ''' <summary>
    ''' Applies only to products other than EXB, the same condition under which Load fills ucCrtLoc.
    ''' </summary>
    Private Sub ucCrtLoc_FolderChanged(Sender As Object, e As EventArgs) Handles ucCrtLoc.FolderChanged
        If Not EXB Then
            Properties.TemplateFldr = ucCrtLoc.Folder()
            Call MoveXSL.MoveEXB()
        End If
    End Sub

    ''' <summary>
    ''' Cancelling keeps the form open. Exit Sub means only the first problem is reported: an Alt
    ''' choice needs an existing file, and the historic tax year option needs a selected year.
    ''' </summary>
    Private Sub frmSetup_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If prAlt.Checked Then
            If Trim(txtAltLoc.Text) = "" OrElse Not My.Computer.FileSystem.FileExists(txtAltLoc.Text) Then
                MsgBox("Please select a valid payrolls file location", MsgBoxStyle.Exclamation, "   Invalid Option")
                e.Cancel = True : Exit Sub
            End If
        End If

        If optHTY.Checked Then
            If optTY.SelectedIndex = -1 Then
                MsgBox("Please select a tax year for FPS reporting purposes", MsgBoxStyle.Exclamation, "   Invalid Option")
                e.Cancel = True : Exit Sub
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills each folder control from Properties under the same product conditions that the
    ''' FolderChanged handlers use. SetFlder blanks folders that no longer exist.
    ''' </summary>
    Private Sub frmSetup_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Load
        Dim Fs As String
        If Pro Then
            Fs = Properties.EASFolder : SetFlder(fldrEAS, Fs)
        End If
        If Pro Or Lite Or Payroll Then
            Fs = Properties.FPSFolder : SetFlder(fldrFPS, Fs)
        End If
        If Pro Or Lite Or Payroll Then
            Fs = Properties.EPSFolder : SetFlder(fldrEPS, Fs)
        End If
        If Pro Or Payroll Then
            Fs = Properties.NVRFolder : SetFlder(fldrNVR, Fs)
        End If
        If Pro Or EYU Then
            Fs = Properties.EYUFolder : SetFlder(fldrEYU, Fs)
        End If
        If Pro Then
            Fs = Properties.RTINOTFolder : SetFlder(fldrRTINOT, Fs)
        End If
        If Pro Then
            Fs = Properties.P9NOTFolder : SetFlder(fldrP9NOT, Fs)
        End If
        If Pro Then
            Fs = Properties.P6NOTFolder : SetFlder(fldrP6NOT, Fs)
        End If
        If Pro Then
            Fs = Properties.ARNOTFolder : SetFlder(fldrARNOT, Fs)
        End If
        If Pro Then
            Fs = Properties.NOTNOTFolder : SetFlder(fldrNOTNOT, Fs)
        End If
        If Pro Then
            Fs = Properties.SL2NOTFolder : SetFlder(fldrSL2NOT, Fs)
        End If
        If Pro Then
            Fs = Properties.SL1NOTFolder : SetFlder(fldrSL1NOT, Fs)
        End If
        If Pro Then
            Fs = Properties.PGL1NOTFolder : SetFlder(fldrPGL1NOT, Fs)
        End If
        If Pro Then
            Fs = Properties.PGL2NOTFolder : SetFlder(fldrPGL2NOT, Fs)
        End If
        If EXB Then
            Fs = Properties.EXBFolder : SetFlder(FldrEXB, Fs)
        End If
        Fs = Properties.DOCSFolder : SetFlder(ucFolder1, Fs)
        Fs = Properties.BackUpFolder : SetNEFlder(ucBackupSettings1, Fs)
        StdFlr.Text = Properties.StdPayrollsFile
        Dim T As String = ""
        Dim ALC As String = ""
        ' Returns the stored type and the alternative location through its ByRef arguments.
        Properties.GetAltPayRollLoc(T, ALC)
        ' Must come before the radio buttons are set. Checking one of them raises
        ' prStdOrAlt_CheckedChanged, which saves txtAltLoc back through SavePRL.
        txtAltLoc.Text = ALC
        If T = "Alt" Then
            prAlt.Checked = True
        Else
            prStd.Checked = True
        End If
        If Pro Then
        End If

        If Not EXB Then
            Fs = Properties.TemplateFldr() : SetNEFlder(ucCrtLoc, Fs)
        End If
        If EXB Then
            ' Setting Checked raises chkDecomp_CheckedChanged, which writes "1" or "" back to
            ' DecompressEXB.
            chkDecomp.Checked = (Properties.DecompressEXB = "1")
        End If
        ' Runs after the radio buttons are set, so the right open button is visible from the
        ' start.
        Call ShowHideOPF()
    End Sub

    ''' <summary>
    ''' The button is hidden only when there is no AFImp object and the product is not Pro.
    ''' </summary>
    Private Sub frmSetup_Activated(sender As Object, e As EventArgs)
        If AFImp Is Nothing And Not Pro Then
            AFImpoSetBtn.Visible = False
        Else
            AFImpoSetBtn.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Trims one trailing backslash except on a drive root: "D:\Docs\" becomes "D:\Docs", while
    ''' "D:\" is kept. If Dir finds no directory at that path, the control is given an empty folder.
    ''' </summary>
    Private Sub SetFlder(ByRef F As ucFolder, ByVal p As String)
        Dim A As String = ""
        If Len(p) = 3 And Mid(p, 2, 2) = ":\" Then
            A = p
        ElseIf Strings.Right(p, 1) = "\" Then
            A = Strings.Left(p, Len(p) - 1)
        Else
            A = p
        End If
        If Dir(A, FileAttribute.Directory) = "" Then
            A = ""
        End If
        F.Folder = A
    End Sub

    ''' <summary>
    ''' Uses the same trimming as SetFlder but does not check that the folder exists, so backup and
    ''' template locations are kept even when they are absent.
    ''' </summary>
    Private Sub SetNEFlder(ByRef F As ucFolder, ByVal p As String)
        Dim A As String = ""
        If Len(p) = 3 And Mid(p, 2, 2) = ":\" Then
            A = p
        ElseIf Strings.Right(p, 1) = "\" Then
            A = Strings.Left(p, Len(p) - 1)
        Else
            A = p
        End If
        F.Folder = A
    End Sub

    ''' <summary>
    ''' Shows only the open button that belongs to the selected payrolls option.
    ''' </summary>
    Private Sub ShowHideOPF()
        openDLocBtn.Visible = prStd.Checked
        OpenALocBtn.Visible = prAlt.Checked
    End Sub

    ''' <summary>
    ''' Handles both radio buttons, so one switch can raise two events. Each save writes the current
    ''' Type and text.
    ''' </summary>
    Private Sub prStdOrAlt_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles prStd.CheckedChanged, prAlt.CheckedChanged
        Call SavePRL()
        Call ShowHideOPF()
    End Sub

    ''' <summary>
    ''' Saves the location text even when Std is selected, so an earlier alternative path is kept
    ''' for later.
    ''' </summary>
    Private Sub SavePRL()
        Properties.SetAltPayRollLoc(Type, txtAltLoc.Text)
    End Sub

    ''' <summary>
    ''' Lets the user pick or create an alternative payrolls file. If the chosen file does not
    ''' exist, the current alternative file is copied to that name when Alt is selected and that
    ''' file exists; otherwise the standard payrolls file is copied. Any exception, for example a
    ''' failed copy, is shown in a message box.
    ''' </summary>
    Private Sub SelectFileBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectFileBtn.Click
        Dim initD As String
        Dim selF As String
        Dim VL As Boolean
        Try
            initD = txtAltLoc.Text
            ' Chooses the source for a new file: the current alternative file when Alt is selected
            ' and that file exists, otherwise the standard payrolls file.
            If prStd.Checked OrElse initD = "" OrElse Not My.Computer.FileSystem.FileExists(initD) Then initD = Properties.StdPayrollsFile
            selF = ""
            VL = False
            If txtAltLoc.Text = "" Then
                SelectFile.FileName = "Payrolls.mdb"
            Else
                SelectFile.FileName = txtAltLoc.Text
            End If
            If SelectFile.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                selF = SelectFile.FileName
                ' If neither the chosen file nor the source exists, this falls through to the
                ' validity check instead of copying.
                If Not My.Computer.FileSystem.FileExists(SelectFile.FileName) AndAlso My.Computer.FileSystem.FileExists(initD) Then
                    My.Computer.FileSystem.CopyFile(initD, selF)
                    VL = True
                Else
                    VL = IsValidPRFile(selF)
                End If
                If VL Then
                    txtAltLoc.Text = selF
                    prAlt.Checked = True
                    ' Saved explicitly because prAlt may already be checked, in which case setting
                    ' it raises no event.
                    Call SavePRL()
                End If
            End If
        Catch Ex As Exception
            MsgBox(Ex.Message, MsgBoxStyle.Exclamation, "Select File")
        End Try
    End Sub

    Private Function IsValidPRFile(P As String) As Boolean
        Return True
    End Function
    Private Sub ucFolder1_Load(sender As Object, e As EventArgs) Handles ucFolder1.Load

    End Sub

    Private Sub AdvanceSettingBtn_Click(sender As Object, e As EventArgs) Handles AdvanceSettingBtn.Click
        Call AdvSetting.DisplaySettingsScreen()
    End Sub

    ''' <summary>
    ''' Sizes the printing dialog to fit its group box. The group is 108 tall when the P60 checkbox
    ''' is shown and 82 otherwise. The close button sits 6 below the group, and the form extends 42
    ''' below the button. With gbPSP.Top 10, height 108 and button height 23, the button goes to 124
    ''' and the form is 189 tall.
    ''' </summary>
    Private Sub PrtOptsBtn_Click(sender As Object, e As EventArgs) Handles PrtOptsBtn.Click
        Dim Pso As New PrintingSetup
        Pso.gbPSP.Visible = Payroll
        If prForP Then
            Pso.chkPP60ASD.Visible = True
            Pso.gbPSP.Height = 108
        Else
            Pso.chkPP60ASD.Visible = False
            Pso.gbPSP.Height = 82
        End If
        Pso.CloseBtn.Top = (Pso.gbPSP.Top + Pso.gbPSP.Height) + 6
        Pso.Height = Pso.CloseBtn.Top + Pso.CloseBtn.Height + 42
        Pso.ShowDialog(Me)
        Pso = Nothing
    End Sub

    Private Sub openDLocBtn_Click(sender As Object, e As EventArgs) Handles openDLocBtn.Click
        Call OpenFolder(StdFlr.Text)
    End Sub

    Private Sub OpenALocBtn_Click(sender As Object, e As EventArgs) Handles OpenALocBtn.Click
        Call OpenFolder(txtAltLoc.Text)
    End Sub
    ''' <summary>
    ''' Opens the folder that contains a file path: "C:\Data\Payrolls.mdb" opens "C:\Data". An empty
    ''' path, or one with no backslash, does nothing.
    ''' </summary>
    Private Sub OpenFolder(F As String)
        Dim P As String
        If F <> "" Then
            Dim V As Integer = InStrRev(F, "\")
            If V > 0 Then
                P = Mid(F, 1, V - 1)
                If Not My.Computer.FileSystem.DirectoryExists(P) Then
                    MsgBox("The specified folder does not exist", MsgBoxStyle.Information, "   Open Folder")
                Else
                    Call Misc.OpenFile(Me, P)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads Properties.AppRef directly, not the flags. The EYU and EXPBEN references get the EYU
    ''' variant of the dialog.
    ''' </summary>
    Private Sub IEFOBtn_Click(sender As Object, e As EventArgs) Handles IEFOBtn.Click
        If Properties.AppRef.ToUpper = "RTIEYU1" OrElse Properties.AppRef.ToUpper = "EXPBEN" Then
            Dim A As New EYUIEFileSet
            A.AdvSetting = AdvSetting
            A.ShowDialog(Me)
        Else
            Dim A As New IEFileSet
            A.AdvSetting = AdvSetting
            A.ShowDialog(Me)
        End If
    End Sub

    ''' <summary>
    ''' Returns "" when AppKey is empty or reading the property throws. GetLic treats "" as "do
    ''' nothing".
    ''' </summary>
    Public Function GetCTServer() As String
        Dim Ts As String = ""
        If AppKey <> "" Then
            Try
                Ts = Properties.LicTestServer
            Catch ex As Exception
            End Try
        End If
        Return Ts
    End Function

    ''' <summary>
    ''' Refreshes the expiry panel. If the stored date falls within the next month, it asks the host
    ''' to refresh and reads the date again. The request button is hidden once the date is more than
    ''' 100 days ahead. For example, 20 days ahead triggers a refresh, 60 days shows the button, and
    ''' 150 days hides it. With no stored date, CDate("") throws and is caught: gbExp is hidden and
    ''' the button stays visible.
    ''' </summary>
    Public Function SetExpires()
        Dim NTD As Date
        Dim TD As String = ""
        Dim DoK As Boolean = False
        Dim ShowRBtn As Boolean = True
        NextTaxYear = ""
        If AppKey <> "" Then
            Try
                DoK = GetExpDatFromRegistry(NTD, TD)
                If DoK Then
                    Dim D As Date = CDate(TD)
                    ' Past dates do not trigger a refresh here; only today through one month ahead
                    ' does.
                    If D >= Now.Date And D <= Now.Date.AddMonths(1) Then
                        RefreshExpDate.Invoke() : DoK = GetExpDatFromRegistry(NTD, TD)
                    End If
                    ' Checks the date as re-read after any refresh.
                    If CDate(TD) > Now.Date.AddDays(100) Then ShowRBtn = False
                    ReqLicBtn.Text = "Request license for year ending " & NextTaxYear
                Else
                    RefreshExpDate.Invoke() : DoK = GetExpDatFromRegistry(NTD, TD)
                    If CDate(TD) > Now.Date.AddDays(100) Then ShowRBtn = False
                    If DoK Then ReqLicBtn.Text = "Request license for year ending " & NextTaxYear
                End If
            Catch Ex As Exception
                DoK = False
            End Try
        End If
        ReqLicBtn.Visible = ShowRBtn
        gbExp.Visible = DoK
        Return DoK
    End Function
    ''' <summary>
    ''' Each call builds a new FileLicense keyed by AppRef, with a registry path that ends in
    ''' AppKey.
    ''' </summary>
    Private Function GetFileLic() As FileLicense
        Dim L As New FileLicense
        L.AppRef = AppRef : L.SerialRegPath = "SOFTWARE\Valvatec Software\" & AppKey
        Return L
    End Function

    ''' <summary>
    ''' Supplied by the host to refresh the stored expiry date. SetExpires calls it inside a Try,
    ''' but RequestCurrentExpDate does not, so it must be assigned before the request button is
    ''' used.
    ''' </summary>
    Public Delegate Sub RefreshExpiryDate()
    Public RefreshExpDate As RefreshExpiryDate

    ''' <summary>
    ''' Returns True only when the stored flag converts to True and CurrExpDate parses as a date. In
    ''' that case TD holds the date, NTD is one year later, and NextTaxYear and tbDiff are filled.
    ''' If the flag is false, TD is left untouched.
    ''' </summary>
    Private Function GetExpDatFromRegistry(ByRef NTD As Date, ByRef TD As String) As Boolean
        Dim F As FileLicense = GetFileLic()
        Dim Fg As Boolean = False
        Dim O As Boolean = Converters.SToB(F.License("HasGotExpDate", "1"))
        If O Then
            TD = F.License("CurrExpDate")
            If IsDate(TD) Then
                ' Uses the absolute value, so a date 20 days ahead and one 20 days past both show
                ' 20.
                Dim N As Integer = Math.Abs(DateDiff(DateInterval.Day, Now.Date, CDate(TD)))
                tbDiff.Text = CStr(N)
                NTD = CDate(TD).AddYears(1)
                NextTaxYear = Format(NTD, "dd/MM/yyyy")
                Fg = True
            Else
                TD = ""
            End If
        End If
        Return Fg
    End Function

    ''' <summary>
    ''' Reads the serial, license key and full key with their dashes removed, then regroups them.
    ''' The PIN falls back to characters 11–15 of the bare license key. All outputs start empty, and
    ''' a failure part-way keeps whatever was already assigned.
    ''' </summary>
    Public Sub GetLicDets(ByRef Pin As String, ByRef LicenseKey As String, ByRef serialNo As String, ByRef FullLicenseKey As String)
        Pin = "" : LicenseKey = "" : serialNo = "" : FullLicenseKey = ""
        If AppKey <> "" Then
            Try
                Dim F As FileLicense = GetFileLic()
                serialNo = Replace(F.License("serialNo"), "-", "")
                LicenseKey = Replace(F.License("LicenseKey"), "-", "")
                FullLicenseKey = Replace(F.License("FullLicenseKey"), "-", "")
                Dim S As Integer = Len(serialNo) - 20
                Dim F1 As Int16 = Len(serialNo) - 25 - S
                Pin = Trim(F.License("PinNo"))
                If Pin = "" Then Pin = Mid(LicenseKey, 11, 5)
                serialNo = ResetDashes(serialNo, 20, 5, 7)
                ' For a 15-character key, "ABCDE12345FGHIJ" becomes "ABCDE-12345-FGHIJ".
                LicenseKey = ResetDashes(LicenseKey, 5)
                FullLicenseKey = ResetDashes(FullLicenseKey, 25, 5, F1, 7)
            Catch Ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Stores the flag and the date in yyyy-MM-dd form. Input that does not parse as a date, or an
    ''' empty AppKey, leaves the store unchanged, and errors while writing are swallowed.
    ''' </summary>
    Public Sub SetExpireDate(Dt As String)
        If AppKey <> "" Then
            If IsDate(Dt) Then
                Try
                    Dim F As FileLicense = GetFileLic()
                    F.License("HasGotExpDate") = "1"
                    F.License("CurrExpDate") = Format(CDate(Dt), "yyyy-MM-dd")
                Catch Ex As Exception
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Splits S into groups of C1 joined by dashes. Callers pass text already stripped of dashes,
    ''' so Len(S) equals Len(T).
    ''' </summary>
    Private Function ResetDashes(S As String, C1 As Integer)
        Dim T As String = S.Replace("-", "") : Dim F As String = ""
        For i = 1 To Len(S) Step C1
            If F <> "" Then F &= "-"
            F &= Mid(T, i, C1)
        Next
        Return F
    End Function
    ''' <summary>
    ''' Splits the first L1 characters into groups of C1 and the rest into groups of C2. For 27
    ''' characters with (20, 5, 7), this gives four groups of 5 and then one group of 7.
    ''' </summary>
    Private Function ResetDashes(S As String, L1 As Integer, C1 As Integer, C2 As Integer)
        Dim T As String = S.Replace("-", "") : Dim F As String = ""
        For i = 1 To L1 Step C1
            If F <> "" Then F &= "-"
            F &= Mid(T, i, C1)
        Next
        For i = L1 + 1 To Len(S) Step C2
            If F <> "" Then F &= "-"
            F &= Mid(T, i, C2)
        Next
        Return F
    End Function
    ''' <summary>
    ''' Uses groups of C1 up to L1, then one group of C2, then groups of C3 for the rest.
    ''' </summary>
    Private Function ResetDashes(S As String, L1 As Integer, C1 As Integer, C2 As Integer, C3 As Integer)
        Dim T As String = S.Replace("-", "") : Dim F As String = ""
        For i = 1 To L1 Step C1
            If F <> "" Then F &= "-"
            F &= Mid(T, i, C1)
        Next
        If F <> "" Then F &= "-"
        F &= Mid(T, L1 + 1, C2)
        For i = L1 + 1 + C2 To Len(S) Step C3
            If F <> "" Then F &= "-"
            F &= Mid(T, i, C3)
        Next
        Return F
    End Function

    ''' <summary>
    ''' Posts a Root/App request containing the version, PIN, reference, serial, licence keys and
    ''' Option REQLIC. An Error element in the reply is shown to the user. Otherwise NewExpDate is
    ''' stored and the panel refreshed. A missing date reads as "", which SetExpireDate ignores.
    ''' </summary>
    Private Sub GetLic()
        Dim Server As String = GetCTServer()
        If Server <> "" Then
            Dim Pin As String = ""
            Dim LK As String = ""
            Dim SN As String = ""
            Dim FLK As String = ""
            Dim VN As String = My.Application.Info.Version.ToString
            Dim XmlDoc As XmlDocument = New XmlDocument
            GetLicDets(Pin, LK, SN, FLK)
            Dim N As XmlNode = CreateNode(XmlDoc, "Root")
            Dim NA As XmlNode = CreateNode(N, "App")
            CreateNode(NA, "Vers", VN) : CreateNode(NA, "Pin", Pin)
            CreateNode(NA, "Ref", AppRef) : CreateNode(NA, "Serial", SN)
            CreateNode(NA, "Licence", LK) : CreateNode(NA, "FullLicence", FLK)
            CreateNode(NA, "Option", "REQLIC")
            Dim Xml As String = XmlDoc.OuterXml
            Dim Res As String = subXML(Server, Xml)
            ' An empty reply means subXML failed and has already shown its message.
            If Res <> "" Then
                XmlDoc.LoadXml(Res)
                Dim Err As String = GetNode(XmlDoc, "Root/App/Error")
                If Err <> "" Then
                    MsgBox(Err, MsgBoxStyle.Exclamation, "Error Occurred")
                Else
                    Dim ND As String = GetNode(XmlDoc, "Root/App/NewExpDate")
                    Call SetExpireDate(ND) : Call SetExpires()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Evaluates the XPath from the document root. An absent node and an empty one both return "".
    ''' </summary>
    Private Function GetNode(doc As XmlDocument, Nm As String) As String
        Dim N As XmlNode = doc.SelectSingleNode(Nm)
        If Not N Is Nothing Then
            Return N.InnerText
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Appends directly to the document, which can hold only one root element, so this is called
    ''' once per document.
    ''' </summary>
    Private Function CreateNode(doc As XmlDocument, Nm As String, Optional V As String = "") As XmlNode
        Dim N As XmlNode = doc.CreateElement(Nm)
        If V <> "" Then N.InnerText = V

        doc.AppendChild(N)
        Return N
    End Function

    ''' <summary>
    ''' Values that are "" leave the element empty, for example an empty Pin gives &lt;Pin/&gt;.
    ''' </summary>
    Private Function CreateNode(Parent As XmlNode, Nm As String, Optional V As String = "") As XmlNode
        Dim N As XmlNode = Parent.OwnerDocument.CreateElement(Nm)
        If V <> "" Then N.InnerText = V
        Parent.AppendChild(N)
        Return N
    End Function

    ''' <summary>
    ''' Checks the current expiry again before asking. DefaultButton2 makes No the default answer.
    ''' </summary>
    Private Sub ReqLicBtn_Click(sender As Object, e As EventArgs) Handles ReqLicBtn.Click
        If RequestCurrentExpDate() Then
            If MsgBox("Are you sure that you wish to request a license for the year ending " & NextTaxYear, MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "Request License") = MsgBoxResult.Yes Then
                Call GetLic()
            End If
        End If
    End Sub

#Region "subXML Misc Rtns"

    ''' <summary>
    ''' Any failure is shown in a message box and returns "", which callers treat as no reply.
    ''' </summary>
    Private Function subXML(Server As String, xml As String) As String
        Dim R As String = ""
        Try
            Dim wRps As Net.HttpWebResponse
            wRps = InitWebReq(Server, xml).GetResponse : R = GetResponseBody(wRps)
        Catch Ex As Exception
            MsgBox(Ex.Message, MsgBoxStyle.Exclamation, "Error Occurred")
        End Try
        Return R
    End Function

    ''' <summary>
    ''' Setting Expect100Continue on ServicePointManager affects every later request in the process.
    ''' The proxy follows the user's stored option; any other value keeps the request's default
    ''' proxy. Val gives port 0 for text that is not a number.
    ''' </summary>
    Protected Function InitWebReq(addr As String, Body As String) As Net.HttpWebRequest
        Dim wReq As Net.HttpWebRequest

        Net.ServicePointManager.Expect100Continue = False
        wReq = Net.WebRequest.Create(addr) : wReq.Method = "POST"
        Select Case VELROLIXProxySet.Settings.ProxyOption(Properties.UserSettingsFile)
            Case VELROLIXProxySet.Settings.ProxyOptions.NoProxy
                wReq.Proxy = Nothing
            Case VELROLIXProxySet.Settings.ProxyOptions.DefaultProxy
                wReq.Proxy = New Net.WebProxy(VELROLIXProxySet.DefaultProxys.GetProxyServerName,
                                              CInt(Val(VELROLIXProxySet.DefaultProxys.GetProxyServerPort)))
            Case VELROLIXProxySet.Settings.ProxyOptions.ApplicationStored
                wReq.Proxy = New Net.WebProxy(VELROLIXProxySet.Settings.ProxyServer(Properties.UserSettingsFile),
                                          CInt(Val(VELROLIXProxySet.Settings.ProxyPort(Properties.UserSettingsFile))))
        End Select
        ' The body is written here because the method and content type must be set before
        ' GetRequestStream is called. An empty body turns the request into a GET.
        If Body <> "" Then wReq.Method = "POST" : wReq.ContentType = "application/xml" Else wReq.Method = "GET"
        If Body <> "" Then
            Dim Strm As New System.IO.StreamWriter(wReq.GetRequestStream)
            Strm.Write(Body) : Strm.Close()
        End If

        Return wReq
    End Function

    Private Function GetResponseBody(Resp As Net.HttpWebResponse) As String
        Dim R As String = ""
        Dim Sr As New System.IO.StreamReader(Resp.GetResponseStream())
        R = Sr.ReadToEnd() : Sr.Close()

        Return R

    End Function

#End Region


    ''' <summary>
    ''' Returns True only when a date can be read and it is at most 100 days ahead, which includes
    ''' past dates. The button's visibility and text are updated to match.
    ''' </summary>
    Private Function RequestCurrentExpDate() As Boolean
        Dim DoK As Boolean = True
        Dim NTD As Date
        Dim TD As String = ""
        RefreshExpDate.Invoke()
        DoK = GetExpDatFromRegistry(NTD, TD)

        If CDate(TD) > Now.Date.AddDays(100) Then DoK = False
        If DoK Then ReqLicBtn.Text = "Request license for year ending " & NextTaxYear
        ReqLicBtn.Visible = DoK
        Return DoK
    End Function

    ''' <summary>
    ''' Edits the proxy settings that InitWebReq reads from the same user settings file.
    ''' </summary>
    Private Sub ProxySetBtn_Click(sender As Object, e As EventArgs) Handles ProxySetBtn.Click
        VELROLIXProxySet.Settings.ShowSettings(Properties.UserSettingsFile)
    End Sub

    Private Sub AFImpoSetBtn_Click(sender As Object, e As EventArgs) Handles AFImpoSetBtn.Click
        If Not AFImp Is Nothing AndAlso Pro Then
            AFImp.ShowSettings()
        End If
    End Sub

    Private Sub UpdateEXBNSBtn_Click(sender As Object, e As EventArgs) Handles UpdateEXBNSBtn.Click
        Dim UN As New EXBNamespace
        UN.ShowDialog()
    End Sub


    ''' <summary>
    ''' The historic year list can only be used while its option is selected. FormClosing requires a
    ''' selection in that case.
    ''' </summary>
    Private Sub optHTY_CheckedChanged(sender As Object, e As EventArgs) Handles optHTY.CheckedChanged
        optTY.Enabled = optHTY.Checked
    End Sub

    ''' <summary>
    ''' Stores "1" or "", matching the test Load uses for chkDecomp.
    ''' </summary>
    Private Sub chkDecomp_CheckedChanged(sender As Object, e As EventArgs) Handles chkDecomp.CheckedChanged
        Dim C As String = ""
        If chkDecomp.Checked Then C = "1"
        Properties.DecompressEXB = C
    End Sub
End Class
