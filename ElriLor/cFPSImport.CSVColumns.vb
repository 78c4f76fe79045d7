' Scans a delimited text import file to find where its special columns sit and how many data rows
' follow the header, and supplies the expected header list for each supported tax-year end.
' LoadCSVColsHdr reads the first record as the header row. It records the include and hash column
' positions in the shared fields HSCol and BHCol, passes every other named column to AddSSCol, and
' hands the positions of the ASPPYTD and OSPPYTD headers to set1516Cols. It then reads the rest of
' the file only to count rows and advance the progress bar. CSVHeaders picks a fixed header array
' by tax-year end and sets UsePR as a side effect.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.FileIO
Imports VELROLIXBase

Partial Public Class cFPSImport
    Inherits _IImport

    ''' <summary>
    ''' F is the path of the file to open. CF is set to F once the header has been processed, NR
    ''' returns the number of records after the header, Del is the field delimiter, and DE turns on
    ''' quoted-field handling. Column lookups are written to class fields rather than returned, so
    ''' the caller must read HSCol, BHCol and whatever AddSSCol and set1516Cols store after this
    ''' returns.
    ''' </summary>
    Private Sub LoadCSVColsHdr(ByRef F As String, ByRef CF As String, ByRef NR As Long, ByVal Del As String, ByVal DE As Boolean)
        ' Any failure, including a missing file or a parse error in the header row, ends up in the
        ' outer Catch and is rethrown to the caller.
        Try
            ' The Using block disposes the parser and its file handle on the Exit Sub below and on
            ' any exception. The file is read to the end here, so the parser cannot be reused
            ' after this method.
            Using myTFPReader As New Microsoft.VisualBasic.FileIO.TextFieldParser(F)
            Dim curLine As String() 'Current String() being read
            Dim ind As Integer
            Dim Val As String
            Dim Hdr As String
            ' Resetting the fields here stops a second call on the same instance from keeping
            ' column positions found in an earlier file.
            SC = 0
            ' -1 means the column has not been found. The "< 0" guards below depend on that value,
            ' so only the first matching header is ever recorded.
            HSCol = -1
            BHCol = -1

            ' Delimited mode with the caller's delimiter and quote setting must be in place before
            ' the first ReadFields call, or the header would be split differently from the data
            ' rows.
            myTFPReader.TextFieldType = Microsoft.VisualBasic.FileIO.FieldType.Delimited
            myTFPReader.SetDelimiters(Del)
            ' With DE True, a quoted field may contain the delimiter without being split. With DE
            ' False, quote characters are kept as part of the field text.
            myTFPReader.HasFieldsEnclosedInQuotes = DE

            ' These hold whatever AddSSCol returned for the ASPPYTD and OSPPYTD headers, and stay
            ' -1 when either header is absent or the file is empty.
            Dim ValASPPYTD As Integer = -1
            Dim ValOSPPYTD As Integer = -1

            'Read in the first string() and check the headers to get the column numbers
            If myTFPReader.EndOfData = False Then
                ' Only the first record is treated as the header row. If the file is empty, the
                ' loop is skipped, HSCol, BHCol and both Val variables stay -1, and NR ends at 0.
                curLine = myTFPReader.ReadFields
                'get the column numbers
                For ind = 0 To UBound(curLine)
                    ' Blank header cells are skipped entirely and register no column. Because ind
                    ' still advances past them, every column number recorded later still matches
                    ' its real position in the file.
                    If curLine(ind) <> "" Then
                        Hdr = curLine(ind)
                        ' Each header is compared after upper-casing and removing all spaces, so "
                        ' Tax Code" and "TAXCODE" compare equal. The comparison is case-sensitive
                        ' against the Properties value, so that value must already be upper case
                        ' with no spaces for a match to occur.
                        If HSCol < 0 AndAlso VB.Replace(VB.UCase(Hdr), " ", "") = Properties.UCheckIncludeCol Then
                            HSCol = ind
                        ElseIf BHCol < 0 AndAlso (VB.Replace(VB.UCase(Hdr), " ", "") = Properties.UBACSHashCol Or VB.Replace(VB.UCase(Hdr), " ", "") = Properties.UBACSHashCol2) Then
                            ' Either of the two Properties spellings is accepted for the hash
                            ' column. If a second header also matches, or if the include column
                            ' appears twice, the later duplicate fails the "< 0" guard and falls
                            ' into the Else branch, where it is treated as an ordinary column.
                            BHCol = ind
                        Else
                            ' ind is zero-based, so ind + 1 passes a one-based column number; the
                            ' third field of the file is passed as 3. Every named column that is
                            ' neither the include nor the hash column goes through AddSSCol,
                            ' including ordinary data columns.
                            Dim S As Integer = AddSSCol(Hdr, ind + 1)   'Add all possible Sick Pay Columns to array and add Sick Pay column numbers to Hash - NOTE Sick Pay Col = overall SC col - 1
                            ' This check sits inside the Else branch, so a header that matched the
                            ' include or hash column can never be taken as ASPPYTD. The guard
                            ' keeps the value from the first ASPPYTD header only.
                            If ValASPPYTD < 0 AndAlso VB.Replace(VB.UCase(Hdr), " ", "") = "ASPPYTD" Then
                                ValASPPYTD = S
                            End If
                            ' This uses the same first-occurrence rule and normalisation as
                            ' ASPPYTD, so "OSP PYTD" or "osppytd" in the header row also match.
                            If ValOSPPYTD < 0 AndAlso VB.Replace(VB.UCase(Hdr), " ", "") = "OSPPYTD" Then
                                ValOSPPYTD = S
                            End If
                        End If
                    End If
                Next
            End If

            ' In split-file mode the bar gets one step for the header, then one for every 1000
            ' data rows. For example, 2500 data rows give steps at the header, row 1000 and row
            ' 2000, three in total.
            If FPS_SplitFile Then SetPB(1)
            ' The arguments are passed in the order OSPPYTD then ASPPYTD, the reverse of their
            ' declaration order. Either one is -1 when its header was missing. Only the second
            ' argument is narrowed with CShort, which throws if the value is above 32767; that
            ' exception reaches the outer Catch.
            set1516Cols(ValOSPPYTD, CShort(ValASPPYTD))

            ' CF is assigned only after the header pass succeeds, so if the header pass throws,
            ' the caller's CF is left unchanged.
            CF = F
            ' NR counts records after the header row only. A file holding just a header leaves it
            ' at 0.
            NR = 0
            ' This loop exists only to count rows and drive the progress bar. The fields read are
            ' not stored or examined, so the header pass above is the only data this method keeps.
            Do While myTFPReader.EndOfData = False
                NR += 1
                Try
                    ' A record that fails to parse is swallowed here, curLine keeps the previous
                    ' record's fields, and the row is still counted in NR. A bad line therefore
                    ' neither stops the count nor shortens it.
                    curLine = myTFPReader.ReadFields
                Catch ex As Exception
                End Try
                ' Checking NR Mod 1000 limits progress updates to one per thousand rows instead of
                ' one per row.
                If NR Mod 1000 = 0 Then
                    If FPS_SplitFile Then SetPB(1)
                End If
            Loop
            ' Without split-file mode, no steps were added during the scan, and the bar's maximum
            ' is raised once by NR * 2 - 1 instead. For example, 500 data rows add 999, and zero
            ' data rows pass -1.
            If FPS_SplitFile = False Then MyBase.IncPBMax(NR * 2 - 1)
            ' Exit Sub leaves inside the Using block, which still disposes the parser before the
            ' method returns.
            Exit Sub
            End Using
        Catch ex As Exception
            ' The original exception is wrapped in a plain Exception with the same message and
            ' kept as InnerException. Callers that catch specific exception types, such as a
            ' file-not-found error, must look at InnerException to see them.
            Throw New Exception(ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the expected column header names, in order, for the tax year ending in
    ''' fUseTaxYearEnd. The branches are tested from newest to oldest, so each one covers its year
    ''' and every later year up to the next threshold. For example, 2023 and 2024 both get the 2022
    ''' list, and 2030 gets the 2026 list. Header text, including the trailing space in "Periods
    ''' Covered ", is returned exactly as written, so any exact comparison against these names must
    ''' match that spacing.
    ''' </summary>
    Private Function CSVHeaders(ByVal fUseTaxYearEnd As Integer) As String()
        ' UsePR is set on every call, before any year test, so it is updated even when the year is
        ' unsupported and Nothing is returned.
        UsePR = IsAuto OrElse Properties.UsePAYERefFromSS

        ' Compared with the 2025 list, the 2026 list adds SNCPYTD after SPBPYTD, Workplace
        ' Postcode after Off Payroll Worker, and PCELS and SALS after the lump sum column. The
        ' 2025 list has no BACS Random String, sort code or Amount In Pence columns, which the
        ' 2022 list still has. The 2021 list adds Disguised Remuneration Income after the
        ' postgraduate loan columns. The 2020 list also lacks the Class 1A termination, SPBPYTD,
        ' off-payroll and car registration and zero-emission columns. Inserting a name shifts the
        ' position of every later name.
        If fUseTaxYearEnd >= 2026 Then
            'April 2025 - April 2026
            CSVHeaders = New String() {"PAYE Ref", "NINO", "Title", "Forename 1", "Forename 2", "Initials", "Surname", "Address 1", "Address 2", "Address 3", "Address 4", _
                 "Postcode", "Country", "Birthdate", "Gender", "PayID", "PayID Changed", "Old PayID", "Irregular Emp", "Tax Code", "Week1/Month1", "Tax Regime", "Payment Date", "Late Reporting Reason", "Frequency", "Hours Worked", "Week No", "Month No", "Periods Covered ", "Taxable Pay", "Taxable Pay To Date", "Tax Deducted or Refunded", "Tax To Date", _
                        "NILetter 1", "Gross Earnings For NICs In Period 1", "Gross Earnings For NICs YTD 1", "LEL YTD 1", "LEL to PT YTD 1", "PT to UEL YTD 1", "Employer NIC 1", "Employer NIC To Date 1", "Employee NIC 1", "Employee NIC To Date 1", _
                        "Non Tax Or NI Payments", "Deds From Net Pay", "Pay After Deds", "Benefits Taxed Via Payroll", "Benefits Taxed Via Payroll YTD", "Termination Class 1A NICs YTD", "Employee Pen Cont Paid", "Employee Pen Cont Paid YTD", "Items Subject To Class 1NIC", "Employee Pen Cont Not Paid", "Employee Pen Cont Not Paid YTD", "Student Loan Recovered", "Student Loan Plan Type", "Student Loan To Date", "Postgraduate Loan Recovered", "Postgraduate Loan To Date", _
                                    "SMPYTD", "SPPYTD", "SAPYTD", "ShPPYTD", "SPBPYTD", "SNCPYTD", "On Strike", "Unpaid Absence", "Aggregated Earnings", "Occ Pen Indicator", "Trivial Commutation Payment", "Trivial Commutation Payment Type", "Payment To A Non Individual", "Off Payroll Worker", "Workplace Postcode", "Directors NIC", "Tax Week Of Appt Of Director", "Start Date", "Start Dec", "Has Student Loan", "Has Postgraduate Loan", "Seconded (183 days or more)", "Seconded (less than 183 days)", "Seconded (In Out)", "EEA Citizen", "EPM6", "Occ Pen Bereaved", "Occ Pen Amount", "Passport Number", "Leaving Date", "Payment After Leaving", "Partners NINO", "Partners Forename 1", "Partners Forename 2", "Partners Initials", "Partners Surname", _
                        "NILetter 2", "Gross Earnings For NICs In Period 2", "Gross Earnings For NICs YTD 2", "LEL YTD 2", "LEL to PT YTD 2", "PT to UEL YTD 2", "Employer NIC 2", "Employer NIC To Date 2", "Employee NIC 2", "Employee NIC To Date 2", _
                        "NILetter 3", "Gross Earnings For NICs In Period 3", "Gross Earnings For NICs YTD 3", "LEL YTD 3", "LEL to PT YTD 3", "PT to UEL YTD 3", "Employer NIC 3", "Employer NIC To Date 3", "Employee NIC 3", "Employee NIC To Date 3", _
                        "NILetter 4", "Gross Earnings For NICs In Period 4", "Gross Earnings For NICs YTD 4", "LEL YTD 4", "LEL to PT YTD 4", "PT to UEL YTD 4", "Employer NIC 4", "Employer NIC To Date 4", "Employee NIC 4", "Employee NIC To Date 4", _
                        "Flexibly accessing pension rights", "Flexible drawdown taxable payment", "Flexible drawdown non-taxable payment", "Pension Death Benefit", "Serious ill health lump sum", "PCELS", "SALS", _
                        "Make and model of car 1", "Date first registered 1", "CO2 emissions 1", "Zero emissions mileage 1", "Fuel type 1", "Car identifier 1", "Amendment indicator 1", "Calculated price 1", "Date car was available from 1", "Cash equivalent of car 1", "Date car was available to 1", "Date free fuel provided 1", "Cash equivalent of fuel 1", "Date free fuel withdrawn 1", _
                        "Make and model of car 2", "Date first registered 2", "CO2 emissions 2", "Zero emissions mileage 2", "Fuel type 2", "Car identifier 2", "Amendment indicator 2", "Calculated price 2", "Date car was available from 2", "Cash equivalent of car 2", "Date car was available to 2", "Date free fuel provided 2", "Cash equivalent of fuel 2", "Date free fuel withdrawn 2"}
        ElseIf fUseTaxYearEnd >= 2025 Then
            'April 2024 - April 2025
            CSVHeaders = New String() {"PAYE Ref", "NINO", "Title", "Forename 1", "Forename 2", "Initials", "Surname", "Address 1", "Address 2", "Address 3", "Address 4", _
                 "Postcode", "Country", "Birthdate", "Gender", "PayID", "PayID Changed", "Old PayID", "Irregular Emp", "Tax Code", "Week1/Month1", "Tax Regime", "Payment Date", "Late Reporting Reason", "Frequency", "Hours Worked", "Week No", "Month No", "Periods Covered ", "Taxable Pay", "Taxable Pay To Date", "Tax Deducted or Refunded", "Tax To Date", _
                        "NILetter 1", "Gross Earnings For NICs In Period 1", "Gross Earnings For NICs YTD 1", "LEL YTD 1", "LEL to PT YTD 1", "PT to UEL YTD 1", "Employer NIC 1", "Employer NIC To Date 1", "Employee NIC 1", "Employee NIC To Date 1", _
                        "Non Tax Or NI Payments", "Deds From Net Pay", "Pay After Deds", "Benefits Taxed Via Payroll", "Benefits Taxed Via Payroll YTD", "Termination Class 1A NICs YTD", "Employee Pen Cont Paid", "Employee Pen Cont Paid YTD", "Items Subject To Class 1NIC", "Employee Pen Cont Not Paid", "Employee Pen Cont Not Paid YTD", "Student Loan Recovered", "Student Loan Plan Type", "Student Loan To Date", "Postgraduate Loan Recovered", "Postgraduate Loan To Date", _
                                    "SMPYTD", "SPPYTD", "SAPYTD", "ShPPYTD", "SPBPYTD", "On Strike", "Unpaid Absence", "Aggregated Earnings", "Occ Pen Indicator", "Trivial Commutation Payment", "Trivial Commutation Payment Type", "Payment To A Non Individual", "Off Payroll Worker", "Directors NIC", "Tax Week Of Appt Of Director", "Start Date", "Start Dec", "Has Student Loan", "Has Postgraduate Loan", "Seconded (183 days or more)", "Seconded (less than 183 days)", "Seconded (In Out)", "EEA Citizen", "EPM6", "Occ Pen Bereaved", "Occ Pen Amount", "Passport Number", "Leaving Date", "Payment After Leaving", "Partners NINO", "Partners Forename 1", "Partners Forename 2", "Partners Initials", "Partners Surname", _
                        "NILetter 2", "Gross Earnings For NICs In Period 2", "Gross Earnings For NICs YTD 2", "LEL YTD 2", "LEL to PT YTD 2", "PT to UEL YTD 2", "Employer NIC 2", "Employer NIC To Date 2", "Employee NIC 2", "Employee NIC To Date 2", _
                        "NILetter 3", "Gross Earnings For NICs In Period 3", "Gross Earnings For NICs YTD 3", "LEL YTD 3", "LEL to PT YTD 3", "PT to UEL YTD 3", "Employer NIC 3", "Employer NIC To Date 3", "Employee NIC 3", "Employee NIC To Date 3", _
                        "NILetter 4", "Gross Earnings For NICs In Period 4", "Gross Earnings For NICs YTD 4", "LEL YTD 4", "LEL to PT YTD 4", "PT to UEL YTD 4", "Employer NIC 4", "Employer NIC To Date 4", "Employee NIC 4", "Employee NIC To Date 4", _
                        "Flexibly accessing pension rights", "Flexible drawdown taxable payment", "Flexible drawdown non-taxable payment", "Pension Death Benefit", "Serious ill health lump sum", _
                        "Make and model of car 1", "Date first registered 1", "CO2 emissions 1", "Zero emissions mileage 1", "Fuel type 1", "Car identifier 1", "Amendment indicator 1", "Calculated price 1", "Date car was available from 1", "Cash equivalent of car 1", "Date car was available to 1", "Date free fuel provided 1", "Cash equivalent of fuel 1", "Date free fuel withdrawn 1", _
                        "Make and model of car 2", "Date first registered 2", "CO2 emissions 2", "Zero emissions mileage 2", "Fuel type 2", "Car identifier 2", "Amendment indicator 2", "Calculated price 2", "Date car was available from 2", "Cash equivalent of car 2", "Date car was available to 2", "Date free fuel provided 2", "Cash equivalent of fuel 2", "Date free fuel withdrawn 2"}
        ElseIf fUseTaxYearEnd >= 2022 Then
            '2021-2022
            CSVHeaders = New String() {"PAYE Ref", "NINO", "Title", "Forename 1", "Forename 2", "Initials", "Surname", "Address 1", "Address 2", "Address 3", "Address 4", _
           "Postcode", "Country", "Birthdate", "Gender", "PayID", "PayID Changed", "Old PayID", "Irregular Emp", "Tax Code", "Week1/Month1", "Tax Regime", "Payment Date", "Late Reporting Reason", "Frequency", "Hours Worked", "Week No", "Month No", "Periods Covered ", "Taxable Pay", "Taxable Pay To Date", "Tax Deducted or Refunded", "Tax To Date", _
                  "NILetter 1", "Gross Earnings For NICs In Period 1", "Gross Earnings For NICs YTD 1", "LEL YTD 1", "LEL to PT YTD 1", "PT to UEL YTD 1", "Employer NIC 1", "Employer NIC To Date 1", "Employee NIC 1", "Employee NIC To Date 1", _
                  "Non Tax Or NI Payments", "Deds From Net Pay", "Pay After Deds", "Benefits Taxed Via Payroll", "Benefits Taxed Via Payroll YTD", "Termination Class 1A NICs YTD", "Employee Pen Cont Paid", "Employee Pen Cont Paid YTD", "Items Subject To Class 1NIC", "Employee Pen Cont Not Paid", "Employee Pen Cont Not Paid YTD", "Student Loan Recovered", "Student Loan Plan Type", "Student Loan To Date", "Postgraduate Loan Recovered", "Postgraduate Loan To Date", _
                                    "SMPYTD", "SPPYTD", "SAPYTD", "ShPPYTD", "SPBPYTD", "On Strike", "Unpaid Absence", "Aggregated Earnings", "Occ Pen Indicator", "Trivial Commutation Payment", "Trivial Commutation Payment Type", "Payment To A Non Individual", "Off Payroll Worker", "Directors NIC", "Tax Week Of Appt Of Director", "Start Date", "Start Dec", "Has Student Loan", "Has Postgraduate Loan", "Seconded (183 days or more)", "Seconded (less than 183 days)", "Seconded (In Out)", "EEA Citizen", "EPM6", "Occ Pen Bereaved", "Occ Pen Amount", "Passport Number", "Leaving Date", "Payment After Leaving", "Partners NINO", "Partners Forename 1", "Partners Forename 2", "Partners Initials", "Partners Surname", "BACS Random String", "Originator Sort Code", "Recipient Sort Code", "Amount In Pence", _
                  "NILetter 2", "Gross Earnings For NICs In Period 2", "Gross Earnings For NICs YTD 2", "LEL YTD 2", "LEL to PT YTD 2", "PT to UEL YTD 2", "Employer NIC 2", "Employer NIC To Date 2", "Employee NIC 2", "Employee NIC To Date 2", _
                  "NILetter 3", "Gross Earnings For NICs In Period 3", "Gross Earnings For NICs YTD 3", "LEL YTD 3", "LEL to PT YTD 3", "PT to UEL YTD 3", "Employer NIC 3", "Employer NIC To Date 3", "Employee NIC 3", "Employee NIC To Date 3", _
                  "NILetter 4", "Gross Earnings For NICs In Period 4", "Gross Earnings For NICs YTD 4", "LEL YTD 4", "LEL to PT YTD 4", "PT to UEL YTD 4", "Employer NIC 4", "Employer NIC To Date 4", "Employee NIC 4", "Employee NIC To Date 4", _
                  "Flexibly accessing pension rights", "Flexible drawdown taxable payment", "Flexible drawdown non-taxable payment", "Pension Death Benefit", "Serious ill health lump sum", _
                  "Make and model of car 1", "Date first registered 1", "CO2 emissions 1", "Zero emissions mileage 1", "Fuel type 1", "Car identifier 1", "Amendment indicator 1", "Calculated price 1", "Date car was available from 1", "Cash equivalent of car 1", "Date car was available to 1", "Date free fuel provided 1", "Cash equivalent of fuel 1", "Date free fuel withdrawn 1", _
                  "Make and model of car 2", "Date first registered 2", "CO2 emissions 2", "Zero emissions mileage 2", "Fuel type 2", "Car identifier 2", "Amendment indicator 2", "Calculated price 2", "Date car was available from 2", "Cash equivalent of car 2", "Date car was available to 2", "Date free fuel provided 2", "Cash equivalent of fuel 2", "Date free fuel withdrawn 2"}
        ElseIf fUseTaxYearEnd >= 2021 Then
            '2020-2021
            CSVHeaders = New String() {"PAYE Ref", "NINO", "Title", "Forename 1", "Forename 2", "Initials", "Surname", "Address 1", "Address 2", "Address 3", "Address 4", _
           "Postcode", "Country", "Birthdate", "Gender", "PayID", "PayID Changed", "Old PayID", "Irregular Emp", "Tax Code", "Week1/Month1", "Tax Regime", "Payment Date", "Late Reporting Reason", "Frequency", "Hours Worked", "Week No", "Month No", "Periods Covered ", "Taxable Pay", "Taxable Pay To Date", "Tax Deducted or Refunded", "Tax To Date", _
                  "NILetter 1", "Gross Earnings For NICs In Period 1", "Gross Earnings For NICs YTD 1", "LEL YTD 1", "LEL to PT YTD 1", "PT to UEL YTD 1", "Employer NIC 1", "Employer NIC To Date 1", "Employee NIC 1", "Employee NIC To Date 1", _
                  "Non Tax Or NI Payments", "Deds From Net Pay", "Pay After Deds", "Benefits Taxed Via Payroll", "Benefits Taxed Via Payroll YTD", "Termination Class 1A NICs YTD", "Employee Pen Cont Paid", "Employee Pen Cont Paid YTD", "Items Subject To Class 1NIC", "Employee Pen Cont Not Paid", "Employee Pen Cont Not Paid YTD", "Student Loan Recovered", "Student Loan Plan Type", "Student Loan To Date", "Postgraduate Loan Recovered", "Postgraduate Loan To Date", "Disguised Remuneration Income", _
                                    "SMPYTD", "SPPYTD", "SAPYTD", "ShPPYTD", "SPBPYTD", "On Strike", "Unpaid Absence", "Aggregated Earnings", "Occ Pen Indicator", "Trivial Commutation Payment", "Trivial Commutation Payment Type", "Payment To A Non Individual", "Off Payroll Worker", "Directors NIC", "Tax Week Of Appt Of Director", "Start Date", "Start Dec", "Has Student Loan", "Has Postgraduate Loan", "Seconded (183 days or more)", "Seconded (less than 183 days)", "Seconded (In Out)", "EEA Citizen", "EPM6", "Occ Pen Bereaved", "Occ Pen Amount", "Passport Number", "Leaving Date", "Payment After Leaving", "Partners NINO", "Partners Forename 1", "Partners Forename 2", "Partners Initials", "Partners Surname", "BACS Random String", "Originator Sort Code", "Recipient Sort Code", "Amount In Pence", _
                  "NILetter 2", "Gross Earnings For NICs In Period 2", "Gross Earnings For NICs YTD 2", "LEL YTD 2", "LEL to PT YTD 2", "PT to UEL YTD 2", "Employer NIC 2", "Employer NIC To Date 2", "Employee NIC 2", "Employee NIC To Date 2", _
                  "NILetter 3", "Gross Earnings For NICs In Period 3", "Gross Earnings For NICs YTD 3", "LEL YTD 3", "LEL to PT YTD 3", "PT to UEL YTD 3", "Employer NIC 3", "Employer NIC To Date 3", "Employee NIC 3", "Employee NIC To Date 3", _
                  "NILetter 4", "Gross Earnings For NICs In Period 4", "Gross Earnings For NICs YTD 4", "LEL YTD 4", "LEL to PT YTD 4", "PT to UEL YTD 4", "Employer NIC 4", "Employer NIC To Date 4", "Employee NIC 4", "Employee NIC To Date 4", _
                  "Flexibly accessing pension rights", "Flexible drawdown taxable payment", "Flexible drawdown non-taxable payment", "Pension Death Benefit", "Serious ill health lump sum", _
                  "Make and model of car 1", "Date first registered 1", "CO2 emissions 1", "Zero emissions mileage 1", "Fuel type 1", "Car identifier 1", "Amendment indicator 1", "Calculated price 1", "Date car was available from 1", "Cash equivalent of car 1", "Date car was available to 1", "Date free fuel provided 1", "Cash equivalent of fuel 1", "Date free fuel withdrawn 1", _
                  "Make and model of car 2", "Date first registered 2", "CO2 emissions 2", "Zero emissions mileage 2", "Fuel type 2", "Car identifier 2", "Amendment indicator 2", "Calculated price 2", "Date car was available from 2", "Cash equivalent of car 2", "Date car was available to 2", "Date free fuel provided 2", "Cash equivalent of fuel 2", "Date free fuel withdrawn 2"}
        ElseIf fUseTaxYearEnd >= 2020 Then
            'April 2019 - April 2020
            CSVHeaders = New String() {"PAYE Ref", "NINO", "Title", "Forename 1", "Forename 2", "Initials", "Surname", "Address 1", "Address 2", "Address 3", "Address 4", _
            "Postcode", "Country", "Birthdate", "Gender", "PayID", "PayID Changed", "Old PayID", "Irregular Emp", "Tax Code", "Week1/Month1", "Tax Regime", "Payment Date", "Late Reporting Reason", "Frequency", "Hours Worked", "Week No", "Month No", "Periods Covered ", "Taxable Pay", "Taxable Pay To Date", "Tax Deducted or Refunded", "Tax To Date", _
                         "NILetter 1", "Gross Earnings For NICs In Period 1", "Gross Earnings For NICs YTD 1", "LEL YTD 1", "LEL to PT YTD 1", "PT to UEL YTD 1", "Employer NIC 1", "Employer NIC To Date 1", "Employee NIC 1", "Employee NIC To Date 1", _
                         "Non Tax Or NI Payments", "Deds From Net Pay", "Pay After Deds", "Benefits Taxed Via Payroll", "Benefits Taxed Via Payroll YTD", "Employee Pen Cont Paid", "Employee Pen Cont Paid YTD", "Items Subject To Class 1NIC", "Employee Pen Cont Not Paid", "Employee Pen Cont Not Paid YTD", "Student Loan Recovered", "Student Loan Plan Type", "Student Loan To Date", "Postgraduate Loan Recovered", "Postgraduate Loan To Date", "Disguised Remuneration Income", _
                         "SMPYTD", "SPPYTD", "SAPYTD", "ShPPYTD", "On Strike", "Unpaid Absence", "Aggregated Earnings", "Occ Pen Indicator", "Trivial Commutation Payment", "Trivial Commutation Payment Type", "Payment To A Non Individual", "Directors NIC", "Tax Week Of Appt Of Director", "Start Date", "Start Dec", "Has Student Loan", "Has Postgraduate Loan", "Seconded (183 days or more)", "Seconded (less than 183 days)", "Seconded (In Out)", "EEA Citizen", "EPM6", "Occ Pen Bereaved", "Occ Pen Amount", "Passport Number", "Leaving Date", "Payment After Leaving", "Partners NINO", "Partners Forename 1", "Partners Forename 2", "Partners Initials", "Partners Surname", "BACS Random String", "Originator Sort Code", "Recipient Sort Code", "Amount In Pence", _
                         "NILetter 2", "Gross Earnings For NICs In Period 2", "Gross Earnings For NICs YTD 2", "LEL YTD 2", "LEL to PT YTD 2", "PT to UEL YTD 2", "Employer NIC 2", "Employer NIC To Date 2", "Employee NIC 2", "Employee NIC To Date 2", _
                         "NILetter 3", "Gross Earnings For NICs In Period 3", "Gross Earnings For NICs YTD 3", "LEL YTD 3", "LEL to PT YTD 3", "PT to UEL YTD 3", "Employer NIC 3", "Employer NIC To Date 3", "Employee NIC 3", "Employee NIC To Date 3", _
                         "NILetter 4", "Gross Earnings For NICs In Period 4", "Gross Earnings For NICs YTD 4", "LEL YTD 4", "LEL to PT YTD 4", "PT to UEL YTD 4", "Employer NIC 4", "Employer NIC To Date 4", "Employee NIC 4", "Employee NIC To Date 4", _
                         "Flexibly accessing pension rights", "Flexible drawdown taxable payment", "Flexible drawdown non-taxable payment", "Pension Death Benefit", "Serious ill health lump sum", _
            "Make and model of car 1", "CO2 emissions 1", "Fuel type 1", "Car identifier 1", "Amendment indicator 1", "Calculated price 1", "Date car was available from 1", "Cash equivalent of car 1", "Date car was available to 1", "Date free fuel provided 1", "Cash equivalent of fuel 1", "Date free fuel withdrawn 1", _
            "Make and model of car 2", "CO2 emissions 2", "Fuel type 2", "Car identifier 2", "Amendment indicator 2", "Calculated price 2", "Date car was available from 2", "Cash equivalent of car 2", "Date car was available to 2", "Date free fuel provided 2", "Cash equivalent of fuel 2", "Date free fuel withdrawn 2"}
        ElseIf fUseTaxYearEnd = 2019 Then
            'April 2018 - April 2019
            CSVHeaders = New String() {"NINO", "Title", "Forename 1", "Forename 2", "Initials", "Surname", "Address 1", "Address 2", "Address 3", "Address 4", _
            "Postcode", "Country", "Birthdate", "Gender", "PayID", "PayID Changed", "Old PayID", "Irregular Emp", "Tax Code", "Week1/Month1", "Tax Regime", "Payment Date", "Late Reporting Reason", "Frequency", "Hours Worked", "Week No", "Month No", "Periods Covered ", "Taxable Pay", "Taxable Pay To Date", "Tax Deducted or Refunded", "Tax To Date", _
                         "NILetter 1", "Gross Earnings For NICs In Period 1", "Gross Earnings For NICs YTD 1", "LEL YTD 1", "LEL to PT YTD 1", "PT to UEL YTD 1", "Employer NIC 1", "Employer NIC To Date 1", "Employee NIC 1", "Employee NIC To Date 1", _
                         "Non Tax Or NI Payments", "Deds From Net Pay", "Pay After Deds", "Benefits Taxed Via Payroll", "Benefits Taxed Via Payroll YTD", "Employee Pen Cont Paid", "Employee Pen Cont Paid YTD", "Items Subject To Class 1NIC", "Employee Pen Cont Not Paid", "Employee Pen Cont Not Paid YTD", "Student Loan Recovered", "Student Loan Plan Type", "Student Loan To Date", _
                         "SMPYTD", "SPPYTD", "SAPYTD", "ShPPYTD", "On Strike", "Unpaid Absence", "Aggregated Earnings", "Occ Pen Indicator", "Trivial Commutation Payment", "Trivial Commutation Payment Type", "Payment To A Non Individual", "Directors NIC", "Tax Week Of Appt Of Director", "Start Date", "Start Dec", "Has Student Loan", "Seconded (183 days or more)", "Seconded (less than 183 days)", "Seconded (In Out)", "EEA Citizen", "EPM6", "Occ Pen Bereaved", "Occ Pen Amount", "Passport Number", "Leaving Date", "Payment After Leaving", "Partners NINO", "Partners Forename 1", "Partners Forename 2", "Partners Initials", "Partners Surname", "BACS Random String", "Originator Sort Code", "Recipient Sort Code", "Amount In Pence", _
                         "NILetter 2", "Gross Earnings For NICs In Period 2", "Gross Earnings For NICs YTD 2", "LEL YTD 2", "LEL to PT YTD 2", "PT to UEL YTD 2", "Employer NIC 2", "Employer NIC To Date 2", "Employee NIC 2", "Employee NIC To Date 2", _
                         "NILetter 3", "Gross Earnings For NICs In Period 3", "Gross Earnings For NICs YTD 3", "LEL YTD 3", "LEL to PT YTD 3", "PT to UEL YTD 3", "Employer NIC 3", "Employer NIC To Date 3", "Employee NIC 3", "Employee NIC To Date 3", _
                         "NILetter 4", "Gross Earnings For NICs In Period 4", "Gross Earnings For NICs YTD 4", "LEL YTD 4", "LEL to PT YTD 4", "PT to UEL YTD 4", "Employer NIC 4", "Employer NIC To Date 4", "Employee NIC 4", "Employee NIC To Date 4", _
                         "Flexibly accessing pension rights", "Flexible drawdown taxable payment", "Flexible drawdown non-taxable payment", "Pension Death Benefit", "Serious ill health lump sum", _
            "Make and model of car 1", "CO2 emissions 1", "Fuel type 1", "Car identifier 1", "Amendment indicator 1", "Calculated price 1", "Date car was available from 1", "Cash equivalent of car 1", "Date car was available to 1", "Date free fuel provided 1", "Cash equivalent of fuel 1", "Date free fuel withdrawn 1", _
            "Make and model of car 2", "CO2 emissions 2", "Fuel type 2", "Car identifier 2", "Amendment indicator 2", "Calculated price 2", "Date car was available from 2", "Cash equivalent of car 2", "Date car was available to 2", "Date free fuel provided 2", "Cash equivalent of fuel 2", "Date free fuel withdrawn 2", "PAYE Ref", "Disguised Remuneration Income"}
        Else
            ' Only 2019 has its own list, since that branch tests for equality. That list has no
            ' postgraduate loan columns and places PAYE Ref and Disguised Remuneration Income at
            ' the end instead of the start. Any year before 2019 returns Nothing, so callers must
            ' check for Nothing before reading the array.
            CSVHeaders = Nothing
        End If
    End Function
End Class
