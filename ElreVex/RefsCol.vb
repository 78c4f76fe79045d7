' Keeps a keyed collection of loaded document references and takes a chosen reference through
' validation, submission and viewing of its output files. OpenXMLDoc registers a file under a
' generated key. SelectFile then picks one reference: it does so on its own when only one
' qualifies, and through a dialog otherwise. Validate and SubmitData run a freshly configured
' cBENSImport over that reference when Typ is "BENS". Each reference's Status moves from Ref to
' Validated or Errored, and to Submitted only after the EXB dialog reports success; Submitted
' blocks resubmission and is required by ViewRec and ViewSub. The nested Ref class holds per-file
' state and, for spreadsheet files, an Excel workbook and worksheet choice, while RefComp matches
' references by path text ignoring case.
Imports ElriLor
Imports Xml = System.Xml
Imports Excel = Microsoft.Office.Interop.Excel
Imports System.Runtime.InteropServices
Imports System.Collections.Generic
Imports LantaLio

Public Class RefsCol

#Region " Variables"
    Private EApp As Excel.Application
    Private WB As Excel.Workbook
    ''' <summary>
    ''' Holds every reference under its generated key ("K1", "K2", ...); GetRef and the selection
    ''' dialog walk its Values in whatever order the enumeration yields.
    ''' </summary>
    Private Refs As New Dictionary(Of String, Ref)
    Private SaveFlag As Boolean
    Public Typ As String
    ''' <summary>
    ''' Only GetNextKey changes this counter, and only upward, so a key handed out by this instance
    ''' is not produced again, even after AddRef removes an entry.
    ''' </summary>
    Public NextKey As Long = 1
    ''' <summary>
    ''' Copied into each new Ref and again onto the chosen Ref just before an import runs, so a
    ''' change here reaches references that are already loaded.
    ''' </summary>
    Public UseTaxYearEnd As Integer
    Public EPS_YEAR As String
#End Region

    ''' <summary>
    ''' Removes the first existing entry whose File equals R.File ignoring case, then adds R under
    ''' K. For example, with K1 holding "C:\A.xml", adding K3 for "c:\a.xml" drops K1 and stores K3.
    ''' Dictionary.Add throws if K is still present after the removal.
    ''' </summary>
    Private Sub AddRef(ByVal K As String, ByVal R As Ref)
        Dim Key As String = ""
        Dim RComp As New RefComp()

        For Each R1 As Ref In Refs.Values
            If RComp.Compare(R, R1) = 0 Then
                Key = R1.Key
                Exit For
            End If
        Next R1
        If Key <> "" Then Refs.Remove(Key)
        Refs.Add(K, R)

    End Sub

    ''' <summary>
    ''' Returns the key built from the counter's current value and then advances the counter, so
    ''' with NextKey = 1 the call returns "K1" and leaves NextKey at 2.
    ''' </summary>
    Protected Function GetNextKey() As String

        GetNextKey = "K" & NextKey
        NextKey += 1

    End Function

#Region " File Handling Code"

    ''' <summary>
    ''' Does not look for an entry with the same path, so each call adds a new reference under a
    ''' fresh key. The reference takes the collection's current Typ and UseTaxYearEnd.
    ''' </summary>
    Public Function OpenXMLDoc(ByVal F As String) As Ref

        Dim Key As String = GetNextKey()
        Dim R As Ref

        'Create the ref class to store the file information-----
        R = New Ref(Key, UseTaxYearEnd)
        ' With IsXML set, SelectWorkSheet returns True without starting Excel and KillWorkBook
        ' does nothing for this reference.
        R.IsXML = True
        R.IsCSV = False
        R.Type = Typ
        R.File = F
        Refs.Add(Key, R)

        'Set the return values for the file-------------------------------------
        OpenXMLDoc = R


    End Function

    ''' <summary>
    ''' Saves any open workbook, confirms a worksheet, then runs the importer when Typ is "BENS" in
    ''' any letter case. Other types leave Status unchanged.
    ''' </summary>
    Public Sub Validate(ByVal PB As ProgressBar, ByVal Lbl As Label)

        Dim R As Ref = Me.SelectFile(False)
        If Not R Is Nothing Then
            If R.Status = Ref.DocStatus.Submitted Then
                MsgBox("The selected document has already been submitted", vbInformation, "Validate Data")
                Exit Sub
            End If

            Try
                'Flag that we are updating----------------------------------------------
                Lbl.Text = ""
                Lbl.Refresh()

                'Save the file----------------------------------------------------------
                Try
                    ' Events are switched off so that Ref.WrkBook_BeforeSave does not cancel this
                    ' save and run its own. The Finally block turns them back on even if Save
                    ' throws, and a failed save does not stop validation.
                    If Not R.WrkBook Is Nothing Then
                        R.WrkBook.Application.EnableEvents = False
                        R.WrkBook.Save()
                    End If
                Catch ex As Exception
                Finally
                    If Not R.WrkBook Is Nothing Then R.WrkBook.Application.EnableEvents = True
                End Try

                'Get the required worksheet---------------------------------------------
                If R.SelectWorkSheet() Then

                    Select Case UCase(Typ)
                        Case "BENS"
                            R.UseTaxYearEnd = Me.UseTaxYearEnd
                            Lbl.Text = "Validation: Expenses ad Benefits"
                            Lbl.Refresh()
                            ' A new importer replaces any earlier one on R. SetImporter must run
                            ' before ProcessXML2013 so the importer has its callbacks and folders.
                            R.BENImporter = New ElriLor.cBENSImport
                            SetImporter(R.BENImporter)
                            With R.BENImporter
                                ' The progress bar and label are passed through the _IImport
                                ' interface, so the import reports progress on the caller's
                                ' controls.
                                DirectCast(R.BENImporter, VELROLIXBase._IImport).PB = PB
                                DirectCast(R.BENImporter, VELROLIXBase._IImport).Lbl = Lbl

                                ' The import result decides the status: True gives Validated,
                                ' which SubmitData requires when checkValid is True; False gives
                                ' Errored.
                                If .ProcessXML2013(R.File) Then
                                    R.Status = Ref.DocStatus.Validated
                                    MsgBox("The selected document has been validated successfully", MsgBoxStyle.Information, "Validate Data")
                                Else
                                    R.Status = Ref.DocStatus.Errored
                                End If

                            End With

                    End Select

                End If

            Catch ex As Exception
                ' Any exception raised during validation is shown here, and R.Status keeps
                ' whatever value it had reached.
                MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Validate Data")
            End Try

        End If

    End Sub

#End Region

#Region " Submission Related Routines"
    ''' <summary>
    ''' Configures the EXB submission window with the importer, the year string RTY and
    ''' application-wide callbacks and settings, then shows it modally. R becomes Submitted only
    ''' when the window reports Submitted, and at that point RecFile takes the receipt paths that
    ''' ViewRec later reads.
    ''' </summary>
    Private Sub SubBENS(ByVal R As Ref, ByVal RTY As String)

        Dim SWin As New EXB
        SWin.ReqPwd = My.Application.AdvSetting.ReqSenderPassword
        SWin.ReqSndrID = My.Application.AdvSetting.ReqSenderID
        SWin.ExtImporter = R.BENImporter
        SWin.SetYear(RTY)

        SWin.ValidateFolder = New ValidateFolder(AddressOf RTI.ValidateFolder)
        SWin.DataCon = My.Application.DataCon
        SWin.ValidSenderDetails = New ValidSenderDetails(AddressOf RTI.ValidSenderDetails)

        SWin.MoveEXB = New MoveEXB(AddressOf MoveXSL.MoveEXB)
        SWin.SubmitStatistics = New VELROLIXSubmitter.Misc.SubmitStatistics(AddressOf SubStats.SubmitStatistics)
        SWin.MoveReceipt = New VELROLIXSubmitter.Misc.MoveReceipt(AddressOf MoveXSL.MoveReceipt)
        SWin.NextFileName = New VELROLIXSubmitter.NextFileName(AddressOf Properties.NextFileName)
        SWin.LoadPRData = New LoadPRData(AddressOf PayrollsData.LoadPRData)

        SWin.AppRef = Licensing.AppRef
        SWin.AppDataPath = Properties.AppDataPath
        SWin.APP_REF = Licensing.APP_REF
        SWin.IsVista = Properties.IsVista
        SWin.SubTyp = Properties.SubTyp
        SWin.EXBFldr = Properties.EXBFolder
        SWin.PRODNM = Properties.PRODNM
        SWin.PRODVER = Properties.PRODVER
        SWin.SetYearFlag = False
        SWin.CurrentTaxYearStartDate = RTI.CurrentTaxYearStartDate
        SWin.MoveReceipt2 = New VELROLIXSubmitter.MoveReceipt(AddressOf MoveXSL.MoveReceipt)
        SWin.UpdStats = New VELROLIXSubmitter.Misc.UpdateSubmitStatistics(AddressOf SubStats.UpdateStatus)
        SWin.ClearSubOnError = False

        SWin.SubServer = Properties.SubServer
        SWin.SERVSTAT = Properties.SERVSTAT
        SWin.AppRef = Licensing.AppRef

        ' Blocks until the window closes; Submitted and RecFile are read only after it has closed.
        SWin.ShowDialog()

        'Check the status on return------------------------------------------------
        If SWin.Submitted Then
            R.Status = Ref.DocStatus.Submitted
            R.RecFile = SWin.RecFile
        End If

    End Sub


    ''' <summary>
    ''' Does nothing, and shows no message, unless AllowSubmissionWithOutSenderDetails is set.
    ''' Passing checkValid = False lets an unvalidated or Errored reference go forward. The calling
    ''' form is hidden during the work and made visible again on every exit path, including after an
    ''' exception.
    ''' </summary>
    Public Sub SubmitData(ByVal PB As ProgressBar, ByVal lbl As Label, _
             ByVal CallingFrm As Form, Optional ByVal checkValid As Boolean = True)
        Try


            If My.Application.AdvSetting.AllowSubmissionWithOutSenderDetails Then
                Dim R As Ref = Me.SelectFile(False)
                If Not R Is Nothing Then
                    If R.Status = Ref.DocStatus.Submitted Then
                        MsgBox("The selected document has already been submitted", vbInformation, "Submit Data")
                    ElseIf checkValid AndAlso R.Status <> Ref.DocStatus.Validated Then
                        MsgBox("The selected document has not yet been validated", vbInformation, "Submit Data")
                    Else

                        If Not CallingFrm Is Nothing Then CallingFrm.Visible = False
                        ' Matches "BENS" exactly here, whereas Validate applies UCase; for
                        ' example, Typ "bens" validates but submits nothing.
                        Select Case Typ
                            Case "BENS"
                                R.UseTaxYearEnd = Me.UseTaxYearEnd
                                lbl.Text = "Validation: Expenses and Benefits"
                                lbl.Refresh()
                                ' The import runs again even after a successful validation,
                                ' because SubBENS needs this importer's xmlRTY and passes the
                                ' importer on to the window.
                                R.BENImporter = New ElriLor.cBENSImport
                                SetImporter(R.BENImporter)
                                With R.BENImporter
                                    DirectCast(R.BENImporter, VELROLIXBase._IImport).PB = PB
                                    DirectCast(R.BENImporter, VELROLIXBase._IImport).Lbl = lbl
                                    If .ProcessXML2013(R.File) Then
                                        SubBENS(R, R.BENImporter.xmlRTY)
                                    Else
                                        ' A failed re-import marks the reference Errored, so a
                                        ' later call with checkValid True is refused until it
                                        ' validates again.
                                        R.Status = Ref.DocStatus.Errored
                                    End If

                                End With
                        End Select
                        If Not CallingFrm Is Nothing Then CallingFrm.Visible = True
                    End If

                End If
            End If
        Catch ex As Exception
            If Not CallingFrm Is Nothing Then CallingFrm.Visible = True
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Error Occurred")
        End Try
        If Not CallingFrm Is Nothing Then CallingFrm.Visible = True
    End Sub


    ''' <summary>
    ''' Includes submitted references in the choice but acts only on Submitted ones. It keeps only
    ''' non-empty paths that exist on disk: RecFile {"a", "", "b"} with only "a" on disk gives Files
    ''' = {"a"} and FilesFound = 1. When no path qualifies, nothing is shown.
    ''' </summary>
    Public Sub ViewRec(Optional ByVal SaveXML As Boolean = False)
        Dim R As Ref = SelectFile(True)

        If Not R Is Nothing Then
            If R.Status <> Ref.DocStatus.Submitted Then
                MsgBox("The selected document has not been submitted", MsgBoxStyle.Information, "View Receipt")
            Else
                'Build the list of receipt files-------------------------------------
                Dim Files() As String = Nothing
                Dim FilesFound As Integer = 0
                If Not R.RecFile Is Nothing Then
                    For F As Integer = 0 To UBound(R.RecFile)
                        If R.RecFile(F) <> "" Then
                            If My.Computer.FileSystem.FileExists(R.RecFile(F)) Then
                                ' Grows the array one slot at a time so that Files holds exactly
                                ' FilesFound entries when it is handed to the viewer.
                                ReDim Preserve Files(FilesFound)
                                Files(FilesFound) = R.RecFile(F)
                                FilesFound += 1
                            End If
                        End If
                    Next F
                End If

                'Send to viewer---------------------------------------------------
                If FilesFound > 0 Then VELROLIXXmlViewer.HSDXMLViewer.ShowXML(Files, SaveXML)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Works the same way as ViewRec, but over the SubFile paths of a Submitted reference.
    ''' </summary>
    Public Sub ViewSub(Optional ByVal SaveXML As Boolean = False)
        Dim R As Ref = SelectFile(True)

        If Not R Is Nothing Then
            If R.Status <> Ref.DocStatus.Submitted Then
                MsgBox("The selected document has not been submitted", MsgBoxStyle.Information, "View Submission")
            Else
                'Build the list of submission files---------------------------------
                Dim Files() As String = Nothing
                Dim FilesFound As Integer = 0
                If Not R.SubFile Is Nothing Then
                    For F As Integer = 0 To UBound(R.SubFile)
                        If R.SubFile(F) <> "" Then
                            If My.Computer.FileSystem.FileExists(R.SubFile(F)) Then
                                ReDim Preserve Files(FilesFound)
                                Files(FilesFound) = R.SubFile(F)
                                FilesFound += 1
                            End If
                        End If
                    Next F
                End If

                'Send to viewer---------------------------------------------------
                If FilesFound > 0 Then VELROLIXXmlViewer.HSDXMLViewer.ShowXML(Files, SaveXML)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Counts the qualifying references: all of them, or only those not Submitted when
    ''' ShowSubmitted is False. Zero shows a message and returns Nothing. One is returned directly
    ''' through GetRef, and more than one opens a dialog. For example, three references with two
    ''' submitted and ShowSubmitted False gives a count of one, and the unsubmitted one is returned
    ''' without a dialog.
    ''' </summary>
    Private Function SelectFile(ByVal ShowSubmitted As Boolean) As Ref
        Dim R As Ref = Nothing
        Dim FCount As Integer = Refs.Count

        'If we are not showing submitted files then check to make sure we have at least one file not submitted
        If Not ShowSubmitted Then
            FCount = 0
            For Each R In Refs.Values
                If R.Status <> Ref.DocStatus.Submitted Then FCount += 1
            Next R
        End If

        ' For Each leaves R on the last enumerated value, so it is cleared here so that the zero
        ' case returns Nothing.
        R = Nothing
        Select Case FCount
            Case 0
                MsgBox("No files have been selected", vbInformation, "Select File")
            Case 1
                'Return the single file found
                R = GetRef(ShowSubmitted)

            Case Is > 1
                'More than one file found, so select from dialog------------------------
                Dim SF As New SelectFile
                For Each R In Refs.Values
                    ' Lists the same subset that was counted above, so the dialog offers exactly
                    ' the references that passed the status filter.
                    If ShowSubmitted OrElse Not R.Status = Ref.DocStatus.Submitted Then
                        SF.Add(R.Key, R.File, R.Status)
                    End If
                Next R

                ' Reset again after the loop, so a cancelled dialog or an empty key returns
                ' Nothing.
                R = Nothing
                If SF.ShowDialog() = DialogResult.OK AndAlso SF.Key <> "" Then
                    'Set the return value----------------------------------------------
                    Dim K As String = SF.Key
                    ' The dialog was filled from each R.Key, so this lookup succeeds as long as
                    ' every reference's Key matches its dictionary key.
                    R = Refs(K)
                End If
        End Select

        SelectFile = R

    End Function

    ''' <summary>
    ''' Returns the first reference in enumeration order that passes the filter, or Nothing if none
    ''' does. With IncSub True this is simply the first entry.
    ''' </summary>
    Private Function GetRef(ByVal IncSub As Boolean) As Ref
        Dim R As Ref = Nothing
        Dim Rto As Ref = Nothing

        For Each R In Refs.Values
            If IncSub OrElse Not R.Status = Ref.DocStatus.Submitted Then
                Rto = R
                Exit For
            End If
        Next R

        GetRef = Rto

    End Function

#End Region


    ''' <summary>
    ''' Counts every reference, submitted ones included.
    ''' </summary>
    Public ReadOnly Property Count() As Long
        Get
            Count = Refs.Count
        End Get
    End Property

    ''' <summary>
    ''' Gives the importer the same application-wide callbacks, folders and product details that
    ''' SubBENS gives the EXB window. Both Validate and SubmitData call it before ProcessXML2013.
    ''' </summary>
    Private Sub SetImporter(ByVal obj As ElriLor.cBENSImport)
        'Set the CDGOpen property and call back
        obj.CDGOpen = mainMenu.EnBCDGOpen

        'Set the MoveEXB Delegate
        obj.MoveEXB = New MoveEXB(AddressOf MoveXSL.MoveEXB)
        obj.SubmitStatistics = New VELROLIXSubmitter.Misc.SubmitStatistics(AddressOf SubStats.SubmitStatistics)
        obj.MoveReceipt = New VELROLIXSubmitter.Misc.MoveReceipt(AddressOf MoveXSL.MoveReceipt)
        obj.NextFileName = New NextFileName(AddressOf Properties.NextFileName)
        obj.LoadPRData = New LoadPRData(AddressOf PayrollsData.LoadPRData)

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


    Public Sub New()
    End Sub

#Region " Inner Class"

    ''' <summary>
    ''' Holds the state for one file: its path, format flags, lifecycle Status, the receipt, error
    ''' and submission file lists, and the import options. WrkBook is declared WithEvents, so the
    ''' close and save handlers below attach whenever a workbook is assigned.
    ''' </summary>
    Public Class Ref
        Public SaveXML As Boolean
        Private m_IsXML As Boolean
        Private m_IsCSV As Boolean
        Private m_File As String
        Private m_Status As DocStatus
        Private m_RecFile() As String
        Private m_ErrFile() As String
        Private m_SubFile() As String
        Private m_SubIDS() As Long
        Private m_OwnerIDS() As Long
        Private m_Type As String
        Private m_Key As String
        Public LstExceptions As List(Of System.Windows.Forms.ListViewItem)
        Protected m_EmpName() As String
        Protected m_Empref() As String
        Public WithEvents WrkBook As Excel.Workbook

        ''' <summary>
        ''' Stays at -1 until SelectWorkSheet records a 1-based sheet index.
        ''' </summary>
        Public SelectedWorkSheet As Integer = -1
        Public HSInclude As Integer = -1

        Public BENImporter As ElriLor.cBENSImport
        Public CSV_Delimeter As String
        Public CSV_IncHdrs As Boolean
        Public CSV_DateForm As String
        Public CSV_DataEnc As Boolean
        Public UsePAYERefFromSS As Boolean

        Public UseTaxYearEnd As Integer

        Public Property IsXML() As Boolean
            Get
                IsXML = m_IsXML
            End Get
            Set(ByVal Value As Boolean)
                m_IsXML = Value
            End Set
        End Property

        Public Property IsCSV() As Boolean
            Get
                IsCSV = m_IsCSV
            End Get
            Set(ByVal Value As Boolean)
                m_IsCSV = Value
            End Set
        End Property

        Public Property File() As String
            Get
                File = m_File
            End Get
            Set(ByVal Value As String)
                m_File = Value
            End Set
        End Property

        Public Property Status() As DocStatus
            Get
                Status = m_Status
            End Get
            Set(ByVal Value As DocStatus)
                m_Status = Value
            End Set
        End Property

        Public Property RecFile() As String()
            Get
                RecFile = m_RecFile
            End Get
            Set(ByVal Value As String())
                m_RecFile = Value
            End Set
        End Property

        Public Property ErrFile() As String()
            Get
                ErrFile = m_ErrFile
            End Get
            Set(ByVal Value As String())
                m_ErrFile = Value
            End Set
        End Property

        Public Property SubFile() As String()
            Get
                SubFile = m_SubFile
            End Get
            Set(ByVal Value As String())
                m_SubFile = Value
            End Set
        End Property

        Public Property subIDS() As Long()
            Get
                subIDS = m_SubIDS
            End Get
            Set(ByVal Value As Long())
                m_SubIDS = Value
            End Set
        End Property

        Public Property OwnerIDS() As Long()
            Get
                OwnerIDS = m_OwnerIDS
            End Get
            Set(ByVal Value As Long())
                m_OwnerIDS = Value
            End Set
        End Property

        Public Property Type() As String
            Get
                Type = m_Type
            End Get
            Set(ByVal Value As String)
                m_Type = Value
            End Set
        End Property

        Public ReadOnly Property Key() As String
            Get
                Key = m_Key
            End Get
        End Property

        Public Property EmpName() As String()
            Get
                EmpName = m_EmpName
            End Get
            Set(ByVal Value As String())
                m_EmpName = Value
            End Set
        End Property

        Public Property EmpRef() As String()
            Get
                EmpRef = m_Empref
            End Get
            Set(ByVal Value As String())
                m_Empref = Value
            End Set
        End Property

        ''' <summary>
        ''' Starts the reference with Status Ref (0), empty File and Type, and no receipt files;
        ''' only the key and the tax-year setting come from the caller.
        ''' </summary>
        Public Sub New(ByVal Ky As String, ByVal fUseTaxYearEnd As Integer)
            m_Key = Ky
            m_File = ""
            m_Status = DocStatus.Ref
            m_RecFile = Nothing
            m_Type = ""
            Me.UseTaxYearEnd = fUseTaxYearEnd
        End Sub

#Region " General Functions"

        ''' <summary>
        ''' Drops the reference when Excel closes the workbook, so SelectWorkSheet opens a fresh
        ''' copy next time and KillWorkBook skips it.
        ''' </summary>
        Private Sub WrkBook_BeforeClose(ByRef Cancel As Boolean) Handles WrkBook.BeforeClose
            WrkBook = Nothing

        End Sub

        ''' <summary>
        ''' Cancels Excel's own save and performs the save here with events off, so the save does
        ''' not call this handler again.
        ''' </summary>
        Private Sub WrkBook_BeforeSave(ByVal SaveAsUI As Boolean, ByRef Cancel As Boolean) Handles WrkBook.BeforeSave
            Cancel = True

            'Disable events as we will get random firings off---------------------------
            WrkBook.Application.EnableEvents = False
            ' Clearing Saved first means the check below is True only if the save, or the Save As
            ' dialog, actually saved the workbook.
            WrkBook.Saved = False

            If SaveAsUI Then 'Shift+Ctrl+S (Speedkey)
                WrkBook.Application.Dialogs(Excel.XlBuiltInDialog.xlDialogSaveAs).Show()

            Else
                WrkBook.Save()
            End If

            'Re-enable events
            WrkBook.Application.EnableEvents = True

            ' After a Save As the workbook may have a new path, and m_File follows it so that
            ' later opens use the saved file.
            If WrkBook.Saved Then m_File = WrkBook.FullName

        End Sub

        ''' <summary>
        ''' Acts only on spreadsheet references that have an open workbook. It closes the workbook
        ''' without saving and quits Excel only when no other workbooks remain open in that
        ''' instance.
        ''' </summary>
        Public Sub KillWorkBook(ByVal CanKill As Boolean)
            If CanKill AndAlso Not IsXML AndAlso Not IsCSV AndAlso Not WrkBook Is Nothing Then
                Dim WApp As Excel.Application = WrkBook.Application
                WrkBook.Close(False)
                WrkBook = Nothing
                If WApp.Workbooks.Count = 0 Then WApp.Quit()
                WApp = Nothing

            End If
        End Sub

#End Region

        ''' <summary>
        ''' Returns True at once for XML or CSV files. Otherwise it reuses WrkBook if it still
        ''' responds, or opens m_File in a hidden new Excel instance. A single sheet is chosen
        ''' automatically as index 1, and several sheets open a dialog. The function returns True
        ''' only when a positive sheet index results. A temporary instance is closed without saving
        ''' and quit on both success and error, while a reused workbook stays open.
        ''' </summary>
        Public Function SelectWorkSheet() As Boolean
            Dim Selected As Boolean = False

            If m_IsXML OrElse IsCSV Then
                Selected = True
            Else
                Dim EApp As Excel.Application = Nothing
                Dim WB As Excel.Workbook = Nothing
                Dim NewInstance As Boolean = False
                Try
                    'Try to obtain access to any open copy of Excel---------------
                    If Not WrkBook Is Nothing Then
                        Try
                            ' Serves only as a probe: if reading the sheet count throws, the held
                            ' workbook is no longer usable and a new instance is opened instead.
                            Dim Clr As Long = CLng(WrkBook.Worksheets.Count)
                            NewInstance = False

                        Catch ex As Exception
                            NewInstance = True
                        End Try
                    Else
                        NewInstance = True
                    End If
                    If NewInstance Then
                        EApp = New Excel.Application
                        EApp.Visible = False
                        WB = EApp.Workbooks.Open(m_File)
                    Else
                        WB = WrkBook
                    End If

                    'If only one sheet then just use it--------------------------------
                    If WB.Worksheets.Count = 1 Then
                        SelectedWorkSheet = 1
                        Selected = True
                    Else
                        'Return either a selected worksheet
                        Dim SW As New SelectWorkSheet

                        'Populate the worksheets-------------------------
                        Dim Itms(WB.Worksheets.Count - 1) As ListBoxItem
                        For IW As Integer = 0 To WB.Worksheets.Count - 1
                            Dim WS As Excel.Worksheet = WB.Worksheets(IW + 1)
                            ' Each item carries the sheet's 1-based position as text, so
                            ' Array.Sort can reorder the list while SheetIndex still refers to the
                            ' sheet's place in the workbook.
                            Itms(IW) = New ListBoxItem(WS.Name, CStr(IW + 1))
                        Next IW
                        Array.Sort(Itms)
                        SW.ListBox1.Items.Clear()
                        SW.ListBox1.Items.AddRange(Itms)

                        If SW.ShowDialog = DialogResult.OK Then
                            SelectedWorkSheet = SW.SheetIndex
                        End If
                        ' SelectedWorkSheet changes only when the dialog returns OK, while the
                        ' result depends only on SheetIndex being positive.
                        Selected = SW.SheetIndex > 0
                    End If

                    If NewInstance Then
                        WB.Close(False)
                        EApp.Quit()
                    End If

                Catch ex As Exception
                    If NewInstance Then
                        If Not WB Is Nothing Then WB.Close(False)
                        If Not EApp Is Nothing Then EApp.Quit()
                    End If
                    MsgBox(ex.Message)
                End Try
            End If
            Return Selected

        End Function

        ''' <summary>
        ''' Errored is -1, the initial Ref state is 0, Validated is 1 and Submitted is 2; RefsCol
        ''' gates its actions on Submitted and Validated.
        ''' </summary>
        Public Enum DocStatus
            Ref = 0
            Errored = -1
            Validated = 1
            Submitted = 2
        End Enum

    End Class

    ''' <summary>
    ''' Orders references by file path text alone, with no path normalisation, so "C:\a.xml" and
    ''' "C:\.\a.xml" count as different.
    ''' </summary>
    Public Class RefComp
        Implements IComparer(Of Ref)


        ''' <summary>
        ''' Case-insensitive String.Compare, so a result of 0 means the same path text apart from
        ''' letter case, which is the match AddRef replaces.
        ''' </summary>
        Function Compare(ByVal x As Ref, ByVal y As Ref) As Integer Implements System.Collections.Generic.IComparer(Of Ref).Compare
            Compare = String.Compare(x.File, y.File, True)
        End Function
    End Class


#End Region

End Class
