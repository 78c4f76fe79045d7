' Lists payroll schemes filtered by Employment Allowance applicable and claimed choices, lets the
' user tick schemes and export the list to Excel, and starts EPS submission for the ticked
' schemes. lvRpt holds the full result set and lvRptF is a rebuilt, optionally filtered copy that
' the user sees; ticks made in lvRptF are pushed back to lvRpt through each item's Tag. Generation
' always reads the ticks from lvRpt. One ticked scheme goes through the single EPS dialog, and
' several go through a bulk importer and the multi-submission dialog.
Imports System.Text
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop
Imports ElriLor
Imports VELROLIXDataClasses

Public Class reportEA

    ''' <summary>
    ''' Backing field for ShowSelected; FilterLV reads it directly.
    ''' </summary>
    Private m_ShowSelected As Boolean = False

    ''' <summary>
    ''' The setter relabels ShowBtn so that it always offers the opposite mode to the current one.
    ''' </summary>
    Private Property ShowSelected() As Boolean
        Get
            Return m_ShowSelected
        End Get
        Set(ByVal value As Boolean)
            m_ShowSelected = value
            If value Then
                ShowBtn.Text = "Show All"
            Else
                ShowBtn.Text = "Show Selected"
            End If
        End Set
    End Property


    ''' <summary>
    ''' The third option (optEACNS) yields an empty string, which AnnNICSEA receives as the filter
    ''' value.
    ''' </summary>
    Private ReadOnly Property EAClaimed() As String
        Get
            If optEACYes.Checked Then
                Return "Yes"
            ElseIf optEACNo.Checked Then
                Return "No"
            Else
                Return ""
            End If
        End Get
    End Property

    Private ReadOnly Property EAApplicable() As String
        Get
            If optEAAYes.Checked Then
                Return "Yes"
            ElseIf optEAANo.Checked Then
                Return "No"
            Else
                Return ""
            End If
        End Get
    End Property


    Private Sub listBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles listBtn.Click

        ' One option must be chosen in each group; reportEA_Load presets both groups, so these
        ' checks mainly guard against later clearing.
        If Not (optEAAYes.Checked Or optEAANo.Checked Or optEAANS.Checked) Then
            MsgBox("Please select an Employment Allowance Applicable.", MsgBoxStyle.Exclamation, "Invalid value")
            Return
        End If
        If Not (optEACYes.Checked Or optEACNo.Checked Or optEACNS.Checked) Then
            MsgBox("Please select an Employment Allowance Claimed.", MsgBoxStyle.Exclamation, "Invalid value")
            Return
        End If

        ' Fills lvRpt from the data connection, then FilterLV copies the results into the visible
        ' list.
        My.Application.DataCon.AnnNICSEA(lvRpt, EAApplicable, EAClaimed)
        FilterLV()
    End Sub

    Private Sub genBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles genBtn.Click
        If lvRpt.CheckedItems.Count = 0 Then
            MsgBox("Please select at lease one payroll scheme", MsgBoxStyle.Exclamation, "Generate EPS")
            Exit Sub
        End If

        ' The Tag of the single ticked item is converted to the payroll ID that EPSDataSubmit
        ' uses.
        If lvRpt.CheckedItems.Count = 1 Then
            EPSDataSubmit(ElriLor.Converters.CDecL(CStr(lvRpt.CheckedItems(0).Tag)))
            Exit Sub
        End If

        MultiEPS()


    End Sub

    Public Sub EPSDataSubmit(Optional ByVal PRID As Long = -1)
        ' Stops without a message if CheckTest fails or the sender-details setting is off.
        If Not CheckTest() Then Exit Sub

        If Not My.Application.AdvSetting.AllowSubmissionWithOutSenderDetails Then
            Exit Sub
        End If

        Dim fs As New ElriLor.EPS
        mainMenu.SetEPSFormDetails(fs, PRID)
        mainMenu.EPSRecFile = ""

        ' set to pervious months 6/NOV
        Dim TDt As Date = Today
        ' The reporting date is the 5th of a month: up to the 19th it is this month's 5th, and
        ' from the 20th on it is next month's 5th.
        Dim RDT As New Date(Year(TDt), Month(TDt), 5)
        If TDt.Day > 19 Then RDT = RDT.AddMonths(1)

        fs.UseTaxMonth = RDT
        fs.ORTaxMonth = True

        ' These settings are made before ShowDialog, so the dialog opens with them in place.
        fs.ValidateIRMark = True

        fs.optEAIY.Checked = True

        fs.ShowDialog()
        ' The payroll is marked with EAClaimed "Y" and saved only after a successful submission; a
        ' cancelled dialog changes nothing.
        If fs.Submitted Then
            mainMenu.EPSRecFile = fs.RecFile
            Dim EA As VELROLIXDataClasses.Payroll = My.Application.DataCon.GetPayroll(PRID)
            With EA
                .EAClaimed = "Y"
            End With
            My.Application.DataCon.SavePayroll(EA)
        End If
    End Sub
    ''' <summary>
    ''' Builds one comma-joined record per ticked scheme and passes them in bulk to the importer,
    ''' using the same 5th-of-month date rule as EPSDataSubmit.
    ''' </summary>
    Private Sub MultiEPS()
        ' set to pervious months 6/NOV
        Dim TDt As Date = Today
        Dim RDT As New Date(Year(TDt), Month(TDt), 5)
        If TDt.Day > 19 Then RDT = RDT.AddMonths(1)

        Dim D(lvRpt.CheckedItems.Count - 1) As String, R(lvRpt.CheckedItems.Count - 1) As String
        For P As Integer = 0 To lvRpt.CheckedItems.Count - 1
            Dim SB As New Text.StringBuilder

            '" Name, PRID, Submission date, period, genMet, genMet2, area, Y/N "
            SB.AppendFormat("{0},{1},{2},{3},{4},{5},{6},{7}", lvRpt.CheckedItems(P).Text, lvRpt.CheckedItems(P).Tag, VELROLIXDataClasses.GlobalProcs.FormatXD(RDT), TaxMonth(RDT), "", "", "", "Yes")
            D(P) = SB.ToString
            ' R is parallel to D by index and holds the second column's text for each ticked item.
            R(P) = lvRpt.CheckedItems(P).SubItems(1).Text
        Next

        ' The Ref is temporary and is keyed by the reporting date's year. SetImporter must
        ' configure the importer before ProcessData runs, and SubEPS then reuses that same
        ' importer.
        Dim tR As New RefsCol.Ref("TMP", RDT.Year)
        With tR
            .Type = "EPS"
            .EPSImporter = New ElriLor.cEPSBulkImport(My.Application.DataCon)
            SetImporter(.EPSImporter)
            .EPSImporter.ProcessData(D, R)
            SubEPS(tR)
        End With
    End Sub
    ''' <summary>
    ''' Wires the multi-submission dialog with settings and callbacks that mirror SetImporter. The
    ''' Ref's status and receipt file are updated only when the dialog reports a submission.
    ''' </summary>
    Private Sub SubEPS(ByVal R As RefsCol.Ref)
        With New ElriLor.MEPS
            .ReqPwd = My.Application.AdvSetting.ReqSenderPassword
            .ReqSndrID = My.Application.AdvSetting.ReqSenderID
            .ExtImporter = R.EPSImporter
            .ValidateIRMark = True
            .ValidateFolder = AddressOf RTI.ValidateFolder
            .DataCon = My.Application.DataCon
            .ValidSenderDetails = AddressOf RTI.ValidSenderDetails
            .MoveEPS = AddressOf MoveXSL.MoveEPS
            .SubmitStatistics = AddressOf SubStats.SubmitStatistics
            .MoveReceipt = AddressOf MoveXSL.MoveReceipt
            .NextFileName = AddressOf Properties.NextFileName
            .LoadPRData = AddressOf PayrollsData.LoadPRData
            .AppDataPath = Properties.AppDataPath
            .APP_REF = APP_REF
            .IsVista = Properties.IsVista
            .SubTyp = Properties.SubTyp
            .EPSFolder = Properties.EPSFolder
            .PRODNM = Properties.PRODNM
            .PRODVER = Properties.PRODVER
            .SetYearFlag = False
            .CurrentTaxYearStartDate = CurrentTaxYearStartDate
            ' Unlike EPSDataSubmit, this path saves no payroll records itself; it passes the flag
            ' to the dialog instead.
            .SetEAClaimed = True
            .ShowDialog()
            If .Submitted Then
                R.Status = RefsCol.Ref.DocStatus.Submitted
                R.RecFile = .RecFile
            End If

        End With
    End Sub

    Private ReadOnly Property PTY() As Integer
        Get
            ' Returns the year before mainMenu.optTaxYear.
            Return mainMenu.optTaxYear - 1
        End Get
    End Property

    ''' <summary>
    ''' Returns the calendar year in which the tax year containing TY starts. A date in March gives
    ''' the previous year, and a date from 6 April onward gives its own year.
    ''' </summary>
    Private ReadOnly Property PTY(ByVal TY As Date) As Integer
        Get
            Return TaxYr.GetTaxYear(TY).Start.Year
        End Get
    End Property

    ''' <summary>
    ''' Applies the TaxMonth rule to today's date.
    ''' </summary>
    Private ReadOnly Property PrevTaxMonth() As Integer
        Get
            Dim TDt As Date = Today
            Dim RDT As New Date(Year(TDt), Month(TDt), 5)
            If TDt.Day > 19 Then RDT = RDT.AddMonths(1)
            Dim Rtn As Integer = TDt.Month
            If TDt.Day <= 5 Then Rtn -= 1
            If Rtn = 0 Then Rtn = 12
            Rtn -= 3
            If Rtn <= 0 Then Rtn += 12
            PrevTaxMonth = Rtn
        End Get
    End Property

    ''' <summary>
    ''' Numbers months from April as 1, and days 1 to 5 count as the previous month. For example,
    ''' the 5th of December gives 12-1-3=8, the 6th of December gives 9, the 3rd of January gives
    ''' 0→12→9, and the 5th of April gives 3-3=0→12.
    ''' </summary>
    Private ReadOnly Property TaxMonth(ByVal Dt As Date) As Integer
        Get
            Dim Rtn As Integer
            Rtn = Dt.Month
            If Dt.Day <= 5 Then Rtn -= 1
            If Rtn = 0 Then Rtn = 12
            Rtn -= 3
            If Rtn <= 0 Then Rtn += 12
            Return Rtn
        End Get
    End Property
    ''' <summary>
    ''' Copies the same application settings and callbacks that SubEPS sets, and adds CDGOpen and
    ''' the payroll ID lookup.
    ''' </summary>
    Private Sub SetImporter(ByVal obj As ElriLor.cEPSBulkImport)
        obj.CDGOpen = mainMenu.EPSCDGOpen
        obj.MoveEPS = AddressOf MoveXSL.MoveEPS
        obj.SubmitStatistics = AddressOf SubStats.SubmitStatistics
        obj.MoveReceipt = AddressOf MoveXSL.MoveReceipt
        obj.NextFileName = AddressOf Properties.NextFileName
        obj.LoadPRData = AddressOf PayrollsData.LoadPRData
        obj.AppDataPath = Properties.AppDataPath
        obj.APP_REF = APP_REF
        obj.IsVista = Properties.IsVista
        obj.SubTyp = Properties.SubTyp
        obj.EPSFolder = Properties.EPSFolder
        obj.PRODNM = Properties.PRODNM
        obj.PRODVER = Properties.PRODVER
        obj.SetYearFlag = False
        obj.CurrentTaxYearStartDate = CurrentTaxYearStartDate

        obj.PayrollIDLookup = My.Application.DataCon.PopulatePRList
    End Sub


    Private Sub expBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles expBtn.Click
        exportToExcel(lvRptF)
    End Sub

    ''' <summary>
    ''' Opens a new visible Excel instance with one sheet. Headers go in row 1 and items start in
    ''' row 2. The list's own texts are changed in place, with CRLF replaced by CR.
    ''' </summary>
    Public Sub exportToExcel(ByVal lstvw As ListView)

        Dim app As New Excel.Application
        app.SheetsInNewWorkbook = 1
        Dim book As Excel.Workbook = app.Workbooks.Add
        Dim sheet As Excel.Worksheet = book.Worksheets(1)
        sheet.Activate()
        Dim col, row As Integer
        Dim tcol As String = ""

        'load the column headers
        For col = 0 To lstvw.Columns.Count - 1
            lstvw.Columns(col).Text = lstvw.Columns(col).Text.Replace(vbCrLf, vbCr)
            sheet.Cells(1, col + 1) = lstvw.Columns(col).Text
            ' The address of each header cell has the form "$C$1", so element 1 of the split is
            ' the column letter; after the loop it holds the last column for AutoFit.
            tcol = Split(sheet.Cells(1, col + 1).Address, "$")(1)
        Next

        'load the items into the subitems
        For row = 0 To lstvw.Items.Count - 1
            lstvw.Items(row).Text = lstvw.Items(row).Text.Replace(vbCrLf, vbCr)
            ' The leading apostrophe makes Excel keep the first column as text.
            sheet.Cells(row + 2, 1) = "'" & lstvw.Items(row).Text
            ' Starts at 1 because subitem 0 is the item's own text, which is already written.
            For col = 1 To lstvw.Items(row).SubItems.Count - 1
                lstvw.Items(row).SubItems(col).Text = lstvw.Items(row).SubItems(col).Text.Replace(vbCrLf, vbCr)
                sheet.Cells(row + 2, col + 1) = lstvw.Items(row).SubItems(col).Text
            Next
        Next

        'do some formatting
        sheet.Rows(1).Font.Bold = True
        sheet.Columns("A:" & tcol).EntireColumn.AutoFit

        book.Activate()
        app.Visible = True
    End Sub

    Private Sub CheckAllBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckAllBtn.Click
        ' Each tick change raises lvRptF_ItemChecked, which copies it to lvRpt.
        For Each lvi As ListViewItem In lvRptF.Items
            lvi.Checked = True
        Next
    End Sub

    Private Sub UnchkAllBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UnchkAllBtn.Click
        For Each lvi As ListViewItem In lvRptF.Items
            lvi.Checked = False
        Next
    End Sub

    Private Sub ShowBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ShowBtn.Click
        ShowSelected = Not ShowSelected
        FilterLV()
    End Sub

    ''' <summary>
    ''' Rebuilds lvRptF from lvRpt. Each copy has the Tag as its Name and keeps its tick state, so
    ''' that lvRpt can be looked up by key afterwards.
    ''' </summary>
    Private Sub FilterLV()
        lvRptF.Items.Clear()
        Dim li As New List(Of ListViewItem)
        For I As Integer = 0 To lvRpt.Items.Count - 1
            If m_ShowSelected = False Or (m_ShowSelected = True And lvRpt.Items(I).Checked = True) Then
                Dim lvi As New ListViewItem
                lvi.Text = lvRpt.Items(I).Text
                lvi.SubItems.Add(lvRpt.Items(I).SubItems(1))
                lvi.Tag = lvRpt.Items(I).Tag
                lvi.Name = lvi.Tag
                lvi.Checked = lvRpt.Items(I).Checked
                li.Add(lvi)
            End If
        Next
        lvRptF.Items.AddRange(li.ToArray)
    End Sub

    Private Sub lvRptF_ItemChecked(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckedEventArgs) Handles lvRptF.ItemChecked
        ' The string indexer finds the lvRpt item whose Name equals this key.
        lvRpt.Items(e.Item.Tag.ToString).Checked = e.Item.Checked
    End Sub


    ''' <summary>
    ''' The defaults are Applicable "Yes" and Claimed "No".
    ''' </summary>
    Private Sub reportEA_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        optEAAYes.Checked = True
        optEAANo.Checked = False
        optEAANS.Checked = False
        optEACYes.Checked = False
        optEACNo.Checked = True
        optEACNS.Checked = False
    End Sub

    ''' <summary>
    ''' The tax year runs from 6 April to 5 April. A date before 6 April, time ignored, belongs to
    ''' the year that started the previous April.
    ''' </summary>
    Private Class TaxYr
        Protected m_TYS As Date, m_TYE As Date
        Public ReadOnly Property Start() As Date
            Get
                Return m_TYS
            End Get
        End Property
        Public ReadOnly Property [End]() As Date
            Get
                Return m_TYE
            End Get
        End Property
        Public Sub New()
            SetDate(Now)
        End Sub
        Public Sub New(ByVal D As Date)
            SetDate(D)
        End Sub
        Public Sub SetDate(ByVal D As Date)
            m_TYS = New Date(D.Year, 4, 6)
            If m_TYS > D.Date Then m_TYS = m_TYS.AddYears(-1)
            m_TYE = m_TYS.AddYears(1).AddDays(-1)
        End Sub
        Public Shared Function GetTaxYear(ByVal Dt As Date) As TaxYr
            Return New TaxYr(Dt)
        End Function
    End Class
End Class
