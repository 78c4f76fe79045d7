''' <summary>
''' Lists the exceptions the NEST service returned for a submission: one row an exception, with the
''' employer, its reference, the event, its type and the error.
''' </summary>
Public Class frmNESTExc
    Inherits Form

    Public lvExcs As New ListView
    Private CloseBtn As New Button

    Public Sub New()
        Text = "NEST Exceptions"
        ClientSize = New Size(720, 360)
        StartPosition = FormStartPosition.CenterParent
        MinimizeBox = False
        lvExcs.SetBounds(8, 8, 704, 312)
        lvExcs.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        lvExcs.View = View.Details
        lvExcs.FullRowSelect = True
        lvExcs.Columns.Add("Employer", 150)
        lvExcs.Columns.Add("Employer Reference", 120)
        lvExcs.Columns.Add("Event ID", 80)
        lvExcs.Columns.Add("Type", 80)
        lvExcs.Columns.Add("Error", 260)
        CloseBtn.SetBounds(637, 328, 75, 25)
        CloseBtn.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        CloseBtn.Text = "Close"
        CloseBtn.DialogResult = DialogResult.Cancel
        Controls.AddRange(New Control() {lvExcs, CloseBtn})
        CancelButton = CloseBtn
    End Sub

End Class
