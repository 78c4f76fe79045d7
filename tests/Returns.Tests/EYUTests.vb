Imports System.IO
Imports Xunit

''' <summary>
''' mainMenu's EYU menu (mnuRetEYU opens EYUMenu on its RefsCol), for the 2017-18 year chosen in its
''' list: a workbook taken in (RefsCol.OpenDoc, as Import File does for a sheet), Validate
''' (RefsCol.Validate with cEYUImport) and Submit behind its licence check (RefsCol.SubmitData,
''' SubEYU's form); and Data Entry, the wizard keyed through its steps. Both submit to the gateway.
''' </summary>
Public Class EYUTests
    Implements IDisposable

    Private ReadOnly W As New Returns

    Public Sub Dispose() Implements IDisposable.Dispose
        W.Dispose()
    End Sub

    ''' <summary>The rows written to a workbook's first sheet under the template's headings, as the user keys them.</summary>
    Private Function Sheet(ByVal ParamArray Rows() As String) As String
        Dim F As String = Path.Combine(W.AppData, "EYU import.xlsx")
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
        Return F
    End Function

    ''' <summary>Opens the EYU menu from a new main window, the year 2017-18 chosen, and hands it and its dialogs to Job.</summary>
    Private Sub EYUMenu(ByVal Job As Action(Of Form))
        Dim Main As Form = Activator.CreateInstance(Returns.Friendly("RTISub.mainMenu"), True)
        W.Run(Sub() CType(Main.GetType().GetProperty("mnuRetEYU", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(Main), ToolStripMenuItem).PerformClick(),
              Sub(D As Form)
                  If D.Name = "EYUMenu" Then
                      Dim TY As ComboBox = D.Controls.Find("cboTY", True)(0)
                      For i As Integer = 0 To TY.Items.Count - 1
                          If CInt(TY.Items(i).GetType().GetProperty("Ref").GetValue(TY.Items(i))) = 2018 Then TY.SelectedIndex = i
                      Next
                  End If
                  Job(D)
              End Sub)
    End Sub

    Private Shared Sub SetText(ByVal F As Form, ByVal ParamArray NameValue() As String)
        For i As Integer = 0 To NameValue.Length - 1 Step 2
            F.Controls.Find(NameValue(i), True)(0).Text = NameValue(i + 1)
        Next
    End Sub

    <Fact>
    Public Sub AnEarlierYearFromASheetIsSubmitted()
        Dim F As String = Sheet("AB123456C,Mr,John,Smith,1 High St,Town,AB1 2CD,01/01/1980,M,E001,1250L,100.00,20.00")
        Dim R As RTISub.RefsCol.Ref = Nothing
        Dim Sent As String = ""
        EYUMenu(Sub(D As Form)
                    Select Case D.Name
                        Case "EYUMenu"
                            Dim Refs As RTISub.RefsCol = D.GetType().GetField("Refs").GetValue(D)
                            Refs.Typ = "EYU"
                            R = Refs.OpenDoc(F)
                            Returns.Press(D, "EYUValidateBtn")
                            If R.Status = RTISub.RefsCol.Ref.DocStatus.Validated Then Refs.SubmitData(New ProgressBar, Nothing, Nothing, True)
                            D.Close()
                        Case Else
                            CType(D.Controls.Find("lstPayroll", True)(0), ListControl).SelectedIndex = 0
                            Returns.Press(D, "GFileBtn")
                            Sent = W.Made("EYU").Single()
                            Returns.Press(D, "SubFileBtn")
                            D.Close()
                    End Select
                End Sub)

        Assert.Equal({"Validate Data", "Generate File"}, W.Shown.ToArray())
        Assert.Contains("<RelatedTaxYear>17-18</RelatedTaxYear>", Sent)
        Assert.Contains("<TaxablePay>100.00</TaxablePay>", Sent)
        Assert.Equal(RTISub.RefsCol.Ref.DocStatus.Submitted, R.Status)
        Dim Rec As XmlDocument = Returns.Receipt(R.RecFile.Single())
        Assert.Equal("response", Rec.GetElementsByTagName("Qualifier")(0).InnerText)
        Assert.Equal("HMRC-PAYE-RTI-EYU", Rec.GetElementsByTagName("Class")(0).InnerText)
    End Sub

    <Fact>
    Public Sub AnEarlierYearKeyedThroughTheWizardIsSubmitted()
        Dim Steps As New List(Of String)
        Dim Sent As String = ""
        Dim RecPth As String = ""
        EYUMenu(Sub(F As Form)
                    Steps.Add(F.Name)
                    Select Case F.Name
                        Case "EYUMenu"
                            Returns.Press(F, "DataEntryBtn")
                            RecPth = F.GetType().GetField("DataEntryRecPth").GetValue(F)
                            F.Close()
                            Return
                        Case "WizEmpDets"
                            SetText(F, "Ttl", "Mrs", "Fore1", "Ann", "Surname", "Brown", "DOB", "02/03/1985", "NINO", "ab123456c",
                                    "Add1", "2 Low Rd", "Add2", "Town", "PostCode", "AB1 2CD")
                            ' Gender left empty: Next is refused with a message and the step stays.
                            Returns.Press(F, "NextBtn")
                            Assert.True(F.Visible)
                            CType(F, ElriLor.WizEmpDets).Gender = "F"
                        Case "WizPayAndDeds"
                            SetText(F, "taxCode", "1250L", "PTaxPay", "1000.00", "CTaxPay", "1200.00", "ATaxPay", "200.00",
                                    "PTaxDed", "100.00", "CTaxDed", "140.00", "ATaxDed", "40.00")
                            CType(F, ElriLor.WizPayAndDeds).W1M1 = "No"
                        Case "EYU"
                            CType(F, ElriLor.EYU).lstPayroll.SelectedIndex = 0
                            Returns.Press(F, "GFileBtn")
                            Sent = W.Made("EYU").Single()
                            Returns.Press(F, "SubFileBtn")
                            Return
                    End Select
                    Returns.Press(F, "NextBtn")
                End Sub)

        Assert.Equal({"EYUMenu", "WizEmpDets", "WizPayAndDeds", "WizNIC", "WizStat", "WizLeave", "WizStarter", "EYU"}, Steps.ToArray())
        Assert.Equal({"   Invalid Value", "Generate File"}, W.Shown.ToArray())
        ' What was keyed went into the update.
        Assert.Contains("<NINO>AB123456C</NINO>", Sent)
        Assert.Contains("<Sur>Brown</Sur>", Sent)
        Assert.Contains("<Gender>F</Gender>", Sent)
        Assert.Contains("<TaxablePay>200.00</TaxablePay>", Sent)
        ' The menu keeps the receipt for View Receipt.
        Assert.Equal("response", Returns.Receipt(RecPth).GetElementsByTagName("Qualifier")(0).InnerText)
    End Sub

    ''' <summary>
    ''' The texts the forms read from their resources: each wizard step's information panel (the steps
    ''' keyed through to the starter step, which shows the employee keyed first), the EPS form as
    ''' mainMenu.SetEPSFormDetails sets it up, and the list of files sent before that
    ''' Misc.ValidateIRMarks1 opens.
    ''' </summary>
    <Fact>
    Public Sub TheWizardStepsTheEPSFormAndTheSentBeforeListShowTheirTexts()
        Dim Blank As New List(Of String)
        Dim Check = Sub(F As Form, Names As String()) Blank.AddRange(Names.Where(Function(N) F.Controls.Find(N, True)(0).Text = "").Select(Function(N) F.Name & "." & N))
        Dim Starter() As String = Nothing
        EYUMenu(Sub(F As Form)
                    Select Case F.Name
                        Case "EYUMenu"
                            Returns.Press(F, "DataEntryBtn")
                            F.Close()
                            Return
                        Case "WizEmpDets"
                            SetText(F, "Ttl", "Mrs", "Fore1", "Ann", "Surname", "Brown", "DOB", "02/03/1985", "NINO", "ab123456c", "WorkNo", "E042",
                                    "Add1", "2 Low Rd", "Add2", "Town", "PostCode", "AB1 2CD")
                            CType(F, ElriLor.WizEmpDets).Gender = "F"
                        Case "WizPayAndDeds"
                            Check(F, {"Label5"})
                            SetText(F, "taxCode", "1250L")
                            CType(F, ElriLor.WizPayAndDeds).W1M1 = "No"
                        Case "WizNIC", "WizStat"
                            Check(F, {"Label5"})
                        Case "WizStarter"
                            Starter = {F.Controls.Find("empName", True)(0).Text, F.Controls.Find("workNo", True)(0).Text}
                            Returns.Press(F, "CancelBtn")
                            Return
                    End Select
                    Returns.Press(F, "NextBtn")
                End Sub)

        Dim Main As Form = Activator.CreateInstance(Returns.Friendly("RTISub.mainMenu"), True)
        Dim EPS As New ElriLor.EPS
        Main.GetType().GetMethod("SetEPSFormDetails").Invoke(Main, {EPS, -1L})
        EPS.Show()
        Application.DoEvents()
        Check(EPS, {"lblEAP1", "lblEA1", "chkDMSANonApp"})
        EPS.Close()
        Dim Sent As New ElriLor.frmIRME
        Sent.Show()
        Application.DoEvents()
        Check(Sent, {"Label1"})
        Sent.Close()

        Assert.Equal({"Brown, Ann", "E042"}, Starter)
        Assert.Empty(Blank)
    End Sub

End Class
