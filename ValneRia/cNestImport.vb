' Imports NEST employer details from an Excel worksheet or a delimited text file, validates them
' and saves them through DataConnection. ProcessSheet reads the header row to pair source columns
' with the five destination fields, and opens a mapping form when any header is left unpaired. It
' then reads the rows into NestEmpRow records with GetData and checks them with Validation. The
' records are kept in Rows only when no exceptions are found, and ImportData must be called
' afterwards to re-match, confirm and save them. Mapping state is shared by DCols (destination
' fields), SCols (source headers) and Keys, which LoadFormats rebuilds at the start of each
' ProcessSheet and which is released at its end.
Imports Microsoft.VisualBasic
Imports System
Imports System.IO
Imports System.Windows.Forms
Imports VELROLIXBase
Imports VELROLIXBase.ColMatching
Imports AlveNia
Imports VELROLIXDataClasses


''' <summary>
''' GetResData overrides the base import's version so that the mapping form's pairings can be
''' written back into DCols.
''' </summary>
Public Class cNestImport
    Inherits _IImport
    ''' <summary>
    ''' Key passed to the Encryptor when the NEST username and password are stored.
    ''' </summary>
    Private Const NestPWD As String = "ENCRYPTION_KEY_PLACEHOLDER"
    Public AdvSettings As VELROLIXAdvancedSettings.AdvSettings
    Public DataCon As DataConnection
    Public xmlPath As String
    Public AppRef As String
    Public Sheet As Integer
    ''' <summary>
    ''' Zero-based field index of the optional include column, or -1 when the header row has none;
    ''' it is excluded from SCols.
    ''' </summary>
    Public HSCol As Integer = -1
    ''' <summary>
    ''' Filled only when ProcessSheet finishes without exceptions, and read by ImportData and
    ''' GetMatches.
    ''' </summary>
    Public Rows() As NestEmpRow = Nothing
    ''' <summary>
    ''' Number of records held in Rows, set by GetData through ProcessSheet.
    ''' </summary>
    Public RC As Long
    ''' <summary>
    ''' Delimiter, header flag, date format and quote handling, used only when ProcessSheet is given
    ''' a CSV file.
    ''' </summary>
    Public CSV_Delimeter As String
    Public CSV_IncHdrs As Boolean
    Public CSV_DateForm As String
    Public CSV_DataEnc As Boolean = True

    ''' <summary>
    ''' Count of destination fields loaded into DCols by LoadFormats.
    ''' </summary>
    Private DC As Integer
    ''' <summary>
    ''' One entry per source header except the include column; ColId is the 1-based column in the
    ''' file and FID the DCols index, or -1 when unmatched.
    ''' </summary>
    Private SCols() As SpreadsheetCols
    Private SC As Integer
    ''' <summary>
    ''' Maps each field key, as added by AddFrmt, to its DCols index for GetCellData; it is set to
    ''' Nothing at the end of ProcessSheet.
    ''' </summary>
    Private Keys As Collection


    ''' <summary>
    ''' One imported employer line; MatchToID is 0 for a new employer or the stored ID of the
    ''' existing one.
    ''' </summary>
    Public Structure NestEmpRow
        Public NESTEmployerRefNo As String
        Public OrgName As String
        Public NestUserID As String
        Public NestPassword As String
        Public PAYERef As String
        Public MatchToID As Long
    End Structure

    ''' <summary>
    ''' Keeps the settings, connection and paths; the CSV_ fields must be set separately before
    ''' ProcessSheet reads a text file.
    ''' </summary>
    Public Sub New(ByVal fAdvSettings As VELROLIXAdvancedSettings.AdvSettings, ByVal fDataCon As DataConnection, ByVal fxmlPath As String, ByVal fAppRef As String, ByVal fFolder As String)
        AdvSettings = fAdvSettings
        DataCon = fDataCon
        xmlPath = fxmlPath
        AppRef = fAppRef
    End Sub

    ''' <summary>
    ''' Rebuilds the five destination fields in a fixed order, so the field indexes match the column
    ''' order in CSVHeaders.
    ''' </summary>
    Private Sub LoadFormats()
        DC = 0
        Keys = New Collection
        AddFrmt(DCols, DC, Keys, "NESTEmployerRefNo", "NEST Employer Reference Number")
        AddFrmt(DCols, DC, Keys, "OrgName", "Organisation Name")
        AddFrmt(DCols, DC, Keys, "NestUserID", "NEST Username")
        AddFrmt(DCols, DC, Keys, "NestPassword", "NEST Password")
        AddFrmt(DCols, DC, Keys, "PAYERef", "PAYE Ref")
    End Sub

    ''' <summary>
    ''' Reads row 1 of the chosen worksheet as headers, then saves that sheet as a CSV file so that
    ''' GetData can parse Excel and text input the same way.
    ''' </summary>
    Private Sub LoadSSColsHdr(ByRef F As String, ByRef CF As String, ByRef NR As Long)
        Dim I As Integer
        Dim App As Microsoft.Office.Interop.Excel.Application = Nothing
        Dim WB As Microsoft.Office.Interop.Excel.Workbook = Nothing
        Dim WS As Microsoft.Office.Interop.Excel.Worksheet = Nothing
        Try
            App = New Microsoft.Office.Interop.Excel.Application
            ' The third argument opens the workbook read-only, so the source file is not changed.
            WB = App.Workbooks.Open(F, , True)
            WS = CType(WB.Worksheets(Sheet), Microsoft.Office.Interop.Excel.Worksheet)
            ' Budgets two progress steps per row: GetData gives one per kept row and two per
            ' skipped row, and Validation gives one more per kept row.
            IncPBMax((WS.UsedRange.Rows.Count * 2) - 1)
            SC = 0
            For I = 1 To WS.UsedRange.Columns.Count
                If WS.Cells(1, I).text <> "" Then
                    Dim ColName As String = WS.Cells(1, I).text
                    ' Only the first header whose upper-cased, space-stripped text equals
                    ' UCheckIncludeCol becomes the include column; I - 1 turns Excel's 1-based
                    ' column into a field index.
                    If HSCol < 0 AndAlso Replace(UCase(ColName), " ", "") = UCheckIncludeCol Then
                        HSCol = I - 1
                    Else
                        AddSSCol(ColName, I)
                    End If
                End If
            Next
            NR = WS.UsedRange.Rows.Count

            ' CF is returned to ProcessSheet, which parses this CSV copy and deletes it with Kill
            ' once it is done.
            CF = CSVFileName
            FormatDateSSCol(WS, GetDateCols(DCols, SCols))

            WS.Activate()
            WS.SaveAs(CF, Microsoft.Office.Interop.Excel.XlFileFormat.xlCSV)
            WS = Nothing
            WB.Close(False)
            WB = Nothing
            App.Quit()
        Catch ex As System.Exception
            If Not WS Is Nothing Then WS = Nothing
            If Not WB Is Nothing Then
                WB.Close(False)
                WB = Nothing
            End If
            If Not App Is Nothing Then
                App.Quit()
                App = Nothing
            End If
            Throw New System.Exception(ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the first line of a delimited file as headers, then counts the remaining lines so that
    ''' NR excludes the header; an empty file yields no columns and NR 0.
    ''' </summary>
    Private Sub LoadCSVColsHdr(ByRef F As String, ByRef CF As String, ByRef NR As Long, ByVal Del As String, ByVal Enc As Boolean)
        Try
            Dim Col As Integer
            Dim MyReader As New Microsoft.VisualBasic.FileIO.TextFieldParser(F)
            SC = 0
            HSCol = -1
            MyReader.TextFieldType = FileIO.FieldType.Delimited
            MyReader.SetDelimiters(Del)
            MyReader.HasFieldsEnclosedInQuotes = Enc
            Dim CurrentRow As String()
            If Not MyReader.EndOfData Then
                CurrentRow = MyReader.ReadFields()
                For Col = 0 To UBound(CurrentRow)
                    If CurrentRow(Col) <> "" Then
                        Dim CHdr As String = CurrentRow(Col)
                        If HSCol < 0 AndAlso Replace(UCase(CHdr), " ", "") = UCheckIncludeCol Then
                            HSCol = Col
                        Else
                            AddSSCol(CHdr, Col + 1)
                        End If
                    End If
                Next
            End If


            ' The original file is parsed again later by GetData, so CF simply points back to it.
            CF = F
            NR = 0
            Do While MyReader.EndOfData = False
                NR = NR + 1
                CurrentRow = MyReader.ReadFields()
            Loop
            MyReader.Close()
            IncPBMax(NR * 2 - 1)

        Catch ex As System.Exception
            Throw New System.Exception(ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Column order assumed for a headerless CSV: field 1 is the employer reference, field 2 the
    ''' organisation name, and so on.
    ''' </summary>
    Private Function CSVHeaders() As String()
        Return New String() {"NEST Employer Reference Number", "Organisation Name", "NEST Username", "NEST Password", "PAYE Ref"}
    End Function

    ''' <summary>
    ''' For a headerless CSV, builds the column list from CSVHeaders instead of the file, and counts
    ''' every line as a data row.
    ''' </summary>
    Private Sub LoadCSVExcColsHdr(ByRef F As String, ByRef CF As String, ByRef NR As Long, ByVal Del As String, ByVal Enc As Boolean)
        Dim CHdr As String
        Try
            Dim I As Integer
            Dim MyReader As New Microsoft.VisualBasic.FileIO.TextFieldParser(F)
            SC = 0
            HSCol = -1

            Dim CurrentRow As String() = CSVHeaders()
            For I = 0 To UBound(CurrentRow)
                If CurrentRow(I) <> "" Then
                    CHdr = CurrentRow(I)
                    If HSCol < 0 AndAlso Replace(UCase(CHdr), " ", "") = UCheckIncludeCol Then
                        HSCol = I
                    Else
                        AddSSCol(CHdr, I + 1)
                    End If
                End If
            Next

            MyReader.TextFieldType = FileIO.FieldType.Delimited
            MyReader.SetDelimiters(Del)
            MyReader.HasFieldsEnclosedInQuotes = Enc

            CF = F
            NR = 0
            Do While MyReader.EndOfData = False
                NR = NR + 1
                CurrentRow = MyReader.ReadFields()
            Loop
            MyReader.Close()
            IncPBMax(NR * 2 - 1)

        Catch ex As System.Exception
            Throw New System.Exception(ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Appends one source header to SCols; when GetColID finds a destination field, that field
    ''' stores the header text and this SCols index, not the file column.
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


    ''' <summary>
    ''' Runs header mapping, loading and validation; it returns True only when the user accepts the
    ''' mapping and no exceptions remain, in which case Rows is set.
    ''' </summary>
    Public Function ProcessSheet(ByVal File As String, ByVal IsCSV As Boolean) As Boolean
        Dim RV As Boolean = False
        Dim CF As String
        Dim NR As Long
        Dim R() As NestEmpRow
        Dim E() As Exceptions
        Dim EC As Integer
        Dim IsOK As Boolean
        Dim frm As frmColHdrs
        Dim FrmExc As frmExc
        Dim I As Integer

        InitPB(True)
        CF = ""
        RC = 0
        R = Nothing
        E = Nothing
        frm = New frmColHdrs
        FrmExc = New frmExc
        System.Windows.Forms.Application.DoEvents()

        LoadFormats()
        If Not IsCSV Then
            ' Excel input is converted to a temporary CSV here, so CF differs from File only in
            ' this branch.
            LoadSSColsHdr(File, CF, NR)
        ElseIf CSV_IncHdrs Then
            LoadCSVColsHdr(File, CF, NR, CSV_Delimeter, CSV_DataEnc)
        Else
            LoadCSVExcColsHdr(File, CF, NR, CSV_Delimeter, CSV_DataEnc)
        End If
        IncPB()

        IsOK = True
        ' Any source header without a destination field opens the mapping dialog, and cancelling
        ' it skips loading.
        If Not PerfectMatch() Then
            PopLists(frm)
            frm.Ref = Me       ' Pass reference to this import object to the form
            frm.ShowDialog()
            IsOK = frm.IsOK
        End If
        IncPB()

        If IsOK Then
            ' The CSV copy saved from Excel always has a header row and comma delimiters.
            Dim Del As String = ","
            Dim IncHdrs As Boolean = True
            If IsCSV Then
                Del = CSV_Delimeter
                IncHdrs = CSV_IncHdrs
            End If

            ' Import and validate passes
            GetData(CF, R, RC, E, EC, NR, Del, IncHdrs, IsCSV)
            IncPB()

            ' A headerless file makes the first record row 1 instead of 2 in exception messages.
            Validation(R, RC, E, EC, Not IncHdrs, DataCon.PopulateNestIDList())

            ' Either show exceptions or import data
            If EC > 0 Then
                ' Each exception becomes one list row showing its row identifier and message, and
                ' Rows is left unchanged.
                FrmExc.Text = "   Import NEST Employer Details Exceptions"
                FrmExc.lvExcs.Items.Clear()
                For I = 0 To EC - 1
                    Dim LI As System.Windows.Forms.ListViewItem = FrmExc.lvExcs.Items.Add(E(I).R)
                    LI.Text = E(I).R
                    LI.SubItems.Add(E(I).Msg)
                Next
                FrmExc.ShowDialog()
            Else
                Rows = R
                RV = True
            End If
        End If

        frm.Dispose()
        FrmExc.Dispose()
        Keys = Nothing
        ' Removes the temporary CSV made by LoadSSColsHdr; CSV input is the user's own file and is
        ' kept.
        If Not IsCSV Then Kill(CF)

        Return RV
    End Function

    ''' <summary>
    ''' Fills the mapping form with one line per destination field and lists the unmatched source
    ''' headers.
    ''' </summary>
    Private Sub PopLists(ByRef frm As frmColHdrs)
        Dim LI As System.Windows.Forms.ListViewItem
        Dim I As Integer
        frm.lvPairings.Items.Clear()
        For I = 0 To DC - 1
            LI = frm.lvPairings.Items.Add(DCols(I).Nm)
            LI.Text = DCols(I).Nm
            ' The item Tag holds the DCols index and the sub-item Tag holds the SCols index or -1;
            ' GetResData reads them back in that form.
            LI.Tag = CStr(I)
            If DCols(I).SrcCol >= 0 Then
                LI.SubItems.Add(DCols(I).SrcName)
            Else
                LI.SubItems.Add("")
            End If
            LI.SubItems(1).Tag = CStr(DCols(I).SrcCol)
            LI = Nothing
        Next

        Dim SX As Object
        frm.lstH.Items.Clear()
        For I = 0 To SC - 1
            If SCols(I).FID < 0 Then
                SX = frm.lstH.Items.Count
                frm.lstH.Items.Insert(SX, SCols(I).Nm)
                ' ItemData keeps the SCols index of each unmatched header in the form's list.
                Microsoft.VisualBasic.Compatibility.VB6.Support.SetItemData(frm.lstH, SX, I)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Parses file N row by row into R, skipping the header line when IncHdrs is set; rows rejected
    ''' by ValidRow are dropped.
    ''' </summary>
    Private Sub GetData(ByRef N As String, ByRef R() As NestEmpRow, ByRef RC As Integer, ByRef E() As Exceptions, ByRef EC As Integer, ByVal NR As Long, ByVal Del As String, ByVal IncHdrs As Boolean, ByVal CSV As Boolean)
        On Error GoTo L0

        Dim Row As NestEmpRow
        Dim Fields() As String
        Dim MyReader As New Microsoft.VisualBasic.FileIO.TextFieldParser(N)
        Dim RowCount As Integer = NR

        MyReader.TextFieldType = FileIO.FieldType.Delimited
        MyReader.SetDelimiters(Del)
        If CSV Then MyReader.HasFieldsEnclosedInQuotes = CSV_DataEnc
        ' Only a CSV source applies CSV_DataEnc; the Excel-derived copy keeps the parser's default
        ' quote handling.
        If IncHdrs AndAlso Not MyReader.EndOfData Then Fields = MyReader.ReadFields()

        RC = 0
        EC = 0
        Lbl.Text = "Loading: NEST Employer Details"
        Lbl.Refresh()
        Do While MyReader.EndOfData = False
            Lbl.Refresh()
            Dim LineNo As Integer = MyReader.LineNumber
            Fields = MyReader.ReadFields()
            ' A kept row costs one progress step here plus one in Validation, and a skipped row
            ' costs both steps here.
            If ValidRow(Fields) Then
                Row = GetRow(Fields, CSV)
                Lbl.Refresh()
                Lbl.Text = "Loading: NEST Employer Details - " & CStr(RC + 1)
                Lbl.Refresh()
                ReDim Preserve R(RC)
                R(RC) = Row
                RC += 1
                IncPB()
            Else
                IncPB(2)
            End If
            Lbl.Refresh()
        Loop

        MyReader.Close()
        MyReader = Nothing
        Exit Sub

' Closes the parser and re-raises the original error with its number, source and description.
L0:
        If Not MyReader Is Nothing Then
            MyReader.Close()
            MyReader = Nothing
        End If
        Err.Raise(Err.Number, Err.Source, Err.Description, Err.HelpFile, Err.HelpContext)
    End Sub

    ''' <summary>
    ''' Validates every loaded record against the existing employers in IDDict and adds an exception
    ''' for each problem.
    ''' </summary>
    Public Sub Validation(ByVal R() As NestEmpRow, ByVal RC As Long, ByRef E() As Exceptions, ByRef EC As Integer, ByVal HasNoHeaderRow As Boolean, IDDict As Dictionary(Of String, String))
        Dim myCursor As Cursor
        Dim Row As Long

        myCursor = Cursor.Current
        Cursor.Current = Cursors.WaitCursor

        For Row = 0 To RC - 1
            Dim Ri As Integer
            ' Converts the zero-based record index to the file row, e.g. record 0 with a header
            ' row is reported as row 2.
            Ri = CInt(Row + GlobalProcs.IIf(HasNoHeaderRow, 1, 2))

            Validate(R(Row), Ri, E, EC, IDDict)
            Lbl.Text = "Validation: Import NEST Employer Details: Record - " & CStr(RC)
            Lbl.Refresh()
            IncPB()
            Lbl.Refresh()
        Next

        Cursor.Current = myCursor

        ' Empty input is reported as a row-0 exception, so ProcessSheet shows it and does not set
        ' Rows.
        If EC = 0 And RC = 0 Then
            AddExc(E, EC, 0, "No Records To Be Imported")
        End If
    End Sub

    ''' <summary>
    ''' Builds one record from a parsed line through the field keys in Keys and the current column
    ''' mapping.
    ''' </summary>
    Private Function GetRow(ByVal Flds() As String, ByVal CSV As Boolean) As NestEmpRow
        Dim Result As New NestEmpRow

        Result.NESTEmployerRefNo = GetCellData(Flds, "NESTEmployerRefNo")
        Result.OrgName = GetCellData(Flds, "OrgName")
        Result.NestUserID = GetCellData(Flds, "NestUserID")
        Result.NestPassword = GetCellData(Flds, "NestPassword")
        Result.PAYERef = GetCellData(Flds, "PAYERef")

        Return Result
    End Function

    ''' <summary>
    ''' Returns the field mapped to key N, or "" when the field is unmapped, the line is too short,
    ''' or the value is only whitespace.
    ''' </summary>
    Private Function GetCellData(ByVal Flds() As String, ByVal N As String) As String
        Dim Result As String = ""

        'Find the Key of of the table
        Dim KeyNo As Long
        ' Keys must still hold the keys from LoadFormats; an unknown key makes the Collection
        ' lookup throw.
        KeyNo = CLng(Keys(UCase(N)))

        'Get the correst item from the list
        Dim F As Frmts = DCols(KeyNo)
        If F.SrcCol >= 0 Then
            ' SrcCol indexes SCols, whose ColId is 1-based, so column 3 reads Flds(2).
            Dim Ix As Integer = SCols(F.SrcCol).ColId - 1
            If Ix < Flds.Length Then
                Result = Flds(Ix)
            End If
        End If
        If Trim(Result) = "" Then Result = ""

        Return Result
    End Function

    ''' <summary>
    ''' Same lookup as GetCellData, but the result is upper-cased.
    ''' </summary>
    Private Function GetCellDataU(ByVal Flds() As String, ByVal N As String) As String
        Dim Result As String = ""

        'Find the Key of of the table
        Dim KeyNo As Long
        KeyNo = CLng(Keys(UCase(N)))

        'Get the correst item from the list
        Dim F As Frmts = DCols(KeyNo)
        If F.SrcCol >= 0 Then
            Dim Ix As Integer = SCols(F.SrcCol).ColId - 1
            If Ix < Flds.Length Then
                Result = Flds(Ix)
            End If
        End If
        If Trim(Result) = "" Then Result = ""

        Return UCase(Result)
    End Function

    ''' <summary>
    ''' Same lookup as GetCellData; for CSV input, a mapped value is reshaped into year-month-day
    ''' order by GenDateString.
    ''' </summary>
    Private Function GetCellDataDt(ByVal Flds() As String, ByVal N As String, ByVal CSV As Boolean) As String
        Dim Result As String = ""

        'Find the Key of of the table
        Dim KeyNo As Long
        KeyNo = CLng(Keys(UCase(N)))

        'Get the correst item from the list
        Dim F As Frmts = DCols(KeyNo)
        If F.SrcCol >= 0 Then
            Dim Ix As Integer = SCols(F.SrcCol).ColId - 1
            If Ix < Flds.Length Then
                Result = Flds(Ix)
            End If
            If CSV Then
                Result = GenDateString(Result, CSV_DateForm)
            End If
        End If
        If Trim(Result) = "" Then Result = ""

        Return Result
    End Function

    ''' <summary>
    ''' Checks one record and writes MatchToID back into the caller's element; an existing employer
    ''' needs only a valid reference, while a new one also needs a name, username and password.
    ''' </summary>
    Private Function Validate(ByRef R As NestEmpRow, ByRef Ri As Integer, ByRef E() As Exceptions, ByRef EC As Integer, IDDict As Dictionary(Of String, String)) As Boolean
        Dim Result As Boolean
        Dim SF As Boolean = True
        Result = True

        Dim NewRec As Boolean = True
        ' The lookup is upper-cased, but ValidNestEmp checks the original text case-sensitively,
        ' so a lower-case "emp" prefix is matched but still reported as invalid.
        Dim KeyValue As String = UCase(R.NESTEmployerRefNo)

        ' Check for a Matching Employer using the NEST Employer Reference Number
        If IDDict.ContainsKey(KeyValue) Then
            NewRec = False
        End If

        ' Exceptions are keyed by GetID, so a row can carry up to four messages.
        If Not ValidNestEmp(R.NESTEmployerRefNo) Then     ' Check NEST Employer Reference Number for invalid input
            AddExc(E, EC, GetID(SF, R, Ri), "Invalid or missing [NEST Employer Reference Number].")
            Result = False
        End If

        ' Test for missing values on new employers
        If NewRec AndAlso Trim(R.OrgName) = "" Then                             ' Check Organisation Name for invalid input
            ' These three checks apply only to new employers, because ImportData leaves stored
            ' values unchanged when a field is blank.
            AddExc(E, EC, GetID(SF, R, Ri), "Missing [Organisation Name].")
            Result = False
        End If
        If NewRec AndAlso Trim(R.NestUserID) = "" Then                          ' Check NEST Username for invalid input
            AddExc(E, EC, GetID(SF, R, Ri), "Missing [NEST Username].")
            Result = False
        End If
        If NewRec AndAlso Trim(R.NestPassword) = "" Then                        ' Check NEST Password for invalid input
            AddExc(E, EC, GetID(SF, R, Ri), "Missing [NEST Password].")
            Result = False
        End If

        If NewRec Then
            R.MatchToID = 0
        Else
            R.MatchToID = CLng(IDDict(KeyValue))
        End If

        Return Result
    End Function

    ''' <summary>
    ''' Accepts exactly "EMP" followed by nine digits; any other length, case or character fails.
    ''' </summary>
    Protected Function ValidNestEmp(ByVal V As String) As Boolean
        Dim Result As Boolean

        Result = False
        If V = "" Then
            Result = False
        ElseIf System.Text.RegularExpressions.Regex.IsMatch(V, "^EMP[0-9][0-9][0-9][0-9][0-9][0-9][0-9][0-9][0-9]$") Then
            Result = True
        Else
            Result = False
        End If

        Return Result
    End Function

    ''' <summary>
    ''' Builds the row label used in exceptions: row 7 with reference R gives "7:R", and a blank
    ''' reference gives just "7".
    ''' </summary>
    Public Function GetID(ByVal SF As Boolean, ByVal R As NestEmpRow, ByVal Ri As Integer) As String
        Dim NStr As String = CStr(Ri)
        If SF Then
            Dim VStr As String = R.NESTEmployerRefNo
            If VStr <> "" Then VStr = ":" & VStr
            NStr = NStr & VStr
        End If
        Return NStr
    End Function

    ''' <summary>
    ''' Rebuilds the mapping from the form's list: all pairings are cleared, then each item's Tag
    ''' gives the DCols index and its sub-item Tag gives the SCols index.
    ''' </summary>
    Public Overrides Sub GetResData(ByRef lv As System.Windows.Forms.ListView)
        Dim I As Integer, CN As Integer, FI As Integer
        For I = 0 To SC - 1
            SCols(I).FID = -1
        Next
        For I = 0 To DC - 1
            DCols(I).SrcCol = -1
            DCols(I).SrcName = ""
        Next
        For I = 0 To lv.Items.Count - 1
            CN = CInt(Val(lv.Items(I).Tag))
            FI = -1
            ' A pairing with no header text keeps SrcCol -1, so GetCellData returns "" for that
            ' field.
            If lv.Items(I).SubItems.Count > 0 AndAlso lv.Items(I).SubItems(1).Text <> "" Then
                FI = CInt(Val(lv.Items(I).SubItems(1).Tag))
            End If
            DCols(CN).SrcName = lv.Items(I).SubItems(1).Text
            DCols(CN).SrcCol = FI
        Next
    End Sub

    ''' <summary>
    ''' True when every source header has a destination field; with no headers at all it is also
    ''' True.
    ''' </summary>
    Private Function PerfectMatch() As Boolean
        Dim I As Integer
        Dim Result As Boolean = True

        For I = 0 To SC - 1
            If SCols(I).FID = -1 Then
                Result = False
                Exit For
            End If
        Next

        Return Result
    End Function

    ''' <summary>
    ''' A row is kept when any field is non-empty and, if an include column exists, SToB accepts its
    ''' value; a line too short to reach that column passes "" to SToB.
    ''' </summary>
    Private Function ValidRow(ByVal Fld() As String) As Boolean
        Dim Result As Boolean = False
        Dim I As Integer
        If Not Fld Is Nothing Then
            For I = 0 To UBound(Fld)
                If Fld(I) <> "" Then
                    Result = True
                    Exit For
                End If
            Next
        End If
        If Result AndAlso HSCol > -1 Then
            Dim HSVal As String = ""
            If HSCol <= UBound(Fld) Then HSVal = Fld(HSCol)
            Result = SToB(HSVal)
        End If


        Return Result
    End Function

    ''' <summary>
    ''' Saves Rows to the database after the user confirms; it must follow a successful
    ''' ProcessSheet, and it returns True only when the save loop completes.
    ''' </summary>
    Public Function ImportData() As Boolean
        Dim RetVal As Boolean = False

        Dim I As Integer
        Dim NoMatch As Integer = 0
        Dim NoNew As Integer = 0

        Dim crptEngine As New VELROLIXDataClasses.Encryptor

        Try

            Dim con As DataConnection.ConnectionObj
            con = DataCon.Opencon()
            ' Matches are recomputed against the open connection, so the counts shown reflect the
            ' current stored employers.
            GetMatches(con, NoMatch, NoNew)

            Dim Msg As System.Text.StringBuilder = New System.Text.StringBuilder()
            Msg.AppendFormat("{0} Employers to import.  {1} Employers to update.  Do you wish to continue?", NoNew, NoMatch)



            ' The default button is No, so pressing Enter cancels the import.
            If MsgBox(Msg.ToString, MsgBoxStyle.DefaultButton2 + MsgBoxStyle.Question + MsgBoxStyle.YesNo, "   Import NEST Employers") = vbYes Then
                Dim StartYear As Date
                StartYear = New DateTime(Now.Year, 4, 5)
                If StartYear < Now.Date Then StartYear = StartYear.AddYears(1)

                ' GetNestEmployer is called with MatchToID, which is 0 for rows treated as new
                ' employers.
                InitPB(CBool(RC))

                For I = 0 To RC - 1
                    Dim NewData As VELROLIXDataClasses.NestEmployer = DataCon.GetNestEmployer(Rows(I).MatchToID, con)

                    ' Only non-blank cells overwrite fields, so an update with empty cells keeps
                    ' the stored values.
                    If Trim(Rows(I).NESTEmployerRefNo) <> "" Then NewData.NESTEmployerReferenceNumber = Rows(I).NESTEmployerRefNo
                    If Trim(Rows(I).OrgName) <> "" Then NewData.OrganizationName = Rows(I).OrgName
                    ' The username and password are trimmed and then encrypted with NestPWD before
                    ' storage.
                    If Trim(Rows(I).NestUserID) <> "" Then NewData.NESTUserID = crptEngine.EncryptString(Trim(Rows(I).NestUserID), NestPWD)
                    If Trim(Rows(I).NestPassword) <> "" Then NewData.NESTPassword = crptEngine.EncryptString(Trim(Rows(I).NestPassword), NestPWD)

                    ' The PAYE reference is split at its first "/", or at its first "\" if there
                    ' is no slash: "123/AB45" gives office number "123" and reference "AB45",
                    ' while text with neither gives a blank office number.
                    Dim Temp As String = Trim(Rows(I).PAYERef)
                    If Temp <> "" Then
                        ' Split on delimeter
                        Dim offRef As String = ""
                        Dim offNo As String = ""
                        Dim dLoc As Integer = InStr(Temp, "/")
                        If dLoc < 1 Then dLoc = InStr(Temp, "\")
                        If dLoc < 1 Then
                            offRef = Temp
                        Else
                            offNo = Mid(Temp, 1, dLoc - 1)
                            offRef = Mid(Temp, dLoc + 1)
                        End If
                        ' Set the PAYE office number and reference
                        NewData.PAYEOffNo = offNo
                        NewData.PAYEOffRef = offRef
                    End If


                    DataCon.SaveNestEmployer(NewData, con)

                    System.Windows.Forms.Application.DoEvents()
                    IncPB()
                Next

                InitPB(False)

                RetVal = True
                MsgBox("Import Complete", MsgBoxStyle.Information, "   Import NEST Employers")
            End If
            con.Close()

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "   Error Occured Whilst Importing NEST Employers")
            RetVal = False
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Sets MatchToID for every row from the stored reference list and counts updates (NoM) and new
    ''' employers (NoN); duplicate references in the file are counted once each.
    ''' </summary>
    Private Sub GetMatches(ByVal con As DataConnection.ConnectionObj, ByRef NoM As Integer, ByRef NoN As Integer)
        Dim I As Integer
        Dim KeyValue As String

        NoM = 0
        NoN = 0

        Dim MatchDict As Dictionary(Of String, String) = DataCon.PopulateNestIDList(con)
        For I = 0 To RC - 1
            ' Check for a Matching Employer using the NEST Employer Reference Number
            KeyValue = UCase(Rows(I).NESTEmployerRefNo)

            If MatchDict.ContainsKey(KeyValue) Then
                Rows(I).MatchToID = cLngS(MatchDict(KeyValue))
                NoM += 1
            Else
                Rows(I).MatchToID = 0
                NoN += 1
            End If
        Next
    End Sub

    ''' <summary>
    ''' Converts a stored ID to Long, returning 0 instead of throwing when the text is not numeric.
    ''' </summary>
    Private Function cLngS(ByVal S As String) As Long
        Dim Result As Long
        Try
            Result = CLng(S)
        Catch ex As Exception
            Result = 0
        End Try
        Return Result
    End Function


    ''' <summary>
    ''' Cuts year, month and day out of S at the positions where "yyyy", "mm" and "dd" occur in
    ''' format F and joins them as year-month-day. For example, with F "dd/mm/yyyy" it reads
    ''' characters 7-10, 4-5 and 1-2. Any part that is not all digits becomes "YYYY", "MM" or "DD",
    ''' and blank input is returned unchanged.
    ''' </summary>
    Public Function GenDateString(S As String, F As String) As String
        Dim RStr As String

        If Trim(S) <> "" Then
            ' The text comparison makes the format tokens case-insensitive, so "YYYY" and "yyyy"
            ' are found alike.
            Dim yPos As Integer = InStr(F, "yyyy", CompareMethod.Text)
            Dim Yv As String = ""
            If yPos > 0 Then Yv = Mid(S, yPos, 4)
            If Not Yv Like "[0-9][0-9][0-9][0-9]" Then Yv = "YYYY"

            Dim mPos As Integer = InStr(F, "mm", CompareMethod.Text)
            Dim Mv As String = ""
            If mPos > 0 Then Mv = Mid(S, mPos, 2)
            If Not Mv Like "[0-9][0-9]" Then Mv = "MM"

            Dim dPos As Integer = InStr(F, "dd", CompareMethod.Text)
            Dim Dv As String = ""
            If dPos > 0 Then Dv = Mid(S, dPos, 2)
            If Not Dv Like "[0-9][0-9]" Then Dv = "DD"

            RStr = Yv & "-" & Mv & "-" & Dv
        Else
            RStr = S
        End If

        Return RStr
    End Function

End Class
