' Lets the user pick a payroll and the tax-year options for an FPS file, checks them, and hands
' the results to the shared cFPSImport object. InitVars can preload the options and a PAYE
' reference from an imported XML file. Form load then uses that reference to preselect the
' matching payroll. GFileBtn_Click runs the checks in a fixed order and copies the choices onto
' ExtImporter. It sets IsOK and closes only when every check passes, so callers should read IsOK
' and ExtImporter after the form closes.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports VELROLIXBase

Public Class FPSAuto
    ''' <summary>
    ''' The caller must set this before the form is shown, because InitVars, ValidPAYERef and
    ''' GFileBtn_Click all read from it or write to it.
    ''' </summary>
    Public ExtImporter As cFPSImport
    Public ValidateFolder As ValidateFolder
    Public DataCon As AlveNia.DataConnection
    Public ValidSenderDetails As ValidSenderDetails

    Public ReqPwd As Boolean
    Public ReqSndrID As Boolean

    ''' <summary>
    ''' Becomes True only on the successful path of GFileBtn_Click, so closing through Cancel or a
    ''' failed check leaves it False.
    ''' </summary>
    Public IsOK As Boolean = False
    ''' <summary>
    ''' When True, the payroll comes from the file, so the payroll list stays disabled and the
    ''' payroll checks and PayrollID assignment are skipped.
    ''' </summary>
    Public PRFromFile As Boolean = False
    Dim IsXML As Boolean = False
    ''' <summary>
    ''' An empty value means there is no reference to match, which turns off both the preselection
    ''' on load and the check in ValidPAYERef.
    ''' </summary>
    Dim XMLREf As String = ""
    ''' <summary>
    ''' Call this before the form loads, so that FPS_Load can see IsXML and XMLREf and preselect the
    ''' payroll.
    ''' </summary>
    Public Sub InitVars(ByVal F As String)
        SetControl(chkSC, ExtImporter.Imported_BecauseSchemeCeased)
        SetControl(ceasedDate, ExtImporter.Imported_CeasedDate)
        SetControl(chkFFY, ExtImporter.Imported_ForYear)
        IsXML = True
        XMLREf = ExtImporter.GetPAYERefFromFile(F)
        EnabOpts()
    End Sub

    Private Sub CancelBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CancelBtn.Click
        Me.Close()
    End Sub

    Private Sub FPS_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        PopLV()

        If PRFromFile Then
            lstPayroll.Enabled = False
            chkIncCeased.Enabled = False
            FindBtn.Enabled = False
        Else
            lstPayroll.Enabled = True
            chkIncCeased.Enabled = True
            FindBtn.Enabled = True

            If IsXML = True Then
                If XMLREf <> "" Then
                    ' The dictionary is keyed by PAYE reference, and its value is turned into a
                    ' numeric payroll ID with Val.
                    Dim R As Dictionary(Of String, String) = DataCon.PopulatePRList(Nothing)
                    If R.ContainsKey(XMLREf) Then
                        Dim V As String = R.Item(XMLREf)
                        SetLstOnID(lstPayroll, CLng(Val(V)))
                    End If
                End If
            End If
        End If

        EnabOpts()

    End Sub


    ''' <summary>
    ''' Gives True unless the user declines at the prompt. With no XML reference or no selected
    ''' payroll it returns True straight away, without a lookup.
    ''' </summary>
    Private Function ValidPAYERef() As Boolean

        ValidPAYERef = True

        If XMLREf = "" Then Return True
        If lstPayroll.SelectedIndex < 0 Then Return True

        Dim payrollID As Integer = VB6.GetItemData(lstPayroll, lstPayroll.SelectedIndex)
        Dim R As String = ""
        Dim M As String = ""
        ' R and M are filled through ByRef arguments and are joined as "M/R" to form the reference
        ' compared below.
        ExtImporter.LoadPRData(payrollID, "", "", R, M, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "")
        Dim SPAYERef As String = UCase(M & "/" & R)

        If UCase(XMLREf) = SPAYERef Then Return True

        ' The default button is No, so pressing Enter cancels file generation.
        If MsgBox("The PAYE reference of the selected payroll '" & SPAYERef & "' does not match the PAYE reference in the imported XML file '" & UCase(XMLREf) & "'.  Are you sure that you wish to continue?", vbQuestion + vbYesNo + vbDefaultButton2, "Generate File") = vbNo Then ValidPAYERef = False

    End Function

    Private Sub GFileBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles GFileBtn.Click

        ' The cursor is saved here and put back at the end, after success, after any failed check
        ' or after an exception.
        Dim TCC As Windows.Forms.Cursor = Me.Cursor

        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

        Try

            If ValidateFolder("FPS", Me.Text) Then

                If Not PRFromFile And lstPayroll.SelectedIndex < 0 Then
                    MsgBox("Please select a payroll", MsgBoxStyle.Exclamation, "   Missing Value")
                    lstPayroll.Focus()
                    ' Every failed check jumps to Close_Form, which skips the rest of the try
                    ' block and leaves the form open with IsOK False.
                    GoTo Close_Form
                End If
                If Not ValidPAYERef() Then GoTo Close_Form

                If chkSC.Checked Then
                    If Not IsDate(ceasedDate.Text) Then
                        MsgBox("Please enter a date ceased", MsgBoxStyle.Exclamation, "   Invalid Value")
                        ceasedDate.Focus()
                        GoTo Close_Form
                    End If
                End If

                If chkSC.Checked Then
                    ' CDate is safe here only because the IsDate check above has already passed
                    ' for the same text.
                    If CDate(ceasedDate.Text) > Now.Date Then
                        MsgBox("The [Date Scheme Ceased] must be today or earlier.", MsgBoxStyle.Exclamation, "   Invalid Value")
                        ceasedDate.Focus()
                        GoTo Close_Form
                    End If
                End If
                If Not ValidFinalSub Then
                    MsgBox("The Final Submission flag cannot be set if the submission is made after the 19th of April.", MsgBoxStyle.Exclamation, "   Invalid Value")
                    GoTo Close_Form
                End If

                ' An unparseable date makes this pass, but that case has already been rejected
                ' above.
                If Not ValidCeasedInTaxYear Then
                    MsgBox("The [Date Scheme Ceased] must be within the selected tax year.", MsgBoxStyle.Exclamation, "   Invalid Value")
                    ceasedDate.Focus()
                    GoTo Close_Form
                End If
                If Not PRFromFile Then
                    If Not ValidSenderDetails(VB6.GetItemData(lstPayroll, lstPayroll.SelectedIndex)) Then GoTo Close_Form
                    If Not ValidatePayroll(DataCon, VB6.GetItemData(lstPayroll, lstPayroll.SelectedIndex), ReqSndrID, ReqPwd, "") Then GoTo Close_Form
                End If

                ExtImporter.SetRTY(optRTY)
                ExtImporter.BecauseSchemeCeased = (chkSC.CheckState > 0)
                ExtImporter.ForYear = (chkFFY.CheckState > 0)
                ExtImporter.CeasedDate = ceasedDate.Text

                ' Set when either the scheme-ceased box or the final-for-year box is ticked.
                ExtImporter.QuestionsAndDeclarations = chkSC.CheckState > 0 Or chkFFY.CheckState > 0

                ' Each question below is marked as not set, and its answer is forced to False.
                ExtImporter.NotSetFreeOfTaxPaymentsMadeToEmployee = True
                ExtImporter.NotSetExpensesVouchersOrBenefitsFromOthers = True
                ExtImporter.NotSetPersonEmployeedOutsideUKWorkedFor30DaysOrMore = True
                ExtImporter.NotSetPayToSomeoneElse = True
                ExtImporter.NotSetP11DFormsDue = True
                ExtImporter.NotSetServiceCompany = True

                ExtImporter.FreeOfTaxPaymentsMadeToEmployee = False
                ExtImporter.ExpensesVouchersOrBenefitsFromOthers = False
                ExtImporter.PersonEmployeedOutsideUKWorkedFor30DaysOrMore = False
                ExtImporter.PayToSomeoneElse = False
                ExtImporter.P11DFormsDue = False
                ExtImporter.ServiceCompany = False


                If Not PRFromFile Then
                    ExtImporter.PayrollID = VB6.GetItemData(lstPayroll, lstPayroll.SelectedIndex)
                End If

                IsOK = True
                Me.Close()

            End If

Close_Form:


        Catch ex As Exception

            Errhandling.DispErr()

        End Try

        Me.Cursor = TCC

    End Sub

    Private ReadOnly Property ValidCeasedInTaxYear As Boolean
        Get
            ValidCeasedInTaxYear = True
            If chkSC.Checked Then
                If IsDate(ceasedDate.Text) Then
                    Dim CDat As Date = ceasedDate.Text
                    ' The start year of the tax year. With TaxYear 2026 the allowed range is
                    ' 06/04/2025 to 05/04/2026, inclusive at both ends.
                    Dim RTY As Integer = optRTY - 1
                    Dim VF As Date = New Date(RTY, 4, 6)
                    Dim VT As Date = New Date(RTY + 1, 4, 5)
                    If (CDat < VF) Or (CDat > VT) Then ValidCeasedInTaxYear = False
                End If
            End If
        End Get
    End Property
    Private ReadOnly Property ValidFinalSub As Boolean
        Get
            ValidFinalSub = True
            ' Applies when the final-for-year box is ticked, or when the ceased box is ticked with
            ' a valid date.
            If chkFFY.Checked Or (chkSC.Checked AndAlso IsDate(ceasedDate.Text)) Then
                ' The deadline is 19 April in the end year of the tax year. For TaxYear 2026 it is
                ' 19/04/2026, so running on 20/04/2026 fails the check.
                Dim LIS As Date = New Date(optRTY, 4, 19)
                If Now.Date > LIS Then ValidFinalSub = False
            End If
        End Get
    End Property


    Private Sub EnabOpts()

        EnabTB(ceasedDate, chkSC.Checked)

    End Sub
    Private Sub ceasedDate_KeyPress(sender As Object, e As KeyPressEventArgs) Handles ceasedDate.KeyPress
        ' Each typed character is replaced by the one whose code fNbrD returns for it.
        e.KeyChar = Chr(fNbrD(Asc(e.KeyChar)))
    End Sub
    Private Sub ceasedDate_Validated(sender As Object, e As EventArgs) Handles ceasedDate.Validated
        If ceasedDate.Text <> "" Then
            If IsDate(ceasedDate.Text) Then
                ' Valid text is rewritten as dd/MM/yyyy and text that does not parse is cleared.
                ' An empty box is left as it is.
                ceasedDate.Text = Format(CDate(ceasedDate.Text), "dd/MM/yyyy")
            Else
                ceasedDate.Text = ""
            End If
        End If
    End Sub

    Private Sub chkFFY_CheckedChanged(sender As Object, e As EventArgs) Handles chkFFY.CheckedChanged
        EnabOpts()
    End Sub
    Private Sub chkSC_CheckedChanged(sender As Object, e As EventArgs) Handles chkSC.CheckedChanged
        EnabOpts()
        ' Clears the date when the box is unticked, so an old date is not passed to
        ' ExtImporter.CeasedDate.
        If chkSC.Checked = False Then ceasedDate.Text = ""
    End Sub
    ''' <summary>
    ''' For a ComboBox, an empty V clears the selection, a true value selects index 1 and any other
    ''' value selects index 0.
    ''' </summary>
    Private Sub SetControl(ByRef C As Control, ByVal V As String)

        'SET VALUE FOR A CONTROL

        If TypeOf C Is TextBox Then
            C.Text = V
        ElseIf TypeOf C Is ComboBox Then
            With CType(C, ComboBox)
                If V = "" Then
                    .SelectedIndex = -1
                ElseIf SToB(V) Then
                    .SelectedIndex = 1
                Else
                    .SelectedIndex = 0
                End If
            End With
        ElseIf TypeOf C Is CheckBox Then
            CType(C, CheckBox).Checked = SToB(V)
        End If

    End Sub
    Private Sub chkIncCeased_CheckedChanged(sender As Object, e As EventArgs) Handles chkIncCeased.CheckedChanged
        PopLV()
    End Sub

    Private Sub PopLV()

        Dim OnlyCrnt As Boolean = True

        ' When ticked, ceased payrolls are included in the list as well as current ones.
        If chkIncCeased.Checked Then OnlyCrnt = False

        DataCon.PopulatePRLst(lstPayroll, "", "", OnlyCrnt, True)

    End Sub

    Private Sub FindBtn_Click(sender As Object, e As EventArgs) Handles FindBtn.Click

        Dim S As New SelectPayroll
        S.InitForm(chkIncCeased.Checked, DataCon)
        S.ShowDialog()

        If S.IsOK Then
            ' If the value changes, this also fires chkIncCeased_CheckedChanged, which refreshes
            ' the list before the explicit PopLV call.
            chkIncCeased.Checked = S.IncCeased
            PopLV()
            SetLstOnID(lstPayroll, S.prID)
        End If

    End Sub

    ''' <summary>
    ''' Converts the Long from TaxYear to Integer for the date arithmetic above.
    ''' </summary>
    Private ReadOnly Property optRTY() As Integer
        Get
            optRTY = TaxYear
        End Get
    End Property
    Public Property TaxYear As Long
        Get
            If opt2526.Checked Then
                Return 2026
            ElseIf opt2425.Checked Then
                Return 2025
            Else
                If optTY.SelectedIndex > -1 Then
                    ' The end year of the chosen item, for example an item starting "2023" gives
                    ' 2024. With no item selected the year falls back to 2026.
                    Return Val(Mid(optTY.SelectedItem, 1, 4)) + 1
                Else
                    Return 2026
                End If
            End If
        End Get
        Set(value As Long)
            If value >= 2026 Then
                optTY.SelectedIndex = -1
                optHTY.Checked = False
                opt2526.Checked = True
                opt2425.Checked = False
            ElseIf value = 2025 Then
                optTY.SelectedIndex = -1
                optHTY.Checked = False
                opt2526.Checked = False
                opt2425.Checked = True
            Else
                ' If no item matches the value, the first item is selected because FndInd starts
                ' at 0.
                Dim FndInd As Integer = 0
                For X As Integer = 0 To optTY.Items.Count - 1
                    Dim LTY As Long = Val(Mid(optTY.Items(X), 1, 4)) + 1
                    If value = LTY Then
                        FndInd = X
                        Exit For
                    End If
                Next
                optHTY.Checked = True
                optTY.SelectedIndex = FndInd
                opt2526.Checked = False
                opt2425.Checked = False
            End If
        End Set
    End Property

End Class
