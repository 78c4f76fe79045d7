''' <summary>
''' RTI Submissions > Submission History of 017's main window, answered as a person would: the
''' first payroll's newest submission selected and View Submission pressed.
''' </summary>
Public Module History
    ''' <summary>
    ''' The text the viewer showed for the submitted document, or Nothing when no viewer opened.
    ''' Run is the test's own (it notes and closes message boxes and hands it the dialogs).
    ''' </summary>
    Public Function ViewSubmission(ByVal Run As Action(Of Action, Action(Of Form))) As String
        Dim Main As Form = Activator.CreateInstance(Type.GetType("RTISub.mainMenu, RTISub", True), True)
        Dim Viewed As String = Nothing
        Run(Sub() CType(Main.GetType().GetProperty("SubmissionHistoryToolStripMenuItem", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(Main), ToolStripMenuItem).PerformClick(),
            Sub(D As Form)
                If D.GetType().Name = "SubHist" Then
                    D.Controls.OfType(Of ListView)().Single().Items(0).Selected = True
                    D.BeginInvoke(Sub()
                                      D.Controls.OfType(Of Button)().Single(Function(B) B.Text = "View Submission").PerformClick()
                                      D.Close()
                                  End Sub)
                Else
                    Viewed = D.Controls.OfType(Of TabControl)().Single().TabPages(0).Controls(0).Text
                    D.Close()
                End If
            End Sub)
        Main.Dispose()
        Return Viewed
    End Function
End Module
