Imports VB = Microsoft.VisualBasic
Imports Microsoft
Imports System.Windows.Forms

''' <summary>
''' Modal dialog that Licensing.IsLicensed shows whenever the licence is missing or fails, with
''' click targets that delete or reset the licence.
''' </summary>
Friend Class aboutVELROLIX
	Inherits System.Windows.Forms.Form
    Private Sub CloseBtn_Click()
        Call mnuClose_Click(mnuClose, New System.EventArgs())
    End Sub

    Private Sub aboutVELROLIX_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' The one link spans the whole label text, and the existing links are cleared first so
        ' only this mailto link remains.
        Dim L As New LinkLabel.Link(0, Me.LinkLabel1.Text.Length)

        L.Description = "support@vendor.example"
        L.Start = 0
        L.Name = "enquiries"
        L.LinkData = "mailto:support@vendor.example"
        L.Enabled = True
        LinkLabel1.Links.Clear()
        LinkLabel1.Links.Add(L)
        ' The string comparison is true only for a non-empty licence number, so the label keeps
        ' its earlier text when unlicensed.
        If Licensing.LicNo > "" Then
            licensedToLbl.Text = Licensing.LicNo
        End If

        ' Reads the running assembly's version, which can differ from Licensing.GetVersionNumber,
        ' since that reads the executable's product version.
        Label1.Text = "Version " & My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & "." & My.Application.Info.Version.Build & "." & My.Application.Info.Version.Revision

    End Sub
	
	Private Sub Label5_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Label5.Click
		
        Licensing.DelLic()
	End Sub
	
	Public Sub mnuClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuClose.Click
		Me.Close()
		
	End Sub
	
	Private Sub Picture2_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Picture2.DoubleClick
        ' Reset is allowed only while ProgramLicensed is False, a flag that reflects the most
        ' recent IsLicensed call.
        If Licensing.ProgramLicensed = False Then
            Call Licensing.KillLic()
        End If
	End Sub
	
	Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
		' Hands the mailto URI to the shell, which opens the default mail handler.
		System.Diagnostics.Process.Start(CStr(e.Link.LinkData))
	End Sub

    Private Sub Picture2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Picture2.Click

    End Sub
End Class
