' Imports employer payment summary records from a spreadsheet, a delimited text file or XML, turns
' each record into an EPSRow, checks it, and writes one XML document per chosen row before passing
' the documents to a submitter. For sheets and CSV files, LoadFormats2013 builds the DCols field
' table and the Keys index, a header loader registers each source column through AddSSCol, the
' pairing dialog fills gaps when PerfectMatch fails, and GetData2013 reads the rows through
' GetRow2013 and the GetCellData helpers. XML input goes through ProcessXML2013 and ImportXML
' instead, and can be appended file by file and then checked together with ValidateMerged.
' GenerateFile then runs SetRTY, OpenObj and CloseFile for each selected row, and CloseFile grows
' the Gen* arrays in step with the file list that AutoSub and SubmitXML pass on. The
' column-mapping state (DC, SC, SCols, DCols, Keys) and Rows, RC and SkipVal are shared fields, so
' a load has to finish before generation starts.
Imports VELROLIXBase
Imports VELROLIXBase.ColMatching
Imports HmrcRtiXml
Imports Microsoft.Office.Interop
Imports Microsoft.VisualBasic.Compatibility

''' <summary>
''' Call order matters: ProcessSheet2013, ProcessXML2013 or ProcessData must fill Rows before
''' GenerateFile, and GenerateFile must run before AutoSub, because AutoSub submits the GenClass,
''' GenIRMark and related arrays that CloseFile fills.
''' </summary>
Public Class cEPSBulkImport
    Inherits _IImport

    ''' <summary>
    ''' Together with UsePAYERefFromSS, this decides UsePR each time CSVHeaders, Validation2013 or
    ''' MakePRCol runs.
    ''' </summary>
    Public IsAuto As Boolean
    ''' <summary>
    ''' Optional; while it is Nothing, IsCancelled never throws and generation cannot be stopped
    ''' part way.
    ''' </summary>
    Public Canceller As Canceller = Nothing

    ''' <summary>
    ''' Cancels by throwing a plain Exception, so the caller's loop unwinds. GenerateXML2013 checks
    ''' before and after each document, so any documents already saved for earlier rows stay on
    ''' disk.
    ''' </summary>
    Public Sub IsCancelled()
        If Not Canceller Is Nothing Then
            If Canceller.IsCancelled Then
                ' throw exception
                Throw New Exception("Cancelled")
            End If
        End If
    End Sub

    '##WRITECODE##
    Friend FPS_ExceptionsFolder As String

    ''' <summary>
    ''' Set only by the constructor. GetData2013 opens a connection from it, GetRow2013 looks up
    ''' payroll details with it, and ProcessSheet2013 passes it to the XML import.
    ''' </summary>
    Private m_DataCon As AlveNia.DataConnection

    ''' <summary>
    ''' Called with True once per generated document, after the document has been saved and its
    ''' results recorded.
    ''' </summary>
    Public CallFileProg As [Delegate].IncFileProg
    Public SenderID As String   ' uniq identifier of sending software (agent or employer doing there own or haven't been given one when they registered for PAYE XML)
    '##WRITECODE##
    Public CDGOpen As OpenFileDialog

    ''' <summary>
    ''' This property and the ones like it below hold no value of their own; each reads and writes
    ''' the matching member of Properties, so a value set here is stored there and not in this
    ''' instance.
    ''' </summary>
    Public Property AppDataPath As String
        Get
            Return Properties.AppDataPath
        End Get
        Set(ByVal value As String)
            Properties.AppDataPath = value
        End Set
    End Property

    Public Property APP_REF As String
        Get
            Return Properties.APP_REF
        End Get
        Set(ByVal value As String)
            Properties.APP_REF = value
        End Set
    End Property

    Public Property IsVista As Boolean
        Get
            Return Properties.IsVista
        End Get
        Set(ByVal value As Boolean)
            Properties.IsVista = value
        End Set
    End Property

    ' R for normal T for test B for Both
    Public Property SubTyp As String
        Get
            Return Properties.SubTyp
        End Get
        Set(ByVal value As String)
            Properties.SubTyp = value
        End Set
    End Property

    ''' <summary>
    ''' Invoked by GenerateFile before any document is written, so it must be assigned first;
    ''' calling a delegate field that is Nothing throws.
    ''' </summary>
    Public MoveEPS As MoveEPS
    Public SubmitStatistics As VELROLIXSubmitter.Misc.SubmitStatistics
    Public MoveReceipt As VELROLIXSubmitter.Misc.MoveReceipt

    ''' <summary>
    ''' When this is empty, CloseFile fills it with the folder part of the first generated file
    ''' path. AutoSub and SubmitXML then pass it on for IR mark checks and submission.
    ''' </summary>
    Public Property EPSFolder As String
        Get
            Return Properties.EPSFolder
        End Get
        Set(ByVal value As String)
            Properties.EPSFolder = value
        End Set
    End Property

    Public Property PRODNM As String
        Get
            Return Properties.PRODNM
        End Get
        Set(ByVal value As String)
            Properties.PRODNM = value
        End Set
    End Property

    Public Property PRODVER As String
        Get
            Return Properties.PRODVER
        End Get
        Set(ByVal value As String)
            Properties.PRODVER = value
        End Set
    End Property

    Public Property SetYearFlag As Boolean
        Get
            Return Properties.SetYearFlag
        End Get
        Set(ByVal value As Boolean)
            Properties.SetYearFlag = value
        End Set
    End Property

    Public Property CurrentTaxYearStartDate As Date
        Get
            Return Properties.CurrentTaxYearStartDate
        End Get
        Set(ByVal value As Date)
            Properties.CurrentTaxYearStartDate = value
        End Set
    End Property

    ''' <summary>
    ''' CloseFile calls this for each document. It takes the returned value as the full path and
    ''' subtracts the length of the third argument from it to get the folder.
    ''' </summary>
    Public NextFileName As NextFileName
    ''' <summary>
    ''' GenBody2013 calls this with the numeric payroll ID and receives sender credentials, office
    ''' references and contact details through its ByRef arguments, so the argument order has to
    ''' match its declaration.
    ''' </summary>
    Public LoadPRData As LoadPRData

    ''' <summary>
    ''' Recomputed as IsAuto OrElse UsePAYERefFromSS at the start of each validation pass;
    ''' Validation2013NoMsg forces it to False.
    ''' </summary>
    Private UsePR As Boolean

    ''' <summary>
    ''' Maps a PAYE reference string to a payroll ID string. GetPRID returns "" when the dictionary
    ''' is Nothing or the key is absent, and MakePRCol reports that empty PRID as an unmatched PAYE
    ''' ref.
    ''' </summary>
    Public PayrollIDLookup As Dictionary(Of String, String)

    ''' <summary>
    ''' Passed to TextFieldParser.SetDelimiters for CSV input; spreadsheet input is exported to a
    ''' comma-delimited file, so it ignores this setting.
    ''' </summary>
    Public CSV_Delimeter As String
    ''' <summary>
    ''' True means the first CSV line names the columns. False means the columns are taken in the
    ''' fixed order from CSVHeaders and every line is data.
    ''' </summary>
    Public CSV_IncHdrs As Boolean
    ''' <summary>
    ''' Format that GenDateString uses to read date cells from CSV input; spreadsheet dates are
    ''' formatted in Excel before export instead.
    ''' </summary>
    Public CSV_DateForm As String
    ''' <summary>
    ''' Sets HasFieldsEnclosedInQuotes, so quoted fields may contain the delimiter.
    ''' </summary>
    Public CSV_DataEnc As Boolean = True

    ''' <summary>
    ''' ProcessSheet2013 and ProcessData replace it with the new rows sorted by PRID, and ImportXML
    ''' appends one unsorted row per XML file. GenerateXML2013 indexes it with the numbers held as
    ''' strings in PI.
    ''' </summary>
    Public Rows() As EPSRow = Nothing       ' content of the xml file

    ' Date Header info
    Public RC As Long

    Public EPS_YEAR As String
    ''' <summary>
    ''' RTY and PerEnd are written by SetRTY and read by GenBody2013, so SetRTY has to run for a row
    ''' before that row's document is built.
    ''' </summary>
    Private RTY As String
    Private PerEnd As String
    Private relatedTaxYear As String
    Private mretDate As String
    Public QuestionsAndDeclarations As Boolean
    Public FreeOfTaxPaymentsMadeToEmployee As Boolean
    Public ExpensesVouchersOrBenefitsFromOthers As Boolean
    Public PersonEmployeedOutsideUKWorkedFor30DaysOrMore As Boolean
    Public PayToSomeoneElse As Boolean
    Public P11DFormsDue As Boolean
    Public ServiceCompany As Boolean
    Public NotSetQuestionsAndDeclarations As Boolean
    Public NotSetFreeOfTaxPaymentsMadeToEmployee As Boolean
    Public NotSetExpensesVouchersOrBenefitsFromOthers As Boolean
    Public NotSetPersonEmployeedOutsideUKWorkedFor30DaysOrMore As Boolean
    Public NotSetPayToSomeoneElse As Boolean
    Public NotSetP11DFormsDue As Boolean
    Public NotSetServiceCompany As Boolean

    ''' <summary>
    ''' These arrays run in parallel, one slot per generated document in FN order. CloseFile sizes
    ''' them to the document count of the latest GenerateXML2013 run, KeepFlagged trims them in
    ''' AutoSub, and SubmitXML hands them to the submitter.
    ''' </summary>
    Public GenIRMark() As String
    Public GenClass() As String
    Public GenMinDt() As String
    Public GenMaxDt() As String
    Public GenOffRef() As String
    Public GenOffNo() As String
    Public Stats() As VELROLIXSubmitter.SubmitterStats
    ''' <summary>
    ''' SubmitXML sets this to the receipt file names when at least one submission result is True.
    ''' </summary>
    Public RecFile() As String
    ''' <summary>
    ''' Taken from SkipValidation when a load starts. When True, full validation is replaced by
    ''' MakePRCol's PAYE-ref checks, and the sheet path creates no exceptions file.
    ''' </summary>
    Private SkipVal As Boolean = False

    ''' <summary>
    ''' Index passed to Worksheets.Item when a workbook is opened; it applies only to spreadsheet
    ''' input.
    ''' </summary>
    Public Sheet As Integer
    ''' <summary>
    ''' A zero-based field index. When it is above -1, ValidRow keeps a row only if that field reads
    ''' as true through SToB. Each header loader resets it to -1.
    ''' </summary>
    Public HSCol As Integer = -1
    Public BHCol As Integer = -1

    ''' <summary>
    ''' The number of entries in DCols. LoadFormats2013 resets it to 0, each Add*Frmt call advances
    ''' it, and PopLists and GetResData loop up to it.
    ''' </summary>
    Private DC As Integer
    ''' <summary>
    ''' One entry per non-empty source header. ColId is the 1-based source position, and FID is the
    ''' matching DCols index or -1 when no field matched.
    ''' </summary>
    Private SCols() As VELROLIXBase.SpreadsheetCols
    ''' <summary>
    ''' The number of entries in SCols; AddSSCol uses it as the next free slot.
    ''' </summary>
    Private SC As Integer
    ''' <summary>
    ''' Collection from an upper-cased internal field name to its DCols index, used by GetCellData
    ''' and its variants. ProcessSheet2013 and ProcessData set it to Nothing at the end, so those
    ''' lookups only work during a load.
    ''' </summary>
    Private Keys As Collection
    ''' <summary>
    ''' When True, AutoSub skips the IR mark check and submits every file.
    ''' </summary>
    Public BypassCheck As Boolean = False


    ' structure containing data from the EPS header section
    Public Structure EPSRow
        Public PRID As String
        Public PRName As String
        Public PayeRef As String
        Public NoPaymentForPeriod As String
        Public NoPaymentDateFrom As String
        Public NoPaymentDateTo As String
        Public PeriodOfInactivityFrom As String
        Public PeriodOfInactivityTo As String
        Public EmpAllceInd As String
        Public TaxMonth As String
        Public SMPRecoveredYTD As String
        Public SPPRecoveredYTD As String
        Public SAPRecoveredYTD As String
        Public ShPPRecoveredYTD As String
        Public SPBPRecoveredYTD As String
        Public SNCPRecoveredYTD As String
        Public NICCompensationOnSMPYTD As String
        Public NICCompensationOnSPPYTD As String
        Public NICCompensationOnSAPYTD As String
        Public NICCompensationOnShPPYTD As String
        Public NICCompensationOnSPBPYTD As String
        Public NICCompensationOnSNCPYTD As String
        Public CISDeductionsSufferedYTD As String
        Public AccountHoldersName As String
        Public AccountNo As String
        Public SortCode As String
        Public BuildingSocRef As String
        Public FinalSubmission As String
        Public SchemeCeased As String
        Public CeasedDate As String
        Public TaxYearEndDate As String
        Public ALLevyDueYTD As String
        Public ALAnnualAllce As String
        Public ALTaxMonth As String
        Public DMSAAgri As String
        Public DMSAFish As String
        Public DMSARoadT As String
        Public DMSANonApp As String
        Public DMSAAmt As String
        Public DMSAInd As String
        Public COTaxRef As String
    End Structure


    ''' <summary>
    ''' Wraps a string so that its Matcher method can serve as a predicate, comparing with VB's =
    ''' operator.
    ''' </summary>
    Private Class StringFdr
        Public Str As String
        Public Sub New(ByVal S As String)
            Str = S
        End Sub
        Public Function Matcher(ByVal S As String) As Boolean
            Return S = Str
        End Function
    End Class

    ''' <summary>
    ''' Orders rows by PRID with String.Compare, so rows whose PAYE ref found no payroll ("" PRID)
    ''' sort ahead of matched ones.
    ''' </summary>
    Private Class EPSComp
        Inherits Collections.Generic.Comparer(Of EPSRow)

        Public Overrides Function Compare(ByVal x As EPSRow, ByVal y As EPSRow) As Integer
            Return String.Compare(x.PRID, y.PRID)
        End Function
    End Class

    ''' <summary>
    ''' R must not be Nothing, because Array.Sort throws on a null array. The sort is not stable, so
    ''' rows sharing a PRID may not keep their file order.
    ''' </summary>
    Private Sub sortRows(ByVal R() As EPSRow)
        Array.Sort(R, New EPSComp)
    End Sub

    ''' <summary>
    ''' Builds the field table: each call adds one internal field name and the source headers
    ''' accepted for it. The entries added with AddDFrmt are the fields GetRow2013 reads through
    ''' GetCellDataDt, and the AddCFrmt entries are the ones it reads with £ stripping. Keys maps
    ''' each internal name back to its DCols position.
    ''' </summary>
    Private Sub LoadFormats2013()
        DC = 0
        Keys = New Collection
        ' MATCH column NAMES with EPS file (Some columns match more than one possible name)
        AddFrmt(DCols, DC, Keys, "PayeRef", New String() {"PayeRef"})
        AddDFrmt(DCols, DC, Keys, "TaxYearEndDate", New String() {"TaxYearEndDate"})
        AddFrmt(DCols, DC, Keys, "TaxMonth", New String() {"TaxMonth"})
        AddFrmt(DCols, DC, Keys, "NoPaymentForPeriod", New String() {"NoPaymentForPeriod"})
        AddDFrmt(DCols, DC, Keys, "NoPaymentDateFrom", New String() {"NoPaymentDateFrom"})
        AddDFrmt(DCols, DC, Keys, "NoPaymentDateTo", New String() {"NoPaymentDateTo"})
        AddDFrmt(DCols, DC, Keys, "PeriodOfInactivityFrom", New String() {"PeriodOfInactivityFrom"})
        AddDFrmt(DCols, DC, Keys, "PeriodOfInactivityTo", New String() {"PeriodOfInactivityTo"})
        AddFrmt(DCols, DC, Keys, "EmpAllceInd", New String() {"EmpAllceInd"})
        AddCFrmt(DCols, DC, Keys, "SMPRecoveredYTD", New String() {"SMPRecoveredYTD", "SMPRecovered"})
        AddCFrmt(DCols, DC, Keys, "SPPRecoveredYTD", New String() {"SPPRecoveredYTD", "SPPRecovered"})
        AddCFrmt(DCols, DC, Keys, "SAPRecoveredYTD", New String() {"SAPRecoveredYTD", "SAPRecovered"})
        AddCFrmt(DCols, DC, Keys, "ShPPRecoveredYTD", New String() {"ShPPRecoveredYTD", "ShPPRecovered"})
        AddCFrmt(DCols, DC, Keys, "SPBPRecoveredYTD", New String() {"SPBPRecoveredYTD", "SPBPRecovered"})
        AddCFrmt(DCols, DC, Keys, "SNCPRecoveredYTD", New String() {"SNCPRecoveredYTD", "SNCPRecovered"})
        AddCFrmt(DCols, DC, Keys, "NICCompensationOnSMPYTD", New String() {"NICCompensationOnSMPYTD", "NICCompensationOnSMP"})
        AddCFrmt(DCols, DC, Keys, "NICCompensationOnSPPYTD", New String() {"NICCompensationOnSPPYTD", "NICCompensationOnSPP"})
        AddCFrmt(DCols, DC, Keys, "NICCompensationOnSAPYTD", New String() {"NICCompensationOnSAPYTD", "NICCompensationOnSAP"})
        AddCFrmt(DCols, DC, Keys, "NICCompensationOnShPPYTD", New String() {"NICCompensationOnShPPYTD", "NICCompensationOnShPP"})
        AddCFrmt(DCols, DC, Keys, "NICCompensationOnSPBPYTD", New String() {"NICCompensationOnSPBPYTD", "NICCompensationOnSPBP"})
        AddCFrmt(DCols, DC, Keys, "NICCompensationOnSNCPYTD", New String() {"NICCompensationOnSNCPYTD", "NICCompensationOnSNCP"})
        AddCFrmt(DCols, DC, Keys, "CISDeductionsSufferedYTD", New String() {"CISDeductionsSufferedYTD", "CISDeductionsSuffered"})
        AddFrmt(DCols, DC, Keys, "AgricultureSector", New String() {"AgricultureSector"})
        AddFrmt(DCols, DC, Keys, "FisheriesAquacultureSector", New String() {"FisheriesAquacultureSector"})
        AddFrmt(DCols, DC, Keys, "RoadTransportSector", New String() {"RoadTransportSector"})
        AddFrmt(DCols, DC, Keys, "IndustrialSector", New String() {"IndustrialSector"})
        AddFrmt(DCols, DC, Keys, "StateAidRulesNA", New String() {"StateAidRulesNA"})
        AddCFrmt(DCols, DC, Keys, "DeMinimisStateAid", New String() {"DeMinimisStateAid"})
        AddFrmt(DCols, DC, Keys, "AccountHoldersName", New String() {"AccountHoldersName"})
        AddFrmt(DCols, DC, Keys, "AccountNo", New String() {"AccountNo"})
        AddFrmt(DCols, DC, Keys, "SortCode", New String() {"SortCode"})
        AddFrmt(DCols, DC, Keys, "BuildingSocRef", New String() {"BuildingSocRef"})
        AddFrmt(DCols, DC, Keys, "FinalSubmission", New String() {"FinalSubmission"})
        ' Here and for CeasedDate the internal name differs from the header it accepts, so
        ' GetRow2013 must use the internal name ("SchemeCeased", "CeasedDate") when looking these
        ' up.
        AddFrmt(DCols, DC, Keys, "SchemeCeased", New String() {"SchemeCeasedFinalSubmission"})
        AddDFrmt(DCols, DC, Keys, "CeasedDate", New String() {"DateSchemeCeased"})
        AddCFrmt(DCols, DC, Keys, "ALLevyDueYTD", New String() {"ApprenticeshipLevyDueYTD", "ApprenticeshipLevyDue"})
        AddCFrmt(DCols, DC, Keys, "ALAnnualAllce", New String() {"ApprenticeshipLevyAnnualAllowance"})
        AddFrmt(DCols, DC, Keys, "ALTaxMonth", New String() {"ApprenticeshipLevyTaxMonth"})
    End Sub


    ''' <summary>
    ''' Reads the header line of a CSV file and registers each named column, then counts the data
    ''' lines. CF is set to the original file, so the data is later read straight from it. Any
    ''' failure is rethrown with the same message and the original exception inside.
    ''' </summary>
    Private Sub LoadCSVColsHdr(ByRef F As String, ByRef CF As String, ByRef NR As Long, ByVal Del As String, ByVal Enc As Boolean)
        Try
            Dim i As Integer
            Dim P As FileIO.TextFieldParser = New FileIO.TextFieldParser(F)

            SC = 0
            HSCol = -1
            BHCol = -1
            P.TextFieldType = FileIO.FieldType.Delimited
            P.SetDelimiters(Del)
            P.HasFieldsEnclosedInQuotes = Enc

            ' read header row from csv file
            If Not P.EndOfData Then
                Dim Fls() As String = P.ReadFields()
                For i = 0 To UBound(Fls)
                    ' Empty headers are skipped, but i + 1 still advances, so later columns keep
                    ' their true 1-based positions; for example, a header at field index 4 gets
                    ' ColId 5 even if field 2 was blank.
                    If Fls(i) <> "" Then AddSSCol(Fls(i), i + 1)
                Next i
            End If
            CF = F
            NR = 0
            ' This pass only counts the data lines and discards the fields it reads.
            While Not P.EndOfData
                NR += 1
                Dim Fls() As String = P.ReadFields()
            End While
            P.Close()

            ' Each data row moves the progress bar twice, once while loading and once while
            ' validating, hence NR * 2 - 1; 10 data rows give a maximum of 19.
            Call IncPBMax(CInt(NR * 2 - 1))

        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        End Try

    End Sub

    ' if you change this function change BBK too
    Private Function CSVHeaders() As String()
        ' Besides returning the fixed column order for header-less CSV files, this call refreshes
        ' UsePR.
        UsePR = IsAuto Or UsePAYERefFromSS
        ' An element's position is its column: element 0 names CSV field 1. The names go through
        ' GetColID like real headers, so a name that matches no LoadFormats2013 entry gets FID -1,
        ' PerfectMatch fails and the pairing dialog opens.
        Return New String() {"PayeRef", "TaxYearEndDate", "TaxMonth", "NoPaymentForPeriod", "NoPaymentDateFrom", "NoPaymentDateTo",
            "PeriodOfInactivityFrom", "PeriodOfInactivityTo", "EmpAllceInd", _
                                "SMPRecoveredYTD", "SPPRecoveredYTD", "SAPRecoveredYTD", "ShPPRecoveredYTD", "SPBPRecoveredYTD", "SNCPRecoveredYTD", _
            "NICCompensationOnSMPYTD", "NICCompensationOnSPPYTD", "NICCompensationOnSAPYTD", "NICCompensationOnShPPYTD", "NICCompensationOnSPBP", "NICCompensationOnSNCP", _
                                "CISDeductionsSufferedYTD", "AccountHoldersName", "AccountNo", "SortCode", "BuildingSocRef", "FinalSubmission", "Scheme Ceased Final Submission", _
                                "Date Scheme Ceased", "ApprenticeshipLevyDueYTD", "ApprenticeshipLevyAnnualAllowance", "ApprenticeshipLevyTaxMonth", _
            "AgricultureSector", "FisheriesAquacultureSector", "RoadTransportSector", "IndustrialSector", "StateAidRulesNA ", "DeMinimisStateAid"}
    End Function

    ''' <summary>
    ''' For CSV files without a header line, the column names come from CSVHeaders instead of the
    ''' file, and every line, including the first, counts as a data row. The file is parsed only to
    ''' count its lines.
    ''' </summary>
    Private Sub LoadCSVExcColsHdr(ByRef F As String, ByRef CF As String, ByRef NR As Long, ByVal Del As String, ByVal Enc As Boolean)
        Try
            Dim i As Integer
            Dim P As FileIO.TextFieldParser = New FileIO.TextFieldParser(F)

            SC = 0
            HSCol = -1
            BHCol = -1

            Dim FlsH() As String = CSVHeaders()
            For i = 0 To UBound(FlsH)
                If FlsH(i) <> "" Then AddSSCol(FlsH(i), i + 1)
            Next i

            P.TextFieldType = FileIO.FieldType.Delimited
            P.SetDelimiters(Del)
            P.HasFieldsEnclosedInQuotes = Enc

            CF = F
            NR = 0
            While Not P.EndOfData
                NR += 1
                Dim Fls() As String = P.ReadFields()
            End While
            P.Close()

            Call IncPBMax(CInt(NR * 2 - 1))

        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        End Try

    End Sub

    ''' <summary>
    ''' Opens the workbook read-only through Excel interop, registers the names in row 1 of the
    ''' chosen sheet, formats the date and money columns, and saves that sheet as a CSV file at
    ''' FileProps.CSVFileName. GetData2013 then reads that CSV with comma delimiters and a header
    ''' row, and ProcessSheet2013 deletes it afterwards.
    ''' </summary>
    Private Sub LoadSSColsHdr(ByRef F As String, ByRef CF As String, ByRef NR As Long)
        Dim xlApp As Excel.Application = Nothing
        Dim xlWkBk As Excel.Workbook = Nothing
        Dim xlWkSht As Excel.Worksheet = Nothing

        Try
            Dim i As Integer

            xlApp = New Excel.Application()
            xlWkBk = xlApp.Workbooks.Open(F, ReadOnly:=True)
            xlWkSht = xlWkBk.Worksheets.Item(Sheet)

            ' UsedRange.Rows.Count includes the header row, so a sheet with 10 data rows sets a
            ' maximum of 21.
            Call IncPBMax(xlWkSht.UsedRange.Rows.Count * 2 - 1)

            SC = 0
            HSCol = -1
            BHCol = -1

            ' read heading row

            With xlWkSht
                For i = 1 To .UsedRange.Columns.Count
                    ' Cell text is the displayed value, so a header shown as a formatted number is
                    ' matched by its displayed form.
                    If .Cells(1, i).text <> "" Then AddSSCol(.Cells(1, i).text, i)
                Next i
                ' NR includes the header row, unlike the CSV loaders, where it counts only data
                ' lines.
                NR = .UsedRange.Rows.Count
                CF = FileProps.CSVFileName

                ' Formatting has to happen before SaveAs, so that the exported CSV carries these
                ' columns in the applied formats rather than Excel's raw values.
                FormatDateSSCol(xlWkSht, GetDateCols(DCols, SCols))
                FormatCurrSSCol(xlWkSht, GetCurrCols(DCols, SCols))
            End With

            ' Save the sheet in the csv file
            xlWkSht.Activate()
            ' Only the active sheet is written to the CSV. The workbook is then closed with False,
            ' so no changes are saved back to the source file.
            xlWkSht.SaveAs(CF, Excel.XlFileFormat.xlCSV)

            'close the spreadsheet
            xlWkBk.Close(False)

            xlWkSht = Nothing
            xlWkBk = Nothing
            xlApp.Quit()

        Catch ex As Exception
            ' On any failure the workbook is closed without saving and Excel is quit before the
            ' error is rethrown with its message and the original exception.
            If xlWkSht IsNot Nothing Then
                xlWkSht = Nothing
            End If

            If xlWkBk IsNot Nothing Then
                xlWkBk.Close(False)
                xlWkBk = Nothing
            End If

            If xlApp IsNot Nothing Then
                xlApp.Quit()
                xlApp = Nothing
            End If
            Throw New Exception(ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Appends a source column and links it to a field when GetColID finds one. The field's SrcCol
    ''' stores the SCols index, not the source position; for example, header "SMPRecovered" in
    ''' column 5 at SCols slot 3 gives ColId 5, and the SMPRecoveredYTD entry gets SrcCol 3. If two
    ''' headers match the same field, the later one wins. Returns the new slot index.
    ''' </summary>
    Private Function AddSSCol(ByRef N As String, ByRef Col As Integer)

        ReDim Preserve SCols(SC)
        SCols(SC) = New VELROLIXBase.SpreadsheetCols
        SCols(SC).Nm = N
        SCols(SC).ColId = Col
        SCols(SC).FID = ColMatching.GetColID(DCols, N)
        If SCols(SC).FID > -1 Then
            DCols(SCols(SC).FID).SrcName = N
            DCols(SCols(SC).FID).SrcCol = SC
        End If
        AddSSCol = SC
        SC += 1
    End Function

    ''' <summary>
    ''' Returns True only when rows were loaded and no exceptions were found, or when the XML path
    ''' reports success; Rows is replaced only in the first case.
    ''' </summary>
    Function ProcessSheet2013(ByVal File As String, Optional ByVal IsXML As Boolean = False, Optional ByVal IsCSV As Boolean = False, _
                              Optional ByVal AddToExist As Boolean = False) As Boolean
        Dim CSVFile As String
        Dim RRC As Long
        Dim EmpDetsOK As Boolean
        Dim Rws() As EPSRow
        Dim Es() As Exceptions
        Dim EC As Integer
        Dim Dlg As frmColHdrs


        ' A fresh load assumes every row will resolve to a payroll until validation finds one that
        ' does not; an append keeps the current state.
        If Not AddToExist Then _HasAllPRIDS = True

        ProcessSheet2013 = False
        ' XML input skips column matching entirely and is read element by element.
        If IsXML Then
            ProcessSheet2013 = ProcessXML2013(m_DataCon, File, AddToExist)
        Else
            InitPB(True)

            CSVFile = ""
            RC = 0
            Rws = Nothing
            Es = Nothing
            Dlg = New frmColHdrs
            Application.DoEvents()


            LoadFormats2013()

            ' Three header sources: the CSV's own first line, the fixed CSVHeaders order, or row 1
            ' of the worksheet exported to a temporary CSV.
            If IsCSV And CSV_IncHdrs Then
                LoadCSVColsHdr(File, CSVFile, RRC, CSV_Delimeter, CSV_DataEnc)
            ElseIf IsCSV Then
                LoadCSVExcColsHdr(File, CSVFile, RRC, CSV_Delimeter, CSV_DataEnc)
            Else
                LoadSSColsHdr(File, CSVFile, RRC)
            End If

            IncPB()

            EmpDetsOK = True
            ' The dialog appears only when a source column matched no field. If the user does not
            ' confirm it, nothing is read and the method returns False. GetResData is the method
            ' that turns the dialog's list view back into DCols links.
            If Not PerfectMatch() Then
                PopLists(Dlg)
                Dlg.Ref = Me
                Dlg.ShowDialog()
                EmpDetsOK = Dlg.IsOK
            End If

            IncPB()

            If EmpDetsOK Then
                Dim Offset As Integer = 0
                ' The spreadsheet path always reads its temporary export as comma-delimited with a
                ' header row. Offset receives the number of rejected lines before the first
                ' accepted row, so reported row numbers match the source.
                GetData2013(CSVFile, Rws, RC, Es, EC, RRC, IIf(IsCSV, CSV_Delimeter, ","), IIf(IsCSV, CSV_IncHdrs, True), IsCSV, RRC, Offset)
                IncPB()

                If Not (SkipVal) AndAlso FPS_ExceptionsToFile Then
                    CreateFile(File)
                End If
                If Not (SkipVal) Then
                    ' The IsXML argument is True only for header-less CSV, which sets the
                    ' row-number base to 1 instead of 2. For example, in a headed CSV with two
                    ' comma-only lines before the first record, Offset is 2, and that record is
                    ' reported as row 0 + 2 + 2 = 4.
                    Validation2013(Rws, RC, Es, EC, IIf(IsCSV, Not CSV_IncHdrs, False), Offset)
                Else
                    MakePRCol(Rws, RC, Es, EC, IIf(IsCSV, Not CSV_IncHdrs, False), Offset)
                End If
                ' With any exception, Rows keeps its previous contents and the method returns
                ' False.
                If EC > 0 Then
                    DispExceptions(Es, EC)
                Else
                    sortRows(Rws)
                    Me.Rows = Rws
                    ProcessSheet2013 = True
                End If
            End If
            Keys = Nothing
            ' For a CSV, CSVFile is the user's own file, so only the temporary export made from a
            ' spreadsheet is deleted.
            If Not IsCSV Then Kill(CSVFile)
        End If
    End Function

    ''' <summary>
    ''' Shows the exceptions in a list dialog, or, when they were written to a file, shows only a
    ''' count if Verbose is set. EC = 1 gives "1 Exception have been found", and any other count
    ''' adds the "s".
    ''' </summary>
    Public Sub DispExceptions(ByVal Es() As Exceptions, ByVal EC As Long)
        Dim Dlg As New frmExc
        Dim Itm As ListViewItem
        Dim SB As System.Text.StringBuilder
        Dim i As Integer

        If Not FPS_ExceptionsToFile Then
            Dlg.Text = "   Employer Payment Summary Exceptions"
            Dlg.lvExcs.Items.Clear()
            For i = 0 To EC - 1
                Itm = Dlg.lvExcs.Items.Add(Es(i).R)
                Itm.Text = Es(i).R
                Itm.SubItems.Add(Es(i).Msg)
            Next i
            Dlg.ShowDialog()
        Else
            If Verbose Then
                SB = New System.Text.StringBuilder
                SB.AppendFormat("{0} Exception{1} have been found.  Please see ""{2}"" for details.", EC, IIf(EC <> 1, "s", ""), FPS_ExceptionsFile)
                MsgBox(SB.ToString(), MsgBoxStyle.Exclamation, "   Exceptions Have Occurred")
            End If
        End If
    End Sub

    ' a modified version that supplies
    Public Function ProcessData(ByVal D() As String, ByVal PRN() As String) As Boolean
        ' Builds rows from already prepared data instead of a file: each D element is one
        ' comma-joined record in GetRowSpec2013's fixed order, and PRN holds the payroll name at
        ' the same index. No validation is done, and it returns True whenever it completes. A
        ' comma inside a value shifts every later field.
        Dim Rws() As EPSRow
        Dim RC As Integer
        Dim Es() As Exceptions
        Dim EC As Integer

        ProcessData = False
        Rws = Nothing
        RC = 0
        Es = Nothing
        EC = 0

        GetSpecData2013(D, Rws, RC, Es, EC, PRN)

        sortRows(Rws)
        Me.Rows = Rws
        ProcessData = True

        Keys = Nothing
    End Function

    ''' <summary>
    ''' PI holds indexes into Rows as strings, one document per entry. The returned array holds the
    ''' saved file names, and conts receives the matching XML texts in the same order.
    ''' </summary>
    Public Function GenerateFile(ByRef PI() As String, ByRef RC As Integer, ByRef conts() As String) As String()
        Dim FN() As String = Nothing

        MoveEPS()

        conts = GenerateXML2013(Rows, RC, PI, FN, True)
        Return FN

    End Function


    ''' <summary>
    ''' Lists every field with its current source header. The item Tag holds the DCols index, and
    ''' the first sub-item's Tag holds the linked SCols index or -1. A second list holds only the
    ''' unmatched headers, each carrying its SCols index as item data. GetResData reads these tags
    ''' back.
    ''' </summary>
    Private Sub PopLists(ByRef frm As frmColHdrs)


        ' determine EPS , csv heders to datarow
        Dim i As Integer

        ' pop lvPairing 

        ' populate list box with empl details that are already set and can't be changed
        frm.lvPairings.Items.Clear()

        With frm
            For i = 0 To DC - 1
                With .lvPairings.Items.Add(DCols(i).Nm)
                    .Text = DCols(i).Nm
                    .Tag = CStr(i)

                    If DCols(i).SrcCol >= 0 Then
                        .SubItems.Add(DCols(i).SrcName)
                    Else
                        .SubItems.Add("")
                    End If
                    .SubItems.Item(1).Tag = CStr(DCols(i).SrcCol)
                End With
            Next i

            ' Populate headings collections
            .lstH.Items.Clear()
            For i = 0 To SC - 1
                If SCols(i).FID < 0 Then
                    Dim j As Object
                    j = .lstH.Items.Count
                    .lstH.Items.Insert(j, SCols(i).Nm)
                    ' The item data keeps the SCols index, because positions in lstH skip the
                    ' matched headers and so do not line up with SCols.
                    VB6.SetItemData(.lstH, j, i)
                End If

            Next i


        End With

    End Sub

    ''' <summary>
    ''' Reads file N with the encoding that GetFileEncoding picks, skips the header line when
    ''' IncHdrs is set, and turns each line accepted by ValidRow into an EPSRow appended to R. NoBR
    ''' counts the rejected lines before the first accepted one. On any error, the parser and
    ''' connection are closed and the error is raised again with its original number, source and
    ''' message.
    ''' </summary>
    Private Sub GetData2013(ByRef N As String, ByRef R() As EPSRow, ByRef RC As Integer, ByRef E() As Exceptions, ByRef EC As Integer, _
                            ByVal NR As Long, ByVal Del As String, ByVal IncHdrs As Boolean, ByVal CSV As Boolean, ByVal NoRecs As Integer, ByRef NoBR As Integer)
        On Error GoTo ErrHandler

        Dim Fld() As String
        Dim Rw As EPSRow


        RC = 0
        EC = 0

        Dim FParser As Microsoft.VisualBasic.FileIO.TextFieldParser = New FileIO.TextFieldParser(N, GetFileEncoding(N))

        FParser.TextFieldType = FileIO.FieldType.Delimited
        FParser.SetDelimiters(Del)
        If CSV Then FParser.HasFieldsEnclosedInQuotes = CSV_DataEnc

        If IncHdrs AndAlso Not FParser.EndOfData Then
            Fld = FParser.ReadFields()
        End If

        Lbl.Text = "Loading: Employer Payment Summary"
        Lbl.Refresh()

        ' SkipVal is fixed here, so a later change to SkipValidation does not affect validation of
        ' this load.
        SkipVal = SkipValidation

        Dim ConObj As AlveNia.DataConnection.ConnectionObj

        ' One connection is opened for the whole read and passed to every GetRow2013 call; it is
        ' closed after the loop or in the error handler.
        ConObj = m_DataCon.Opencon

        Dim foundOneLine As Boolean = False         ' reset to false when you find the first line
        NoBR = 0

        Dim LineNumber As Integer
        While Not (FParser.EndOfData)
            Lbl.Refresh()
            LineNumber = CInt(FParser.LineNumber)

            Fld = FParser.ReadFields()
            If ValidRow(Fld) Then
                foundOneLine = True
                Lbl.Text = "Loading: Employer Payment Summary: Record - " & CStr(RC + 1) & " of " & CStr(NR)
                Lbl.Refresh()
                Rw = GetRow2013(Fld, CSV, ConObj)
                ReDim Preserve R(RC)
                R(RC) = Rw
                RC += 1
                IncPB()
            Else
                ' Rejected lines after the first accepted one are not counted, so Offset only
                ' corrects row numbers up to the first record.
                If Not foundOneLine Then NoBR += 1
                IncPB(2US)  ' 2 is bit twice incremented in the getRow2013, one getting this way, other by while statement at the top
            End If

            LineNumber += +1
        End While
        ConObj.Close()
        FParser.Close()
        Exit Sub
ErrHandler:
        If FParser IsNot Nothing Then
            FParser.Close()
            FParser = Nothing
        End If
        If ConObj IsNot Nothing AndAlso ConObj.Con IsNot Nothing Then
            ConObj.Close()
            ConObj = Nothing
        End If


        With Err()
            Dim ErrNo As Integer = .Number
            Dim Msg As String = .Description
            Dim Src As String = .Source
            .Clear()
            .Raise(ErrNo, Src, Msg)
        End With


    End Sub

    ''' <summary>
    ''' Splits each element of N on commas and builds its row with the payroll name at the same
    ''' index of PRN, so PRN must have at least as many elements as N. Errors are raised again with
    ''' their original number, source and message.
    ''' </summary>
    Private Sub GetSpecData2013(ByRef N() As String, ByRef R() As EPSRow, ByRef RC As Integer, ByRef E() As Exceptions, ByRef EC As Integer, ByVal PRN() As String)
        On Error GoTo ErrHandler


        RC = 0
        EC = 0
        For M As Integer = 0 To UBound(N) + 1 - 1
            Dim Flds() As String = Split(N(M), ",")
            Dim Rw As EPSRow
            Rw = GetRowSpec2013(Flds, PRN(M))
            ReDim Preserve R(RC)
            R(RC) = Rw
            RC += 1
        Next
        Exit Sub
ErrHandler:
        With Err()
            Dim ErrNo As Integer = .Number
            Dim Msg As String = .Description
            Dim Src As String = .Source
            .Clear()
            .Raise(ErrNo, Src, Msg)
        End With

    End Sub


    ''' <summary>
    ''' Returns the calendar year in which the row's tax year ends: the tax year start for
    ''' TaxYearEndDate, plus one year. If GetTaxYrStartDate returns 6 April 2024 for 5 April 2025,
    ''' the result is 2025. When the conversion throws, for example on empty or unparseable text,
    ''' today's date is used instead.
    ''' </summary>
    Private Function GetTaxYearEnd(ByVal R As EPSRow) As Integer
        Dim d As Date

        Try

            d = GetTaxYrStartDate(R.TaxYearEndDate)
            d = d.AddYears(1)
            Return d.Year
        Catch ex As Exception
            ' might be a bad date
            ' Just use todays date
            d = Now
            d = GetTaxYrStartDate(d.Date)
            d = d.AddYears(1)
            Return d.Year
        End Try

    End Function


    ''' <summary>
    ''' Runs the full field checks on every row and adds any problems through the AddExc callback.
    ''' Reported row numbers start at 1 for XML and header-less input and at 2 when a header line
    ''' exists, plus Offset; for example, the third row (i = 2) of a headed CSV with Offset 0 is row
    ''' 4. Before the loop, all rows are assumed to have a PRID, and any empty PRID clears that
    ''' flag.
    ''' </summary>
    Public Sub Validation2013(ByVal R() As EPSRow, ByVal RC As Long, ByRef E() As Exceptions, ByRef EC As Integer, ByVal IsXML As Boolean, ByVal OfSet As Integer)
        Dim i As Long

        UsePR = IsAuto OrElse UsePAYERefFromSS   ' set to true if from an auto import, or if PR ID taken from SS

        _HasAllPRIDS = True
        For i = 0 To RC - 1
            If R(i).PRID = "" Then _HasAllPRIDS = False
            EPSValidate2013(R(i), CInt(i + IIf(IsXML, 1, 2) + OfSet), E, EC, IsXML, SkipVal, "", AddressOf AddExc)

            Lbl.Text = "Validation: Employer Payment Summary: Record - " & CStr(i + 1) & " of " & RC
            Lbl.Refresh()
            IncPB()
            Lbl.Refresh()
        Next i
        ' An empty load with no other errors still produces one exception, so an empty input never
        ' counts as a success.
        If EC = 0 And RC = 0 Then Call AddExc(E, EC, 0, "No Records To Be Submitted")
    End Sub


    ''' <summary>
    ''' Used instead of Validation2013 when validation is skipped: it only checks that each PAYE ref
    ''' is present and matched a payroll. Unlike Validation2013, it never sets _HasAllPRIDS back to
    ''' True; it can only clear it.
    ''' </summary>
    Public Sub MakePRCol(ByVal R() As EPSRow, ByVal RC As Long, ByRef E() As Exceptions, ByRef EC As Integer, ByVal IsXML As Boolean, ByVal OfSet As Integer)
        Dim i As Long
        Dim Xml As Boolean

        Xml = IsXML

        UsePR = IsAuto OrElse UsePAYERefFromSS   ' set to true if from an auto import, or if PR ID taken from SS

        For i = 0 To RC - 1
            With R(i)
                Dim Row As Long = i + IIf(IsXML, 1, 2) + OfSet
                If .PayeRef = "" Then
                    Call AddExc(E, EC, GetID(Xml, R(CInt(i)), CInt(Row)), "Missing [PAYE Ref] field.")
                    _HasAllPRIDS = False
                End If
                If .PRID = "" And .PayeRef <> "" Then
                    Call AddExc(E, EC, GetID(Xml, R(CInt(i)), CInt(Row)), "The supplied [PAYE Ref] field does not match with any of the stored PAYE refs.")
                    _HasAllPRIDS = False
                End If
                Lbl.Text = "Validation: Employer Payment Summary: Record - " & CStr(i + 1) & " of " & RC
                Lbl.Refresh()
                IncPB()
                Lbl.Refresh()
            End With
        Next i
        If EC = 0 And RC = 0 Then Call AddExc(E, EC, 0, "No Records To Be Submitted")
    End Sub


    ''' <summary>
    ''' Validates without progress or label updates. Rows are numbered from 1 as for XML input, and
    ''' UsePR is forced off.
    ''' </summary>
    Public Sub Validation2013NoMsg(ByVal R() As EPSRow, ByVal RC As Long, ByRef E() As Exceptions, ByRef EC As Integer)
        Dim i As Long
        UsePR = False

        For i = 0 To RC - 1
            EPSValidate2013(R(i), CInt(i + 1), E, EC, True, SkipVal, "", AddressOf AddExc)
        Next i
    End Sub


    ''' <summary>
    ''' A row counts only if at least one field is non-empty. When HSCol is set, the field at that
    ''' index must also read as true through SToB; a row too short to reach HSCol is tested with "".
    ''' </summary>
    Private Function ValidRow(ByVal Fld() As String) As Boolean
        Dim i As Integer
        Dim HSFlg As String
        ValidRow = False
        If Fld IsNot Nothing Then
            For i = 0 To UBound(Fld)
                If Fld(i) <> "" Then
                    ValidRow = True
                    Exit For
                End If
            Next i

        End If


        If ValidRow AndAlso (HSCol > -1) Then
            'checking column to see if record is to be included 
            HSFlg = ""
            If HSCol <= UBound(Fld) Then HSFlg = Fld(HSCol)
            ValidRow = SToB(HSFlg)

        End If
        Return ValidRow


    End Function

    ' used if PayrollIDLookup is in operation - ie all rows have a payroll Id
    Public Function GetPRID(ByVal Ref As String) As String
        ' Returns "" when there is no lookup or no entry for Ref; callers treat "" as no payroll.
        Dim RetStr As String = ""

        If PayrollIDLookup IsNot Nothing AndAlso PayrollIDLookup.ContainsKey(Ref) Then
            RetStr = PayrollIDLookup(Ref)
        End If

        Return RetStr
    End Function

    ''' <summary>
    ''' Looks up every field by its internal name, so the order of the source columns does not
    ''' matter. The payroll name and corporation tax reference are read from the database only when
    ''' the numeric PRID is above 0.
    ''' </summary>
    Private Function GetRow2013(ByVal Flds() As String, ByVal CSV As Boolean, ByVal ConObj As AlveNia.DataConnection.ConnectionObj) As EPSRow

        Dim prnum As Long
        Dim R As New EPSRow

        R.PayeRef = GetCellData(Flds, "PayeRef")
        R.PRID = GetPRID(R.PayeRef)

        ' get payrollname from payroll ID
        prnum = CDecL(R.PRID)
        If prnum > 0 Then
            With m_DataCon.GetPayroll(prnum, Nothing)
                R.PRName = .payrollName
                R.COTaxRef = .CorpTaxRef
            End With
        End If

        R.TaxYearEndDate = GetCellDataDt(Flds, "TaxYearEndDate", CSV)
        R.TaxMonth = GetCellData(Flds, "TaxMonth")
        R.NoPaymentForPeriod = GetCellData(Flds, "NoPaymentForPeriod")
        R.NoPaymentDateFrom = GetCellDataDt(Flds, "NoPaymentDateFrom", CSV)
        R.NoPaymentDateTo = GetCellDataDt(Flds, "NoPaymentDateTo", CSV)
        R.PeriodOfInactivityFrom = GetCellDataDt(Flds, "PeriodOfInactivityFrom", CSV)
        R.PeriodOfInactivityTo = GetCellDataDt(Flds, "PeriodOfInactivityTo", CSV)
        R.EmpAllceInd = GetCellData(Flds, "EmpAllceInd")
        R.SMPRecoveredYTD = GetCellData(Flds, "SMPRecoveredYTD", True)
        R.SPPRecoveredYTD = GetCellData(Flds, "SPPRecoveredYTD", True)
        R.SAPRecoveredYTD = GetCellData(Flds, "SAPRecoveredYTD", True)
        R.ShPPRecoveredYTD = GetCellData(Flds, "ShPPRecoveredYTD", True)
        R.SPBPRecoveredYTD = GetCellData(Flds, "SPBPRecoveredYTD", True)
        R.SNCPRecoveredYTD = GetCellData(Flds, "SNCPRecoveredYTD", True)
        R.NICCompensationOnSMPYTD = GetCellData(Flds, "NICCompensationOnSMPYTD", True)
        R.NICCompensationOnSPPYTD = GetCellData(Flds, "NICCompensationOnSPPYTD", True)
        R.NICCompensationOnSAPYTD = GetCellData(Flds, "NICCompensationOnSAPYTD", True)
        R.NICCompensationOnShPPYTD = GetCellData(Flds, "NICCompensationOnShPPYTD", True)
        ' The mixed case still finds the entry, because GetCellData upper-cases the name before
        ' the Keys lookup.
        R.NICCompensationOnSPBPYTD = GetCellData(Flds, "NICCompensationOnSPbPYTD", True)
        R.NICCompensationOnSNCPYTD = GetCellData(Flds, "NICCompensationOnSNCPYTD", True)
        R.CISDeductionsSufferedYTD = GetCellData(Flds, "CISDeductionsSufferedYTD", True)
        R.DMSAAgri = GetCellData(Flds, "AgricultureSector")
        R.DMSAFish = GetCellData(Flds, "FisheriesAquacultureSector")
        R.DMSARoadT = GetCellData(Flds, "RoadTransportSector")
        R.DMSAInd = GetCellData(Flds, "IndustrialSector")
        R.DMSANonApp = GetCellData(Flds, "StateAidRulesNA")
        R.DMSAAmt = GetCellData(Flds, "DeMinimisStateAid", True)
        R.AccountHoldersName = GetCellData(Flds, "AccountHoldersName")
        R.AccountNo = GetCellData(Flds, "AccountNo")
        R.SortCode = GetCellData(Flds, "SortCode")
        R.BuildingSocRef = GetCellData(Flds, "BuildingSocRef")
        R.FinalSubmission = GetCellData(Flds, "FinalSubmission")
        R.SchemeCeased = GetCellData(Flds, "SchemeCeased")
        R.CeasedDate = GetCellDataDt(Flds, "CeasedDate", CSV)
        R.ALAnnualAllce = GetCellData(Flds, "ALAnnualAllce", True)
        R.ALLevyDueYTD = GetCellData(Flds, "ALLevyDueYTD", True)
        R.ALTaxMonth = GetCellData(Flds, "ALTaxMonth")
        GetRow2013 = R
    End Function

    ''' <summary>
    ''' Fields are taken by position: 0 PayeRef, 1 PRID, 2 TaxYearEndDate, 3 TaxMonth, 4
    ''' NoPaymentForPeriod, 5 and 6 the no-payment dates, and 7 EmpAllceInd if present. Fewer than
    ''' seven fields throws an index error, and every other field stays Nothing.
    ''' </summary>
    Private Function GetRowSpec2013(ByVal Flds() As String, ByVal PRN As String) As EPSRow
        Dim R As New EPSRow

        R.PayeRef = Flds(0)
        R.PRID = Flds(1)
        R.PRName = PRN
        R.TaxYearEndDate = Flds(2)
        R.TaxMonth = Flds(3)
        R.NoPaymentForPeriod = Flds(4)
        R.NoPaymentDateFrom = Flds(5)
        R.NoPaymentDateTo = Flds(6)
        If UBound(Flds) > 6 Then
            R.EmpAllceInd = Flds(7)
        End If
        GetRowSpec2013 = R
    End Function

    ''' <summary>
    ''' Finds the field's DCols entry through Keys, then its source column through SCols, and reads
    ''' the value at ColId - 1. An unmapped field, or a row too short to reach the column, gives "".
    ''' CSV input passes the value, empty or not, through GenDateString with CSV_DateForm;
    ''' spreadsheet dates were formatted before export. An unknown name makes Keys.Item throw.
    ''' </summary>
    Private Function GetCellDataDt(ByVal Flds() As String, ByVal N As String, ByVal CSV As Boolean) As String
        Dim C As ColMatching.Frmts
        Dim F As Long
        Dim i As Integer
        Dim Res As String = ""

        F = Keys.Item(UCase(N))
        C = DCols(CInt(F))

        If C.SrcCol >= 0 Then
            i = SCols(C.SrcCol).ColId - 1
            If i < Flds.Length Then Res = Flds(i)
            If CSV Then
                Res = GenDateString(Res, CSV_DateForm)
            End If

        End If
        If Trim(Res) = "" Then Res = ""

        Return Res


    End Function


    ''' <summary>
    ''' Uses the same lookup as GetCellDataDt. With StripOutPS, only the £ sign is removed, so
    ''' "£1,234.50" becomes "1,234.50" with the comma kept. Whitespace-only values become "".
    ''' </summary>
    Private Function GetCellData(ByVal Flds() As String, ByVal N As String, Optional ByVal StripOutPS As Boolean = False) As String
        Dim C As ColMatching.Frmts
        Dim F As Long
        Dim i As Integer
        Dim Res As String = ""

        F = Keys.Item(UCase(N))
        C = DCols(CInt(F))

        If C.SrcCol >= 0 Then
            i = SCols(C.SrcCol).ColId - 1
            If i < Flds.Length Then Res = Flds(i)
            If StripOutPS Then Res = Replace(Res, "£", "")
        End If

        If Trim(Res) = "" Then Res = ""

        Return Res


    End Function

    ''' <summary>
    ''' Same lookup, but the value is upper-cased and passed through PadString with width 9. An
    ''' unmapped field still goes through PadString, starting from "".
    ''' </summary>
    Private Function GetCellDataN(ByVal Flds() As String, ByVal N As String) As String
        Dim C As ColMatching.Frmts
        Dim F As Long
        Dim i As Integer
        Dim Res As String = ""

        F = Keys.Item(UCase(N))
        C = DCols(CInt(F))

        If C.SrcCol >= 0 Then
            i = SCols(C.SrcCol).ColId - 1
            If i < Flds.Length Then Res = UCase(Flds(i))
        End If
        Res = PadString(Res, 9, " ")

        Return Res


    End Function


    ''' <summary>
    ''' Only TRUE, YES, T, Y and 1 (in any letter case) count as true; "yes" is true, while "N" or
    ''' "" is false.
    ''' </summary>
    Private Function YesNoVal(ByRef S As String) As Boolean
        Dim S2 As String
        YesNoVal = False

        S2 = UCase(S)
        If S2 = "TRUE" OrElse S2 = "YES" OrElse S2 = "T" OrElse S2 = "Y" OrElse S2 = "1" Then YesNoVal = True

    End Function

    ''' <summary>
    ''' True once the NR items starting at index i reach or pass RC; for example, i = 8, NR = 2 and
    ''' RC = 10 gives True.
    ''' </summary>
    Private Function IsLastFile(ByVal i As Integer, ByVal RC As Integer, ByVal NR As Integer) As Boolean
        If i + NR >= RC Then
            IsLastFile = True
        Else
            IsLastFile = False
        End If
    End Function

    Private Sub Pump(ByVal i As Long)
        ' Lets the message loop run on every 50th index, skipping 0.
        If i > 0 And i Mod 50 = 0 Then Application.DoEvents()
    End Sub

    ' Function Splits the XML data into the correct number of records to be submitted
    Private Function GenerateXML2013(ByRef RS() As EPSRow, ByRef RC As Integer, ByRef PI() As String, ByRef FN() As String, ByVal AddPI As Boolean) As String()
        ' Builds and saves one document per PI entry. Each entry is converted with CInt into an
        ' index into RS, so a non-numeric entry throws. The result collects the XML text of every
        ' document in the same order as FN.
        Dim Rst() As String = Nothing

        Dim EN As Long
        Dim xDoc As EmployerPaymentSummary
        Dim i As Long

        EN = UBound(PI) + 1
        For i = 0 To UBound(PI)
            IsCancelled()
            Dim Row As EPSRow = RS(CInt(PI(i)))

            ' a function added to set the current date for a more accurate calculation.
            SetRTY(GetTaxYearEnd(Row))
            xDoc = OpenObj(Row)

            ' The file is saved and its results recorded before the following cancellation check,
            ' so a cancel at that point still leaves this file written.
            CloseFile(xDoc, FN, AddPI, Rst, GetTaxYearEnd(Row))
            IsCancelled()

            If CallFileProg IsNot Nothing Then CallFileProg(True)

            IsCancelled()

        Next i

        EN = UBound(Rst)
        GenerateXML2013 = Rst
    End Function

    ' Write out EPS summary header data

    Private Sub GenBody2013(ByRef obj As EmployerPaymentSummary, ByVal R As EPSRow)
        Dim PRMB As String = ""
        Dim OrgSndrPwd As String = ""
        Dim orgSndrName As String = ""
        Dim offRef As String = ""
        Dim offNo As String = ""
        Dim orgIRID As String = ""
        Dim gnIRMark As String = ""
        Dim smalPayroll As String = ""
        Dim contDname As String = ""
        Dim contFore1 As String = ""
        Dim contSur As String = ""
        Dim contFore2 As String = ""
        Dim contEMailAddr As String = ""
        Dim contTelNo As String = ""
        Dim SNDRTYPE As String = ""
        Dim COTaxRef As String = ""
        Dim agentID As String = ""
        Dim TaxRef As String = ""

        ' Sender credentials, office reference and number, contact details and the tax references
        ' all come from the stored payroll settings for this row's PRID, not from the imported
        ' file.
        LoadPRData(CInt(CDecL(R.PRID)), orgSndrName, OrgSndrPwd, offRef, offNo, PRMB, TaxRef, gnIRMark, smalPayroll, contEMailAddr, agentID, orgIRID, _
                    contDname, contFore1, contFore2, contSur, contTelNo, SNDRTYPE, "", "", COTaxRef)

        obj.SenderType = SNDRTYPE
        obj.SndrName = orgSndrName
        obj.SndrPassword = OrgSndrPwd
        obj.HMRCOfficeRef = offRef
        obj.HMRCOfficeNo = offNo
        obj.PayRollName = PRMB
        obj.TaxRef = TaxRef
        obj.COTAXRef = COTaxRef

        ' Vendor, product and service settings are the same for every document in a run; only the
        ' payroll and row fields differ per row.
        obj.URI = VENDORID
        obj.PROD = PRODNM
        obj.VER = PRODVER
        obj.TS = SERVSTAT
        obj.TESTINLIVE = TESTINLIVE
        obj.TIMESTAMP = TIMESTAMP

        obj.PeriodEnd = PerEnd
        ' The namespace and the fields set below depend on the row's tax year end, so a wrong
        ' TaxYearEndDate changes the document layout, not just one value.
        obj.DocumentNS = EPSNS(GetTaxYearEnd(R))
        obj.ContTtl = contDname
        obj.ContFore1 = contFore1
        obj.ContFore2 = contFore2
        obj.ContSur = contSur
        obj.ContTelNo = contTelNo


        obj.RelatedTaxYear = RTY
        obj.NoPaymentForPeriod = R.NoPaymentForPeriod
        obj.NoPaymentDatesFrom = R.NoPaymentDateFrom
        obj.NoPaymentDatesTo = R.NoPaymentDateTo
        obj.PeriodOfInActivtyFrom = R.PeriodOfInactivityFrom
        obj.PeriodOfInActivtyTo = R.PeriodOfInactivityTo
        obj.EmpAllInd = R.EmpAllceInd
        obj.TaxMonth = R.TaxMonth
        obj.RecAmntsYTDSMPRecovered = R.SMPRecoveredYTD
        obj.RecAmntsYTDOSPPRecovered = R.SPPRecoveredYTD
        obj.RecAmntsYTDSAPRecovered = R.SAPRecoveredYTD
        obj.RecAmntsYTDASPPRecovered = R.ShPPRecoveredYTD
        obj.RecAmntsYTDNICCompensationOnSMP = R.NICCompensationOnSMPYTD
        obj.RecAmntsYTDNICCompensationOnOSPP = R.NICCompensationOnSPPYTD
        obj.RecAmntsYTDNICCompensationOnSAP = R.NICCompensationOnSAPYTD
        obj.RecAmntsYTDNICCompensationOnASPP = R.NICCompensationOnShPPYTD
        obj.RecAmntsYTDCISDeductionsSuffered = R.CISDeductionsSufferedYTD
        ' Year gates: SNCP amounts are written from 2026, SPBP amounts and the de minimis state
        ' aid fields from 2021, and the apprenticeship levy fields from 2018. For earlier years
        ' those properties are left unset. For example, a row ending in 2020 gets levy fields but
        ' no SPBP amounts.
        If GetTaxYearEnd(R) >= 2026 Then
            obj.RecAmntsYTDSNCPRecovered = R.SNCPRecoveredYTD
            obj.RecAmntsYTDNICCompensationOnSNCP = R.NICCompensationOnSNCPYTD
        End If
        If GetTaxYearEnd(R) >= 2021 Then
            obj.RecAmntsYTDSPBPRecovered = R.SPBPRecoveredYTD
            obj.RecAmntsYTDNICCompensationOnSPBP = R.NICCompensationOnSPBPYTD
            obj.DeMinimisStateAid_Agri = R.DMSAAgri
            obj.DeMinimisStateAid_FisheriesAqua = R.DMSAFish
            obj.DeMinimisStateAid_RoadTrans = R.DMSARoadT
            obj.DeMinimisStateAid_Indust = R.DMSAInd
            obj.DeMinimisStateAid_NA = R.DMSANonApp
            obj.DeMinimisStateAid_Aid = R.DMSAAmt
        End If
        obj.AccHolder = R.AccountHoldersName
        obj.AccNo = R.AccountNo
        obj.SortCode = R.SortCode
        obj.BSocRef = R.BuildingSocRef
        ' The file holds these flags as text; SToB turns them into the booleans the document
        ' needs, with FinalSubmission becoming ForYear.
        obj.BecauseSchemeCeased = SToB(R.SchemeCeased)
        obj.ForYear = SToB(R.FinalSubmission)
        obj.DateSchemeCeased = R.CeasedDate
        If GetTaxYearEnd(R) >= 2018 Then
            obj.ALAnnAllowance = R.ALAnnualAllce
            obj.ALLevyDueYTD = R.ALLevyDueYTD
            obj.ALTaxMonth = R.ALTaxMonth
            ' The 2017 generator handles every year from 2018.
            obj.GenerateDoc2017(MaxFileSize)
        ElseIf GetTaxYearEnd(R) >= 2016 Then
            ' Years ending 2016 and 2017 use the 2015 generator, and 2015 uses the 2014 generator.
            ' For a year end before 2015, no Generate call is made.
            obj.GenerateDoc2015(MaxFileSize)
        ElseIf GetTaxYearEnd(R) = 2015 Then
            obj.GenerateDoc2014(MaxFileSize)
        End If
    End Sub

    ' Open EPS XML file
    Private Function OpenObj(ByVal R As EPSRow) As EmployerPaymentSummary

        ' Init runs before GenBody2013 sets any property; the returned object already holds the
        ' generated document.
        OpenObj = New EmployerPaymentSummary
        OpenObj.Init()

        GenBody2013(OpenObj, R)

    End Function


    ' close current xml file
    Private Sub CloseFile(ByVal xmlObj As EmployerPaymentSummary, ByRef FN() As String, ByRef AddPI As Boolean, ByRef Ret() As String, ByVal UseTaxYearEnd As Integer)
        ' Grows Ret and FN by one slot, saves the document, and stores its XML and its generated
        ' values at that same index in every Gen* array and Stats, so all of them stay aligned
        ' with FN. The first call of a run starts from index 0 because GenerateXML2013 begins with
        ' Ret as Nothing.
        Dim retI As Integer = 0
        Dim FilN As String

        If Ret IsNot Nothing Then retI = UBound(Ret) + 1
        ReDim Preserve Ret(retI)
        Ret(retI) = ""
        ReDim Preserve FN(retI)
        FN(retI) = ""

        ' get new output file name
        FilN = NextFileName("EPS", xmlObj.PayRollName, FN(retI))
        ' The folder is the returned path minus the length of the file name held in FN(retI); it
        ' is taken only when no folder has been set yet.
        If EPSFolder = "" Then EPSFolder = Mid(FilN, 1, Len(FilN) - Len(FN(retI)))

        If AddPI Then
            Dim Fn2 As String

            ' The stylesheet name follows the tax year end: 2025 gives "EPS 24-25.xsl", any year
            ' from 2026 gives "EPS 25-26.xsl", and 2015 or earlier gives "EPS 14-15.xsl". A new
            ' tax year needs a branch here as well as in SetRTY.
            If UseTaxYearEnd >= 2026 Then
                Fn2 = "EPS 25-26.xsl"
            ElseIf UseTaxYearEnd >= 2025 Then
                Fn2 = "EPS 24-25.xsl"
            ElseIf UseTaxYearEnd >= 2024 Then
                Fn2 = "EPS 23-24.xsl"
            ElseIf UseTaxYearEnd >= 2023 Then
                Fn2 = "EPS 22-23.xsl"
            ElseIf UseTaxYearEnd >= 2022 Then
                Fn2 = "EPS 21-22.xsl"
            ElseIf UseTaxYearEnd >= 2021 Then
                Fn2 = "EPS 20-21.xsl"
            ElseIf UseTaxYearEnd >= 2020 Then
                Fn2 = "EPS 19-20.xsl"
            ElseIf UseTaxYearEnd >= 2019 Then
                Fn2 = "EPS 18-19.xsl"
            ElseIf UseTaxYearEnd >= 2018 Then
                Fn2 = "EPS 17-18.xsl"
            ElseIf UseTaxYearEnd >= 2017 Then
                Fn2 = "EPS 16-17.xsl"
            ElseIf UseTaxYearEnd = 2016 Then
                Fn2 = "EPS 15-16.xsl"
            Else
                Fn2 = "EPS 14-15.xsl"
            End If

            xmlObj.SaveWithSS(FilN, Fn2)
        Else
            xmlObj.Save(FilN)
        End If
        Ret(retI) = xmlObj.XML

        ReDim Preserve GenClass(retI)
        GenClass(retI) = xmlObj.GenClass

        ReDim Preserve GenIRMark(retI)
        GenIRMark(retI) = xmlObj.GenIRMArk

        ReDim Preserve GenMinDt(retI)
        GenMinDt(retI) = xmlObj.GenMinDate

        ReDim Preserve GenMaxDt(retI)
        GenMaxDt(retI) = xmlObj.GenMaxDate

        ReDim Preserve GenOffNo(retI)
        GenOffNo(retI) = xmlObj.GenHMRCOffNo

        ReDim Preserve GenOffRef(retI)
        GenOffRef(retI) = xmlObj.GenHMRCOffRef

        ReDim Preserve Stats(retI)
        ' Each statistics entry starts from the office reference and number found in that
        ' document.
        Stats(retI) = New VELROLIXSubmitter.SubmitterStats(xmlObj.GenHMRCOffRef, xmlObj.GenHMRCOffNo)

    End Sub

    ''' <summary>
    ''' Rebuilds the field-to-column links from the pairing list. Every old link is cleared first.
    ''' Then each item's Tag gives the DCols index, and its first sub-item's Tag gives the SCols
    ''' index when the sub-item text is non-empty, or -1 otherwise. SCols.FID stays -1 afterwards,
    ''' because this method does not set it again.
    ''' </summary>
    Public Overrides Sub GetResData(ByRef lv As System.Windows.Forms.ListView)
        Dim i As Integer
        Dim N1 As Integer
        Dim N2 As Integer

        ' Reset SCols vars
        For i = 0 To SC - 1
            SCols(i).FID = -1
        Next i

        For i = 0 To DC - 1
            DCols(i).SrcCol = -1
            DCols(i).SrcName = ""
        Next i

        ' assign SCol vars to DCol variables
        For i = 0 To lv.Items.Count - 1
            N1 = CInt(Val(lv.Items(i).Tag))
            N2 = -1
            If lv.Items(i).SubItems.Count > 0 Then
                If lv.Items(i).SubItems(1).Text <> "" Then
                    N2 = CInt(Val(lv.Items(i).SubItems(1).Tag))
                End If
            End If
            DCols(N1).SrcName = lv.Items(i).SubItems(1).Text
            DCols(N1).SrcCol = N2
        Next i


    End Sub


    ''' <summary>
    ''' Joins four values into fixed-width parts: 4 characters space-padded, then 6, 6 and 11
    ''' characters zero-padded, 27 in all when none is longer. For example, "12", "123", "45" and
    ''' "9" give "  12" &amp; "000123" &amp; "000045" &amp; "00000000009". Any empty input gives "",
    ''' and a longer input is kept whole, which lengthens the result.
    ''' </summary>
    Private Function GenBHash(ByRef BRS As String, ByRef OSC As String, ByRef RSC As String, ByRef AIP As String) As String
        Dim Ret As String = ""

        If BRS <> "" And OSC <> "" And RSC <> "" And AIP <> "" Then
            Dim Rs As String
            Dim DS As String
            Dim RS2 As String
            Dim AIP2 As String

            Rs = PadL(BRS, 4, " ")
            DS = PadL(OSC, 6, "0")
            RS2 = PadL(RSC, 6, "0")
            AIP2 = PadL(AIP, 11, "0")

            Ret = Rs & DS & RS2 & AIP2

        End If
        GenBHash = Ret
    End Function


    ''' <summary>
    ''' Pads S on the left to L characters using only the first character of C; PadL("7", 3, "0")
    ''' gives "007", and an S already L long or longer is returned unchanged.
    ''' </summary>
    Private Function PadL(ByRef S As String, ByRef L As Integer, ByRef C As String) As String

        If L > Len(S) Then
            PadL = New String(CChar(C), (L - Len(S))) & S
        Else
            PadL = S
        End If


    End Function

    ''' <summary>
    ''' True when every source header matched a field, including when there are no headers at all;
    ''' fields with no source column do not affect the result.
    ''' </summary>
    Private Function PerfectMatch() As Boolean
        Dim i As Integer

        PerfectMatch = True

        For i = 0 To SC - 1
            If SCols(i).FID = -1 Then
                PerfectMatch = False
                Exit For
            End If
        Next i
    End Function


    ''' <summary>
    ''' S becomes the latest 6 April on or before D, and E the first 5 April on or after it. For
    ''' example, D = 1 May 2024 gives 6 April 2024 and 5 April 2025, and D = 1 February 2024 gives 6
    ''' April 2023 and 5 April 2024.
    ''' </summary>
    Private Sub GetTaxYearDates(ByVal D As Date, ByRef S As Date, ByRef E As Date)
        S = New Date(D.Year, 4, 6)
        E = New Date(D.Year, 4, 5)
        If D < S Then S = S.AddYears(-1)
        If D > E Then E = E.AddYears(1)
    End Sub

    ''' <summary>
    ''' Maps a tax year end to the short year label and its 5 April date; for example, 2023 gives
    ''' RTY "22-23" and PerEnd "2023-04-05". Any year from 2026 maps to "25-26", and anything below
    ''' 2015 maps to "13-14". The thresholds have to stay in step with CloseFile and GenBody2013.
    ''' </summary>
    Public Sub SetRTY(ByVal UseTaxYearEnd As Integer)

        mretDate = Format(Now, "yyyy-MM-dd")
        If UseTaxYearEnd >= 2026 Then
            relatedTaxYear = "2026-04-05"
            RTY = "25-26"
        ElseIf UseTaxYearEnd >= 2025 Then
            relatedTaxYear = "2025-04-05"
            RTY = "24-25"
        ElseIf UseTaxYearEnd >= 2024 Then
            relatedTaxYear = "2024-04-05"
            RTY = "23-24"
        ElseIf UseTaxYearEnd >= 2023 Then
            relatedTaxYear = "2023-04-05"
            RTY = "22-23"
        ElseIf UseTaxYearEnd >= 2022 Then
            relatedTaxYear = "2022-04-05"
            RTY = "21-22"
        ElseIf UseTaxYearEnd >= 2021 Then
            relatedTaxYear = "2021-04-05"
            RTY = "20-21"
        ElseIf UseTaxYearEnd >= 2020 Then
            relatedTaxYear = "2020-04-05"
            RTY = "19-20"
        ElseIf UseTaxYearEnd >= 2019 Then
            relatedTaxYear = "2019-04-05"
            RTY = "18-19"
        ElseIf UseTaxYearEnd >= 2018 Then
            relatedTaxYear = "2018-04-05"
            RTY = "17-18"
        ElseIf UseTaxYearEnd >= 2017 Then
            relatedTaxYear = "2017-04-05"
            RTY = "16-17"
        ElseIf UseTaxYearEnd = 2016 Then
            relatedTaxYear = "2016-04-05"
            RTY = "15-16"
        ElseIf UseTaxYearEnd = 2015 Then
            relatedTaxYear = "2015-04-05"
            RTY = "14-15"
        Else
            relatedTaxYear = "2014-04-05"
            RTY = "13-14"
        End If
        ' set the period end to be the end of the current tax year
        PerEnd = relatedTaxYear
    End Sub

    '##WRITECODE##
    Sub New(ByVal f_DataCon As AlveNia.DataConnection)
        ' The only constructor; the data connection is needed for payroll lookups in both the
        ' sheet and XML imports.
        Me.m_DataCon = f_DataCon
    End Sub


    ''' <summary>
    ''' XMLFile, XMLConts and S run in parallel, one entry per document, and SubRC holds each
    ''' document's record count. If the IR mark check fails, only the files that Valid flags are
    ''' submitted, with their counts summed, and KeepFlagged trims the Gen* arrays the same way so
    ''' they stay aligned. If no file is flagged, nothing is submitted.
    ''' </summary>
    Sub AutoSub(ByVal XMLFile() As String, ByVal XMLConts() As String, ByVal S() As String, ByVal SubRC() As Integer, ByVal AutoClose As Boolean)
        Dim Valid() As Boolean = Nothing
        Dim NV As Integer = 0
        Dim Nos As Long
        Dim NVF() As String
        Dim NVC() As String
        Dim Snd() As String
        Dim NRC As Integer
        Dim i As Integer

        If XMLFile Is Nothing Then Exit Sub

        If (BypassCheck OrElse ValidateIRMarks1("EPS", True, EPSFolder, XMLFile, GenIRMark, Valid, NV, Nothing, Nothing)) Then
            Nos = UBound(XMLFile) + 1
            ' When every file is submitted, the record count reported is the RC field, not the sum
            ' of SubRC.
            SubmitXML(XMLConts, XMLFile, S, RC, AutoClose)
        Else
            If NV > 0 AndAlso Not (Valid Is Nothing) Then
                NVF = Nothing
                NVC = Nothing
                Nos = 0
                Snd = Nothing
                NRC = 0
                For i = 0 To UBound(Valid)
                    If Valid(i) Then
                        ReDim Preserve NVF(Nos)
                        NVF(Nos) = XMLFile(i)
                        ReDim Preserve NVC(Nos)
                        NVC(Nos) = XMLConts(i)
                        ReDim Preserve Snd(Nos)
                        Snd(Nos) = S(i)
                        NRC += SubRC(i)
                        Nos += 1
                    End If
                Next i
                If Nos > 0 Then
                    KeepFlagged(Valid, GenClass, GenIRMark, GenMinDt, GenMaxDt, GenOffNo, GenOffRef, Stats)
                    SubmitXML(NVC, NVF, Snd, NRC, AutoClose)
                End If
            End If

        End If

    End Sub


    ''' <summary>
    ''' Fills the submitter with the folder, registry and application settings and the per-document
    ''' Gen* arrays, and sizes CorrID to the file count before submitting. Submitted is set only
    ''' when every result is True, while RecFile is set when at least one result is True.
    ''' </summary>
    Private Sub SubmitXML(ByRef xml() As String, ByRef FN() As String, ByVal S() As String, ByVal fRC As Long, ByVal CloseScreen As Boolean)
        ' instantiate  new of the submitter class
        Dim frm As New VELROLIXSubmitter.cSubmit
        Dim r() As Boolean
        Dim RecFiles() As String = Nothing
        Dim ST As String
        ST = "Report Type: Employer Payment Summary" & vbCrLf & "No Records: " & fRC
        frm.ComsFldr = XMLComsFldr("EPS")
        frm.AppPath = AppDataPath
        frm.RegPath = APP_REF
        frm.DOCDESC = "EPS"
        frm.SubTyp = SubTyp
        frm.IsVista = IsVista
        frm.Senders = S
        ReDim frm.CorrID(UBound(FN))
        frm.GenClass = GenClass
        frm.GenIRMark = GenIRMark
        frm.GenMaxDt = GenMaxDt
        frm.GenMinDt = GenMinDt
        frm.GenOffNo = GenOffNo
        frm.GenOffRef = GenOffRef
        frm.Stats = Stats
        r = frm.HMRCSubmitXMLString(SubmitStatistics, MoveReceipt, SubServer, xml, EPSFolder, FN, ST, "EPS", RecFiles, CloseScreen)
        If IsAllTrue(r) Then Submitted = True
        If Array.Exists(r, AddressOf IsTrue) Then RecFile = RecFiles
    End Sub

    ''' <summary>
    ''' Loads one XML file whose EmployerPaymentSummary element is either the root or inside a
    ''' GovTalk envelope, and appends its row through ImportXML. Without AddToExist, the rows are
    ''' then validated (or PAYE-checked when skipping), and any exceptions are shown and make the
    ''' result False. With AddToExist, validation is left to ValidateMerged after all files are
    ''' added.
    ''' </summary>
    Private Function ProcessXML2013(ByVal Con As AlveNia.DataConnection, ByVal File As String, Optional ByVal AddToExist As Boolean = False) As Boolean
        Dim ErrMsg As String
        Dim Es() As Exceptions
        Dim EC As Integer
        Dim xmlDoc As Xml.XmlDocument

        FPS_MaxReached = False
        InitPB(True)

        ErrMsg = ""
        Es = Nothing
        EC = 0
        If Not AddToExist Then RC = 0
        xmlDoc = New Xml.XmlDocument


        If Not LoadXMLObj(xmlDoc, File, "GovTalkMessage/Body/IRenvelope/EmployerPaymentSummary", "EmployerPaymentSummary", True, ErrMsg) Then
            ' A load failure becomes a single exception whose message includes the loader's error
            ' text when there is one.
            AddExc(Es, EC, "", "Error Loading File" & IIf(ErrMsg <> "", " - " & ErrMsg, ""))
        Else

            If Not AddToExist Then
                SkipVal = SkipValidation
                Exc_RecNumber = 0
                Exc_RecCount = RC
            Else
                ' Appending switches the shared SkipValidation setting off, and SkipVal is forced
                ' True after the import, so a single appended file is never validated on its own.
                SkipValidation = False
            End If

            Try
                ImportXML(Con, xmlDoc)
                If Not AddToExist Then
                    SkipVal = SkipValidation
                    If FPS_ExceptionsToFile Then CreateFile(File)
                    Exc_RecNumber = 0
                    Exc_RecCount = RC
                    If Not (SkipVal) Then
                        Validation2013(Rows, RC, Es, EC, True, 0)
                    Else
                        MakePRCol(Rows, RC, Es, EC, True, 0)
                    End If
                Else
                    SkipVal = True
                End If
            Catch ex As VELROLIXBase.MaxExcMessage

            End Try
        End If

        If Not AddToExist AndAlso (EC > 0) Then
            DispExceptions(Es, EC)
        Else
            ProcessXML2013 = True
        End If
    End Function


    ''' <summary>
    ''' Validates every row gathered by earlier appends in one pass, writing exceptions to a file
    ''' when that is set. It returns True only when no exception was found; hitting the exception
    ''' limit stops the pass early.
    ''' </summary>
    Public Function ValidateMerged(ByVal Con As AlveNia.DataConnection, ByVal File As String) As Boolean
        Dim Es() As Exceptions
        Dim EC As Integer
        ValidateMerged = False
        FPS_MaxReached = False
        InitPB(True)

        Es = Nothing
        EC = 0
        SkipVal = SkipValidation
        If FPS_ExceptionsToFile Then CreateFile(File)
        Exc_RecNumber = 0
        Exc_RecCount = RC
        Try
            If Not (SkipVal) Then
                Validation2013(Rows, RC, Es, EC, True, 0)
            Else
                MakePRCol(Rows, RC, Es, EC, True, 0)
            End If

        Catch ex As VELROLIXBase.MaxExcMessage
            ' Do Nothing
        End Try

        If EC > 0 Then
            DispExceptions(Es, EC)
        Else
            ValidateMerged = True
        End If
    End Function
    '##WRITECODE##
    Protected Overloads Sub ImportXML(ByVal Con As AlveNia.DataConnection, ByVal Doc As Xml.XmlDocument)
        Dim rt As String

        ' The prefix lets the same paths work for a bare EmployerPaymentSummary document and for
        ' one wrapped in the GovTalk envelope.
        Dim PreNod As String = ""
        If Doc.SelectSingleNode("EmployerPaymentSummary") Is Nothing Then
            PreNod = "GovTalkMessage/Body/IRenvelope/"

        End If


        Dim EmpOffNum As String = GetNode(Doc, PreNod & "EmployerPaymentSummary/EmpRefs/OfficeNo", "T")
        Dim EmpPayeeRef As String = GetNode(Doc, PreNod & "EmployerPaymentSummary/EmpRefs/PayeRef", "T")
        rt = GetNode(Doc, PreNod & "EmployerPaymentSummary/RelatedTaxYear", "T")
        Dim i As Integer = 0

        ' Each call appends exactly one row, and RC is then set to the new length of Rows.
        If Rows IsNot Nothing Then i = UBound(Rows) + 1
        ReDim Preserve Rows(i)
        With Rows(i)

            ' Office number and PAYE ref are joined with "/" only when both exist: "123" and
            ' "AB456" give "123/AB456", and if either is missing, the result is just the other.
            .PayeRef = EmpOffNum & IIf(EmpOffNum = "" Or EmpPayeeRef = "", "", "/") & EmpPayeeRef
            .PRID = GetPRID(.PayeRef)
            ' get payrollname from payroll ID
            Dim prnum As Long = CDecL(.PRID)
            If prnum > 0 Then
                .PRName = Con.GetPayrollName(prnum, Nothing)
            End If

            ' The tax year end comes from RelatedTaxYear, so a file with a missing or malformed
            ' value gets the end of the current tax year.
            .TaxYearEndDate = VELROLIXDataClasses.GlobalProcs.FormatXD(GetTaxYearEndDate(rt))
            .TaxMonth = GetNode(Doc, PreNod & "EmployerPaymentSummary/RecoverableAmountsYTD/TaxMonth", "T")
            .NoPaymentForPeriod = GetNode(Doc, PreNod & "EmployerPaymentSummary/NoPaymentForPeriod", "T")
            .NoPaymentDateFrom = GetNode(Doc, PreNod & "EmployerPaymentSummary/NoPaymentDates/From", "D")
            .NoPaymentDateTo = GetNode(Doc, PreNod & "EmployerPaymentSummary/NoPaymentDates/To", "D")
            .PeriodOfInactivityFrom = GetNode(Doc, PreNod & "EmployerPaymentSummary/PeriodOfInactivity/From", "D")
            .PeriodOfInactivityTo = GetNode(Doc, PreNod & "EmployerPaymentSummary/PeriodOfInactivity/To", "D")
            .EmpAllceInd = GetNode(Doc, PreNod & "EmployerPaymentSummary/EmpAllceInd", "T")
            .SMPRecoveredYTD = GetNode(Doc, PreNod & "EmployerPaymentSummary/RecoverableAmountsYTD/SMPRecovered", "C")
            ' GetNodeAlt accepts the newer element name first and falls back to the older one, so
            ' both schema variants fill the same field.
            .SPPRecoveredYTD = GetNodeAlt(Doc, PreNod & "EmployerPaymentSummary/RecoverableAmountsYTD/SPPRecovered", PreNod & "EmployerPaymentSummary/RecoverableAmountsYTD/OSPPRecovered", "C")
            .SAPRecoveredYTD = GetNode(Doc, PreNod & "EmployerPaymentSummary/RecoverableAmountsYTD/SAPRecovered", "C")
            .ShPPRecoveredYTD = GetNodeAlt(Doc, PreNod & "EmployerPaymentSummary/RecoverableAmountsYTD/ShPPRecovered", PreNod & "EmployerPaymentSummary/RecoverableAmountsYTD/ASPPRecovered", "C")
            .NICCompensationOnSMPYTD = GetNode(Doc, PreNod & "EmployerPaymentSummary/RecoverableAmountsYTD/NICCompensationOnSMP", "C")
            .NICCompensationOnSPPYTD = GetNodeAlt(Doc, PreNod & "EmployerPaymentSummary/RecoverableAmountsYTD/NICCompensationOnSPP", PreNod & "EmployerPaymentSummary/RecoverableAmountsYTD/NICCompensationOnOSPP", "C")
            .NICCompensationOnSAPYTD = GetNode(Doc, PreNod & "EmployerPaymentSummary/RecoverableAmountsYTD/NICCompensationOnSAP", "C")
            .NICCompensationOnShPPYTD = GetNodeAlt(Doc, PreNod & "EmployerPaymentSummary/RecoverableAmountsYTD/NICCompensationOnShPP", PreNod & "EmployerPaymentSummary/RecoverableAmountsYTD/NICCompensationOnASPP", "C")
            .CISDeductionsSufferedYTD = GetNode(Doc, PreNod & "EmployerPaymentSummary/RecoverableAmountsYTD/CISDeductionsSufferedYTD", "C")
            .AccountHoldersName = GetNode(Doc, PreNod & "EmployerPaymentSummary/Account/AccountHoldersName", "T")
            .AccountNo = GetNode(Doc, PreNod & "EmployerPaymentSummary/Account/AccountNo", "T")
            .SortCode = GetNode(Doc, PreNod & "EmployerPaymentSummary/Account/SortCode", "T")
            .BuildingSocRef = GetNode(Doc, PreNod & "EmployerPaymentSummary/Account/BuildingSocRef", "T")
            .FinalSubmission = GetNode(Doc, PreNod & "EmployerPaymentSummary/FinalSubmission/ForYear", "T")
            .SchemeCeased = GetNode(Doc, PreNod & "EmployerPaymentSummary/FinalSubmission/BecauseSchemeCeased", "T")
            .CeasedDate = GetNode(Doc, PreNod & "EmployerPaymentSummary/FinalSubmission/DateSchemeCeased", "D")
            .ALAnnualAllce = GetNode(Doc, PreNod & "EmployerPaymentSummary/ApprenticeshipLevy/AnnualAllce", "C")
            ' Type "V" is not a listed case in GetNode, so the levy due is copied as raw text
            ' without the money check.
            .ALLevyDueYTD = GetNode(Doc, PreNod & "EmployerPaymentSummary/ApprenticeshipLevy/LevyDueYTD", "V")
            .ALTaxMonth = GetNode(Doc, PreNod & "EmployerPaymentSummary/ApprenticeshipLevy/TaxMonth", "T")
        End With

        RC = i + 1
    End Sub

    ''' <summary>
    ''' Defaults to the day before the next tax year starts. A label matching "yy-yy" overrides it:
    ''' "24-25" gives 5 April 2025, taken from the last two digits plus 2000. Any other form, such
    ''' as "2024-25", keeps the default.
    ''' </summary>
    Private Function GetTaxYearEndDate(ByVal RTY As String) As Date

        Dim Res As New Date
        Res = GetCurrentTaxYearStartDate()
        Res = Res.AddYears(1)
        Res = Res.AddDays(-1)


        If System.Text.RegularExpressions.Regex.IsMatch(RTY, "^[0-9]{2}-[0-9]{2}$") Then
            Dim Yr As Integer = 2000 + VELROLIXDataClasses.GlobalProcs.CIntS(Mid(RTY, 4, 2))
            Res = New Date(Yr, 4, 5)
        End If

        Return Res
    End Function


    ''' <summary>
    ''' A missing node gives "". The first letter of T chooses the handling: D formats the text as
    ''' yyyy-MM-dd (CDate throws on text that is not a date), C passes it through ValidateTxtSt with
    ''' a 9-digit limit, and anything else returns the trimmed text.
    ''' </summary>
    Private Function GetNode(ByVal D As Xml.XmlDocument, ByVal N As String, ByVal T As String) As String
        Dim Res As String = ""

        Dim N2 As Xml.XmlNode
        Dim S As String

        N2 = D.SelectSingleNode(N)
        If Not (N2 Is Nothing) Then
            S = Trim(N2.InnerText)
            Select Case T.Substring(0, 1).ToUpper
                Case "D"
                    Res = Format(CDate(S), "yyyy-MM-dd")
                Case "C"
                    Res = ValidateTxtSt(S, 9)
                Case Else
                    Res = S
            End Select

        End If

        Return Res

    End Function
    ''' <summary>
    ''' Same as GetNode, except that AN is tried when N finds no node.
    ''' </summary>
    Private Function GetNodeAlt(ByVal D As Xml.XmlDocument, ByVal N As String, ByVal AN As String, ByVal T As String) As String
        Dim Res As String = ""

        Dim N2 As Xml.XmlNode
        Dim S As String

        N2 = D.SelectSingleNode(N)
        If N2 Is Nothing Then N2 = D.SelectSingleNode(AN)
        If Not (N2 Is Nothing) Then
            S = Trim(N2.InnerText)
            Select Case T.Substring(0, 1).ToUpper
                Case "D"
                    Res = Format(CDate(S), "yyyy-MM-dd")
                Case "C"
                    Res = ValidateTxtSt(S, 9)
                Case Else
                    Res = S
            End Select

        End If

        Return Res

    End Function


    ''' <summary>
    ''' Accepts a money string with up to N whole digits and no leading zero (a single "0" is
    ''' allowed), plus up to two decimals, and returns it with exactly two decimals. "12.5" gives
    ''' "12.50", "7" gives "7.00" and "0.5" gives "0.50". "007.10", "12.345", ".5", "-5" and "1,234"
    ''' give "", and "" is returned unchanged.
    ''' </summary>
    Private Function ValidateTxtSt(ByVal S As String, ByRef N As Integer) As String
        ' monetary field
        Dim Ip As Short
        Dim F1 As String
        Dim F2 As String

        If S = "" Then
            ValidateTxtSt = S
        Else
            Ip = InStr(1, S, ".")
            If Ip > 0 Then
                F1 = Mid(S, 1, Ip - 1)
                F2 = Mid(S, Ip + 1)
            Else
                F1 = S
                F2 = ""
            End If
            If F2 = "" Then F2 = "0"

            If IsNumericString(F1, N) And IsNumericString(F2, 2, True) Then
                ValidateTxtSt = F1 & "." & Mid(IIf(F2.Length = 1, F2 & "0", F2), 1, 2)
            Else
                ValidateTxtSt = ""
            End If

        End If
    End Function
    ''' <summary>
    ''' A single character passes if it is any digit. An empty string, or one longer than ML, fails.
    ''' Otherwise the first digit must be 1-9, or 0-9 when IsRDP is set, and every later character
    ''' must be a digit; "05" passes only with IsRDP.
    ''' </summary>
    Private Function IsNumericString(ByRef N As String, ByRef ML As Integer, Optional ByVal IsRDP As Boolean = False) As Boolean
        Dim i As Integer
        Dim NL As Integer

        NL = Len(N)
        Select Case NL
            Case 1
                IsNumericString = (N Like "[0-9]")
            Case Is > ML, Is < 1
                IsNumericString = False
            Case Else
                IsNumericString = True
                For i = 1 To NL
                    If Not (Mid(N, i, 1) Like IIf(i = 1, IIf(IsRDP, "[0-9]", "[1-9]"), "[0-9]")) Then
                        IsNumericString = False
                        Exit For
                    End If
                Next i
        End Select
    End Function
End Class
