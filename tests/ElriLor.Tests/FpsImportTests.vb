Imports System.IO
Imports NPOI.XSSF.UserModel
Imports ElriLor
Imports Xunit

''' <summary>
''' The FPS job as 017's RefsCol runs it through cFPSImport: a payroll spreadsheet is validated
''' (ProcessSheet2013) and turned into the FPS document for its payroll (GenerateFileForSinglePR).
''' </summary>
Public Class FpsImportTests
    Implements IDisposable

    ''' <summary>
    ''' A separate folder per test instance, so exception files and generated FPS files never mix
    ''' between tests.
    ''' </summary>
    Private ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "ElriLorTests" & Guid.NewGuid().ToString("N"))
    ''' <summary>The repository's data folder.</summary>
    Private ReadOnly Data As String
    ''' <summary>
    ''' The FPS namespace written into Settings.xml. The first test binds it to r, so the two must
    ''' match or its XPath queries find nothing.
    ''' </summary>
    Private Const NS As String = "http://www.govtalk.gov.uk/taxation/PAYE/RTI/FullPaymentSubmission/25-26/1"

    ''' <summary>
    ''' The headings row. Values from Emp line up with these by position, 30 columns each. Not
    ''' ReadOnly because EachNILetterLineIsCalculated appends more headings. xUnit builds a fresh
    ''' instance per test, so that change never reaches the others.
    ''' </summary>
    Private Hdrs As String() = {"NINO", "Title", "Forename 1", "Surname", "Address 1", "Address 2", "Postcode",
        "Birthdate", "Gender", "PayID", "Taxable Pay To Date", "Tax To Date", "Frequency", "Payment Date", "Month No",
        "Periods Covered", "Hours Worked", "Tax Code", "Taxable Pay", "Tax Ded/Ref", "NILetter 1",
        "Gross Earnings For NICs In Period 1", "Gross Earnings For NICs YTD 1", "LEL YTD 1", "LEL to PT YTD 1",
        "PT to UEL YTD 1", "Total NIC 1", "Total NIC To Date 1", "Employee Conts 1", "Employee Conts To Date 1"}

    ''' <summary>
    ''' Pay fills both Taxable Pay and Gross Earnings For NICs In Period 1, and TPTD fills both the
    ''' to-date taxable pay and the NIC-earnings year to date. The payment is dated 30/06/2025,
    ''' month 3, tax code 1257L, letter A, with fixed to-date NIC figures.
    ''' </summary>
    Private Shared Function Emp(NINO As String, Fore As String, Sur As String, PayID As String, TPTD As String, TaxTD As String, Pay As String, Tax As String) As String()
        Return {NINO, "Mr", Fore, Sur, "1 High Street", "Newtown", "AB1 2CD", "01/01/1980", "M", PayID, TPTD, TaxTD, "M1",
                "30/06/2025", "3", "1", "C", "1257L", Pay, Tax, "A", Pay, TPTD, "1599.00", "1449.00", "5952.00", "300.00", "900.00", "200.00", "600.00"}
    End Function

    Public Sub New()
        Directory.CreateDirectory(Dir)
        ' The settings the program keeps under its data folder (Properties.xmlPath), laid out as the
        ' program names them.
        Dim Xml As String = Dir & "\Settings\xml\"
        Directory.CreateDirectory(Xml)
        Dim Root As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        ' Walks up from the test binary folder until a data\RegExps.xml is found. If none exists,
        ' Parent eventually returns Nothing and the loop throws.
        Do Until File.Exists(Path.Combine(Root.FullName, "data", "RegExps.xml"))
            Root = Root.Parent
        Loop
        Data = Path.Combine(Root.FullName, "data")
        File.Copy(Path.Combine(Data, "RegExps.xml"), Xml & "RegExps.xml")
        ' FPS gets one namespace from 2025-04-06, the start of the tax year that UseTaxYearEnd
        ' 2026 names.
        File.WriteAllText(Xml & "Settings.xml", "<HSDRTI><ForceSplit>5000</ForceSplit><NamesSpaces><FPS StartDate=""2025-04-06"">" & NS & "</FPS></NamesSpaces></HSDRTI>")
        File.WriteAllText(Xml & "UserSettings.xml", "<HSDRTI/>")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Also removes Payroll.xlsx, the exceptions file and generated FPS files.
        Directory.Delete(Dir, True)
    End Sub

    ''' <summary>
    ''' Each call overwrites Payroll.xlsx (FileMode.Create), with Hdrs as row 0. Hdrs(C) is indexed
    ''' for every cell, so a row longer than Hdrs throws.
    ''' </summary>
    Private Function Sheet(ParamArray Rows As String()()) As String
        Dim F As String = Path.Combine(Dir, "Payroll.xlsx")
        Dim WB As New XSSFWorkbook
        Dim WS = WB.CreateSheet("FPS")
        Dim DateStyle = WB.CreateCellStyle()
        DateStyle.DataFormat = WB.CreateDataFormat().GetFormat("dd/mm/yyyy")
        Dim All As New List(Of String()) From {Hdrs}
        All.AddRange(Rows)
        For R As Integer = 0 To All.Count - 1
            Dim SR = WS.CreateRow(R)
            For C As Integer = 0 To All(R).Length - 1
                Dim Cell = SR.CreateCell(C)
                ' Dates are date cells, as a payroll program writes them.
                If R > 0 AndAlso (Hdrs(C) = "Birthdate" OrElse Hdrs(C) = "Payment Date") Then
                    ' A date that does not match dd/MM/yyyy throws here. "01/01/1980" becomes 1
                    ' January 1980, and DateStyle makes the cell display it as a date.
                    Cell.SetCellValue(Date.ParseExact(All(R)(C), "dd/MM/yyyy", Nothing))
                    Cell.CellStyle = DateStyle
                Else
                    ' Every other value, amounts included, is stored as a text cell.
                    Cell.SetCellValue(All(R)(C))
                End If
            Next
        Next
        Using FS As New FileStream(F, FileMode.Create)
            WB.Write(FS, False)
        End Using
        Return F
    End Function

    ''' <summary>An importer set up as RefsCol.SetImporter and Validate, then FPS13, set it, with the payroll's sender details.</summary>
    Private Function Importer() As cFPSImport
        ' The importer and every setting it reads are prepared afresh for each test.
        Dim Imp As New cFPSImport
        Imp.AppDataPath = Dir
        Imp.FPSFolder = Dir & Path.DirectorySeparatorChar
        Imp.PRODNM = "RTI" : Imp.PRODVER = "1.0"
        ' MoveFPS does nothing, so generated files stay in Dir, where the first test loads them.
        Imp.MoveFPS = Sub()
                      End Sub
        ' FN returns the bare name and the function returns the full path in Dir. The test
        ' rebuilds the path from Files(0) the same way.
        Imp.NextFileName = Function(Typ As String, PN As String, ByRef FN As String) As String
                               FN = Typ & " " & PN & ".xml"
                               Return Path.Combine(Dir, FN)
                           End Function
        ' Fixed sender and payroll details. The office number "123" is what the first test finds
        ' in the TaxOfficeNumber key.
        Imp.LoadPRData = Sub(ByRef i As Integer, ByRef SN As String, ByRef SP As String, ByRef HOR As String, ByRef HON As String, ByRef PN As String, ByRef tr As String, ByRef A1 As String, ByRef A2 As String, ByRef A3 As String, ByRef A4 As String, ByRef PC As String, ByRef CT As String, ByRef CF1 As String, ByRef CF2 As String, ByRef CS As String, ByRef CTN As String, ByRef ST As String, ByRef ECON As String, ByRef SAUTR As String, ByRef COTAXRef As String)
                             SN = "ISV123" : SP = "testing1" : HOR = "AB45678" : HON = "123" : PN = "Main" : tr = "123PA00045678"
                             CF1 = "Jane" : CS = "Payne" : CTN = "01234567890" : ST = "Employer"
                         End Sub
        ' An empty lookup, so no PayID is matched in advance.
        Imp.PayrollIDLookup = New Dictionary(Of String, String)
        Imp.PB = New ProgressBar
        Imp.Lbl = New Label
        Imp.GenPB = New ProgressBar
        Imp.GenLbl = New Label
        Imp.Sheet = 1
        Imp.Verbose = False
        ' Exceptions go to a file in Dir, which Exceptions() reads back.
        Imp.FPS_ExceptionsToFile = True
        Imp.FPS_ExceptionsFolder = Dir
        ' UseTaxYearEnd and SetRTY are both given 2026.
        Imp.UseTaxYearEnd = 2026
        Imp.SetRTY(2026)
        Return Imp
    End Function

    <Fact>
    Public Sub PayrollSheetBecomesFpsWithIRmarkAndItsFigures()
        Dim F As String = Sheet(Emp("AB123456C", "John", "Smith", "E001", "9000.00", "1200.00", "3000.00", "400.00"),
                                Emp("CE654321A", "Amir", "Khan", "E002", "6000.00", "600.00", "2000.00", "200.00"))
        Dim Imp As cFPSImport = Importer()

        ' On failure, the exception lines become the assertion message.
        Assert.True(Imp.ProcessSheet2013(Nothing, F, False, False), String.Join(vbLf, Exceptions()))
        Dim Conts() As String = Nothing, SubRC() As Integer = Nothing
        ' As FPS13's Generate button hands the validated rows on for its payroll.
        Dim Files() As String = Imp.GenerateFileForSinglePR(1, CInt(Imp.RC), Conts, SubRC)

        Assert.Equal(1, Files.Length)
        Dim Doc As New XmlDocument
        Doc.Load(Path.Combine(Dir, Files(0)))
        Dim M As New XmlNamespaceManager(Doc.NameTable)
        M.AddNamespace("g", "http://www.govtalk.gov.uk/CM/envelope")
        M.AddNamespace("r", NS)
        Dim Mark As XmlNode = Doc.SelectSingleNode("//r:IRheader/r:IRmark", M)
        Assert.NotNull(Mark)
        ' The mark in the file must equal the importer's own GenIRMark(0).
        Assert.Equal(Imp.GenIRMark(0), Mark.InnerText)
        Assert.Equal(28, Mark.InnerText.Length)
        Assert.Equal("123", Doc.SelectSingleNode("//g:Keys/g:Key[@Type='TaxOfficeNumber']", M).InnerText)

        Dim Emps As XmlNodeList = Doc.SelectNodes("//r:FullPaymentSubmission/r:Employee", M)
        Assert.Equal(2, Emps.Count)
        Dim Sum As Decimal = 0
        For Each E As XmlNode In Emps
            Dim NINO As String = E.SelectSingleNode("r:EmployeeDetails/r:NINO", M).InnerText
            Dim Pay As XmlNode = E.SelectSingleNode("r:Employment/r:Payment", M)
            Dim ToDate As XmlNode = E.SelectSingleNode("r:Employment/r:FiguresToDate", M)
            ' Case Else still asserts the NINO, so an unexpected employee fails the test.
            Select Case NINO
                Case "AB123456C"
                    Assert.Equal("3000.00", Pay.SelectSingleNode("r:TaxablePay", M).InnerText)
                    Assert.Equal("400.00", Pay.SelectSingleNode("r:TaxDeductedOrRefunded", M).InnerText)
                    Assert.Equal("9000.00", ToDate.SelectSingleNode("r:TaxablePay", M).InnerText)
                    Assert.Equal("1200.00", ToDate.SelectSingleNode("r:TotalTax", M).InnerText)
                Case Else
                    Assert.Equal("CE654321A", NINO)
                    Assert.Equal("2000.00", Pay.SelectSingleNode("r:TaxablePay", M).InnerText)
            End Select
            Sum += CDec(Pay.SelectSingleNode("r:TaxablePay", M).InnerText)
        Next
        ' The two period payments, 3000.00 + 2000.00, add up to 5000.
        Assert.Equal(5000D, Sum)
    End Sub

    <Fact>
    Public Sub SheetWithBadNinoIsReportedNotGenerated()
        Dim F As String = Sheet(Emp("AB123456C", "John", "Smith", "E001", "9000.00", "1200.00", "3000.00", "400.00"),
                                Emp("QQ12345", "Amir", "Khan", "E002", "6000.00", "600.00", "2000.00", "200.00"))
        Dim Imp As cFPSImport = Importer()

        Assert.False(Imp.ProcessSheet2013(Nothing, F, False, False))
        Dim Excs As String() = Exceptions()
        Assert.Single(Excs, Function(L) L.Contains("Invalid [NI Number] field."))
        ' Rows stays Nothing when validation fails, so nothing can be generated.
        Assert.Null(Imp.Rows)
    End Sub

    <Fact>
    Public Sub ScottishCodeWithABadRemainderIsReported()
        Dim Row As String() = Emp("AB123456C", "John", "Smith", "E001", "9000.00", "1200.00", "3000.00", "400.00")
        ' Only the Tax Code cell differs from a row that the first test shows is accepted.
        Row(Array.IndexOf(Hdrs, "Tax Code")) = "S12X"
        Assert.False(Importer().ProcessSheet2013(Nothing, Sheet(Row), False, False))
        Assert.Single(Exceptions(), Function(L) L.Contains("Invalid [Tax Code] field."))
    End Sub

    <Fact>
    Public Sub EachNILetterLineIsCalculated()
        ' Letters A and M take the same employee rates, so the same pay on lines 1 and 2 gives the
        ' same contributions; the sheet's own line 2 figure (0.00) is replaced.
        Dim Extra As String() = {"NILetter 2", "Gross Earnings For NICs In Period 2", "Employee Conts 2",
            "Prev Employee NIC To Date 1", "Prev Employee NIC To Date 2", "Prev Employee NIC To Date 3", "Prev Employee NIC To Date 4",
            "Prev Employer NIC To Date 1", "Prev Employer NIC To Date 2", "Prev Employer NIC To Date 3", "Prev Employer NIC To Date 4"}
        ' 30 Emp values plus 11 extras give 41 cells, matching Hdrs once Extra is appended.
        Dim Row As String() = Emp("AB123456C", "John", "Smith", "E001", "9000.00", "1200.00", "3000.00", "400.00").
            Concat({"M", "3000.00", "0.00", "", "", "", "", "", "", "", ""}).ToArray()
        Dim Imp As cFPSImport = Importer()
        Imp.CalcNI = True
        Imp.RatesFile = Path.Combine(Data, "TaxRates.xml")
        ' Must come before Sheet(Row) below, because Sheet indexes Hdrs for every cell of the row.
        Hdrs = Hdrs.Concat(Extra).ToArray()

        Assert.True(Imp.ProcessSheet2013(Nothing, Sheet(Row), False, False), String.Join(vbLf, Exceptions()))
        Dim P = Imp.Rows(0).Payts(0)
        Assert.NotEqual("0.00", P.EtNILnVEmpeeContribns(2))
        Assert.Equal(P.EtNILnVEmpeeContribns(1), P.EtNILnVEmpeeContribns(2))
    End Sub

    <Fact>
    Public Sub MergingAnFpsWithNoEmployeesKeepsTheRowsBefore()
        Dim Imp As cFPSImport = Importer()
        Assert.True(Imp.ProcessSheet2013(Nothing, Sheet(Emp("AB123456C", "John", "Smith", "E001", "9000.00", "1200.00", "3000.00", "400.00"),
                                                        Emp("CE654321A", "Amir", "Khan", "E002", "6000.00", "600.00", "2000.00", "200.00")), False, False))
        Dim Empty As String = Path.Combine(Dir, "Empty.xml")
        ' Carries EmpRefs but no Employee elements.
        File.WriteAllText(Empty, "<FullPaymentSubmission><EmpRefs><OfficeNo>123</OfficeNo><PayeRef>AB45678</PayeRef></EmpRefs></FullPaymentSubmission>")
        ' As the automatic folder import merges each further file into the rows it holds.
        Assert.True(Imp.ProcessSheet2013(Nothing, Empty, True, False, True))
        ' The two rows from the spreadsheet remain after the empty file is merged.
        Assert.Equal(2, Imp.Rows.Length)
    End Sub

    ''' <summary>The exceptions file the import writes (FPS_ExceptionsToFile), without its heading line.</summary>
    Private Function Exceptions() As String()
        ' The file name is fixed. A missing file gives an empty array, Skip(1) drops the heading
        ' line, and the one-line assertions count what remains.
        Dim F As String = Path.Combine(Dir, "Payroll Exceptions.csv")
        If Not File.Exists(F) Then Return New String() {}
        Return File.ReadAllLines(F).Skip(1).ToArray()
    End Function

End Class
