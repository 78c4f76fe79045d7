' Turns an Earlier Year Update spreadsheet or delimited text file into sorted EYURow records, then
' builds and submits XML returns from them. ProcessSheet2013 drives the import. It loads the
' column headers and lets the user pair unmatched columns through frmColHdrs, which PopLists
' fills. It then reads rows with GetData2013 and GetRow2013 and validates them. Finally it either
' shows the exceptions or stores the sorted rows in the shared Rows field. GenerateFile,
' GenerateFileForMulitPayroll and SubmitData all work from Rows and RC, so a successful import
' must come first.
Imports System.IO
Imports System.Text
Imports VELROLIXBase
Imports ElriLor.[Imports]

Partial Public Class cEYUImport
    Inherits _IImport

    ''' <summary>
    ''' Shows the first Ec entries of Es, so the array may be longer than the count. With
    ''' FPS_ExceptionsToFile off, they go into a modal list with one line per exception. Otherwise,
    ''' only a count message is shown, and only when Verbose is on.
    ''' </summary>
    Private Sub DispExceptions(Es() As VELROLIXBase.Exceptions, Ec As Integer)
        If FPS_ExceptionsToFile = False Then

            Dim frmExc As New frmExc With {.Text = "   Earlier Year Update Exceptions"}
            Dim lvItm As ListViewItem

            frmExc.lvExcs.Items.Clear()

            For i As Integer = 0 To Ec - 1
                lvItm = frmExc.lvExcs.Items.Add(Es(i).R)
                lvItm.Text = Es(i).R
                lvItm.SubItems.Add(Es(i).Msg)
            Next

            frmExc.ShowDialog()
        Else
            If Verbose = True Then
                Dim strMsg As New StringBuilder
                ' With Ec = 1 the text reads "1 Exception have been found", and with Ec = 3 it
                ' reads "3 Exceptions have been found".
                strMsg.AppendFormat(
                    "{0} Exception{1} have been found.  Please see ""{2}"" for details.",
                    Ec, IIf(Not Ec = 1, "s", ""), FPS_ExceptionsFile)
                MsgBox(strMsg.ToString, MsgBoxStyle.Exclamation + vbOKOnly, "   Exceptions Have Occurred")
            End If
        End If
    End Sub


#Region " Process Sheet "

    ''' <summary>
    ''' Returns True only when the column pairing was accepted and validation raised no exceptions,
    ''' in which case the sorted rows replace Rows. A cancelled pairing dialog or any exception
    ''' leaves Rows as it was and returns False. XML input skips all of this and is handled by
    ''' ProcessXML2013.
    ''' </summary>
    Public Function ProcessSheet2013(File As String, Optional IsXML As Boolean = False, Optional IsCSV As Boolean = False) As Boolean
        Dim RowData() As EYURow = Nothing
        Dim RowErrs() As Exceptions = Nothing
        Dim RowErrC As Integer
        Dim NoRec As Long
        Dim hdrRow As Boolean = True
        Dim Succ As Boolean = False

        If IsXML = True Then
            Return ProcessXML2013(File)
        End If

        InitPB(hdrRow)
        Dim NewFile As String = ""

        ' RC is shared with the generation and submission methods, so it is reset before
        ' GetData2013 recounts it.
        RC = 0

        Dim frmColHdrs As New frmColHdrs
        Dim DoProcess As Boolean

        Application.DoEvents()

        LoadFormats2013()

        ' Each loader reads the header and produces NewFile, the file GetData2013 will parse,
        ' along with NoRec, the record count used in the progress label. The CSV choice depends on
        ' whether the file carries a header row.
        If IsCSV = True And CSV_IncHdrs = True Then
            LoadCSVColsHdr(File, NewFile, NoRec, CSV_Delimeter, CSV_DataEnc)
        ElseIf IsCSV = True And CSV_IncHdrs = False Then
            LoadCSVExcColsHdr(File, NewFile, NoRec, CSV_Delimeter, CSV_DataEnc)
        Else
            LoadSSColsHdr(File, NewFile, NoRec)
        End If

        IncPB()

        DoProcess = True

        ' The pairing dialog appears only when the headers do not match exactly, and closing it
        ' without IsOK cancels the whole import.
        If PerfectMatch() = False Then
            PopLists(frmColHdrs)
            frmColHdrs.Ref = Me
            frmColHdrs.ShowDialog()
            DoProcess = frmColHdrs.IsOK
        End If

        IncPB()
        If DoProcess = True Then
            Dim BR As Integer = 0
            ' Spreadsheet input is parsed as comma-delimited with a header row, while CSV input
            ' uses the configured delimiter and header setting. BR comes back as the number of
            ' rows skipped before the first data row.
            GetData2013(NewFile, RowData, RC, RowErrs, RowErrC, NoRec, IIf(IsCSV = True, CSV_Delimeter, ","), IIf(IsCSV = True, CSV_IncHdrs, True), IsCSV, BR)
            IncPB()
            ' Validation is told the data has no header row only for CSV files without headers.
            Validation2013(RowData, RC, RowErrs, RowErrC, IIf(IsCSV = True, Not CSV_IncHdrs, False), BR)
            ' Any validation exception discards the loaded rows, so a partly valid file is never
            ' stored.
            If RowErrC > 0 Then
                DispExceptions(RowErrs, RowErrC)
            Else
                sortRows(RowData)
                Rows = RowData
                Succ = True
            End If
        End If

        ' Keys is cleared on every path, whether the import succeeded, failed or was cancelled.
        Keys = Nothing

        ' NewFile is deleted only for spreadsheet input, even when the pairing dialog was
        ' cancelled. For CSV input it is left in place.
        If IsCSV = False Then
            Kill(NewFile)
        End If

        Return Succ

    End Function

    ''' <summary>
    ''' Builds the XML from Rows without submitting it. GenerateXML2013's return value is handed
    ''' back through conts, and the Files array it fills in is the function result.
    ''' </summary>
    Public Function GenerateFile(ByRef PI As Integer, ByRef RC As Integer, ByRef conts() As String) As String()

        MoveEYU()

        Dim FNs() As String = Nothing
        Dim Files() As String = Nothing

        FNs = GenerateXML2013(Rows, RC, PI, Files)
        conts = FNs

        Return Files

    End Function

    ''' <summary>
    ''' Same as GenerateFile but for several payrolls. PI is an array, and SubRC and NoRC are passed
    ''' through to GenerateXML2013MultiPayrolls with the multi-payroll flag set to True.
    ''' </summary>
    Public Function GenerateFileForMulitPayroll(ByRef PI() As String, ByRef RC As Integer, ByRef conts() As String, ByRef SubRC() As Integer, NoRC() As Long) As String()

        MoveEYU()

        Dim FNs() As String = Nothing
        Dim Files() As String = Nothing

        FNs = GenerateXML2013MultiPayrolls(Rows, RC, PI, Files, True, SubRC, NoRC)
        conts = FNs

        Return Files

    End Function

    ''' <summary>
    ''' Generates the XML from Rows and submits it only if the size check passes. The result is True
    ''' whenever submission was attempted. Per-file outcomes reach the caller only through RF.
    ''' </summary>
    Public Function SubmitData(ByRef PI As Integer, Optional ByRef RF() As String = Nothing) As Boolean

        Dim Succ As Boolean = False

        MoveEYU()

        ' RF is cleared first so the caller sees Nothing when no file is accepted or nothing is
        ' sent.
        RF = Nothing

        Dim FNs() As String = Nothing
        Dim Files() As String = Nothing

        FNs = GenerateXML2013(Rows, RC, PI, Files)
        IncPB()

        ' The size check covers every generated file in EYUFolder, so a single oversize file
        ' blocks the whole submission.
        If IsFileToLarge(EYUFolder, Files) = False Then
            SubmitXML(FNs, Files, RC, RF)
            ' Succ is set once SubmitXML returns, whatever the submitter reported for each file.
            Succ = True
        Else
            ' UBound(Files) = 0 means exactly one file was generated, which picks the singular
            ' wording of the message.
            If UBound(Files) = 0 Then
                MsgBox("The file to be submitted is too large.  The file can be split into multiple submissions via the Advanced Settings.", MsgBoxStyle.Exclamation + vbOKOnly, "   Submission to Goverment Gateway")
            Else
                MsgBox("One or more of the files to be submitted is too large.  The files can be split into multiple submissions via the Advanced Settings.", MsgBoxStyle.Exclamation + vbOKOnly, "   Submission to Goverment Gateway")
            End If
        End If

        Return Succ


    End Function

    ''' <summary>
    ''' Configures a cSubmit with sender, application and generation settings, then sends every file
    ''' in FN in one HMRCSubmitXML call. It copies the receipts into RecF only when at least one
    ''' file is reported as true.
    ''' </summary>
    Private Sub SubmitXML(ByRef xml() As String, ByRef FN() As String, ByRef RC As Integer, Optional ByRef RecF() As String = Nothing)

        Dim S As New VELROLIXSubmitter.cSubmit()
        Dim Rtn() As Boolean
        Dim RepDesc As String
        Dim SenRec() As String = Nothing

        RepDesc = "Report Type: Earlier Year Update" & vbCrLf & "No Records: " & RC

        S.DOCDESC = "EYU"
        S.AppPath = AppDataPath
        S.RegPath = APP_REF
        S.Sender = SenderID
        S.SubTyp = SubTyp
        S.IsVista = IsVista
        S.ComsFldr = Properties.XMLComsFldr("EYU")

        ' CorrID gets one slot per file, index 0 to UBound(FN).
        ReDim S.CorrID(UBound(FN))

        ' MoveEYU runs again here, before the Gen* values below are copied into the submitter.
        MoveEYU()

        S.GenClass = GenClass
        S.GenIRMark = GenIRMark
        S.GenMaxDt = GenMaxDt
        S.GenMinDt = GenMinDt
        S.GenOffNo = GenOffNo
        S.GenOffRef = GenOffRef
        S.Stats = Stats

        ' SenRec is filled by the submitter. Rtn holds one Boolean result that Array.Exists scans
        ' next.
        Rtn = S.HMRCSubmitXML(SubmitStatistics, MoveReceipt, Properties.SubServer, EYUFolder, FN, RepDesc, "EYU", SenRec, False)

        ' If every entry in Rtn is False, RecF keeps its incoming value, which SubmitData has
        ' already set to Nothing.
        If Array.Exists(Rtn, AddressOf IsTrue) = True Then
            RecF = SenRec
        End If

        Return

    End Sub

#End Region

#Region "Form Population"

    ''' <summary>
    ''' Fills the pairing dialog: destination columns on the left with their current source, and
    ''' unassigned source columns in lstH.
    ''' </summary>
    Private Sub PopLists(ByRef frm As frmColHdrs)
        frm.lvPairings.Items.Clear()
        For i As Integer = 0 To DC - 1
            Dim LVI As ListViewItem = frm.lvPairings.Items.Add(DCols(i).Nm)
            LVI.Text = DCols(i).Nm
            ' The Tag holds the DCols index as text so the dialog can map a row back to its
            ' destination column.
            LVI.Tag = CStr(i)
            ' Mapped columns show their source name and unmapped ones a blank. In both cases the
            ' subitem Tag carries SrcCol as text, so an unmapped column carries its negative
            ' value.
            If DCols(i).SrcCol >= 0 Then
                LVI.SubItems.Add(DCols(i).SrcName)
            Else
                LVI.SubItems.Add("")
            End If
            ' set source index
            LVI.SubItems(1).Tag = CStr(DCols(i).SrcCol)
            LVI = Nothing
        Next

        frm.lstH.Items.Clear()
        For i As Integer = 0 To SC - 1
            ' Only source columns with FID < 0, which are not yet tied to a destination, are
            ' offered for pairing.
            If SCols(i).FID < 0 Then
                Dim LVI_Idx As Object = frm.lstH.Items.Count
                frm.lstH.Items.Insert(CInt(LVI_Idx), SCols(i).Nm)
                ' Inserting at the current count appends the name. The item data keeps the SCols
                ' index, because the list position differs once assigned columns are left out.
                Compatibility.VB6.SetItemData(frm.lstH, CInt(LVI_Idx), i)
            End If
        Next
    End Sub

#End Region
#Region "Load Data"
    ''' <summary>
    ''' Parses file N row by row, turning each valid row into an EYURow appended to R and counted in
    ''' RC. NoBR counts the rows skipped before the first valid row. Any error closes the parser and
    ''' is raised again to the caller.
    ''' </summary>
    Private Sub GetData2013(ByRef N As String, ByRef R() As EYURow, ByRef RC As Integer, ByRef E() As Exceptions,
                            ByRef EC As Integer, NR As Long, Del As String, IncHdrs As Boolean, CSV As Boolean,
                            ByRef NoBR As Integer)

        On Error GoTo Err_Handler

        Dim Rw As Integer = 2

        RC = 0
        EC = 0

        ' The encoding comes from GetFileEncoding, so the parser reads the file in the encoding
        ' detected for it.
        Dim tfp As New Microsoft.VisualBasic.FileIO.TextFieldParser(N, GetFileEncoding(N))
        Dim Flds() As String

        Dim NoRe As Integer = NR

        tfp.TextFieldType = FileIO.FieldType.Delimited
        tfp.SetDelimiters(Del)

        ' Only CSV input takes the quote setting from CSV_DataEnc. Spreadsheet-derived files keep
        ' TextFieldParser's default of honouring quoted fields.
        If CSV = True Then
            tfp.HasFieldsEnclosedInQuotes = CSV_DataEnc
        End If

        'Collumns
        If IncHdrs = True Then
            ' The header line is read and discarded so it never reaches ValidRow.
            If tfp.EndOfData = False Then Flds = tfp.ReadFields()
        End If

        Lbl.Text = "Loading: Earlier Year Update"
        Lbl.Refresh()

        Dim NB As Boolean = False
        NoBR = 0

        While tfp.EndOfData = False

            Dim Row As EYURow

            Lbl.Refresh()

            'Data
            Rw = tfp.LineNumber
            ' Rw is read from LineNumber before ReadFields, so it is the file line this record
            ' starts on, counting any header line. It becomes the row's RowID.
            Flds = tfp.ReadFields

            If ValidRow(Flds) = True Then

                NB = True

                Lbl.Text = "Loading: Earlier Year Update: Record - " & RC & " of " & NoRe
                Lbl.Refresh()

                Row = GetRow2013(Flds, Rw, CSV)

                ' R grows by one element per accepted row, so R(UBound(R)) is always the new slot.
                ReDim Preserve R(RC)

                R(UBound(R)) = Row

                RC = RC + 1

                IncPB()
            Else
                ' Only skipped rows before the first valid row are counted. For example, lines
                ' blank, blank, data, blank give NoBR = 2.
                If NB = False Then
                    NoBR = NoBR + 1
                End If
                ' A skipped row advances the progress bar by 2 rather than 1.
                IncPB(2)
            End If

            Rw = Rw + 1

        End While
        tfp.Close()

        Return

' The parser is closed if it was opened. The check guards the case where its constructor itself
' failed.
Err_Handler:
        If Not tfp Is Nothing Then
            tfp.Close()
            tfp = Nothing
        End If

        ' The error details are copied to locals before Err.Clear, because the clear would wipe
        ' them. Err.Raise then passes the same number, source and description up to the caller.
        Dim iErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        Dim strErrSource As String = Err.Source
        Err.Clear()
        Err.Raise(iErrNumber, strErrSource, strErrDescription)

    End Sub

    ''' <summary>
    ''' Builds a single-row result from a cEYUData object instead of a file. The row gets RowID 0,
    ''' and RC ends at 1 on success.
    ''' </summary>
    Private Sub GetData2013(Dta As cEYUData, ByRef R() As EYURow, ByRef RC As Integer, ByRef E() As Exceptions, ByRef EC As Integer)

        On Error GoTo Err_Handler

        RC = 0
        EC = 0

        Dim Row As EYURow

        Row = GetRow2013(Dta, RC)

        ' ReDim Preserve R(0) leaves exactly one element, dropping anything R held beyond the
        ' first slot.
        ReDim Preserve R(RC)

        R(UBound(R)) = Row

        RC = RC + 1

        Return

Err_Handler:

        Dim iErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        Dim strErrSource As String = Err.Source
        Err.Clear()
        Err.Raise(iErrNumber, strErrSource, strErrDescription)

    End Sub

    ''' <summary>
    ''' A row is valid when at least one field is non-empty. When a selection column is set (HSCol
    ''' &gt; -1), that column's value must also convert to True through SToB.
    ''' </summary>
    Private Function ValidRow(Fld() As String) As Boolean
        Dim VR As Boolean = False

        If Fld Is Nothing = False Then
            For i As Integer = 0 To UBound(Fld)
                If Fld(i) <> "" Then
                    VR = True
                    Exit For
                End If
            Next
        End If

        If VR = True Then
            If HSCol > -1 Then
                Dim HS As String = ""
                ' A row too short to reach HSCol is judged on an empty value instead of raising an
                ' index error.
                If HSCol <= UBound(Fld) Then HS = Fld(HSCol)
                VR = SToB(HS)
            End If
        End If

        Return VR
    End Function

    ''' <summary>
    ''' Builds one EYURow from a parsed line, with a single payment record in Payts(0). Which
    ''' optional fields are read depends on UseTaxYearEnd, and fields not read keep their PDETS
    ''' defaults.
    ''' </summary>
    Private Function GetRow2013(Flds() As String, RowID As Long, CSV As Boolean) As EYURow
        Dim Row As New EYURow

        ' Payts must hold a new PDETS before any Payts(0) field is assigned below.
        ReDim Row.Payts(0)
        Row.Payts(0) = New PDETS

        Row.RowID = RowID

        ' Each value is looked up by its logical column name. NINOs go through GetCellDataN and
        ' dates through GetCellDataDt with the CSV flag. The Boolean passed to GetCellData is True
        ' for the amount fields.
        Row.EDNINO = GetCellDataN(Flds, "EmployeeDetails.NINO")
        Row.EDTtl = GetCellData(Flds, "EmployeeDetails.Name.Ttl", False)
        Row.EDFore1 = GetCellData(Flds, "EmployeeDetails.Name.Fore1", False)
        Row.EDFore2 = GetCellData(Flds, "EmployeeDetails.Name.Fore2", False)
        Row.EDInitials = GetCellData(Flds, "EmployeeDetails.Name.Initials", False)
        Row.EDSur = GetCellData(Flds, "EmployeeDetails.Name.Sur", False)
        Row.EDAddLine1 = GetCellData(Flds, "EmployeeDetails.Address.Line1", False)
        Row.EDAddLine2 = GetCellData(Flds, "EmployeeDetails.Address.Line2", False)
        Row.EDAddLine3 = GetCellData(Flds, "EmployeeDetails.Address.Line3", False)
        Row.EDAddLine4 = GetCellData(Flds, "EmployeeDetails.Address.Line4", False)
        Row.EDAddUKPostcode = GetCellData(Flds, "EmployeeDetails.Address.UKPostcode", False)
        Row.EDAddForeignCountry = GetCellData(Flds, "EmployeeDetails.Address.ForeignCountry", False)
        Row.EDBirthDate = GetCellDataDt(Flds, "EmployeeDetails.BirthDate", CSV)
        ' Codes such as gender, tax code, NI letters and payment types are upper-cased, so
        ' lower-case input is treated the same.
        Row.EDGender = UCase(GetCellData(Flds, "EmployeeDetails.Gender", False))
        Row.EDPassportNumber = GetCellData(Flds, "EmployeeDetails.PassportNumber", False)
        Row.EDPtnrNINO = GetCellDataN(Flds, "EmployeeDetails.PartnerDetails.NINO")
        Row.EDPtnrFore1 = GetCellData(Flds, "EmployeeDetails.PartnerDetails.Name.Fore1", False)
        Row.EDPtnrFore2 = GetCellData(Flds, "EmployeeDetails.PartnerDetails.Name.Fore2", False)
        Row.EDPtnrInitials = GetCellData(Flds, "EmployeeDetails.PartnerDetails.Name.Initials", False)
        Row.EDPtnrSur = GetCellData(Flds, "EmployeeDetails.PartnerDetails.Name.Sur", False)

        Row.Payts(0).EtStrStartDate = GetCellDataDt(Flds, "Employment.Starter.StartDate", CSV)
        Row.Payts(0).EtStrStartDec = UCase(GetCellData(Flds, "Employment.Starter.StartDec", False))
        Row.Payts(0).EtStrStudentLoan = GetCellData(Flds, "Employment.Starter.StudentLoan", False)
        Row.Payts(0).EtStrSecondedStayOver6Months = GetCellData(Flds, "Employment.Starter.Seconded.StayOver183Days", False)
        Row.Payts(0).EtStrSecondedStayLessThan6Months = GetCellData(Flds, "Employment.Starter.Seconded.StayLessThan183Days", False)
        Row.Payts(0).EtStrSecondedInOutUK = GetCellData(Flds, "Employment.Starter.Seconded.InOutUK", False)
        Row.Payts(0).EtStrSecondedEEACommCit = GetCellData(Flds, "Employment.Starter.Seconded.EEACitizen", False)
        Row.Payts(0).EtStrSecondedEPM6 = GetCellData(Flds, "Employment.Starter.Seconded.EPM6", False)
        Row.Payts(0).EtStrOccPensionBereaved = GetCellData(Flds, "Employment.Starter.OccPension.Bereaved", False)
        Row.Payts(0).EtStrOccPensionAmount = GetCellData(Flds, "Employment.Starter.OccPension.Amount", True)
        Row.Payts(0).EtPayId = GetCellData(Flds, "Employment.PayId", False)
        Row.Payts(0).EtLeavingDate = GetCellDataDt(Flds, "Employment.LeavingDt", CSV)
        Row.Payts(0).EtPymtTaxCode = UCase(GetCellData(Flds, "Employment.Payment.TaxCode", False))

        ' The year checks choose the schema fields. For example, at 2016 SPP, ShPP and
        ' FlexiblyAccessingPensionRights are read, while SSP, OSPP, ASPP and TaxRegime are not.
        If UseTaxYearEnd >= 2017 Then
            Row.Payts(0).TaxRegime = UCase(GetCellData(Flds, "Employment.Payment.TaxRegime", False))
        End If

        Row.Payts(0).EtPymtTaxCodeBasisNonCumulative = GetCellData(Flds, "Employment.Payment.TaxCode.BasisNonCumulative", False)
        Row.Payts(0).EtPymtTaxablePay = GetCellData(Flds, "Employment.Payment.TaxablePay", True)
        Row.Payts(0).EtPymtStudentLoanRecovered = GetCellData(Flds, "Employment.Payment.StudentLoanRecovered", True)
        Row.Payts(0).EtPymtTaxDeductedOrRefunded = GetCellData(Flds, "Employment.Payment.Tax", True)

        ' SSP is read only for years ending before 2015.
        If UseTaxYearEnd < 2015 Then
            Row.Payts(0).EtPymtSSPYTD = GetCellData(Flds, "Employment.Payment.SSP", True)
        End If

        Row.Payts(0).EtPymtSMPYTD = GetCellData(Flds, "Employment.Payment.SMP", True)

        ' Before 2016 OSPP and ASPP are read, and from 2016 SPP and ShPP are read instead.
        If UseTaxYearEnd < 2016 Then
            Row.Payts(0).EtPymtOSPPYTD = GetCellData(Flds, "Employment.Payment.OSPP", True)
        Else
            Row.Payts(0).EtPymtSPPYTD = GetCellData(Flds, "Employment.Payment.SPP", True)
        End If

        Row.Payts(0).EtPymtSAPYTD = GetCellData(Flds, "Employment.Payment.SAP", True)

        If UseTaxYearEnd < 2016 Then
            Row.Payts(0).EtPymtASPPYTD = GetCellData(Flds, "Employment.Payment.ASPP", True)
        Else
            Row.Payts(0).EtPymtShPPYTD = GetCellData(Flds, "Employment.Payment.ShPP", True)
        End If

        If UseTaxYearEnd >= 2016 Then
            Row.Payts(0).FlexiblyAccessingPensionRights = GetCellData(Flds, "Employment.Payment.FlexiblyAccessingPensionRights", False)
        End If

        If UseTaxYearEnd >= 2017 Then
            Row.Payts(0).PensionDeathBenefits = GetCellData(Flds, "Employment.Payment.PensionDeathBenefit", False)
            Row.Payts(0).FDTaxable = GetCellData(Flds, "Employment.Payment.FDTaxable", True)
            Row.Payts(0).FDNonTaxable = GetCellData(Flds, "Employment.Payment.FDNonTaxable", True)
        End If

        If UseTaxYearEnd >= 2018 Then
            Row.Payts(0).SerIllHlthLS = GetCellData(Flds, "Employment.Payment.Seriousillhealthlumpsum", False)
        End If

        If UseTaxYearEnd >= 2019 Then
            Row.Payts(0).DRincome = GetCellData(Flds, "DRincome", True)
        End If

        ' The NI arrays are indexed 1 to 4, so each must allow index 4. Column names end in the
        ' slot number, such as NIletter3.
        For i As Integer = 1 To 4
            Row.Payts(0).EtNILnVNIletter(i) = UCase(GetCellData(Flds, "Employment.NIlettersAndValues.NIletter" & i, False))
            Row.Payts(0).EtNILnVAtLEL(i) = GetCellData(Flds, "Employment.NIlettersAndValues.AtLEL" & i, True)
            Row.Payts(0).EtNILnVLELtoPT(i) = GetCellData(Flds, "Employment.NIlettersAndValues.LELtoPT" & i, True)
            ' Up to 2016 the PTtoUAP and UAPtoUEL bands are read, and from 2017 the single PTtoUEL
            ' band replaces them.
            If UseTaxYearEnd <= 2016 Then
                Row.Payts(0).EtNILnVPTtoUAP(i) = GetCellData(Flds, "Employment.NIlettersAndValues.PTtoUAP" & i, True)
                Row.Payts(0).EtNILnVUAPtoUEL(i) = GetCellData(Flds, "Employment.NIlettersAndValues.UAPtoUEL" & i, True)
            Else
                Row.Payts(0).EtNILnVPTtoUEL(i) = GetCellData(Flds, "Employment.NIlettersAndValues.PTtoUEL" & i, True)
            End If
            Row.Payts(0).EtNILnVTotalEmpNIC(i) = GetCellData(Flds, "Employment.NIlettersAndValues.TotalEmpNICInPd" & i, True)
            Row.Payts(0).EtNILnVEmpeeContribns(i) = GetCellData(Flds, "Employment.NIlettersAndValues.EmpeeContribnsInPd" & i, True)
            Row.Payts(0).EtNILnVNICRefund(i) = GetCellData(Flds, "Employment.NIlettersAndValues.NICRefund" & i, False)
            ' SCON is read only from 2014 to 2016, while gross earnings for NICs are read for
            ' every year from 2014.
            If UseTaxYearEnd >= 2014 Then
                If UseTaxYearEnd <= 2016 Then
                    Row.Payts(0).ETNILnVSCON(i) = UCase(GetCellData(Flds, "Employment.NIlettersAndValues.SCON" & i, False))
                End If
                Row.Payts(0).EtNILnVGEForNICsYTD(i) = GetCellData(Flds, "Employment.NIlettersAndValues.GrossEarningsForNICs" & i, True)
            End If
        Next

        If UseTaxYearEnd >= 2014 Then
            Row.Payts(0).EtPaymentToANonIndividual = GetCellData(Flds, "Employment.PaymentToANonInd", False)
            Row.Payts(0).EtPymtBenefitsTaxedViaPayroll = GetCellData(Flds, "Employment.Payment.BenefitsTaxedViaPayroll", True)
            Row.Payts(0).EtPymtEmpeePenContribnsPaid = GetCellData(Flds, "Employment.Payment.EmpeePenContribnsPaid", True)
            Row.Payts(0).EtPymtEmpeePenContribnsNotPaid = GetCellData(Flds, "Employment.Payment.EmpeePenContribnsNotPaid", True)
            Row.Payts(0).EtPymtTrivialCommutationPayment1 = GetCellData(Flds, "Employment.Payment.TrivialCommutationPayment1", True)
            Row.Payts(0).EtPymtTrivialCommutationPaymentType1 = UCase(GetCellData(Flds, "Employment.Payment.TrivialCommutationPayment.Type1", False))
            Row.Payts(0).EtPymtTrivialCommutationPayment2 = GetCellData(Flds, "Employment.Payment.TrivialCommutationPayment2", True)
            Row.Payts(0).EtPymtTrivialCommutationPaymentType2 = UCase(GetCellData(Flds, "Employment.Payment.TrivialCommutationPayment.Type2", False))
            Row.Payts(0).EtPymtTrivialCommutationPayment3 = GetCellData(Flds, "Employment.Payment.TrivialCommutationPayment3", True)
            Row.Payts(0).EtPymtTrivialCommutationPaymentType3 = UCase(GetCellData(Flds, "Employment.Payment.TrivialCommutationPayment.Type3", False))
        End If

        ' Postgraduate loan fields are read only for years ending in 2020 or later.
        If UseTaxYearEnd >= 2020 Then
            Row.Payts(0).HasPostGrad = GetCellData(Flds, "HasPostGradLoan", False)
            Row.Payts(0).PostGrad = GetCellData(Flds, "PostGradLoan", True)
        End If

        Return Row
    End Function

#End Region

End Class
