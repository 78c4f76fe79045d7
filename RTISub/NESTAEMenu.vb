''' <summary>
''' A form with two parallel sets of buttons, each driving one RefsCol document workflow:
''' RefsUpdConts handles update-contribution schedules with type "NESTAE", and RefsEnrEmp handles
''' enrolments with type "NESTEE". Each click handler calls a private routine that sets the
''' collection's Typ where needed and then hands the create, open, validate, submit or view work to
''' that collection. Neither field is created here, and each routine dereferences its field without
''' a check. Both open routines share one open-file dialog on mainMenu and choose the loader by file
''' extension. Validation and submission report through the form's single ProgressBar1 and Label1.
''' </summary>
Public Class NESTAEMenu
    ''' <summary>
    ''' Schedule collection; it must be assigned from outside before any schedule button is clicked.
    ''' </summary>
    Public RefsUpdConts As RefsCol
    ''' <summary>
    ''' Enrolment collection, with the same requirement to be assigned before use.
    ''' </summary>
    Public RefsEnrEmp As RefsCol

    Private Sub NESTAENewDocBtn_Click(sender As Object, e As EventArgs) Handles UpdContNewDocBtn.Click
        NewUpdContSchDoc()
    End Sub

    Private Sub NESTAEExsDocBtn_Click(sender As Object, e As EventArgs) Handles UpdContExsDocBtn.Click
        ExistUpdContSch()
    End Sub

    Private Sub NESTAEValidateBtn_Click(sender As Object, e As EventArgs) Handles UpdContValidateBtn.Click
        ValidUpdContsch()
    End Sub

    Private Sub NESTAESubmitBtn_Click(sender As Object, e As EventArgs) Handles UpdContSubmitBtn.Click
        ' The button stays disabled while the synchronous submit runs, which blocks a second
        ' submission from repeated clicks. If SubmitUpdContSch throws, the re-enable below is
        ' skipped and the button stays disabled.
        UpdContSubmitBtn.Enabled = False
        SubmitUpdContSch()
        UpdContSubmitBtn.Enabled = True
    End Sub

    Private Sub UpdContResponseBtn_Click(sender As Object, e As EventArgs) Handles UpdContResponseBtn.Click
        ViewUpdContResp()
    End Sub

    Private Sub UpdContViewSubBtn_Click(sender As Object, e As EventArgs) Handles UpdContViewSubBtn.Click
        ViewUpdContSub()
    End Sub

    Private Sub UpdContViewExcBtn_Click(sender As Object, e As EventArgs) Handles UpdContViewExcBtn.Click
        ViewUpdContExc()
    End Sub

    Private Sub NewUpdContSchDoc()
        Dim DFol As String = "DOCS"
        ' The document is created only when ValidateFolder returns True for the "DOCS" folder key.
        If RTI.ValidateFolder(DFol, "New Document") Then
            Me.Cursor = Cursors.WaitCursor
            ' Typ is set before NewDoc so that NewDoc works with the NESTAE type.
            RefsUpdConts.Typ = "NESTAE"
            RefsUpdConts.NewDoc()
            Me.Cursor = Cursors.Default
        End If
    End Sub

    Private Sub ExistUpdContSch()
        Dim fn As String = ""
        RefsUpdConts.Typ = "NESTAE"
        ' This dialog is also used by ExistEnrEmp, so every option is set again here rather than
        ' relying on its earlier state.
        With mainMenu.NESTAECDGOpen
            .AddExtension = True
            .CheckFileExists = True
            .Multiselect = False
            .DefaultExt = My.Application.DefExt
            .Filter = My.Application.FilterTextNoXML(True)
            .FilterIndex = My.Application.FilterIndexNoXML(True)
        End With

        If (mainMenu.NESTAECDGOpen.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
            fn = mainMenu.NESTAECDGOpen.FileName
            Me.Cursor = Cursors.WaitCursor
            ' The extension check ignores case. For example, "data.XML" goes to OpenXMLDoc,
            ' "data.csv" goes to OpenCSVDoc, and any other extension falls through to OpenDoc.
            If mainMenu.NESTAECDGOpen.FileName.EndsWith(".xml", StringComparison.OrdinalIgnoreCase) Then
                RefsUpdConts.OpenXMLDoc(fn)
            ElseIf mainMenu.NESTAECDGOpen.FileName.EndsWith(".csv", StringComparison.OrdinalIgnoreCase) Then
                RefsUpdConts.OpenCSVDoc(fn)
            Else
                RefsUpdConts.OpenDoc(fn)
            End If
            Me.Cursor = Cursors.Default
        End If
    End Sub

    Private Sub ValidUpdContsch()
        ' Validate reports through the shared bar and label. Both are reset afterwards so the next
        ' operation starts with an empty label and the bar at its minimum.
        RefsUpdConts.Validate(ProgressBar1, Label1)
        Label1.Text = ""
        ProgressBar1.Value = ProgressBar1.Minimum
    End Sub

    Private Sub SubmitUpdContSch()
        ' Submission happens only when Licensing.CheckTest returns True. Otherwise the click has
        ' no effect.
        If Licensing.CheckTest() Then
            RefsUpdConts.SubmitData(ProgressBar1, Label1, Nothing, True)
        End If
    End Sub

    Private Sub ViewUpdContResp()
        RefsUpdConts.ViewRec(True)
    End Sub

    Private Sub ViewUpdContSub()
        RefsUpdConts.ViewSub(True)
    End Sub

    Private Sub ViewUpdContExc()
        ' The NESTMods.NEST_UpdateContSchedule value selects the exceptions for this set, while
        ' the enrolment set passes NEST_EnrolWrkr instead.
        RefsUpdConts.ViewExceptions(NESTMods.NEST_UpdateContSchedule)
    End Sub

    ''' <summary>
    ''' Enrolment counterpart of NewUpdContSchDoc, differing only in the collection it uses and the
    ''' "NESTEE" type.
    ''' </summary>
    Private Sub NewEnrEmp()
        Dim DFol As String = "DOCS"
        If RTI.ValidateFolder(DFol, "New Document") Then
            Me.Cursor = Cursors.WaitCursor
            RefsEnrEmp.Typ = "NESTEE"
            RefsEnrEmp.NewDoc()
            Me.Cursor = Cursors.Default
        End If
    End Sub

    Private Sub ExistEnrEmp()
        Dim fn As String = ""
        RefsEnrEmp.Typ = "NESTEE"
        ' Reuses the schedule set's NESTAECDGOpen dialog, so the options are set again before
        ' showing it.
        With mainMenu.NESTAECDGOpen
            .AddExtension = True
            .CheckFileExists = True
            .Multiselect = False
            .DefaultExt = My.Application.DefExt
            .Filter = My.Application.FilterTextNoXML(True)
            .FilterIndex = My.Application.FilterIndexNoXML(True)
        End With

        If (mainMenu.NESTAECDGOpen.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
            fn = mainMenu.NESTAECDGOpen.FileName
            Me.Cursor = Cursors.WaitCursor
            If mainMenu.NESTAECDGOpen.FileName.EndsWith(".xml", StringComparison.OrdinalIgnoreCase) Then
                RefsEnrEmp.OpenXMLDoc(fn)
            ElseIf mainMenu.NESTAECDGOpen.FileName.EndsWith(".csv", StringComparison.OrdinalIgnoreCase) Then
                RefsEnrEmp.OpenCSVDoc(fn)
            Else
                RefsEnrEmp.OpenDoc(fn)
            End If
            Me.Cursor = Cursors.Default
        End If
    End Sub

    Private Sub ValidEnrEmp()
        RefsEnrEmp.Validate(ProgressBar1, Label1)
        Label1.Text = ""
        ProgressBar1.Value = ProgressBar1.Minimum
    End Sub

    Private Sub SubmitEnrEmp()
        If Licensing.CheckTest() Then
            RefsEnrEmp.SubmitData(ProgressBar1, Label1, Nothing, True)
        End If
    End Sub

    Private Sub ViewEnrEmpResp()
        RefsEnrEmp.ViewRec(True)
    End Sub

    Private Sub ViewEnrEmpSub()
        RefsEnrEmp.ViewSub(True)
    End Sub

    Private Sub ViewEnrEmpExce()
        RefsEnrEmp.ViewExceptions(NESTMods.NEST_EnrolWrkr)
    End Sub

    Private Sub EnrEmpNewDocBtn_Click(sender As Object, e As EventArgs) Handles EnrEmpNewDocBtn.Click
        NewEnrEmp()
    End Sub

    Private Sub EnrEmpExsDocBtn_Click(sender As Object, e As EventArgs) Handles EnrEmpExsDocBtn.Click
        ExistEnrEmp()
    End Sub

    Private Sub EnrEmpValidateBtn_Click(sender As Object, e As EventArgs) Handles EnrEmpValidateBtn.Click
        ValidEnrEmp()
    End Sub

    Private Sub EnrEmpSubmitBtn_Click(sender As Object, e As EventArgs) Handles EnrEmpSubmitBtn.Click
        ' Uses the same disable, submit and re-enable sequence as the schedule submit button, and
        ' it has the same outcome if the submit throws.
        EnrEmpSubmitBtn.Enabled = False
        SubmitEnrEmp()
        EnrEmpSubmitBtn.Enabled = True
    End Sub

    Private Sub EnrEmpResponseBtn_Click(sender As Object, e As EventArgs) Handles EnrEmpResponseBtn.Click
        ViewEnrEmpResp()
    End Sub

    Private Sub EnrEmpViewSubBtn_Click(sender As Object, e As EventArgs) Handles EnrEmpViewSubBtn.Click
        ViewEnrEmpSub()
    End Sub

    Private Sub EnrEmpViewExcBtn_Click(sender As Object, e As EventArgs) Handles EnrEmpViewExcBtn.Click
        ViewEnrEmpExce()
    End Sub
End Class
