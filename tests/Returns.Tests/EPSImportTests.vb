Imports System.IO
Imports Xunit

''' <summary>
''' mainMenu's EPS import (mnuEPSImport opens EPSMenu on its RefsCol): the sheet taken in as a CSV
''' file (RefsCol.OpenCSVDoc and its options dialog, as the menu's Import File does for a .csv),
''' Validate (RefsCol.Validate with cEPSBulkImport) and Submit behind its licence check
''' (RefsCol.SubmitData, SubEPS's form): one EPS per payroll, each sent to the gateway.
''' </summary>
Public Class EPSImportTests
    Implements IDisposable

    Private ReadOnly W As New Returns

    Public Sub Dispose() Implements IDisposable.Dispose
        W.Dispose()
    End Sub

    ''' <summary>The tax month today falls in, and its tax year's end, so the month may be reported now.</summary>
    Private Shared Function ThisMonth(ByRef YearEnd As String) As String
        Dim D As Date = Today.AddDays(-5)
        YearEnd = "05/04/" & If(D.Month >= 4, D.Year + 1, D.Year)
        Return CStr((D.Month + 8) Mod 12 + 1)
    End Function

    ''' <summary>The files generated.</summary>
    Private Sent() As String

    ''' <summary>An EPS file taken in instead of the rows (RefsCol.OpenXMLDoc, as Import File does for a .xml).</summary>
    Private Xml As String

    ''' <summary>Runs the EPS menu on the rows; Submit is pressed when the rows were validated. Returns the document.</summary>
    Private Function Run(ByVal ParamArray Rows() As String) As RTISub.RefsCol.Ref
        Dim F As String = W.Write("EPS import.csv", String.Join(vbCrLf, {"PayeRef,TaxYearEndDate,TaxMonth,SMPRecoveredYTD,NICCompensationOnSMPYTD,CISDeductionsSufferedYTD"}.Concat(Rows)))
        Dim Main As Form = Activator.CreateInstance(Returns.Friendly("RTISub.mainMenu"), True)
        Dim R As RTISub.RefsCol.Ref = Nothing
        W.Run(Sub() CType(Main.GetType().GetProperty("mnuEPSImport", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(Main), ToolStripMenuItem).PerformClick(),
              Sub(D As Form)
                  Select Case D.Name
                      Case "EPSMenu"
                          Dim Refs As RTISub.RefsCol = D.GetType().GetField("Refs").GetValue(D)
                          Refs.Typ = "EPS"
                          R = If(Xml Is Nothing, Refs.OpenCSVDoc(F), Refs.OpenXMLDoc(W.Write("EPS import.xml", Xml)))
                          Returns.Press(D, "EPSValidateBtn")
                          If R.Status = RTISub.RefsCol.Ref.DocStatus.Validated Then Refs.SubmitData(New ProgressBar, Nothing, Nothing, True)
                          D.Close()
                      Case "CSVProps"
                          Returns.Press(D, "NextBtn")
                      Case Else
                          Returns.Press(D, "SABtn")
                          Returns.Press(D, "GFileBtn")
                          Sent = W.Made("EPS")
                          Returns.Press(D, "SubFileBtn")
                          D.Close()
                  End Select
              End Sub)
        Return R
    End Function

    <Fact>
    Public Sub TwoPayrollsMonthsAreGeneratedAndSubmitted()
        Dim YE As String = ""
        Dim TM As String = ThisMonth(YE)
        Dim R = Run("123/AB45678," & YE & "," & TM & ",1500.00,45.00,", "456/CD12345," & YE & "," & TM & ",,,250.00")

        Assert.Equal({"Validate Data", "Generate File"}, W.Shown.ToArray())
        ' Each payroll's figures went into its own EPS.
        Assert.Single(Sent.Where(Function(X) X.Contains("<PayeRef>AB45678</PayeRef>") AndAlso X.Contains("<SMPRecovered>1500.00</SMPRecovered>") AndAlso X.Contains("<TaxMonth>" & TM & "</TaxMonth>")))
        Assert.Single(Sent.Where(Function(X) X.Contains("<PayeRef>CD12345</PayeRef>") AndAlso X.Contains("<CISDeductionsSuffered>250.00</CISDeductionsSuffered>")))
        Assert.Equal(RTISub.RefsCol.Ref.DocStatus.Submitted, R.Status)
        Assert.Equal(2, R.RecFile.Length)
        ' Each receipt is an accepted response carrying the mark of one of the generated files.
        Dim Marks = R.RecFile.Select(Function(RF) Returns.Receipt(RF)).Select(Function(Rec) If(Rec.GetElementsByTagName("Qualifier")(0).InnerText = "response", Rec.GetElementsByTagName("IRmarkReceipt")(0).InnerText, "")).ToArray()
        Assert.All(R.EPSImporter.GenIRMark, Sub(G) Assert.Single(Marks.Where(Function(T) T.EndsWith(G))))
    End Sub

    <Fact>
    Public Sub AnXmlFilesOneDigitPenceAreSentAsTens()
        Dim YE As String = ""
        Dim TM As String = ThisMonth(YE)
        Dim EY As Integer = CInt(Right(YE, 4))
        Xml = "<EmployerPaymentSummary><EmpRefs><OfficeNo>123</OfficeNo><PayeRef>AB45678</PayeRef></EmpRefs><RelatedTaxYear>" &
              ((EY - 1) Mod 100).ToString("00") & "-" & (EY Mod 100).ToString("00") & "</RelatedTaxYear><RecoverableAmountsYTD><TaxMonth>" & TM &
              "</TaxMonth><SMPRecovered>12.5</SMPRecovered></RecoverableAmountsYTD></EmployerPaymentSummary>"
        Run()
        Assert.Contains("<SMPRecovered>12.50</SMPRecovered>", Sent.Single())
    End Sub

    <Fact>
    Public Sub ABadTaxMonthIsReported()
        Dim YE As String = ""
        ThisMonth(YE)
        Dim R = Run("123/AB45678," & YE & ",13,1500.00,45.00,")
        Assert.Equal(RTISub.RefsCol.Ref.DocStatus.Errored, R.Status)
        Assert.Contains(W.Shown, Function(S) S.Contains("Tax Month"))
    End Sub

End Class
