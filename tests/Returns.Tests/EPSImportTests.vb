Imports System.IO
Imports Xunit

''' <summary>
''' EPSMenu's import route: the sheet validated by cEPSBulkImport as RefsCol.Validate sets it up,
''' then MEPS as RefsCol.SubEPS opens it: generate one EPS per payroll and submit them to the gateway.
''' </summary>
Public Class EPSImportTests
    Implements IDisposable

    Private ReadOnly W As New Returns

    Public Sub Dispose() Implements IDisposable.Dispose
        W.Dispose()
    End Sub

    Private Function Import(ByVal ParamArray Rows() As String) As cEPSBulkImportRun
        Dim F As String = Path.Combine(W.Dir, "EPS import.csv")
        File.WriteAllLines(F, {"PayeRef,TaxYearEndDate,TaxMonth,SMPRecoveredYTD,NICCompensationOnSMPYTD,CISDeductionsSufferedYTD"}.Concat(Rows))
        ' RefsCol.SetImporter(cEPSBulkImport) and the "EPS" branch of RefsCol.Validate.
        Dim I As New ElriLor.cEPSBulkImport(W.DC)
        I.MoveEPS = AddressOf W.Nothing0
        I.NextFileName = AddressOf W.NextFileName
        I.LoadPRData = AddressOf W.LoadPRData
        I.AppDataPath = W.Dir : I.APP_REF = "RTISUB" : I.SubTyp = "" : I.EPSFolder = W.Folder("EPS")
        I.PRODNM = "RTI" : I.PRODVER = "1.0" : I.SetYearFlag = False : I.CurrentTaxYearStartDate = #4/6/2025#
        I.PayrollIDLookup = W.DC.PopulatePRList(Nothing)
        I.CSV_Delimeter = "," : I.CSV_IncHdrs = True : I.CSV_DateForm = "dd/MM/yyyy" : I.CSV_DataEnc = True
        I.PB = New ProgressBar : I.Lbl = New Label
        I.EPS_YEAR = ""
        Dim OK As Boolean
        W.Run(Sub() OK = I.ProcessSheet2013(F, False, True, False))
        Return New cEPSBulkImportRun With {.Importer = I, .OK = OK}
    End Function

    Private Class cEPSBulkImportRun
        Public Importer As ElriLor.cEPSBulkImport
        Public OK As Boolean
    End Class

    ''' <summary>The tax month today falls in, and its tax year's end, so the month may be reported now.</summary>
    Private Shared Function ThisMonth(ByRef YearEnd As String) As String
        Dim D As Date = Today.AddDays(-5)
        YearEnd = "05/04/" & If(D.Month >= 4, D.Year + 1, D.Year)
        Return CStr((D.Month + 8) Mod 12 + 1)
    End Function

    <Fact>
    Public Sub TwoPayrollsMonthsAreGeneratedAndSubmitted()
        Dim YE As String = ""
        Dim TM As String = ThisMonth(YE)
        Dim R = Import("123/AB45678," & YE & "," & TM & ",1500.00,45.00,", "456/CD12345," & YE & "," & TM & ",,,250.00")
        Assert.True(R.OK, String.Join("; ", W.Shown))

        ' RefsCol.SubEPS
        Dim M As New ElriLor.MEPS
        M.ExtImporter = R.Importer
        M.ValidateIRMark = True
        M.ValidateFolder = AddressOf W.ValidateFolder
        M.DataCon = W.DC
        M.ValidSenderDetails = AddressOf W.ValidSenderDetails
        M.MoveEPS = AddressOf W.Nothing0
        M.NextFileName = AddressOf W.NextFileName
        M.LoadPRData = AddressOf W.LoadPRData
        M.AppDataPath = W.Dir : M.APP_REF = "RTISUB" : M.SubTyp = "" : M.EPSFolder = W.Folder("EPS")
        M.PRODNM = "RTI" : M.PRODVER = "1.0" : M.SetYearFlag = False : M.CurrentTaxYearStartDate = #4/6/2025#
        M.Show()
        Application.DoEvents()
        W.Click(M, "SABtn")
        W.Click(M, "GFileBtn")
        Assert.Equal({"Generate File"}, W.Shown.ToArray())
        ' Each payroll's figures went into its own EPS.
        Dim Sent = Directory.GetFiles(W.Folder("EPS"), "EPS *.xml").Select(Function(F) File.ReadAllText(F)).ToArray()
        Assert.Single(Sent.Where(Function(X) X.Contains("<PayeRef>AB45678</PayeRef>") AndAlso X.Contains("<SMPRecovered>1500.00</SMPRecovered>") AndAlso X.Contains("<TaxMonth>" & TM & "</TaxMonth>")))
        Assert.Single(Sent.Where(Function(X) X.Contains("<PayeRef>CD12345</PayeRef>") AndAlso X.Contains("<CISDeductionsSuffered>250.00</CISDeductionsSuffered>")))
        W.Click(M, "SubFileBtn")
        M.Close()

        Assert.True(M.Submitted, String.Join("; ", W.Shown))
        Assert.Equal(2, M.RecFile.Length)
        ' Each receipt is an accepted response carrying the mark of one of the generated files.
        Dim Marks = M.RecFile.Select(Function(RF) Returns.Receipt(RF)).Select(Function(Rec) If(Rec.GetElementsByTagName("Qualifier")(0).InnerText = "response", Rec.GetElementsByTagName("IRmarkReceipt")(0).InnerText, "")).ToArray()
        Assert.All(R.Importer.GenIRMark, Sub(G) Assert.Single(Marks.Where(Function(T) T.EndsWith(G))))
    End Sub

    <Fact>
    Public Sub ABadTaxMonthIsReported()
        Dim YE As String = ""
        ThisMonth(YE)
        Dim R = Import("123/AB45678," & YE & ",13,1500.00,45.00,")
        Assert.False(R.OK)
        Assert.Contains(W.Shown, Function(S) S.Contains("Tax Month"))
    End Sub

End Class
