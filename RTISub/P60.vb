' Lets the user pick a payroll and then hands an import file to the importer for printing. The
' payroll combo is filled when the form loads. OK checks that a payroll is selected, then calls
' ExtImporter.PrintData with File, the item's data value, IsCSV and the item's text. The caller
' must set ExtImporter, File and IsCSV before OK is pressed.
#Region "Imports"
Imports Microsoft.VisualBasic.Compatibility
Imports VB = Microsoft.VisualBasic
Imports System
#End Region

Friend Class P60
	Inherits System.Windows.Forms.Form
	Public ExtImporter As cP60Import
    Public File As String
    Public IsCSV As Boolean

	Private Sub CancelBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CancelBtn.Click
		Me.Close()
	End Sub

	Private Sub P60_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		My.Application.DataCon.PopulatePRCB(Me.cboPayroll, True)
	End Sub

	Private Sub OkBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OkBtn.Click
		Dim currcursor As System.Windows.Forms.Cursor
        ' Saved so that both exit paths can put back the cursor the form had before the wait
        ' cursor.
        currcursor = Me.Cursor
		'UPGRADE_WARNING: Screen property Screen.MousePointer is nor transferrable See Change 9
		Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
		If Me.cboPayroll.SelectedIndex < 0 Then
			MsgBox("Please select a payroll", MsgBoxStyle.Exclamation, "   Missing Value")
			Me.cboPayroll.Focus()
            'UPGRADE_WARNING: Screen property Screen.MousePointer is nor transferrable See Change 9
            Me.Cursor = currcursor
			Exit Sub
		End If

		Dim Emp As String = VB6.GetItemString(Me.cboPayroll, Me.cboPayroll.SelectedIndex)

		' If PrintData returns anything other than True, the form stays open with its selection
		' kept, so the user can try again or cancel.
		If ExtImporter.PrintData(File, VB6.GetItemData(Me.cboPayroll, Me.cboPayroll.SelectedIndex), IsCSV, Emp) = True Then
			Me.DialogResult = System.Windows.Forms.DialogResult.OK
			Me.Close()
		End If
		'UPGRADE_WARNING: Screen property Screen.MousePointer is nor transferrable See Change 9
		Me.Cursor = currcursor
	End Sub

End Class
