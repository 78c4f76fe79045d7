' Shows a payroll picker and passes an import file to an external importer for printing. The
' caller must set ExtImporter, File and IsCSV before showing the form, since OK uses all three
' without checks. On load the payroll combo is filled from the application's data connection. OK
' sends the selected payroll's item data and its text to PrintData, and the form closes with
' DialogResult OK only when PrintData returns True.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility.VB6
Friend Class P45
  Inherits System.Windows.Forms.Form
  Public ExtImporter As cP45Import
  Public File As String
  Public IsCSV As Boolean


  '----------------------------------------------------------------------
  Private Sub CancelBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CancelBtn.Click
    Me.Close()
  End Sub
  '----------------------------------------------------------------------
  Private Sub P45_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
    My.Application.DataCon.PopulatePRCB(cboPayroll)
  End Sub
  Private Sub OkBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OkBtn.Click
    Dim oldCursor As System.Windows.Forms.Cursor
    ' The cursor is saved so it can be put back on every path through this handler.
    oldCursor = Me.Cursor
    Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
    ' With no payroll chosen, the dialog stays open and focus returns to the combo.
    If cboPayroll.SelectedIndex < 0 Then
      MsgBox("Please select a payroll", MsgBoxStyle.Exclamation, "   Missing Value")
      cboPayroll.Focus()
    Else
      Dim Payref As String = GetItemString(cboPayroll, cboPayroll.SelectedIndex)
      ' If PrintData returns False, the dialog stays open so the user can try again or cancel.
      If Me.ExtImporter.PrintData(Me.File, GetItemData(cboPayroll, cboPayroll.SelectedIndex), Me.IsCSV, Payref) Then
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
      End If

    End If
    Me.Cursor = oldCursor

  End Sub

End Class
