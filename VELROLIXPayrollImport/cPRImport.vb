Imports System.IO
Imports VELROLIXBase
Imports VELROLIXBase.ColMatching
Imports AlveNia
Imports VELROLIXDataClasses

''' <summary>
''' Payroll details read from a spreadsheet or a CSV file with a header row: the headings are
''' paired with the payroll fields (the user pairs any left over), each row is validated, and the
''' rows are then added as new payrolls or update the payroll with the same PAYE reference.
''' </summary>
Public Class cPRImport
    Inherits _IImport
    Public AdvSetting As VELROLIXAdvancedSettings.AdvSettings
    Public DataCon As DataConnection
    Public Sheet As Integer = 1
    Public CSV_Delimeter As String = ","
    Public Rows() As PRRow = Nothing
    Public RC As Integer

    ''' <summary>Vals holds the row's cells in the order of Flds; MatchToID is 0 for a new payroll.</summary>
    Public Structure PRRow
        Public Vals() As String
        Public MatchToID As Long
        Public Function Item(ByVal N As String) As String
            Return Vals(Array.IndexOf(FldKeys, N))
        End Function
    End Structure

    Private Shared ReadOnly FldKeys As String() = {"PayrollName", "PAYERef", "AORef", "SAUTR", "COTAXRef", "EmpName", "Address1", "Address2", "Address3", "Address4", "Postcode",
        "ContactTitle", "ContactFore1", "ContactFore2", "ContactSur", "ContactTel", "SenderType", "SenderID", "SenderPassword"}
    Private Shared ReadOnly FldNames As String() = {"Payroll Name", "PAYE Ref", "Accounts Office Ref", "SA UTR", "COTAX Ref", "Employer Name", "Address Line 1", "Address Line 2", "Address Line 3", "Address Line 4", "Postcode",
        "Contact Title", "Contact Forename", "Contact Second Forename", "Contact Surname", "Contact Telephone", "Sender Type", "Sender ID", "Sender Password"}

    Private DC As Integer
    Private SCols() As SpreadsheetCols
    Private SC As Integer
    Private HSCol As Integer = -1

    Public Sub New(ByVal fAdvSetting As VELROLIXAdvancedSettings.AdvSettings, ByVal fDataCon As DataConnection)
        AdvSetting = fAdvSetting
        DataCon = fDataCon
    End Sub

    Private Sub LoadFormats()
        DC = 0
        DCols = Nothing
        Dim Keys As New Collection
        For I As Integer = 0 To FldKeys.Length - 1
            AddFrmt(DCols, DC, Keys, FldKeys(I), FldNames(I))
        Next
    End Sub

    ''' <summary>
    ''' Reads the headings of a sheet, which is then saved as a CSV file (CF) to be read as a CSV
    ''' file is.
    ''' </summary>
    Private Sub LoadSSColsHdr(ByVal F As String, ByRef CF As String)
        Dim App As New Microsoft.Office.Interop.Excel.Application
        Dim WB As Microsoft.Office.Interop.Excel.Workbook = App.Workbooks.Open(F, , True)
        Try
            Dim WS As Microsoft.Office.Interop.Excel.Worksheet = CType(WB.Worksheets(Sheet), Microsoft.Office.Interop.Excel.Worksheet)
            For I As Integer = 1 To WS.UsedRange.Columns.Count
                If WS.Cells(1, I).text <> "" Then AddSSCol(WS.Cells(1, I).text, I)
            Next
            CF = CSVFileName
            WS.SaveAs(CF, Microsoft.Office.Interop.Excel.XlFileFormat.xlCSV)
        Finally
            WB.Close(False)
            App.Quit()
        End Try
    End Sub

    Private Sub LoadCSVColsHdr(ByVal F As String)
        Using R As New FileIO.TextFieldParser(F)
            R.SetDelimiters(CSV_Delimeter)
            R.HasFieldsEnclosedInQuotes = True
            If Not R.EndOfData Then
                Dim H As String() = R.ReadFields()
                For I As Integer = 0 To UBound(H)
                    If H(I) <> "" Then AddSSCol(H(I), I + 1)
                Next
            End If
        End Using
    End Sub

    ''' <summary>
    ''' The first heading HSINCLUDE marks the column that says whether a row is included; any
    ''' other heading is paired with the field of that name when there is one.
    ''' </summary>
    Private Sub AddSSCol(ByVal N As String, ByVal Col As Integer)
        If HSCol < 0 AndAlso Replace(UCase(N), " ", "") = UCheckIncludeCol Then HSCol = Col - 1 : Exit Sub
        ReDim Preserve SCols(SC)
        SCols(SC).Nm = N
        SCols(SC).ColId = Col
        SCols(SC).FID = GetColID(DCols, N)
        If SCols(SC).FID > -1 Then
            DCols(SCols(SC).FID).SrcName = N
            DCols(SCols(SC).FID).SrcCol = SC
        End If
        SC += 1
    End Sub

    ''' <summary>
    ''' True when the rows loaded and validated without exceptions; they are then kept in Rows for
    ''' ImportData. Exceptions are listed to the user.
    ''' </summary>
    Public Function ProcessSheet(ByVal File As String, ByVal IsCSV As Boolean) As Boolean
        Dim CF As String = File
        Dim E() As Exceptions = Nothing
        Dim EC As Integer = 0
        Rows = Nothing
        RC = 0
        SC = 0
        SCols = Nothing
        HSCol = -1
        InitPB(True)
        LoadFormats()
        If IsCSV Then LoadCSVColsHdr(File) Else LoadSSColsHdr(File, CF)
        IncPB()
        Try
            If SCols Is Nothing OrElse Not Array.TrueForAll(SCols, Function(S) S.FID >= 0) Then
                Dim frm As New frmColHdrs
                PopLists(frm)
                frm.Ref = Me
                frm.ShowDialog()
                If Not frm.IsOK Then Return False
            End If
            IncPB()
            GetData(CF, IsCSV)
            Validation(E, EC)
        Finally
            If Not IsCSV Then Kill(CF)
        End Try

        If EC > 0 Then
            Dim FrmExc As New frmExc
            FrmExc.Text = "   Import Payroll Details Exceptions"
            For I As Integer = 0 To EC - 1
                FrmExc.lvExcs.Items.Add(E(I).R).SubItems.Add(E(I).Msg)
            Next
            FrmExc.ShowDialog()
            Rows = Nothing
            Return False
        End If
        Return True
    End Function

    Private Sub PopLists(ByVal frm As frmColHdrs)
        frm.lvPairings.Items.Clear()
        For I As Integer = 0 To DC - 1
            Dim LI As ListViewItem = frm.lvPairings.Items.Add(DCols(I).Nm)
            LI.Tag = CStr(I)
            LI.SubItems.Add(If(DCols(I).SrcCol >= 0, DCols(I).SrcName, ""))
            LI.SubItems(1).Tag = CStr(DCols(I).SrcCol)
        Next
        frm.lstH.Items.Clear()
        For I As Integer = 0 To SC - 1
            If SCols(I).FID < 0 Then
                Dim X As Integer = frm.lstH.Items.Add(SCols(I).Nm)
                Microsoft.VisualBasic.Compatibility.VB6.Support.SetItemData(frm.lstH, X, I)
            End If
        Next
    End Sub

    ''' <summary>
    ''' The user's pairings: item Tag is the field's index in DCols, sub-item Tag the heading's
    ''' index in SCols.
    ''' </summary>
    Public Overrides Sub GetResData(ByRef lv As ListView)
        For I As Integer = 0 To SC - 1
            SCols(I).FID = -1
        Next
        For Each LI As ListViewItem In lv.Items
            Dim CN As Integer = CInt(Val(LI.Tag))
            DCols(CN).SrcName = LI.SubItems(1).Text
            DCols(CN).SrcCol = If(LI.SubItems(1).Text <> "", CInt(Val(LI.SubItems(1).Tag)), -1)
            If DCols(CN).SrcCol >= 0 Then SCols(DCols(CN).SrcCol).FID = CN
        Next
    End Sub

    ''' <summary>
    ''' Reads every row after the headings; empty rows, and rows the include column leaves out,
    ''' are skipped.
    ''' </summary>
    Private Sub GetData(ByVal F As String, ByVal IsCSV As Boolean)
        Using R As New FileIO.TextFieldParser(F)
            R.SetDelimiters(If(IsCSV, CSV_Delimeter, ","))
            R.HasFieldsEnclosedInQuotes = True
            If Not R.EndOfData Then R.ReadFields()
            Lbl.Text = "Loading: Payroll Details"
            Do Until R.EndOfData
                Dim Flds As String() = R.ReadFields()
                If Flds Is Nothing OrElse Array.TrueForAll(Flds, Function(V) Trim(V) = "") Then Continue Do
                If HSCol > -1 AndAlso Not SToB(If(HSCol <= UBound(Flds), Flds(HSCol), "")) Then Continue Do
                Dim Row As New PRRow
                ReDim Row.Vals(DC - 1)
                For I As Integer = 0 To DC - 1
                    Dim V As String = ""
                    If DCols(I).SrcCol >= 0 AndAlso SCols(DCols(I).SrcCol).ColId - 1 <= UBound(Flds) Then V = Trim(Flds(SCols(DCols(I).SrcCol).ColId - 1))
                    Row.Vals(I) = V
                Next
                ReDim Preserve Rows(RC)
                Rows(RC) = Row
                RC += 1
                Lbl.Text = "Loading: Payroll Details - " & CStr(RC)
                Lbl.Refresh()
            Loop
        End Using
    End Sub

    ''' <summary>
    ''' Each row needs a PAYE reference "123/AB456", by which it is matched to a payroll on file;
    ''' a row matching none adds a payroll and needs its name.
    ''' </summary>
    Private Sub Validation(ByRef E() As Exceptions, ByRef EC As Integer)
        Dim IDDict As Dictionary(Of String, String) = DataCon.PopulatePRList()
        For I As Integer = 0 To RC - 1
            Dim Ref As String = UCase(Rows(I).Item("PAYERef"))
            Dim RowID As String = CStr(I + 2) & If(Ref <> "", ":" & Ref, "")
            Rows(I).MatchToID = 0
            If Not Text.RegularExpressions.Regex.IsMatch(Ref, "^[0-9]{3}/[A-Z0-9]{1,10}$") Then
                AddExc(E, EC, RowID, "Invalid or missing [PAYE Ref].")
            Else
                Dim Key As String = IDDict.Keys.FirstOrDefault(Function(K) UCase(K) = Ref)
                If Key IsNot Nothing Then Rows(I).MatchToID = CLongS(IDDict(Key))
            End If
            If Rows(I).MatchToID = 0 AndAlso Rows(I).Item("PayrollName") = "" Then AddExc(E, EC, RowID, "Missing [Payroll Name].")
        Next
        If EC = 0 AndAlso RC = 0 Then AddExc(E, EC, "0", "No Records To Be Imported")
    End Sub

    ''' <summary>
    ''' After the user agrees, saves each row; blank cells leave the stored values as they are.
    ''' </summary>
    Public Function ImportData() As Boolean
        Dim NoNew As Integer = Rows.Count(Function(R) R.MatchToID = 0)
        Dim Msg As String = String.Format("{0} Payrolls to import.  {1} Payrolls to update.  Do you wish to continue?", NoNew, RC - NoNew)
        If MsgBox(Msg, MsgBoxStyle.DefaultButton2 + MsgBoxStyle.Question + MsgBoxStyle.YesNo, "   Import Payrolls") <> MsgBoxResult.Yes Then Return False

        Dim con As DataConnection.ConnectionObj = DataCon.Opencon()
        Try
            InitPB(True)
            IncPBMax(RC)
            For I As Integer = 0 To RC - 1
                Dim R As PRRow = Rows(I)
                Dim PR As Payroll = DataCon.GetPayroll(R.MatchToID, con)
                Dim Ref As String() = Split(UCase(R.Item("PAYERef")), "/")
                PR.HMRCOfficeNo = Ref(0)
                PR.HMRCOfficeRef = Ref(1)
                Keep(PR.payrollName, R.Item("PayrollName"))
                Keep(PR.TaxRef, UCase(R.Item("AORef")))
                Keep(PR.SelfAssUnTaxRef, R.Item("SAUTR"))
                Keep(PR.CorpTaxRef, R.Item("COTAXRef"))
                Keep(PR.empName, R.Item("EmpName"))
                Keep(PR.empAddress1, R.Item("Address1"))
                Keep(PR.empAddress2, R.Item("Address2"))
                Keep(PR.empAddress3, R.Item("Address3"))
                Keep(PR.empAddress4, R.Item("Address4"))
                Keep(PR.empPostcode, UCase(R.Item("Postcode")))
                Keep(PR.ContactTtl, R.Item("ContactTitle"))
                Keep(PR.ContactFore1, R.Item("ContactFore1"))
                Keep(PR.ContactFore2, R.Item("ContactFore2"))
                Keep(PR.ContactSur, R.Item("ContactSur"))
                Keep(PR.contactTelNo, R.Item("ContactTel"))
                Keep(PR.senderType, R.Item("SenderType"))
                ' The sender details are kept encrypted, as the Payrolls form keeps them.
                If R.Item("SenderID") <> "" Then PR.SenderID = AdvSetting.StringEnc(R.Item("SenderID"))
                If R.Item("SenderPassword") <> "" Then PR.SenderPassword = AdvSetting.StringEnc(R.Item("SenderPassword"))
                DataCon.SavePayroll(PR, con)
                IncPB()
                Application.DoEvents()
            Next
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "   Error Occured Whilst Importing Payrolls")
            Return False
        Finally
            con.Close()
        End Try
        MsgBox("Import Complete", MsgBoxStyle.Information, "   Import Payrolls")
        Return True
    End Function

    Private Sub Keep(ByRef Fld As String, ByVal V As String)
        If V <> "" Then Fld = V
    End Sub

End Class
