Imports System.IO
Imports System.Reflection
Imports Xunit

''' <summary>
''' Expenses and benefits as 008's own program sends them, on its own start state: Import File
''' takes the file into mainMenu's RefsCol (ExistEnBDoc), Submit Data goes behind its licence check
''' (RefsCol.SubmitData: cBENSImport reads the file again, the EXB form generates and submits it),
''' and View Receipt shows what the gateway sent back.
''' </summary>
Public Class ElreVexTests
    Implements IDisposable

    Private ReadOnly W As New Returns("ElreVex")

    Public Sub Dispose() Implements IDisposable.Dispose
        W.Dispose()
    End Sub

    ''' <summary>Picks R when F is the dialog that asks which open file is meant.</summary>
    Private Shared Function Choose(ByVal F As Form, ByVal R As ElreVex.RefsCol.Ref) As Boolean
        If F.GetType().Name <> "SelectFile" Then Return False
        F.Controls.OfType(Of ListView).Single().Items(R.Key).Selected = True
        CType(F.AcceptButton, Button).PerformClick()
        Return True
    End Function

    <Fact>
    Public Sub AnEXBFileIsSubmittedFrom008AndItsReceiptIsViewed()
        Dim M As Form = Activator.CreateInstance(Returns.Friendly("ElreVex.mainMenu"), True)
        M.Show()
        Dim Refs As ElreVex.RefsCol = M.GetType().GetField("Refs", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(M)
        ' Import File (ExistEnBDoc) for an .xml file; two files make Submit Data ask which one.
        Refs.UseTaxYearEnd = M.GetType().GetProperty("UseTaxYrEnd").GetValue(M)
        Refs.Typ = "BENS"
        Dim Bad = Refs.OpenXMLDoc(EXBTests.EXBFile(W, "", "NoPeriodEnd.xml"))
        Dim R = Refs.OpenXMLDoc(EXBTests.EXBFile(W))
        Dim Sent As String = ""
        ' Submit Data (SubmitBENS) behind its licence check, which refuses here: first the file
        ' with no period end, which the importer refuses, then the good one.
        For Each Chosen In {Bad, R}
            W.Run(Sub() Refs.SubmitData(New ProgressBar, New Label, M, False),
                  Sub(F As Form)
                      If Choose(F, Chosen) Then Return
                      Returns.Press(F, "GFileBtn")
                      Sent = W.Made("EXB").Single()
                      Returns.Press(F, "SubFileBtn")
                      F.Close()
                  End Sub)
        Next
        Assert.Equal(ElreVex.RefsCol.Ref.DocStatus.Errored, Bad.Status)
        Assert.Equal(ElreVex.RefsCol.Ref.DocStatus.Submitted, R.Status)
        Assert.Contains("<SenderID>ISV123</SenderID>", Sent)

        ' View Receipt (ViewBENSRec) shows the receipt the form kept.
        Dim Viewed As String = ""
        W.Run(Sub() Refs.ViewRec(False), Sub(F As Form)
                                             If Choose(F, R) Then Return
                                             Viewed = F.Controls.OfType(Of TabControl).Single().TabPages(0).Controls(0).Text
                                             F.Close()
                                         End Sub)
        M.Close()
        Assert.Contains("HMRC has received the IR-PAYE-EXB document", Viewed)
    End Sub

End Class
