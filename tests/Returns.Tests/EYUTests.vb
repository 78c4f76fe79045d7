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
    ''' <summary>The last year EYUMenu's tax-year list offers (2017-18).</summary>
    Private Const TYEnd As Integer = 2018

    Public Sub Dispose() Implements IDisposable.Dispose
        W.Dispose()
    End Sub

    ''' <summary>The rows written to a workbook's first sheet under the template's headings, as the user keys them.</summary>
    Private Function Import(ByVal ParamArray Rows() As String) As ElriLor.cEYUImport
        Dim F As String = Path.Combine(W.Dir, "EYU import.xlsx")
        Dim XL As New Microsoft.Office.Interop.Excel.Application
        Dim WB As Microsoft.Office.Interop.Excel.Workbook = XL.Workbooks.Add()
        Dim WS As Microsoft.Office.Interop.Excel.Worksheet = WB.Worksheets(1)
        Dim Lines = {"NINO,Title,Forename 1,Surname,Address 1,Address 2,Postcode,Birthdate,Gender,PayID,Tax Code,Taxable Pay,Tax"}.Concat(Rows).ToArray()
        For R As Integer = 0 To Lines.Length - 1
            Dim Cells() As String = Lines(R).Split(","c)
            For C As Integer = 0 To Cells.Length - 1
                ' A date keyed into a cell is held as a date: its day number, shown in a date format.
                If Cells(C) Like "##/##/####" Then
                    WS.Cells(R + 1, C + 1).Value = CDate(Cells(C)).ToOADate()
                    WS.Cells(R + 1, C + 1).NumberFormat = "dd/mm/yyyy"
                Else
                    WS.Cells(R + 1, C + 1).Value = Cells(C)
                End If
            Next
        Next
        WB.SaveAs(F)
        WB.Close(False)
        XL.Quit()
        ' RefsCol.SetImporter(cEYUImport) and the "EYU" branch of RefsCol.Validate.
        Dim I As New ElriLor.cEYUImport
        I.MoveEYU = AddressOf W.Nothing0
        I.NextFileName = AddressOf W.NextFileName
        I.LoadPRData = AddressOf W.LoadPRData
        I.AppDataPath = W.Dir : I.APP_REF = "RTISUB" : I.SubTyp = "" : I.EYUFolder = W.Folder("EYU")
        I.PRODNM = "RTI" : I.PRODVER = "1.0" : I.SetYearFlag = False : I.CurrentTaxYearStartDate = #4/6/2025#
        I.UseTaxYearEnd = TYEnd
        I.Sheet = 1
        I.PB = New ProgressBar : I.Lbl = New Label
        Dim OK As Boolean
        W.Run(Sub() OK = I.ProcessSheet2013(F, False, False))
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
        Assert.Contains("<RelatedTaxYear>17-18</RelatedTaxYear>", Sent)
        Assert.Contains("<TaxablePay>100.00</TaxablePay>", Sent)
        W.Click(E, "SubFileBtn")

        Assert.True(E.Submitted, String.Join("; ", W.Shown))
        Dim Rec As XmlDocument = Returns.Receipt(E.RecFile.Single())
        Assert.Equal("response", Rec.GetElementsByTagName("Qualifier")(0).InnerText)
        Assert.Equal("HMRC-PAYE-RTI-EYU", Rec.GetElementsByTagName("Class")(0).InnerText)
    End Sub

    Private Shared Sub SetText(ByVal F As Form, ByVal ParamArray NameValue() As String)
        For i As Integer = 0 To NameValue.Length - 1 Step 2
            F.Controls.Find(NameValue(i), True)(0).Text = NameValue(i + 1)
        Next
    End Sub

    Private Shared Sub Press(ByVal F As Form, ByVal Name As String)
        CType(F.Controls.Find(Name, True)(0), Button).PerformClick()
    End Sub

    <Fact>
    Public Sub AnEarlierYearKeyedThroughTheWizardIsSubmitted()
        ' EYUMenu.DataEntryBtn_Click
        Dim Wiz As New ElriLor.EYUWizard(W.Dir & "\")
        Wiz.MoveEYU = AddressOf W.Nothing0
        Wiz.NextFileName = AddressOf W.NextFileName
        Wiz.LoadPRData = AddressOf W.LoadPRData
        Wiz.UseTaxYearEnd = TYEnd
        Wiz.DCon = W.DC
        Wiz.ValidateFolder = AddressOf W.ValidateFolder
        Wiz.ValidSenderDetails = AddressOf W.ValidSenderDetails
        Wiz.fAppDataPath = W.Dir : Wiz.fAPP_REF = "RTISUB" : Wiz.fSubTyp = "" : Wiz.fEYUFolder = W.Folder("EYU")
        Wiz.fPRODNM = "RTI" : Wiz.fPRODVER = "1.0" : Wiz.fSetYearFlag = False : Wiz.fCurrentTaxYearStartDate = #4/6/2025#

        Dim Steps As New List(Of String)
        Dim Sent As String = ""
        Dim Res As Boolean
        W.Run(Sub() Res = Wiz.StartWizard(),
              Sub(F As Form)
                  Steps.Add(F.Name)
                  Select Case F.Name
                      Case "WizEmpDets"
                          SetText(F, "Ttl", "Mrs", "Fore1", "Ann", "Surname", "Brown", "DOB", "02/03/1985", "NINO", "ab123456c",
                                  "Add1", "2 Low Rd", "Add2", "Town", "PostCode", "AB1 2CD")
                          ' Gender left empty: Next is refused with a message and the step stays.
                          Press(F, "NextBtn")
                          Assert.True(F.Visible)
                          CType(F, ElriLor.WizEmpDets).Gender = "F"
                      Case "WizPayAndDeds"
                          SetText(F, "taxCode", "1250L", "PTaxPay", "1000.00", "CTaxPay", "1200.00", "ATaxPay", "200.00",
                                  "PTaxDed", "100.00", "CTaxDed", "140.00", "ATaxDed", "40.00")
                          CType(F, ElriLor.WizPayAndDeds).W1M1 = "No"
                      Case "EYU"
                          CType(F, ElriLor.EYU).lstPayroll.SelectedIndex = 0
                          Press(F, "GFileBtn")
                          Sent = File.ReadAllText(Directory.GetFiles(W.Folder("EYU"), "EYU *.xml").Single())
                          Press(F, "SubFileBtn")
                          Return
                  End Select
                  Press(F, "NextBtn")
              End Sub)

        Assert.Equal({"WizEmpDets", "WizPayAndDeds", "WizNIC", "WizStat", "WizLeave", "WizStarter", "EYU"}, Steps.ToArray())
        Assert.Equal({"   Invalid Value", "Generate File"}, W.Shown.ToArray())
        ' What was keyed went into the update.
        Assert.Contains("<NINO>AB123456C</NINO>", Sent)
        Assert.Contains("<Sur>Brown</Sur>", Sent)
        Assert.Contains("<Gender>F</Gender>", Sent)
        Assert.Contains("<TaxablePay>200.00</TaxablePay>", Sent)
        Assert.True(Res)
        Assert.Equal("response", Returns.Receipt(Wiz.RecFile).GetElementsByTagName("Qualifier")(0).InnerText)
    End Sub

End Class
