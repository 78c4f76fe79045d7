' Turns a payroll submission source (an XML submission, a spreadsheet or a delimited text file)
' into an array of FPSRow records, validates them and then generates submission XML from them. XML
' input goes through ProcessXML2013, which builds one row per Employee node. Sheet and CSV input
' go through ProcessSheet2013, which loads the column headers, lets the user map the columns and
' then either splits the data into chunk files (FPS_Files, FPS_Rec) or reads every row into
' memory. Validation2013 or MakePRCol then run over the rows, collecting problems in a shared
' exception array and counter that DispExceptions shows. The class-level RC, Rows, FPS_SplitFile,
' PB and Lbl are shared across these steps. The generation methods call MoveFPS first and use the
' default property to choose between split files and in-memory rows.
Imports System.IO
Imports Microsoft.VisualBasic.FileIO
Imports System.Xml
Imports Microsoft.VisualBasic.Compatibility.VB6

Imports VELROLIXBase
Imports AlveNia
Imports ElriLor.Misc
Imports ElriLor.Text


Partial Public Class cFPSImport
    Inherits VELROLIXBase._IImport


    ''' <summary>
    ''' With AddToExist True, existing Rows and RC are kept so new employees are appended, and full
    ''' validation is replaced by MakePRCol. The function returns True only when no exceptions were
    ''' recorded.
    ''' </summary>
    Private Function ProcessXML2013(ByVal Con As DataConnection, ByVal File As String, ByVal AddToExist As Boolean) As Boolean
        Dim RT As Boolean = False

        FPS_MaxReached = False

        InitPB(True)

        Const Des As String = "   Full Payment Submission"
        Dim FR() As FPSRow = Nothing
        Dim Rtn As String = ""
        Dim ExcsP() As Exceptions = Nothing
        Dim NoExcP As Integer = 0
        Dim Doc As New XmlDocument

        ' A fresh import restarts the record count; an append keeps it so rows land after the
        ' existing ones.
        If Not AddToExist Then RC = 0
        m_Loaded_XML_EmpRefTaxOff = ""

        '============================================================================================
        If Not ImportXML.LoadXMLObj(Doc, File, "//GovTalkMessage/Body/IRenvelope/FullPaymentSubmission", "//FullPaymentSubmission", True, Rtn) Then
            ' A load failure records a single exception and skips all processing, so the function
            ' returns False.
            AddExc(ExcsP, NoExcP, "", "Error Loading File" & IIf(Rtn <> "", " - " & Rtn, ""))
        Else
            Dim Emps As XmlNodeList
            Dim Rw As XmlNode

            Dim XNode As XmlNode
            ' The file may hold a bare FullPaymentSubmission or one wrapped in a GovTalkMessage
            ' envelope. Any CompressedPart under the matching path goes to XMLData.DecompressNode
            ' before the Employee nodes are queried below.
            If Doc.SelectSingleNode("//FullPaymentSubmission") Is Nothing Then
                XNode = Doc.SelectSingleNode("//GovTalkMessage/Body/IRenvelope/FullPaymentSubmission/CompressedPart")
                If XNode IsNot Nothing Then
                    XMLData.DecompressNode(XNode)
                End If
            Else
                XNode = Doc.SelectSingleNode("//FullPaymentSubmission/CompressedPart")
                If XNode IsNot Nothing Then
                    XMLData.DecompressNode(XNode)
                End If
            End If

            ' The same check is repeated after decompression, so the employee list and the header
            ' node given to ImportGlobal come from the matching path.
            If Doc.SelectSingleNode("//FullPaymentSubmission") Is Nothing Then
                Emps = Doc.SelectNodes("//GovTalkMessage/Body/IRenvelope/FullPaymentSubmission/Employee")
                ImportGlobal(Doc.SelectSingleNode("//GovTalkMessage/Body/IRenvelope/FullPaymentSubmission"))
            Else
                Emps = Doc.SelectNodes("//FullPaymentSubmission/Employee")
                ImportGlobal(Doc.SelectSingleNode("//FullPaymentSubmission"))
            End If

            If Not AddToExist Then RC = Emps.Count
            If AddToExist Then FR = Rows

            If Emps.Count Then
                PB.Minimum = 0
                ' The bar spans two steps per employee: the first half comes from the loop below,
                ' and the rest from IncPB calls made during validation.
                PB.Maximum = Emps.Count * 2
                PB.Value = 0

                ' RC serves as the next write index in ValidateXMLRow2013. For example, with 3
                ' existing rows and 2 employees, the new rows go to indexes 3 and 4 and RC ends at
                ' 5.
                If Not AddToExist Then
                    RC = 0
                Else
                    FR = Rows
                End If

                For n As Integer = 0 To Emps.Count - 1
                    PB.Value = n

                    Lbl.Text = "Loading: Full Payment Submission: Record - " & n + 1 & " of " & Emps.Count
                    Lbl.Refresh()

                    Rw = Emps.Item(n)
                    ValidateXMLRow2013(Rw, FR, n + 1, RC, ExcsP, NoExcP)
                Next
            End If

            ' Only a fresh import honours the SkipValidation setting and resets the exception
            ' record counters; appended data is always passed to MakePRCol.
            If Not AddToExist Then
                SkipVal = Properties.SkipValidation
                If FPS_ExceptionsToFile Then Call CreateFile(File)
                Exc_RecNumber = 0
                Exc_RecCount = RC
            Else
                SkipVal = True
            End If

            ' Reaching the exception limit raises MaxExcMessage, which ends validation early. The
            ' exceptions gathered so far stay in ExcsP and are still shown below.
            Try
                If Not SkipVal Then
                    Call Validation2013(Con, FR, RC, ExcsP, NoExcP, True, 0, False, RC, True)
                Else
                    Call MakePRCol(Con, FR, RC, 0, RC, ExcsP, NoExcP, False)
                End If
            Catch ex As MaxExcMessage

            End Try

            PB.Value = PB.Maximum
        End If

        ' Rows is replaced only on a clean run; otherwise it keeps its previous contents.
        If NoExcP > 0 Then
            Call DispExceptions(ExcsP, NoExcP)
        Else
            Rows = FR
            RT = True
        End If

        Return RT
    End Function

    ''' <summary>
    ''' Re-runs validation over the current Rows without loading anything. With RC at zero nothing
    ''' is validated and the result is True.
    ''' </summary>
    Public Function ValidateMerged(ByVal Con As DataConnection, ByVal File As String) As Boolean
        Dim RT As Boolean = False

        FPS_MaxReached = False

        InitPB(True)

        Dim ExcsP() As Exceptions = Nothing
        Dim NoExcP As Integer = 0

        m_Loaded_XML_EmpRefTaxOff = ""

        If RC Then
            PB.Minimum = 0
            PB.Maximum = CInt(RC)
            PB.Value = 0

            SkipVal = Properties.SkipValidation
            If FPS_ExceptionsToFile Then Call CreateFile(File)
            Exc_RecNumber = 0
            Exc_RecCount = RC

            Try
                If Not SkipVal Then
                    Call Validation2013(Con, Rows, RC, ExcsP, NoExcP, True, 0, False, RC, True)
                Else
                    Call MakePRCol(Con, Rows, RC, 0, RC, ExcsP, NoExcP, False)
                End If
            Catch ex As MaxExcMessage

            End Try

            PB.Value = PB.Maximum
        End If

        If NoExcP > 0 Then
            Call DispExceptions(ExcsP, NoExcP)
        Else
            RT = True
        End If

        Return RT
    End Function

    ''' <summary>
    ''' Initialises a new row, fills it from employee node N, then stores it at index RC, growing RS
    ''' by one element per call and advancing RC.
    ''' </summary>
    Private Sub ValidateXMLRow2013(ByRef N As XmlNode, ByRef RS() As FPSRow, ByVal Ri As Long, ByRef RC As Integer, ByRef E() As Exceptions, ByRef EC As Integer)
        Dim R As New FPSRow

        InitR(R)

        Call GetEmpDets(N, R)

        ReDim Preserve RS(RC)
        RS(RC) = R
        RC += 1
    End Sub


    ' New Process Sheet for all FPS Pending
    Public Function ProcessSheet2013(ByVal Con As DataConnection, ByVal File As String, _
                                 Optional ByVal IsXML As Boolean = False, _
                                 Optional ByVal IsCSV As Boolean = False, _
                                 Optional ByVal AddToExist As Boolean = False) As Boolean

        ' A fresh import assumes every row has a PRID until Validation2013 finds an empty one; an
        ' append keeps the earlier result.
        If Not AddToExist Then _HasAllPRIDS = True
        m_Loaded_XML_EmpRefTaxOff = ""
        FPS_MaxReached = False

        RequireECON = False

        InitRefDict()

        ' XML input bypasses all of the sheet and CSV handling below, including the progress
        ' setup.
        If IsXML Then
            Return ProcessXML2013(Con, File, AddToExist)
        End If

        Dim RT As Boolean = False

        If FPS_SplitFile Then
            InitPB(500)
        Else
            InitPB(True)
        End If

        Dim CSV As String = ""
        Dim NR As Long
        RC = 0

        If FPS_SplitFile Then
            SetPB(1)
        End If

        Dim FR() As FPSRow = Nothing
        Dim ExcsP() As Exceptions = Nothing
        Dim NoExcPs As Integer = 0

        Dim SF_L As Boolean = True

        Dim SCF As New frmColHdrs

        Application.DoEvents()

        If FPS_SplitFile Then
            SetPB(1)
        End If

        LoadFormats2013()

        If FPS_SplitFile Then
            SetPB(1)
        End If

        Dim ND As Integer = 0

        ' ND is the number of data rows. NR counts the header line when one exists, so NR 101 with
        ' headers gives ND 100, while a CSV without headers uses all NR lines.
        If IsCSV And CSV_IncHdrs Then
            Call LoadCSVColsHdr(File, CSV, NR, CSV_Delimeter, CSV_DataEnc)
            ND = NR - 1
        ElseIf IsCSV Then
            Call LoadCSVExcColsHdr(File, CSV, NR, CSV_Delimeter, CSV_DataEnc)
            ND = NR
        Else
            Call LoadSSColsHdr(File, CSV, NR)
            ND = NR - 1
        End If

        Dim NF As Long

        Dim SplitPoint As Long

        ' Splitting is forced when the data reaches the ForceSplit threshold, and the chunk size
        ' is then the threshold itself. When splitting was already on, RecordsPerFile is used,
        ' capped at the threshold. For example, a threshold of 5000 and 12000 rows gives chunks of
        ' 5000, 5000 and 2000.
        SplitPoint = Properties.ForceSplit
        If Not FPS_SplitFile AndAlso ND >= SplitPoint Then
            FPS_SplitFile = True
            NF = SplitPoint
            Call UpdateInitPB(500, 3)
        ElseIf FPS_SplitFile Then
            NF = Properties.RecordsPerFile
            If NF > SplitPoint Then NF = SplitPoint
        End If

        If Not FPS_SplitFile Then
            IncPB()
        End If

        Dim OK As Boolean = True

        If FPS_SplitFile Then
            SetPB(1)
        End If

        ' When the headers do not match exactly, the user maps the columns. Cancelling leaves OK
        ' False, so nothing is loaded and the function returns False.
        If Not PerfectMatch() Then
            Call PopLists(SCF)
            SCF.Ref = Me
            SCF.ShowDialog()
            OK = SCF.IsOK
        End If

        Dim MR As Boolean = False

        If Not FPS_SplitFile Then
            IncPB()
        Else
            SetPB(2)
        End If

        If OK And HasCalcColumns() Then

            Try
                Dim XLS As String

                FPS_MaxReached = False
                FPS_IsCSV = IsCSV
                If FPS_ExceptionsToFile Then Call CreateFile(File)
                ' For a spreadsheet, CSV holds the converted text and XLS the original file, so
                ' SplitFile can copy the original. Such text is comma-delimited with a header
                ' line.
                XLS = IIf(IsCSV, "", File)
                Dim Del As String = IIf(IsCSV, CSV_Delimeter, ",")
                Dim HFH As Boolean = IIf(IsCSV, CSV_IncHdrs, True)

                Dim MaxF As Integer
                Dim R As Integer
                Dim XRef As Integer
                Dim TotR As Long = 0

                ' Each chunk is loaded and validated in turn. XRef captures the running row
                ' offset, so messages number records relative to the whole source. Ignore0Recs is
                ' True for every file but the last, so the empty-input message can only come at
                ' the end. With SkipValidation set, the chunks are only split here.
                If SplitFile(CSV, XLS, Del, NR, TotR, NF) Then
                    Exc_RecNumber = 0
                    Exc_RecCount = TotR

                    MaxF = -1
                    If FPS_Files IsNot Nothing Then MaxF = UBound(FPS_Files, 1)

                    R = 0
                    ExcsP = Nothing
                    NoExcPs = 0
                    If Not Properties.SkipValidation Then
                        For Fi As Integer = 0 To MaxF
                            XRef = R
                            GetData2013FileS(FPS_Files(Fi), FR, RC, NR, Del, HFH, IsCSV, R, ExcsP, NoExcPs, XRef, TotR)
                            Validation2013(Con, FR, RC, ExcsP, NoExcPs, False, XRef, (Fi < MaxF), TotR, HFH)
                        Next
                    End If
                    ' Keys survives only a split load with no exceptions. RC becomes the total row
                    ' count across all chunks, while Rows is left unchanged.
                    If NoExcPs = 0 Then SF_L = False
                    RC = TotR
                Else
                    ' The single-file path marks Rows for replacement. Re excludes the header line
                    ' from the row count passed to GetData2013.
                    MR = True
                    Dim Re As Long = NR
                    If Not IsCSV OrElse CSV_IncHdrs Then Re -= 1
                    GetData2013(CSV, FR, RC, ExcsP, NoExcPs, Re, Del, HFH, IsCSV, 0, R)

                    Exc_RecNumber = 0
                    Exc_RecCount = RC

                    Call IncPB()

                    ' SkipVal was set from Properties.SkipValidation inside GetData2013.
                    If Not SkipVal Then
                        Call Validation2013(Con, FR, RC, ExcsP, NoExcPs, False, R, False, RC, HFH)
                    Else
                        Call MakePRCol(Con, FR, RC, 0, RC, ExcsP, NoExcPs, False)
                    End If

                    ' Calculated values are written back to the source only after a clean load
                    ' with DoCalcs enabled.
                    If NoExcPs = 0 AndAlso DoCalcs Then
                        Call SaveCalcDataXLS(FR, File)
                    End If
                End If
                PB.Value = PB.Maximum
            Catch ex As MaxExcMessage

            End Try

            If NoExcPs > 0 Then
                Call DispExceptions(ExcsP, NoExcPs)
            Else
                If MR Then
                    sortRows(FR)
                    Rows = FR
                End If
                RT = True
            End If
        End If

        If SF_L Then Keys = Nothing
        ' For spreadsheet input, this deletes the text file whose path LoadSSColsHdr returned in
        ' CSV.
        If Not IsCSV Then Call Kill(CSV)
        Return RT
    End Function

    ''' <summary>
    ''' Copies the original file into a new timestamped folder under FPS_FileFolder, then streams
    ''' the data lines into chunk files of at most RPF rows each, repeating the header in every
    ''' chunk. TR returns the total number of rows written.
    ''' </summary>
    Private Function SplitFile(ByVal CSV As String, ByVal XLS As String, ByVal Del As String, ByRef NPF As Long, ByRef TR As Long, ByVal RPF As Long) As Boolean
        Dim RT As Boolean = False

        Dim PM As Integer = PB.Maximum
        Dim PV As Integer = PB.Value

        Me.FPS_Files = Nothing

        If FPS_SplitFile Then

            PB.Maximum = CInt(NPF)
            PB.Value = 0

            Lbl.Text = "Splitting Files"
            Lbl.Refresh()

            Dim DC_F As String = FPS_FileFolder
            Dim DC_N As String

            Dim RC As Long = 0

            If Not DC_F.EndsWith("\") Then DC_F &= "\"
            DC_F &= "Import Files"
            If Not My.Computer.FileSystem.DirectoryExists(DC_F) Then Call My.Computer.FileSystem.CreateDirectory(DC_F)
            DC_F &= "\"

            ' The timestamp is precise to the second, so separate runs get separate folders.
            Dim DS As String = Format(Now, "yyyyMMdd-HHmmss")

            DC_F &= DS

            If Not My.Computer.FileSystem.DirectoryExists(DC_F) Then Call My.Computer.FileSystem.CreateDirectory(DC_F)
            DC_F &= "\"

            Dim HasHdr As Boolean = True
            Dim Hdr As String = ""
            If XLS <> "" Then
                DC_N = GetFilename(XLS, False)
                Call My.Computer.FileSystem.CopyFile(XLS, DC_F & GetFilename(XLS, True))
            Else
                DC_N = GetFilename(CSV, False)
                Call My.Computer.FileSystem.CopyFile(CSV, DC_F & GetFilename(CSV, True))

                HasHdr = CSV_IncHdrs
            End If

            Dim SR As New StreamReader(CSV)

            If Not SR.EndOfStream And HasHdr Then Hdr = SR.ReadLine()

            Dim R As String
            TR = 0
            Dim SW As StreamWriter = CreateDRStrm(DC_F, DC_N, Hdr)
            Dim FR As Long = 0

            Do While Not SR.EndOfStream
                R = SR.ReadLine()
                ' Lines that are empty or hold only delimiters and whitespace are neither written
                ' nor counted, though they still advance the progress bar.
                If R <> "" AndAlso R.Replace(Del, "").Trim() <> "" Then
                    ' A new chunk is opened only when another row arrives, so no empty trailing
                    ' file is made. With RPF 2 and 5 rows, FPS_Rec becomes {2, 2, 1}.
                    If RC >= RPF Then
                        FPS_Rec(FR) = RC
                        FR += 1
                        SW.Close()
                        SW = CreateDRStrm(DC_F, DC_N, Hdr)
                        RC = 0
                    End If
                    SW.WriteLine(R)
                    RC += 1
                    TR += 1
                End If

                PB.Value += 1
                If PB.Value Mod 50 = 0 Then Application.DoEvents()
            Loop
            PB.Value = PB.Maximum
            ' The last chunk's count is stored after the loop. With no data rows there is one
            ' header-only file, and FPS_Rec(0) is 0.
            FPS_Rec(FR) = RC
            SW.Close()
            SR.Close()

            RT = True

            ' The previous progress state is restored, then the bar is extended to cover the later
            ' loading and validation of TR rows.
            PB.Maximum = PM
            PB.Value = PV

            Call IncPBMax(CInt(TR * 2 - 1))
        End If

        Return RT

    End Function

    ''' <summary>
    ''' Picks a new name from NextFileName and grows FPS_Files and FPS_Rec together, so each file
    ''' shares its index with its row count. The caller must close the returned writer. SplitFile
    ''' clears FPS_Files first, so numbering starts at 0.
    ''' </summary>
    Private Function CreateDRStrm(ByVal D As String, ByVal N As String, ByVal Hdr As String) As StreamWriter
        Dim Nm As String = Misc.NextFileName(D, ".csv", N)
        Dim SRF As Integer = 0

        If FPS_Files IsNot Nothing Then SRF = UBound(FPS_Files, 1) + 1

        ReDim Preserve FPS_Files(SRF)
        ReDim Preserve FPS_Rec(SRF)
        FPS_Files(SRF) = Nm

        Dim SW As New StreamWriter(Nm, False)
        If Hdr <> "" Then SW.WriteLine(Hdr)

        Return SW
    End Function

    ''' <summary>
    ''' Without the extension only the text after the last dot is removed: "a.b.xls" becomes "a.b",
    ''' and a name with no dot is unchanged.
    ''' </summary>
    Private Function GetFilename(ByVal P As String, ByVal IncExt As Boolean) As String
        Dim RT As String

        RT = My.Computer.FileSystem.GetFileInfo(P).Name

        If Not IncExt Then
            Dim DP As Integer = RT.LastIndexOf(".")
            If DP >= 0 Then
                RT = RT.Substring(0, DP)
            End If
        End If

        Return RT
    End Function


    ''' <summary>
    ''' A standalone path: the user picks a spreadsheet, maps the columns and loads the rows, and
    ''' any load exceptions are listed in frmExc. Otherwise the payment dates are checked against
    ''' mretDate before the XML is generated. On cancel, exceptions or a failed date check, the
    ''' function returns Nothing.
    ''' </summary>
    Public Function GenerateXMLFile(ByRef PI As Integer, ByRef RC As Integer, ByRef conts() As String, ByRef SubRC() As Integer) As String()
        Dim FN() As String = Nothing
        Dim XML As String() = Nothing

        Dim Rtn As String = ""
        Dim NR As Long
        Dim R() As FPSRow = Nothing
        Dim E() As Exceptions = Nothing
        Dim NoEx As Integer = 0
        Dim SF_L As Boolean = True
        Dim SCF As New frmColHdrs
        Dim EF As New frmExc
        Dim E_I As Integer

        InitPB(True)
        RC = 0

        Dim Ofd As OpenFileDialog = Me.CDGOpen

        With Ofd
            .Filter = "Excel SpreadSheet|*.xls"
            .FilterIndex = 0
            .Title = "Select Spreadsheet"
            If .ShowDialog() = DialogResult.OK Then
                Application.DoEvents()
                LoadFormats2013()
                LoadSSColsHdr(.FileName, Rtn, NR)
                Call IncPB()
                SF_L = True
                If Not PerfectMatch() Then
                    Call PopLists(SCF)
                    SCF.Ref = Me
                    SCF.ShowDialog()
                    SF_L = SCF.IsOK
                End If
                Call IncPB()
                If SF_L Then
                    GetData2013(Rtn, R, RC, E, NoEx, NR, ",", True, False, 0, 0)
                    Call IncPB()
                    If NoEx > 0 Then
                        EF.Text = "   Full Payment Submission Exceptions"

                        EF.lvExcs.Items.Clear()

                        For E_I = 0 To NoEx - 1
                            With EF.lvExcs.Items.Add(E(E_I).R)
                                .Text = E(E_I).R
                                .SubItems.Add(E(E_I).Msg)
                            End With
                        Next
                        EF.ShowDialog()
                    Else

                        If Not ValidatePaymentDates(CDate(mretDate), R) Then

                            MsgBox("One or more of the payment dates do not fall with in the same tax year as the return date", MsgBoxStyle.Exclamation, "   Full Payment Submission")

                        Else
                            ' MoveFPS runs before every generation call in this code.
                            Me.MoveFPS()
                            XML = GenerateXML2013OnRows(R, RC, PI, FN, True, SubRC, False)

                            Call IncPB()

                            conts = XML
                            GenerateXMLFile = FN
                        End If

                    End If
                End If
            End If
        End With
        ' Keys is cleared on every exit path, including cancel.
        Keys = Nothing
    End Function

    ''' <summary>
    ''' Me(False) is True whenever split files exist, even a single file, and then generation reads
    ''' the chunk files instead of Rows.
    ''' </summary>
    Public Function GenerateFileForSinglePR(ByRef PI As Integer, ByRef RC As Integer, ByRef conts() As String, ByRef SubRC() As Integer) As String()
        MoveFPS()

        Dim XML As String() = Nothing
        Dim FN() As String = Nothing

        If Me(False) Then
            XML = GenerateXML2013OnFiles(FPS_Files, RC, PI, FN, True, SubRC)
        Else
            XML = GenerateXML2013OnRows(Rows, RC, PI, FN, True, SubRC, False)
        End If

        conts = XML
        GenerateFileForSinglePR = FN

    End Function

    ''' <summary>
    ''' Regeneration only covers in-memory rows; after a split import it does nothing.
    ''' </summary>
    Public Sub ReGenerateFileForSinglePR(ByRef PI As Integer, ByRef RC As Integer, ByRef SubRC() As Integer, ByRef FN() As String)
        MoveFPS()

        If Not Me(False) Then
            GenerateXML2013OnRows(Rows, RC, PI, FN, True, SubRC, True)
        End If
    End Sub

    ''' <summary>
    ''' True only when splitting is on and chunk files exist. ExcSF also treats a single file as no
    ''' split: with 1 file Me(True) is False and Me(False) is True, while with 3 files both are
    ''' True.
    ''' </summary>
    Default Public ReadOnly Property HasSplitFile(ByVal ExcSF As Boolean) As Boolean
        Get
            Dim RT As Boolean

            If FPS_SplitFile And FPS_Files IsNot Nothing Then
                If ExcSF And UBound(FPS_Files, 1) = 0 Then
                    RT = False
                Else
                    RT = True
                End If
            Else
                RT = False
            End If

            Return RT
        End Get
    End Property

    Public Function GenerateFileForMulitPayroll(ByRef PI() As String, ByRef RC As Integer, ByRef conts() As String, ByRef SubRC() As Integer, ByVal NoRC() As Long) As String()
        MoveFPS()

        Dim FN() As String = Nothing

        conts = GenerateXML2013MultiPayrolls(Rows, RC, PI, FN, True, SubRC, NoRC)
        GenerateFileForMulitPayroll = FN

    End Function

    ''' <summary>
    ''' The first list pairs each destination column with its source name, left blank when SrcCol is
    ''' negative, and stores the indexes in the Tags. The second list holds only the source columns
    ''' whose FID is negative, with each one's index stored as item data.
    ''' </summary>
    Private Sub PopLists(ByRef frm As frmColHdrs)
        Dim LI As ListViewItem

        frm.lvPairings.Items.Clear()

        For x As Integer = 0 To DC - 1
            LI = frm.lvPairings.Items.Add(DCols(x).Nm)
            LI.Text = DCols(x).Nm
            LI.Tag = CStr(x)
            If DCols(x).SrcCol >= 0 Then
                LI.SubItems.Add(DCols(x).SrcName)
            Else
                LI.SubItems.Add("")
            End If
            LI.SubItems(1).Tag = CStr(DCols(x).SrcCol)
        Next

        frm.lstH.Items.Clear()
        For x As Integer = 0 To SC - 1
            If SCols(x).FID < 0 Then
                ' Inserting at the current count appends the item at the end of the list.
                Dim MX As Object = frm.lstH.Items.Count
                frm.lstH.Items.Insert(MX, SCols(x).Nm)
                Support.SetItemData(frm.lstH, MX, x)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Parses delimited text into R, one FPSRow per row accepted by ValidRow. RC and EC are reset
    ''' to zero at the start. NoBR counts rejected rows before the first valid one. A per-row error
    ''' is recorded under its line number and parsing continues. Any other failure closes the parser
    ''' and rethrows.
    ''' </summary>
    Private Sub GetData2013(ByRef N As String, ByRef R() As FPSRow, ByRef RC As Integer, ByRef E() As Exceptions, ByRef EC As Integer, ByVal NR As Long, ByVal Del As String, ByVal IncHdrs As Boolean, ByVal CSV As Boolean, ByVal OffSet As Integer, ByRef NoBR As Integer)
        Dim Pr As TextFieldParser = Nothing

        Try
            NoBR = 0
            Dim RE As FPSRow
            Dim CN As Integer = 2
            RC = 0
            EC = 0

            Pr = New TextFieldParser(N, Misc.GetFileEncoding(N))

            Pr.TextFieldType = FieldType.Delimited
            Pr.SetDelimiters(Del)
            ' Quote handling is set only for CSV input; spreadsheet text uses the parser defaults.
            If CSV Then Pr.HasFieldsEnclosedInQuotes = CSV_DataEnc
            Dim CurRow() As String

            If IncHdrs Then
                Try
                    If Not Pr.EndOfData Then
                        CurRow = Pr.ReadFields()
                    End If
                Catch ex As Exception
                    AddExc(E, EC, "Hdr", "ERROR:" & ex.Message)
                End Try
            End If

            Lbl.Text = "Loading: Full Payment Submission"
            Lbl.Refresh()

            SkipVal = Properties.SkipValidation

            Dim GD As Boolean = False

            Do While Not Pr.EndOfData
                Try
                    Lbl.Refresh()

                    ' The line number is taken before the read, so messages cite the line where
                    ' the row starts. OffSet then maps it onto whole-source numbering.
                    CN = Pr.LineNumber

                    CurRow = Pr.ReadFields()

                    If ValidRow(CurRow) Then
                        GD = True
                        Lbl.Text = "Loading: Full Payment Submission: Record - " & RC + 1 & " of " & NR
                        Lbl.Refresh()
                        RE = GetRows2013(CurRow, CSV, CN, E, EC, CN + OffSet)
                        ReDim Preserve R(RC)
                        R(RC) = RE
                        RC += 1
                        Call IncPB()
                    Else
                        ' A rejected row advances the bar by two, matching a valid row's step here
                        ' plus its step in Validation2013.
                        If Not GD Then NoBR += 1
                        Call IncPB(2)
                    End If
                    CN += 1
                Catch ex As Exception
                    AddExc(E, EC, CN, "ERROR:" & ex.Message)
                End Try
            Loop
            Pr.Close()
        Catch ex As Exception
            If Pr IsNot Nothing Then
                Pr.Close()
                Pr = Nothing
            End If
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' For each row this registers any PAYE reference, clears _HasAllPRIDS when a PRID is empty,
    ''' validates the row and advances Exc_RecNumber. MaxExcMessage is rethrown to stop the run;
    ''' other errors are recorded and the loop continues.
    ''' </summary>
    Public Sub Validation2013(ByVal Con As DataConnection, ByVal R() As FPSRow, ByVal RC As Long, ByRef E() As Exceptions, ByRef EC As Integer, ByVal IsXML As Boolean, _
                          ByVal Offset As Long, ByVal Ignore0Recs As Boolean, ByVal TotNR As Long, ByVal IncHdr As Boolean)
        Dim SI As Long, CM As Integer
        Const P As String = "Validation: Full Payment Submission: Record - "

        UsePR = IsAuto OrElse Properties.UsePAYERefFromSS

        For I As Long = 0 To RC - 1
            Exc_RecNumber += 1
            Try
                If UsePR AndAlso R(I).PAYEREF <> "" Then
                    Call AddRef(Con, R(I).PRID, R(I).PAYEREF)
                End If

                If R(I).PRID = "" Then

                    _HasAllPRIDS = False

                End If

                SI = 1

                If Not IsXML Then
                    If IncHdr Then SI = 2
                End If

                CM = I + SI + Offset

                Call Validate2013(R(I), CM, E, EC, IsXML)
                Lbl.Text = P & I + 1 + Offset & " of " & TotNR
                Lbl.Refresh()
                Call IncPB()
                Lbl.Refresh()

            Catch ex As MaxExcMessage
                Throw ex
            Catch ex As Exception
                Call AddExc(E, EC, I + IIf(IsXML OrElse Not IncHdr, 1, 2) + Offset, "ERROR: " & ex.Message)
            End Try
        Next

        ' The empty-input exception is added only when zeros are not ignored, no exceptions exist
        ' yet, and neither this call nor earlier chunks had rows.
        If Not Ignore0Recs And EC = 0 And RC + Offset = 0 Then Call AddExc(E, EC, 0, "No Records To Be Submitted")

    End Sub

End Class
