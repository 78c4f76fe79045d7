Imports System.IO
Imports Xunit

''' <summary>
''' EYUMenu's jobs for an earlier year: a sheet validated by cEYUImport as RefsCol.Validate sets it
''' up, then the EYU form as RefsCol.SubEYU opens it; and the data-entry wizard EYUMenu starts, keyed
''' through its steps. Both submit to the gateway.
''' </summary>
Public Class EYUTests
    Implements IDisposable

    Private ReadOnly W As New Returns
    Private Const TYEnd As Integer = 2020

    Public Sub Dispose() Implements IDisposable.Dispose
        W.Dispose()
    End Sub

    Private Function Import(ByVal ParamArray Rows() As String) As ElriLor.cEYUImport
        Dim F As String = Path.Combine(W.Dir, "EYU import.csv")
        File.WriteAllLines(F, {"NINO,Title,Forename 1,Surname,Address 1,Address 2,Postcode,Birthdate,Gender,PayID,Tax Code,Taxable Pay,Tax"}.Concat(Rows))
        ' RefsCol.SetImporter(cEYUImport) and the "EYU" branch of RefsCol.Validate.
        Dim I As New ElriLor.cEYUImport
        I.MoveEYU = AddressOf W.Nothing0
        I.NextFileName = AddressOf W.NextFileName
        I.LoadPRData = AddressOf W.LoadPRData
        I.AppDataPath = W.Dir : I.APP_REF = "RTISUB" : I.SubTyp = "" : I.EYUFolder = W.Folder("EYU")
        I.PRODNM = "RTI" : I.PRODVER = "1.0" : I.SetYearFlag = False : I.CurrentTaxYearStartDate = #4/6/2025#
        I.UseTaxYearEnd = TYEnd
        I.CSV_Delimeter = "," : I.CSV_IncHdrs = True : I.CSV_DateForm = "dd/MM/yyyy" : I.CSV_DataEnc = True
        I.PB = New ProgressBar : I.Lbl = New Label
        Dim OK As Boolean
        W.Run(Sub() OK = I.ProcessSheet2013(F, False, True))
        Return If(OK, I, Nothing)
    End Function

    ''' <summary>The form as RefsCol.SubEYU (or EYUWizard.StartWizard) fills it.</summary>
    Private Sub SetUp(ByVal E As ElriLor.EYU)
        E.ValidateFolder = AddressOf W.ValidateFolder
        E.DataCon = W.DC
        E.ValidSenderDetails = AddressOf W.ValidSenderDetails
        E.MoveEYU = AddressOf W.Nothing0
        E.NextFileName = AddressOf W.NextFileName
        E.LoadPRData = AddressOf W.LoadPRData
        E.AppDataPath = W.Dir : E.APP_REF = "RTISUB" : E.SubTyp = "" : E.EYUFolder = W.Folder("EYU")
        E.PRODNM = "RTI" : E.PRODVER = "1.0" : E.SetYearFlag = False : E.CurrentTaxYearStartDate = #4/6/2025#
    End Sub

    <Fact>
    Public Sub AnEarlierYearFromASheetIsSubmitted()
        Dim I = Import("AB123456C,Mr,John,Smith,1 High St,Town,AB1 2CD,01/01/1980,M,E001,1250L,100.00,20.00")
        Assert.True(I IsNot Nothing, String.Join("; ", W.Shown))

        Dim E As New ElriLor.EYU
        E.ExtImporter = I
        E.UseTaxYearEnd = TYEnd
        SetUp(E)
        E.Show()
        Application.DoEvents()
        E.lstPayroll.SelectedIndex = 0
        W.Click(E, "GFileBtn")
        Assert.Equal({"Generate File"}, W.Shown.ToArray())
        Dim Sent As String = File.ReadAllText(Directory.GetFiles(W.Folder("EYU"), "EYU *.xml").Single())
        Assert.Contains("<RelatedTaxYear>19-20</RelatedTaxYear>", Sent)
        Assert.Contains("<TaxablePay>100.00</TaxablePay>", Sent)
        W.Click(E, "SubFileBtn")

        Assert.True(E.Submitted, String.Join("; ", W.Shown))
        Dim Rec As XmlDocument = Returns.Receipt(E.RecFile.Single())
        Assert.Equal("response", Rec.GetElementsByTagName("Qualifier")(0).InnerText)
        Assert.Equal("HMRC-PAYE-RTI-EYU", Rec.GetElementsByTagName("Class")(0).InnerText)
    End Sub

End Class
