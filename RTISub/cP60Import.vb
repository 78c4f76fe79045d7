Imports VELROLIXBase.ColMatching
Imports Excel = Microsoft.Office.Interop.Excel
Imports HSDRTIPrinting
Imports VELROLIXBase
Imports Microsoft.VisualBasic.Compatibility

''' <summary>
''' Prints P60s from a P60 sheet or CSV as cP45Import prints P45s: the columns are paired with the
''' P60 fields, each row is printed on the P60 template of the tax year ending in UseTaxYearEnd,
''' and rows without a National Insurance number are left out and listed.
''' </summary>
Public Class cP60Import
    Inherits _IImport

    ''' <summary>
    ''' Number of entries LoadFormats has put in DCols. PopLists walks DCols from 0 to DC - 1.
    ''' </summary>
    Private DC As Integer
    ''' <summary>
    ''' Source columns in the order they were found. AddSSCol grows the array one slot at a time,
    ''' and SC counts the filled slots.
    ''' </summary>
    Private SCols() As SpreadsheetCols
    Private SC As Integer
    ''' <summary>
    ''' Maps each upper-cased field name to its index in DCols. It is rebuilt by LoadFormats and set
    ''' to Nothing at the end of PrintData, so GetCellData only works while PrintData runs.
    ''' </summary>
    Private Keys As Collection
    ''' <summary>
    ''' Count of P60s printed in the current run. It is reset by PrintData, passed as the index to
    ''' SingleDocPrintP60 before being incremented, and reported to SubmitStatistics.
    ''' </summary>
    Public RC As Long
    Private OfficeNo As String
    Private RefNo As String
    Private EmpAddress As String
    Private EmpPCode As String

    ''' <summary>
    ''' Zero-based field index of the include column, or -1 when there is none. ValidRow reads the
    ''' row's flag from this index.
    ''' </summary>
    Public HSCol As Integer = -1
    Public CSV_Delimeter As String
    Public CSV_IncHdrs As Boolean
    Public CSV_DateForm As String
    Public CSV_DataEnc As Boolean = True
    Public Sheet As Integer
    ''' <summary>
    ''' The year in which the tax year ends. PrintRows derives the start date from it: 2025 gives 6
    ''' April 2024.
    ''' </summary>
    Public UseTaxYearEnd As Integer

    ''' <summary>
    ''' Field keys in the order used for a headerless CSV. Values reads each key once per row.
    ''' </summary>
    Private Shared ReadOnly Flds() As String = {"NINO", "Surname", "Forename", "PayID", "TaxCode", "PrevPay", "PrevTax",
        "ThisPay", "ThisTax", "NILetter", "LEL", "LELtoPT", "PTtoUEL", "EeNIC", "SMP", "SPP", "SAP", "ShPP", "SPBP",
        "StudentLoan", "PGLoan"}

    ''' <summary>
    ''' Resets DC and Keys on every call, so repeated PrintData calls never keep earlier pairings.
    ''' </summary>
    Private Sub LoadFormats()
        DC = 0 : Keys = New Collection
        AddFrmt(DCols, DC, Keys, "NINO", "NINO")
        AddFrmt(DCols, DC, Keys, "Surname", "Surname")
        AddFrmt(DCols, DC, Keys, "Forename", "Forename", "Forename 1", "Forenames")
        AddFrmt(DCols, DC, Keys, "PayID", "PayID")
        AddFrmt(DCols, DC, Keys, "TaxCode", "Tax Code", "Final Tax Code")
        AddCFrmt(DCols, DC, Keys, "PrevPay", "Pay In Previous Employment")
        AddCFrmt(DCols, DC, Keys, "PrevTax", "Tax In Previous Employment")
        AddCFrmt(DCols, DC, Keys, "ThisPay", "Pay In This Employment", "Taxable pay to date")
        AddCFrmt(DCols, DC, Keys, "ThisTax", "Tax In This Employment", "Tax to date")
        AddFrmt(DCols, DC, Keys, "NILetter", "NI Letter")
        AddCFrmt(DCols, DC, Keys, "LEL", "Earnings At LEL")
        AddCFrmt(DCols, DC, Keys, "LELtoPT", "Earnings Above LEL To PT")
        AddCFrmt(DCols, DC, Keys, "PTtoUEL", "Earnings Above PT To UEL")
        AddCFrmt(DCols, DC, Keys, "EeNIC", "Employee NICs")
        AddCFrmt(DCols, DC, Keys, "SMP", "SMP")
        AddCFrmt(DCols, DC, Keys, "SPP", "SPP")
        AddCFrmt(DCols, DC, Keys, "SAP", "SAP")
        AddCFrmt(DCols, DC, Keys, "ShPP", "ShPP")
        AddCFrmt(DCols, DC, Keys, "SPBP", "SPBP")
        AddCFrmt(DCols, DC, Keys, "StudentLoan", "Student Loan Deductions")
        AddCFrmt(DCols, DC, Keys, "PGLoan", "Postgraduate Loan Deductions")
    End Sub

    ''' <summary>
    ''' Opens the workbook read-only and registers the row-1 headers as source columns. It then
    ''' saves the chosen sheet as a comma-separated file at CSVFileName so PrintRows can parse it
    ''' like a CSV. NR includes the header row.
    ''' </summary>
    Private Sub LoadSSColsHdr(ByRef F As String, ByRef CF As String, ByRef NR As Long)
        Dim XL As Excel.Application = Nothing
        Dim WBk As Excel.Workbook = Nothing
        Try
            XL = New Excel.Application
            WBk = XL.Workbooks.Open(F, , True)
            Dim WSheet As Excel.Worksheet = WBk.Worksheets(Sheet)
            SC = 0 : HSCol = -1
            For I As Integer = 1 To WSheet.UsedRange.Columns.Count
                Dim cH As String = WSheet.Cells(1, I).text
                If cH = "" Then Continue For
                ' Only the first header that matches UCheckIncludeCol (compared upper-cased with
                ' spaces removed) becomes HSCol. I - 1 turns the 1-based Excel column into a
                ' parsed-field index. Later matches are added as ordinary columns.
                If HSCol < 0 AndAlso Replace(UCase(cH), " ", "") = UCheckIncludeCol Then HSCol = I - 1 Else AddSSCol(cH, I)
            Next
            NR = WSheet.UsedRange.Rows.Count
            CF = CSVFileName
            WSheet.Activate()
            CType(WSheet, Excel._Worksheet).SaveAs(CF, Excel.XlFileFormat.xlCSV)
            WBk.Close(False)
            XL.Quit()
        Catch ex As Exception
            ' Closes whatever was opened before rethrowing with the same message, so Excel is not
            ' left running after a failure.
            If WBk IsNot Nothing Then WBk.Close(False)
            If XL IsNot Nothing Then XL.Quit()
            Throw New Exception(ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' The CSV's columns: its header row, or without one the fields in the order of Flds.
    ''' </summary>
    Private Sub LoadCSVColsHdr(ByRef F As String, ByRef CF As String, ByRef NR As Long, ByVal Del As String, ByVal Enc As Boolean, ByVal Hdrs As Boolean)
        Dim xP As New FileIO.TextFieldParser(F)
        SC = 0 : HSCol = -1
        xP.TextFieldType = FileIO.FieldType.Delimited
        xP.SetDelimiters(Del)
        xP.HasFieldsEnclosedInQuotes = Enc
        Dim H() As String = Nothing
        If Not Hdrs Then
            ' Without a header row the names come from Flds through Keys, so CSV column I + 1
            ' pairs with Flds(I).
            H = Array.ConvertAll(Flds, Function(N) DCols(CLng(Keys(UCase(N)))).Nm)
        ElseIf Not xP.EndOfData Then
            H = xP.ReadFields
        End If
        If H IsNot Nothing Then
            For I As Integer = 0 To UBound(H)
                ' Blank headers are skipped, but I + 1 is still used, so ColId stays equal to the
                ' column's position in each record.
                If H(I) <> "" Then AddSSCol(H(I), I + 1)
            Next
        End If
        ' The CSV is parsed in place. NR counts only the records after any header, so PrintRows
        ' uses it unchanged.
        CF = F
        NR = 0
        Do Until xP.EndOfData
            NR += 1
            xP.ReadFields()
        Loop
        xP.Close()
    End Sub

    ''' <summary>
    ''' SrcCol is set to the slot in SCols, not the column number. GetCellData then goes through
    ''' SCols(SrcCol).ColId to find the field.
    ''' </summary>
    Private Sub AddSSCol(ByVal N As String, ByVal Col As Integer)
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
        Dim NR As Long
        RC = 0
        LoadFormats()
        If IsCSV Then
            LoadCSVColsHdr(File, CFile, NR, CSV_Delimeter, CSV_DataEnc, CSV_IncHdrs)
        Else
            LoadSSColsHdr(File, CFile, NR)
        End If
        Dim OK As Boolean = True
        ' Any unmatched source column opens the pairing dialog. If the dialog is not confirmed,
        ' nothing is printed.
        If Array.Exists(SCols, Function(S) S.FID = -1) Then
            Dim Frm As New frmColHdrs
            PopLists(Frm)
            Frm.Ref = Me
            Frm.ShowDialog()
            OK = Frm.IsOK
        End If
        If OK Then
            Dim EA() As String = {"", "", "", ""}
            ' EmpAddress is filled by LoadPRDataForFormPrint, and the four extra lines are then
            ' appended with line breaks, skipping blanks. For example, "Unit 2" with {"High St",
            ' "", "Town", ""} becomes "Unit 2", "High St", "Town" on three lines.
            PayrollsData.LoadPRDataForFormPrint(prID, OfficeNo, RefNo, EmpAddress, EA(0), EA(1), EA(2), EA(3), EmpPCode)
            For Each A As String In EA
                If A <> "" Then EmpAddress &= IIf(EmpAddress = "", "", vbCrLf) & A
            Next
            ' The CSV saved from a spreadsheet always has a header row and a comma delimiter.
            RetVal = PrintRows(CFile, NR, IIf(IsCSV, CSV_Delimeter, ","), Not IsCSV OrElse CSV_IncHdrs, IsCSV, PRN)
        End If
        Keys = Nothing
        ' Only the temporary CSV made from a spreadsheet is deleted. A user's CSV is left in
        ' place.
        If Not IsCSV Then Kill(CFile)
        Return RetVal
    End Function

    ''' <summary>
    ''' Each pairing item's Tag holds its DCols index, and its sub-item Tag holds its SrcCol.
    ''' Unpaired source columns go to lstH with their SCols index as item data.
    ''' </summary>
    Private Sub PopLists(ByRef frm As frmColHdrs)
        frm.lvPairings.Items.Clear()
        For I As Integer = 0 To DC - 1
            Dim L As ListViewItem = frm.lvPairings.Items.Add(DCols(I).Nm)
            L.Tag = CStr(I)
            L.SubItems.Add(IIf(DCols(I).SrcCol >= 0, DCols(I).SrcName, ""))
            L.SubItems(1).Tag = CStr(DCols(I).SrcCol)
        Next
        frm.lstH.Items.Clear()
        For I As Integer = 0 To SC - 1
            If SCols(I).FID < 0 Then
                Dim IX As Integer = frm.lstH.Items.Count
                frm.lstH.Items.Insert(IX, SCols(I).Nm)
                VB6.SetItemData(frm.lstH, IX, I)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds the pairings from the list view. A blank source name sets SrcCol to -1, otherwise
    ''' SrcCol comes from the sub-item Tag. FID is cleared for every source column.
    ''' </summary>
    Public Overrides Sub GetResData(ByRef lv As ListView)
        For I As Integer = 0 To SC - 1
            SCols(I).FID = -1
        Next
        For I As Integer = 0 To lv.Items.Count - 1
            Dim Col As Integer = Val(lv.Items(I).Tag)
            DCols(Col).SrcName = lv.Items(I).SubItems(1).Text
            DCols(Col).SrcCol = IIf(DCols(Col).SrcName <> "", Val(lv.Items(I).SubItems(1).Tag), -1)
        Next
    End Sub

    ''' <summary>
    ''' Prints every included row with a NINO (one document, or one each, as the printing options
    ''' say); the rows left out are listed once printing ends.
    ''' </summary>
    Private Function PrintRows(ByVal N As String, ByVal NR As Long, ByVal Del As String, ByVal IncHdrs As Boolean, ByVal CSV As Boolean, ByVal PayrollName As String) As Boolean
        Dim E() As Exceptions = Nothing, EC As Integer = 0
        ' The spreadsheet NR counts the header row, so one is taken off. The CSV NR already
        ' excludes it.
        Dim tCnt As Integer = IIf(CSV, NR, NR - 1)
        Dim P As New FileIO.TextFieldParser(N)
        If CSV Then P.HasFieldsEnclosedInQuotes = CSV_DataEnc
        P.TextFieldType = FileIO.FieldType.Delimited
        P.SetDelimiters(Del)
        If IncHdrs AndAlso Not P.EndOfData Then P.ReadFields()
        Dim P60 As New TemplatePrinter
        P60.CurrentTaxYearStartDate = New Date(UseTaxYearEnd - 1, 4, 6)
        P60.AppDataPathString = Properties.AppDataPath
        Try
            ' Both early returns still run the Finally, so the parser is closed and progress is
            ' reset.
            If Not P60.PrepPrinter(Properties.P60sAsSingleDoc, tCnt, True) Then Return False
            If Not P60.LoadTemplate(IIf(Properties.FullP60Print, "P60FULL", "P60"), Properties.XOffSet("P60"), Properties.YOffSet("P60")) Then Return False
            ' Single-document printing is used only for more than one row. A lone P60 goes through
            ' PrintP60.
            Dim AsOne As Boolean = P60.SingleDoc And tCnt > 1
            If AsOne Then P60.SingleDocPrintP60Init(tCnt, PayrollName)
            ' Row starts past the header, so reported numbers match the sheet's row numbers: the
            ' first data row is 2 when there are headers.
            Dim Row As Integer = IIf(IncHdrs, 1, 0)
            Do Until P.EndOfData
                Dim Rw() As String = P.ReadFields
                Row += 1
                ' Blank rows and rows not flagged for inclusion are skipped without an exception
                ' entry.
                If Not ValidRow(Rw) Then Continue Do
                Dim V As List(Of Object) = Values(Rw)
                ' V(3) is the NINO padded to 9 characters, so it is trimmed before the test. V(5)
                ' and V(4) give forename then surname.
                If Trim(V(3)) = "" Then
                    AddExc(E, EC, CStr(Row), "No National Insurance number for " & Trim(V(5) & " " & V(4)) & ": the P60 was not printed")
                    Continue Do
                End If
                If AsOne Then P60.SingleDocPrintP60(RC, V.ToArray()) Else P60.PrintP60(V.ToArray())
                RC += 1
            Loop
            If AsOne Then P60.SingleDocPrintP60End()
            ' Statistics are submitted only when the loop ends normally.
            SubStats.SubmitStatistics("P60", RC, RefNo, OfficeNo, "")
        Finally
            P60.ResetProg()
            P.Close()
        End Try
        ' Skipped rows are listed once, after the printer has finished.
        If EC > 0 Then
            Dim FE As New frmExc With {.Text = "   P60 Exceptions"}
            For I As Integer = 0 To EC - 1
                FE.lvExcs.Items.Add(E(I).R).SubItems.Add(E(I).Msg)
            Next
            FE.ShowDialog()
        End If
        Return True
    End Function

    ''' <summary>The values TemplatePrinter.PrintP60 takes, in its order.</summary>
    Private Function Values(ByVal Rw() As String) As List(Of Object)
        ' Every field is read into F first, so a field with no source column gives "".
        Dim F As New Dictionary(Of String, String)
        For Each K As String In Flds
            F(K) = GetCellData(Rw, K)
        Next
        ' The totals add previous and current employment. For example, "£1,200.50" and "300" give
        ' 1500.50, formatted as "1500.50".
        Dim Pay As Decimal = Amount(F("PrevPay")) + Amount(F("ThisPay"))
        Dim Tax As Decimal = Amount(F("PrevTax")) + Amount(F("ThisTax"))
        Return New List(Of Object) From {OfficeNo, RefNo, F("PayID"), RTI.PadString(UCase(F("NINO")), 9, " "), F("Surname"), F("Forename"),
            F("PrevPay"), F("PrevTax"), F("ThisPay"), F("ThisTax"), Format(Pay, "0.00"), Format(Tax, "0.00"), F("TaxCode"),
            F("NILetter"), F("LEL"), F("LELtoPT"), F("PTtoUEL"), F("EeNIC"), F("SMP"), F("SPP"), F("SAP"), F("ShPP"), F("SPBP"),
            F("StudentLoan"), F("PGLoan"), EmpAddress, EmpPCode}
    End Function

    ''' <summary>
    ''' The £ sign is removed, then the text is parsed with any number style in the current culture.
    ''' Text that cannot be parsed counts as 0.
    ''' </summary>
    Private Shared Function Amount(ByVal S As String) As Decimal
        Dim D As Decimal = 0
        Decimal.TryParse(Replace(S, "£", ""), Globalization.NumberStyles.Any, Nothing, D)
        Return D
    End Function

    ''' <summary>
    ''' The Flds parameter here holds the row's values, not the shared key list. ColId is 1-based,
    ''' and a row too short for the column gives "".
    ''' </summary>
    Private Function GetCellData(ByVal Flds() As String, ByVal N As String) As String
        Dim tFld As String = ""
        Dim FF As ColMatching.Frmts = DCols(CLng(Keys(UCase(N))))
        If FF.SrcCol >= 0 Then
            Dim I As Integer = SCols(FF.SrcCol).ColId - 1
            If I < Flds.Length Then tFld = Trim(Flds(I))
        End If
        Return tFld
    End Function

    ''' <summary>
    ''' A row needs at least one non-empty field. When an include column exists, its cell, or "" if
    ''' the row is too short, is converted by RTI.SToB.
    ''' </summary>
    Private Function ValidRow(ByVal Fld() As String) As Boolean
        Dim RV As Boolean = Fld IsNot Nothing AndAlso Array.Exists(Fld, Function(S) S <> "")
        If RV AndAlso HSCol > -1 Then RV = RTI.SToB(IIf(HSCol <= UBound(Fld), Fld(HSCol), ""))
        Return RV
    End Function

End Class
