' Helpers for the submission screens: checking files against earlier submissions by IR mark before
' they are sent, flagging files over the configured maximum size, and working out tax-year dates
' and period numbers from a date. When checking is switched on, the three ValidateIRMarks1
' overloads each open a data-access component and add a trailing backslash to the folder. They
' then ask the component, file by file, whether a matching IR mark was already submitted, close
' it, and let the user confirm. Their SubRV and NoToSub outputs tell the caller which files to
' keep, and KeepFlagged/PickFlagged trim the parallel per-file arrays to that selection. The rest
' are text-box key and format filters, list selection by item data, typed IIf overloads, next-free
' file naming and byte-order-mark encoding detection.
Imports PropertiesDB
Imports System.IO
Imports VELROLIXSubmissions
Imports Microsoft.VisualBasic.Compatibility.VB6

Module Misc
    ''' <summary>
    ''' Pairs a checked ListView item with whether it should still be submitted (RV True) or already
    ''' matches an earlier submission (RV False); the ListView overload of ValidateIRMarks1 fills an
    ''' array of these.
    ''' </summary>
    Public Structure lvSubRVTyp
        Dim itm As ListViewItem
        Dim RV As Boolean
    End Structure


    ''' <summary>
    ''' ANSI entry point taking the window handle as a 32-bit Integer; OpenFile reads its return
    ''' value as an error code.
    ''' </summary>
    Private Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" ( _
    ByVal hwnd As Integer, _
    ByVal lpOperation As String, _
    ByVal lpFile As String, _
    ByVal lpParameters As String, _
    ByVal lpDirectory As String, _
    ByVal nShowCmd As Integer) As Integer

    ''' <summary>
    ''' Builds the "YYYY-YY" label of the tax year ending in TYE, e.g. TYE 2024 gives 2023 and 24,
    ''' so "2023-24"; TYE 2000 gives "1999-00" because the second part is padded to two digits.
    ''' </summary>
    Public Function GetTaxYrString(TYE As Integer) As String
        Dim Yr As Integer = TYE - 1
        Dim Yr2 As Integer = TYE Mod 100 'Two digit representation of year

        Return Yr & "-" & Yr2.ToString("00")
    End Function
    Public Function ValidateIRMarks1(DocTyp As String, ByVal ValidateIRMark As Boolean, ByVal Fldr As String, ByVal P As String, IRMark As String) As Boolean
        Dim SubDt As String = ""
        Dim SubOutcome As String = ""
        If ValidateIRMark Then
            Dim DA As cDataAccess = SubmissionRecs.GetDataAccessComp(Properties.APP_REF, Properties.AppDataPath)

            ' An empty folder or a lone "\" is left as it is; otherwise a trailing backslash is
            ' added so that df & P forms a full path.
            Dim df As String = Fldr
            Select Case df
                Case "", "\"
                Case Else
                    If Not df.EndsWith("\") Then df += "\"
            End Select
            ' After this call SubDt and SubOutcome are read as the date and outcome of the earlier
            ' submission; they feed the confirmation text below.
            If DA.HasMatchingIRMark(DocTyp, df & P, SubDt, SubOutcome, IRMark) Then
                ' The data-access component is closed on both branches before returning, so
                ' nothing after this point uses DA.
                DA.Close()
                Dim sb As New System.Text.StringBuilder()
                sb.AppendFormat("This submission has already been sent to the Government Gateway on {0:dd/MM/yyyy} at {0:HH:mm:ss}.  The status of the submission is {1} and the submission response can be viewed via the submission history screen.  Submitting the return again will create a duplicate submission to HMRC.  Are you sure that you wish to continue?", CDate(SubDt), SubOutcome)
                ' DefaultButton2 makes No the default, so pressing Enter does not resubmit; only
                ' an explicit Yes returns True.
                If MsgBox(sb.ToString, MsgBoxStyle.Question + vbYesNo + MsgBoxStyle.DefaultButton2, "Submit File") = MsgBoxResult.Yes Then
                    Return True
                Else
                    Return False
                End If
            Else
                DA.Close()
                Return True
            End If
        Else
            Return True
        End If

    End Function
    'Validate IR Marks for list of files where there is no ListView used to display files - for convience - adds valid ones to submit to SubRV array
    Public Function ValidateIRMarks1(DocTyp As String, ByVal ValidateIRMark As Boolean, ByVal Fldr As String, ByVal P() As String, IRMark() As String, ByRef SubRV() As Boolean, ByRef NoToSub As Integer, Optional Inc As [Delegate].IncFileProg = Nothing, Optional Canceller As Canceller = Nothing) As Boolean
        ' With checking off or P Nothing, NoToSub stays 0, SubRV is left as passed in and the
        ' result is True.
        Dim SubDt As String = ""
        Dim SubOutcome As String = ""
        Dim df As String
        NoToSub = 0
        If ValidateIRMark And P IsNot Nothing Then
            Dim DA As cDataAccess = SubmissionRecs.GetDataAccessComp(Properties.APP_REF, Properties.AppDataPath)
            df = Fldr
            Select Case df
                Case "", "\"
                Case Else
                    If Not df.EndsWith("\") Then df += "\"
            End Select
            Dim lst As New List(Of ListViewItem)
            ' SubRV is sized to match P, and IRMark must have an entry for each entry of P because
            ' both are indexed by i.
            ReDim SubRV(UBound(P))
            For i As Integer = 0 To UBound(P)
                SubRV(i) = True
                ' Progress is reported once per file before the cancel check, so a cancelled run
                ' has still advanced the counter for the current file.
                If Inc IsNot Nothing Then Inc.Invoke(True)
                ' On cancel the component is closed and False is returned with SubRV only partly
                ' filled; entries not yet reached keep their earlier value.
                If Canceller IsNot Nothing AndAlso Canceller.IsCancelled Then DA.Close() : Return False
                If DA.HasMatchingIRMark(DocTyp, df & P(i), SubDt, SubOutcome, IRMark(i)) Then
                    Dim itm As New ListViewItem
                    itm.Text = P(i)
                    itm.SubItems.Add(formatDt(SubDt, "dd/MM/yyyy HH:mm:ss"))
                    itm.SubItems.Add(SubOutcome)
                    lst.Add(itm)
                    ' A matched file is flagged out of SubRV and not counted in NoToSub, so
                    ' NoToSub equals the number of True entries, e.g. 5 files with 2 matches gives
                    ' 3.
                    SubRV(i) = False
                Else
                    NoToSub += 1
                End If
            Next
            DA.Close()
            If lst.Count > 0 Then
                Dim F As New frmIRME
                ' The shared frmIRME dialog has an extra second column; here it is removed and its
                ' width given to the first so each row shows only file, date and outcome.
                F.ColumnHeader1.Text = "File"
                F.ColumnHeader1.Width += F.ColumnHeader2.Width
                F.lvE.Columns.Remove(F.ColumnHeader2)
                F.lvE.Items.AddRange(lst.ToArray)
                F.ShowDialog()
                ' The dialog's OK decides the result; with no matches the dialog is skipped and
                ' True is returned.
                Return F.OK
            End If
        End If
        Return True
    End Function
    Public Function ValidateIRMarks1(DocTyp As String, ByVal ValidateIRMark As Boolean, ByVal Fldr As String, lv As ListView, ByRef SubRV() As lvSubRVTyp, ByRef NoToSub As Integer, Inc As [Delegate].IncFileProg, Canceller As Canceller) As Boolean
        Dim RV As Boolean = True
        Dim i As Integer = 0
        ' SubRV starts as Nothing and stays so when checking is off or no item is checked, so
        ' callers must allow for a null array.
        SubRV = Nothing
        NoToSub = 0
        If ValidateIRMark Then
            Dim DA As cDataAccess = SubmissionRecs.GetDataAccessComp(Properties.APP_REF, Properties.AppDataPath)
            Dim df As String = Fldr
            Select Case df
                Case "", "\"
                Case Else
                    If Not df.EndsWith("\") Then df += "\"
            End Select
            Dim lst As New List(Of ListViewItem)
            ' Only checked items are walked, and SubRV grows by one entry per item with ReDim
            ' Preserve, keeping SubRV(i) aligned with the i-th checked item.
            For Each itmL As ListViewItem In lv.CheckedItems
                ReDim Preserve SubRV(i)
                SubRV(i).itm = itmL
                Dim SubDt As String = ""
                Dim SubOutcome As String = ""
                If Inc IsNot Nothing Then Inc.Invoke(True)
                If Canceller IsNot Nothing AndAlso Canceller.IsCancelled Then DA.Close() : Return False
                ' Sub-item 3 holds the file name and sub-item 6 the IR mark that is compared;
                ' _CompressFilesForLV writes to the same two columns.
                If DA.HasMatchingIRMark(DocTyp, df & itmL.SubItems(3).Text, SubDt, SubOutcome, itmL.SubItems(6).Text) Then
                    Dim itm As New ListViewItem
                    itm.Text = itmL.Text
                    ' Sub-item 1 of the source row is carried into the dialog row, matching the
                    ' dialog's full four-column layout used in this overload.
                    itm.SubItems.Add(itmL.SubItems(1))
                    itm.SubItems.Add(formatDt(SubDt, "dd/MM/yyyy HH:mm:ss"))
                    itm.SubItems.Add(SubOutcome)
                    lst.Add(itm)
                    SubRV(i).RV = False
                Else
                    SubRV(i).RV = True
                    NoToSub += 1
                End If
                i += 1
            Next
            DA.Close()
            If lst.Count > 0 Then
                Dim F As New frmIRME
                F.lvE.Items.AddRange(lst.ToArray)
                F.ShowDialog()
                RV = F.OK
            End If
        End If
        Return RV
    End Function
    ''' <summary>
    ''' Returns True when at least one file exceeds the configured maximum size; Files is not
    ''' altered here, and every file is checked even after the first hit.
    ''' </summary>
    Public Function CompressFiles(FPSFolder As String, ByRef Files() As String) As Boolean
        CompressFiles = False
        Dim MFS As Long = Properties.MaxFileSize
        Dim df As String
        df = FPSFolder
        ' Unlike the validation overloads, an empty folder also gets a backslash, so the names are
        ' then resolved as "\name".
        If Not df.EndsWith("\") Then df += "\"
        For i As Long = 0 To UBound(Files)
            If CompressFile(df, Files(i), MFS) Then
                CompressFiles = True
            End If
        Next
    End Function
    ''' <summary>
    ''' Walks the checked rows and, for each file CompressFile reports as over the size limit,
    ''' writes the chosen file name back to column 3 and the empty State to column 6. Column 6 is
    ''' the IR mark that ValidateIRMarks1 reads, so it is blank for those rows afterwards. Any
    ''' exception is shown and gives False.
    ''' </summary>
    Public Function _CompressFilesForLV(FPSFolder As String, ByRef lv As ListView) As Boolean
        Dim df As String
        Try
            Dim MFS As Long = Properties.MaxFileSize
            df = FPSFolder
            If Not df.EndsWith("\") Then df += "\"
            For Each itm As ListViewItem In lv.CheckedItems
                Dim File As String = itm.SubItems(3).Text
                Dim State As String = ""
                Dim Fn As String = File
                ' A name ending in "_comp.xml" (case-insensitive) is mapped back to its base file
                ' by dropping those nine characters and adding ".xml", e.g. "pay_comp.xml" becomes
                ' "pay.xml"; if that base file is missing, the original name is kept.
                If Fn.ToUpper.EndsWith("_COMP.XML") Then
                    Fn = Mid(Fn, 1, Fn.Length - 9) & ".xml"
                    If Not My.Computer.FileSystem.FileExists(df & Fn) Then Fn = File
                End If
                If CompressFile(df, Fn, MFS) Then
                    itm.SubItems(3).Text = Fn
                    itm.SubItems(6).Text = State
                End If
            Next
            Return True
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Error Occurred")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Reports whether the file at Fld &amp; File is larger than MFS bytes; an MFS of zero or less
    ''' means no limit, so the result is then False.
    ''' </summary>
    Private Function CompressFile(Fld As String, ByRef File As String, MFS As Long) As Boolean
        CompressFile = False
        Dim FullPath As String = Fld & File

        If My.Computer.FileSystem.GetFileInfo(FullPath).Length > MFS And MFS > 0 Then

            CompressFile = True
        End If
    End Function
    ''' <summary>
    ''' Returns an empty string for anything IsDate rejects, so a missing or unparsable submission
    ''' date shows as a blank cell rather than raising.
    ''' </summary>
    Private Function formatDt(Dt As String, frmt As String) As String
        If IsDate(Dt) Then
            Return Format(CDate(Dt), frmt)
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Reads year, month and day out of S at the positions where "yyyy", "mm" and "dd" first occur
    ''' in the mask F (case-insensitive), giving "YYYY-MM-DD" ordering. E.g. F "dd/mm/yyyy" and S
    ''' "05/04/2024" give "2024-04-05". Any part that is not all digits, or absent from F, becomes
    ''' the placeholder "YYYY", "MM" or "DD".
    ''' </summary>
    Public Function GenDateString(ByVal S As String, ByVal F As String) As String
        If Trim(S) <> vbNullString Then
            Dim PL As Integer = InStr(F, "yyyy", vbTextCompare)
            Dim YS As String = vbNullString
            If PL > 0 Then YS = Mid(S, PL, 4)
            If YS Like "[0-9][0-9][0-9][0-9]" = False Then YS = "YYYY"
            Dim PS As Integer = InStr(F, "mm", vbTextCompare)
            Dim MS As String = vbNullString
            If PS > 0 Then MS = Mid(S, PS, 2)
            If MS Like "[0-9][0-9]" = False Then MS = "MM"
            Dim PLd As Integer = InStr(F, "dd", vbTextCompare)
            Dim DS As String = vbNullString
            If PLd > 0 Then DS = Mid(S, PLd, 2)
            If DS Like "[0-9][0-9]" = False Then DS = "DD"
            Return YS & "-" & MS & "-" & DS
        Else
            ' A blank or whitespace-only S is returned untouched, not converted to placeholders.
            Return S
        End If
    End Function
    Public Sub OpenFile(Frm As System.Windows.Forms.Form, ByRef FN As String)
        Dim hwnd As Integer = Frm.Handle.ToInt32

        ' open the document

        Dim Result As Integer = ShellExecute(hwnd, "open", FN, "", "", 3)
        ' ShellExecute returns a value above 32 on success; only the listed error codes produce a
        ' message, and any other result is ignored.
        Select Case Result
            Case 2
                MsgBox("The specified file was not found.")
            Case 3
                MsgBox("The specified path was not found.")
            Case 5
                MsgBox("The operating system denied access to the specified file. ")
            Case 8
                MsgBox("There was not enough memory to complete the operation.")
            Case 26
                MsgBox("A sharing violation occurred.")
            Case 27
                MsgBox("The file name association is incomplete or invalid.")
            Case 28
                MsgBox("The DDE transaction could not be completed because the request timed out.")
            Case 29
                MsgBox("The DDE transaction failed.")
            Case 30
                MsgBox("The DDE transaction could not be completed because other DDE transactions were being processed.")
            Case 31
                MsgBox("There is no application associated with the given file name extension.")
        End Select
    End Sub
    ''' <summary>
    ''' Tax years start on 6 April: e.g. 1 March 2024 gives 6 April 2024, which is later, so the
    ''' result steps back to 6 April 2023.
    ''' </summary>
    Public Function GetTaxYrStartDate(ByVal Dt As Date) As Date
        GetTaxYrStartDate = New Date(Dt.Year, 4, 6)
        If GetTaxYrStartDate > Dt Then GetTaxYrStartDate = GetTaxYrStartDate.AddYears(-1) 'start date for previous tax year
    End Function
    ''' <summary>
    ''' The end date is 5 April at midnight. E.g. 1 May 2024 steps forward to 5 April 2025. A Dt
    ''' carrying a time of day on 5 April also counts as later and moves a year on, so pass a date
    ''' with no time part.
    ''' </summary>
    Public Function GetTaxYrEndDate(ByVal Dt As Date) As Date
        GetTaxYrEndDate = New Date(Dt.Year, 4, 5)
        If GetTaxYrEndDate < Dt Then GetTaxYrEndDate = GetTaxYrEndDate.AddYears(1) 'check they have not selected the last day for previous tax years
    End Function
    Public Function GetPerTyp(PP As String) As String
        'used for doing dsum(payment)
        If UCase(Left(PP, 1)) = "W" Or UCase(PP) = "IO" Or UCase(PP) = "IR" Then
            Return "WeekNo"
        Else
            Return "MonthNo"
        End If
    End Function
    ''' <summary>
    ''' The first character of PP is the period type and the second the number of periods per step.
    ''' A second character that is not a digit, or is missing, gives 1. "I" counts as weekly, any
    ''' type other than "M" is weekly too, and "MA" always gives period 12.
    ''' </summary>
    Public Function CalcPerNoOld(ByVal PP As String, ByVal Dt As Date) As Integer
        Dim PType As String
        Dim PCount As Integer
        If PP = "MA" Then
            Return 12
        End If
        PType = Mid(PP, 1, 1)
        PCount = Val(Mid(PP, 2, 1))
        If PCount = 0 Then PCount = 1
        If PType = "I" Then
            PType = "W"
        End If
        If PType = "M" Then
            Return CalcMonthNo(Dt, PCount)
        Else
            Return CalcWeekNo(Dt, PCount)
        End If
    End Function
    ''' <summary>
    ''' Tax months run from the 6th: a date before the 6th belongs to the month before. E.g. 10 May
    ''' gives 5 - 3 = 2 and 3 January gives 1 - 4 = -3, wrapped to 9.
    ''' </summary>
    Private Function CalcMonthNo(ByVal Dt As Date, ByVal P As Integer) As Integer
        Dim m As Integer = Dt.Month
        If Dt.Day < 6 Then
            m = m - 4
        Else
            m = m - 3
        End If
        If m < 1 Then m = m + 12
        ' Rounds up to the next multiple of P, so with P = 3 month 2 becomes 3 * ((2 + 2) \ 3) =
        ' 3, the last month of that quarter.
        m = P * ((m + P - 1) \ P)
        Return m
    End Function
    Private Function CalcWeekNo(ByVal Dt As Date, ByVal P As Integer) As Integer
        Dim TYS As Date = GetTaxYrStartDate(Dt)
        ' 6 April is week 1 (0 days, (0 + 7) \ 7), 13 April is week 2; the same round-up as months
        ' then applies, e.g. P = 2 turns week 3 into 4.
        Dim w As Integer = (DateDiff(DateInterval.Day, TYS, Dt) + 7) \ 7        '7 for zero offset
        w = P * ((w + P - 1) \ P)
        Return w
    End Function
    ''' <summary>
    ''' Disabling keeps the box enabled but read-only and out of the tab order.
    ''' </summary>
    Public Sub EnabTB(ByRef TB As TextBox, ByRef E As Boolean)
        If E = True Then
            TB.ReadOnly = False
            TB.TabStop = True
            ' The window and button-face system colours, as FromOle(&H80000005) and FromOle(&H8000000F)
            ' give on Windows (Mono's FromOle reads them as plain RGB, near-black).
            TB.BackColor = SystemColors.Window

        Else
            TB.ReadOnly = True
            TB.TabStop = False
            TB.BackColor = SystemColors.Control
        End If
    End Sub
    Public Sub EnabTB2(ByRef TB As TextBox, ByRef E As Boolean)
        If E = True Then
            TB.BackColor = SystemColors.Window
        Else
            TB.BackColor = SystemColors.Control
        End If
    End Sub
    ''' <summary>
    ''' Keeps control codes 0-31 (such as backspace), "-", "/" and digits; any other key code is
    ''' zeroed both in the return value and in fKey itself.
    ''' </summary>
    Public Function fNbrD(ByRef fKey As Short) As Short
        Select Case fKey
            Case 0 To 31, 45, 47, 48 To 57 '0-9 - / (defaults to using / as separator)
                fNbrD = fKey
            Case Else
                fNbrD = 0
                fKey = fNbrD
        End Select
    End Function
    Public Function fNbr(ByRef fKey As Short) As Short
        Select Case fKey
            Case 0 To 31, 45, 46, 48 To 57 '0-9 '.
                fNbr = fKey
            Case Else
                fNbr = 0
                fKey = fNbr
        End Select
    End Function
    ''' <summary>
    ''' Limits a number being typed to ndp digits before the point and dp after it, and to a single
    ''' point; a rejected key is turned into 0. Keys typed over a selection are always let through,
    ''' as they replace text. "-" passes fNbr and is not limited here.
    ''' </summary>
    Public Sub ProcNbrSTB(ByRef TB As TextBox, ByRef KA As Short, ByRef dp As Short, ByRef ndp As Short)
        KA = fNbr(KA)
        Dim DPos As Integer = InStr(TB.Text, ".")
        If KA > 0 Then
            If KA = 46 Then
                If DPos > 0 Then
                    KA = 0
                    Exit Sub
                End If
            ElseIf KA > 31 Then
                If IsVal(KA, 48, 49, 50, 51, 52, 53, 54, 55, 56, 57) Then
                    If DPos > 0 Then
                        ' SelectionStart is zero-based and DPos one-based, so SelectionStart >=
                        ' DPos means the caret is after the point; e.g. "12.34" with dp 2 has 5 -
                        ' 3 = 2 decimals and further digits there are refused.
                        If TB.SelectionStart >= DPos Then
                            If (Len(TB.Text) - DPos) >= dp And TB.SelectionLength = 0 Then
                                KA = 0
                                Exit Sub
                            End If
                        Else
                            ' DPos - 1 is the count of whole digits, so DPos > ndp refuses a new
                            ' whole digit once ndp are present, e.g. "123.4" with ndp 3.
                            If DPos > ndp And TB.SelectionLength = 0 Then
                                KA = 0
                                Exit Sub
                            End If
                        End If
                    Else
                        If Len(TB.Text) >= ndp And TB.SelectionLength = 0 Then
                            KA = 0
                            Exit Sub
                        End If
                    End If
                End If
            End If
        End If
    End Sub
    Public Sub ValNbrSTB(ByRef TB As TextBox, dp As Integer, Optional StripDec As Boolean = False)
        ' Commas are removed before formatting; e.g. "1,234.567" becomes "1235" when dp is 0 and
        ' "1234.57" when dp is 2, while StripDec gives "1234.00". Empty or non-numeric text is
        ' cleared.
        If TB.Text <> vbNullString AndAlso IsNumeric(TB.Text) Then
            TB.Text = Replace(TB.Text, ",", "")
            If dp <= 0 Then
                TB.Text = Format(CLng(TB.Text), "0")
            Else
                If StripDec Then
                    TB.Text = Format(Math.Truncate(CDecS(TB.Text)), "0") + "." + New String("0", dp)
                Else
                    TB.Text = Format(Val(TB.Text), "0." + New String("0", dp))
                End If
            End If
        Else
            TB.Text = ""
        End If
    End Sub
    Public Sub ProcNbrSTB(ByRef TB As TextBox, ByRef KA As Short)
        KA = fNbr(KA)
    End Sub
    Public Sub ValStringSTB(ch As Char)
        If Asc(ch) > 32 AndAlso ch = " " Then ch = Chr(0)

    End Sub
    ''' <summary>
    ''' True at the first argument whose Val equals v; an empty argument list gives False.
    ''' </summary>
    Public Function IsVal(ByRef v As Integer, ByVal ParamArray P() As Object) As Boolean
        IsVal = False

        For i As Integer = LBound(P) To UBound(P)
            If v = Val(P(i)) Then
                IsVal = True
                Exit For
            End If
        Next

    End Function
    ''' <summary>
    ''' Selects the first item whose GetItemData value equals id; when none matches, the current
    ''' selection is left as it was.
    ''' </summary>
    Public Sub SetComboOnID(cbo As ComboBox, id As Long)
        For i As Integer = 0 To cbo.Items.Count - 1
            If GetItemData(cbo, i) = id Then
                cbo.SelectedIndex = i
                Exit For
            End If
        Next
    End Sub
    Public Sub SetLstOnID(cbo As ListBox, id As Long)
        For i As Integer = 0 To cbo.Items.Count - 1
            If GetItemData(cbo, i) = id Then
                cbo.SelectedIndex = i
                Exit For
            End If
        Next
    End Sub
    Public Sub SetLstOnID(cbo As ComboBox, id As Long)
        For i As Integer = 0 To cbo.Items.Count - 1
            If GetItemData(cbo, i) = id Then
                cbo.SelectedIndex = i
                Exit For
            End If
        Next
    End Sub
    ''' <summary>
    ''' The chosen Boolean is returned converted to String, so the result is "True" or "False"; as
    ''' with any call, both arguments are evaluated.
    ''' </summary>
    Public Function IIf(ByVal B As Boolean, ByVal S1 As Boolean, ByVal S2 As Boolean) As String
        If B = True Then
            IIf = S1
        Else
            IIf = S2
        End If
    End Function
    Public Function IIf(ByVal B As Boolean, ByVal S1 As String, ByVal S2 As String) As String
        If B = True Then
            IIf = S1
        Else
            IIf = S2
        End If
    End Function
    Public Function IIf(ByVal B As Boolean, ByVal S1 As Integer, ByVal S2 As Integer) As Integer
        If B = True Then
            IIf = S1
        Else
            IIf = S2
        End If
    End Function
    ''' <summary>
    ''' Pads S on the right to length L using the character given in C, or a space when C is empty,
    ''' e.g. "AB", 5, "*" gives "AB***". An empty S or one already L long or more is returned
    ''' unchanged.
    ''' </summary>
    Function PadString(ByRef S As String, ByRef L As Integer, Optional ByRef C As String = " ") As String
        PadString = S
        If S <> "" And L > Len(S) Then
            PadString = S & New String(IIf(C <> "", C, " "), L - Len(S))
        End If
    End Function
    ''' <summary>
    ''' Same rule as GetTaxYrStartDate applied to today's date.
    ''' </summary>
    Public Function GetCurrentTaxYearStartDate() As Date
        Dim D As Date = DateAndTime.Now.Date
        Dim dt As New Date(D.Year, 4, 6)
        If D < dt Then dt = dt.AddYears(-1)  'set start to previous tax year
        Return dt
    End Function
    Public Function IsTrue(ByVal V As Boolean) As Boolean
        Return V
    End Function
    ''' <summary>
    ''' The entries of A whose flag in RI is True, in order, so that a file's IR mark, class,
    ''' dates, office and statistics stay with the file when only flagged files are submitted.
    ''' </summary>
    Public Function PickFlagged(Of T)(ByVal A() As T, ByVal RI() As Boolean) As T()
        ' RI sets the loop range, so A must have at least as many entries as RI; a Nothing A stays
        ' Nothing, letting unused per-file arrays pass through.
        If A Is Nothing Then Return Nothing
        Dim L As New List(Of T)
        For I As Integer = 0 To UBound(RI)
            If RI(I) Then L.Add(A(I))
        Next I
        Return L.ToArray
    End Function
    ''' <summary>
    ''' Keeps in each per-file array the entries of the files flagged in Flags only, so that the
    ''' files submitted keep their own IR mark, class, dates, office and statistics.
    ''' </summary>
    Public Sub KeepFlagged(ByVal Flags() As Boolean, ByRef GenClass() As String, ByRef GenIRMark() As String, ByRef GenMinDt() As String, ByRef GenMaxDt() As String,
                           ByRef GenOffNo() As String, ByRef GenOffRef() As String, ByRef Stats() As VELROLIXSubmitter.SubmitterStats)
        ' Each array is replaced by a shorter copy in file order, so the same Flags must be
        ' applied to all of them at once to keep index i pointing at the same file across arrays.
        GenClass = PickFlagged(GenClass, Flags)
        GenIRMark = PickFlagged(GenIRMark, Flags)
        GenMinDt = PickFlagged(GenMinDt, Flags)
        GenMaxDt = PickFlagged(GenMaxDt, Flags)
        GenOffNo = PickFlagged(GenOffNo, Flags)
        GenOffRef = PickFlagged(GenOffRef, Flags)
        Stats = PickFlagged(Stats, Flags)
    End Sub
    ''' <summary>
    ''' True as soon as one file exceeds a positive MaxFileSize; any exception, such as a missing
    ''' file, makes the result False.
    ''' </summary>
    Public Function IsFileToLarge(ByVal Path As String, ByVal F() As String) As Boolean
        Dim RV As Boolean = False
        Try
            Dim Fld As String = Path & IIf(Right(Path, 1) = "\", "", "\")
            For i As Integer = 0 To UBound(F)
                Dim FP As String = Fld & F(i)
                If My.Computer.FileSystem.GetFileInfo(FP).Length > Properties.MaxFileSize And Properties.MaxFileSize > 0 Then
                    RV = True
                    Exit For
                End If
            Next
        Catch ex As Exception
            RV = False
        End Try
        Return RV
    End Function
    ''' <summary>
    ''' Returns Fldr\FN.ext if that file is free. Otherwise it scans the existing FN-*.ext files and
    ''' returns the next number after the highest found, padded to three digits. E.g. with
    ''' "pay.xml", "pay-001.xml" and "pay-004.xml" present it returns "pay-005.xml".
    ''' </summary>
    Public Function NextFileName(Fldr As String, fExt As String, FN As String) As String
        Dim FldrT As String = Fldr
        Dim fExtT As String = fExt
        If Not FldrT.EndsWith("\") Then FldrT += "\"
        If Not fExtT.StartsWith(".") Then fExtT = "." & fExtT
        If Dir(FldrT & FN & fExtT) = "" Then
            Return FldrT & FN & fExtT
        Else
            Dim curFN As String = Dir(FldrT & FN & "-*" & fExtT)
            Dim i As Integer = 0
            While curFN <> ""
                Dim l As Integer = InStrRev(curFN, "-")
                Dim ns As String = Mid(curFN, l + 1)
                ' The number is taken after the last "-" with the last four characters dropped,
                ' which matches a dot plus a three-letter extension; text that Val cannot read
                ' counts as 0.
                ns = Left(ns, Len(ns) - 4)
                If Val(ns) > i Then i = Val(ns)
                curFN = Dir()
            End While
            Return FldrT & FN & "-" & Format(i + 1, "000") & fExtT
        End If
    End Function
    Public Function GetFileEncoding(ByVal srcFile As String) As System.Text.Encoding
        ' *** Detect byte order mark if any - otherwise assume default
        Dim Enc As System.Text.Encoding = System.Text.Encoding.Default
        ' Only the first few bytes are read and the stream is closed before the checks; a file
        ' without a recognised marker keeps Encoding.Default.
        Dim file As System.IO.FileStream = New System.IO.FileStream(srcFile, System.IO.FileMode.Open, System.IO.FileAccess.Read)
        Dim bom(5) As Byte
        file.Read(bom, 0, 5)
        file.Close()
        '0xEF,0xBB,0xBF UTF-8
        '0xFE,0xFF UTF-16
        '0x00,0x00,0xFE,0xFF UTF-32
        '0x2B,0x2F,0x76 UTF-7
        If ((bom(0) = &HEF) And (bom(1) = &HBB) And (bom(2) = &HBF)) Then
            Enc = System.Text.Encoding.UTF8
        ElseIf ((bom(0) = &HFE) And (bom(1) = &HFF)) Then
            Enc = System.Text.Encoding.BigEndianUnicode
        ElseIf ((bom(0) = &H0) And (bom(1) = &H0) And (bom(2) = &HFE) And (bom(3) = &HFF)) Then
            ' The four-byte check follows the two-byte one and creates a big-endian UTF-32
            ' encoding that emits a byte order mark.
            Enc = New System.Text.UTF32Encoding(True, True)
        ElseIf ((bom(0) = &H2B) And (bom(1) = &H2F) And (bom(2) = &H76)) Then
            Enc = System.Text.Encoding.UTF7
        End If
        Return Enc
    End Function
End Module
