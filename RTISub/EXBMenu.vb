''' <summary>
''' Opens BENS documents in an XML file through its own RefsCol instance, then submits them and
''' shows their receipts. The caller sets UseTaxYrEnd, and it is copied into Refs each time a
''' document is opened. After an open attempt, the submit and receipt buttons are enabled.
''' </summary>
Public Class EXBMenu
#Region "Class Variables"

    Public Refs As New RefsCol
    Private IsValidating As Boolean = False
    Public UseTaxYrEnd As Integer

#End Region

#Region "Receipt Buttons"

    ''' <summary>
    ''' Errors from opening are shown in a message box. Afterwards the cursor is reset and both
    ''' buttons are enabled whether the open succeeded, failed or was cancelled.
    ''' </summary>
    Private Sub EPSExsDocBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EPSExsDocBtn.Click
        Try
            ExistEnBDoc()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "   Error Occurred")
        End Try
        Me.Cursor = Cursors.Default
        EPSSubmitBtn.Enabled = True
        EPSPrtReceiptBtn.Enabled = True

    End Sub

#End Region

#Region "Data Buttons"


    Private Sub EPSSubmitBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EPSSubmitBtn.Click
        SubmitBENS() 'Submit BENS date to HMRC
    End Sub

    Private Sub EPSPrtReceiptBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EPSPrtReceiptBtn.Click
        ViewBENSRec() 'view the receipt sent from hmrc
    End Sub
#End Region

#Region "Functions"
    Private Sub ExistEnBDoc()
        Dim FN As String
        Dim D As String

        Refs.UseTaxYearEnd = UseTaxYrEnd
        Refs.Typ = "BENS"

        mainMenu.EnBCDGOpen.AddExtension = True
        mainMenu.EnBCDGOpen.CheckFileExists = True
        mainMenu.EnBCDGOpen.Multiselect = False
        mainMenu.EnBCDGOpen.DefaultExt = My.Application.DefExt


        ' The starting folder comes from the FPSDefLoc setting, and an empty value leaves it
        ' unchanged.
        D = My.Settings.FPSDefLoc
        If D <> "" Then mainMenu.EnBCDGOpen.InitialDirectory = D

        mainMenu.EnBCDGOpen.Filter = My.Application.FilterText(False)
        mainMenu.EnBCDGOpen.FilterIndex = 1

        If mainMenu.EnBCDGOpen.ShowDialog = Windows.Forms.DialogResult.OK Then

            FN = mainMenu.EnBCDGOpen.FileName

            Me.Cursor = Cursors.WaitCursor
            ' Only files ending in ".xml", ignoring case, are loaded. Any other chosen file is not
            ' opened.
            If mainMenu.EnBCDGOpen.FileName.EndsWith(".xml", StringComparison.OrdinalIgnoreCase) Then
                Refs.OpenXMLDoc(FN)
            End If

            Me.Cursor = Cursors.Default
        End If


    End Sub
    Private Sub SubmitBENS()
        If Licensing.CheckTest() Then
            ' Passes its label and itself, with False for the last argument, then clears the label
            ' and progress bar.
            Refs.SubmitData(ProgressBar1, Label1, Me, False)
            Label1.Text = ""
            ProgressBar1.Value = ProgressBar1.Minimum
        End If
    End Sub

    Private Sub ViewBENSRec()
        Refs.ViewRec(False)
    End Sub
#End Region

End Class
