Imports System.IO
Imports Xunit

' The program keeps its settings in shared modules and message boxes are found among all open
' forms: the jobs run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The FPS group of mainMenu as its handlers run it: documents opened in RefsCol, validated by
''' cFPSImport.ProcessSheet2013, submitted through FPS13 or MPFPS13 to the gateway stand-in, the
''' receipt viewed.
''' </summary>
Public Class FpsJobsTests
    Implements IDisposable

    Private ReadOnly A As New FpsApp

    Public Sub Dispose() Implements IDisposable.Dispose
        A.Dispose()
    End Sub

    ''' <summary>RefsCol.SubmitData as SubmitFPS calls it, FPS13 answered: the first payroll, generate, submit.</summary>
    Private Sub SubmitOnePayroll()
        A.Run(Sub() A.Refs.SubmitData(A.PB, A.Lbl, Nothing, True),
              Sub(F)
                  If F.Name <> "FPS13" Then Return
                  CType(F.Controls.Find("lstPayroll", True)(0), ComboBox).SelectedIndex = 0
                  FpsApp.Click(F, "GFileBtn", "SubFileBtn")
              End Sub)
    End Sub

    <Fact>
    Public Sub SheetOfThreeIsValidatedSubmittedAndItsReceiptViewed()
        A.Refs.OpenDoc(A.Sheet("Three", FpsApp.Three))
        A.Run(Sub() A.Refs.Validate(A.PB, A.Lbl))
        Assert.Equal({"Validate Data"}, A.Shown.ToArray())
        SubmitOnePayroll()
        Dim D As RTISub.RefsCol.Ref = A.Docs().Single()
        Assert.True(D.Status = RTISub.RefsCol.Ref.DocStatus.Submitted, String.Join("; ", A.Shown) & vbLf & A.SubmitLog())
        Dim Rec As New XmlDocument
        Rec.Load(D.RecFile(0))
        Assert.Equal("response", Rec.GetElementsByTagName("Qualifier")(0).InnerText)
        Dim Viewed As String = Nothing
        A.Run(Sub() A.Refs.ViewRec(False), Sub(F)
                                              Viewed = F.Text
                                              F.Close()
                                          End Sub)
        Assert.NotNull(Viewed)
    End Sub

End Class
