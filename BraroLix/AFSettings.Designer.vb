<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AFSettings
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.tblMain = New System.Windows.Forms.TableLayoutPanel()
        Me.chkEnabled = New System.Windows.Forms.CheckBox()
        Me.fldrToProcess = New VELROLIXControls.ucFolder()
        Me.fldrProcessed = New VELROLIXControls.ucFolder()
        Me.chkMergeFPS = New System.Windows.Forms.CheckBox()
        Me.chkMergeEPS = New System.Windows.Forms.CheckBox()
        Me.chkQuitPayroll = New System.Windows.Forms.CheckBox()
        Me.chkQuitValidation = New System.Windows.Forms.CheckBox()
        Me.chkQuitSubmission = New System.Windows.Forms.CheckBox()
        Me.chkEmailComp = New System.Windows.Forms.CheckBox()
        Me.txtEmailComp = New System.Windows.Forms.TextBox()
        Me.chkEmailFail = New System.Windows.Forms.CheckBox()
        Me.txtEmailFail = New System.Windows.Forms.TextBox()
        Me.txtFromName = New System.Windows.Forms.TextBox()
        Me.txtFromAddress = New System.Windows.Forms.TextBox()
        Me.txtServer = New System.Windows.Forms.TextBox()
        Me.txtPort = New System.Windows.Forms.TextBox()
        Me.OKBtn = New System.Windows.Forms.Button()
        Me.CancelBtn = New System.Windows.Forms.Button()
        Me.tblMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'tblMain
        '
        Me.tblMain.ColumnCount = 2
        Me.tblMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 150.0!))
        Me.tblMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblMain.Dock = System.Windows.Forms.DockStyle.Top
        Me.tblMain.Name = "tblMain"
        Me.tblMain.RowCount = 17
        Me.tblMain.Size = New System.Drawing.Size(464, 459)
        Me.tblMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27.0!))
        Me.chkEnabled.Text = "Enable folder auto import"
        Me.chkEnabled.AutoSize = True
        Me.tblMain.Controls.Add(Me.chkEnabled, 0, 0)
        Me.tblMain.SetColumnSpan(Me.chkEnabled, 2)
        Me.chkEnabled.Name = "chkEnabled"
        Me.chkEnabled.TabIndex = 0
        Me.tblMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27.0!))
        Me.tblMain.Controls.Add(New System.Windows.Forms.Label() With {.Text = "Folder to process", .AutoSize = True, .Anchor = System.Windows.Forms.AnchorStyles.Left}, 0, 1)
        Me.fldrToProcess.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblMain.Controls.Add(Me.fldrToProcess, 1, 1)
        Me.fldrToProcess.Name = "fldrToProcess"
        Me.fldrToProcess.TabIndex = 1
        Me.tblMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27.0!))
        Me.tblMain.Controls.Add(New System.Windows.Forms.Label() With {.Text = "Processed folder", .AutoSize = True, .Anchor = System.Windows.Forms.AnchorStyles.Left}, 0, 2)
        Me.fldrProcessed.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblMain.Controls.Add(Me.fldrProcessed, 1, 2)
        Me.fldrProcessed.Name = "fldrProcessed"
        Me.fldrProcessed.TabIndex = 2
        Me.tblMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27.0!))
        Me.chkMergeFPS.Text = "Merge FPS files per tax year"
        Me.chkMergeFPS.AutoSize = True
        Me.tblMain.Controls.Add(Me.chkMergeFPS, 0, 3)
        Me.tblMain.SetColumnSpan(Me.chkMergeFPS, 2)
        Me.chkMergeFPS.Name = "chkMergeFPS"
        Me.chkMergeFPS.TabIndex = 3
        Me.tblMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27.0!))
        Me.chkMergeEPS.Text = "Merge EPS files"
        Me.chkMergeEPS.AutoSize = True
        Me.tblMain.Controls.Add(Me.chkMergeEPS, 0, 4)
        Me.tblMain.SetColumnSpan(Me.chkMergeEPS, 2)
        Me.chkMergeEPS.Name = "chkMergeEPS"
        Me.chkMergeEPS.TabIndex = 4
        Me.tblMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27.0!))
        Me.chkQuitPayroll.Text = "Stop when a payroll is missing"
        Me.chkQuitPayroll.AutoSize = True
        Me.tblMain.Controls.Add(Me.chkQuitPayroll, 0, 5)
        Me.tblMain.SetColumnSpan(Me.chkQuitPayroll, 2)
        Me.chkQuitPayroll.Name = "chkQuitPayroll"
        Me.chkQuitPayroll.TabIndex = 5
        Me.tblMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27.0!))
        Me.chkQuitValidation.Text = "Stop when a file fails validation"
        Me.chkQuitValidation.AutoSize = True
        Me.tblMain.Controls.Add(Me.chkQuitValidation, 0, 6)
        Me.tblMain.SetColumnSpan(Me.chkQuitValidation, 2)
        Me.chkQuitValidation.Name = "chkQuitValidation"
        Me.chkQuitValidation.TabIndex = 6
        Me.tblMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27.0!))
        Me.chkQuitSubmission.Text = "Stop when a submission fails"
        Me.chkQuitSubmission.AutoSize = True
        Me.tblMain.Controls.Add(Me.chkQuitSubmission, 0, 7)
        Me.tblMain.SetColumnSpan(Me.chkQuitSubmission, 2)
        Me.chkQuitSubmission.Name = "chkQuitSubmission"
        Me.chkQuitSubmission.TabIndex = 7
        Me.tblMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27.0!))
        Me.chkEmailComp.Text = "E-mail when submitted"
        Me.chkEmailComp.AutoSize = True
        Me.tblMain.Controls.Add(Me.chkEmailComp, 0, 8)
        Me.tblMain.SetColumnSpan(Me.chkEmailComp, 2)
        Me.chkEmailComp.Name = "chkEmailComp"
        Me.chkEmailComp.TabIndex = 8
        Me.tblMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27.0!))
        Me.tblMain.Controls.Add(New System.Windows.Forms.Label() With {.Text = "To (separate with ;)", .AutoSize = True, .Anchor = System.Windows.Forms.AnchorStyles.Left}, 0, 9)
        Me.txtEmailComp.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblMain.Controls.Add(Me.txtEmailComp, 1, 9)
        Me.txtEmailComp.Name = "txtEmailComp"
        Me.txtEmailComp.TabIndex = 9
        Me.tblMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27.0!))
        Me.chkEmailFail.Text = "E-mail when failed"
        Me.chkEmailFail.AutoSize = True
        Me.tblMain.Controls.Add(Me.chkEmailFail, 0, 10)
        Me.tblMain.SetColumnSpan(Me.chkEmailFail, 2)
        Me.chkEmailFail.Name = "chkEmailFail"
        Me.chkEmailFail.TabIndex = 10
        Me.tblMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27.0!))
        Me.tblMain.Controls.Add(New System.Windows.Forms.Label() With {.Text = "To (separate with ;)", .AutoSize = True, .Anchor = System.Windows.Forms.AnchorStyles.Left}, 0, 11)
        Me.txtEmailFail.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblMain.Controls.Add(Me.txtEmailFail, 1, 11)
        Me.txtEmailFail.Name = "txtEmailFail"
        Me.txtEmailFail.TabIndex = 11
        Me.tblMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27.0!))
        Me.tblMain.Controls.Add(New System.Windows.Forms.Label() With {.Text = "Sender name", .AutoSize = True, .Anchor = System.Windows.Forms.AnchorStyles.Left}, 0, 12)
        Me.txtFromName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblMain.Controls.Add(Me.txtFromName, 1, 12)
        Me.txtFromName.Name = "txtFromName"
        Me.txtFromName.TabIndex = 12
        Me.tblMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27.0!))
        Me.tblMain.Controls.Add(New System.Windows.Forms.Label() With {.Text = "Sender address", .AutoSize = True, .Anchor = System.Windows.Forms.AnchorStyles.Left}, 0, 13)
        Me.txtFromAddress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblMain.Controls.Add(Me.txtFromAddress, 1, 13)
        Me.txtFromAddress.Name = "txtFromAddress"
        Me.txtFromAddress.TabIndex = 13
        Me.tblMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27.0!))
        Me.tblMain.Controls.Add(New System.Windows.Forms.Label() With {.Text = "Mail server", .AutoSize = True, .Anchor = System.Windows.Forms.AnchorStyles.Left}, 0, 14)
        Me.txtServer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblMain.Controls.Add(Me.txtServer, 1, 14)
        Me.txtServer.Name = "txtServer"
        Me.txtServer.TabIndex = 14
        Me.tblMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27.0!))
        Me.tblMain.Controls.Add(New System.Windows.Forms.Label() With {.Text = "Port", .AutoSize = True, .Anchor = System.Windows.Forms.AnchorStyles.Left}, 0, 15)
        Me.txtPort.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblMain.Controls.Add(Me.txtPort, 1, 15)
        Me.txtPort.Name = "txtPort"
        Me.txtPort.TabIndex = 15
        Me.tblMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27.0!))
        '
        'OKBtn
        '
        Me.OKBtn.Location = New System.Drawing.Point(296, 463)
        Me.OKBtn.Name = "OKBtn"
        Me.OKBtn.Size = New System.Drawing.Size(75, 25)
        Me.OKBtn.Text = "OK"
        '
        'CancelBtn
        '
        Me.CancelBtn.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelBtn.Location = New System.Drawing.Point(377, 463)
        Me.CancelBtn.Name = "CancelBtn"
        Me.CancelBtn.Size = New System.Drawing.Size(75, 25)
        Me.CancelBtn.Text = "Cancel"
        '
        'AFSettings
        '
        Me.AcceptButton = Me.OKBtn
        Me.CancelButton = Me.CancelBtn
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(464, 495)
        Me.Controls.Add(Me.OKBtn)
        Me.Controls.Add(Me.CancelBtn)
        Me.Controls.Add(Me.tblMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AFSettings"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Folder Auto Import"
        Me.tblMain.ResumeLayout(False)
        Me.tblMain.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents tblMain As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents chkEnabled As System.Windows.Forms.CheckBox
    Friend WithEvents fldrToProcess As VELROLIXControls.ucFolder
    Friend WithEvents fldrProcessed As VELROLIXControls.ucFolder
    Friend WithEvents chkMergeFPS As System.Windows.Forms.CheckBox
    Friend WithEvents chkMergeEPS As System.Windows.Forms.CheckBox
    Friend WithEvents chkQuitPayroll As System.Windows.Forms.CheckBox
    Friend WithEvents chkQuitValidation As System.Windows.Forms.CheckBox
    Friend WithEvents chkQuitSubmission As System.Windows.Forms.CheckBox
    Friend WithEvents chkEmailComp As System.Windows.Forms.CheckBox
    Friend WithEvents txtEmailComp As System.Windows.Forms.TextBox
    Friend WithEvents chkEmailFail As System.Windows.Forms.CheckBox
    Friend WithEvents txtEmailFail As System.Windows.Forms.TextBox
    Friend WithEvents txtFromName As System.Windows.Forms.TextBox
    Friend WithEvents txtFromAddress As System.Windows.Forms.TextBox
    Friend WithEvents txtServer As System.Windows.Forms.TextBox
    Friend WithEvents txtPort As System.Windows.Forms.TextBox
    Friend WithEvents OKBtn As System.Windows.Forms.Button
    Friend WithEvents CancelBtn As System.Windows.Forms.Button
End Class
