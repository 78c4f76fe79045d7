''' <summary>
''' Holds the P45 menu buttons, which all work through the shared RefsCol in Refs; the caller must
''' assign Refs before any button is used. Each action first sets Refs.Typ to "P45", so that Refs
''' acts on P45 documents. The actions create a new document once the DOCS folder passes validation,
''' open an existing file chosen in mainMenu's open dialog, or print the forms.
''' </summary>
Public Class P45Menu
  Public Refs As RefsCol
#Region "Form Events"

  Private Sub P45NewDocBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles P45NewDocBtn.Click
    NewP45Doc()
  End Sub
  Private Sub P45ExsDocBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles P45ExsDocBtn.Click
    ExistP45Doc()
  End Sub

  Private Sub PrintP45Btn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PrintP45Btn.Click
    PrintP45()
  End Sub

  Private Sub NewP45Doc()

    ' Nothing happens unless ValidateFolder approves the DOCS folder.
    If RTI.ValidateFolder("DOCS", "New Document") Then
      Me.Cursor = Cursors.WaitCursor
      Me.Refs.Typ = "P45"
      Me.Refs.NewDoc()

      Me.Cursor = Cursors.Default
    End If

  End Sub

  Private Sub ExistP45Doc()
    Dim sFilename As String
    Refs.Typ = "P45"
    ' The shared open dialog takes its extension and filter settings from application defaults
    ' each time, before it is shown.
    mainMenu.P45CDGOpen.AddExtension = True
    mainMenu.P45CDGOpen.CheckFileExists = True
    mainMenu.P45CDGOpen.Multiselect = False
    mainMenu.P45CDGOpen.DefaultExt = My.Application.DefExt
    mainMenu.P45CDGOpen.Filter = My.Application.FilterText(True)
    mainMenu.P45CDGOpen.FilterIndex = My.Application.FilterIndex(True)

    If mainMenu.P45CDGOpen.ShowDialog() = Windows.Forms.DialogResult.OK Then
      sFilename = mainMenu.P45CDGOpen.FileName
      Me.Cursor = Cursors.WaitCursor
      ' Any name ending in ".csv", in any letter case, goes to the CSV loader; every other file
      ' goes to OpenDoc.
      If mainMenu.P45CDGOpen.FileName.EndsWith(".csv", StringComparison.InvariantCultureIgnoreCase) = True Then
        Refs.OpenCSVDoc(sFilename)
      Else
        Refs.OpenDoc(sFilename)
      End If
      Me.Cursor = Cursors.Default
    End If


  End Sub


  Private Sub PrintP45()
    Refs.Typ = "P45"
    Refs.PrintForms()

  End Sub

#End Region

  Private Sub CloseBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseBtn.Click
    Me.Close()
  End Sub
End Class
