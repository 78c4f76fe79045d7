''' <summary>
''' Routes the EPS menu buttons to one shared RefsCol object, which creates, opens, validates,
''' submits and shows receipts for EPS documents. Refs is declared without New, so the caller must
''' assign it before any button is used. The new and open paths set Refs.Typ to "EPS" before they
''' call into Refs. Validation copies tax-year settings from mainMenu into Refs first, and a flag
''' blocks a second validation from starting while one is still running.
''' </summary>
Public Class EPSMenu
    Public Refs As RefsCol
    Private IsValidating As Boolean = False

    Private Sub EPSNewDocBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EPSNewDocBtn.Click
        NewEPSDoc() ' Open a new Employer Payment Summary document
    End Sub

    Private Sub EPSExsDocBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EPSExsDocBtn.Click
        ExistEPSDoc()  'Open an existing Employer Payment Summary  document
    End Sub

    Private Sub EPSValidateBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EPSValidateBtn.Click
        ValidEPS() ' validate the Employer Payment Summary Data
    End Sub

    Private Sub EPSSubmitBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EPSSubmitBtn.Click
        SubmitEPS() 'Submit EPS date to HMRC
    End Sub

    Private Sub EPSPrtReceiptBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EPSPrtReceiptBtn.Click
        ViewEPSRec() 'view the receipt sent from hmrc
    End Sub

    Private Sub NewEPSDoc()
        ' When RTI.ValidateFolder returns False, nothing else happens and no document is created.
        If RTI.ValidateFolder("EPS", "New Document") Then
            Me.Cursor = Cursors.WaitCursor
            Refs.Typ = "EPS"
            Refs.NewDoc()
            Me.Cursor = Cursors.Default
        Else
            Exit Sub
        End If

    End Sub

    Private Sub ExistEPSDoc()
        Dim FN As String
        Dim D As String

        Refs.Typ = "EPS"
        ' The dialog belongs to mainMenu, so its options are set again on every call.
        mainMenu.EPSCDGOpen.AddExtension = True
        mainMenu.EPSCDGOpen.CheckFileExists = True
        mainMenu.EPSCDGOpen.Multiselect = False
        mainMenu.EPSCDGOpen.DefaultExt = My.Application.DefExt
        mainMenu.EPSCDGOpen.Filter = My.Application.FilterTextNoXML(True)
        mainMenu.EPSCDGOpen.FilterIndex = My.Application.FilterIndexNoXML(True)


        ' An empty setting leaves the dialog's current starting folder unchanged.
        D = My.Settings.EPSDefLoc
        If D <> "" Then mainMenu.EPSCDGOpen.InitialDirectory = D

        If mainMenu.EPSCDGOpen.ShowDialog = Windows.Forms.DialogResult.OK Then

            FN = mainMenu.EPSCDGOpen.FileName

            Me.Cursor = Cursors.WaitCursor
            ' The loader is picked by extension, ignoring case: "Pay.XML" goes to OpenXMLDoc,
            ' "pay.Csv" to OpenCSVDoc, and any other extension to OpenDoc.
            If mainMenu.EPSCDGOpen.FileName.EndsWith(".xml", StringComparison.OrdinalIgnoreCase) Then
                Refs.OpenXMLDoc(FN)
            ElseIf mainMenu.EPSCDGOpen.FileName.EndsWith(".csv", StringComparison.OrdinalIgnoreCase) Then
                Refs.OpenCSVDoc(FN)
            Else
                Refs.OpenDoc(FN)
            End If

            Me.Cursor = Cursors.Default
        End If


    End Sub

    Private Sub ValidEPS()
        ' A second click during a validation is ignored, and the Finally block clears the flag
        ' even if Validate throws.
        If IsValidating Then Return
        IsValidating = True
        Try

        Refs.UseTaxYearEnd = mainMenu.UseTaxYrEnd

        ' Maps the chosen year to a four-character code, for example 2019 gives "1819". Any other
        ' year leaves EPS_YEAR at its previous value.
        If (mainMenu.optTaxYear = 2019) Then
            Refs.EPS_YEAR = "1819"
        End If

        If (mainMenu.optTaxYear = 2020) Then
            Refs.EPS_YEAR = "1920"
        End If
        If (mainMenu.optTaxYear = 2021) Then
            Refs.EPS_YEAR = "2021"
        End If

        Refs.Validate(ProgressBar1, Label1)


        ' Resets the progress display once Validate returns.
        Label1.Text = ""
        ProgressBar1.Value = ProgressBar1.Minimum

        Finally
            IsValidating = False
        End Try
    End Sub

    Private Sub SubmitEPS()
        ' Submits only when Licensing.CheckTest returns True. It passes no label or form and True
        ' for the last argument, while EXBMenu passes its label, itself and False.
        If Licensing.CheckTest() Then
            Refs.SubmitData(ProgressBar1, Nothing, Nothing, True)
        End If

    End Sub


    Private Sub ViewEPSRec()
        Refs.ViewRec(False)
    End Sub
End Class
