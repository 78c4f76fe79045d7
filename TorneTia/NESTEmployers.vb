' Maintains NEST employer records in a Windows Forms window: a sortable list view filtered by two
' search boxes, and an edit panel bound to one NestEmployer object, EmpObj. Any move away from the
' current record (row click, Add New, search, close) first goes through ChkTouched, which
' auto-saves through SavePRRec before LoadData reads the next record from DataCon into EmpObj and
' the text boxes. User ID and password are stored encrypted in the record but shown in plain text
' in the text boxes, and the EncNESTUserID and EncNESTPassword properties convert between the two.
' Repopulating the list can select rows and run the row-click logic, so the m_IsSaving and
' AllowLoading flags stop that path from saving or loading again in the middle of a save or
' delete. DataCon must be assigned before PrepForm, which loads a blank record and fills the list.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports VELROLIXAdvancedSettings
Imports VELROLIXDataClasses
Imports ValneRia
Imports AlveNia
Imports AlveNia.DateFuncs
Imports AlveNia.Data
Imports AlveNia.DataConnection
Imports AlveNia.Errhandling
Imports AlveNia.misc
Imports AlveNia.miscData

Public Class NESTEmployers

    ''' <summary>
    ''' Created on the first Import click and reused after that.
    ''' </summary>
    Public NestRefs As ValneRia.RefsCol
    ''' <summary>
    ''' While False, lvEmps_ItemClick ignores clicks, so selection changes made in code do not load
    ''' a record.
    ''' </summary>
    Private AllowLoading As Boolean = True

    ''' <summary>
    ''' The same key is passed to Encryptor in both directions, so stored credentials can only be
    ''' read back with this key.
    ''' </summary>
    Const NestPWD As String = "ENCRYPTION_KEY_PLACEHOLDER"
    Public AppSettingsPath As String
    Public UserSettingsFile As String
    Public AdvSettings As AdvSettings
    Public nestFolder As String
    Public xmlPath As String

    ''' <summary>
    ''' RetCurSetupBtn_Click invokes this with the form, the uppercased employer reference, the
    ''' plain user ID and password, and the organisation name; the host must assign GetSubmitDetails
    ''' before that button is used.
    ''' </summary>
    Public Delegate Sub dlgGetSubmitDetails(ByVal frm As Form, ByVal ER As String, ByVal NESTUserID As String, ByVal NESTPassword As String, ByVal EmpName As String)
    Public GetSubmitDetails As dlgGetSubmitDetails
    Public DataCon As DataConnection
    ''' <summary>
    ''' The record being edited; LoadData replaces it and SavePRRec writes the form into it; a
    ''' NESTEmployerID of zero or less means it has not been saved yet.
    ''' </summary>
    Dim EmpObj As New NestEmployer
    Dim lvwColumnSorter As ListViewColumnSorter
    ''' <summary>
    ''' True only for the length of SaveBtn_Click; ChkTouched checks it to block a nested auto-save.
    ''' </summary>
    Dim m_IsSaving As Boolean = False

    Public Last_EmpID As Integer


    ''' <summary>
    ''' Wraps one character so an instance method can act as the Predicate that Array.Exists needs
    ''' in InCharArr.
    ''' </summary>
    Private Class CharMatcher
        Public C As Char
        Public Sub New(fC As Char)
            C = fC
        End Sub
        Function Comp(F As Char) As Boolean
            Return F = C
        End Function
    End Class

    ''' <summary>
    ''' Linear scan for the row whose Tag equals ID, returning Nothing when there is no such row;
    ''' with Option Strict Off the Object Tag is compared late-bound, so EmpLstItm("12") finds the
    ''' row tagged "12".
    ''' </summary>
    Default Public ReadOnly Property [EmpLstItm](ByVal ID As String) As ListViewItem
        Get
            'Gotta lookup assoc ID
            Dim L As ListViewItem
            Dim I As Integer
            L = Nothing
            For I = 0 To lvEmps.Items.Count - 1
                If lvEmps.Items.Item(I).Tag = ID Then
                    L = lvEmps.Items.Item(I)
                    Exit For
                End If
            Next
            Return L
        End Get
    End Property

    ''' <summary>
    ''' Get encrypts the plain text box value and Set decrypts into the text box; an empty value
    ''' passes through unchanged in both directions and never reaches Encryptor.
    ''' </summary>
    Public Property EncNESTPassword As String
        Get

            Dim V As String = NESTPassword.Text
            If V <> "" Then V = New Encryptor().EncryptString(V, NestPWD)
            Return V

        End Get
        Set(ByVal Value As String)
            Dim V As String = Value
            If V <> "" Then V = New Encryptor().DecryptString(V, NestPWD)
            NESTPassword.Text = V
        End Set
    End Property
    ''' <summary>
    ''' Same encrypt-on-read, decrypt-on-write pattern as EncNESTPassword, applied to the user ID
    ''' box.
    ''' </summary>
    Public Property EncNESTUserID As String
        Get

            Dim V As String = NESTUserID.Text
            If V <> "" Then V = New Encryptor().EncryptString(V, NestPWD)
            Return V

        End Get
        Set(ByVal Value As String)
            Dim V As String = Value
            If V <> "" Then V = New Encryptor().DecryptString(V, NestPWD)
            NESTUserID.Text = V
        End Set
    End Property

    Private Sub NESTEmployers_Load(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles MyBase.Load
        Try

            ' The sorter is kept in a field because PopLVR detaches it while filling the list and
            ' attaches it again afterwards.
            lvwColumnSorter = New ListViewColumnSorter


            ' Attach the sorter object to the ListView.
            Me.lvEmps.ListViewItemSorter = lvwColumnSorter

            ' First click sorts the selected column in ascending order.
            lvwColumnSorter.SortColumn = 0
            lvwColumnSorter.Order = SortOrder.Ascending

            ' Perform the initial sort on column 0, the default sort order (Ascending).
            Me.lvEmps.Sort()


        Catch ex As Exception
            DispErr(ex)
        End Try
    End Sub

    Private Sub AddNewBtn_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles AddNewBtn.Click
        AddNew()
    End Sub

    Private Sub CloseBtn_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles CloseBtn.Click
        Me.Close()
    End Sub

    Private Sub SaveBtn_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles SaveBtn.Click
        On Error GoTo L0
        ' Drops a second click that arrives while a save is running; the error path clears the
        ' flag too, so one failed save does not block later saves.
        If m_IsSaving Then Exit Sub
        m_IsSaving = True
        Save()
        m_IsSaving = False
        Exit Sub
L0:
        m_IsSaving = False
        DispErr()
    End Sub

    ''' <summary>
    ''' Acts only when the clicked row differs from the loaded record; clicking the row already
    ''' loaded does nothing.
    ''' </summary>
    Private Sub lvEmps_ItemClick(ByVal Item As ListViewItem)
        If ClngS(Item.Tag) <> EmpObj.NESTEmployerID And AllowLoading Then
            If ChkTouched() Then


                ' Reached only after ChkTouched has saved (or found nothing to save); Val turns
                ' the string Tag into the numeric ID.
                LoadData(Val(Item.Tag))
                Last_EmpID = EmpObj.NESTEmployerID
            ElseIf EmpObj.NESTEmployerID > 0 Then
                AllowLoading = False
                setLVByData(lvEmps, EmpObj.NESTEmployerID)
                AllowLoading = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Converts to Long and returns 0 on any conversion failure, so a Tag such as "abc" compares as
    ''' ID 0 instead of throwing.
    ''' </summary>
    Private Function ClngS(S As Object) As Long
        Try
            ClngS = CLng(S)
        Catch e As Exception
            ClngS = 0
        End Try
    End Function
    Private Sub lvEmps_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lvEmps.Click
        If lvEmps.SelectedItems.Count > 0 Then lvEmps_ItemClick(lvEmps.SelectedItems(0))
    End Sub

    Private Sub lvEmps_ColumnClick(ByVal sender As Object, ByVal e As ColumnClickEventArgs) Handles lvEmps.ColumnClick
        ' Determine if clicked column is already the column that is being sorted.
        If (e.Column = lvwColumnSorter.SortColumn) Then
            ' Reverse the current sort direction for this column.
            If (lvwColumnSorter.Order = SortOrder.Ascending) Then
                lvwColumnSorter.Order = SortOrder.Descending
            Else
                lvwColumnSorter.Order = SortOrder.Ascending
            End If
        Else
            ' Set the column number that is to be sorted; default to ascending.
            lvwColumnSorter.SortColumn = e.Column
            lvwColumnSorter.Order = SortOrder.Ascending
        End If

        ' Perform the sort with these new sort options.
        Me.lvEmps.Sort()
    End Sub

    Private Sub NESTEmployers_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles MyBase.FormClosing

        ' A blank new form closes without saving; otherwise AutoSave runs, and the close is
        ' cancelled when it refuses (an empty organisation name).
        If Not IsBlank Then
            If Not AutoSave() Then e.Cancel = True

        End If

    End Sub

    Private Function InCharArr(A() As Char, C As Char) As Boolean

        Dim CM As New CharMatcher(C)

        ' True when any element of A equals C; an empty array gives False.
        Return Array.Exists(A, AddressOf CM.Comp)

    End Function

    Private Sub OrganizationName_KeyPress(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles OrganizationName.KeyPress
        'Quick hack to avoid problems with some names
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
        ' A backslash becomes character 0 and is marked handled, so it never reaches the text box;
        ' other keys pass through unchanged.
        If eventArgs.KeyChar = "\" Then
            KeyAscii = 0
        End If
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub

    Private Sub PAYEOffNo_KeyPress(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles PAYEOffNo.KeyPress
        'Quick hack to avoid problems with some names
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
        If eventArgs.KeyChar = "\" Then
            KeyAscii = 0
        End If
        ' After the backslash check the key goes through fNbrI, and a result of 0 suppresses the
        ' keystroke in the same way.
        KeyAscii = fNbrI(KeyAscii)
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub

    Private Sub find_KeyDown(sender As Object, e As KeyEventArgs) Handles findOrgName.KeyDown, findEmpRef.KeyDown
        ' Enter in either search box refreshes the list, auto-saving the current record first.
        If e.KeyData = Keys.Enter Then
            PopLVR(True)
        End If

    End Sub

    Private Sub HMRCOfficeRef_KeyPress(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles PAYEOffRef.KeyPress, findEmpRef.KeyPress
        ' Uppercases keys typed into the office reference and the reference search box, and drops
        ' backslashes.
        eventArgs.KeyChar = UCase(eventArgs.KeyChar)
        If eventArgs.KeyChar = "\" Then
            eventArgs.KeyChar = ""
            eventArgs.Handled = True
        End If
    End Sub

    Private Sub NESTEmployerReferenceNumber_KeyPress(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles NESTEmployerReferenceNumber.KeyPress
        ' Uppercasing here lets typed references match the case-sensitive EMP pattern that Like
        ' checks in ProvideValid and Validate_Renamed.
        eventArgs.KeyChar = UCase(eventArgs.KeyChar)
        If eventArgs.KeyChar = "\" Then
            eventArgs.KeyChar = ""
            eventArgs.Handled = True
        End If


    End Sub

    Private Sub NESTUserID_KeyPress(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles NESTUserID.KeyPress
        'Quick hack to avoid problems with some names
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
        If eventArgs.KeyChar = "\" Then
            KeyAscii = 0
        End If
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If


    End Sub

    Private Sub NESTPassword_KeyPress(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles NESTPassword.KeyPress
        'Quick hack to avoid problems with some names
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
        If eventArgs.KeyChar = "\" Then
            KeyAscii = 0
        End If
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If


    End Sub


    ''' <summary>
    ''' Refuses to run without an organisation name. After the write, PopLVR(False) refreshes the
    ''' list without another auto-save, and it can itself load the only row or a blank record.
    ''' </summary>
    Private Function Save(Optional ByRef NoCls As Boolean = False) As Boolean
        If Trim(OrganizationName.Text) = "" Then
            MsgBox("Please enter a valid Organisation Name.",
                   MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "   Missing Value")
            Exit Function
        End If

        Dim Upd As Boolean
        Upd = SavePRRec()
        If Not PopLVR(False) Then Exit Function

        ' Read after the list refresh, so it holds whatever record the refresh left loaded.
        Last_EmpID = EmpObj.NESTEmployerID
        ' Upd is True when validation reported errors or nothing needed writing, and then the
        ' record is reloaded for more editing; after a save of valid data the form moves to a
        ' blank new record unless the list has exactly one row.
        If Upd Then
            LoadData(Last_EmpID)
        ElseIf lvEmps.Items.Count <> 1 Then
            AddNew()
        End If

        Return True

    End Function

    ''' <summary>
    ''' Copies the form into EmpObj, with credentials encrypted, and writes it through DataCon. The
    ''' return is True when nothing was written or ProvideValid listed errors, and False after
    ''' writing valid data. Validation only warns: the write happens whatever ProvideValid finds.
    ''' </summary>
    Private Function SavePRRec() As Boolean

        SavePRRec = True
        EmpObj.NESTEmployerReferenceNumber = Trim(NESTEmployerReferenceNumber.Text)
        EmpObj.OrganizationName = Trim(OrganizationName.Text)
        EmpObj.NESTUserID = EncNESTUserID
        EmpObj.NESTPassword = EncNESTPassword
        EmpObj.PAYEOffNo = Trim(PAYEOffNo.Text)
        EmpObj.PAYEOffRef = Trim(PAYEOffRef.Text)

        If EmpObj.IsBlank Then
            SavePRRec = Not ProvideValid()

            ' A blank record is written with a single-space office reference; the field is then
            ' cleared again and LoadData trims it back to empty on reload.
            EmpObj.PAYEOffRef = " "
            DataCon.SaveNestEmployer(EmpObj)
            EmpObj.PAYEOffRef = ""
            EmpObj.SetOrigs()

        ElseIf EmpObj.IsTouched OrElse EmpObj.NESTEmployerID <= 0 Then
            SavePRRec = Not ProvideValid()
            DataCon.SaveNestEmployer(EmpObj)
        End If

    End Function


    ''' <summary>
    ''' Returns False only when the organisation name is empty; otherwise it writes through
    ''' SavePRRec and returns True whatever validation found.
    ''' </summary>
    Private Function AutoSave(Optional ByRef NoCls As Boolean = False) As Boolean

        AutoSave = False
        If Trim(OrganizationName.Text) = "" Then
            MsgBox("Please enter a valid Organisation Name.",
                   MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "   Missing Value")
            Exit Function
        End If


        SavePRRec()

        AutoSave = True

    End Function

    ''' <summary>
    ''' InitNew passes 0 here to start a new entry. The office reference is trimmed before SetOrigs,
    ''' and credentials go through the Enc property setters, which decrypt them into the text boxes.
    ''' </summary>
    Public Sub LoadData(ByRef id As Long)


        EmpObj = DataCon.GetNestEmployer(id)
        EmpObj.PAYEOffRef = Trim(EmpObj.PAYEOffRef)
        EmpObj.SetOrigs()

        NESTEmployerReferenceNumber.Text = EmpObj.NESTEmployerReferenceNumber
        OrganizationName.Text = EmpObj.OrganizationName
        EncNESTUserID = EmpObj.NESTUserID
        EncNESTPassword = EmpObj.NESTPassword
        PAYEOffNo.Text = EmpObj.PAYEOffNo
        PAYEOffRef.Text = EmpObj.PAYEOffRef

    End Sub

    ''' <summary>
    ''' Returns True when the caller may move on: during a save, for a blank form, or after a
    ''' successful auto-save, which also updates the list row for the saved record.
    ''' </summary>
    Private Function ChkTouched() As Boolean

        ' While Save runs, PopLVR can reselect a row and call lvEmps_ItemClick. Returning True
        ' here stops that from starting a second AutoSave inside the first.
        If m_IsSaving Then Return True

        ' A blank form has nothing to save, so moving away loses nothing.
        If IsBlank Then Return True

        If AutoSave() Then
            ChkTouched = True

            ' A saved record gets its two list columns refreshed in place; otherwise a new row is
            ' added, tagged with EmpObj's current ID.
            If EmpObj.NESTEmployerID > 0 Then
                Dim li As ListViewItem = GetLVIByData(lvEmps, EmpObj.NESTEmployerID)
                If li IsNot Nothing Then
                    With li
                        .Tag = CStr(EmpObj.NESTEmployerID)
                        .SubItems(0).Text = EmpObj.OrganizationName
                        .SubItems(1).Text = EmpObj.NESTEmployerReferenceNumber
                    End With
                End If
            Else
                With lvEmps.Items.Add(EmpObj.OrganizationName)
                    .Tag = CStr(EmpObj.NESTEmployerID)
                    .Text = EmpObj.OrganizationName

                    .SubItems.Add(EmpObj.NESTEmployerReferenceNumber)

                End With
            End If
        Else
            ChkTouched = False ' Transaction cancelled by user or autosave failed
        End If

    End Function


    ''' <summary>
    ''' A record with a positive ID is never blank; otherwise the form is blank only when all six
    ''' boxes are empty, and whitespace counts as content, so a lone space in PAYEOffNo makes
    ''' TestTot 1 and IsBlank False.
    ''' </summary>
    Private ReadOnly Property IsBlank As Boolean
        Get
            Dim TestTot As Integer = 0
            IsBlank = True

            If EmpObj.NESTEmployerID > 0 Then
                IsBlank = False
                Exit Property
            End If

            If NESTEmployerReferenceNumber.Text <> "" Then TestTot += 1
            If OrganizationName.Text <> "" Then TestTot += 1
            If NESTUserID.Text <> "" Then TestTot += 1
            If NESTPassword.Text <> "" Then TestTot += 1

            If PAYEOffNo.Text <> "" Then TestTot += 1
            If PAYEOffRef.Text <> "" Then TestTot += 1

            If TestTot > 0 Then
                IsBlank = False

                Exit Property
            End If
        End Get
    End Property

    ''' <summary>
    ''' Clears the form for a new entry only if the current record was auto-saved or needed no
    ''' saving.
    ''' </summary>
    Private Sub AddNew()

        If ChkTouched() Then
            ShowEmployer()
        End If

    End Sub

    ''' <summary>
    ''' ID goes through an Integer copy for setLVByData, so an ID outside Integer range throws
    ''' OverflowException. The later row click does nothing when the selected row's Tag equals the
    ''' ID just loaded.
    ''' </summary>
    Public Sub ShowEmployer(ByVal ID As Long)
        Dim I As Integer = ID
        setLVByData(lvEmps, I)
        ID = I
        LoadData(ID)
        If lvEmps.SelectedItems.Count > 0 Then
            lvEmps_ItemClick(lvEmps.SelectedItems(0))
        End If
    End Sub


    Public Sub ShowEmployer()
        ' ClearForm resets the controls before InitNew loads the new blank record into EmpObj.
        ClearForm(Me)
        InitNew()
    End Sub


    Public Sub ShowEmployerV2()

        ' With rows present, the first one goes through the row-click path, which auto-saves
        ' before loading it.
        If lvEmps.Items.Count > 0 Then
            lvEmps.Items(0).Selected = True
            lvEmps_ItemClick(lvEmps.Items(0))
        Else
            ClearForm(Me)
            InitNew()
        End If


    End Sub

    ''' <summary>
    ''' Runs at the end of every PopLVR: a single match is loaded through the row-click path;
    ''' otherwise a blank record is loaded without clearing the search boxes.
    ''' </summary>
    Private Sub ShowEmployerIfOneRec()

        If lvEmps.Items.Count = 1 Then
            lvEmps.Items(0).Selected = True
            lvEmps_ItemClick(lvEmps.Items(0))
        Else
            InitNew()
        End If


    End Sub


    ''' <summary>
    ''' Returns False only when incSave is True and ChkTouched refuses to move on. The sorter is
    ''' removed while DataCon fills the list so rows are not sorted on every insertion; one Sort
    ''' follows instead.
    ''' </summary>
    Private Function PopLVR(ByVal incSave As Boolean) As Boolean
        PopLVR = False

        If incSave Then
            If Not ChkTouched() Then Exit Function
        End If

        lvEmps.ListViewItemSorter = Nothing

        DataCon.PopulateNestLV(lvEmps, findOrgName.Text, findEmpRef.Text)

        lvEmps.ListViewItemSorter = lvwColumnSorter

        Me.lvEmps.Sort()

        PopLVR = True

        ShowEmployerIfOneRec()
    End Function

    ''' <summary>
    ''' Stops at the first failing field and focuses it. Like needs exactly three digits for the
    ''' office number ("123" passes, "12" and "1234" fail) and EMP followed by nine digits for the
    ''' reference, for example "EMP123456789".
    ''' </summary>
    Private Function Validate_Renamed() As Boolean

        Validate_Renamed = False

        If Not ValidateTB(PAYEOffNo, "[0-9][0-9][0-9]") Then
            MsgBox("Please enter a valid PAYE office number", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "   Invalid Value")
            PAYEOffNo.Focus()
            Exit Function

        ElseIf PAYEOffRef.Text = "" Then
            MsgBox("Please enter an PAYE office reference", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "   Missing Value")
            PAYEOffRef.Focus()
            Exit Function

        ElseIf Not ValidateTB(NESTEmployerReferenceNumber, "EMP[0-9][0-9][0-9][0-9][0-9][0-9][0-9][0-9][0-9]") Then
            MsgBox("Please enter a NEST employer reference number.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "   Invalid Value")
            NESTEmployerReferenceNumber.Focus()
            Exit Function

        ElseIf NESTUserID.Text = "" Then
            MsgBox("Please enter a valid NEST user ID", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "   Missing Value")
            NESTUserID.Focus()
            Exit Function

        ElseIf NESTPassword.Text = "" Then
            MsgBox("Please enter a valid NEST password", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "   Missing Value")
            NESTPassword.Focus()
            Exit Function

        End If

        Validate_Renamed = True

    End Function

    ''' <summary>
    ''' Unlike Validate_Renamed, collects every problem into one message. The office number is
    ''' checked only when it is non-empty, and the office reference is never pattern-checked.
    ''' </summary>
    Private Function ProvideValid() As Boolean

        Dim ErrS As String = ""

        If Trim(OrganizationName.Text) = "" Then AddToStr2(ErrS, "Missing Organisation Name.")
        If Trim(PAYEOffNo.Text) <> "" Or Trim(PAYEOffRef.Text) <> "" Then
            Dim ShwPAYEOffNoErr As Boolean = PAYEOffNo.Text <> ""
            If ShwPAYEOffNoErr And Not ValidateTB(PAYEOffNo, "[0-9][0-9][0-9]") Then AddToStr2(ErrS, "Invalid PAYE Office Number.")
        End If

        If Not ValidateTB(NESTEmployerReferenceNumber, "EMP[0-9][0-9][0-9][0-9][0-9][0-9][0-9][0-9][0-9]") Then
            AddToStr2(ErrS, "Invalid NEST employer reference number.")
        End If


        If Trim(NESTUserID.Text) = "" Then AddToStr2(ErrS, "Missing NEST user ID.")
        If Trim(NESTPassword.Text) = "" Then AddToStr2(ErrS, "Missing NEST Password.")

        ' Returns False after showing the combined list, True when nothing was collected.
        If ErrS <> "" Then MsgBox("Before any submissions are allowed to be made the following error(s) must be corrected:" & vbNewLine & vbNewLine & ErrS, MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "   Invalid Values") : Return False Else Return True

    End Function
    ''' <summary>
    ''' Appends R to M with ", " between them; an empty R leaves M trimmed but otherwise unchanged.
    ''' </summary>
    Private Sub AddToStr(ByRef M As String, ByVal R As String)
        Dim S As String = Trim(R)
        M = Trim(M)

        If M <> "" Then
            If S <> "" Then M = M & ", " & S
        Else
            M = S
        End If

    End Sub

    ''' <summary>
    ''' Same as AddToStr but one item per line: "" then "A" gives "A", and adding "B" gives "A" and
    ''' "B" on separate lines.
    ''' </summary>
    Private Sub AddToStr2(ByRef M As String, ByVal R As String)
        Dim S As String = Trim(R)
        M = Trim(M)

        If M <> "" Then
            If S <> "" Then M = M & vbNewLine & S
        Else
            M = S
        End If

    End Sub

    ''' <summary>
    ''' True at the first pattern that the trimmed text matches with Like; with no patterns the
    ''' result is False.
    ''' </summary>
    Private Function ValidateTB(ByRef TB As TextBox, ByVal ParamArray p() As Object) As Boolean
        ValidateTB = False

        For I As Integer = 0 To UBound(p)

            If Trim(TB.Text) Like p(I) Then ValidateTB = True : Exit Function
        Next

    End Function
    Private Sub InitNew()
        LoadData(0)

    End Sub

    ''' <summary>
    ''' Entry point after DataCon is assigned: a blank record first, then the list with no
    ''' auto-save, and ShowEmployerIfOneRec may then load the only row.
    ''' </summary>
    Public Sub PrepForm()
        InitNew()
        PopLVR(False)
    End Sub
    Private Sub DeleteBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles DeleteBtn.Click
        Dim lvSelIdx As Integer
        Dim DoReload As Boolean = False
        ' The ID is kept as a string so the deleted row can be found by its Tag before the list is
        ' rebuilt.
        Dim ERef As String = EmpObj.NESTEmployerID
        ' An unsaved record skips the confirmation and the delete but still reloads the list.
        If Val(EmpObj.NESTEmployerID) < 1 Then
            DoReload = True
        Else
            If Delete() Then
                DoReload = True
            End If
        End If
        Dim LI As ListViewItem

        If DoReload Then
            ' PopLVR calls ShowEmployerIfOneRec, which reaches lvEmps_ItemClick. With loading
            ' off, only the row chosen below is loaded, and DoEvents drains pending events before
            ' loading is turned back on.
            AllowLoading = False

            LI = EmpLstItm(ERef)

            If LI Is Nothing Then 'ie User got list item, & another user deleted the record
                InitNew()
            Else
                ' The row that moves into the deleted row's position gets selected, clamped to the
                ' end: deleting index 4 of 5 rows leaves 4 rows, so index 3 is chosen.
                lvSelIdx = LI.Index
                If PopLVR(False) Then
                    lvEmps.Sort()
                    If lvEmps.Items.Count > 0 Then
                        If lvSelIdx >= lvEmps.Items.Count Then lvSelIdx = lvEmps.Items.Count - 1
                        lvEmps.Items(lvSelIdx).Selected = True

                        With lvEmps.Items(lvSelIdx)
                            LoadData(.Tag)
                        End With

                    Else
                        InitNew()
                    End If

                End If
            End If
            Application.DoEvents()
            AllowLoading = True
        End If


    End Sub
    ''' <summary>
    ''' Asks first, with No as the default button; returns True only when DeleteNestEmployer
    ''' completes without an exception, and an exception's message is shown to the user.
    ''' </summary>
    Private Function Delete() As Boolean
        Dim M As String
        M = ""

        Delete = False
        If MsgBox("Are you sure that you want to delete this employer?", MsgBoxStyle.YesNo + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2, "   Delete Payroll") <> MsgBoxResult.Yes Then Exit Function


        Try
            DataCon.DeleteNestEmployer(EmpObj)

            If M <> "" Then
                MsgBox(M, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "   Delete NEST Employer")
                Delete = False
            Else
                Delete = True
            End If

        Catch ex As Exception
            MsgBox(ex.Message)
            Delete = False
        End Try


    End Function

    Private Sub Search_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles findOrgName.KeyPress, findEmpRef.KeyPress
        ' Carriage return in a search box refreshes the list with auto-save, like the Find button.
        If e.KeyChar = ControlChars.Cr Then
            PopLVR(True)
        End If
    End Sub
    Private Sub Search_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles findOrgName.KeyUp, findEmpRef.KeyUp
    End Sub
    Private Sub Find_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Find.Click
        PopLVR(True)
    End Sub

    Private Sub RetCurSetupBtn_Click(sender As Object, e As EventArgs) Handles RetCurSetupBtn.Click

        ' Checks the uppercased reference against EMP plus exactly nine digits before calling out;
        ' credentials must be non-empty, and they are passed in plain text.
        Dim ER As String = UCase(NESTEmployerReferenceNumber.Text)

        If Not System.Text.RegularExpressions.Regex.IsMatch(ER, "^EMP[0-9]{9}$") Then
            MsgBox("Please enter a valid employer reference", vbExclamation + vbOKOnly, "Invalid value")
            Exit Sub
        End If

        If NESTUserID.Text = "" Or NESTPassword.Text = "" Then
            MsgBox("Please enter some valid NEST user credientials", vbExclamation + vbOKOnly, "Invalid Value")
            Exit Sub
        End If

        GetSubmitDetails.Invoke(Me, ER, NESTUserID.Text, NESTPassword.Text, OrganizationName.Text)


    End Sub

    Private Sub findEmpRef_TextChanged(sender As Object, e As EventArgs) Handles findEmpRef.TextChanged

    End Sub

    Private Sub ImportBtn_Click(sender As Object, e As EventArgs) Handles ImportBtn.Click
        ' The collection is built once from the settings fields and DataCon; the list is
        ' refreshed, with auto-save, only when the dialog sets RefreshList.
        If NestRefs Is Nothing Then NestRefs = New ValneRia.RefsCol(AppSettingsPath, UserSettingsFile, AdvSettings, nestFolder, DataCon, xmlPath, "RTISUB")
        Dim PRDM As New PRDataMenu
        PRDM.Refs = NestRefs

        PRDM.RefreshList = False
        PRDM.ShowDialog()
        If PRDM.RefreshList Then PopLVR(True)

    End Sub
End Class
