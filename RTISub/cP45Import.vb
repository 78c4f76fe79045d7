' Reads P45 leaver records from an Excel workbook or a delimited text file and prints one P45 form
' per qualifying row through TemplatePrinter. The public PrintData drives the run in order.
' LoadFormats builds the destination fields (DCols) and Keys, one of three header loaders fills
' SCols and counts the rows, and the pairing dialog appears if any source heading is unmatched.
' Employer details are loaded next, then the private PrintData parses the text file row by row. A
' workbook is first saved out as a temporary CSV so both sources share the same parsing path, and
' that temporary file is deleted afterwards.
Imports VELROLIXBase.ColMatching
Imports Excel = Microsoft.Office.Interop.Excel
Imports ElriLor.Procedures
Imports HSDRTIPrinting
Imports VELROLIXBase
Imports VELROLIXDataClasses.GlobalProcs
Imports Microsoft.VisualBasic.Compatibility

Public Class cP45Import
    Inherits _IImport

    ''' <summary>
    ''' Reset and incremented by AddFrmt/AddDFrmt in LoadFormats; it bounds the loops over DCols in
    ''' PopLists and GetResData.
    ''' </summary>
    Private DC As Integer 'Number of "Destination" columns/fields
    ''' <summary>
    ''' Grown one slot at a time by AddSSCol; the array index is the heading's order of discovery,
    ''' while ColId holds its 1-based position in the row.
    ''' </summary>
    Private SCols() As SpreadsheetCols 'Source CPV or XLS columns
    Private SC As Integer 'Number of Souce spread sheet columns
    ''' <summary>
    ''' Looked up with an upper-cased field key to get that field's index in DCols; rebuilt by every
    ''' LoadFormats call.
    ''' </summary>
    Private Keys As Collection
    ''' <summary>
    ''' Reset to zero at the start of each print run and handed by reference to the row printer.
    ''' </summary>
    Public RC As Long
    ''' <summary>
    ''' OfficeNo, RefNo and the employer name/address fields are filled by LoadPayrollData and
    ''' copied onto every printed form.
    ''' </summary>
    Private OfficeNo As String
    Private RefNo As String
    Private EmpName As String
    Private EmpAdd1 As String
    Private EmpAdd2 As String
    Private EmpAdd3 As String
    Private EmpAdd4 As String
    Private EmpPCode As String
    Private EmpAddress As String

    ''' <summary>
    ''' Zero-based index of the include-flag column in each parsed row, so it can index the field
    ''' array directly; -1 means no such column and any non-blank row prints. Only the workbook
    ''' loader can set it, because both CSV loaders reset it to -1.
    ''' </summary>
    Public HSCol As Integer = -1
    ''' <summary>
    ''' Caller-set CSV options: the delimiter and quote handling go to TextFieldParser, IncHdrs
    ''' chooses the header loader, and DateForm is used to reformat CSV date cells.
    ''' </summary>
    Public CSV_Delimeter As String
    Public CSV_IncHdrs As Boolean
    Public CSV_DateForm As String
    Public CSV_DataEnc As Boolean = True

    ''' <summary>
    ''' Passed straight to Worksheets(), so it follows Excel's 1-based sheet indexing.
    ''' </summary>
    Public Sheet As Integer

#Region "TYpes"
    ''' <summary>
    ''' Row identifier plus exclusion reason, collected by AddExc.
    ''' </summary>
    Private Structure Exceptions
        Public R As String 'Row Identifier
        Public Msg As String 'Message reason for excluding Row
    End Structure

    ''' <summary>
    ''' One input row held entirely as text; the read-only properties turn it into the tick marks,
    ''' date parts and joined blocks the P45 template prints.
    ''' </summary>
    Public Structure P45Row
        Public NINO As String 'Unique Employee Identifier
        Public Title As String 'Employee Identifier
        Public Forename As String 'Employee Identifier
        Public Initial As String
        Public Surname As String 'Employee Identifier
        Public Address1 As String
        Public Address2 As String
        Public Address3 As String
        Public Address4 As String
        Public Postcode As String
        Public Birthdate As String
        Public Gender As String
        Public PayID As String
        Public TaxCode As String
        Public Week1Month1 As String
        Public WeekNo As String
        Public MonthNo As String
        Public P11TotalPayToDate As String
        Public P11TaxToDate As String
        Public TotalPayInThisEmployment As String
        Public TotalTaxInThisEmployment As String
        Public HasStudentLoan As String
        Public LeavingDate As String
        Public P45Date As String
        Public PayrollDept As String
        Public PTNI As String
        Public ReadOnly Property IsStdLoanDeds As String
            Get
                ' SToB interprets the cell text; a true value becomes the "X" that ticks the form
                ' box, anything else leaves it blank.
                Return IIf(SToB(HasStudentLoan), "X", "")
            End Get
        End Property
        Public ReadOnly Property IsW1M1 As String
            Get
                Return IIf(SToB(Week1Month1), "X", "")
            End Get
        End Property
        Public ReadOnly Property IsMale As String
            Get
                ' Only the first character is tested, case-insensitively, so "male" ticks this
                ' box, "Female" ticks IsFeMale instead, and any other value ticks neither.
                Return IIf(UCase(Mid(Gender, 1, 1)) = "M", "X", "")
            End Get
        End Property
        Public ReadOnly Property IsFeMale As String
            Get
                Return IIf(UCase(Mid(Gender, 1, 1)) = "F", "X", "")
            End Get
        End Property
        ''' <summary>
        ''' Each date-part property returns a blank instead of failing when the underlying date text
        ''' cannot be parsed.
        ''' </summary>
        Public ReadOnly Property LeavingDay As String
            Get
                Return GetDatePart(LeavingDate, "d")
            End Get
        End Property
        Public ReadOnly Property LeavingMonth As String
            Get
                Return GetDatePart(LeavingDate, "m")
            End Get
        End Property
        Public ReadOnly Property LeavingYear As String
            Get
                Return GetDatePart(LeavingDate, "y")
            End Get
        End Property
        Public ReadOnly Property BirthDay As String
            Get
                Return GetDatePart(Birthdate, "d")
            End Get
        End Property
        Public ReadOnly Property BirthMonth As String
            Get
                Return GetDatePart(Birthdate, "m")
            End Get
        End Property
        Public ReadOnly Property BirthYear As String
            Get
                Return GetDatePart(Birthdate, "y")
            End Get
        End Property
        Public ReadOnly Property P45Day As String
            Get
                Return GetDatePart(P45Date, "d")
            End Get
        End Property
        Public ReadOnly Property P45Month As String
            Get
                Return GetDatePart(P45Date, "m")
            End Get
        End Property
        Public ReadOnly Property P45Year As String
            Get
                Return GetDatePart(P45Date, "y")
            End Get
        End Property
        Public ReadOnly Property Address As String
            Get
                ' Blank lines are skipped without leaving gaps: Address1 "1 High St", Address2 "",
                ' Address3 "Town" gives "1 High St" CRLF "Town".
                Return AddString(AddString(AddString(Address1, Address2), Address3), Address4)
            End Get
        End Property
        Public ReadOnly Property PayrrollDetails As String
            Get
                ' GetRow always sets PayrollDept to "", so this currently yields just PayID.
                Return AddString(PayID, PayrollDept)
            End Get
        End Property
        ''' <summary>
        ''' CDate parses with the current culture. Any parse failure, or a part letter other than d,
        ''' m or y, gives "". Only the first letter of P counts, in either case, and a day of 5
        ''' comes back as "05".
        ''' </summary>
        Private Function GetDatePart(ByVal fDt As String, ByVal P As String) As String
            Dim RV As String = ""
            Try
                Dim fdate As Date = CDate(fDt)
                Select Case Mid(UCase(P), 1, 1)
                    Case "D"
                        RV = Format(fdate, "dd")
                    Case "M"
                        RV = Format(fdate, "MM")
                    Case "Y"
                        RV = Format(fdate, "yyyy")
                    Case Else
                        RV = ""
                End Select
            Catch ex As Exception
                RV = ""
            End Try
            Return RV
        End Function
    End Structure
#End Region

    ''' <summary>
    ''' The registration order fixes each field's DCols index and its order in the pairing list.
    ''' Every key later read by GetRow must be registered here, or the Keys lookup fails. The three
    ''' AddDFrmt entries are the date fields that GetCellDataDt reads.
    ''' </summary>
    Private Sub LoadFormats()
        DC = 0 : Keys = New Collection
        AddFrmt(DCols, DC, Keys, "NINO", "NINO")
        AddFrmt(DCols, DC, Keys, "Title", "Title")
        AddFrmt(DCols, DC, Keys, "Forename", "Forename", "Forename 1")
        AddFrmt(DCols, DC, Keys, "Surname", "Surname")
        AddFrmt(DCols, DC, Keys, "Address1", "Address 1")
        AddFrmt(DCols, DC, Keys, "Address2", "Address 2")
        AddFrmt(DCols, DC, Keys, "Address3", "Address 3")
        AddFrmt(DCols, DC, Keys, "Address4", "Address 4")
        AddFrmt(DCols, DC, Keys, "Postcode", "Postcode")
        AddDFrmt(DCols, DC, Keys, "Birthdate", "Birthdate")
        AddFrmt(DCols, DC, Keys, "Gender", "Gender")
        AddFrmt(DCols, DC, Keys, "PayID", "PayID")
        AddFrmt(DCols, DC, Keys, "TaxCode", "Tax Code")
        AddFrmt(DCols, DC, Keys, "Week1Month1", "Week1/Month1", "Basis Non Cumulative")
        AddFrmt(DCols, DC, Keys, "WeekNo", "Week No")
        AddFrmt(DCols, DC, Keys, "MonthNo", "Month No")
        AddFrmt(DCols, DC, Keys, "P11TotalPayToDate", "P11 Total Pay To Date")
        AddFrmt(DCols, DC, Keys, "P11TaxToDate", "P11 Tax To Date")
        AddFrmt(DCols, DC, Keys, "TotalPayInThisEmployment", "Total Pay In This Employment", "Taxable pay to date")
        AddFrmt(DCols, DC, Keys, "TotalTaxInThisEmployment", "Total Tax In This Employment", "Tax to date")
        AddFrmt(DCols, DC, Keys, "HasStudentLoan", "Has Student Loan")
        AddDFrmt(DCols, DC, Keys, "LeavingDate", "Leaving Date")
        AddDFrmt(DCols, DC, Keys, "P45Date", "P45 Date")
    End Sub

    ''' <summary>
    ''' Reads row-1 headings from the chosen sheet of a workbook opened read-only, then saves that
    ''' sheet as CSV to FileProps.CSVFileName for the text parser. NR is the used row count and
    ''' includes the heading row, which the private PrintData later subtracts.
    ''' </summary>
    Private Sub LoadSSColsHdr(ByRef F As String, ByRef CF As String, ByRef NR As Long)
        Dim XL As Excel.Application = Nothing
        Dim WBk As Excel.Workbook = Nothing
        Dim WSheet As Excel.Worksheet = Nothing
        Try
            Dim I As Integer = 1
            XL = New Excel.Application
            WBk = XL.Workbooks.Open(F, , True)
            WSheet = WBk.Worksheets(Sheet)
            'Pick Up the Col Headers
            Dim TC As Integer
            SC = 0 : HSCol = -1
            TC = WSheet.UsedRange.Columns.Count
            For I = 1 To TC
                If WSheet.Cells(1, I).text <> "" Then
                    Dim cH As String = WSheet.Cells(1, I).text
                    ' Only the first heading that equals Properties.UCheckIncludeCol after
                    ' upper-casing and removing spaces becomes the include-flag column, and it is
                    ' kept out of SCols so it never needs matching.
                    If HSCol < 0 AndAlso Replace(UCase(cH), " ", "") = Properties.UCheckIncludeCol Then
                        HSCol = I - 1
                    Else
                        AddSSCol(cH, I)
                    End If
                End If
            Next
            NR = WSheet.UsedRange.Rows.Count
            CF = FileProps.CSVFileName

            ' Date columns are formatted before the save so the CSV carries usable date text;
            ' GetCellDataDt reformats only CSV input, not this file.
            FormatDateSSCol(WSheet, GetDateCols(DCols, SCols))

            ' The sheet is activated because saving as CSV writes out a single worksheet.
            WSheet.Activate()
            CType(WSheet, Excel._Worksheet).SaveAs(CF, Excel.XlFileFormat.xlCSV)


            WSheet = Nothing
            WBk.Close(False)
            WBk = Nothing
            XL.Quit()
        Catch ex As Exception
            ' Excel is closed without saving and quit even on failure so no hidden instance
            ' lingers, then the error is rethrown with the original as inner exception.
            If WSheet IsNot Nothing Then WSheet = Nothing
            If WBk IsNot Nothing Then WBk.Close(False) : WBk = Nothing
            If XL IsNot Nothing Then XL.Quit() : XL = Nothing
            Throw New Exception(ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Fixed heading order assumed for CSV files without a heading row. Entry n is treated as
    ''' column n+1, and the names match the LoadFormats headings.
    ''' </summary>
    Private Function CSVHeaders() As String()
        Return {"NINO", "Title", "Forename", "Surname", "Address 1", "Address 2", "Address 3",
                "Address 4", "Postcode", "Birthdate", "Gender", "PayID", "Tax Code", "Week1/Month1",
                "Week No", "Month No", "P11 Total Pay To Date", "P11 Tax To Date", "Total Pay In This Employment",
                "Total Tax In This Employment", "Has Student Loan", "Leaving Date", "P45 Date"}
    End Function

    ''' <summary>
    ''' Treats the first record as headings. Blank headings are skipped but keep their 1-based
    ''' position. NR counts only the records after the heading row.
    ''' </summary>
    Private Sub LoadCSVColsHdr(ByRef F As String, ByRef CF As String, ByRef NR As Long, ByVal Del As String, ByVal Enc As Boolean)
        Dim xP As FileIO.TextFieldParser = Nothing
        Try
            Dim Flds() As String
            Dim I As Integer
            xP = New FileIO.TextFieldParser(F)
            SC = 0 : HSCol = -1
            xP.TextFieldType = FileIO.FieldType.Delimited
            xP.SetDelimiters(Del)
            'NOTE: We have assumed here that in the CSV File we DO have Column Headings, and that they match those
            'as used in the latest RTI Template for CSV import.
            xP.HasFieldsEnclosedInQuotes = Enc
            If Not xP.EndOfData Then
                Flds = xP.ReadFields
                For I = 0 To UBound(Flds)
                    If Flds(I) <> "" Then AddSSCol(Flds(I), I + 1)
                Next
            End If
            ' The CSV is parsed in place, so no temporary copy exists for PrintData to delete.
            CF = F
            NR = 0
            ' This loop only counts records; the fields read are discarded.
            Do Until xP.EndOfData
                NR += 1
                Flds = xP.ReadFields
            Loop
        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        Finally
            If xP IsNot Nothing Then xP.Close()
        End Try
    End Sub

    ''' <summary>
    ''' For headerless CSV the headings come from CSVHeaders, so every record in the file counts as
    ''' data in NR.
    ''' </summary>
    Private Sub LoadCSVExcColsHdr(ByRef F As String, ByRef CF As String, ByRef NR As Long, ByVal Del As String, ByVal Enc As Boolean)
        Dim xP As FileIO.TextFieldParser = Nothing
        Try
            Dim Flds() As String
            Dim I As Integer
            xP = New FileIO.TextFieldParser(F)
            SC = 0 : HSCol = -1
            Flds = CSVHeaders()
            For I = 0 To UBound(Flds)
                If Flds(I) <> "" Then AddSSCol(Flds(I), I + 1)
            Next
            xP.TextFieldType = FileIO.FieldType.Delimited
            xP.SetDelimiters(Del)
            xP.HasFieldsEnclosedInQuotes = Enc
            CF = F
            NR = 0
            Do Until xP.EndOfData
                NR += 1
                Flds = xP.ReadFields
            Loop
        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        Finally
            If xP IsNot Nothing Then xP.Close()
        End Try
    End Sub

    ''' <summary>
    ''' GetColID gives the matching DCols index, or -1 when nothing matches. A match is linked both
    ''' ways, and DCols.SrcCol stores the SCols index rather than the column number. If two headings
    ''' match one field, the later one wins in DCols.
    ''' </summary>
    Private Sub AddSSCol(ByRef N As String, ByRef Col As Integer)
        ReDim Preserve SCols(SC)
        SCols(SC) = New SpreadsheetCols
        SCols(SC).Nm = N
        SCols(SC).ColId = Col
        SCols(SC).FID = GetColID(DCols, N)
        If SCols(SC).FID > -1 Then
            DCols(SCols(SC).FID).SrcName = N
            DCols(SCols(SC).FID).SrcCol = SC
        End If
        SC += 1
    End Sub

    Public Function PrintData(ByVal File As String, ByVal prID As Integer, ByVal IsCSV As Boolean, ByVal PRN As String) As Boolean
        Dim RetVal As Boolean = False
        Dim CFile As String = ""
        ' Each run starts from a zero row count and freshly built column maps.
        RC = 0
        Dim NR As Long
        Dim Frm As New frmColHdrs
        Application.DoEvents()
        LoadFormats()
        'Load Column Headers, NOTE: Different Procedures for different data sources
        If IsCSV And CSV_IncHdrs Then
            LoadCSVColsHdr(File, CFile, NR, CSV_Delimeter, CSV_DataEnc)
        ElseIf IsCSV Then
            LoadCSVExcColsHdr(File, CFile, NR, CSV_Delimeter, CSV_DataEnc)
        Else
            LoadSSColsHdr(File, CFile, NR)
        End If
        'Do the col matching
        Dim OK As Boolean = True
        ' The dialog is skipped only when every source heading found a field. Cancelling it leaves
        ' OK false, so nothing prints and False is returned.
        If Not PerfectMatch() Then
            PopLists(Frm)
            ' Gives the dialog this importer, whose GetResData reads the user's pairings back from
            ' the list view.
            Frm.Ref = Me
            Frm.ShowDialog()
            OK = Frm.IsOK
        End If
        If OK Then
            ' The CSV saved from Excel is always comma-separated with a heading row, whereas CSV
            ' input uses the caller's delimiter and heading setting.
            Dim SepChar As String = ","
            Dim CSVHasHdrs As Boolean = True
            If IsCSV Then SepChar = CSV_Delimeter : CSVHasHdrs = CSV_IncHdrs
            LoadPayrollData(prID)
            RetVal = PrintData(CFile, RC, NR, SepChar, CSVHasHdrs, IsCSV, PRN)
        End If
        Keys = Nothing
        ' Only the workbook path created a temporary CSV, so only that file is deleted.
        If Not IsCSV Then Kill(CFile)
        Return RetVal
    End Function

    ''' <summary>
    ''' Left list: every destination field with its current source heading. Its Tag holds the DCols
    ''' index and the sub-item Tag holds the SCols index, or -1. Right list: unmatched headings,
    ''' with the SCols index stored as item data.
    ''' </summary>
    Private Sub PopLists(ByRef frm As frmColHdrs)
        Dim I As Integer
        frm.lvPairings.Items.Clear()
        For I = 0 To DC - 1
            Dim L As ListViewItem = frm.lvPairings.Items.Add(DCols(I).Nm)
            L.Text = DCols(I).Nm : L.Tag = CStr(I)
            If DCols(I).SrcCol >= 0 Then
                L.SubItems.Add(DCols(I).SrcName)
            Else
                L.SubItems.Add("")
            End If
            L.SubItems(1).Tag = CStr(DCols(I).SrcCol)
            L = Nothing
        Next
        frm.lstH.Items.Clear()
        For I = 0 To SC - 1
            If SCols(I).FID < 0 Then
                Dim IX As Object = frm.lstH.Items.Count
                frm.lstH.Items.Insert(IX, SCols(I).Nm)
                VB6.SetItemData(frm.lstH, IX, I)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Parses the CSV, skips the heading record when present, and prints each valid row either into
    ''' one combined document or as separate forms. It returns True once the template loads, even if
    ''' no row qualifies.
    ''' </summary>
    Private Function PrintData(ByRef N As String, ByRef RC As Integer, ByVal NR As Long, ByVal Del As String, ByVal IncHdrs As Boolean, CSV As Boolean, ByVal PayrollName As String) As Boolean
        On Error GoTo ErrHand
        Dim Rw() As String
        Dim tCnt As Integer = NR
        PrintData = False
        Dim P As New FileIO.TextFieldParser(N)
        If CSV Then P.HasFieldsEnclosedInQuotes = CSV_DataEnc
        P.TextFieldType = FileIO.FieldType.Delimited
        P.SetDelimiters(Del)
        If IncHdrs Then
            If Not P.EndOfData Then
                Rw = P.ReadFields
            End If
        End If
        ' For workbook input NR included the heading row, so 11 used rows give tCnt 10. The count
        ' is taken before row validation, so it can exceed the forms actually printed.
        If Not CSV Then
            tCnt -= 1
        End If
        RC = 0
        Dim PObj As New TemplatePrinter
        Dim P45 As New TemplatePrinter
        P45.CurrentTaxYearStartDate = RTI.CurrentTaxYearStartDate
        P45.AppDataPathString = Properties.AppDataPath
        ' The pre-printed setting picks the overlay template; otherwise the full form layout is
        ' used.
        Dim pt As String = IIf(Properties.PrePrintedP45, "P45", "P45FULL")
        ' If the printer or template cannot be prepared, the function returns False without
        ' raising an error.
        If P45.PrepPrinter(Properties.PRINTPAYSLIPSASSINLGEDOCUMENT, tCnt, True) Then
            If P45.LoadTemplate(pt, Properties.XOffSet("P45"), Properties.YOffSet("P45")) Then
                Dim NoDocs As Long = 0
                ' The combined-document path is used only for more than one expected row. Ix
                ' numbers only the rows that pass ValidRow, so skipped rows leave no gaps.
                If P45.SingleDoc And tCnt > 1 Then
                    'Get SingleDoc Details
                    P45.SingleDocPrintP45Init(tCnt, PayrollName)
                    Dim Ix As Integer = 0
                    Do Until P.EndOfData
                        Rw = P.ReadFields()
                        If ValidRow(Rw) Then
                            PrintP45singleDoc(P45, GetRow(Rw, CSV), Ix)
                            NoDocs += 1 : Ix += 1
                        End If
                    Loop
                    P45.SingleDocPrintP45End()
                Else
                    Do Until P.EndOfData
                        Rw = P.ReadFields
                        If ValidRow(Rw) Then PrintP45(P45, GetRow(Rw, CSV)) : NoDocs += 1
                    Loop
                End If
                PrintData = True
                ' Reports the number of forms actually printed together with the employer
                ' references.
                SubStats.SubmitStatistics("P45", NoDocs, RefNo, OfficeNo, "")
            End If
            P45.ResetProg()
        End If
        P.Close()
        P = Nothing
        Exit Function
' Releases the printer progress and parser, then re-raises the original error details to the
' caller.
ErrHand:
        If P45 IsNot Nothing Then P45.ResetProg()
        If P IsNot Nothing Then P.Close() : P = Nothing
        Err.Raise(Err.Number, Err.Source, Err.Description, Err.HelpFile, Err.HelpContext)
        Return False
    End Function

    ''' <summary>
    ''' Arguments are positional and must stay in the order TemplatePrinter.PrintP45 expects;
    ''' employer office, reference and address come from LoadPayrollData.
    ''' </summary>
    Private Sub PrintP45(ByVal PObj As TemplatePrinter, ByVal R As P45Row)
        PObj.PrintP45(OfficeNo, RefNo, R.PayID, R.NINO, R.Title, R.Surname, R.Forename,
                      R.Initial, SToB(R.PTNI), R.LeavingDay, R.LeavingMonth, R.LeavingYear,
                      R.IsStdLoanDeds, R.TaxCode, R.IsW1M1, R.WeekNo, R.MonthNo,
                      R.P11TotalPayToDate, R.P11TaxToDate, R.TotalPayInThisEmployment, R.TotalTaxInThisEmployment,
                      R.PayrrollDetails, R.IsMale, R.IsFeMale, R.BirthDay, R.BirthMonth, R.BirthYear, R.Address,
                      R.Postcode, EmpAddress, EmpPCode, R.P45Day, R.P45Month, R.P45Year, "")
    End Sub

    ''' <summary>
    ''' Same argument list as PrintP45, plus di, the row's position in the combined document.
    ''' </summary>
    Private Sub PrintP45singleDoc(ByVal PObj As TemplatePrinter, ByVal R As P45Row, ByVal di As Long)
        PObj.SingleDocPrintP45(di, OfficeNo, RefNo, R.PayID, R.NINO, R.Title, R.Surname, R.Forename,
                      R.Initial, SToB(R.PTNI), R.LeavingDay, R.LeavingMonth, R.LeavingYear,
                      R.IsStdLoanDeds, R.TaxCode, R.IsW1M1, R.WeekNo, R.MonthNo,
                      R.P11TotalPayToDate, R.P11TaxToDate, R.TotalPayInThisEmployment, R.TotalTaxInThisEmployment,
                      R.PayrrollDetails, R.IsMale, R.IsFeMale, R.BirthDay, R.BirthMonth, R.BirthYear, R.Address,
                      R.Postcode, EmpAddress, EmpPCode, R.P45Day, R.P45Month, R.P45Year, "")
    End Sub

    ''' <summary>
    ''' Fields are read by the space-free keys registered in LoadFormats. Initial, PTNI and
    ''' PayrollDept have no source column and are always blank.
    ''' </summary>
    Private Function GetRow(ByVal Flds() As String, ByVal CSV As Boolean) As P45Row
        Dim R As New P45Row
        R.NINO = GetCellDataN(Flds, "NINO")
        R.Title = GetCellData(Flds, "Title")
        R.Forename = GetCellData(Flds, "Forename")
        R.Surname = GetCellData(Flds, "Surname")
        R.Address1 = GetCellData(Flds, "Address1")
        R.Address2 = GetCellData(Flds, "Address2")
        R.Address3 = GetCellData(Flds, "Address3")
        R.Address4 = GetCellData(Flds, "Address4")
        R.Postcode = GetCellData(Flds, "Postcode")
        R.Birthdate = GetCellDataDt(Flds, "Birthdate", CSV)
        R.Gender = GetCellData(Flds, "Gender")
        R.PayID = GetCellData(Flds, "PayID")
        R.TaxCode = GetCellData(Flds, "TaxCode")
        R.Week1Month1 = GetCellData(Flds, "Week1Month1")
        R.WeekNo = GetCellData(Flds, "WeekNo")
        R.MonthNo = GetCellData(Flds, "MonthNo")
        R.P11TotalPayToDate = GetCellData(Flds, "P11TotalPayToDate")
        R.P11TaxToDate = GetCellData(Flds, "P11TaxToDate")
        R.TotalPayInThisEmployment = GetCellData(Flds, "TotalPayInThisEmployment")
        R.TotalTaxInThisEmployment = GetCellData(Flds, "TotalTaxInThisEmployment")
        R.HasStudentLoan = GetCellData(Flds, "HasStudentLoan")
        R.LeavingDate = GetCellDataDt(Flds, "LeavingDate", CSV)
        R.P45Date = GetCellDataDt(Flds, "P45Date", CSV)
        ' A missing P45 date defaults to today's date, formatted by FormatXD.
        If R.P45Date = "" Then R.P45Date = VELROLIXDataClasses.GlobalProcs.FormatXD(Now)
        R.PTNI = ""
        R.Initial = ""
        R.PayrollDept = ""
        Return R
    End Function

    ''' <summary>
    ''' Follows Keys to the field, then through SrcCol and ColId to the row position. For example,
    ''' SrcCol 3 with ColId 5 reads Flds(4). An unmatched field, or a row too short, gives "". Only
    ''' CSV input is reformatted with CSV_DateForm.
    ''' </summary>
    Private Function GetCellDataDt(ByVal Flds() As String, ByVal N As String, ByVal CSV As Boolean) As String
        Dim tFld As String = ""
        Dim Id As Long = CLng(Keys(UCase(N)))
        Dim FF As ColMatching.Frmts = DCols(Id)
        If FF.SrcCol >= 0 Then
            Dim I As Integer = SCols(FF.SrcCol).ColId - 1
            If I < Flds.Length Then
                tFld = Flds(I)
            End If
            If CSV Then
                tFld = misc.GenDateString(tFld, CSV_DateForm)
            End If
        End If
        ' Whitespace-only text becomes "", but non-blank values keep their own spaces.
        If Trim(tFld) = "" Then tFld = ""
        Return tFld
    End Function

    ''' <summary>
    ''' Same lookup as GetCellDataDt without date conversion. A name missing from Keys makes the
    ''' Collection lookup raise an error.
    ''' </summary>
    Private Function GetCellData(ByVal Flds() As String, ByVal N As String) As String
        Dim tFld As String = ""
        Dim Id As Long = CLng(Keys(UCase(N)))
        Dim FF As ColMatching.Frmts = DCols(Id)
        If FF.SrcCol >= 0 Then
            Dim I As Integer = SCols(FF.SrcCol).ColId - 1
            If I < Flds.Length Then
                tFld = Flds(I)
            End If
        End If
        If Trim(tFld) = "" Then tFld = ""
        Return tFld
    End Function

    ''' <summary>
    ''' The NI number is upper-cased and passed to RTI.PadString with length 9, so an unmatched
    ''' column still yields a padded value rather than "".
    ''' </summary>
    Private Function GetCellDataN(ByVal Flds() As String, ByVal N As String) As String
        Dim tFld As String = ""
        Dim Id As Long = CLng(Keys(UCase(N)))
        Dim FF As ColMatching.Frmts = DCols(Id)
        If FF.SrcCol >= 0 Then
            Dim I As Integer = SCols(FF.SrcCol).ColId - 1
            If I < Flds.Length Then
                tFld = UCase(Flds(I))
            End If
        End If
        Return RTI.PadString(tFld, 9, " ")
    End Function

    ''' <summary>
    ''' Grows the array by one slot per call; EC is both the next free index and the count.
    ''' </summary>
    Private Sub AddExc(ByRef E() As Exceptions, ByRef EC As Integer, ByRef R As String, ByRef M As String)
        ReDim Preserve E(EC)
        E(EC).R = R : E(EC).Msg = M
        EC += 1
    End Sub

    ''' <summary>
    ''' Clears every existing pairing, then rebuilds DCols from the dialog list. The item Tag gives
    ''' the DCols index and the sub-item Tag the SCols index. A blank sub-item leaves the field
    ''' unmatched at -1.
    ''' </summary>
    Public Overrides Sub GetResData(ByRef lv As ListView)
        Dim I As Integer
        Dim Col As Integer
        Dim Src As Integer
        For I = 0 To SC - 1
            SCols(I).FID = -1
        Next
        For I = 0 To DC - 1
            DCols(I).SrcCol = -1
            DCols(I).SrcName = ""
        Next
        For I = 0 To lv.Items.Count - 1
            Col = Val(lv.Items(I).Tag)
            Src = -1
            If lv.Items(I).SubItems.Count > 0 AndAlso lv.Items(I).SubItems(1).Text <> "" Then Src = Val(lv.Items(I).SubItems(1).Tag)
            DCols(Col).SrcName = lv.Items(I).SubItems(1).Text
            DCols(Col).SrcCol = Src
        Next
    End Sub

    ''' <summary>
    ''' Only unmatched source headings count. Destination fields lacking a source do not force the
    ''' dialog, and with no headings at all this returns True.
    ''' </summary>
    Private Function PerfectMatch() As Boolean
        Dim I As Integer
        Dim RV As Boolean = True
        For I = 0 To SC - 1
            If SCols(I).FID = -1 Then
                RV = False : Exit For
            End If
        Next
        Return RV
    End Function

    ''' <summary>
    ''' A row qualifies when at least one field is non-empty. If an include-flag column exists, its
    ''' cell must also read as true to SToB, and a row too short to reach it is tested as "".
    ''' </summary>
    Private Function ValidRow(ByVal Fld() As String) As Boolean
        Dim I As Integer
        Dim RV As Boolean = False
        If Not Fld Is Nothing Then
            For I = 0 To UBound(Fld)
                If Fld(I) <> "" Then RV = True : Exit For
            Next
        End If
        If RV AndAlso HSCol > -1 Then
            Dim tV As String = ""
            If HSCol <= UBound(Fld) Then
                tV = Fld(HSCol)
            End If
            RV = SToB(tV)
        End If
        Return RV
    End Function

    ''' <summary>
    ''' The employer name comes first and each non-blank address line follows on its own CRLF line;
    ''' the postcode stays separate for its own box on the form.
    ''' </summary>
    Private Sub LoadPayrollData(ByVal id As Integer)
        PayrollsData.LoadPRDataForFormPrint(id, OfficeNo, RefNo, EmpName, EmpAdd1, EmpAdd2, EmpAdd3, EmpAdd4, EmpPCode)
        EmpAddress = AddString(EmpName, EmpAdd1)
        EmpAddress = AddString(EmpAddress, EmpAdd2)
        EmpAddress = AddString(EmpAddress, EmpAdd3)
        EmpAddress = AddString(EmpAddress, EmpAdd4)
    End Sub

    ''' <summary>
    ''' Adds CRLF only when both parts are non-empty: ("A","B") gives "A" CRLF "B", and ("A","")
    ''' gives "A".
    ''' </summary>
    Private Shared Function AddString(ByVal S1 As String, ByVal S2 As String) As String
        Return S1 & IIf(S1 <> "" And S2 <> "", vbCrLf, "") & S2
    End Function

    ''' <summary>
    ''' Same joining rule with a caller-chosen separator in place of CRLF.
    ''' </summary>
    Private Shared Function AddString(ByVal S1 As String, ByVal S2 As String, ByVal Sep As String) As String
        Return S1 & IIf(S1 <> "" And S2 <> "", Sep, "") & S2
    End Function


End Class
