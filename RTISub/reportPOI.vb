' Lists payroll schemes with a period of inactivity for a chosen tax month, lets the user tick
' schemes to generate EPS submissions for, and exports the visible list to Excel. The month, year
' and day boxes feed EndDate, and StartDate is derived from it. listBtn fills lvRpt through the
' data connection, and FilterLV then copies rows from it into lvRptF, which the user works with.
' Ticks made in lvRptF are copied back to lvRpt, whose checked items drive generation. One ticked
' scheme opens the single EPS form, and several are packed into comma-separated lines for the bulk
' importer and the multi-EPS form.
Imports Excel = Microsoft.Office.Interop.Excel

Public Class reportPOI
    ''' <summary>
    ''' Backing field for ShowSelected; FilterLV reads this field directly rather than the property.
    ''' </summary>
    Dim m_ShowSelected As Boolean = False
    ''' <summary>
    ''' The setter relabels ShowBtn with the action the next click will perform.
    ''' </summary>
    Private Property ShowSelected As Boolean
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
    ''' Accepts 1-9, 01-09 and 10-12, padding single digits (e.g. "7" becomes "07"); anything else
    ''' is cleared, so listBtn's empty-text check rejects it.
    ''' </summary>
    Private Sub MonthTB_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles endMonth.Validated
        Dim TB = CType(sender, TextBox)
        If System.Text.RegularExpressions.Regex.IsMatch(TB.Text, "^([1-9]|0[1-9]|1[0-2])$") Then
            If Len(TB.Text) = 1 Then TB.Text = "0" & TB.Text
        Else
            TB.Text = ""
        End If

    End Sub
    ''' <summary>
    ''' Accepts four-digit years 2000-2999 or one or two digits, which are expanded ("7" becomes
    ''' "2007", "15" becomes "2015"); anything else is cleared.
    ''' </summary>
    Private Sub YearTB_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles endYear.Validated
        Dim TB = CType(sender, TextBox)
        If System.Text.RegularExpressions.Regex.IsMatch(TB.Text, "^(2[0-9]{3}|[0-9]{2}|[0-9])$") Then
            If Len(TB.Text) = 1 Then TB.Text = "200" & TB.Text
            If Len(TB.Text) = 2 Then TB.Text = "20" & TB.Text
        Else
            TB.Text = ""
        End If
    End Sub
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' The day after the same date one month earlier, e.g. end 5 May 2015 gives 6 Apr 2015;
    ''' AddMonths clamps, so end 31 Mar 2015 goes to 28 Feb and then 1 Mar.
    ''' </summary>
    Private ReadOnly Property StartDate As Date
        Get
            Dim D As Date = EndDate
            D = D.AddMonths(-1)
            D = D.AddDays(1)
            Return D
        End Get
    End Property
    ''' <summary>
    ''' The Date constructor throws ArgumentOutOfRangeException when the three parsed values do not
    ''' form a real date.
    ''' </summary>
    Private ReadOnly Property EndDate As Date
        Get
            Return New Date(CInt(ElriLor.Converters.CDecL(endYear.Text)), CInt(ElriLor.Converters.CDecL(endMonth.Text)), CInt(ElriLor.Converters.CDecL(endDay.Text)))
        End Get
    End Property
    ''' <summary>
    ''' Only month and year are checked for blanks here; a period starting after today is refused
    ''' before the report is fetched.
    ''' </summary>
    Private Sub listBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles listBtn.Click
        If endMonth.Text = "" Then
            MsgBox("Please enter a valid tax month end date", MsgBoxStyle.Exclamation, "Invalid Value")
            endMonth.Focus()
            Exit Sub
        End If
        If endYear.Text = "" Then
            MsgBox("Please enter a valid tax month end date", MsgBoxStyle.Exclamation, "Invalid Value")
            endYear.Focus()
            Exit Sub
        End If
        If StartDate > Now.Date Then
            MsgBox("Please make sure that the entered tax month starts before the current date.", MsgBoxStyle.Exclamation, "Invalid Value")
            endMonth.Focus()
            Exit Sub
        End If

        ' FilterLV must follow so lvRptF reflects the rows just loaded into lvRpt.
        My.Application.DataCon.PeriodOfInActivityReport(lvRpt, StartDate, EndDate)
        FilterLV()
    End Sub
    Private Sub genBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles genBtn.Click
        ' Reads ticks on lvRpt, which receives them from lvRptF through lvRptF_ItemChecked.
        If lvRpt.CheckedItems.Count = 0 Then
            MsgBox("Please select at lease one payroll scheme", MsgBoxStyle.Exclamation, "Generate EPS")
            Exit Sub
        End If
        If lvRpt.CheckedItems.Count = 1 Then
            ' The item's Tag holds the payroll ID, converted here to a Long.
            EPSDataSubmit(ElriLor.Converters.CDecL(CStr(lvRpt.CheckedItems.Item(0).Tag)))
        Else
            MultiEPS()
        End If

    End Sub
    ''' <summary>
    ''' Returns silently unless both conditions hold; otherwise it prefills the no-payment period on
    ''' the EPS form, formatting the start from StartDate and copying the end from the text boxes
    ''' verbatim.
    ''' </summary>
    Public Sub EPSDataSubmit(Optional ByVal PRID As Long = -1)
        If Not (Licensing.CheckTest AndAlso My.Application.AdvSetting.AllowSubmissionWithOutSenderDetails) Then Exit Sub
        Dim epsfrm As ElriLor.EPS = New ElriLor.EPS()
        With epsfrm
            mainMenu.SetEPSFormDetails(epsfrm, PRID)
            ' Cleared before the dialog opens, so a cancelled submission leaves no receipt file
            ' behind.
            mainMenu.EPSRecFile = ""

            .UseTaxMonth = EndDate
            .ORTaxMonth = True
            .ValidateIRMark = True
            .chkNPFP.Checked = True
            .NPFPFDDay.Text = Format(StartDate.Day, "00")
            .NPFPFDMonth.Text = Format(StartDate.Month, "00")
            .NPFPFDYear.Text = Format(StartDate.Year, "0000")
            .NPFPTDDay.Text = endDay.Text
            .NPFPTDMonth.Text = endMonth.Text
            .NPFPTDYear.Text = endYear.Text
            .ShowDialog()

            If .Submitted Then mainMenu.EPSRecFile = .RecFile
        End With

    End Sub
    Private Sub MultiEPS()
        ' The 5 April that ends the tax year containing EndDate.
        Dim TYeardate As Date = TaxYr.GetTaxYear(EndDate).End
        Dim bulkData(lvRpt.CheckedItems.Count - 1) As String
        Dim bulkSub(lvRpt.CheckedItems.Count - 1) As String
        Dim R As RefsCol.Ref
        For i = 0 To lvRpt.CheckedItems.Count - 1
            Dim sLine As New System.Text.StringBuilder
            ' Each line holds the name, payroll Tag, tax-year end, tax month, "yes", period start
            ' and period end, comma-separated in this fixed order.
            sLine.AppendFormat("{0},{1},{2},{3},{4},{5},{6}", lvRpt.CheckedItems.Item(i).Text, lvRpt.CheckedItems.Item(i).Tag, VELROLIXDataClasses.GlobalProcs.FormatXD(TYeardate), TaxMonth(EndDate), "yes", VELROLIXDataClasses.GlobalProcs.FormatXD(StartDate), VELROLIXDataClasses.GlobalProcs.FormatXD(EndDate))
            bulkData(i) = sLine.ToString
            ' Parallel to bulkData: index i holds the second column of the same checked item.
            bulkSub(i) = lvRpt.CheckedItems.Item(i).SubItems(1).Text
        Next

        ' Keyed by the calendar year of the tax-year end, e.g. 2016 for the year ending 5 Apr
        ' 2016.
        R = New RefsCol.Ref("TMP", TYeardate.Year)
        R.Type = "EPS"
        R.EPSImporter = New ElriLor.cEPSBulkImport(My.Application.DataCon)
        ' Must run before ProcessData so the importer already has its callbacks and payroll
        ' lookup.
        SetImporter(R.EPSImporter)
        R.EPSImporter.ProcessData(bulkData, bulkSub)
        SubEPS(R)
    End Sub

    ''' <summary>
    ''' Configures the multi-EPS form with the same callbacks and product settings as SetImporter,
    ''' plus sender and validation options; the Ref is marked submitted with its receipt only after
    ''' a successful submission.
    ''' </summary>
    Private Sub SubEPS(ByVal R As RefsCol.Ref)
        Dim MEPSFrm As New ElriLor.MEPS
        MEPSFrm.ReqPwd = My.Application.AdvSetting.ReqSenderPassword
        MEPSFrm.ReqSndrID = My.Application.AdvSetting.ReqSenderID
        MEPSFrm.ExtImporter = R.EPSImporter
        With MEPSFrm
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
            .APP_REF = Licensing.APP_REF
            .IsVista = Properties.IsVista
            .SubTyp = Properties.SubTyp
            .EPSFolder = Properties.EPSFolder
            .PRODNM = Properties.PRODNM
            .PRODVER = Properties.PRODVER
            .SetYearFlag = False
            .CurrentTaxYearStartDate = RTI.CurrentTaxYearStartDate

        End With

        MEPSFrm.ShowDialog()

        If MEPSFrm.Submitted Then
            R.Status = RefsCol.Ref.DocStatus.Submitted
            R.RecFile = MEPSFrm.RecFile
        End If

    End Sub

    Private ReadOnly Property PTY As Integer
        Get
            Return mainMenu.optTaxYear - 1
        End Get
    End Property

    ''' <summary>
    ''' Start year of the tax year containing TY, e.g. 1 Mar 2016 gives 2015.
    ''' </summary>
    Private ReadOnly Property PTY(ByVal TY As Date) As Integer
        Get
            Return TaxYr.GetTaxYear(TY).Start.Year
        End Get
    End Property

    ''' <summary>
    ''' Applies the same month mapping as TaxMonth to today's date.
    ''' </summary>
    Private ReadOnly Property PrevTaxMonth As Integer
        Get
            Dim D As Date = Today
            Dim TaxMonthChange As New Date(Year(D), Month(D), 5)
            If D.Day > 19 Then TaxMonthChange = TaxMonthChange.AddMonths(1)

            Dim Mon As Integer = D.Month
            If D.Day <= 5 Then Mon -= 1
            If Mon = 0 Then Mon = 12
            Mon -= 3
            If Mon <= 0 Then Mon += 12
            Return Mon
        End Get
    End Property
    ''' <summary>
    ''' Tax month 1 runs from 6 Apr to 5 May; days 1-5 count toward the previous calendar month
    ''' before the shift by three. Examples: 5 May gives 4, then 1; 6 May gives 5, then 2; 3 Jan
    ''' gives 0, then 12, then 9.
    ''' </summary>
    Private ReadOnly Property TaxMonth(ByVal Dt As Date) As Integer
        Get
            Dim Month As Integer = Dt.Month
            If Dt.Day <= 5 Then Month -= 1
            If Month = 0 Then Month = 12
            Month -= 3
            If Month <= 0 Then Month += 12
            Return Month
        End Get
    End Property

    ''' <summary>
    ''' PayrollIDLookup is filled from PopulatePRList with Nothing.
    ''' </summary>
    Private Sub SetImporter(ByVal obj As ElriLor.cEPSBulkImport)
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
    Private Sub expBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles expBtn.Click
        exportToExcel(lvRptF)
    End Sub
    ''' <summary>
    ''' Opens a new Excel instance with a single-sheet workbook, writes headers to row 1 and items
    ''' from row 2, then leaves Excel visible and open. CRLF is rewritten to CR in the ListView's
    ''' own texts, so the on-screen list changes too.
    ''' </summary>
    Public Sub exportToExcel(ByVal lstvw As ListView)
        Dim xlApp As Excel.Application
        Dim xlWkB As Excel.Workbook
        Dim xlWks As Excel.Worksheet
        Dim i As Integer
        Dim j As Integer
        Dim strColName As String = ""

        xlApp = New Excel.Application()
        xlApp.SheetsInNewWorkbook = 1
        xlWkB = xlApp.Workbooks.Add
        xlWks = xlWkB.Worksheets(1)
        xlWks.Activate()

        For i = 0 To lstvw.Columns.Count - 1
            lstvw.Columns.Item(i).Text = lstvw.Columns.Item(i).Text.Replace(vbCrLf, vbCr)
            xlWks.Cells(1, i + 1) = lstvw.Columns.Item(i).Text
            ' Keeps the column letter of the last header, e.g. "$C$1" splits to "C", which sets
            ' the autofit range A:C.
            strColName = Split(xlWks.Cells(1, i + 1).Address, "$")(1)
        Next

        For j = 0 To lstvw.Items.Count - 1
            lstvw.Items.Item(j).Text = lstvw.Items.Item(j).Text.Replace(vbCrLf, vbCr)
            ' The leading apostrophe makes Excel store the first column as text.
            xlWks.Cells(j + 2, 1) = "'" & lstvw.Items.Item(j).Text
            For i = 1 To lstvw.Items.Item(j).SubItems.Count - 1
                lstvw.Items.Item(j).SubItems.Item(i).Text = lstvw.Items.Item(j).SubItems.Item(i).Text.Replace(vbCrLf, vbCr)
                xlWks.Cells(j + 2, i + 1) = lstvw.Items.Item(j).SubItems.Item(i).Text
            Next
        Next


        xlWks.Rows(1, Reflection.Missing.Value).Font.Bold = True
        xlWks.Columns("A:" & strColName, Reflection.Missing.Value).EntireColumn.AutoFit()

        xlWkB.Activate()
        xlApp.Visible = True


    End Sub
    Private Sub CheckAllBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckAllBtn.Click
        ' Each change raises lvRptF.ItemChecked, which mirrors the tick onto lvRpt.
        For Each I As ListViewItem In lvRptF.Items
            I.Checked = True
        Next
    End Sub

    Private Sub UnchkAllBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UnchkAllBtn.Click
        For Each I As ListViewItem In lvRptF.Items
            I.Checked = False
        Next
    End Sub

    Private Sub ShowBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ShowBtn.Click
        ' Flips the mode, then rebuilds the visible list to match it.
        ShowSelected = Not ShowSelected
        FilterLV()
    End Sub
    ''' <summary>
    ''' Rebuilds lvRptF from lvRpt, copying every row in show-all mode and only checked rows
    ''' otherwise, with the text, second column, Tag and check state carried over.
    ''' </summary>
    Private Sub FilterLV()
        lvRptF.Items.Clear()
        Dim lvitList As New List(Of ListViewItem)
        For i = 0 To lvRpt.Items.Count - 1
            If Not m_ShowSelected Or lvRpt.Items.Item(i).Checked = True Then
                Dim lvit As New ListViewItem
                lvit.Text = lvRpt.Items.Item(i).Text
                lvit.SubItems.Add(lvRpt.Items.Item(i).SubItems(1))
                lvit.Tag = lvRpt.Items.Item(i).Tag
                ' The item is named by its Tag so rows keep the payroll ID as their key.
                lvit.Name = lvit.Tag
                lvit.Checked = lvRpt.Items.Item(i).Checked
                lvitList.Add(lvit)
            End If
        Next
        lvRptF.Items.AddRange(lvitList.ToArray())
    End Sub

    ''' <summary>
    ''' A tax year runs from 6 April to the following 5 April; for 1 Mar 2016 the 6 Apr 2016 start
    ''' is later than the date, so it moves back to 6 Apr 2015, ending 5 Apr 2016.
    ''' </summary>
    Private Class TaxYr
        Protected m_TYS As Date
        Protected m_TYE As Date

        Public ReadOnly Property Start As Date
            Get
                Return m_TYS
            End Get
        End Property
        Public ReadOnly Property [End] As Date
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
            If m_TYS > D.Date Then
                m_TYS = m_TYS.AddYears(-1)
            End If
            m_TYE = m_TYS.AddYears(1).AddDays(-1)
        End Sub
        Public Shared Function GetTaxYear(ByVal Dt As Date) As TaxYr
            Return New TaxYr(Dt)
        End Function

    End Class
    ''' <summary>
    ''' Uses the Tag text as the key into lvRpt, so generation sees the ticks the user made in the
    ''' filtered list.
    ''' </summary>
    Private Sub lvRptF_ItemChecked(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckedEventArgs) Handles lvRptF.ItemChecked
        lvRpt.Items.Item(e.Item.Tag.ToString).Checked = e.Item.Checked
    End Sub
End Class
