' Windows form where the user picks what to restore (settings, database, sub-files) and a folder,
' then runs a cRestorer on a worker thread. The restorer's events drive the form: StartProcess and
' EndProcess toggle the controls, and InitPB, IncPB and UpdateMsg update the progress bar and
' label. Handlers that touch controls re-invoke themselves on the UI thread. While a restore runs,
' m_CanClose is false, so the form refuses to close. Callers read RestoreOccurred and
' RestoredDatabase after the form closes.
Option Compare Text

Public Class frmMain
  Protected m_AppName As String = ""
  Protected m_CanClose As Boolean = True
  Protected m_RestoreOccurred As Boolean = False
  Protected m_RestoredDatabase As Boolean = False
  Protected m_DefaultPath As String = ""
  ''' <summary>
  ''' Vertical gap between the bottom of the progress bar and the bottom of the form. It is reused
  ''' to size the form in both the idle and busy states.
  ''' </summary>
  Protected HeightDiff As Long

  Protected Delegate Sub Dlg_Enable(ByVal fg As Boolean)
  Protected Delegate Sub Dlg_UpdateMsg([Msg] As String)
  Protected Delegate Sub Dlg_InitPB(M As Integer)
  Protected Delegate Sub Dlg_IncPB()

  Public Property AppName As String
    Get
      Return m_AppName
    End Get
    Set(value As String)
      m_AppName = value
    End Set
  End Property
  Public ReadOnly Property RestoreOccurred As Boolean
    Get
      Return m_RestoreOccurred
    End Get
  End Property
  Public ReadOnly Property RestoredDatabase As Boolean
    Get
      Return m_RestoredDatabase
    End Get
  End Property
  Private ReadOnly Property HasRestoreOpt As Boolean
    Get
      If (chkSettings.Checked = True) Or (chkDatabase.Checked = True) Or (chkSubFiles.Checked = True) Then
        Return True
      Else
        Return False
      End If
    End Get
  End Property

  Property DefaultPath As String
    Get
      Return m_DefaultPath
    End Get
    Set(value As String)
      m_DefaultPath = value
    End Set
  End Property

  Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    Dim VAT As Boolean = False
    ' Any AppName starting with "VAT", in any letter case, selects the VAT title. Every other
    ' name, including an empty one, gets the RTI title.
    If (m_AppName <> "") AndAlso (m_AppName.ToUpper.StartsWith("VAT")) Then
      VAT = True
    End If
    If VAT Then
      Me.Text = "VAT Pro Restore"
    Else
      Me.Text = "RTI Restore"
    End If
    ' Measured before Enable changes the form height, so the gap reflects the designed layout.
    HeightDiff = Me.Height - (Progress.Top + Progress.Height)
    Enable(True)
    EnableRestore()
  End Sub
  Private Sub frmMain_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
    If m_CanClose = False Then
      e.Cancel = True
    End If

  End Sub

  ''' <summary>
  ''' A single handler covers the text box and all three check boxes, so the Restore button state is
  ''' re-evaluated on every change.
  ''' </summary>
  Private Sub RestoreLoc_TextChanged(sender As Object, e As EventArgs) Handles RestoreLoc.TextChanged, chkSettings.CheckedChanged, chkDatabase.CheckedChanged, chkSubFiles.CheckedChanged
    EnableRestore()
  End Sub

  Private Sub BrowseBtn_Click(sender As Object, e As EventArgs) Handles BrowseBtn.Click
    Dim Folder As String = Trim(RestoreLoc.Text)

    ' Falls back to DefaultPath when the box is blank or names a folder that does not exist.
    If (Folder = "") OrElse (Not My.Computer.FileSystem.DirectoryExists(Folder)) Then
      Folder = m_DefaultPath
    End If
    Dim fs As New frmFoldSel
    fs.NewFolderBtn.Visible = False
    fs.SetPath(Folder)
    fs.ShowDialog()
    If fs.IsOK Then
      RestoreLoc.Text = fs.Path()
    End If
    fs.Dispose()
    fs = Nothing
  End Sub

  Private Sub RestoreBtn_Click(sender As Object, e As EventArgs) Handles RestoreBtn.Click
    Try
      If HasRestoreOpt = False Then
        MsgBox("Please select what is required to be restored.", MsgBoxStyle.Exclamation, "   Invalid Option")
      ElseIf Not ((cRestorer.IsValidPath(RestoreLoc.Text)) And (cRestorer.IsValidLoc(RestoreLoc.Text))) Then
        MsgBox("Please enter or select a valid folder", MsgBoxStyle.Exclamation, "   Invalid Option")
      Else
        Enable(False)
        Dim CopyFiles As New cRestorer
        CopyFiles.RestoreLoc = RestoreLoc.Text
        CopyFiles.AppName = Me.AppName
        CopyFiles.RestoreSettings = chkSettings.Checked
        CopyFiles.RestoreDatabase = chkDatabase.Checked
        CopyFiles.RestoreSubFiles = chkSubFiles.Checked
        ' Handlers are attached before the thread starts, so no event from the restore is missed.
        AddHandler CopyFiles.StartProcess, AddressOf StartProcess
        AddHandler CopyFiles.EndProcess, AddressOf EndProcess
        AddHandler CopyFiles.InitPB, AddressOf InitPB
        AddHandler CopyFiles.IncPB, AddressOf IncPB
        AddHandler CopyFiles.UpdateMsg, AddressOf UpdateMsg
        Dim T As New Threading.Thread(AddressOf CopyFiles.RestoreAsync)
        T.Start()
        ' Pumps messages instead of blocking on the thread. The worker's Invoke calls need the UI
        ' thread free, so a blocking wait would deadlock.
        While ((T.ThreadState <> Threading.ThreadState.Aborted) And (T.ThreadState <> Threading.ThreadState.Stopped))
          Application.DoEvents()
        End While
      End If
    Catch ex As Exception
      MsgBox(ex.Message, MsgBoxStyle.Exclamation, "   Error Occurred")
    End Try
    ' Runs after every path, including validation failures and exceptions, so the controls are
    ' always re-enabled.
    Enable(True)
  End Sub

  Private Sub CloseBtn_Click(sender As Object, e As EventArgs) Handles CloseBtn.Click
    Me.Close()
  End Sub
  Protected Sub EnableRestore()
    Dim OK As Boolean = False

    If (HasRestoreOpt = True) AndAlso cRestorer.IsValidLoc(RestoreLoc.Text) Then
      OK = True
    End If
    RestoreBtn.Enabled = OK
  End Sub
  Protected Sub Enable(ByVal fg As Boolean)
    ' When called from the worker thread, this re-runs itself on the UI thread and returns.
    If (Me.InvokeRequired = True) Then
      Dim d As New Dlg_Enable(AddressOf Enable)
      Me.Invoke(d, New Object() {fg})
      Exit Sub
    End If
    ' The form may close only while its controls are enabled.
    m_CanClose = fg

    chkDatabase.Enabled = fg
    chkSettings.Enabled = fg
    chkSubFiles.Enabled = fg
    RestoreLoc.ReadOnly = Not fg
    RestoreLoc.TabStop = fg
    BrowseBtn.Enabled = fg

    CloseBtn.Enabled = fg
    RestoreBtn.Enabled = fg

    lblProgress.Visible = Not fg
    Progress.Visible = Not fg
    ' Idle height example: with CloseBtn.Top 200, CloseBtn.Height 25 and HeightDiff 40, the form
    ' becomes 265. Busy mode instead ends the form just below the progress bar.
    If fg Then
      lblProgress.Text = ""
      Me.Height = CloseBtn.Top + CloseBtn.Height + HeightDiff
    Else
      Me.Height = Progress.Top + Progress.Height + HeightDiff
    End If

  End Sub

  Protected Sub StartProcess()
    Enable(False)
  End Sub
  ''' <summary>
  ''' RestoredDatabase changes only when the database box is checked, so a settings-only restore
  ''' leaves it unchanged.
  ''' </summary>
  Protected Sub EndProcess(ByVal Success As Boolean)
    Enable(True)
    m_RestoreOccurred = Success
    If (chkDatabase.Checked = True) Then
      m_RestoredDatabase = Success
    End If
  End Sub

  Protected Sub InitPB(ByVal M As Integer)
    If (Me.InvokeRequired = True) Then
      Dim d As New Dlg_InitPB(AddressOf InitPB)
      Me.Invoke(d, New Object() {M})
      Exit Sub
    End If
    Progress.Minimum = 0
    ' A zero or negative count is clamped so Maximum is at least 1.
    If M > 0 Then
      Progress.Maximum = M
    Else
      Progress.Maximum = 1
    End If
    Progress.Value = 0
  End Sub
  Protected Sub IncPB()
    If (Me.InvokeRequired = True) Then
      Dim d As New Dlg_IncPB(AddressOf IncPB)
      Me.Invoke(d)
      Exit Sub
    End If
    ' Extra increments past Maximum are ignored rather than raising an out-of-range error.
    If Progress.Value < Progress.Maximum Then
      Progress.Value += 1
    End If
  End Sub

  Protected Sub UpdateMsg(ByVal [Msg] As String)
    If (Me.InvokeRequired = True) Then
      Dim d As New Dlg_UpdateMsg(AddressOf UpdateMsg)
      Me.Invoke(d, New Object() {[Msg]})
      Exit Sub
    End If
    lblProgress.Text = [Msg]
  End Sub
End Class
