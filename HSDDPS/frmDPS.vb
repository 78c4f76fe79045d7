''' <summary>Retrieve Notifications: the new notices for a payroll, kept in their folders, and the ones kept.</summary>
Public Class frmDPS
    Inherits frmDPSBase
    ''' <summary>
    ''' Con returns this field, and frmDPSBase_Load uses Con, so it must be set before the form is
    ''' shown.
    ''' </summary>
    Public _DataCon As AlveNia.DataConnection
    Public DPSNextFileName As DPSNextFileName
    Public MoveDPS As MoveDPS
    Private WithEvents btnRetrieve As New Button With {.Text = "Retrieve", .Width = 110}

    Public Sub New()
        Text = "Retrieve Notifications"
        pnlButtons.Controls.Add(btnRetrieve)
    End Sub

    Protected Overrides ReadOnly Property Con As AlveNia.DataConnection
        Get
            Return _DataCon
        End Get
    End Property

    Private Sub btnRetrieve_Click(sender As Object, e As EventArgs) Handles btnRetrieve.Click
        Try
            ' Each kind's files are named by asking DPSNextFileName for the kind with "NOT"
            ' appended, so P6 asks for P6NOT; MoveDPS runs only after a kind that brought notices.
            Dim N As Integer = Retrieve(Function(T) DPSNextFileName(T & "NOT", cbPayroll.Text, ""), Sub(T) MoveDPS(T))
            ListNotices()
            MsgBox(N & " new notification(s) retrieved.", MsgBoxStyle.Information, Text)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, Text)
        End Try
    End Sub
End Class
