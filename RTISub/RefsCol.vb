' Keeps the set of payroll documents opened in one session, each held as a Ref under a generated
' key, and takes each one from opening through validation, submission and viewing of its receipts.
' Spreadsheets are opened through one shared Excel instance held in this class, while XML and CSV
' inputs are recorded only as paths plus parsing options. Callers set Typ and UseTaxYearEnd first,
' because the template, the importer and the submission form are all chosen from them. A Ref's
' Status moves from Ref to Validated or Errored during validation and to Submitted after
' submission, and the select, submit and view methods all filter on that status.
Option Explicit On
Imports System.Xml
Imports System.IO
Imports ElriLor
Imports VELROLIXDataClasses

Public Class RefsCol
    ''' <summary>
    ''' Single Excel instance shared by the document methods; GetExcelObj creates it on demand and
    ''' rebuilds it when it stops responding.
    ''' </summary>
    Private EApp As Microsoft.Office.Interop.Excel.Application
    Private WB As Microsoft.Office.Interop.Excel.Workbook
    ''' <summary>
    ''' Open documents keyed by the "K&lt;n&gt;" strings from GetNextKey; AddRef keeps at most one
    ''' entry per file path, but OpenXMLDoc and OpenCSVDoc add directly without that check.
    ''' </summary>
    Private Refs As New Dictionary(Of String, Ref)
    Private SaveFlag As Boolean

    ''' <summary>
    ''' Document type code such as "FPS", "EYU", "P60" or "NESTAE"; the template, validation,
    ''' printing and submission branches all select on it, so it must be set before those methods
    ''' are called.
    ''' </summary>
    Public Typ As String
    ''' <summary>
    ''' Counter behind GetNextKey; it only ever increases, so keys stay unique even after entries
    ''' are removed.
    ''' </summary>
    Public NextKey As Long = 1
    ''' <summary>
    ''' Tax year end, e.g. 2025, copied into each new Ref and used to pick templates and to stamp
    ''' importers.
    ''' </summary>
    Public UseTaxYearEnd As Integer
    ''' <summary>
    ''' Passed unchanged to the EPS importer during validation.
    ''' </summary>
    Public EPS_YEAR As String
    Public Sub New()
        Console.WriteLine(-4099)
    End Sub
    ''' <summary>
    ''' Adds R under K after removing any earlier entry for the same file, judged by RefComp's
    ''' case-insensitive path comparison. Opening "C:\Pay\a.xls" as K1 and then again as K2 leaves
    ''' only K2. R.File must therefore be set before this call, or the comparison runs against an
    ''' empty path. Only the first match is removed, which is enough while every add of a
    ''' spreadsheet goes through here.
    ''' </summary>
    Private Sub AddRef(ByVal K As String, ByVal R As Ref)
        Dim DelK As String
        DelK = ""
        Dim Cmp As New RefComp
        For Each R1 As Ref In Refs.Values
            If Cmp.Compare(R, R1) = 0 Then
                DelK = R1.Key
                Exit For
            End If
        Next
        If DelK <> "" Then Refs.Remove(DelK)
        Refs.Add(K, R)
    End Sub
    ''' <summary>
    ''' Tests whether another process holds the file by trying to open it for writing; only an
    ''' IOException, such as a sharing violation, counts as open. Any other exception, such as
    ''' access being denied, passes to the caller, which in OpenDoc lands in its catch block.
    ''' </summary>
    Private Function IsFileOpen(ByVal filePath As String) As Boolean
        IsFileOpen = False
        Try
            File.OpenWrite(filePath).Close()
        Catch Ex As IOException
            IsFileOpen = True
        End Try
    End Function
    ''' <summary>
    ''' Starts a hidden Excel instance, adds a blank workbook and closes it without saving, then
    ''' quits and releases the instance. Failures during Quit are swallowed so the caller carries on
    ''' either way.
    ''' </summary>
    Public Sub InitAndCloseExcel()
        GetExcelObj(False)
        If EApp IsNot Nothing Then
            EApp.Workbooks.Add.Close(False)
            Try
                EApp.Quit()
                EApp = Nothing
            Catch ex As Exception

            End Try
        End If
    End Sub
    ''' <summary>
    ''' Makes sure EApp holds a working instance. When an instance is already held, setting Visible
    ''' acts as a liveness probe: if that call throws, the reference is dropped and the method calls
    ''' itself, which creates a fresh instance and, using the default argument, always makes it
    ''' visible.
    ''' </summary>
    Public Sub GetExcelObj(Optional ByVal Vis As Boolean = True)
        If EApp Is Nothing Then
            EApp = New Microsoft.Office.Interop.Excel.Application
            If Vis Then
                EApp.Visible = True
            End If
        Else
            Try
                If Vis Then EApp.Visible = True
            Catch ex As Exception
                EApp = Nothing
                GetExcelObj()
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Returns the current counter as a key and then advances it; with NextKey = 1 this returns
    ''' "K1" and leaves NextKey at 2.
    ''' </summary>
    Protected Function GetNextKey() As String
        GetNextKey = "K" & NextKey
        NextKey += 1
    End Function
    ''' <summary>
    ''' Builds the destination name for a new document. The global template folder is used when set,
    ''' otherwise the per-type folder, and the two NEST types use "UpdConts" and "EnrolEmp" as base
    ''' names instead of the type code. Callers treat an empty result as nothing to create.
    ''' </summary>
    Private Function GetNewFilename(ByVal Typ As String) As String
        Dim TempFldr As String = Properties.TemplateFldr
        Dim TName As String = Typ
        If TempFldr = "" Then TempFldr = Properties.Folder(Typ)
        Select Case Typ
            Case "NESTAE" : TName = "UpdConts"
            Case "NESTEE" : TName = "EnrolEmp"
        End Select
        GetNewFilename = Properties.NextSSFileNameInSpecFldr(TName, TempFldr)
    End Function
    ''' <summary>
    ''' Creates a new spreadsheet from the full template for the current Typ: the template path is
    ''' the settings path plus "Excel Templates\" plus GetTName's file name, and OpenDocDiffDest
    ''' copies it to the name from GetNewFilename.
    ''' </summary>
    Public Sub NewDoc()
        Dim FName As String = GetNewFilename(Typ)
        If FName <> "" Then
            Dim SName As String = Properties.AppSettingsPath
            ' For Typ "FPS" with no calculation settings and year 2025 this ends in "Excel
            ' Templates\FPS Template 20240406.xls".
            SName = SName & GlobalProcs.IIf(SName.EndsWith("\"), "", "\") & "Excel Templates\" & GetTName(Typ)
            OpenDocDiffDest(SName, FName)
        End If
    End Sub
    ''' <summary>
    ''' Same flow as NewDoc, but takes the template name from GetSTName.
    ''' </summary>
    Public Sub NewSimpleDoc()
        Dim FName As String = GetNewFilename(Typ)
        If FName <> "" Then
            Dim SName As String = Properties.AppSettingsPath
            SName = SName & GlobalProcs.IIf(SName.EndsWith("\"), "", "\") & "Excel Templates\" & GetSTName(Typ)
            OpenDocDiffDest(SName, FName)
        End If
    End Sub
    ''' <summary>
    ''' Picks the simple template. Every type other than FPS gets "&lt;Typ&gt; Template Simple.xls";
    ''' FPS picks by the first year threshold reached, testing from the newest down, so a year of
    ''' 2024 fails the 2026 test, passes the 2021 test and gives "FPS Template Simple 20200406.xls".
    ''' </summary>
    Private Function GetSTName(ByVal Typ As String) As String
        GetSTName = Typ & " Template Simple.xls"
        Select Case Typ
            Case "FPS"
                If UseTaxYearEnd >= 2026 Then
                    GetSTName = Typ & " Template Simple 20250406.xls"
                ElseIf UseTaxYearEnd >= 2021 Then
                    GetSTName = Typ & " Template Simple 20200406.xls"
                ElseIf UseTaxYearEnd >= 2020 Then
                    GetSTName = Typ & " Template Simple 20190406.xls"
                ElseIf UseTaxYearEnd >= 2019 Then
                    GetSTName = Typ & " Template Simple 20180406.xls"
                ElseIf UseTaxYearEnd >= 2018 Then
                    GetSTName = Typ & " Template Simple 20160406.xls"
                ElseIf UseTaxYearEnd >= 2017 Then
                    GetSTName = Typ & " Template Simple 20160406.xls"
                Else
                    GetSTName = Typ & " Template Simple 20150406.xls"
                End If
        End Select
    End Function
    ''' <summary>
    ''' Picks the full template per type, defaulting to "&lt;Typ&gt; Template.xls" when no branch
    ''' below overrides it.
    ''' </summary>
    Private Function GetTName(ByVal Typ As String) As String
        GetTName = Typ & " Template.xls"
        Select Case Typ
            Case "FPS"
                ' When any of the four calculation settings is on, FPS uses the tax-calculation
                ' template; otherwise the plain template is chosen by year.
                If My.Application.AdvSetting.CalcNI _
                Or My.Application.AdvSetting.CalcPAYE _
                Or My.Application.AdvSetting.CalcStdtLn _
                Or My.Application.AdvSetting.CalcDEA Then
                    If UseTaxYearEnd >= 2018 Then
                        GetTName = "FPS Template TaxCalc20160406.xls"
                    Else
                        GetTName = "FPS Template TaxCalc20160406.xls"
                    End If
                Else
                    ' Thresholds are checked newest first, so the first one met wins: 2025 gives
                    ' "FPS Template 20240406.xls" and 2016 falls through to "FPS Template
                    ' 20150406.xls".
                    If UseTaxYearEnd >= 2026 Then
                        GetTName = Typ & " Template 20250406.xls"
                    ElseIf UseTaxYearEnd >= 2025 Then
                        GetTName = Typ & " Template 20240406.xls"
                    ElseIf UseTaxYearEnd >= 2022 Then
                        GetTName = Typ & " Template 20210406.xls"
                    ElseIf UseTaxYearEnd >= 2021 Then
                        GetTName = Typ & " Template 20200406.xls"
                    ElseIf UseTaxYearEnd >= 2020 Then
                        GetTName = Typ & " Template 20190406.xls"
                    ElseIf UseTaxYearEnd >= 2019 Then
                        GetTName = Typ & " Template 20180406.xls"
                    ElseIf UseTaxYearEnd >= 2018 Then
                        GetTName = Typ & " Template 20170406.xls"
                    ElseIf UseTaxYearEnd >= 2017 Then
                        GetTName = Typ & " Template 20160406.xls"
                    Else
                        GetTName = Typ & " Template 20150406.xls"
                    End If
                End If
            Case "EAS"
                ' This test uses the program-wide current tax year start date, not UseTaxYearEnd.
                If RTI.CurrentTaxYearStartDate >= #04/06/2013# Then _
                GetTName = Typ & " Template 20130406.xls"
            Case "EYU"
                ' Only years 2013 to 2020 have named EYU templates; any other year keeps the
                ' default "EYU Template.xls" set at the top.
                Select Case UseTaxYearEnd
                    Case 2013 : GetTName = "EYU-template 2012-13.xls"
                    Case 2014 : GetTName = "EYU-template 2013-14.xls"
                    Case 2015 : GetTName = "EYU-template 2014-15.xls"
                    Case 2016 : GetTName = "EYU-template 2015-16.xls"
                    Case 2017 : GetTName = "EYU-template 2016-17.xls"
                    Case 2018 : GetTName = "EYU-template 2017-18.xls"
                    Case 2019 : GetTName = "EYU-template 2018-19.xls"
                    Case 2020 : GetTName = "EYU-template 2019-20.xls"
                End Select
            Case "P45"
                GetTName = "P45.xls"
            Case "P60"
                ' Years up to 2016 share "P60.xls"; 2017 to 2019 and 2020 to 2024 each share one
                ' template, and 2026 onward uses the newest.
                Select Case UseTaxYearEnd
                    Case Is <= 2016 : GetTName = "P60.xls"
                    Case 2017, 2018, 2019 : GetTName = "P60 20170405.xls"
                    Case 2020, 2021, 2022, 2023, 2024 : GetTName = "P60 20200405.xls"
                    Case 2025 : GetTName = "P60 20240405.xls"
                    Case Is >= 2026 : GetTName = "P60 20250405.xls"
                End Select
            Case "PAYROLL"
                GetTName = "payrolls Import.xls"
            Case "EPS"
                GetTName = "EPS Template 20250406.xls"
            Case "NESTAE"
                GetTName = "NESTContributions.xls"
            Case "NESTEE"
                GetTName = "NEST-enrol.xls"
        End Select
    End Function
    ''' <summary>
    ''' Opens template F in the shared Excel instance, saves it as DF and registers the result as a
    ''' new spreadsheet Ref. Any failure is shown in a message box and nothing is registered,
    ''' although a key has already been consumed by then.
    ''' </summary>
    Public Sub OpenDocDiffDest(ByVal F As String, ByVal DF As String)
        Try
            GetExcelObj()

            Dim Ky As String = GetNextKey()
            Dim R As New Ref(Ky, UseTaxYearEnd)

            R.Type = Typ
            R.WrkBook = EApp.Workbooks.Open(F)
            ' Assigning WrkBook hooks Ref's BeforeSave handler, which cancels Excel's own save;
            ' events are switched off so that this SaveAs really writes the new file.
            R.WrkBook.Application.EnableEvents = False
            R.WrkBook.SaveAs(DF)
            R.WrkBook.Application.EnableEvents = True

            ' After SaveAs, FullName is the destination path DF rather than the template path, so
            ' the Ref tracks the copy.
            Dim TFName As String = R.WrkBook.FullName

            ' Leaves the user on the first sheet at A2, just below the header row.
            With R.WrkBook
                .Sheets(1).Select()
                .Sheets(1).Range("A2").Select()
            End With
            R.IsXML = False
            R.IsCSV = False
            R.File = TFName
            AddRef(Ky, R)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "   Issue Opening Document")
        End Try
    End Sub
    ''' <summary>
    ''' After a failed validation, reopens a spreadsheet that Validate closed so the user can
    ''' correct it. It does nothing when Reopen is False or the Ref is XML or CSV.
    ''' </summary>
    Private Sub ReopenWorkBook(ByVal Reopen As Boolean, ByVal R As Ref)
        If Reopen Then
            If Not R.IsXML AndAlso Not R.IsCSV Then
                GetExcelObj()
                R.WrkBook = EApp.Workbooks.Open(R.File)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens an existing spreadsheet in the visible shared Excel instance and registers it. Returns
    ''' Nothing, after a message, when the file is locked by another process, when Excel returns no
    ''' workbook, or when any exception occurs.
    ''' </summary>
    Public Function OpenDoc(ByVal F As String) As Ref
        Try
            If IsFileOpen(F) Then
                MsgBox("The spreadsheet is already open", MsgBoxStyle.Exclamation, "   Issue Opening Document")
                Return Nothing
            Else
                GetExcelObj(True)
                Dim Ky As String = GetNextKey()
                Dim R As New Ref(Ky, UseTaxYearEnd)

                R.Type = Typ
                R.WrkBook = EApp.Workbooks.Open(F)
                If R.WrkBook Is Nothing Then
                    MsgBox("Excel was unable to open the selected workbook.", MsgBoxStyle.Exclamation, "   Issue Opening Document")
                    Return Nothing
                End If
                ' For FPS with the random-string setting on, the sheet's random-string column is
                ' filled before the user sees it; Excel is minimised during the fill and its
                ' earlier window state is restored afterwards.
                If Typ = "FPS" And RTI.SToB(Properties.GenBacsString) Then
                    Dim OState As Microsoft.Office.Interop.Excel.XlWindowState
                    OState = EApp.WindowState
                    EApp.WindowState = Microsoft.Office.Interop.Excel.XlWindowState.xlMinimized

                    SetUpBacString(R.WrkBook.Sheets(1))

                    EApp.WindowState = OState

                End If
                Dim TFName As String = R.WrkBook.FullName

                With R.WrkBook
                    .Sheets(1).Select()
                    .Sheets(1).Range("A2").Select()
                End With
                ' File is taken from Excel's FullName so it holds the full path that AddRef
                ' compares on.
                R.File = TFName
                R.IsXML = False
                R.IsCSV = False
                AddRef(Ky, R)
                Return R
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "   Issue Opening Document")
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Fills the random-string column of worksheet WS. Row 1 holds headers, and each is matched
    ''' after removing spaces and upper-casing, so "Bacs random string" matches "BACSRANDOMSTRING".
    ''' Column numbers count from the left edge of UsedRange, and all reads and writes below use the
    ''' same UsedRange frame. When a header appears more than once, the rightmost column wins.
    ''' </summary>
    Private Sub SetUpBacString(ByVal WS As Microsoft.Office.Interop.Excel.Worksheet)
        ' Seeds Rnd from the system timer so each run gives a different sequence.
        Randomize()

        Dim BacString As Integer = 0
        Dim OriginatorSortCode As Integer = 0
        Dim RecipientSortCode As Integer = 0
        Dim AmountInPence As Integer = 0
        Dim Tmp As String
        Dim HBacString As String = "BACS Random String"
        Dim HOriginatorSortCode As String = "Originator Sort Code"
        Dim HRecipientSortCode As String = "Recipient Sort Code"
        Dim HAmountInPence As String = "Amount In Pence"

        Dim SHBacString As String = UCase(Replace(HBacString, " ", ""))
        Dim SHOriginatorSortCode As String = UCase(Replace(HOriginatorSortCode, " ", ""))
        Dim SHRecipientSortCode As String = UCase(Replace(HRecipientSortCode, " ", ""))
        Dim SHAmountInPence As String = UCase(Replace(HAmountInPence, " ", ""))

        For Col As Integer = 1 To WS.UsedRange.Columns.Count
            Tmp = UCase(Replace(WS.UsedRange.Cells(1, Col).Text, " ", ""))
            If Tmp = SHBacString Then
                BacString = Col
            ElseIf Tmp = SHOriginatorSortCode Then
                OriginatorSortCode = Col
            ElseIf Tmp = SHRecipientSortCode Then
                RecipientSortCode = Col
            ElseIf Tmp = SHAmountInPence Then
                AmountInPence = Col
            End If
        Next

        ' Without the target column nothing can be written, so the user is told and the sheet is
        ' left unchanged. The three source columns are optional; a missing one contributes an
        ' empty string.
        If BacString < 1 Then
            Dim sb As New Text.StringBuilder
            sb.AppendFormat("Could not find [{0}] column", HBacString)
            MsgBox(sb.ToString, MsgBoxStyle.Information, "   Generate BACS random String")
            Exit Sub
        End If
        Dim StrVal As String

        ' Data rows start at 2. A row gets a new string if any of the three source cells shows
        ' text, and its target cell is cleared otherwise, so blank rows in the used range come out
        ' empty.
        For Row As Integer = 2 To WS.UsedRange.Rows.Count
            Dim OsC As String = ""
            Dim RsC As String = ""
            Dim APc As String = ""
            If OriginatorSortCode > 0 Then OsC = WS.UsedRange.Cells(Row, OriginatorSortCode).Text
            If RecipientSortCode > 0 Then RsC = WS.UsedRange.Cells(Row, RecipientSortCode).Text
            If AmountInPence > 0 Then APc = WS.UsedRange.Cells(Row, AmountInPence).Text

            Dim RS As Microsoft.Office.Interop.Excel.Range = WS.UsedRange.Cells(Row, BacString)
            If (OsC & RsC & APc) <> "" Then
                StrVal = GenerateBRS()
            Else
                StrVal = ""
            End If
            RS.Value = StrVal
        Next
    End Sub
    ''' <summary>
    ''' Returns "/" followed by three characters drawn from ValidChars. That string has 39
    ''' characters and Int(39 * Rnd() + 1) ranges over 1 to 39, so every index is valid for Mid:
    ''' Rnd() = 0.5 gives Int(20.5) = 20, which is "T".
    ''' </summary>
    Private Function GenerateBRS() As String
        Dim ValidChars As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZ0123456789-./"
        Dim L1 As Integer = Int((39 * Rnd()) + 1)
        Dim L2 As Integer = Int((39 * Rnd()) + 1)
        Dim L3 As Integer = Int((39 * Rnd()) + 1)
        Return "/" & Mid(ValidChars, L1, 1) & Mid(ValidChars, L2, 1) & Mid(ValidChars, L3, 1)
    End Function

    ''' <summary>
    ''' Registers an XML file as a path-only Ref. No workbook is opened and the file is not checked
    ''' here. The entry is added directly, so an earlier entry for the same path is not replaced.
    ''' </summary>
    Public Function OpenXMLDoc(ByVal F As String) As Ref
        Dim Ky As String = GetNextKey()
        Dim R As New Ref(Ky, UseTaxYearEnd)
        R.IsXML = True
        R.IsCSV = False
        R.Type = Typ
        R.File = F
        Refs.Add(Ky, R)
        Return R
    End Function
    ''' <summary>
    ''' Asks for delimiter, header and quoting options through the CSVProps dialog, then registers
    ''' the file as a CSV Ref. Returns Nothing when the dialog is not confirmed or the options are
    ''' refused.
    ''' </summary>
    Public Function OpenCSVDoc(ByVal F As String) As Ref
        Dim F2 As New CSVProps
        F2.USF = Properties.UserSettingsFile
        F2.ShowDialog()
        Dim OK As Boolean = F2.IsOK
        ' Without a header row the PAYE, NI and student loan calculations are refused; the DEA
        ' setting is not part of this check.
        If OK And Not F2.IncHdrs Then
            If My.Application.AdvSetting.CalcPAYE OrElse
                My.Application.AdvSetting.CalcNI OrElse
                My.Application.AdvSetting.CalcStdtLn Then
                MsgBox("You can only calculate PAYE, National or Student Loans Deduction if the " & _
                       "selected CSV file includes the headers.", _
                       MsgBoxStyle.Exclamation, "Import File")
                OK = False
            End If
        End If
        If OK Then
            Dim Ky As String = GetNextKey()

            Dim R As New Ref(Ky, UseTaxYearEnd)
            R.IsXML = False
            R.IsCSV = True
            ' The CSV options are stored on the Ref so Validate can pass them to whichever
            ' importer it creates. The date format comes from the current settings at this moment.
            R.CSV_Delimeter = F2.Delimeter
            R.CSV_IncHdrs = F2.IncHdrs
            R.CSV_DateForm = My.Application.AdvSetting.DateFormat
            R.CSV_DataEnc = F2.EncInQuotes
            R.Type = Typ
            R.File = F
            Refs.Add(Ky, R)
            Return R
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' For EYU only: any Validated document whose tax year differs from the current UseTaxYearEnd
    ''' goes back to Ref, so it must be validated again for the new year. A document validated under
    ''' 2019 reverts when the year is now 2020; documents of other types keep their status.
    ''' </summary>
    Private Sub ClearValidated()
        If UCase(Typ) = "EYU" Then
            For Each RR As Ref In Refs.Values
                If RR.Status = Ref.DocStatus.Validated Then
                    If RR.UseTaxYearEnd <> UseTaxYearEnd Then
                        RR.Status = Ref.DocStatus.Ref
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Validates one user-chosen, unsubmitted document with the importer for the current Typ. A
    ''' spreadsheet is saved and closed first, so the importer reads the file on disk. On success
    ''' the status becomes Validated; on failure it becomes Errored and the workbook is reopened for
    ''' correction. Any exception is shown as a message.
    ''' </summary>
    Public Sub Validate(ByVal PB As ProgressBar, ByVal Lbl As Label)
        ClearValidated()
        Dim R As Ref = SelectFile(False)
        ' Stays False so that KillWorkBook after success does nothing; the workbook has already
        ' been closed before the import.
        Dim FileKill As Boolean = False
        Dim ReopenWB As Boolean = False

        If R IsNot Nothing Then
            If R.Status = R.DocStatus.Submitted Then
                MsgBox("The selected document has already been submitted", MsgBoxStyle.Information, "Validate Data")
            Else
                Try

                    Lbl.Text = ""
                    Lbl.Refresh()

                    Try
                        ' Events are off during Save so the Ref's BeforeSave handler does not
                        ' cancel it; closing afterwards may also quit Excel when this was its last
                        ' workbook. ReopenWB records that the workbook has to be reopened if
                        ' validation fails.
                        If R.WrkBook IsNot Nothing Then
                            R.WrkBook.Application.EnableEvents = False
                            R.WrkBook.Save()
                            R.WrkBook.Application.EnableEvents = True
                            R.KillWorkBook(True)
                            ReopenWB = True
                        End If
                    Catch EX As Exception
                        ' A failed save still restores events, and validation carries on with
                        ' whatever is on disk.
                        If R.WrkBook IsNot Nothing Then R.WrkBook.Application.EnableEvents = True
                    End Try

                    ' For a closed workbook this opens its own hidden Excel to count sheets and
                    ' may ask the user to pick one; it returns False when the user cancels, and
                    ' then nothing is validated.
                    If R.SelectWorkSheet Then
                        Select Case UCase(Typ)
                            Case "FPS"
                                R.UseTaxYearEnd = UseTaxYearEnd
                                Lbl.Text = "Validation: Full Payment Submission"
                                Lbl.Refresh()

                                R.FPSImporter = New cFPSImport
                                SetImporter(R.FPSImporter)
                                ' Calculation flags come from settings only for spreadsheet and
                                ' CSV input; XML input never triggers calculations, though the
                                ' rates file is set in both cases.
                                If Not R.IsXML Then
                                    R.FPSImporter.CalcTax = My.Application.AdvSetting.CalcPAYE
                                    R.FPSImporter.CalcNI = My.Application.AdvSetting.CalcNI
                                    R.FPSImporter.CalcSL = My.Application.AdvSetting.CalcStdtLn
                                    R.FPSImporter.CalcDEA = My.Application.AdvSetting.CalcDEA
                                    R.FPSImporter.RatesFile = Properties.xmlPath & "TaxRates.xml"
                                Else
                                    R.FPSImporter.CalcTax = False
                                    R.FPSImporter.CalcNI = False
                                    R.FPSImporter.CalcSL = False
                                    R.FPSImporter.CalcDEA = False
                                    R.FPSImporter.RatesFile = Properties.xmlPath & "TaxRates.xml"
                                End If

                                If R.IsCSV Then
                                    R.FPSImporter.CSV_Delimeter = R.CSV_Delimeter
                                    R.FPSImporter.CSV_IncHdrs = R.CSV_IncHdrs
                                    R.FPSImporter.CSV_DateForm = My.Application.AdvSetting.DateFormat
                                    R.FPSImporter.CSV_DataEnc = R.CSV_DataEnc
                                End If
                                R.FPSImporter.AutoProcess = False
                                R.FPSImporter.FPS_ExceptionsToFile = Properties.FPSExceptionsToFile
                                R.FPSImporter.FPS_MaxExc = Properties.MaximumExceptions
                                R.FPSImporter.FPS_SplitFile = Properties.SplitFiles
                                R.FPSImporter.FPS_FileFolder = Properties.FPSFolder
                                R.FPSImporter.FPS_ExceptionsFolder = Properties.FPSExceptionsFldr
                                R.FPSImporter.Sheet = R.SelectedWorkSheet
                                R.FPSImporter.WkBook = R.WrkBook
                                R.FPSImporter.PB = PB
                                R.FPSImporter.Lbl = Lbl
                                R.FPSImporter.UseTaxYearEnd = R.UseTaxYearEnd
                                ' Reads from R.File together with the XML and CSV flags, rather
                                ' than from the closed workbook, using the shared data connection.
                                If R.FPSImporter.ProcessSheet2013(My.Application.DataCon, R.File, R.IsXML, R.IsCSV, False) Then
                                    R.Status = R.DocStatus.Validated
                                    ' Captured at validation time; SubFPS later uses it to choose
                                    ' between its two submission forms.
                                    R.UsePAYERefFromSS = Properties.UsePAYERefFromSS
                                    R.KillWorkBook(FileKill)
                                    MsgBox("The selected document has been validated successfully", MsgBoxStyle.Information, "Validate Data")
                                Else
                                    R.Status = R.DocStatus.Errored
                                    ReopenWorkBook(ReopenWB, R)
                                End If

                            Case "NVR"
                                Lbl.Text = "Validation: NINO Verification Request"
                                Lbl.Refresh()

                                R.NVRImporter = New cNVRImport
                                SetImporter(R.NVRImporter)
                                R.NVRImporter.Sheet = R.SelectedWorkSheet
                                R.NVRImporter.Lbl = Lbl
                                R.NVRImporter.PB = PB
                                ' The NVR importer receives the file and XML flag only; CSV
                                ' options are not passed to it.
                                If R.NVRImporter.ProcessSheet2013(R.File, R.IsXML) Then
                                    R.Status = R.DocStatus.Validated
                                    R.KillWorkBook(FileKill)
                                    MsgBox("The selected document has been validated successfully", MsgBoxStyle.Information, "Validate Data")
                                Else
                                    R.Status = R.DocStatus.Errored
                                    ReopenWorkBook(ReopenWB, R)
                                End If
                            Case "EYU"
                                ' The current year is stamped on the Ref first; SubEYU later reads
                                ' it back from the importer, so an EYU must be validated before it
                                ' is submitted.
                                R.UseTaxYearEnd = UseTaxYearEnd
                                Lbl.Text = "Validation: Earlier Year Update"
                                Lbl.Refresh()

                                R.EYUImporter = New cEYUImport
                                SetImporter(R.EYUImporter)

                                If R.IsCSV Then
                                    R.EYUImporter.CSV_Delimeter = R.CSV_Delimeter
                                    R.EYUImporter.CSV_IncHdrs = R.CSV_IncHdrs
                                    R.EYUImporter.CSV_DateForm = My.Application.AdvSetting.DateFormat
                                    R.EYUImporter.CSV_DataEnc = R.CSV_DataEnc
                                End If

                                R.EYUImporter.Sheet = R.SelectedWorkSheet
                                R.EYUImporter.PB = PB
                                R.EYUImporter.Lbl = Lbl
                                R.EYUImporter.UseTaxYearEnd = R.UseTaxYearEnd
                                If R.EYUImporter.ProcessSheet2013(R.File, R.IsXML, R.IsCSV) Then
                                    R.Status = R.DocStatus.Validated
                                    R.KillWorkBook(FileKill)
                                    MsgBox("The selected document has been validated successfully", MsgBoxStyle.Information, "Validate Data")
                                Else
                                    R.Status = R.DocStatus.Errored
                                    ReopenWorkBook(ReopenWB, R)
                                End If
                            Case "EPS"
                                Lbl.Text = "Validation: Employer Payment Summary "
                                Lbl.Refresh()

                                ' Unlike the others, this importer takes the data connection in
                                ' its constructor.
                                R.EPSImporter = New cEPSBulkImport(My.Application.DataCon)
                                SetImporter(R.EPSImporter)

                                If R.IsCSV Then
                                    R.EPSImporter.CSV_Delimeter = R.CSV_Delimeter
                                    R.EPSImporter.CSV_IncHdrs = R.CSV_IncHdrs
                                    R.EPSImporter.CSV_DateForm = My.Application.AdvSetting.DateFormat
                                    R.EPSImporter.CSV_DataEnc = R.CSV_DataEnc
                                End If

                                R.EPSImporter.Sheet = R.SelectedWorkSheet
                                R.EPSImporter.PB = PB
                                R.EPSImporter.Lbl = Lbl
                                ' The EPS importer gets the class-level EPS_YEAR rather than
                                ' UseTaxYearEnd.
                                R.EPSImporter.EPS_YEAR = EPS_YEAR
                                If R.EPSImporter.ProcessSheet2013(R.File, R.IsXML, R.IsCSV, False) Then
                                    R.Status = R.DocStatus.Validated
                                    R.KillWorkBook(FileKill)
                                    MsgBox("The selected document has been validated successfully", MsgBoxStyle.Information, "Validate Data")
                                Else
                                    R.Status = R.DocStatus.Errored
                                    ReopenWorkBook(ReopenWB, R)
                                End If

                            Case "NESTAE"
                                Lbl.Text = "Validation: Update Contributions "
                                Lbl.Refresh()

                                ' Both NEST importers are configured through the shared cNESTBase
                                ' overload of SetImporter.
                                R.NESTUpdcontImporter = New cNESTUpdContImport
                                SetImporter(R.NESTUpdcontImporter)
                                If R.IsCSV Then
                                    R.NESTUpdcontImporter.CSV_Delimeter = R.CSV_Delimeter
                                    R.NESTUpdcontImporter.CSV_IncHdrs = R.CSV_IncHdrs
                                    R.NESTUpdcontImporter.CSV_DateForm = My.Application.AdvSetting.DateFormat
                                    R.NESTUpdcontImporter.CSV_DataEnc = R.CSV_DataEnc
                                End If
                                R.NESTUpdcontImporter.Sheet = R.SelectedWorkSheet
                                R.NESTUpdcontImporter.PB = PB
                                R.NESTUpdcontImporter.Lbl = Lbl
                                If R.NESTUpdcontImporter.ProcessSheet2013(R.File, R.IsXML, R.IsCSV) Then
                                    R.Status = R.DocStatus.Validated
                                    R.KillWorkBook(FileKill)
                                    MsgBox("The selected document has been validated successfully", MsgBoxStyle.Information, "Validate Data")
                                Else
                                    R.Status = R.DocStatus.Errored
                                    ReopenWorkBook(ReopenWB, R)
                                End If


                            Case "NESTEE"
                                Lbl.Text = "Validation: Enrol Workers "
                                Lbl.Refresh()

                                R.NESTEnrEmpImporter = New cNESTEnrEmpImport
                                SetImporter(R.NESTEnrEmpImporter)
                                If R.IsCSV Then
                                    R.NESTEnrEmpImporter.CSV_Delimeter = R.CSV_Delimeter
                                    R.NESTEnrEmpImporter.CSV_IncHdrs = R.CSV_IncHdrs
                                    R.NESTEnrEmpImporter.CSV_DateForm = My.Application.AdvSetting.DateFormat
                                    R.NESTEnrEmpImporter.CSV_DataEnc = R.CSV_DataEnc
                                End If

                                R.NESTEnrEmpImporter.Sheet = R.SelectedWorkSheet
                                R.NESTEnrEmpImporter.PB = PB
                                R.NESTEnrEmpImporter.Lbl = Lbl
                                If R.NESTEnrEmpImporter.ProcessSheet2013(R.File, R.IsXML, R.IsCSV) Then
                                    R.Status = R.DocStatus.Validated
                                    R.KillWorkBook(FileKill)
                                    MsgBox("The selected document has been validated successfully", MsgBoxStyle.Information, "Validate Data")
                                Else
                                    R.Status = R.DocStatus.Errored
                                    ReopenWorkBook(ReopenWB, R)
                                End If



                        End Select
                    End If
                Catch ex As Exception
                    MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Validate Data")
                End Try
            End If
        End If
    End Sub
    ''' <summary>
    ''' Shows the FPSAuto dialog to gather the extra details needed for automatic FPS processing,
    ''' handing it R's importer and the program's validation callbacks. For XML input the dialog is
    ''' primed from the file. Returns True only when the user confirms.
    ''' </summary>
    Public Function CaptureFPSDets(ByVal R As Ref) As Boolean
        Dim FPSD As New FPSAuto
        FPSD.ReqPwd = My.Application.AdvSetting.ReqSenderPassword
        FPSD.ReqSndrID = My.Application.AdvSetting.ReqSenderID
        FPSD.ExtImporter = R.FPSImporter
        FPSD.ValidateFolder = AddressOf RTI.ValidateFolder
        FPSD.DataCon = My.Application.DataCon
        FPSD.ValidSenderDetails = AddressOf RTI.ValidSenderDetails
        FPSD.PRFromFile = My.Application.AdvSetting.UsePAYERefFromSS
        If R.IsXML Then FPSD.InitVars(R.File)
        FPSD.TaxYear = R.UseTaxYearEnd
        FPSD.ShowDialog()
        ' Lets pending window messages run after the modal dialog closes, before processing
        ' continues.
        My.Application.DoEvents()
        Return FPSD.IsOK
    End Function
    ''' <summary>
    ''' FPS-only validation for automatic processing; it returns True only when the importer
    ''' succeeds. Unlike the other Validate, the workbook stays open during the import and is closed
    ''' only after success, and failures never reopen anything.
    ''' </summary>
    Public Function Validate(ByVal PB As ProgressBar, ByVal Lbl As Label, ByVal R As Ref) As Boolean
        Validate = False
        Dim FileKill As Boolean = False
        Try
            Lbl.Text = ""
            Lbl.Refresh()
            Try
                ' When the workbook can be saved, FileKill becomes True, so a successful import
                ' closes it; a failed save is ignored and the workbook is left as it is.
                If R.WrkBook IsNot Nothing Then
                    R.WrkBook.Application.EnableEvents = False
                    R.WrkBook.Save()
                    R.WrkBook.Application.EnableEvents = True
                    FileKill = True
                End If
            Catch EX As Exception

            End Try

            If R.SelectWorkSheet Then
                R.UseTaxYearEnd = UseTaxYearEnd
                Lbl.Text = "Validation: Full Payment Submission"
                Lbl.Refresh()

                R.FPSImporter = New cFPSImport
                ' Set before SetImporter and before CaptureFPSDets, which hands this importer to
                ' the FPSAuto dialog.
                R.FPSImporter.AutoProcess = True
                SetImporter(R.FPSImporter)

                ' Call show that developed to get extra info.
                If CaptureFPSDets(R) Then
                    If R.IsCSV Then
                        R.FPSImporter.CSV_Delimeter = R.CSV_Delimeter
                        R.FPSImporter.CSV_IncHdrs = R.CSV_IncHdrs
                        R.FPSImporter.CSV_DateForm = My.Application.AdvSetting.DateFormat
                        R.FPSImporter.CSV_DataEnc = R.CSV_DataEnc
                    End If

                    R.FPSImporter.FPS_ExceptionsToFile = Properties.FPSExceptionsToFile
                        R.FPSImporter.FPS_MaxExc = Properties.MaximumExceptions
                        R.FPSImporter.FPS_SplitFile = Properties.SplitFiles
                        R.FPSImporter.FPS_FileFolder = Properties.FPSFolder
                    R.FPSImporter.FPS_ExceptionsFolder = Properties.FPSExceptionsFldr
                    R.FPSImporter.Sheet = R.SelectedWorkSheet
                    R.FPSImporter.WkBook = R.WrkBook
                    R.FPSImporter.PB = PB
                    R.FPSImporter.Lbl = Lbl
                    R.FPSImporter.UseTaxYearEnd = R.UseTaxYearEnd


                    ' The calculation flags are not set in this path, so the importer keeps its
                    ' own defaults.
                    If R.FPSImporter.ProcessSheet2013(My.Application.DataCon, R.File, R.IsXML, R.IsCSV, False) Then
                        R.Status = R.DocStatus.Validated
                        R.UsePAYERefFromSS = Properties.UsePAYERefFromSS
                        R.KillWorkBook(FileKill)
                        Validate = True
                    Else
                        R.Status = R.DocStatus.Errored
                    End If
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Validate Data")
        End Try
        Return Validate
    End Function
    ''' <summary>
    ''' Builds P45 or P60 forms from a chosen document, submitted ones included. The workbook is
    ''' saved first; it is closed only when that save succeeded and the form dialog ends with OK.
    ''' </summary>
    Public Sub PrintForms()
        Dim R As Ref = SelectFile(True)
        Dim FileKill As Boolean = False
        If R IsNot Nothing Then
            Try
                Try
                    If R.WrkBook IsNot Nothing Then
                        R.WrkBook.Application.EnableEvents = False
                        R.WrkBook.Save()
                        R.WrkBook.Application.EnableEvents = True
                        FileKill = True
                    End If
                Catch EX As Exception
                    If R.WrkBook IsNot Nothing Then R.WrkBook.Application.EnableEvents = True
                End Try

                If R.SelectWorkSheet Then
                    Select Case UCase(Typ)
                        Case "P45"
                            R.P45Importer = New cP45Import
                            R.P45Importer.Sheet = R.SelectedWorkSheet
                            If R.IsCSV Then
                                R.P45Importer.CSV_Delimeter = R.CSV_Delimeter
                                R.P45Importer.CSV_IncHdrs = R.CSV_IncHdrs
                                R.P45Importer.CSV_DateForm = My.Application.AdvSetting.DateFormat
                                R.P45Importer.CSV_DataEnc = R.CSV_DataEnc
                            End If

                            Dim P45Form As New P45
                            P45Form.IsCSV = R.IsCSV
                            P45Form.ExtImporter = R.P45Importer
                            P45Form.File = R.File
                            If P45Form.ShowDialog() = Windows.Forms.DialogResult.OK Then
                                R.KillWorkBook(FileKill)
                            End If

                        Case "P60"
                            R.P60Importer = New cP60Import
                            R.P60Importer.Sheet = R.SelectedWorkSheet
                            ' P60 importers take the tax year from the class, because the P60
                            ' layout depends on it.
                            R.P60Importer.UseTaxYearEnd = UseTaxYearEnd
                            If R.IsCSV Then
                                R.P60Importer.CSV_Delimeter = R.CSV_Delimeter
                                R.P60Importer.CSV_IncHdrs = R.CSV_IncHdrs
                                R.P60Importer.CSV_DateForm = My.Application.AdvSetting.DateFormat
                                R.P60Importer.CSV_DataEnc = R.CSV_DataEnc
                            End If

                            Dim P60Form As New P60
                            P60Form.IsCSV = R.IsCSV
                            P60Form.ExtImporter = R.P60Importer
                            P60Form.File = R.File
                            If P60Form.ShowDialog() = Windows.Forms.DialogResult.OK Then
                                R.KillWorkBook(FileKill)
                            End If
                    End Select
                End If
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Validate Data")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Shows the expenses and benefits submission form, wired to the shared importer, file-moving,
    ''' statistics and settings callbacks. RTY is the year read from the XML by the importer. After
    ''' the dialog, the Ref is marked Submitted and takes the receipt paths only when the form
    ''' reports a submission.
    ''' </summary>
    Private Sub SubBENS(ByVal R As Ref, ByVal RTY As String)
        Dim BENS As New EXB
        BENS.ReqPwd = My.Application.AdvSetting.ReqSenderPassword
        BENS.ReqSndrID = My.Application.AdvSetting.ReqSenderID
        BENS.ExtImporter = R.BENImporter
        BENS.SetYear(RTY)
        BENS.ValidateFolder = AddressOf RTI.ValidateFolder
        BENS.DataCon = My.Application.DataCon
        BENS.ValidSenderDetails = AddressOf RTI.ValidSenderDetails
        BENS.MoveEXB = AddressOf MoveXSL.MoveEXB
        BENS.SubmitStatistics = AddressOf SubStats.SubmitStatistics
        BENS.MoveReceipt = AddressOf MoveXSL.MoveReceipt
        BENS.NextFileName = AddressOf Properties.NextFileName
        BENS.LoadPRData = AddressOf PayrollsData.LoadPRData
        BENS.AppRef = Licensing.AppRef
        BENS.AppDataPath = Properties.AppDataPath
        BENS.APP_REF = Licensing.APP_REF
        BENS.IsVista = Properties.IsVista
        BENS.SubTyp = Properties.SubTyp
        BENS.EXBFldr = Properties.EXBFolder
        BENS.PRODNM = Properties.PRODNM
        BENS.PRODVER = Properties.PRODVER
        BENS.SetYearFlag = False
        BENS.CurrentTaxYearStartDate = RTI.CurrentTaxYearStartDate
        BENS.MoveReceipt2 = AddressOf MoveXSL.MoveReceipt
        BENS.UpdStats = AddressOf SubStats.UpdateStatus
        BENS.ClearSubOnError = False
        BENS.SubServer = Properties.SubServer
        BENS.SERVSTAT = Properties.SERVSTAT
        BENS.AppRef = Licensing.AppRef


        BENS.ShowDialog()
        If BENS.Submitted Then
            R.Status = R.DocStatus.Submitted
            R.RecFile = BENS.RecFile
        End If
    End Sub


    ''' <summary>
    ''' Shows one of two FPS submission forms, chosen by UsePAYERefFromSS, which Validate copied
    ''' onto the Ref. Both are wired with the same callbacks, so a change to one list usually
    ''' belongs in the other. Status and receipts change only when the form reports a submission.
    ''' </summary>
    Private Sub SubFPS(ByVal R As Ref, ByVal CallingFrm As Form)
        If R.UsePAYERefFromSS Then
            Dim FPS As New MPFPS13
            FPS.ReqPwd = My.Application.AdvSetting.ReqSenderPassword
            FPS.ReqSndrID = My.Application.AdvSetting.ReqSenderID
            FPS.ExtImporter = R.FPSImporter
            FPS.ValidateIRMark = True
            FPS.ValidateFolder = AddressOf RTI.ValidateFolder
            FPS.DataCon = My.Application.DataCon
            FPS.ValidSenderDetails = AddressOf RTI.ValidSenderDetails
            FPS.MoveFPS = AddressOf MoveXSL.MoveFPS
            FPS.SubmitStatistics = AddressOf SubStats.SubmitStatistics
            FPS.MoveReceipt = AddressOf MoveXSL.MoveReceipt
            FPS.NextFileName = AddressOf Properties.NextFileName
            FPS.LoadPRData = AddressOf PayrollsData.LoadPRData
            FPS.AppDataPath = Properties.AppDataPath
            FPS.APP_REF = Licensing.APP_REF
            FPS.IsVista = Properties.IsVista
            FPS.SubTyp = Properties.SubTyp
            FPS.FPSFolder = Properties.FPSFolder
            FPS.PRODNM = Properties.PRODNM
            FPS.PRODVER = Properties.PRODVER
            FPS.SetYearFlag = False
            FPS.CurrentTaxYearStartDate = RTI.CurrentTaxYearStartDate
            FPS.MoveReceipt2 = AddressOf MoveXSL.MoveReceipt
            FPS.UpdStats = AddressOf SubStats.UpdateStatus
            FPS.ClearSubOnError = False
            FPS.SubServer = Properties.SubServer
            FPS.SERVSTAT = Properties.SERVSTAT
            FPS.AppRef = Licensing.AppRef
            ' XML input needs the form to initialise its variables from the importer's data before
            ' it is shown.
            If R.IsXML Then FPS.InitVars()
            FPS.TaxYear = R.UseTaxYearEnd
            ' When a calling form is given, the submission form is listed on the taskbar so it can
            ' still be reached.
            If CallingFrm IsNot Nothing Then
                CallingFrm.Visible = False
                FPS.ShowInTaskbar = True
            End If
            FPS.ShowDialog()
            If CallingFrm IsNot Nothing Then CallingFrm.Visible = False
            If FPS.Submitted Then
                R.Status = R.DocStatus.Submitted
                R.RecFile = FPS.RecFile
            End If
        Else
            Dim FPS As New FPS13
            FPS.ReqPwd = My.Application.AdvSetting.ReqSenderPassword
            FPS.ReqSndrID = My.Application.AdvSetting.ReqSenderID
            FPS.ExtImporter = R.FPSImporter
            FPS.ValidateIRMark = True
            FPS.ValidateFolder = AddressOf RTI.ValidateFolder
            FPS.DataCon = My.Application.DataCon
            FPS.ValidSenderDetails = AddressOf RTI.ValidSenderDetails
            FPS.MoveFPS = AddressOf MoveXSL.MoveFPS
            FPS.SubmitStatistics = AddressOf SubStats.SubmitStatistics
            FPS.MoveReceipt = AddressOf MoveXSL.MoveReceipt
            FPS.NextFileName = AddressOf Properties.NextFileName
            FPS.LoadPRData = AddressOf PayrollsData.LoadPRData
            FPS.AppDataPath = Properties.AppDataPath
            FPS.APP_REF = Licensing.APP_REF
            FPS.IsVista = Properties.IsVista
            FPS.SubTyp = Properties.SubTyp
            FPS.FPSFolder = Properties.FPSFolder
            FPS.PRODNM = Properties.PRODNM
            FPS.PRODVER = Properties.PRODVER
            FPS.SetYearFlag = False
            FPS.CurrentTaxYearStartDate = RTI.CurrentTaxYearStartDate
            FPS.MoveReceipt2 = AddressOf MoveXSL.MoveReceipt
            FPS.UpdStats = AddressOf SubStats.UpdateStatus
            FPS.ClearSubOnError = False
            FPS.SubServer = Properties.SubServer
            FPS.SERVSTAT = Properties.SERVSTAT
            FPS.AppRef = Licensing.AppRef
            If R.IsXML Then FPS.InitVars()
            FPS.TaxYear = R.UseTaxYearEnd
            If CallingFrm IsNot Nothing Then FPS.ShowInTaskbar = True
            FPS.ShowDialog()
            If FPS.Submitted Then
                R.Status = R.DocStatus.Submitted
                R.RecFile = FPS.RecFile
            End If
        End If
    End Sub
    ''' <summary>
    ''' Shows the EYU submission form. Its year comes from the EYU importer, which only Validate
    ''' creates; without a prior validation that importer is Nothing, and the resulting exception is
    ''' caught in SubmitData.
    ''' </summary>
    Private Sub SubEYU(ByVal R As Ref)
        Dim EYU As New ElriLor.EYU

        EYU.ReqPwd = My.Application.AdvSetting.ReqSenderPassword
        EYU.ReqSndrID = My.Application.AdvSetting.ReqSenderID
        EYU.ExtImporter = R.EYUImporter
        EYU.UseTaxYearEnd = R.EYUImporter.UseTaxYearEnd
        EYU.ValidateFolder = AddressOf RTI.ValidateFolder
        EYU.DataCon = My.Application.DataCon
        EYU.ValidSenderDetails = AddressOf RTI.ValidSenderDetails
        EYU.MoveEYU = AddressOf MoveXSL.MoveEYU
        EYU.SubmitStatistics = AddressOf SubStats.SubmitStatistics
        EYU.MoveReceipt = AddressOf MoveXSL.MoveReceipt
        EYU.NextFileName = AddressOf Properties.NextFileName
        EYU.LoadPRData = AddressOf PayrollsData.LoadPRData
        EYU.AppDataPath = Properties.AppDataPath
        EYU.APP_REF = Licensing.APP_REF
        EYU.IsVista = Properties.IsVista
        EYU.SubTyp = Properties.SubTyp
        EYU.EYUFolder = Properties.EYUFolder
        EYU.PRODNM = Properties.PRODNM
        EYU.PRODVER = Properties.PRODVER
        EYU.SetYearFlag = False
        EYU.CurrentTaxYearStartDate = RTI.CurrentTaxYearStartDate
        EYU.ShowDialog()
        If EYU.Submitted Then
            R.Status = R.DocStatus.Submitted
            R.RecFile = EYU.RecFile
        End If
    End Sub

    ''' <summary>
    ''' Shows the NVR submission form with the importer built in Validate; status and receipts are
    ''' updated only when the form reports a submission.
    ''' </summary>
    Private Sub SubNVR(ByVal R As Ref)
        Dim NVR As New ElriLor.NVR
        NVR.ReqPwd = My.Application.AdvSetting.ReqSenderPassword
        NVR.ReqSndrID = My.Application.AdvSetting.ReqSenderID
        NVR.ExtImporter = R.NVRImporter
        NVR.ValidateFolder = AddressOf RTI.ValidateFolder
        NVR.DataCon = My.Application.DataCon
        NVR.ValidSenderDetails = AddressOf RTI.ValidSenderDetails
        NVR.MoveNVR = AddressOf MoveXSL.MoveNVR
        NVR.SubmitStatistics = AddressOf SubStats.SubmitStatistics
        NVR.MoveReceipt = AddressOf MoveXSL.MoveReceipt
        NVR.NextFileName = AddressOf Properties.NextFileName
        NVR.LoadPRData = AddressOf PayrollsData.LoadPRData
        NVR.AppDataPath = Properties.AppDataPath
        NVR.APP_REF = Licensing.APP_REF
        NVR.IsVista = Properties.IsVista
        NVR.SubTyp = Properties.SubTyp
        NVR.NVRFolder = Properties.NVRFolder
        NVR.PRODNM = Properties.PRODNM
        NVR.PRODVER = Properties.PRODVER
        NVR.SetYearFlag = False
        NVR.CurrentTaxYearStartDate = RTI.CurrentTaxYearStartDate
        NVR.ShowDialog()
        If NVR.Submitted Then
            R.Status = R.DocStatus.Submitted
            R.RecFile = NVR.RecFile
        End If
    End Sub

    ''' <summary>
    ''' Shows the EPS submission form with the importer from Validate and the EPS folder; status and
    ''' receipts are updated only when the form reports a submission.
    ''' </summary>
    Private Sub SubEPS(ByVal R As Ref)
        Dim EPS As New MEPS

        EPS.ReqPwd = My.Application.AdvSetting.ReqSenderPassword
        EPS.ReqSndrID = My.Application.AdvSetting.ReqSenderID
        EPS.ExtImporter = R.EPSImporter
        EPS.ValidateIRMark = True
        EPS.ValidateFolder = AddressOf RTI.ValidateFolder
        EPS.DataCon = My.Application.DataCon
        EPS.ValidSenderDetails = AddressOf RTI.ValidSenderDetails
        EPS.MoveEPS = AddressOf MoveXSL.MoveEPS
        EPS.SubmitStatistics = AddressOf SubStats.SubmitStatistics
        EPS.MoveReceipt = AddressOf MoveXSL.MoveReceipt
        EPS.NextFileName = AddressOf Properties.NextFileName
        EPS.LoadPRData = AddressOf PayrollsData.LoadPRData
        EPS.AppDataPath = Properties.AppDataPath
        EPS.APP_REF = Licensing.APP_REF
        EPS.IsVista = Properties.IsVista
        EPS.SubTyp = Properties.SubTyp
        EPS.EPSFolder = Properties.EPSFolder
        EPS.PRODNM = Properties.PRODNM
        EPS.PRODVER = Properties.PRODVER
        EPS.SetYearFlag = False
        EPS.CurrentTaxYearStartDate = RTI.CurrentTaxYearStartDate
        EPS.ShowDialog()
        If EPS.Submitted Then
            R.Status = R.DocStatus.Submitted
            R.RecFile = EPS.RecFile
        End If
    End Sub
    ''' <summary>
    ''' Generates and submits NEST update-contribution files. Sender credentials are read from
    ''' settings only when PromptForNESTDetails is on; if either credential is required and that
    ''' setting is off, the method returns quietly without submitting. The NEST database connection
    ''' is opened only around the generate and mark-submitted steps, and InNEST records whether the
    ''' catch block must close it before rethrowing.
    ''' </summary>
    Private Sub SubNESTUpdContSch(ByVal R As Ref, ByVal Lbl As Label, ByVal PB As ProgressBar)

        Dim InNEST As Boolean = False
        Try

            Dim ReqSndrID As Boolean = My.Application.AdvSetting.ReqSenderID
            Dim SndrID As String = ""
            Dim ReqSndrPwd As Boolean = My.Application.AdvSetting.ReqSenderPassword
            Dim SndrPwd As String = ""

            If (ReqSndrPwd Or ReqSndrID) Then
                If Not My.Application.AdvSetting.PromptForNESTDetails Then
                    Exit Sub
                Else
                    If ReqSndrID Then SndrID = My.Application.AdvSetting.NESTSenderID
                    If ReqSndrPwd Then SndrPwd = My.Application.AdvSetting.NESTSenderPassword
                End If
            End If

            ' Output arrays start as Nothing; GenerateFile and SubmitFile take them and index them
            ' afterwards as parallel arrays, one slot per generated item.
            Dim EmpRef() As String = Nothing
            Dim subIDS() As Long = Nothing
            Dim AEFiles() As String = Nothing
            Dim EmpName() As String = Nothing
            Dim RecFile() As String = Nothing
            Dim strErrFile() As String = Nothing
            Dim subFile() As String = Nothing
            Dim IORN() As String = Nothing
            Dim IRRN() As String = Nothing
            Dim UpdIDS() As Long = Nothing
            Dim IsRA() As Boolean = Nothing
            Dim EEIDS() As Long = Nothing

            R.NESTUpdcontImporter.SetProgress(PB, Lbl)
            R.NESTUpdcontImporter.XSLFile = "NEST UPDATECONT.xsl"
            My.Application.DataCon.OpenNestDBCon()
            InNEST = True
            ' generates the files of updates contributions if any
            Dim MartXML() As String = R.NESTUpdcontImporter.GenerateFile(My.Application.DataCon, AEFiles, subIDS, EmpRef, IORN, IRRN, UpdIDS, "NstUpdCnts", EEIDS, EmpName, ReqSndrID, SndrID, ReqSndrPwd, SndrPwd)
            My.Application.DataCon.CloseNestDBCon()
            InNEST = False
            ' No generated files means there is nothing to submit; the Ref keeps its status.
            If AEFiles IsNot Nothing Then
                ' Moves a file for submission of Update Contributions
                MoveXSL.MoveNESTAE(AEFiles(0))
                Dim xLstExceptions As List(Of ListViewItem) = Nothing
                'submits the ae files
                If VELROLIXSubmitter.cNESTSubmit.SubmitFile(NESTMods.NESTSERVER, NESTMods.NESTUpdConts, _
                            AEFiles, IORN, IRRN, Properties.PRODNM, Properties.PRODVER, MartXML, _
                            Properties.IsVista, My.Application.AdvSetting.BSSubType = "C", NESTMods.NESTBatchSize, _
                            subIDS, Licensing.LicNo, Licensing.SerNo, Licensing.AppRef, Properties.SERVSTAT = "1", _
                            Properties.StatServer, Properties.xmlPath, EmpRef, RecFile, NESTMods.NEST_UpdateContSchedule, _
                            AddressOf NESTMods.ProcessNESTFile, IsRA, True, UpdIDS, _
                            AddressOf NESTMods.ProcessExceptions, EEIDS, strErrFile, subFile, EmpName, xLstExceptions, _
                             Properties.UserSettingsFile, R.NESTUpdcontImporter.W1C, R.NESTUpdcontImporter.W2C, R.NESTUpdcontImporter.W4C, _
                             R.NESTUpdcontImporter.M1C, R.NESTUpdcontImporter.M6C, R.NESTUpdcontImporter.M3C, R.NESTUpdcontImporter.MAC, _
                             R.NESTUpdcontImporter.IOC, R.NESTUpdcontImporter.IRC) Then
                    ' All result arrays are copied onto the Ref so ViewRec, ViewSub and
                    ' ViewExceptions can show them later.
                    R.Status = R.DocStatus.Submitted
                    R.RecFile = RecFile
                    R.ErrFile = strErrFile
                    R.SubFile = subFile
                    R.subIDS = UpdIDS
                    R.OwnerIDS = EEIDS
                    R.EmpRef = EmpRef
                    R.EmpName = EmpName
                    R.LstExceptions = xLstExceptions
                    My.Application.DataCon.OpenNestDBCon()
                    InNEST = True

                    ' UpdIDS and IsRA are read as parallel arrays: only IDs whose IsRA flag is
                    ' True are marked submitted in the database. If UpdIDS has three entries and
                    ' IsRA is {True, False, True}, entries 0 and 2 are marked.
                    For I As Integer = 0 To UBound(UpdIDS)
                        If IsRA(I) Then
                            My.Application.DataCon.NESTSetSubmitted(UpdIDS(I))
                        End If
                    Next

                    My.Application.DataCon.CloseNestDBCon()
                    InNEST = False
                End If
            End If
        Catch ex As Exception
            If InNEST Then My.Application.DataCon.CloseNestDBCon()
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as the contribution submission, for enrolling workers, with the NstEnrlWrk prefix
    ''' and the NEST_EnrolWrkr schedule, plus nine extra per-submission arrays passed to SubmitFile.
    ''' </summary>
    Private Sub SubNESTEnroleWrkr(ByVal R As Ref, ByVal Lbl As Label, ByVal PB As ProgressBar)

        Dim InNEST As Boolean = False
        Try

            Dim ReqSndrID As Boolean = My.Application.AdvSetting.ReqSenderID
            Dim SndrID As String = ""
            Dim ReqSndrPwd As Boolean = My.Application.AdvSetting.ReqSenderPassword
            Dim SndrPwd As String = ""
            If (ReqSndrPwd Or ReqSndrID) Then
                If Not My.Application.AdvSetting.PromptForNESTDetails Then
                    Exit Sub
                Else
                    If ReqSndrID Then SndrID = My.Application.AdvSetting.NESTSenderID
                    If ReqSndrPwd Then SndrPwd = My.Application.AdvSetting.NESTSenderPassword
                End If
            End If
            Dim EmpRef() As String = Nothing
            Dim subIDS() As Long = Nothing
            Dim AEFiles() As String = Nothing
            Dim EmpName() As String = Nothing
            Dim RecFile() As String = Nothing
            Dim strErrFile() As String = Nothing
            Dim subFile() As String = Nothing
            Dim IORN() As String = Nothing
            Dim IRRN() As String = Nothing
            Dim UpdIDS() As Long = Nothing
            Dim IsRA() As Boolean = Nothing
            Dim EEIDS() As Long = Nothing

            ' No XSL file is set here, unlike the contribution path.
            R.NESTEnrEmpImporter.SetProgress(PB, Lbl)
            My.Application.DataCon.OpenNestDBCon()
            InNEST = True
            Dim MartXML() As String = R.NESTEnrEmpImporter.GenerateFile(My.Application.DataCon, AEFiles, subIDS, EmpRef, IORN, IRRN, UpdIDS, "NstEnrlWrk", EEIDS, EmpName, ReqSndrID, SndrID, ReqSndrPwd, SndrPwd)
            My.Application.DataCon.CloseNestDBCon()
            InNEST = False
            If AEFiles IsNot Nothing Then
                Dim xLstExceptions As List(Of ListViewItem) = Nothing

                ' The extra arrays get one element per submission ID: with three IDs UBound is 2,
                ' and Dim X(2) creates three slots.
                Dim B As Integer = UBound(subIDS)
                Dim Job(B) As String
                Dim JRef(B) As String
                Dim CM1(B) As String
                Dim CM3(B) As String
                Dim CM6(B) As String
                Dim CMA(B) As String
                Dim OM1(B) As String
                Dim OM3(B) As String
                Dim OM6(B) As String

                'submits the ae files
                If VELROLIXSubmitter.cNESTSubmit.SubmitFile(NESTMods.NESTSERVER, NESTMods.NESTEnrolWorkers, _
                            AEFiles, IORN, IRRN, Properties.PRODNM, Properties.PRODVER, MartXML, _
                            Properties.IsVista, My.Application.AdvSetting.BSSubType = "C", NESTMods.NESTBatchSize, _
                            subIDS, Licensing.LicNo, Licensing.SerNo, Licensing.AppRef, Properties.SERVSTAT = "1", _
                            Properties.StatServer, Properties.xmlPath, EmpRef, RecFile, NESTMods.NEST_EnrolWrkr, _
                            AddressOf NESTMods.ProcessNESTFile, IsRA, True, UpdIDS, _
                            AddressOf NESTMods.ProcessExceptions, EEIDS, strErrFile, subFile, EmpName, xLstExceptions, Properties.UserSettingsFile, _
                            Job, JRef, CM1, CM3, CM6, CMA, OM1, OM3, OM6) Then
                    R.Status = R.DocStatus.Submitted
                    R.RecFile = RecFile
                    R.ErrFile = strErrFile
                    R.SubFile = subFile
                    R.subIDS = UpdIDS
                    R.OwnerIDS = EEIDS
                    R.EmpRef = EmpRef
                    R.EmpName = EmpName
                    R.LstExceptions = xLstExceptions
                    My.Application.DataCon.OpenNestDBCon()
                    InNEST = True

                    For I As Integer = 0 To UBound(UpdIDS)
                        If IsRA(I) Then
                            My.Application.DataCon.NESTSetSubmitted(UpdIDS(I))
                        End If
                    Next

                    My.Application.DataCon.CloseNestDBCon()
                    InNEST = False
                End If
            End If
        Catch ex As Exception
            If InNEST Then My.Application.DataCon.CloseNestDBCon()
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Submits a chosen, unsubmitted document by Typ, and does nothing at all unless the
    ''' AllowSubmissionWithOutSenderDetails setting is on. With checkValid True, only Validated
    ''' documents are accepted. The calling form is hidden during submission and shown again on
    ''' every exit path, and exceptions, including those rethrown by the NEST methods, end in a
    ''' message box.
    ''' </summary>
    Public Sub SubmitData(ByVal PB As ProgressBar, ByVal lbl As Label, ByVal CallingFrm As Form, Optional ByVal checkValid As Boolean = True)
        Try
            If My.Application.AdvSetting.AllowSubmissionWithOutSenderDetails Then
                ' Runs first so an EYU validated for another year counts as unvalidated below.
                ClearValidated()
                Dim R As Ref = SelectFile(False)
                If R IsNot Nothing Then
                    If R.Status = R.DocStatus.Submitted Then
                        MsgBox("The selected document has already been submitted", MsgBoxStyle.Information, "Submit Data")
                    ElseIf checkValid AndAlso R.Status <> R.DocStatus.Validated Then
                        MsgBox("The selected document has not yet been validated", MsgBoxStyle.Information, "Submit Data")
                    Else
                        If CallingFrm IsNot Nothing Then CallingFrm.Visible = False
                        Select Case Typ
                            ' Expenses and benefits are never validated by Validate; their XML is
                            ' processed here, just before submission, and the document is marked
                            ' Errored if processing fails.
                            Case "BENS"
                                R.UseTaxYearEnd = UseTaxYearEnd
                                lbl.Text = "Validation: Expenses and Benefits"
                                lbl.Refresh()
                                R.BENImporter = New cBENSImport
                                SetImporter(R.BENImporter)
                                R.BENImporter.PB = PB
                                R.BENImporter.Lbl = lbl

                                If R.BENImporter.ProcessXML2013(R.File) Then
                                    SubBENS(R, R.BENImporter.xmlRTY)
                                Else
                                    R.Status = R.DocStatus.Errored
                                End If
                            Case "FPS"
                                SubFPS(R, CallingFrm)
                            Case "NVR"
                                SubNVR(R)
                            Case "EYU"
                                SubEYU(R)
                            Case "EPS"
                                SubEPS(R)
                            Case "NESTAE"
                                SubNESTUpdContSch(R, lbl, PB)
                            Case "NESTEE"
                                SubNESTEnroleWrkr(R, lbl, PB)
                        End Select
                        If CallingFrm IsNot Nothing Then CallingFrm.Visible = True
                    End If
                End If
            End If
        Catch ex As Exception
            If CallingFrm IsNot Nothing Then CallingFrm.Visible = True
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Error Occurred")
        End Try
        If CallingFrm IsNot Nothing Then CallingFrm.Visible = True
    End Sub
    ''' <summary>
    ''' Shows receipts for a registered document or for a data-entry receipt path DERecFile, which
    ''' VRSelectFile wraps in a temporary submitted Ref. Only non-empty paths that exist on disk are
    ''' passed to the viewer, and nothing is shown when none remain.
    ''' </summary>
    Public Sub ViewRec(ByVal DERecFile As String, Optional ByVal SaveXML As Boolean = False)
        Dim P As Ref = VRSelectFile(DERecFile)
        If P Is Nothing Then Exit Sub
        If P.Status <> Ref.DocStatus.Submitted Then
            MsgBox("The selected document has not been submitted", MsgBoxStyle.Information, "View Receipt")
        Else
            Dim sFiles() As String = Nothing
            Dim Ct As Integer = 0

            If P.RecFile IsNot Nothing Then
                For I As Integer = 0 To UBound(P.RecFile)
                    If P.RecFile(I) <> "" Then
                        If My.Computer.FileSystem.FileExists(P.RecFile(I)) Then
                            ' Grows the list one slot at a time, keeping earlier entries, so
                            ' sFiles holds Ct paths in their original order.
                            ReDim Preserve sFiles(Ct)
                            sFiles(Ct) = P.RecFile(I)
                            Ct += 1
                        End If
                    End If
                Next
            End If

            If Ct > 0 Then VELROLIXXmlViewer.HSDXMLViewer.ShowXML(sFiles, SaveXML)

        End If
    End Sub
    ''' <summary>
    ''' Same receipt display for a document chosen among all registered ones, submitted included;
    ''' unsubmitted documents get a message instead.
    ''' </summary>
    Public Sub ViewRec(Optional ByVal SaveXML As Boolean = False)
        Dim P As Ref = SelectFile(True)
        If P IsNot Nothing Then
            If P.Status <> Ref.DocStatus.Submitted Then
                MsgBox("The selected document has not been submitted", MsgBoxStyle.Information, "View Receipt")
            Else
                Dim sFiles() As String = Nothing
                Dim Ct As Integer = 0

                If P.RecFile IsNot Nothing Then
                    For I As Integer = 0 To UBound(P.RecFile)
                        If P.RecFile(I) <> "" Then
                            If My.Computer.FileSystem.FileExists(P.RecFile(I)) Then
                                ReDim Preserve sFiles(Ct)
                                sFiles(Ct) = P.RecFile(I)
                                Ct += 1
                            End If
                        End If
                    Next
                End If

                If Ct > 0 Then VELROLIXXmlViewer.HSDXMLViewer.ShowXML(sFiles, SaveXML)

            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows the submitted XML files recorded in SubFile, filtered to paths that exist on disk,
    ''' just as ViewRec filters receipts.
    ''' </summary>
    Public Sub ViewSub(Optional ByVal SaveXML As Boolean = False)
        Dim P As Ref = SelectFile(True)
        If P IsNot Nothing Then
            If P.Status <> Ref.DocStatus.Submitted Then
                MsgBox("The selected document has not been submitted", MsgBoxStyle.Information, "View Submission")
            Else
                Dim sFiles() As String = Nothing
                Dim Ct As Integer = 0

                If P.SubFile IsNot Nothing Then
                    For I As Integer = 0 To UBound(P.SubFile)
                        If P.SubFile(I) <> "" Then
                            If My.Computer.FileSystem.FileExists(P.SubFile(I)) Then
                                ReDim Preserve sFiles(Ct)
                                sFiles(Ct) = P.SubFile(I)
                                Ct += 1
                            End If
                        End If
                    Next
                End If

                If Ct > 0 Then VELROLIXXmlViewer.HSDXMLViewer.ShowXML(sFiles, SaveXML)

            End If
        End If
    End Sub

    ''' <summary>
    ''' Lists the exceptions recorded by a NEST submission in the frmNESTExc dialog; when the list
    ''' is empty no dialog is shown.
    ''' </summary>
    Public Sub ViewExceptions(ByVal Typ As String)
        Dim P As Ref = SelectFile(True)
        If P IsNot Nothing Then
            If P.Status <> Ref.DocStatus.Submitted Then
                MsgBox("The selected document has not been submitted", MsgBoxStyle.Information, "View Exceptions")
            Else
                If P.LstExceptions.Count > 0 Then
                    Dim ExcsFrm As New frmNESTExc
                    ExcsFrm.lvExcs.Items.Clear()
                    ExcsFrm.lvExcs.Items.AddRange(P.LstExceptions.ToArray)
                    ExcsFrm.ShowDialog()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Chooses one document. Only unsubmitted documents are counted unless ShowSubmitted is True.
    ''' With none counted a message is shown and Nothing is returned; with one, it is returned
    ''' without asking; with more, the user picks in the SelectFile dialog. For example, three
    ''' documents with two submitted and ShowSubmitted False count as 1, and GetRef returns the
    ''' unsubmitted one.
    ''' </summary>
    Private Function SelectFile(ByVal ShowSubmitted As Boolean) As Ref
        Dim R As Ref = Nothing
        Dim Count As Integer = Refs.Count
        If Not ShowSubmitted Then
            Count = 0
            For Each R In Refs.Values
                If R.Status <> R.DocStatus.Submitted Then Count += 1
            Next
        End If
        ' R was used as the loop variable above and may still point at the last entry, so it is
        ' cleared before the choice is made.
        R = Nothing
        Select Case Count
            Case 0
                MsgBox("No files have been selected", MsgBoxStyle.Information, "Select File")
            Case 1
                R = GetRef(ShowSubmitted)
            Case Is > 1
                Dim SF As New SelectFile
                For Each R In Refs.Values
                    If ShowSubmitted OrElse R.Status <> R.DocStatus.Submitted Then
                        SF.Add(R.Key, R.File, R.Status)
                    End If
                Next
                R = Nothing
                ' A cancelled dialog or an empty key returns Nothing.
                If SF.ShowDialog() = Windows.Forms.DialogResult.OK AndAlso SF.Key <> "" Then
                    R = Refs.Item(SF.Key)
                End If
        End Select
        Return R
    End Function
    ''' <summary>
    ''' Like SelectFile, but the data-entry receipt path DEFR, when non-empty, counts as one more
    ''' choice under the key "DEFR". Submitted status is not filtered here; ViewRec checks it
    ''' afterwards.
    ''' </summary>
    Private Function VRSelectFile(ByVal DEFR As String) As Ref
        Dim R As Ref = Nothing
        Dim Count As Integer = Refs.Count
        If DEFR <> "" Then Count += 1
        Select Case Count
            Case 0
                MsgBox("No files have been selected", MsgBoxStyle.Information, "Select File")
            Case 1
                ' With a count of 1 the single choice is either the DEFR entry, when Refs is
                ' empty, or the only registered document; GetRefRF covers both.
                R = GetRefRF(DEFR)
            Case Is > 1
                Dim SF As New SelectFile
                If DEFR <> "" Then SF.Add("DEFR", "Data Entry Submission", R.DocStatus.Submitted)
                For Each R In Refs.Values
                    SF.Add(R.Key, R.File, R.Status)
                Next
                R = Nothing
                If SF.ShowDialog() = Windows.Forms.DialogResult.OK AndAlso SF.Key <> "" Then
                    If SF.Key = "DEFR" Then
                        R = NewRef(DEFR)
                    Else
                        R = Refs.Item(SF.Key)
                    End If
                End If
        End Select
        Return R
    End Function

    ''' <summary>
    ''' Returns the first document in dictionary order that passes the submitted filter, or Nothing
    ''' when none does.
    ''' </summary>
    Private Function GetRef(ByVal IncSub As Boolean) As Ref
        Dim p As Ref = Nothing
        Dim rtn As Ref = Nothing
        For Each p In Refs.Values
            If IncSub OrElse p.Status <> p.DocStatus.Submitted Then
                rtn = p
                Exit For
            End If
        Next
        Return rtn
    End Function
    ''' <summary>
    ''' Returns a temporary Ref for DEFR when it is given; otherwise the loop exits at once, leaving
    ''' p on the first registered document, or Nothing when there are none.
    ''' </summary>
    Private Function GetRefRF(ByVal DEFR As String) As Ref
        Dim p As Ref = Nothing
        If DEFR <> "" Then
            p = NewRef(DEFR)
        Else
            For Each p In Refs.Values
                Exit For
            Next
        End If
        Return p
    End Function
    ''' <summary>
    ''' Builds a Ref with key "DEFR" that is already Submitted and whose only receipt is DEFR, so
    ''' the ViewRec checks pass. It is never added to Refs.
    ''' </summary>
    Private Function NewRef(ByVal DEFR As String) As Ref
        Dim rR() As String
        ReDim rR(0)
        rR(0) = DEFR
        Return New Ref("DEFR", UseTaxYearEnd) With {.Status = Ref.DocStatus.Submitted,
                                                    .RecFile = rR}
    End Function
    ''' <summary>
    ''' Counts every registered document, submitted ones included.
    ''' </summary>
    Public ReadOnly Property Count As Long
        Get
            Return Refs.Count
        End Get
    End Property

    ''' <summary>
    ''' Each SetImporter overload copies the program-wide callbacks and settings onto one importer
    ''' type; the compiler picks the overload by the argument's declared type. This one serves
    ''' expenses and benefits and uses the EXB file-name callback.
    ''' </summary>
    Private Sub SetImporter(ByVal obj As cBENSImport)
        obj.CDGOpen = mainMenu.EnBCDGOpen
        obj.MoveEXB = AddressOf MoveXSL.MoveEXB
        obj.SubmitStatistics = AddressOf SubStats.SubmitStatistics
        obj.MoveReceipt = AddressOf MoveXSL.MoveReceipt
        obj.NextFileName = AddressOf Properties.NextFileNameEXB
        obj.LoadPRData = AddressOf PayrollsData.LoadPRData
        obj.AppDataPath = Properties.AppDataPath
        obj.APP_REF = Licensing.APP_REF
        obj.IsVista = Properties.IsVista
        obj.SubTyp = Properties.SubTyp
        obj.EXBFolder = Properties.EXBFolder
        obj.PRODNM = Properties.PRODNM
        obj.PRODVER = Properties.PRODVER
        obj.SetYearFlag = False
        obj.CurrentTaxYearStartDate = RTI.CurrentTaxYearStartDate
    End Sub
    ''' <summary>
    ''' Besides the common wiring, loads the payroll ID lookup from the database only when PAYE
    ''' references come from the spreadsheet; otherwise the importer gets an empty dictionary.
    ''' </summary>
    Private Sub SetImporter(ByVal obj As cFPSImport)
        obj.CDGOpen = mainMenu.FPSCDGOpen
        obj.MoveFPS = AddressOf MoveXSL.MoveFPS
        obj.SubmitStatistics = AddressOf SubStats.SubmitStatistics
        obj.MoveReceipt = AddressOf MoveXSL.MoveReceipt
        obj.NextFileName = AddressOf Properties.NextFileName
        obj.LoadPRData = AddressOf PayrollsData.LoadPRData
        obj.AppDataPath = Properties.AppDataPath
        obj.APP_REF = Licensing.APP_REF
        obj.IsVista = Properties.IsVista
        obj.SubTyp = Properties.SubTyp
        obj.FPSFolder = Properties.FPSFolder
        obj.PRODNM = Properties.PRODNM
        obj.PRODVER = Properties.PRODVER
        obj.SetYearFlag = False
        obj.CurrentTaxYearStartDate = RTI.CurrentTaxYearStartDate
        If Properties.UsePAYERefFromSS Then
            obj.PayrollIDLookup = My.Application.DataCon.PopulatePRList(Nothing)
        Else
            obj.PayrollIDLookup = New Dictionary(Of String, String)
        End If
    End Sub
    ''' <summary>
    ''' Also stamps the class's current tax year, which Validate then sets again from the Ref.
    ''' </summary>
    Private Sub SetImporter(ByVal obj As cEYUImport)
        obj.CDGOpen = mainMenu.EYUCDGOpen
        obj.MoveEYU = AddressOf MoveXSL.MoveEYU
        obj.SubmitStatistics = AddressOf SubStats.SubmitStatistics
        obj.MoveReceipt = AddressOf MoveXSL.MoveReceipt
        obj.NextFileName = AddressOf Properties.NextFileName
        obj.LoadPRData = AddressOf PayrollsData.LoadPRData
        obj.AppDataPath = Properties.AppDataPath
        obj.APP_REF = Licensing.APP_REF
        obj.IsVista = Properties.IsVista
        obj.SubTyp = Properties.SubTyp
        obj.EYUFolder = Properties.EYUFolder
        obj.PRODNM = Properties.PRODNM
        obj.PRODVER = Properties.PRODVER
        obj.SetYearFlag = False
        obj.CurrentTaxYearStartDate = RTI.CurrentTaxYearStartDate
        obj.UseTaxYearEnd = UseTaxYearEnd
    End Sub
    Private Sub SetImporter(ByVal obj As cNVRImport)
        obj.CDGOpen = mainMenu.NVRCDGOpen
        obj.MoveNVR = AddressOf MoveXSL.MoveNVR
        obj.SubmitStatistics = AddressOf SubStats.SubmitStatistics
        obj.MoveReceipt = AddressOf MoveXSL.MoveReceipt
        obj.NextFileName = AddressOf Properties.NextFileName
        obj.LoadPRData = AddressOf PayrollsData.LoadPRData
        obj.AppDataPath = Properties.AppDataPath
        obj.APP_REF = Licensing.APP_REF
        obj.IsVista = Properties.IsVista
        obj.SubTyp = Properties.SubTyp
        obj.NVRFolder = Properties.NVRFolder
        obj.PRODNM = Properties.PRODNM
        obj.PRODVER = Properties.PRODVER
        obj.SetYearFlag = False
        obj.CurrentTaxYearStartDate = RTI.CurrentTaxYearStartDate
    End Sub
    ''' <summary>
    ''' Always loads the payroll ID lookup, regardless of the PAYE reference setting.
    ''' </summary>
    Private Sub SetImporter(ByVal obj As cEPSBulkImport)
        obj.CDGOpen = mainMenu.EPSCDGOpen
        obj.MoveEPS = AddressOf MoveXSL.MoveEPS
        obj.SubmitStatistics = AddressOf SubStats.SubmitStatistics
        obj.MoveReceipt = AddressOf MoveXSL.MoveReceipt
        obj.NextFileName = AddressOf Properties.NextFileName
        obj.LoadPRData = AddressOf PayrollsData.LoadPRData
        obj.AppDataPath = Properties.AppDataPath
        obj.APP_REF = Licensing.APP_REF
        obj.IsVista = Properties.IsVista
        obj.SubTyp = Properties.SubTyp
        obj.EPSFolder = Properties.EPSFolder
        obj.PRODNM = Properties.PRODNM
        obj.PRODVER = Properties.PRODVER
        obj.SetYearFlag = False
        obj.CurrentTaxYearStartDate = RTI.CurrentTaxYearStartDate
        obj.PayrollIDLookup = My.Application.DataCon.PopulatePRList(Nothing)
    End Sub
    ''' <summary>
    ''' Serves both NEST importers and gives them the data connection they use to generate files.
    ''' </summary>
    Private Sub SetImporter(ByVal obj As cNESTBase)
        obj.CDGOpen = mainMenu.NESTAECDGOpen
        obj.DataCon = My.Application.DataCon
        obj.MoveNESTAE = AddressOf MoveXSL.MoveNESTAE
        obj.SubmitStatistics = AddressOf SubStats.SubmitStatistics
        obj.MoveReceipt = AddressOf MoveXSL.MoveReceipt
        obj.AppDataPath = Properties.AppDataPath
        obj.APP_REF = Licensing.APP_REF
        obj.IsVista = Properties.IsVista
        obj.SubTyp = Properties.SubTyp
        obj.NESTAEFolder = Properties.NESTAEFolder
        obj.PRODNM = Properties.PRODNM
        obj.PRODVER = Properties.PRODVER
    End Sub

    ''' <summary>
    ''' State for one opened document: where it lives, how to parse it, the importers built for it,
    ''' its status, and the file lists produced by submission.
    ''' </summary>
    Public Class Ref
        Public SaveXML As Boolean
        Private m_File As String
        Private m_Status As DocStatus
        Private m_RecFile() As String
        Private m_ErrFile() As String
        Private m_SubFile() As String
        Private m_SubIDS() As Long
        Private m_OwnerIDS() As Long
        Private m_Type As String
        Private m_Key As String
        ''' <summary>
        ''' Set only by the NEST submissions; ViewExceptions reads it.
        ''' </summary>
        Public LstExceptions As List(Of ListViewItem)
        Protected m_EmpName() As String
        Protected m_Empref() As String

        ''' <summary>
        ''' Sheet number, counting from 1, chosen by SelectWorkSheet; -1 means none has been chosen
        ''' yet.
        ''' </summary>
        Public SelectedWorkSheet As Integer = -1
        Public HSInclude As Integer = -1 'unknown true false or greyed
        ''' <summary>
        ''' One slot per importer type; Validate, PrintForms or SubmitData fill the one that matches
        ''' the document type, and the submission forms read it back.
        ''' </summary>
        Public FPSImporter As cFPSImport
        Public NVRImporter As cNVRImport
        Public EYUImporter As cEYUImport
        Public P45Importer As cP45Import
        Public P60Importer As cP60Import
        Public EPSImporter As cEPSBulkImport
        Public NESTUpdcontImporter As cNESTUpdContImport
        Public NESTEnrEmpImporter As cNESTEnrEmpImport
        Public BENImporter As cBENSImport
        Private m_IsXML As Boolean
        Private m_IsCSV As Boolean
        Public CSV_Delimeter As String
        Public CSV_IncHdrs As Boolean
        Public CSV_DateForm As String
        Public CSV_DataEnc As Boolean
        ''' <summary>
        ''' Copied at validation time and read by SubFPS to choose the submission form.
        ''' </summary>
        Public UsePAYERefFromSS As Boolean
        Public UseTaxYearEnd As Integer
        Public Property IsXML As Boolean
            Get
                Return m_IsXML
            End Get
            Set(ByVal value As Boolean)
                m_IsXML = value
            End Set
        End Property
        Public Property IsCSV As Boolean
            Get
                Return m_IsCSV
            End Get
            Set(ByVal value As Boolean)
                m_IsCSV = value
            End Set
        End Property
        ''' <summary>
        ''' Declared WithEvents so the BeforeClose and BeforeSave handlers below follow whichever
        ''' workbook is assigned; setting it to Nothing unhooks them.
        ''' </summary>
        Public WithEvents WrkBook As Microsoft.Office.Interop.Excel.Workbook
        Public Property File As String
            Get
                Return m_File
            End Get
            Set(ByVal value As String)
                m_File = value
            End Set
        End Property
        Public Property Status As DocStatus
            Get
                Return m_Status
            End Get
            Set(ByVal value As DocStatus)
                m_Status = value
            End Set
        End Property
        Public Property RecFile As String()
            Get
                Return m_RecFile
            End Get
            Set(ByVal value As String())
                m_RecFile = value
            End Set
        End Property
        Public Property ErrFile As String()
            Get
                Return m_ErrFile
            End Get
            Set(ByVal value As String())
                m_ErrFile = value
            End Set
        End Property
        Public Property SubFile As String()
            Get
                Return m_SubFile
            End Get
            Set(ByVal value As String())
                m_SubFile = value
            End Set
        End Property
        Public Property subIDS As Long()
            Get
                Return m_SubIDS
            End Get
            Set(ByVal value As Long())
                m_SubIDS = value
            End Set
        End Property
        Public Property OwnerIDS As Long()
            Get
                Return m_OwnerIDS
            End Get
            Set(ByVal value As Long())
                m_OwnerIDS = value
            End Set
        End Property
        Public Property Type As String
            Get
                Return m_Type
            End Get
            Set(ByVal value As String)
                m_Type = value
            End Set
        End Property
        Public ReadOnly Property Key As String
            Get
                Return m_Key
            End Get
        End Property
        Property EmpName As String()

            Get
                Return Me.m_EmpName
            End Get
            Set(ByVal Value As String())
                Me.m_EmpName = Value
            End Set
        End Property
        Property EmpRef As String()

            Get
                Return Me.m_Empref
            End Get
            Set(ByVal Value As String())
                Me.m_Empref = Value
            End Set
        End Property
        ''' <summary>
        ''' Starts every document with status Ref, no file, no receipts and no type, keyed by Ky for
        ''' the life of the entry.
        ''' </summary>
        Public Sub New(ByVal Ky As String, ByVal fUseTaxYearEnd As Integer)
            m_Key = Ky
            m_File = ""
            m_Status = DocStatus.Ref
            m_RecFile = Nothing
            m_Type = ""
            UseTaxYearEnd = fUseTaxYearEnd
        End Sub
        ''' <summary>
        ''' Drops the reference when the workbook closes, including when the user closes it in
        ''' Excel, so later code sees Nothing instead of a dead object.
        ''' </summary>
        Private Sub WrkBook_BeforeClose(ByRef Cancel As Boolean) Handles WrkBook.BeforeClose
            WrkBook = Nothing
        End Sub
        ''' <summary>
        ''' Replaces Excel's own save so the Ref keeps the path current. Excel's save is cancelled,
        ''' events are switched off so the save below does not re-enter this handler, and Saved is
        ''' cleared first so that afterwards it shows whether a save really happened. A cancelled
        ''' Save As dialog leaves Saved False and m_File unchanged; a completed one moves m_File to
        ''' the new name.
        ''' </summary>
        Private Sub WrkBook_BeforeSave(ByVal SaveAsUI As Boolean, ByRef Cancel As Boolean) Handles WrkBook.BeforeSave
            Cancel = True
            WrkBook.Application.EnableEvents = False
            WrkBook.Saved = False
            If SaveAsUI Then
                WrkBook.Application.Dialogs().Item(Microsoft.Office.Interop.Excel.XlBuiltInDialog.xlDialogSaveAs).Show()
            Else
                WrkBook.Save()
            End If
            WrkBook.Application.EnableEvents = True
            If WrkBook.Saved Then m_File = WrkBook.FullName
        End Sub
        ''' <summary>
        ''' Closes the workbook without saving and quits its Excel instance when no workbooks
        ''' remain. It does nothing when CanKill is False, for XML or CSV documents, or when no
        ''' workbook is held.
        ''' </summary>
        Public Sub KillWorkBook(ByVal CanKill As Boolean)
            If CanKill Then
                If Not IsXML AndAlso Not IsCSV AndAlso WrkBook IsNot Nothing Then
                    Dim EA As Microsoft.Office.Interop.Excel.Application
                    EA = WrkBook.Application
                    WrkBook.Close(False)
                    WrkBook = Nothing
                    If EA.Workbooks.Count = 0 Then
                        EA.Quit()
                    End If
                    EA = Nothing
                End If
            End If
        End Sub
        ''' <summary>
        ''' Decides which worksheet to import and returns whether one is available. XML and CSV need
        ''' no choice and return True. If the held workbook is missing or no longer answers, the
        ''' file is opened in a separate hidden Excel that is closed again afterwards. A single
        ''' sheet is chosen automatically; otherwise the user picks from a dialog, and cancelling
        ''' returns False. Errors are shown in a message and return False.
        ''' </summary>
        Public Function SelectWorkSheet() As Boolean
            Dim Rt As Boolean = False
            If (m_IsXML OrElse IsCSV) Then
                Rt = True
            Else
                Dim EApp As Microsoft.Office.Interop.Excel.Application = Nothing
                Dim WB As Microsoft.Office.Interop.Excel.Workbook = Nothing
                Dim IsNew As Boolean = False
                Dim SheetCt As Long
                Try
                    If WrkBook IsNot Nothing Then
                        Try
                            ' Reading the sheet count serves as a probe: a failure means the
                            ' workbook object is no longer usable, so a fresh copy is opened from
                            ' m_File.
                            SheetCt = WrkBook.Worksheets.Count
                            IsNew = False
                        Catch ex As Exception
                            IsNew = True
                        End Try
                    Else
                        IsNew = True
                    End If
                    If IsNew Then
                        EApp = New Microsoft.Office.Interop.Excel.Application
                        EApp.Visible = False
                        WB = EApp.Workbooks.Open(m_File)
                    Else
                        WB = WrkBook
                    End If

                    If WB.Worksheets.Count = 1 Then
                        SelectedWorkSheet = 1
                        Rt = True
                    Else
                        Dim SltWB As New SelectWorkSheet
                        Dim Itm() As ListBoxItem
                        ' One list item per sheet, carrying its name and its number counting from
                        ' 1, so the chosen number matches Excel's Worksheets indexing.
                        ReDim Itm(WB.Worksheets.Count - 1)
                        Dim WS As Microsoft.Office.Interop.Excel.Worksheet
                        For I As Integer = 0 To WB.Worksheets.Count - 1
                            WS = WB.Worksheets.Item(I + 1)
                            Itm(I) = New ListBoxItem(WS.Name, I + 1)
                        Next
                        ' Sorting uses ListBoxItem's own comparison; the carried number keeps each
                        ' entry tied to its sheet whatever the display order.
                        Array.Sort(Itm)
                        SltWB.ListBox1.Items.Clear()
                        SltWB.ListBox1.Items.AddRange(Itm)
                        If SltWB.ShowDialog() = Windows.Forms.DialogResult.OK Then
                            SelectedWorkSheet = SltWB.SheetIndex
                        End If
                        ' The result follows the dialog's SheetIndex even when the dialog is not
                        ' confirmed; only a positive index counts as a choice.
                        Rt = (SltWB.SheetIndex > 0)
                    End If
                    ' Only the hidden instance opened above is closed; a workbook the user already
                    ' had open stays open.
                    If IsNew Then
                        WB.Close(False)
                        EApp.Quit()
                    End If
                Catch ex As Exception
                    If IsNew Then
                        If WB IsNot Nothing Then WB.Close(False)
                        If EApp IsNot Nothing Then EApp.Quit()
                    End If
                    MsgBox(ex.Message)
                End Try
            End If
            Return Rt
        End Function

        ''' <summary>
        ''' Document life cycle used for filtering: Ref when opened, Errored or Validated after
        ''' validation, Submitted after a successful submission.
        ''' </summary>
        Public Enum DocStatus
            Ref = 0
            Errored = -1
            Validated = 1
            Submitted = 2
        End Enum
    End Class

    ''' <summary>
    ''' Orders Refs by file path, ignoring case; AddRef treats a result of 0 as the same document,
    ''' so "C:\Pay\A.XLS" and "c:\pay\a.xls" match.
    ''' </summary>
    Public Class RefComp
        Implements System.Collections.Generic.IComparer(Of RefsCol.Ref)
        Public Function Compare(ByVal x As RefsCol.Ref, ByVal y As RefsCol.Ref) As Integer Implements System.Collections.Generic.IComparer(Of RefsCol.Ref).Compare
            Return String.Compare(x.File, y.File, True)
        End Function
    End Class

End Class
