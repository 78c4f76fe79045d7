' Runs the application's start and stop. On Startup it shows a splash, loads the licence details
' and, only when licensed, calls StartLicensed, which sets each later step in order: currency
' check, auto folder object, database upgrade, edition settings, advanced settings and versioned
' defaults, the open data connection, the document folders and the main menu layout. The edition
' in AppTypeRef ("PRO" or "LITE") picks the layout, and the layout sets AllowXML. AllowXML then
' shapes the file dialog filter strings and their matching 1-based filter indexes. Shutdown drops
' the auto folder object and clears the lock, and unhandled exceptions are shown without ending
' the program.
Namespace My
    Partial Class MyApplication
        ''' <summary>
        ''' Built in StartLicensed just before SetDefaults, which writes three of its properties, so
        ''' it must exist before SetDefaults runs.
        ''' </summary>
        Public AdvSetting As VELROLIXAdvancedSettings.AdvSettings
        ''' <summary>
        ''' Opened once at start, after its TestMode has been copied from the global TestMode.
        ''' </summary>
        Public DataCon As AlveNia.DataConnection
        ''' <summary>
        ''' Set True by SetProScreenLayout and False by SetLiteScreenLayout, and False before either
        ''' runs. FilterText and FilterIndex both read it, so they agree on whether an xml entry
        ''' exists.
        ''' </summary>
        Public AllowXML As Boolean
        ''' <summary>
        ''' Created in StartLicensed and set to Nothing on Shutdown.
        ''' </summary>
        Public WithEvents FldrImp As BraroLix.cAutoFolder

        ''' <summary>
        ''' Returns ".xls" whichever value AllowXML holds.
        ''' </summary>
        Public ReadOnly Property DefExt() As String
            Get
                Dim strRet As String

                If Me.AllowXML Then
                    strRet = ".xls"
                Else
                    strRet = ".xls"
                End If

                Return strRet
            End Get
        End Property

        ''' <summary>
        ''' Returns False, after telling the user, unless the current culture uses "." as its
        ''' currency decimal separator and "," as its group separator. A culture with "," decimals
        ''' and "." grouping fails both tests.
        ''' </summary>
        Private Function ValidFormatting() As Boolean
            Dim Ret As Boolean = True
            Dim [cDec] As String = Application.Culture.NumberFormat.CurrencyDecimalSeparator
            Dim cGrp As String = Application.Culture.NumberFormat.CurrencyGroupSeparator

            If [cDec] <> "." Or cGrp <> "," Then
                MsgBox("This application does not support the currency settings on your PC", MsgBoxStyle.Information, "Invalid Options")
                Ret = False
            End If

            Return Ret
        End Function

        ''' <summary>
        ''' Holds the single xml entry whatever IncCSV is.
        ''' </summary>
        Public ReadOnly Property FilterTextXML(Optional ByVal IncCSV As Boolean = False) As String
            Get
                Return "xml|*.xml"
            End Get
        End Property

        ''' <summary>
        ''' Uses dialog filter syntax: "description|patterns" pairs joined by "|", with patterns
        ''' split by ";". The entry order is always Spreadsheet, then CSV when IncCSV, then xml when
        ''' AllowXML. FilterIndex counts positions in this same order, so any change here must be
        ''' mirrored there.
        ''' </summary>
        Public ReadOnly Property FilterText(Optional ByVal IncCSV As Boolean = False) As String
            Get
                Dim strRet As String
                If IncCSV = True Then
                    If Me.AllowXML Then
                        strRet = "Spreadsheet|*.xl*;*.xls;*.xla;*.xlt;*.xlm;*.xlc;*.xlw|CSV|*.csv|xml|*.xml"
                    Else
                        strRet = "Spreadsheet|*.xl*;*.xls;*.xla;*.xlt;*.xlm;*.xlc;*.xlw|CSV|*.csv"
                    End If
                Else
                    If Me.AllowXML Then
                        strRet = "Spreadsheet|*.xl*;*.xls;*.xla;*.xlt;*.xlm;*.xlc;*.xlw|xml|*.xml"
                    Else
                        strRet = "Spreadsheet|*.xl*;*.xls;*.xla;*.xlt;*.xlm;*.xlc;*.xlw"
                    End If
                End If
                Return strRet
            End Get
        End Property

        ''' <summary>
        ''' Gives the same strings as FilterText with AllowXML False, whatever the edition, and
        ''' pairs with FilterIndexNoXML.
        ''' </summary>
        Public ReadOnly Property FilterTextNoXML(Optional ByVal IncCSV As Boolean = False) As String
            Get
                Dim strRet As String
                If IncCSV = True Then
                    strRet = "Spreadsheet|*.xl*;*.xls;*.xla;*.xlt;*.xlm;*.xlc;*.xlw|CSV|*.csv"
                Else
                    strRet = "Spreadsheet|*.xl*;*.xls;*.xla;*.xlt;*.xlm;*.xlc;*.xlw"
                End If
                Return strRet
            End Get
        End Property

        ''' <summary>
        ''' Gives the 1-based position in FilterText of the entry named by the DefaultIFT setting,
        ''' falling back to 1 (Spreadsheet). For example, IncCSV True, AllowXML True and "xml" give
        ''' 3, the third entry. With IncCSV False, a "csv" setting gives 1 because that list has no
        ''' CSV entry.
        ''' </summary>
        Public ReadOnly Property FilterIndex(Optional ByVal IncCSV As Boolean = False) As Integer
            Get
                Dim Ret As Integer
                Dim Temp As String


                ' Upper-casing lets "csv", "Csv" and "CSV" all match the cases below.
                Temp = UCase(My.Settings.DefaultIFT)

                If IncCSV = True Then
                    If Me.AllowXML Then

                        Select Case Temp
                            Case "XML"
                                Ret = 3
                            Case "CSV"
                                Ret = 2
                            Case Else
                                Ret = 1
                        End Select
                    Else
                        If Temp = "CSV" Then
                            Ret = 2
                        Else
                            Ret = 1
                        End If
                    End If
                Else
                    If Me.AllowXML Then
                        If Temp = "XML" Then
                            Ret = 2
                        Else
                            Ret = 1
                        End If
                    Else
                        Ret = 1
                    End If
                End If
                Return Ret
            End Get
        End Property

        ''' <summary>
        ''' Matches FilterTextNoXML: index 2 only when CSV is listed and is the default type,
        ''' otherwise 1.
        ''' </summary>
        Public ReadOnly Property FilterIndexNoXML(Optional ByVal IncCSV As Boolean = False) As Integer
            Get
                Dim Ret As Integer
                Dim Temp As String


                Temp = UCase(My.Settings.DefaultIFT)

                If IncCSV = True Then
                    If Temp = "CSV" Then
                        Ret = 2
                    Else
                        Ret = 1
                    End If
                Else
                    Ret = 1
                End If
                Return Ret
            End Get
        End Property

        ''' <summary>
        ''' Releases the auto folder object, then clears the lock through Locking.ClearLock.
        ''' </summary>
        Private Sub MyApplication_Shutdown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shutdown
            FldrImp = Nothing
            Locking.ClearLock()
        End Sub

        ''' <summary>
        ''' Setting e.Cancel to True stops the application before its main form opens. This happens
        ''' when the licence check fails, when StartLicensed cancels, or when any exception is
        ''' thrown.
        ''' </summary>
        Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
            Dim frmSlash As SScrn = New SScrn
            ' The splash is 008's form: its label names this program's product instead.
            frmSlash.Label1.Text = My.Application.Info.ProductName & " developed by"

            Try


                ' The DoEvents calls around the short sleep let the splash paint before the
                ' blocking licence and database work starts.
                frmSlash.Show()
                Application.DoEvents()
                System.Threading.Thread.Sleep(100)
                Application.DoEvents()

                ' The licence details must be loaded from LicAppTyp before IsLicensed is asked.
                Dim AppTyp As String = My.Settings.LicAppTyp
                SetDetails(AppTyp)

                If IsLicensed() Then
                    StartLicensed(e.Cancel)
                Else
                    ' An unlicensed start cancels here without a message of its own.
                    e.Cancel = True
                End If
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Exclamation, "   Error Occurred")
                e.Cancel = True
            End Try

            ' Placed after the Try block so the splash closes both when the start goes on and when
            ' it is cancelled.
            frmSlash.Close()

        End Sub

        ''' <summary>
        ''' The start behind the licence check: the currency format, the auto folder, the database
        ''' upgrade, the archive, the advanced settings and defaults, the connection, the document
        ''' folders and the screen layout. Cancel is set when the start can't go on.
        ''' </summary>
        Friend Sub StartLicensed(ByRef Cancel As Boolean)
            Dim AppTyp As String
            ' Cancel is passed by reference from the startup event, so each failure branch below
            ' (bad currency format, empty LicAppTyp, failed upgrade) aborts the whole start.
            If ValidFormatting() = True Then
                ' Built first because the auto import at the end of this method uses it.
                FldrImp = New BraroLix.cAutoFolder(My.Settings.UserSettingsFile, My.Settings.SettingsFile, My.Settings.xmlPath, SerNo, LicNo, APP_REF, My.Settings.AppSettingsPath, My.Settings.AppDataPath, PinNo)

                AppTyp = My.Settings.LicAppTyp
                If Not AppTyp = "" Then
                    SetDetails(AppTyp)

                    ' UpgradeDB(True) runs the converter's BeginPayrollOnly. A False result stops
                    ' the start before the archive step or any connection is opened.
                    If Not UpgradeDB(True) Then
                        Cancel = True
                    Else

                        'Archive Submission Records
                        VELROLIXSubmissions.SubmissionRecs.ArchiveSubmissions(APP_REF, My.Settings.AppDataPath)

                        CurrentTaxYearStartDate = GetCurrentTaxYearStartDate()

                        ' The LITE edition forces off the features that edition lacks and clears a
                        ' stored "CSV" default, so FilterIndex falls back to 1. Its SERVSTAT
                        ' always follows TestMode. Other editions change SERVSTAT only in test
                        ' mode and otherwise keep the stored value.
                        If AppTypeRef = "LITE" Then
                            My.Settings.TESTINLIVE = 0
                            My.Settings.GenBacsString = 0
                            My.Settings.UsePAYERefFromSS = False
                            ' Exact comparison: only the upper-case value "CSV" is cleared here.
                            If My.Settings.DefaultIFT = "CSV" Then My.Settings.DefaultIFT = ""
                            If Not TestMode Then
                                My.Settings.SERVSTAT = "0"
                            Else
                                My.Settings.SERVSTAT = "1"
                            End If
                        Else
                            If TestMode Then My.Settings.SERVSTAT = "1"
                        End If

                        ' Must come before SetDefaults, whose second block assigns BSSubType,
                        ' SplitFiles and NoRecPerBatch on this object.
                        AdvSetting = New VELROLIXAdvancedSettings.AdvSettings(AppRef, My.Settings.UserSettingsFile, My.Settings.PayrollsFile, TestMode)
                        SetDefaults()

                        ' TestMode is set on the connection before Open so the open uses it.
                        DataCon = New AlveNia.DataConnection(My.Settings.PayrollsFile, "DATABASE-KEY-PLACEHOLDER")
                        DataCon.TestMode = TestMode

                        DataCon.Open()

                        Dim Tmp As String = ""

                        ' First run: with no documents folder stored, every folder setting is
                        ' derived from a UserDocs folder under AppDataPath. The PRO-only folders
                        ' are set only for PRO. For example, AppDataPath "C:\Data" gives
                        ' "C:\Data\UserDocs" and an FPS folder of "C:\Data\UserDocs\FPS".
                        If My.Settings.DOCSFolder = "" Then
                            Dim Fld As String = My.Settings.AppDataPath
                            ' Ensures a single backslash between AppDataPath and UserDocs.
                            If Not Fld.EndsWith("\") Then Fld &= "\"
                            Tmp = Fld & "UserDocs"
                            My.Settings.DOCSFolder = Tmp
                            My.Settings.FPSFolder = Tmp & "\FPS"
                            If AppTypeRef = "PRO" Then My.Settings.EASFolder = Tmp & "\EAS"
                            My.Settings.EPSFolder = Tmp & "\EPS"
                            If AppTypeRef = "PRO" Then My.Settings.NVRFolder = Tmp & "\NVR"
                            If AppTypeRef = "PRO" Then My.Settings.EYUFolder = Tmp & "\EYU"
                            If AppTypeRef = "PRO" Then My.Settings.RTINOTFolder = Tmp & "\RTINOT"
                            If AppTypeRef = "PRO" Then My.Settings.P6NOTFolder = Tmp & "\P6NOT"
                            If AppTypeRef = "PRO" Then My.Settings.P9NOTFolder = Tmp & "\P9NOT"
                            If AppTypeRef = "PRO" Then My.Settings.SL1NOTFolder = Tmp & "\SL1NOT"
                            If AppTypeRef = "PRO" Then My.Settings.SL2NOTFolder = Tmp & "\SL2NOT"
                            If AppTypeRef = "PRO" Then My.Settings.PGL1NOTFolder = Tmp & "\PGL1NOT"
                            If AppTypeRef = "PRO" Then My.Settings.PGL2NOTFolder = Tmp & "\PGL2NOT"
                            If AppTypeRef = "PRO" Then My.Settings.P45Folder = Tmp & "\P45"
                            If AppTypeRef = "PRO" Then My.Settings.P60Folder = Tmp & "\P60"
                            If AppTypeRef = "PRO" Then My.Settings.EXBFolder = Tmp & "\EXB"
                            My.Settings.NESTAEFolder = Tmp & "\NESTAE"
                            My.Settings.PAYROLLFolder = Tmp & "\PAYROLL"
                        End If
                        ' Tmp is rebuilt from the stored setting with a trailing backslash, so
                        ' folder names append directly. This fills any folder setting that is
                        ' still empty when DOCSFolder was already set earlier.
                        Tmp = My.Settings.DOCSFolder
                        Tmp &= VELROLIXDataClasses.GlobalProcs.IIf(Tmp.EndsWith("\"), "", "\")

                        If My.Settings.FPSFolder = "" Then My.Settings.FPSFolder = Tmp & "FPS"
                        ' The one-argument CreateFolder creates the folder only when it is
                        ' missing, so running this at every start is harmless.
                        CreateFolder(My.Settings.FPSFolder)

                        If My.Settings.EASFolder = "" And AppTypeRef = "PRO" Then My.Settings.EASFolder = Tmp & "EAS"
                        ' The two-argument overload creates the folder only when AppTypeRef equals
                        ' "PRO". Under LITE these folders are not created even if their settings
                        ' hold paths.
                        CreateFolder(My.Settings.EASFolder, "PRO")

                        If My.Settings.EPSFolder = "" Then My.Settings.EPSFolder = Tmp & "EPS"
                        CreateFolder(My.Settings.EPSFolder)

                        If My.Settings.NVRFolder = "" And AppTypeRef = "PRO" Then My.Settings.NVRFolder = Tmp & "NVR"
                        CreateFolder(My.Settings.NVRFolder, "PRO")

                        If My.Settings.EYUFolder = "" And AppTypeRef = "PRO" Then My.Settings.EYUFolder = Tmp & "EYU"
                        CreateFolder(My.Settings.EYUFolder, "PRO")

                        If My.Settings.RTINOTFolder = "" And AppTypeRef = "PRO" Then My.Settings.RTINOTFolder = Tmp & "RTINOT"
                        CreateFolder(My.Settings.RTINOTFolder, "PRO")

                        If My.Settings.P6NOTFolder = "" And AppTypeRef = "PRO" Then My.Settings.P6NOTFolder = Tmp & "P6NOT"
                        CreateFolder(My.Settings.P6NOTFolder, "PRO")

                        If My.Settings.P9NOTFolder = "" And AppTypeRef = "PRO" Then My.Settings.P9NOTFolder = Tmp & "P9NOT"
                        CreateFolder(My.Settings.P9NOTFolder, "PRO")

                        If My.Settings.SL1NOTFolder = "" And AppTypeRef = "PRO" Then My.Settings.SL1NOTFolder = Tmp & "SL1NOT"
                        CreateFolder(My.Settings.SL1NOTFolder, "PRO")

                        If My.Settings.SL2NOTFolder = "" And AppTypeRef = "PRO" Then My.Settings.SL2NOTFolder = Tmp & "SL2NOT"
                        CreateFolder(My.Settings.SL2NOTFolder, "PRO")


                        If My.Settings.PGL1NOTFolder = "" And AppTypeRef = "PRO" Then My.Settings.PGL1NOTFolder = Tmp & "PGL1NOT"
                        CreateFolder(My.Settings.PGL1NOTFolder, "PRO")

                        If My.Settings.PGL2NOTFolder = "" And AppTypeRef = "PRO" Then My.Settings.PGL2NOTFolder = Tmp & "PGL2NOT"
                        CreateFolder(My.Settings.PGL2NOTFolder, "PRO")

                        If My.Settings.P45Folder = "" And AppTypeRef = "PRO" Then My.Settings.P45Folder = Tmp & "P45"
                        CreateFolder(My.Settings.P45Folder, "PRO")

                        If My.Settings.P60Folder = "" And AppTypeRef = "PRO" Then My.Settings.P60Folder = Tmp & "P60"
                        CreateFolder(My.Settings.P60Folder, "PRO")

                        If My.Settings.EXBFolder = "" And AppTypeRef = "PRO" Then My.Settings.EXBFolder = Tmp & "EXB"
                        CreateFolder(My.Settings.EXBFolder, "PRO")

                        If My.Settings.PAYROLLFolder = "" Then My.Settings.PAYROLLFolder = Tmp & "PAYROLL"
                        CreateFolder(My.Settings.PAYROLLFolder)

                        If My.Settings.NESTAEFolder = "" Then My.Settings.NESTAEFolder = Tmp & "NESTAE"
                        CreateFolder(My.Settings.NESTAEFolder)

                        ' Any other AppTypeRef value applies no layout and leaves AllowXML False.
                        Select Case AppTypeRef
                            Case "PRO"
                                SetProScreenLayout()
                            Case "LITE"
                                SetLiteScreenLayout()
                        End Select

                        ' An empty template folder defaults to the documents root, trailing
                        ' backslash included.
                        If My.Settings.TemplateFldr = "" Then My.Settings.TemplateFldr = Tmp

                        ' Runs after the layout is applied to mainMenu.
                        mainMenu.InitRefs()

                        ' Folder auto import: the returns waiting in its folder are processed at each start.
                        If FldrImp.AIFEnabled Then FldrImp.PerformProcess()

                    End If


                Else
                    Cancel = True
                End If
            Else
                Cancel = True
            End If
        End Sub

        ''' <summary>
        ''' Edition filter over CreateFolder(P): the folder is created only for the named edition.
        ''' </summary>
        Private Sub CreateFolder(ByVal Folder As String, ByVal AllowedTyp As String)
            If AllowedTyp = AppTypeRef Then
                CreateFolder(Folder)
            End If
        End Sub

        ''' <summary>
        ''' Buttons sit 52 pixels apart from 31. FPSNewSimpDoc is hidden and shares top 31 with
        ''' FPSNewDocBtn, leaving five visible steps. This layout also enables XML in the file
        ''' dialogs.
        ''' </summary>
        Private Sub SetProScreenLayout()
            mainMenu.ReportsToolStripMenuItem.Visible = True
            mainMenu.mnuEPSImport.Visible = True
            mainMenu.FPSNewSimpDoc.Visible = False
            mainMenu.AutoEnrolementToolStripMenuItem.Visible = True
            mainMenu.AutoFolderImportToolStripMenuItem.Visible = True
            mainMenu.PrintingOptionsToolStripMenuItem.Visible = True
            mainMenu.ExpensesAndBenefitsToolStripMenuItem.Visible = True

            mainMenu.FPSNewSimpDoc.Top = 31
            mainMenu.FPSNewDocBtn.Top = 31
            mainMenu.FPSExsDocBtn.Top = 83
            mainMenu.FPSValidateBtn.Top = 135
            mainMenu.FPSSubmitBtn.Top = 187
            mainMenu.FPSPrtReceiptBtn.Top = 239
            mainMenu.FPSGrp.Height = 301
            mainMenu.Label1.Top = 362
            mainMenu.ProgressBar1.Top = 378
            mainMenu.ProgressBar1.Width = 691
            mainMenu.CSGrp.Visible = False
            mainMenu.Height = 437
            mainMenu.Width = 757
            Me.AllowXML = True

        End Sub
        ''' <summary>
        ''' All six buttons show, from 31 to 291 in steps of 52. The group (353 vs 301), label (414
        ''' vs 362), progress bar (430 vs 378) and form height (489 vs 437) are therefore each 52
        ''' more than in the PRO layout. XML is left out of the file dialogs.
        ''' </summary>
        Private Sub SetLiteScreenLayout()
            mainMenu.AutoEnrolementToolStripMenuItem.Visible = False
            mainMenu.ReportsToolStripMenuItem.Visible = False
            mainMenu.AutoFolderImportToolStripMenuItem.Visible = False
            mainMenu.PrintingOptionsToolStripMenuItem.Visible = False
            mainMenu.ExpensesAndBenefitsToolStripMenuItem.Visible = False
            mainMenu.mnuEPSImport.Visible = True

            mainMenu.FPSNewSimpDoc.Top = 31
            mainMenu.FPSNewDocBtn.Top = 83
            mainMenu.FPSExsDocBtn.Top = 135
            mainMenu.FPSValidateBtn.Top = 187
            mainMenu.FPSSubmitBtn.Top = 239
            mainMenu.FPSPrtReceiptBtn.Top = 291
            mainMenu.FPSGrp.Height = 353
            mainMenu.Label1.Top = 414
            mainMenu.ProgressBar1.Top = 430
            mainMenu.ProgressBar1.Width = 452
            mainMenu.Height = 489
            mainMenu.Width = 503
            mainMenu.CSGrp.Visible = True
            mainMenu.mnuForms.Visible = False
            mainMenu.mnuNot.Visible = False
            mainMenu.notGrp.Visible = False
            mainMenu.NVRGrp.Visible = False
            mainMenu.mnuNVR.Visible = False
            mainMenu.mnuRetEYU.Visible = False

            Me.AllowXML = False
        End Sub

        ''' <summary>
        ''' Creates P only when the directory is not already there.
        ''' </summary>
        Private Sub CreateFolder(ByVal P As String)
            If Not My.Computer.FileSystem.DirectoryExists(P) Then MkDir(P)
        End Sub

        ''' <summary>
        ''' Shows the message and sets ExitApplication to False, so the program keeps running after
        ''' an unhandled exception on the main thread.
        ''' </summary>
        Private Sub MyApplication_UnhandledException(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.UnhandledExceptionEventArgs) Handles Me.UnhandledException
            MsgBox(e.Exception.Message, MsgBoxStyle.Exclamation, "   Error Occurred")
            e.ExitApplication = False
        End Sub

        ''' <summary>
        ''' FullDB True runs BeginPayrollOnly and False runs BeginDBOnly. The result is True only
        ''' when the chosen call returns True. Startup passes True.
        ''' </summary>
        Public Function UpgradeDB(ByVal FullDB As Boolean) As Boolean
            Dim Con As LantaLio.Converter
            Dim Ret As Boolean = False

            Con = New LantaLio.Converter(My.Settings.AppDataPath, TestMode, "DATABASE-KEY-PLACEHOLDER")
            If Not FullDB Then
                If Con.BeginDBOnly() Then
                    Ret = True
                End If
            Else
                If Con.BeginPayrollOnly() Then
                    Ret = True
                End If
            End If
            Return Ret

        End Function

        ''' <summary>
        ''' Versioned defaults keyed by the Defaults counter. Each block runs once and raises the
        ''' counter, and later blocks override earlier ones. A new install at 0 runs all four
        ''' blocks, ending with SplitFiles False and RecordsPerFile 10000. A counter of 2 runs only
        ''' blocks 3 and 4. New defaults belong in a new block with the next number.
        ''' </summary>
        Private Sub SetDefaults()


            If My.Settings.Defaults < 1 Then
                My.Settings.FPSExceptionsToFile = False
                My.Settings.SplitFiles = True
                My.Settings.RecordsPerFile = 4000
                My.Settings.MaximumExceptions = 1000
                My.Settings.Defaults = 1
            End If
            If My.Settings.Defaults < 2 Then
                My.Settings.TimeOut = 120
                AdvSetting.BSSubType = "C"
                AdvSetting.SplitFiles = True
                AdvSetting.NoRecPerBatch = 100
                My.Settings.Defaults = 2
            End If


            If My.Settings.Defaults < 3 Then
                My.Settings.SplitFiles = False
                My.Settings.RecordsPerFile = 10000
                My.Settings.Defaults = 3
            End If
            If My.Settings.Defaults < 4 Then
                My.Settings.FullP60Print = True
                My.Settings.Defaults = 4
            End If
            ' Whatever the counter says, an empty TimeOut is set back to 120.
            If My.Settings.TimeOut = "" Then My.Settings.TimeOut = 120

        End Sub
    End Class


End Namespace
