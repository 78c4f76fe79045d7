' Builds the import column map and loads Earlier Year Update records from delimited files, Excel
' workbooks, XML files or a wizard data object. The three header loaders share one order: reset SC
' and HSCol, register each source column through AddSSCol, then count rows and size the progress
' bar. AddSSCol keeps SCols and DCols linked in both directions, so DCols entries point back to
' their source columns. CSVHeaders supplies a fixed, year-specific column order for files without
' a header row, so UseTaxYearEnd must be set before that path runs. ProcessXML2013 and
' ProcesssWizard both fill rows, run Validation2013, and replace Rows only when no exceptions were
' collected.
Imports System.Math
Imports System.Runtime.InteropServices
Imports System.Data.Odbc
Imports System.Collections.ObjectModel
Imports System.Xml
Imports Microsoft.Office.Interop
Imports VELROLIXBase
Imports ElriLor.cEYUDataClasses
Imports AlveNia
Imports VELROLIXXmlViewer.frmXMLViewer
Imports System.Xml.XPath
Partial Public Class cEYUImport
    Inherits _IImport


    ''' <summary>
    ''' Reads the first record of a delimited file as the header row and maps each named column. It
    ''' then counts the remaining records into NR and returns the file path itself in CF, because
    ''' the source is already CSV text.
    ''' </summary>
    Private Sub LoadCSVColsHdr(ByRef F As String, ByRef CF As String, ByRef NR As Long,
                                      ByVal Del As String, ByVal Enc As Boolean)
        Dim I As Integer
        Try
            ' The Using block disposes the parser, which closes the file even when reading throws.
            Using parser As New FileIO.TextFieldParser(F)
            Dim s() As String

            'Set flags at first off we havent found anything
            SC = 0
            ' This loader never looks for the include-check column, so HSCol stays -1 for
            ' delimited files; resetting SC makes the next AddSSCol start again at SCols index 0.
            HSCol = -1

            parser.TextFieldType = FileIO.FieldType.Delimited
            parser.SetDelimiters(Del)
            ' With Enc True, a quoted field may contain the delimiter without being split.
            parser.HasFieldsEnclosedInQuotes = Enc

            ' Only the first record is treated as headers; an empty file registers no columns and
            ' leaves NR at 0.
            If Not parser.EndOfData Then
                s = parser.ReadFields
                For I = 0 To UBound(s)
                    ' Blank header cells are skipped, but I + 1 is still passed, so ColId keeps
                    ' the physical position: headers "NINO", "", "Tax" give ColIds 1 and 3.
                    If s(I) <> "" Then
                        AddSSCol(s(I), I + 1)
                    End If
                Next
            End If


            CF = F

            ' The header record has already been consumed, so NR counts data records only: a
            ' header plus 10 records gives NR = 10.
            NR = 0
            Do While Not parser.EndOfData
                NR = NR + 1
                s = parser.ReadFields()
            Loop

            ' For NR = 10 the progress maximum grows by 19; with no data records the value passed
            ' is -1.
            IncPBMax(NR * 2 - 1)
            End Using

        Catch ex As Exception
            ' The new exception keeps the original message, and the original exception with its
            ' stack trace becomes the InnerException.
            Throw New Exception(ex.Message, ex)
        End Try
    End Sub

    Private Function CSVHeaders() As String()
        Select Case UseTaxYearEnd
            ' This list is the 2019 layout plus "Postgraduate Loan" after "Student Loan" and "Has
            ' Postgraduate Loan" after "Has Student Loan".
            Case Is >= 2020
                Return New String() {"NINO", "Title", "Forename 1", "Forename 2", "Initials", "Surname", "Address 1", "Address 2",
                                     "Address 3", "Address 4", "Postcode", "Country", "Birthdate", "Gender", "PayID", "Tax Code",
                                     "Week1/Month1", "Tax Regime", "Taxable Pay", "Tax", "Benefits Taxed Via Payroll",
                                     "Employee Pen Cont Paid", "Employee Pen Cont Not Paid", "Payment To A Non Individual",
                                     "Student Loan", "Postgraduate Loan", "Disguised Remuneration Income",
                                     "SMP", "SPP", "SAP", "ShPP", "Start Date", "Start Dec",
                                     "Has Student Loan", "Has Postgraduate Loan",
                                     "Seconded (183 days or more)", "Seconded (less than 183 days)", "Seconded (In Out)",
                                     "EEA Citizen", "EPM6", "Occ Pen Bereaved", "Occ Pen Amount",
                                     "Passport Number", "Leaving Date",
                                     "Partners NINO", "Partners Forename 1", "Partners Forename 2", "Partners Initials", "Partners Surname",
                                     "NILetter 1", "Gross Earnings For NICs 1", "LEL 1", "LEL to PT 1", "PT to UEL 1",
                                     "Employer NIC 1", "Employee NIC 1", "NIC Refund 1",
                                     "NILetter 2", "Gross Earnings For NICs 2", "LEL 2", "LEL to PT 2", "PT to UEL 2",
                                     "Employer NIC 2", "Employee NIC 2", "NIC Refund 2",
                                     "NILetter 3", "Gross Earnings For NICs 3", "LEL 3", "LEL to PT 3", "PT to UEL 3",
                                     "Employer NIC 3", "Employee NIC 3", "NIC Refund 3",
                                     "NILetter 4", "Gross Earnings For NICs 4", "LEL 4 ", "LEL to PT 4", "PT to UEL 4",
                                     "Employer NIC 4", "Employee NIC 4", "NIC Refund 4",
                                     "Trivial Commutation Payment 1", "Trivial Commutation Payment Type 1",
                                     "Trivial Commutation Payment 2", "Trivial Commutation Payment Type 2",
                                     "Trivial Commutation Payment 3", "Trivial Commutation Payment Type 3",
                                     "Flexibly accessing pension rights",
                                     "Flexible drawdown taxable payment", "Flexible drawdown non-taxable payment",
                                     "Pension Death Benefit", "Serious ill health lump sum"}
            ' This list is the 2018 layout with "Disguised Remuneration Income" inserted after
            ' "Student Loan".
            Case 2019
                Return New String() {"NINO", "Title", "Forename 1", "Forename 2", "Initials", "Surname", "Address 1", "Address 2",
                                     "Address 3", "Address 4", "Postcode", "Country", "Birthdate", "Gender", "PayID", "Tax Code",
                                     "Week1/Month1", "Tax Regime", "Taxable Pay", "Tax", "Benefits Taxed Via Payroll",
                                     "Employee Pen Cont Paid", "Employee Pen Cont Not Paid", "Payment To A Non Individual",
                                     "Student Loan", "Disguised Remuneration Income",
                                     "SMP", "SPP", "SAP", "ShPP", "Start Date", "Start Dec",
                                     "Has Student Loan", "Seconded (183 days or more)", "Seconded (less than 183 days)", "Seconded (In Out)",
                                     "EEA Citizen", "EPM6", "Occ Pen Bereaved", "Occ Pen Amount",
                                     "Passport Number", "Leaving Date",
                                     "Partners NINO", "Partners Forename 1", "Partners Forename 2", "Partners Initials", "Partners Surname",
                                     "NILetter 1", "Gross Earnings For NICs 1", "LEL 1", "LEL to PT 1", "PT to UEL 1",
                                     "Employer NIC 1", "Employee NIC 1", "NIC Refund 1",
                                     "NILetter 2", "Gross Earnings For NICs 2", "LEL 2", "LEL to PT 2", "PT to UEL 2",
                                     "Employer NIC 2", "Employee NIC 2", "NIC Refund 2",
                                     "NILetter 3", "Gross Earnings For NICs 3", "LEL 3", "LEL to PT 3", "PT to UEL 3",
                                     "Employer NIC 3", "Employee NIC 3", "NIC Refund 3",
                                     "NILetter 4", "Gross Earnings For NICs 4", "LEL 4 ", "LEL to PT 4", "PT to UEL 4",
                                     "Employer NIC 4", "Employee NIC 4", "NIC Refund 4",
                                     "Trivial Commutation Payment 1", "Trivial Commutation Payment Type 1",
                                     "Trivial Commutation Payment 2", "Trivial Commutation Payment Type 2",
                                     "Trivial Commutation Payment 3", "Trivial Commutation Payment Type 3",
                                     "Flexibly accessing pension rights",
                                     "Flexible drawdown taxable payment", "Flexible drawdown non-taxable payment",
                                     "Pension Death Benefit", "Serious ill health lump sum"}
            ' This list matches 2017 except for the extra final column "Serious ill health lump
            ' sum".
            Case 2018
                Return New String() {"NINO", "Title", "Forename 1", "Forename 2", "Initials", "Surname", "Address 1", "Address 2",
                                     "Address 3", "Address 4", "Postcode", "Country", "Birthdate", "Gender", "PayID", "Tax Code",
                                     "Week1/Month1", "Tax Regime", "Taxable Pay", "Tax", "Benefits Taxed Via Payroll",
                                     "Employee Pen Cont Paid", "Employee Pen Cont Not Paid", "Payment To A Non Individual",
                                     "Student Loan",
                                     "SMP", "SPP", "SAP", "ShPP", "Start Date", "Start Dec",
                                     "Has Student Loan", "Seconded (183 days or more)", "Seconded (less than 183 days)", "Seconded (In Out)",
                                     "EEA Citizen", "EPM6", "Occ Pen Bereaved", "Occ Pen Amount",
                                     "Passport Number", "Leaving Date",
                                     "Partners NINO", "Partners Forename 1", "Partners Forename 2", "Partners Initials", "Partners Surname",
                                     "NILetter 1", "Gross Earnings For NICs 1", "LEL 1", "LEL to PT 1", "PT to UEL 1",
                                     "Employer NIC 1", "Employee NIC 1", "NIC Refund 1",
                                     "NILetter 2", "Gross Earnings For NICs 2", "LEL 2", "LEL to PT 2", "PT to UEL 2",
                                     "Employer NIC 2", "Employee NIC 2", "NIC Refund 2",
                                     "NILetter 3", "Gross Earnings For NICs 3", "LEL 3", "LEL to PT 3", "PT to UEL 3",
                                     "Employer NIC 3", "Employee NIC 3", "NIC Refund 3",
                                     "NILetter 4", "Gross Earnings For NICs 4", "LEL 4 ", "LEL to PT 4", "PT to UEL 4",
                                     "Employer NIC 4", "Employee NIC 4", "NIC Refund 4",
                                     "Trivial Commutation Payment 1", "Trivial Commutation Payment Type 1",
                                     "Trivial Commutation Payment 2", "Trivial Commutation Payment Type 2",
                                     "Trivial Commutation Payment 3", "Trivial Commutation Payment Type 3",
                                     "Flexibly accessing pension rights",
                                     "Flexible drawdown taxable payment", "Flexible drawdown non-taxable payment",
                                     "Pension Death Benefit", "Serious ill health lump sum"}
            ' Compared with 2016, this list adds "Tax Regime", drops the SCON and UAP band columns
            ' in favour of a single "PT to UEL" per NI set, and appends the flexible drawdown and
            ' "Pension Death Benefit" columns.
            Case 2017
                Return New String() {"NINO", "Title", "Forename 1", "Forename 2", "Initials", "Surname", "Address 1", "Address 2",
                                     "Address 3", "Address 4", "Postcode", "Country", "Birthdate", "Gender", "PayID", "Tax Code",
                                     "Week1/Month1", "Tax Regime", "Taxable Pay", "Tax", "Benefits Taxed Via Payroll",
                                     "Employee Pen Cont Paid", "Employee Pen Cont Not Paid", "Payment To A Non Individual",
                                     "Student Loan",
                                     "SMP", "SPP", "SAP", "ShPP", "Start Date", "Start Dec",
                                     "Has Student Loan", "Seconded (183 days or more)", "Seconded (less than 183 days)", "Seconded (In Out)",
                                     "EEA Citizen", "EPM6", "Occ Pen Bereaved", "Occ Pen Amount",
                                     "Passport Number", "Leaving Date",
                                     "Partners NINO", "Partners Forename 1", "Partners Forename 2", "Partners Initials", "Partners Surname",
                                     "NILetter 1", "Gross Earnings For NICs 1", "LEL 1", "LEL to PT 1", "PT to UEL 1",
                                     "Employer NIC 1", "Employee NIC 1", "NIC Refund 1",
                                     "NILetter 2", "Gross Earnings For NICs 2", "LEL 2", "LEL to PT 2", "PT to UEL 2",
                                     "Employer NIC 2", "Employee NIC 2", "NIC Refund 2",
                                     "NILetter 3", "Gross Earnings For NICs 3", "LEL 3", "LEL to PT 3", "PT to UEL 3",
                                     "Employer NIC 3", "Employee NIC 3", "NIC Refund 3",
                                     "NILetter 4", "Gross Earnings For NICs 4", "LEL 4 ", "LEL to PT 4", "PT to UEL 4",
                                     "Employer NIC 4", "Employee NIC 4", "NIC Refund 4",
                                     "Trivial Commutation Payment 1", "Trivial Commutation Payment Type 1",
                                     "Trivial Commutation Payment 2", "Trivial Commutation Payment Type 2",
                                     "Trivial Commutation Payment 3", "Trivial Commutation Payment Type 3",
                                     "Flexibly accessing pension rights",
                                     "Flexible drawdown taxable payment", "Flexible drawdown non-taxable payment",
                                     "Pension Death Benefit"}
            ' Compared with 2015, "SPP" and "ShPP" take the places of "OSPP" and "ASPP", and
            ' "Flexibly accessing pension rights" is appended.
            Case 2016
                Return New String() {"NINO", "Title", "Forename 1", "Forename 2", "Initials", "Surname", "Address 1", "Address 2",
                                     "Address 3", "Address 4", "Postcode", "Country", "Birthdate", "Gender", "PayID", "Tax Code",
                                     "Week1/Month1", "Taxable Pay", "Tax", "Benefits Taxed Via Payroll",
                                     "Employee Pen Cont Paid", "Employee Pen Cont Not Paid", "Payment To A Non Individual",
                                     "Student Loan",
                                     "SMP", "SPP", "SAP", "ShPP", "Start Date", "Start Dec",
                                     "Has Student Loan", "Seconded (183 days or more)", "Seconded (less than 183 days)", "Seconded (In Out)",
                                     "EEA Citizen", "EPM6", "Occ Pen Bereaved", "Occ Pen Amount",
                                     "Passport Number", "Leaving Date",
                                     "Partners NINO", "Partners Forename 1", "Partners Forename 2", "Partners Initials", "Partners Surname",
                                     "NILetter 1", "SCON 1", "Gross Earnings For NICs 1", "LEL 1", "LEL to PT 1", "PT to UAP 1", "UAP to UEL 1",
                                     "Employer NIC 1", "Employee NIC 1", "NIC Refund 1",
                                     "NILetter 2", "SCON 2", "Gross Earnings For NICs 2", "LEL 2", "LEL to PT 2", "PT to UAP 2", "UAP to UEL 2",
                                     "Employer NIC 2", "Employee NIC 2", "NIC Refund 2",
                                     "NILetter 3", "SCON 3", "Gross Earnings For NICs 3", "LEL 3", "LEL to PT 3", "PT to UAP 3", "UAP to UEL 3",
                                     "Employer NIC 3", "Employee NIC 3", "NIC Refund 3",
                                     "NILetter 4", "SCON 4", "Gross Earnings For NICs 4", "LEL 4 ", "LEL to PT 4", "PT to UAP 4", "UAP to UEL 4",
                                     "Employer NIC 4", "Employee NIC 4", "NIC Refund 4",
                                     "Trivial Commutation Payment 1", "Trivial Commutation Payment Type 1",
                                     "Trivial Commutation Payment 2", "Trivial Commutation Payment Type 2",
                                     "Trivial Commutation Payment 3", "Trivial Commutation Payment Type 3",
                                     "Flexibly accessing pension rights"}
            ' This list is the 2014 layout without the "SSP" column.
            Case 2015
                Return New String() {"NINO", "Title", "Forename 1", "Forename 2", "Initials", "Surname", "Address 1", "Address 2",
                                     "Address 3", "Address 4", "Postcode", "Country", "Birthdate", "Gender", "PayID", "Tax Code",
                                     "Week1/Month1", "Taxable Pay", "Tax", "Benefits Taxed Via Payroll",
                                     "Employee Pen Cont Paid", "Employee Pen Cont Not Paid", "Payment To A Non Individual",
                                     "Student Loan",
                                     "SMP", "OSPP", "SAP", "ASPP", "Start Date", "Start Dec",
                                     "Has Student Loan", "Seconded (183 days or more)", "Seconded (less than 183 days)", "Seconded (In Out)",
                                     "EEA Citizen", "EPM6", "Occ Pen Bereaved", "Occ Pen Amount",
                                     "Passport Number", "Leaving Date",
                                     "Partners NINO", "Partners Forename 1", "Partners Forename 2", "Partners Initials", "Partners Surname",
                                     "NILetter 1", "SCON 1", "Gross Earnings For NICs 1", "LEL 1", "LEL to PT 1", "PT to UAP 1", "UAP to UEL 1",
                                     "Employer NIC 1", "Employee NIC 1", "NIC Refund 1",
                                     "NILetter 2", "SCON 2", "Gross Earnings For NICs 2", "LEL 2", "LEL to PT 2", "PT to UAP 2", "UAP to UEL 2",
                                     "Employer NIC 2", "Employee NIC 2", "NIC Refund 2",
                                     "NILetter 3", "SCON 3", "Gross Earnings For NICs 3", "LEL 3", "LEL to PT 3", "PT to UAP 3", "UAP to UEL 3",
                                     "Employer NIC 3", "Employee NIC 3", "NIC Refund 3",
                                     "NILetter 4", "SCON 4", "Gross Earnings For NICs 4", "LEL 4 ", "LEL to PT 4", "PT to UAP 4", "UAP to UEL 4",
                                     "Employer NIC 4", "Employee NIC 4", "NIC Refund 4",
                                     "Trivial Commutation Payment 1", "Trivial Commutation Payment Type 1",
                                     "Trivial Commutation Payment 2", "Trivial Commutation Payment Type 2",
                                     "Trivial Commutation Payment 3", "Trivial Commutation Payment Type 3"}
            Case 2014
                Return New String() {"NINO", "Title", "Forename 1", "Forename 2", "Initials", "Surname", "Address 1", "Address 2",
                                     "Address 3", "Address 4", "Postcode", "Country", "Birthdate", "Gender", "PayID", "Tax Code",
                                     "Week1/Month1", "Taxable Pay", "Tax", "Benefits Taxed Via Payroll",
                                     "Employee Pen Cont Paid", "Employee Pen Cont Not Paid", "Payment To A Non Individual",
                                     "Student Loan",
                                     "SSP", "SMP", "OSPP", "SAP", "ASPP", "Start Date", "Start Dec",
                                     "Has Student Loan", "Seconded (183 days or more)", "Seconded (less than 183 days)", "Seconded (In Out)",
                                     "EEA Citizen", "EPM6", "Occ Pen Bereaved", "Occ Pen Amount",
                                     "Passport Number", "Leaving Date",
                                     "Partners NINO", "Partners Forename 1", "Partners Forename 2", "Partners Initials", "Partners Surname",
                                     "NILetter 1", "SCON 1", "Gross Earnings For NICs 1", "LEL 1", "LEL to PT 1", "PT to UAP 1", "UAP to UEL 1",
                                     "Employer NIC 1", "Employee NIC 1", "NIC Refund 1",
                                     "NILetter 2", "SCON 2", "Gross Earnings For NICs 2", "LEL 2", "LEL to PT 2", "PT to UAP 2", "UAP to UEL 2",
                                     "Employer NIC 2", "Employee NIC 2", "NIC Refund 2",
                                     "NILetter 3", "SCON 3", "Gross Earnings For NICs 3", "LEL 3", "LEL to PT 3", "PT to UAP 3", "UAP to UEL 3",
                                     "Employer NIC 3", "Employee NIC 3", "NIC Refund 3",
                                     "NILetter 4", "SCON 4", "Gross Earnings For NICs 4", "LEL 4 ", "LEL to PT 4", "PT to UAP 4", "UAP to UEL 4",
                                     "Employer NIC 4", "Employee NIC 4", "NIC Refund 4",
                                     "Trivial Commutation Payment 1", "Trivial Commutation Payment Type 1",
                                     "Trivial Commutation Payment 2", "Trivial Commutation Payment Type 2",
                                     "Trivial Commutation Payment 3", "Trivial Commutation Payment Type 3"}

            ' The fallback has one unnumbered NI set placed before "Student Loan", and no pension,
            ' benefits or trivial commutation columns.
            Case Else
                Return New String() {"NINO", "Title", "Forename 1", "Forename 2", "Initials", "Surname", "Address 1", "Address 2",
                                     "Address 3", "Address 4", "Postcode", "Country", "Birthdate", "Gender", "PayID", "Tax Code",
                                     "Week1/Month1", "Taxable Pay", "Tax",
                                     "NILetter", "LEL", "LEL to PT", "PT to UAP", "UAP to UEL", "Employer NIC", "Employee NIC", "NIC Refund",
                                     "Student Loan", "SSP", "SMP", "OSPP", "SAP", "ASPP", "Start Date", "Start Dec",
                                     "Has Student Loan", "Seconded (183 days or more)", "Seconded (less than 183 days)", "Seconded (In Out)",
                                     "EEA Citizen", "EPM6", "Occ Pen Bereaved", "Occ Pen Amount",
                                     "Passport Number", "Leaving Date",
                                     "Partners NINO", "Partners Forename 1", "Partners Forename 2", "Partners Initials", "Partners Surname"}
        End Select
    End Function
    ''' <summary>
    ''' Maps columns for a delimited file that has no header row, using the year-specific names from
    ''' CSVHeaders. Every record in the file is then counted as data.
    ''' </summary>
    Private Sub LoadCSVExcColsHdr(ByRef F As String, ByRef CF As String, ByRef NR As Long,
                                     ByVal Del As String, ByVal Enc As Boolean)
        Dim I As Integer
        Try

            Using parser As New FileIO.TextFieldParser(F)
            Dim s() As String

            'Set flags at first off we havent found anything
            SC = 0
            HSCol = -1

            ' The column map is built from UseTaxYearEnd alone, before the file is opened for
            ' reading, so the file's columns must follow that year's order.
            s = CSVHeaders()
            For I = 0 To UBound(s)
                If s(I) <> "" Then
                    AddSSCol(s(I), I + 1)
                End If
            Next

            parser.TextFieldType = FileIO.FieldType.Delimited
            parser.SetDelimiters(Del)
            parser.HasFieldsEnclosedInQuotes = Enc

            'work our the number of lines
            CF = F
            ' Nothing was consumed as a header, so every record counts: a 10-line file gives NR =
            ' 10, where LoadCSVColsHdr would give 9.
            NR = 0
            Do While Not parser.EndOfData
                NR = NR + 1
                s = parser.ReadFields()
            Loop
            IncPBMax(NR * 2 - 1)
            End Using
        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        End Try
    End Sub

    '--------------------------------------------------------------------------------------------------------------------------
    'Excel handling functions
    '--------------------------------------------------------------------------------------------------------------------------
    Private Sub LoadSSColsHdr(ByRef F As String, ByRef CF As String, ByRef NR As Long)

        ' Opens a workbook in Excel and maps the row-1 headers of the chosen sheet, holding back
        ' the include-check column as HSCol. It formats the date and currency columns and writes
        ' the sheet out as CSV to FileProps.CSVFileName, which is returned in CF. Excel is shut
        ' down on both the normal path and the error path.
        Dim excelapp As Excel.Application = Nothing
        Dim wb As Excel.Workbook = Nothing
        Dim ws As Excel.Worksheet = Nothing
        Try
            Dim C As Integer = 1 'start count at one for column counting


            ' Each exit path below must call Quit, or the Excel process started here keeps running
            ' after the import.
            excelapp = New Excel.Application
            ' Opening read-only leaves the source workbook unchanged; the converted data goes to a
            ' separate file.
            wb = excelapp.Workbooks.Open(F, , ReadOnly:=True)
            ' Sheet is passed straight to the Worksheets indexer, so it may select a sheet by name
            ' or by index.
            ws = wb.Worksheets(Sheet)

            'Update progress bar details

            IncPBMax(ws.UsedRange.Rows.Count * 2 - 1)

            'Set flags at first off we havent found anything
            SC = 0
            HSCol = -1

            ' Only row 1 is read as headers, across as many columns as UsedRange reports.
            For C = 1 To ws.UsedRange.Columns.Count
                ' Text returns the cell's displayed text, so numeric or date headers are compared
                ' as they appear on screen.
                If ws.Cells(1, C).text <> "" Then
                    Dim N As String
                    N = ws.Cells(1, C).text
                    ' Only the first matching column becomes HSCol while it is still negative;
                    ' later matches are added as ordinary columns. HSCol is reset before the
                    ' loop, so a value left from an earlier load does not affect matching.
                    If HSCol < 0 Then
                        ' Uppercasing and removing spaces makes the match ignore case and spacing
                        ' ("a b" becomes "AB"); Properties.UCheckIncludeCol is used as is, so it
                        ' must already be in that form.
                        If Replace(UCase(N), " ", "") = Properties.UCheckIncludeCol Then
                            ' HSCol is 0-based (sheet column 3 gives 2), unlike the 1-based ColId,
                            ' and this column is never added to SCols.
                            HSCol = C - 1
                        Else
                            AddSSCol(N, C)
                        End If
                    Else
                        AddSSCol(N, C)
                    End If
                End If
            Next
            ' NR is the full used row count including the header row: 10 data rows under a header
            ' give 11, unlike LoadCSVColsHdr.
            NR = ws.UsedRange.Rows.Count
            CF = FileProps.CSVFileName

            'Format columns properly
            ColMatching.FormatDateSSCol(ws, ColMatching.GetDateCols(DCols, SCols))
            ' Formats are applied before SaveAs because a CSV stores the displayed text. The date
            ' and currency columns are found through the SCols/DCols links, so they depend on the
            ' AddSSCol loop above having run.
            ColMatching.FormatCurrSSCol(ws, ColMatching.GetCurrCols(DCols, SCols))


            ' Saving as CSV writes a single sheet, so the chosen sheet is made active first.
            ws.Activate()
            CType(ws, Excel._Worksheet).SaveAs(CF, FileFormat:=Excel.XlFileFormat.xlCSV)
            ws = Nothing
            ' Close(False) discards the formatting changes instead of prompting to save them into
            ' the workbook.
            CType(wb, Excel._Workbook).Close(False)
            wb = Nothing
            excelapp.Quit()
        Catch ex As Exception
            ' The cleanup mirrors the normal path: close the workbook unsaved, quit Excel, then
            ' rethrow with the original as InnerException.
            If Not ws Is Nothing Then
                ws = Nothing
            End If
            If Not wb Is Nothing Then
                CType(wb, Excel._Workbook).Close(False)
                wb = Nothing
            End If
            If Not excelapp Is Nothing Then
                excelapp.Quit()
                excelapp = Nothing
            End If
            Throw New Exception(ex.Message, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Appends one source column to SCols and, if ColMatching finds a matching destination field,
    ''' links that DCols entry back to it. It must run after SC has been reset by one of the header
    ''' loaders.
    ''' </summary>
    Private Sub AddSSCol(ByRef N As String, ByRef Col As Integer)
        ' ReDim Preserve sets the upper bound to SC, giving SC + 1 slots. When SC has just been
        ' reset to 0, this shrinks the array to one slot and drops the previous load's entries.
        ReDim Preserve SCols(SC)
        SCols(SC) = New SpreadsheetCols
        SCols(SC).Nm = N
        SCols(SC).ColId = Col
        ' FID is an index into DCols, or -1 when the header matches no destination field.
        SCols(SC).FID = ColMatching.GetColID(DCols, N)
        If SCols(SC).FID > -1 Then
            ' SrcCol stores the SCols index, not the sheet column. If two headers match the same
            ' field, the later call overwrites the link: "Tax" at index 2 and then index 5 leaves
            ' SrcCol = 5.
            DCols(SCols(SC).FID).SrcName = N
            DCols(SCols(SC).FID).SrcCol = SC
        End If
        SC = SC + 1
    End Sub

    '--------------------------------------------------------------------------------------------------------------------------
    'XML handling functions
    '--------------------------------------------------------------------------------------------------------------------------
    Private Function ProcessXML2013(File As String) As Boolean
        ' Loads an XML Earlier Year Update file, reads global details and the tax-year code, and
        ' turns each Employee node into a row. It then runs global validation and stores the rows
        ' in Rows only when no exceptions were raised. A load failure is reported through the same
        ' exception display as validation errors.
        Dim RVal As Boolean = False
        InitPB(True)

        Dim R() As EYURow = Nothing
        Dim Ver As String = ""
        Dim VerDets2013 As String = ""
        Dim Exc() As Exceptions = Nothing
        Dim ExcC As Integer = 0
        ' RC is class state shared with the row builders; starting at 0 makes the rows append from
        ' index 0.
        RC = 0
        Dim Doit As Boolean = True


        Dim xml As New XmlDocument()

        ' LoadXMLObj receives both the enveloped and the bare root path. On failure, VerDets2013
        ' may hold detail, which is appended as "Error Loading File - detail".
        If Not LoadXMLObj(xml, File, "//GovTalkMessage/Body/IRenvelope/EarlierYearUpdate", "//EarlierYearUpdate",
                                             True, VerDets2013) Then
            ' Doit stays True here, so this single exception reaches DispExceptions at the end and
            ' the function returns False.
            AddExc(Exc, ExcC, "", "Error Loading File" & If(VerDets2013 <> "", " - " & VerDets2013, ""))
        Else

            Dim Nodes As XmlNodeList

            'check to see whether the file contains a root node.

            If xml.SelectSingleNode("//EarlierYearUpdate") Is Nothing Then
                ' When the bare path finds nothing, the Employee nodes and global details are read
                ' through the full envelope path instead.
                Nodes = xml.SelectNodes("//GovTalkMessage/Body/IRenvelope/EarlierYearUpdate/Employee")
                ImportGlobal(xml.SelectSingleNode("//GovTalkMessage/Body/IRenvelope/EarlierYearUpdate"), Ver)

            Else
                Nodes = xml.SelectNodes("//EarlierYearUpdate/Employee")


                'Call global import routine
                ImportGlobal(xml.SelectSingleNode("//EarlierYearUpdate"), Ver)
            End If

            ' If no year was chosen, it is derived from the file: Ver "19" gives 2000 + 19 = 2019.
            If UseTaxYearEnd <= 0 And Ver <> "" Then
                UseTaxYearEnd = 2000 + CDecI(Ver)
            End If

            'Check to see that the file data matches the chosen tax year
            If Ver <> "" AndAlso UseTaxYearEnd > 0 Then
                ' Mid of the year as text takes its last two digits (2019 gives "19"). On a
                ' mismatch, no rows are read, Rows is assigned R, which is still Nothing, and
                ' False is returned.
                If Ver <> Mid(UseTaxYearEnd, 3, 2) Then
                    MsgBox("The related tax year of the imported file does not match the related tax year selected at the top of the screen.", vbExclamation + vbOKOnly, "   Validate XML")
                    Rows = R
                    RVal = False
                    Doit = False
                End If
            End If

            If Doit Then
                ' RC briefly holds the node count to size the progress bar at two steps per
                ' record.
                RC = Nodes.Count
                IncPBMax(RC * 2)

                If RC <> 0 Then
                    If FPS_ExceptionsToFile Then
                        ' The exceptions file is created only when that option is on and the file
                        ' has at least one Employee node.
                        CreateFile(File)
                    End If

                    ' RC is reset because ValidateXMLRow2013 uses it as the next free index and
                    ' increments it.
                    RC = 0

                    For I As Integer = 0 To Nodes.Count - 1

                        ' Refresh repaints the label at once, since this loop keeps the UI thread
                        ' busy.
                        Lbl.Text = "Validation: Earlier Year Update: Record - " & I + 1 & " of " & Nodes.Count
                        Lbl.Refresh()

                        ValidateXMLRow2013(Nodes(I), R, I + 1, RC, Exc, ExcC)

                        'Update progress bar
                        IncPB()
                    Next

                End If

                'Global validation
                Validation2013(R, RC, Exc, ExcC, True, 0)

                ' The loop advances the bar only once per record, so it is forced to full after
                ' global validation.
                PB.Value = PB.Maximum
            End If
        End If

        ' With any exception, Rows is left unchanged and False is returned; only an exception-free
        ' run replaces Rows.
        If Doit Then
            If ExcC > 0 Then
                DispExceptions(Exc, ExcC)
            Else
                Rows = R
                RVal = True
            End If

        End If

        Return RVal
    End Function

    ''' <summary>
    ''' Builds one row from an Employee node: initialise it with InitR, fill it with GetEmpDets,
    ''' then append it at index RC and advance RC.
    ''' </summary>
    Private Sub ValidateXMLRow2013(ByRef N As XmlNode, ByRef RS() As EYURow, ByVal Ri As Long, ByRef RC As Integer, ByRef E() As Exceptions, ByRef EC As Integer)

        Dim R As New EYURow
        InitR(R)

        GetEmpDets(N, R)

        ' The array grows by one slot per node, keeping RC equal to the number of rows stored.
        ReDim Preserve RS(RC)
        RS(RC) = R
        RC = RC + 1
    End Sub

    ''' <summary>
    ''' Imports rows from a wizard data object: load with GetData2013, run Validation2013, then
    ''' either show every exception in a modal list or store the rows in Rows. Returns True only
    ''' when no exceptions were raised.
    ''' </summary>
    Public Function ProcesssWizard(ByVal Dta As cEYUData) As Boolean
        Dim RVal As Boolean = False
        Dim ImportData() As EYURow = Nothing
        Dim Exc() As Exceptions = Nothing
        Dim frmC As New frmColHdrs
        Dim ExcC As Integer
        Dim DlgRes As DialogResult
        Dim frmE As New frmExc

        'Call to allow a text display on wait form to update
        Application.DoEvents()

        'Load the data
        GetData2013(Dta, ImportData, RC, Exc, ExcC)
        ' Validation runs even if loading already reported exceptions, so both sets are gathered
        ' into one list shown together.
        Validation2013(ImportData, RC, Exc, ExcC, False, 0)

        'Check for exceptions
        If ExcC > 0 Then
            'display the exceptions
            frmE.Text = "   Earlier Year Update Exceptions"
            ' Clearing first ensures the list shows only this run's exceptions.
            frmE.lvExcs.Items.Clear()
            For I As Integer = 0 To ExcC - 1
                Dim itmx As ListViewItem
                ' Each list item shows the exception's row reference, with its message as the
                ' first sub-item.
                itmx = frmE.lvExcs.Items.Add(Exc(I).R)
                itmx.Text = Exc(I).R
                itmx.SubItems.Add(Exc(I).Msg)
            Next
            ' ShowDialog blocks until the user closes the form; a modal form is not disposed on
            ' close, so it is disposed explicitly.
            frmE.ShowDialog()
            frmE.Dispose()
        Else
            ' Rows is replaced only on success, so a failed run leaves the previous rows in place.
            Rows = ImportData
            RVal = True
        End If
        ' Keys is cleared whether or not the import succeeded.
        Keys = Nothing
        Return RVal
    End Function

End Class
