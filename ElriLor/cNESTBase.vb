Imports VELROLIXBase
Imports VELROLIXBase.ColMatching
Imports Microsoft.Office.Interop

''' <summary>
''' Shared base for the NEST pension imports, which read a spreadsheet or CSV file into NESTAERows.
''' ProcessSheet2013 calls LoadFormats2013 first, then matches each source header against DCols
''' through AddSSCol, and lets the user pair any unmatched headers in frmColHdrs. It then reads
''' every kept row through the subclass's GetRow2013 and checks it with Validate2013. If no row is
''' refused, it records each row's index in Col under the row's Key. GenerateFile later passes Rows,
''' RC and Col's grouping to GenerateXML2013. SCols, SC, HSCol and Keys are instance state set while
''' a file loads, so one import must finish before another starts on the same object.
''' </summary>
Public Delegate Sub MoveNESTAE()

''' <summary>
''' What the NEST pension imports share: reading a sheet or CSV file into NESTAERows through the
''' column matching, checking each row (Validate2013 of the import), grouping the rows into one
''' submission each (Col, by the row's Key) and writing the submissions (GenerateXML2013).
''' </summary>
Public MustInherit Class cNESTBase
    Inherits VELROLIXBase._IImport

    ''' <summary>
    ''' Every field is kept as the text read from the file. Key decides which entry of Col the row
    ''' joins in ProcessSheet2013, so rows with equal Key end up in one submission.
    ''' </summary>
    Public Structure NESTAERows
        Public NESTEmployerRef, EmpName, Key, UniqueRecordIdentifier As String
        Public Title, Forename, Middlename, Surname, DateOfBirth, NINumber, IsNiNumberUnavailable, AlternativeUniqueIdentifyer As String
        Public Address1, Address2, TownOrCity, County, PostCode, CountryName, WorkEmail, PersonalEmail, Gender As String
        Public EnrolmentType, GroupName, PaymentSource, StartDate, IsMemberOverseasNationalAwaitingNINumber As String
        Public EarningsPeriodEndDate, EarningsPeriodStartDate, PaymentDueDate, Frequency As String
        Public PensionableEarnings, FamilyLeaveEarnings, EmployerContribution, MemberContribution As String
        Public PartialorNonPaymentReason, PartialorNonPaymentEffectiveDate, Group2Name, GroupChangeEffectiveDate, NewPaymentSource As String
        Public Group2PensionableEarnings, Group2EmployerContributions, Group2MemberContributions, OptoutReference, Optoutwithinallowedperiod As String
        Public SecondEnrolmentPensionableEarnings, SecondEnrolmentEmployerContribution, SecondEnrolmentMemberContribution, BulkUpdateToNoContributionFlag As String
    End Structure

    ''' <summary>One submission: its header values and the indexes into Rows of its members (ID(0) to ID(U)).</summary>
    Public Class IDS
        Public NESTEmployerRef, NESTEmployerName, BulkUpdateToNoContributionFlag As String
        Public EarningsPeriodEndDate, EarningsPeriodStartDate, PaymentSource, PaymentDueDate, Frequency As String
        ''' <summary>
        ''' U starts at -1, so the first member makes it 0 with ID holding one slot. ID stays
        ''' Nothing until then, and the member count is always U + 1.
        ''' </summary>
        Public U As Integer = -1
        Public ID() As Integer
    End Class

    ''' <summary>
    ''' GetNESTUserDets passes this key to Encryptor.DecryptString for each employer's stored NEST
    ''' user ID and password.
    ''' </summary>
    Private Const NestPWD As String = "ENCRYPTION_KEY_PLACEHOLDER"

    Public CDGOpen As System.Windows.Forms.OpenFileDialog
    Public DataCon As AlveNia.DataConnection
    Public MoveNESTAE As MoveNESTAE
    Public SubmitStatistics As VELROLIXSubmitter.Misc.SubmitStatistics
    Public MoveReceipt As VELROLIXSubmitter.Misc.MoveReceipt
    Public Sheet As Integer
    Public CSV_Delimeter As String
    Public CSV_IncHdrs As Boolean
    Public CSV_DateForm As String
    Public CSV_DataEnc As Boolean = True
    Public SkipVal As Boolean = False
    Public HSCol As Integer = -1
    Public Rows() As NESTAERows = Nothing
    ''' <summary>
    ''' ProcessSheet2013 resets this to 0 and sets it to the number of kept rows, even when some
    ''' rows are refused.
    ''' </summary>
    Public RC As Integer
    ''' <summary>The stored NEST employers, by upper-case employer reference.</summary>
    Public EmpRefs As Dictionary(Of String, VELROLIXDataClasses.NestEmpRef)
    ''' <summary>
    ''' ProcessSheet2013 replaces this at its start. The default comparer is case-sensitive, so Keys
    ''' differing only in case become separate submissions.
    ''' </summary>
    Public Col As New Dictionary(Of String, IDS)

    ''' <summary>
    ''' PopLists shows entries 0 to DC - 1 of DCols.
    ''' </summary>
    Protected DC As Integer
    ''' <summary>
    ''' Maps an upper-case format name to its index in DCols for GetCellData. ProcessSheet2013 sets
    ''' it to Nothing at its end, so GetCellData works only while a file is being read.
    ''' </summary>
    Protected Keys As Collection
    Protected m_xslfile As String = ""
    ''' <summary>
    ''' Holds one entry per non-empty source header except the include column. Nm is the header
    ''' text, ColId the 1-based file column, and FID the matched DCols index or -1.
    ''' </summary>
    Private SCols() As SpreadsheetCols
    ''' <summary>
    ''' Number of filled entries in SCols. AddSSCol grows the array by one slot per call.
    ''' </summary>
    Private SC As Integer

    Public Property XSLFile As String
        Get
            Return m_xslfile
        End Get
        Set(value As String)
            m_xslfile = value
        End Set
    End Property
    Public Property AppDataPath() As String
        Get
            Return Properties.AppDataPath
        End Get
        Set(ByVal Value As String)
            Properties.AppDataPath = Value
        End Set
    End Property
    Public Property APP_REF() As String
        Get
            Return Properties.APP_REF
        End Get
        Set(ByVal Value As String)
            Properties.APP_REF = Value
        End Set
    End Property
    Public Property IsVista() As Boolean
        Get
            Return Properties.IsVista
        End Get
        Set(ByVal Value As Boolean)
            Properties.IsVista = Value
        End Set
    End Property
    Public Property SubTyp() As String
        Get
            Return Properties.SubTyp
        End Get
        Set(ByVal Value As String)
            Properties.SubTyp = Value
        End Set
    End Property
    Public Property NESTAEFolder() As String
        Get
            Return Properties.NESTAEFolder
        End Get
        Set(ByVal Value As String)
            Properties.NESTAEFolder = Value
        End Set
    End Property
    Public Property PRODNM() As String
        Get
            Return Properties.PRODNM
        End Get
        Set(ByVal Value As String)
            Properties.PRODNM = Value
        End Set
    End Property
    Public Property PRODVER() As String
        Get
            Return Properties.PRODVER
        End Get
        Set(ByVal Value As String)
            Properties.PRODVER = Value
        End Set
    End Property

    Protected MustOverride Sub LoadFormats2013()
    Protected MustOverride Function CSVHeaders() As String()
    Protected MustOverride Function GetRow2013(ByVal Flds() As String, ByVal CSV As Boolean) As NESTAERows
    Protected MustOverride Function Validate2013(ByRef R As NESTAERows, ByRef Ri As Integer, ByRef E() As Exceptions, ByRef EC As Integer, Optional ByVal SF As Boolean = False) As Boolean
    Protected MustOverride Function GenerateXML2013(ByVal DC As AlveNia.DataConnection, ByRef RS() As NESTAERows, ByRef RC As Integer, ByRef FN() As String, ByRef FullPaths() As String, ByRef NoRecs As Long(), ByRef ERefs() As String, ByRef UID() As String, ByRef Pwd() As String, ByRef NSRID As Long(), ByVal SubTyp As String, ByRef OwnerID As Long(), ByRef EmpNames() As String, ByVal UseGlblUser As Boolean, ByVal GlblUser As String, ByVal UseGlblPwd As Boolean, ByVal GlblPwd As String) As String()

#Region "Reading the file"
    ''' <summary>
    ''' Reads the rows of File (a spreadsheet, or CSV with the CSV_ settings), checks them against
    ''' the stored NEST employers and groups them into submissions. True when no row was refused;
    ''' otherwise the exceptions are shown. XML files are not taken.
    ''' </summary>
    Public Function ProcessSheet2013(ByVal File As String, ByVal IsXML As Boolean, ByVal IsCSV As Boolean) As Boolean
        ' CF is the CSV file that GetData2013 reads: a temporary copy for a spreadsheet, or the
        ' input file itself for CSV.
        Dim CF As String = ""
        Dim NR As Long
        Dim R() As NESTAERows = Nothing
        Dim E() As Exceptions = Nothing
        Dim EC As Integer = 0
        Dim IsOK As Boolean = True
        ' An XML file is refused before anything is reset, so Col, RC and Rows keep the previous
        ' import.
        If IsXML Then Return False

        InitPB(True)
        RC = 0
        Col = New Dictionary(Of String, IDS)
        LoadFormats2013()
        EmpRefs = DataCon.PopulateNestList()
        If Not IsCSV Then
            LoadSSColsHdr(File, CF, NR)
        Else
            LoadCSVColsHdr(File, CF, NR, CSV_Delimeter, CSV_DataEnc, CSV_IncHdrs)
        End If
        IncPB()

        ' If any header lacks a matching format, PopLists fills the form so the user can pair
        ' columns. When the form leaves IsOK False, no rows are read, but the temporary CSV is
        ' still deleted below.
        If Not PerfectMatch() Then
            Dim frm As New frmColHdrs
            PopLists(frm)
            frm.Ref = Me
            frm.ShowDialog()
            IsOK = frm.IsOK
        End If
        IncPB()

        If IsOK Then
            ' A spreadsheet copy always starts with its header row, and Excel writes it
            ' comma-delimited. A CSV file has a header row only when CSV_IncHdrs is set.
            Dim IncHdrs As Boolean = Not IsCSV OrElse CSV_IncHdrs
            GetData2013(CF, R, RC, IIf(IsCSV, CSV_Delimeter, ","), IncHdrs, IsCSV)
            For I As Integer = 0 To RC - 1
                ' Ri gives each kept row a file row number: with a header, I = 0 gives 2, the
                ' first line after the header. Rows skipped by GetData2013 are not counted.
                Dim Ri As Integer = I + IIf(IncHdrs, 2, 1)
                ' E and EC are passed ByRef, so each call appends its exceptions and raises EC.
                ' The Boolean result is not used; only EC decides the outcome.
                Validate2013(R(I), Ri, E, EC, True)
                IncPB()
            Next
            ' An empty import without other errors gets one exception on row "0", so it is refused
            ' rather than reported as a success.
            If EC = 0 And RC = 0 Then AddExc(E, EC, "0", "No Records To Be Imported")
            If EC > 0 Then
                Dim FrmExc As New frmExc
                FrmExc.Text = "   NEST Exceptions"
                For I As Integer = 0 To EC - 1
                    FrmExc.lvExcs.Items.Add(E(I).R).SubItems.Add(E(I).Msg)
                Next
                FrmExc.ShowDialog()
            Else
                ' The first row of each Key supplies the group's header values, and later rows of
                ' that Key only add their index. For Keys A, B, A, Col("A").ID becomes {0, 2} with
                ' U = 1, and Col("B").ID becomes {1} with U = 0.
                Rows = R
                For I As Integer = 0 To RC - 1
                    If Not Col.ContainsKey(R(I).Key) Then
                        Dim G As New IDS
                        With R(I)
                            G.NESTEmployerRef = .NESTEmployerRef : G.NESTEmployerName = .EmpName
                            G.BulkUpdateToNoContributionFlag = .BulkUpdateToNoContributionFlag
                            G.EarningsPeriodEndDate = .EarningsPeriodEndDate : G.EarningsPeriodStartDate = .EarningsPeriodStartDate
                            G.PaymentSource = .PaymentSource : G.PaymentDueDate = .PaymentDueDate : G.Frequency = .Frequency
                        End With
                        Col.Add(R(I).Key, G)
                    End If
                    With Col(R(I).Key)
                        .U += 1
                        ReDim Preserve .ID(.U)
                        .ID(.U) = I
                    End With
                Next
            End If
        End If
        Keys = Nothing
        ' For CSV input, CF is the user's own file, so only the spreadsheet's temporary copy is
        ' deleted.
        If Not IsCSV AndAlso CF <> "" Then Kill(CF)
        Return EC = 0 AndAlso IsOK
    End Function

    ''' <summary>
    ''' Reads row 1 of the chosen sheet as headers and saves the sheet as a CSV at
    ''' FileProps.CSVFileName. The Finally closes the workbook unsaved and quits Excel even when a
    ''' step fails.
    ''' </summary>
    Private Sub LoadSSColsHdr(ByRef F As String, ByRef CF As String, ByRef NR As Long)
        Dim xlApp As New Excel.Application
        Dim xlWkBk As Excel.Workbook = xlApp.Workbooks.Open(F, ReadOnly:=True)
        Try
            ' A Sheet of 0 or less means the first worksheet; otherwise it is Excel's 1-based
            ' sheet number.
            Dim xlWkSht As Excel.Worksheet = xlWkBk.Worksheets.Item(IIf(Sheet > 0, Sheet, 1))
            ' Each data row later adds two steps: one when read and one when checked, or both at
            ' once when skipped.
            IncPBMax(xlWkSht.UsedRange.Rows.Count * 2 - 1)
            SC = 0
            HSCol = -1
            For I As Integer = 1 To xlWkSht.UsedRange.Columns.Count
                Dim H As String = xlWkSht.Cells(1, I).text
                If H <> "" Then
                    ' The first header equal to UCheckIncludeCol, ignoring case and spaces,
                    ' becomes the include column and is not matched to a format. I - 1 turns the
                    ' 1-based cell into the 0-based field index that GetData2013 uses.
                    If HSCol < 0 AndAlso Replace(UCase(H), " ", "") = UCheckIncludeCol Then HSCol = I - 1 Else AddSSCol(H, I)
                End If
            Next
            NR = xlWkSht.UsedRange.Rows.Count
            CF = FileProps.CSVFileName
            ' Date columns are formatted before saving, so the CSV holds sheet dates in one fixed
            ' form and GetCellDataDt leaves them as they are.
            FormatDateSSCol(xlWkSht, GetDateCols(DCols, SCols))
            ' SaveAs with xlCSV writes only the active sheet, so the chosen sheet is activated
            ' first.
            xlWkSht.Activate()
            xlWkSht.SaveAs(CF, Excel.XlFileFormat.xlCSV)
        Finally
            xlWkBk.Close(False)
            xlApp.Quit()
        End Try
    End Sub

    ''' <summary>A CSV file is read in place; without a header row its columns are taken in the CSVHeaders order.</summary>
    Private Sub LoadCSVColsHdr(ByRef F As String, ByRef CF As String, ByRef NR As Long, ByVal Del As String, ByVal Enc As Boolean, ByVal IncHdrs As Boolean)
        ' The file is parsed twice: here for headers and a row count, then again in GetData2013
        ' for the data.
        Using P As New FileIO.TextFieldParser(F)
            P.TextFieldType = FileIO.FieldType.Delimited
            P.SetDelimiters(Del)
            P.HasFieldsEnclosedInQuotes = Enc
            SC = 0
            HSCol = -1
            Dim Hdrs() As String = CSVHeaders()
            If IncHdrs AndAlso Not P.EndOfData Then Hdrs = P.ReadFields()
            For I As Integer = 0 To UBound(Hdrs)
                If Hdrs(I) <> "" Then
                    If HSCol < 0 AndAlso Replace(UCase(Hdrs(I)), " ", "") = UCheckIncludeCol Then HSCol = I Else AddSSCol(Hdrs(I), I + 1)
                End If
            Next
            CF = F
            NR = 0
            Do While Not P.EndOfData
                P.ReadFields()
                NR += 1
            Loop
            IncPBMax(CInt(NR * 2 - 1))
        End Using
    End Sub

    ''' <summary>
    ''' SrcCol on the matched format stores the index into SCols, not the file column. GetCellData
    ''' follows it to SCols and then to ColId. When two headers match the same format, the later one
    ''' wins.
    ''' </summary>
    Private Sub AddSSCol(ByVal N As String, ByVal Col As Integer)
        ReDim Preserve SCols(SC)
        SCols(SC).Nm = N
        SCols(SC).ColId = Col
        SCols(SC).FID = GetColID(DCols, N)
        If SCols(SC).FID > -1 Then
            DCols(SCols(SC).FID).SrcName = N
            DCols(SCols(SC).FID).SrcCol = SC
        End If
        SC += 1
    End Sub

    ''' <summary>
    ''' Only source headers are checked, so a format with no source column does not fail the match.
    ''' A file with no headers gives True.
    ''' </summary>
    Private Function PerfectMatch() As Boolean
        For I As Integer = 0 To SC - 1
            If SCols(I).FID = -1 Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Each pairing row's Tag holds its DCols index, and its second cell's Tag holds the paired
    ''' SCols index. GetResData reads both back. lstH lists only the unmatched headers, with the
    ''' SCols index as item data.
    ''' </summary>
    Private Sub PopLists(ByVal frm As frmColHdrs)
        frm.lvPairings.Items.Clear()
        For I As Integer = 0 To DC - 1
            With frm.lvPairings.Items.Add(DCols(I).Nm)
                .Tag = CStr(I)
                .SubItems.Add(IIf(DCols(I).SrcCol >= 0, DCols(I).SrcName, ""))
                .SubItems(1).Tag = CStr(DCols(I).SrcCol)
            End With
        Next
        frm.lstH.Items.Clear()
        For I As Integer = 0 To SC - 1
            If SCols(I).FID < 0 Then
                Dim J As Integer = frm.lstH.Items.Add(SCols(I).Nm)
                Microsoft.VisualBasic.Compatibility.VB6.Support.SetItemData(frm.lstH, J, I)
            End If
        Next
    End Sub

    ''' <summary>
    ''' All FID values are cleared, and the pairings are then taken only from the list view. A
    ''' format left with no source name gets SrcCol -1, so GetCellData returns "" for it.
    ''' </summary>
    Public Overrides Sub GetResData(ByRef lv As System.Windows.Forms.ListView)
        For I As Integer = 0 To SC - 1
            SCols(I).FID = -1
        Next
        For I As Integer = 0 To lv.Items.Count - 1
            Dim N As Integer = CInt(Val(lv.Items(I).Tag))
            DCols(N).SrcName = lv.Items(I).SubItems(1).Text
            DCols(N).SrcCol = IIf(DCols(N).SrcName <> "", CInt(Val(lv.Items(I).SubItems(1).Tag)), -1)
        Next
    End Sub

    ''' <summary>Rows that are all empty, or not marked in the include column, are skipped.</summary>
    Private Sub GetData2013(ByVal N As String, ByRef R() As NESTAERows, ByRef RC As Integer, ByVal Del As String, ByVal IncHdrs As Boolean, ByVal CSV As Boolean)
        Using P As New FileIO.TextFieldParser(N, GetFileEncoding(N))
            P.TextFieldType = FileIO.FieldType.Delimited
            P.SetDelimiters(Del)
            If CSV Then P.HasFieldsEnclosedInQuotes = CSV_DataEnc
            If IncHdrs AndAlso Not P.EndOfData Then P.ReadFields()
            RC = 0
            Do While Not P.EndOfData
                Dim Fld() As String = P.ReadFields()
                ' A row whose fields are all empty is skipped.
                Dim Use As Boolean = Fld IsNot Nothing AndAlso Array.Exists(Fld, Function(V) V <> "")
                ' With an include column, a row is kept only when SToB of its include cell gives
                ' True. A row too short to have that cell is tested with "".
                If Use AndAlso HSCol > -1 Then Use = SToB(IIf(HSCol <= UBound(Fld), Fld(HSCol), ""))
                If Use Then
                    Lbl.Text = "Loading: Record - " & CStr(RC + 1)
                    Lbl.Refresh()
                    ReDim Preserve R(RC)
                    R(RC) = GetRow2013(Fld, CSV)
                    RC += 1
                    IncPB()
                Else
                    ' A skipped row advances the bar by two, matching the two steps a kept row
                    ' takes, so the maximum set earlier is still reached.
                    IncPB(2)
                End If
            Loop
        End Using
    End Sub

    ''' <summary>
    ''' The name is upper-cased to look it up in Keys. A name that Keys does not hold raises an
    ''' error rather than giving "".
    ''' </summary>
    Protected Function GetCellData(ByVal Flds() As String, ByVal N As String) As String
        Dim F As Frmts = DCols(CInt(Keys.Item(UCase(N))))
        Dim Res As String = ""
        ' A format with no source column, or a row shorter than its column, gives "". For example,
        ' ColId 5 reads Flds(4), and a row with three fields gives "".
        If F.SrcCol >= 0 AndAlso SCols(F.SrcCol).ColId - 1 < Flds.Length Then Res = Flds(SCols(F.SrcCol).ColId - 1)
        Return Trim(Res)
    End Function

    ''' <summary>A date; CSV dates are turned from CSV_DateForm into yyyy-mm-dd, as the sheet's date columns are.</summary>
    Protected Function GetCellDataDt(ByVal Flds() As String, ByVal N As String, ByVal CSV As Boolean) As String
        Dim Res As String = GetCellData(Flds, N)
        ' Only CSV dates are converted, because sheet dates were formatted before the sheet was
        ' saved as CSV.
        If CSV AndAlso Res <> "" Then Res = GenDateString(Res, CSV_DateForm)
        Return Res
    End Function

    ''' <summary>An NI number, upper case without spaces.</summary>
    Protected Function GetCellDataN(ByVal Flds() As String, ByVal N As String) As String
        Return Replace(UCase(GetCellData(Flds, N)), " ", "")
    End Function

    ''' <summary>Upper then lower case, as a title is written: "MR" gives "Mr".</summary>
    Protected Function GetCellDataUl(ByVal Flds() As String, ByVal N As String) As String
        Return StrConv(GetCellData(Flds, N), VbStrConv.ProperCase)
    End Function

    ''' <summary>A gender as its letter: "Male" gives "M".</summary>
    Protected Function GetCellDataGndr(ByVal Flds() As String, ByVal N As String) As String
        ' An empty cell gives "".
        Return UCase(Left(GetCellData(Flds, N), 1))
    End Function

    ''' <summary>"row:surname", or the row alone when SF is not set or there is no surname.</summary>
    Protected Function GetID(ByVal SF As Boolean, ByVal R As NESTAERows, ByVal Ri As Integer) As String
        If SF AndAlso R.Surname <> "" Then Return Ri & ":" & R.Surname
        Return CStr(Ri)
    End Function
#End Region

#Region "Checks"
    ''' <summary>A date, which may be left out unless Req is set.</summary>
    Protected Function ValidateDate(ByVal S As String, Optional ByVal Req As Boolean = False) As Boolean
        Return Validation.ValidateDate(S, Req)
    End Function

    Protected Function ValidEmail(ByVal S As String) As Boolean
        Return S = "" OrElse (Len(S) <= 100 AndAlso System.Text.RegularExpressions.Regex.IsMatch(S, "^[^@\s]+@[^@\s]+\.[^@\s]+$"))
    End Function

    Protected Function ValidPostcode(ByVal S As String) As Boolean
        ' The pattern needs a letter or digit first, followed only by letters, digits, spaces or
        ' hyphens.
        Return ValidString(S, 0, 10, "^[A-Za-z0-9][A-Za-z0-9 \-]*$")
    End Function

    ''' <summary>True when the postcode is missing from a UK address, which must have one.</summary>
    Protected Function ValidReqPostcode(ByVal PostCode As String, ByVal Country As String) As Boolean
        Dim UK() As String = {"UK", "UNITEDKINGDOM", "GB", "GREATBRITAIN", "ENGLAND", "SCOTLAND", "WALES", "NORTHERNIRELAND"}
        ' The country is compared upper case with spaces removed, so "United Kingdom" matches
        ' UNITEDKINGDOM. An empty country is not UK, so a missing postcode then gives False.
        Return PostCode = "" AndAlso Array.IndexOf(UK, Replace(UCase(Country), " ", "")) >= 0
    End Function

    Protected Function ValidGender(ByVal S As String) As Boolean
        ' The match is exact and upper case, which suits the single upper-case letter that
        ' GetCellDataGndr returns.
        Return S = "M" OrElse S = "F" OrElse S = "U"
    End Function

    Protected Function ValidEnrolementType(ByVal S As String) As Boolean
        ' The match is case-sensitive, so "optin" fails where "OPTIN" passes.
        Return Array.IndexOf({"AE", "WWQE", "OPTIN", "OTHERS"}, S) >= 0
    End Function

    Protected Function ValidTitle(ByVal S As String) As Boolean
        ' The match is exact, so ProperCase output from GetCellDataUl such as "Mr" passes, while
        ' "Mr." or "MR" fails.
        Return Array.IndexOf({"Mr", "Mrs", "Miss", "Ms", "Dr"}, S) >= 0
    End Function

    ''' <summary>The RTI pay frequency codes (W1, W2, W4, M1, M3, M6, MA, IO, IR) as the frequency names.</summary>
    Protected Function SetFrequency(ByVal S As String) As String
        ' Codes are matched trimmed and upper case, so "m1" also gives "Monthly".
        Select Case UCase(Trim(S))
            Case "W1" : Return "Weekly"
            Case "W2" : Return "Fortnightly"
            Case "W4" : Return "Four weekly"
            Case "M1" : Return "Monthly"
            Case "M3" : Return "Quarterly"
            Case "M6" : Return "Half yearly"
            Case "MA" : Return "Annually"
            Case "IO" : Return "One off"
            Case "IR" : Return "Irregular"
        End Select
        ' Any other text comes back trimmed but otherwise unchanged, so a frequency already
        ' written as a name passes through to validateFreq.
        Return Trim(S)
    End Function

    Protected Function validateFreq(ByVal S As String) As Boolean
        ' The check ignores case and spaces, so every name SetFrequency returns passes: "Four
        ' weekly" becomes FOURWEEKLY and "One off" becomes ONEOFF.
        Return Array.IndexOf({"WEEKLY", "TAXWEEKLY", "FORTNIGHTLY", "TWOWEEKLY", "2WEEKLY", "FOURWEEKLY", "4WEEKLY", "MONTHLY", "TAXMONTHLY",
                              "QUARTERLY", "HALFYEARLY", "ANNUALLY", "ONEOFF", "IRREGULAR"}, Replace(UCase(S), " ", "")) >= 0
    End Function

    ''' <summary>A new identifier for a member row (32 letters and digits).</summary>
    Protected Function GenerateRID() As String
        ' The "N" format gives 32 hexadecimal digits without hyphens, then upper-cased.
        Return Guid.NewGuid().ToString("N").ToUpper()
    End Function
#End Region

#Region "Submissions"
    Public Sub SetProgress(ByVal fPB As ProgressBar, ByVal fLbl As Label)
        ' GetData2013 and the methods below write to PB and Lbl directly, so both must be set
        ' before an import or generation runs.
        PB = fPB
        Lbl = fLbl
    End Sub

    ''' <summary>Starts the bar for one step per imported row.</summary>
    Protected Sub SetProgrBar(ByVal Caption As String)
        PB.Minimum = 0
        ' Math.Max keeps the maximum at least 1 when no rows were imported.
        PB.Maximum = Math.Max(RC, 1)
        PB.Value = 0
        Lbl.Text = Caption
        Lbl.Refresh()
    End Sub

    Protected Sub IncNestPB(Optional ByVal S As String = "")
        If S <> "" Then Lbl.Text = S
        IncPB()
        ' DoEvents lets the window repaint and handle input during generation, so user events can
        ' run between rows.
        Application.DoEvents()
    End Sub

    Protected Sub ClearProgress()
        PB.Value = 0
        Lbl.Text = ""
    End Sub

    ''' <summary>The folder Nm inside Fldr, made if missing, with a separator at its end.</summary>
    Protected Function GetDir(ByVal Fldr As String, ByVal Nm As String) As String
        Dim D As String = IO.Path.Combine(Fldr.TrimEnd("\"c, "/"c), Nm)
        ' CreateDirectory also makes any missing parent folders and does nothing when the folder
        ' already exists.
        IO.Directory.CreateDirectory(D)
        Return D & IO.Path.DirectorySeparatorChar
    End Function

    ''' <summary>
    ''' The next free file name for employer Ref's submission in Fldr (a folder Typ in the data
    ''' folder when none is given); FN takes the name alone.
    ''' </summary>
    Protected Function NextFileName(ByVal Fldr As String, ByVal Typ As String, ByVal Ref As String, ByRef FN As String) As String
        If Fldr = "" Then Fldr = GetDir(AppDataPath, Typ)
        Fldr = Fldr.TrimEnd("\"c, "/"c)
        ' The name is built from "Typ Ref" with an "xml" extension. Backslashes are turned into
        ' the platform separator.
        Dim Full As String = Misc.NextFileName(Fldr, "xml", Typ & " " & Ref).Replace("\", IO.Path.DirectorySeparatorChar)
        FN = IO.Path.GetFileName(Full)
        Return Full
    End Function

    ''' <summary>
    ''' The NEST user ID and password of employer ERef (kept encrypted), or the global ones where
    ''' those are to be used; OwnerID takes the employer's ID.
    ''' </summary>
    Protected Sub GetNESTUserDets(ByVal E As VELROLIXDataClasses.Encryptor, ByVal ERef As String, ByRef UID As String, ByRef Pwd As String, ByRef OwnerID As Long,
                                  ByVal UseGlblUser As Boolean, ByVal GlblUser As String, ByVal UseGlblPwd As Boolean, ByVal GlblPwd As String)
        ' The reference is upper-cased to match the keys in EmpRefs. A reference missing from
        ' EmpRefs raises KeyNotFoundException from the indexer.
        Dim R As VELROLIXDataClasses.NestEmpRef = EmpRefs(UCase(ERef))
        OwnerID = R.ID
        ' The global user replaces the stored one even when a stored one exists. A stored value
        ' that is empty gives "" without calling DecryptString. The user ID and password are
        ' chosen independently.
        UID = IIf(UseGlblUser, GlblUser, IIf(R.UserID <> "", E.DecryptString(R.UserID, NestPWD), ""))
        Pwd = IIf(UseGlblPwd, GlblPwd, IIf(R.UserPass <> "", E.DecryptString(R.UserPass, NestPWD), ""))
    End Sub

    ''' <summary>
    ''' Writes one submission file per group in Col and stores each with its members. AEFiles takes
    ''' the files, NoRecs their member counts, EmpRef/EmpName the employers, UserIDs/Pwds their
    ''' NEST credentials, SubIDs the stored submissions and OwnerIDs the employers' IDs.
    ''' </summary>
    Public Function GenerateFile(ByVal DC As AlveNia.DataConnection, ByRef AEFiles() As String, ByRef NoRecs() As Long, ByRef EmpRef() As String, ByRef UserIDs() As String,
                                 ByRef Pwds() As String, ByRef SubIDs() As Long, ByVal SubTyp As String, ByRef OwnerIDs() As Long, ByRef EmpName() As String,
                                 ByVal UseGlblUser As Boolean, ByVal GlblUser As String, ByVal UseGlblPwd As Boolean, ByVal GlblPwd As String) As String()
        Dim FN() As String = Nothing
        ' Nothing is returned when no rows were imported or the last import was refused, because
        ' Col was reset and left empty. Callers must allow for this result.
        If RC = 0 OrElse Col.Count = 0 Then Return Nothing
        ' FN is local, so the bare file names from GenerateXML2013 are dropped and only the full
        ' paths in AEFiles reach the caller.
        Return GenerateXML2013(DC, Rows, RC, FN, AEFiles, NoRecs, EmpRef, UserIDs, Pwds, SubIDs, SubTyp, OwnerIDs, EmpName, UseGlblUser, GlblUser, UseGlblPwd, GlblPwd)
    End Function
#End Region

End Class
