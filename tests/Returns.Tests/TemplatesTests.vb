Imports System.IO
Imports System.Reflection
Imports Xunit

''' <summary>
''' Open Template on 017's menus (mainMenu's FPS and NVR, the EPS, EYU, P45, P60 and NEST menus)
''' for each tax year the menu offers (for FPS, each year Settings offers), and the payroll import
''' template by its RefsCol: each copies the template GetTName or GetSTName names from the
''' installed Excel Templates into a new workbook in the documents folder. The FPS template of the
''' calculation options, two rows typed under its headings, is taken in by the FPS Import File and
''' validated with every calculation on.
''' </summary>
Public Class TemplatesTests
    Implements IDisposable

    Private ReadOnly W As New Returns

    Public Sub Dispose() Implements IDisposable.Dispose
        W.Dispose()
    End Sub

    Private Shared Function Member(ByVal O As Object, ByVal Name As String) As Object
        Dim P As PropertyInfo = O.GetType().GetProperty(Name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)
        If P IsNot Nothing Then Return P.GetValue(O)
        Return O.GetType().GetField(Name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).GetValue(O)
    End Function

    ''' <summary>
    ''' Opens one of mainMenu's menus from its menu item and presses Open Template in it, as it opens
    ''' when no year is chosen and for each year of its list when it has one; returns the number of presses.
    ''' </summary>
    Private Function OpenTemplates(ByVal Main As Form, ByVal Item As String, ByVal ParamArray Buttons() As String) As Integer
        Dim N As Integer = 0
        W.Run(Sub() CType(Member(Main, Item), ToolStripMenuItem).PerformClick(),
              Sub(D As Form)
                  Dim Years As ComboBox = CType(D.Controls.Find("cboTY", True).FirstOrDefault(), ComboBox)
                  ' A menu that opens with no year chosen (EYU's) is pressed as it opens too.
                  For I As Integer = If(Years IsNot Nothing AndAlso Years.SelectedIndex < 0, -1, 0) To If(Years Is Nothing, 0, Years.Items.Count - 1)
                      If Years IsNot Nothing AndAlso I >= 0 Then Years.SelectedIndex = I
                      For Each B As String In Buttons
                          Returns.Press(D, B)
                          N += 1
                      Next
                  Next
                  D.Close()
              End Sub)
        Return N
    End Function

    ''' <summary>Two rows typed under the workbook's headings, dates as date cells, and saved, as the user does in Excel.</summary>
    Private Shared Sub TypeRows(ByVal F As String, ByVal Rows As Dictionary(Of String, String()))
        Dim XL As New Microsoft.Office.Interop.Excel.Application
        Dim WB As Microsoft.Office.Interop.Excel.Workbook = XL.Workbooks.Open(F)
        Dim WS As Microsoft.Office.Interop.Excel.Worksheet = WB.Worksheets(1)
        For C As Integer = 1 To WS.UsedRange.Columns.Count
            Dim H As String = WS.Cells(1, C).Text
            If Not Rows.ContainsKey(H) Then Continue For
            For R As Integer = 0 To 1
                If Rows(H)(R) Like "##/##/####" Then
                    WS.Cells(R + 2, C).Value = CDate(Rows(H)(R)).ToOADate()
                    WS.Cells(R + 2, C).NumberFormat = "dd/mm/yyyy"
                Else
                    WS.Cells(R + 2, C).Value = Rows(H)(R)
                End If
            Next
        Next
        WB.Save()
        WB.Close(False)
        XL.Quit()
    End Sub

    <Fact>
    Public Sub EveryTemplateOpensAndAFilledOneIsImportedAndValidated()
        ' The folders the start sets: new workbooks go to the documents folder.
        Dim UserDocs As String = Path.GetFullPath(W.AppData & "/UserDocs")
        Returns.Friendly("RTISub.Properties").GetProperty("DOCSFolder").SetValue(Nothing, UserDocs)
        Returns.Friendly("RTISub.Properties").GetProperty("FPSFolder").SetValue(Nothing, UserDocs & "/FPS")
        Returns.Friendly("RTISub.Properties").GetProperty("TemplateFldr").SetValue(Nothing, UserDocs & "/")
        Dim Main As Form = Activator.CreateInstance(Returns.Friendly("RTISub.mainMenu"), True)
        Main.Show()

        ' The tax years Settings offers: its list of past years, 2024-25 and 2025-26 ("2023-24" is 2024).
        Dim Setup As New AllaTix.frmSetup
        Dim Years As Integer() = CType(Setup.Controls.Find("optTY", True)(0), ComboBox).Items.Cast(Of String)().Concat({Setup.opt2425.Text, Setup.opt2526.Text}).Select(Function(T) CInt(Left(T, 4)) + 1).ToArray()
        Dim Made As Integer = 0
        W.Run(Sub()
                  For Each Y As Integer In Years
                      Main.GetType().GetField("optTaxYear").SetValue(Main, Y)
                      Returns.Press(Main, "FPSNewDocBtn")
                      Returns.Press(Main, "FPSNewSimpDoc")
                      Made += 2
                  Next
                  Returns.Press(Main, "NVROTBtn")
              End Sub)
        Made += 1 + OpenTemplates(Main, "mnuEPSImport", "EPSNewDocBtn") + OpenTemplates(Main, "mnuRetEYU", "EYUNewDocBtn") +
            OpenTemplates(Main, "P45ToolStripMenuItem", "P45NewDocBtn") + OpenTemplates(Main, "P60ToolStripMenuItem", "P60NewDocBtn") +
            OpenTemplates(Main, "NESTToolStripMenuItem", "UpdContNewDocBtn", "EnrEmpNewDocBtn")
        ' The payroll import menu has no Open Template; its template as GetTName names it.
        Dim PR As New RTISub.RefsCol With {.Typ = "PAYROLL"}
        W.Run(Sub() PR.NewDoc())
        Made += 1
        ' With a calculation option on, the FPS template of the calculations, whatever the year.
        Dim Before As String() = Directory.GetFiles(UserDocs, "*.xls")
        W.App.AdvSetting.CalcPAYE = True : W.App.AdvSetting.CalcNI = True : W.App.AdvSetting.CalcStdtLn = True : W.App.AdvSetting.CalcDEA = True
        W.Run(Sub() Returns.Press(Main, "FPSNewDocBtn"))
        Made += 1
        Assert.Empty(W.Shown)
        Assert.Equal(Made, Directory.GetFiles(UserDocs, "*.xls").Length)

        ' Two employees typed into the new workbook, taken in by Import File and validated for 2025-26.
        Dim F As String = Directory.GetFiles(UserDocs, "*.xls").Except(Before).Single()
        Dim Rows As New Dictionary(Of String, String()) From {
            {"NINO", {"AB123456C", "CE654321A"}}, {"Title", {"Mr", "Ms"}}, {"Forename 1", {"John", "Asha"}}, {"Surname", {"Smith", "Khan"}},
            {"Address 1", {"1 High Street", "2 Low Road"}}, {"Address 2", {"Newtown", "Oldtown"}}, {"Postcode", {"AB1 2CD", "AB1 3CD"}},
            {"Birthdate", {"01/01/1980", "02/02/1982"}}, {"Gender", {"M", "F"}}, {"PayID", {"E001", "E002"}},
            {"Taxable Pay To Date", {"9000.00", "6000.00"}}, {"Tax To Date", {"1200.00", "600.00"}}, {"Frequency", {"M1", "M1"}},
            {"Payment Date", {"30/06/2025", "30/06/2025"}}, {"Month No", {"3", "3"}}, {"Periods Covered ", {"1", "1"}}, {"Hours Worked", {"C", "C"}},
            {"Tax Code", {"1257L", "1257L"}}, {"Taxable Pay", {"3000.00", "2000.00"}}, {"Tax Ded/Ref", {"400.00", "200.00"}},
            {"Previous Pay In This Employment", {"6000.00", "4000.00"}}, {"Previous Tax In This Employment", {"800.00", "400.00"}},
            {"NILetter 1", {"A", "A"}}, {"Gross Earnings For NICs In Period 1", {"3000.00", "2000.00"}}, {"Gross Earnings For NICs YTD 1", {"9000.00", "6000.00"}},
            {"LEL YTD 1", {"1599.00", "1599.00"}}, {"LEL to PT YTD 1", {"1449.00", "1449.00"}}, {"PT to UEL YTD 1", {"5952.00", "2952.00"}},
            {"Total NIC 1", {"300.00", "200.00"}}, {"Total NIC To Date 1", {"900.00", "600.00"}}, {"Employee Conts 1", {"200.00", "100.00"}}, {"Employee Conts To Date 1", {"600.00", "300.00"}}}
        TypeRows(F, Rows)
        Main.GetType().GetField("optTaxYear").SetValue(Main, 2026)
        ' Import File as it takes the workbook chosen in its file dialog. The dialog is left out: it
        ' would keep this test's folder, deleted afterwards, as the last folder of the next dialogs.
        Dim Refs As RTISub.RefsCol = CType(Member(Main, "Refs"), RTISub.RefsCol)
        Refs.UseTaxYearEnd = 2026
        Refs.Typ = "FPS"
        W.Run(Sub() Refs.OpenDoc(F))
        W.Run(Sub() Returns.Press(Main, "FPSValidateBtn"),
              Sub(D As Form)
                  ' Select File: the imported workbook among the documents opened.
                  Dim LV As ListView = Inside(D).OfType(Of ListView).Single()
                  LV.Items.Cast(Of ListViewItem).Single(Function(I) I.Text = F).Selected = True
                  Inside(D).OfType(Of Button).First(Function(B) B.Text = "OK").PerformClick()
              End Sub)
        Dim Doc As RTISub.RefsCol.Ref = CType(Member(Refs, "Refs"), Dictionary(Of String, RTISub.RefsCol.Ref)).Values.Single(Function(R) R.File = F)
        Main.Close()
        Assert.Equal({"Validate Data"}, W.Shown.ToArray())
        Assert.Equal(RTISub.RefsCol.Ref.DocStatus.Validated, Doc.Status)
        Assert.Equal(2, CInt(Doc.FPSImporter.RC))
    End Sub

    Private Shared Function Inside(ByVal C As Control) As IEnumerable(Of Control)
        Return C.Controls.Cast(Of Control).SelectMany(Function(X) {X}.Concat(Inside(X)))
    End Function

End Class
