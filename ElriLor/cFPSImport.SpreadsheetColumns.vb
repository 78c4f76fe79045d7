' Reads the header row of a CSV or Excel payroll source, registers each header as a source column
' in SCols and links it to the matching destination column in DCols. It also records where the
' include-check and BACS hash columns sit and counts rows to size the progress bar. An Excel
' source is converted to CSV at FileProps.CSVFileName after its date and currency columns are
' formatted, so later reading works on CSV in both cases. After calculation, SaveCalcDataXLS or
' SaveCalcDataCSV writes tax, NI, student loan and DEA results back into the rows located through
' each FPSRow's RowID. ImportGlobal and GetPAYERefFromFile read submission-level values from FPS
' XML and join the employer office number and PAYE reference as "office/ref".
Imports VELROLIXBase.ColMatching

Partial Public Class cFPSImport
    Inherits VELROLIXBase._IImport



    ''' <summary>
    ''' Header names come from CSVHeaders(UseTaxYearEnd), not from the file itself. The file F is
    ''' opened only to count its records into NR, and CF is set to F so the caller reads the same
    ''' file unchanged. Del and DE set the delimiter and whether fields may be quoted.
    ''' </summary>
    Private Sub LoadCSVExcColsHdr(ByRef F As String, ByRef CF As String, ByRef NR As Long, Del As String, DE As Boolean)
        Dim TFP As Microsoft.VisualBasic.FileIO.TextFieldParser = Nothing
        Try

            Dim X As Integer
            TFP = New Microsoft.VisualBasic.FileIO.TextFieldParser(F)

            ' The column counter and both special positions are reset so a repeated load does not
            ' append to earlier results; -1 means "not found".
            SC = 0
            HSCol = -1
            BHCol = -1
            Dim ss() As String = CSVHeaders(UseTaxYearEnd)
            Dim ASPPIdx As Integer = -1
            Dim OSPPIdx As Integer = -1
            For X = 0 To UBound(ss)
                If ss(X) <> "" Then
                    Dim ColTxt As String = ss(X)
                    ' Headers are compared upper-cased with spaces removed, so "Ospp Ytd" becomes
                    ' "OSPPYTD". Only the first match of each special column is kept. A later
                    ' duplicate fails both tests and is added as an ordinary column.
                    If HSCol < 0 AndAlso Replace(UCase(ColTxt), " ", "") = ElriLor.Properties.UCheckIncludeCol Then
                        ' HSCol and BHCol hold the zero-based position X. AddSSCol receives X + 1
                        ' so column numbers are one-based, as in the Excel loader.
                        HSCol = X
                    ElseIf BHCol < 0 AndAlso (Replace(UCase(ColTxt), " ", "") = ElriLor.Properties.UBACSHashCol Or Replace(UCase(ColTxt), " ", "") = Properties.UBACSHashCol2) Then
                        BHCol = X
                    Else
                        ' AddSSCol returns the new entry's index in SCols, not the sheet position.
                        ' That index is what set1516Cols later needs.
                        Dim AddCol As Integer = AddSSCol(ColTxt, X + 1)

                        ' OSPPYTD and ASPPYTD are also kept as ordinary columns. Their SCols
                        ' indexes are remembered so set1516Cols can use them when no column
                        ' matched the SPPYTD or ShPPYTD destinations directly.
                        If ASPPIdx < 0 AndAlso Replace(UCase(ColTxt), " ", "") = "ASPPYTD" Then
                            ASPPIdx = AddCol
                        End If
                        If OSPPIdx < 0 AndAlso Replace(UCase(ColTxt), " ", "") = "OSPPYTD" Then
                            OSPPIdx = AddCol
                        End If
                    End If
                End If
            Next X

            ' Must run after every header is added, because it tests whether AddSSCol already gave
            ' the destination a source column.
            set1516Cols(OSPPIdx, ASPPIdx)

            TFP.TextFieldType = Microsoft.VisualBasic.FileIO.FieldType.Delimited
            TFP.HasFieldsEnclosedInQuotes = DE
            TFP.SetDelimiters(Del)

            CF = F
            NR = 0
            ' Every record is counted, the header line included. A record that fails to parse
            ' still counts, because its exception is caught inside the loop.
            Do Until TFP.EndOfData
                NR += 1
                Try
                    ss = TFP.ReadFields
                Catch ex As Exception
                Finally
                End Try
            Loop
            If Not FPS_SplitFile Then
                ' Two progress steps per record, less one. For example, a header plus 100 rows
                ' gives NR = 101 and a maximum of 201.
                IncPBMax(NR * 2 - 1)
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        Finally
            If TFP IsNot Nothing Then : TFP.Close() : TFP = Nothing : End If
        End Try
    End Sub

    ''' <summary>
    ''' Opens F without updating links and read-only, then reads row 1 of worksheet Sheet as
    ''' headers. The sheet is saved as CSV to FileProps.CSVFileName, and that path is returned in
    ''' CF, so later steps read CSV whatever the source was.
    ''' </summary>
    Private Sub LoadSSColsHdr(ByRef F As String, ByRef CF As String, ByRef NR As Long)
        Dim ExcApp As Microsoft.Office.Interop.Excel.Application = Nothing
        Dim ExcWBk As Microsoft.Office.Interop.Excel.Workbook = Nothing
        Dim ExcWSh As Microsoft.Office.Interop.Excel.Worksheet = Nothing
        Try
            ExcApp = New Microsoft.Office.Interop.Excel.Application
            ExcWBk = ExcApp.Workbooks.Open(F, False, True)
            ExcWSh = ExcWBk.Worksheets(Sheet)
            If Not FPS_SplitFile Then
                ' UsedRange row count includes the header row, matching the CSV loader's count.
                IncPBMax(ExcWSh.UsedRange.Rows.Count * 2 - 1)
            End If

            SC = 0
            HSCol = -1
            BHCol = -1
            Dim ASPPIdx As Integer = -1
            Dim OSPPIdx As Integer = -1

            For Col As Integer = 1 To ExcWSh.UsedRange.Columns.Count
                ' .text is the cell's displayed text, so headers are matched as shown in the
                ' sheet.
                If ExcWSh.Cells(1, Col).text <> "" Then
                    Dim ColTxt As String = ExcWSh.Cells(1, Col).text
                    If HSCol < 0 AndAlso Replace(UCase(ColTxt), " ", "") = ElriLor.Properties.UCheckIncludeCol Then
                        ' Converts Excel's one-based column to the same zero-based position the
                        ' CSV loader stores.
                        HSCol = Col - 1
                    ElseIf BHCol < 0 AndAlso (Replace(UCase(ColTxt), " ", "") = ElriLor.Properties.UBACSHashCol Or Replace(UCase(ColTxt), " ", "") = Properties.UBACSHashCol2) Then
                        BHCol = Col - 1
                    Else
                        Dim AddCol As Integer = AddSSCol(ColTxt, Col)

                        If ASPPIdx < 0 AndAlso Replace(UCase(ColTxt), " ", "") = "ASPPYTD" Then
                            ASPPIdx = AddCol
                        End If
                        If OSPPIdx < 0 AndAlso Replace(UCase(ColTxt), " ", "") = "OSPPYTD" Then
                            OSPPIdx = AddCol
                        End If
                    End If
                End If
            Next
            If FPS_SplitFile Then
                ' In split-file mode the progress bar is moved to 1 instead of having its maximum
                ' raised.
                SetPB(1)
            End If

            set1516Cols(OSPPIdx, ASPPIdx)

            NR = ExcWSh.UsedRange.Rows.Count

            CF = FileProps.CSVFileName

            ' Formatting is applied before SaveAs so the CSV text of date and currency cells comes
            ' out in those formats. The column lists depend on the DCols/SCols links made above,
            ' so this must follow AddSSCol and set1516Cols.
            VELROLIXBase.ColMatching.FormatDateSSCol(ExcWSh, VELROLIXBase.ColMatching.GetDateCols(DCols, SCols))
            VELROLIXBase.ColMatching.FormatCurrSSCol(ExcWSh, VELROLIXBase.ColMatching.GetCurrCols(DCols, SCols))

            ExcWSh.Activate()
            ' Saving as CSV writes only the active sheet, so Sheet is activated first.
            ExcWSh.SaveAs(CF, Microsoft.Office.Interop.Excel.XlFileFormat.xlCSV)

            ' The workbook is closed without saving, which discards the formatting changes; the
            ' CSV copy already holds them.
            ExcWBk.Close(False)
            ExcWSh = Nothing
            ExcWBk = Nothing
            ExcApp.Quit()

        Catch ex As Exception
            ' On failure the workbook is closed unsaved and Excel is quit so no instance stays
            ' open, then the error is rethrown with its message.
            If ExcWSh IsNot Nothing Then : ExcWSh = Nothing : End If
            If ExcWBk IsNot Nothing Then : ExcWBk.Close(False) : ExcWBk = Nothing : End If
            If ExcApp IsNot Nothing Then : ExcApp.Quit() : ExcApp = Nothing : End If
            Throw New Exception(ex.Message, ex)
        End Try

    End Sub


    ''' <summary>
    ''' Writes calculated results into worksheet Sheet. An already open WkBook is used when set;
    ''' otherwise F is opened in a new Excel instance. Nothing happens when R is Nothing.
    ''' </summary>
    Private Sub SaveCalcDataXLS(R() As FPSRow, F As String)
        Dim WB As Microsoft.Office.Interop.Excel.Workbook = Nothing
        Dim WS As Microsoft.Office.Interop.Excel.Worksheet = Nothing
        Dim ExcApp As Microsoft.Office.Interop.Excel.Application = Nothing

        If R Is Nothing Then : Exit Sub : End If
        Try

        If WkBook Is Nothing Then
            ExcApp = New Microsoft.Office.Interop.Excel.Application
            WB = ExcApp.Workbooks.Open(F)
            WS = WB.Worksheets(Sheet)
        Else
            WS = WkBook.Worksheets(Sheet)
        End If

        ' Only the first payment, Payts(0), of each row is written. RowID and the destination key
        ' together pick the cell for SetCellData.
        For RC As Integer = 0 To UBound(R)
            If CalcTax Then
                SetCellData(WS, R(RC).RowID, "Employment.FiguresToDate.TaxablePay", R(RC).Payts(0).EtFTDTaxablePay)
                SetCellData(WS, R(RC).RowID, "Employment.FiguresToDate.TotalTax", R(RC).Payts(0).EtFTDTotalTax)
                SetCellData(WS, R(RC).RowID, "Employment.Payment.TaxDeductedOrRefunded", R(RC).Payts(0).EtPymtTaxDeductedOrRefunded)
            End If

            If CalcNI Then
                ' NI letters 1 to 4 are handled separately. A letter's columns are written only
                ' when its pay subject to NIC is above zero, so a letter with "0" keeps its
                ' existing cells.
                For NC As Integer = 1 To 4
                    If CDecS(R(RC).Payts(0).EtNILnVPaySubjectToNIC(NC)) > 0 Then
                        SetCellData(WS, R(RC).RowID, "Employment.NIlettersAndValues.AtLELYTD" & NC, R(RC).Payts(0).EtNILnVAtLEL(NC))
                        SetCellData(WS, R(RC).RowID, "Employment.NIlettersAndValues.LELtoPTYTD" & NC, R(RC).Payts(0).EtNILnVLELtoPT(NC))
                        SetCellData(WS, R(RC).RowID, "Employment.NIlettersAndValues.PTtoUELYTD" & NC, R(RC).Payts(0).EtNILnVPTtoUEL(NC))
                        SetCellData(WS, R(RC).RowID, "Employment.NIlettersAndValues.TotalEmpNICInPd" & NC, R(RC).Payts(0).EtNILnVTotalEmpNIC(NC))
                        SetCellData(WS, R(RC).RowID, "Employment.NIlettersAndValues.TotalEmpNICYTD" & NC, R(RC).Payts(0).EtNILnVTotalEmpNICYTD(NC))
                        SetCellData(WS, R(RC).RowID, "Employment.NIlettersAndValues.EmpeeContribnsInPd" & NC, R(RC).Payts(0).EtNILnVEmpeeContribns(NC))
                        SetCellData(WS, R(RC).RowID, "Employment.NIlettersAndValues.EmpeeContribnsYTD" & NC, R(RC).Payts(0).EtNILnVEmpeeContribnsYTD(NC))
                        SetCellData(WS, R(RC).RowID, "Employment.NIlettersAndValues.GrossEarningsForNICsYTD" & NC, R(RC).Payts(0).EtNILnVGEForNICsYTD(NC))
                    End If
                Next
            End If

            ' Student loan figures need both the global CalcSL switch and the row's own
            ' CalcStudLoanDeds flag.
            If CalcSL AndAlso SToB(R(RC).Payts(0).CalcStudLoanDeds) Then
                SetCellData(WS, R(RC).RowID, "Employment.FiguresToDate.StudentLoansTD", R(RC).Payts(0).EtFTDStudentLoansTD)
                SetCellData(WS, R(RC).RowID, "Employment.Payment.StudentLoanRecovered", R(RC).Payts(0).EtPymtStudentLoanRecovered)
            End If

            If CalcDEA Then
                SetCellData(WS, R(RC).RowID, "Employment.Payment.DednsFromNetPay", R(RC).Payts(0).EtPymtDednsFromNetPay)
                SetCellData(WS, R(RC).RowID, "Employment.Payment.PayAfterStatDedns", R(RC).Payts(0).EtPymtPayAfterStatDedns)
                SetCellData(WS, R(RC).RowID, "DEADeductions", R(RC).Payts(0).DEADeductions)
            End If


        Next

        ' ExcApp is set only when this method opened the workbook, so that case saves, closes and
        ' quits. Otherwise the host workbook is saved with events off so its save handlers do not
        ' run. Saved = False forces the save, and Finally turns events back on even if the save
        ' fails.
        If ExcApp IsNot Nothing Then
            WB.Save()
            WB.Close(False)
            WB = Nothing
            ExcApp.Quit()
            ExcApp = Nothing
        Else
            WkBook.Application.EnableEvents = False
            Try
                WkBook.Saved = False
                WkBook.Save()
                WkBook.Saved = True
            Finally
                WkBook.Application.EnableEvents = True
            End Try

        End If
        Catch ex As Exception
            ' Only a workbook opened here is closed; WkBook is left open. The bare Throw keeps the
            ' original stack trace.
            If WB IsNot Nothing Then : WB.Close(False) : WB = Nothing : End If
            If ExcApp IsNot Nothing Then : ExcApp.Quit() : ExcApp = Nothing : End If
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Rewrites F through the temporary file F &amp; "_VELROLIX". Each record is read, its
    ''' calculated fields are patched when it matches a row, and it is written out; the temporary
    ''' file then replaces F. On error the temporary file is deleted and F is left as it was.
    ''' </summary>
    Private Sub SaveCalcDataCSV(R() As FPSRow, F As String)
        ' CSV data stuff
        Dim dstr As System.IO.StreamWriter = Nothing
        Dim TFP As Microsoft.VisualBasic.FileIO.TextFieldParser = Nothing
        If R Is Nothing Then : Exit Sub : End If

        Dim CSVFileName As String = F & "_VELROLIX"
        Try
        dstr = New System.IO.StreamWriter(CSVFileName, False)

        TFP = New Microsoft.VisualBasic.FileIO.TextFieldParser(F)
        TFP.TextFieldType = Microsoft.VisualBasic.FileIO.FieldType.Delimited
        TFP.SetDelimiters(CSV_Delimeter)
        TFP.HasFieldsEnclosedInQuotes = CSV_DataEnc
        ' NR is the one-based record number in the file, so the header line is record 1.
        Dim NR As Long = 1 'NB R.Length does not reflect actual rows in file
        Do Until TFP.EndOfData
            Dim ss() As String = TFP.ReadFields
            ' IR is -1 when no FPSRow matches this record number. Such records, the header among
            ' them, are written out unchanged.
            Dim IR As Integer = GetRowID(R, NR)
            If IR >= 0 Then
                If CalcTax Then
                    SetCellDatacsv(ss, R(IR).RowID, "Employment.FiguresToDate.TaxablePay", R(IR).Payts(0).EtFTDTaxablePay)
                    SetCellDatacsv(ss, R(IR).RowID, "Employment.FiguresToDate.TotalTax", R(IR).Payts(0).EtFTDTotalTax)
                    SetCellDatacsv(ss, R(IR).RowID, "Employment.Payment.TaxDeductedOrRefunded", R(IR).Payts(0).EtPymtTaxDeductedOrRefunded)
                End If

                If CalcNI Then
                    For NC As Integer = 1 To 4
                        ' As in the Excel writer, a letter's columns are patched only when its pay
                        ' subject to NIC is above zero.
                        If CDecS(R(IR).Payts(0).EtNILnVPaySubjectToNIC(NC)) > 0 Then
                            SetCellDatacsv(ss, R(IR).RowID, "Employment.NIlettersAndValues.AtLELYTD" & NC, R(IR).Payts(0).EtNILnVAtLEL(NC))
                            SetCellDatacsv(ss, R(IR).RowID, "Employment.NIlettersAndValues.LELtoPTYTD" & NC, R(IR).Payts(0).EtNILnVLELtoPT(NC))
                            SetCellDatacsv(ss, R(IR).RowID, "Employment.NIlettersAndValues.PTtoUELYTD" & NC, R(IR).Payts(0).EtNILnVPTtoUEL(NC))
                            SetCellDatacsv(ss, R(IR).RowID, "Employment.NIlettersAndValues.TotalEmpNICInPd" & NC, R(IR).Payts(0).EtNILnVTotalEmpNIC(NC))
                            SetCellDatacsv(ss, R(IR).RowID, "Employment.NIlettersAndValues.TotalEmpNICYTD" & NC, R(IR).Payts(0).EtNILnVTotalEmpNICYTD(NC))
                            SetCellDatacsv(ss, R(IR).RowID, "Employment.NIlettersAndValues.EmpeeContribnsInPd" & NC, R(IR).Payts(0).EtNILnVEmpeeContribns(NC))
                            SetCellDatacsv(ss, R(IR).RowID, "Employment.NIlettersAndValues.EmpeeContribnsYTD" & NC, R(IR).Payts(0).EtNILnVEmpeeContribnsYTD(NC))
                            SetCellDatacsv(ss, R(IR).RowID, "Employment.NIlettersAndValues.GrossEarningsForNICsYTD" & NC, R(IR).Payts(0).EtNILnVGEForNICsYTD(NC))
                        End If
                    Next
                End If

                If CalcSL AndAlso SToB(R(IR).Payts(0).CalcStudLoanDeds) Then
                    SetCellDatacsv(ss, R(IR).RowID, "Employment.FiguresToDate.StudentLoansTD", R(IR).Payts(0).EtFTDStudentLoansTD)
                    SetCellDatacsv(ss, R(IR).RowID, "Employment.Payment.StudentLoanRecovered", R(IR).Payts(0).EtPymtStudentLoanRecovered)
                End If

                If CalcDEA Then
                    SetCellDatacsv(ss, R(IR).RowID, "Employment.Payment.DednsFromNetPay", R(IR).Payts(0).EtPymtDednsFromNetPay)
                    SetCellDatacsv(ss, R(IR).RowID, "Employment.Payment.PayAfterStatDedns", R(IR).Payts(0).EtPymtPayAfterStatDedns)
                    SetCellDatacsv(ss, R(IR).RowID, "DEADeductions", R(IR).Payts(0).DEADeductions)
                End If

            End If

            NR += 1
            ' Every record is written back, matched or not, so the output keeps the input's record
            ' count and order.
            dstr.WriteLine(GenerateSting(ss))
        Loop
        Catch ex As Exception
            If dstr IsNot Nothing Then : dstr.Close() : dstr = Nothing : End If
            If TFP IsNot Nothing Then : TFP.Close() : TFP = Nothing : End If
            If My.Computer.FileSystem.FileExists(CSVFileName) Then : My.Computer.FileSystem.DeleteFile(CSVFileName) : End If
            Throw
        End Try
        dstr.Close()
        dstr.Dispose()
        dstr = Nothing
        TFP.Close()
        TFP.Dispose()
        TFP = Nothing
        System.Windows.Forms.Application.DoEvents()


        ' The temporary file replaces the original, overwriting any copy, and is then removed.
        My.Computer.FileSystem.DeleteFile(F)
        My.Computer.FileSystem.CopyFile(CSVFileName, F, True)
        My.Computer.FileSystem.DeleteFile(CSVFileName)

    End Sub

    ''' <summary>
    ''' Joins fields with CSV_Delimeter. A field containing the delimiter is wrapped in quotes
    ''' unless it already starts and ends with one. With ",", the field 1,200 becomes "1,200", while
    ''' "a,b" is left as it is. A Nothing array gives "".
    ''' </summary>
    Private Function GenerateSting(ByVal R() As String) As String
        Dim RS As String = ""
        If R Is Nothing Then : Return RS : End If

        For cc As Integer = 0 To UBound(R)
            Dim CV As String = R(cc)
            If InStr(CV, CSV_Delimeter) > 0 AndAlso Not (CV.StartsWith(Chr(34)) And CV.EndsWith(Chr(34))) Then
                CV = Chr(34) & CV & Chr(34)
            End If
            If cc > 0 Then : RS &= CSV_Delimeter : End If
            RS &= CV
        Next
        Return RS
    End Function

    ''' <summary>
    ''' Builds a Finder from the record number and passes its IsMatch as the predicate to
    ''' Array.FindIndex. The result is the first matching index in R, or -1.
    ''' </summary>
    Private Function GetRowID(R() As FPSRow, i As Long) As Integer
        Dim F As New Finder(i)
        Return Array.FindIndex(R, AddressOf F.IsMatch)
    End Function

    ''' <summary>
    ''' For tax year end 2016 or later, maps the OSPPYTD column to Employment.Payment.SPPYTD and
    ''' ASPPYTD to Employment.Payment.ShPPYTD. This happens only when those destinations have no
    ''' source column yet (SrcCol &lt; 0), so a direct header match takes priority. Both sides are
    ''' linked: SCols.FID points at the destination, and the destination's SrcCol holds the SCols
    ''' index.
    ''' </summary>
    Private Sub set1516Cols(OSPP As Integer, ASPP As Short)
        ' With UseTaxYearEnd 2015 or earlier, the mapping is left unchanged.
        If UseTaxYearEnd >= 2016 Then
            If OSPP >= 0 AndAlso DCols(Keys(UCase("Employment.Payment.SPPYTD"))).SrcCol < 0 Then
                SCols(OSPP).FID = VELROLIXBase.ColMatching.GetColID(DCols, "SPPYTD")
                ' GetColID returns -1 when the name is not found. Only FID is then updated and no
                ' destination is linked.
                If SCols(OSPP).FID > -1 Then
                    DCols(SCols(OSPP).FID).SrcName = SCols(OSPP).Nm
                    DCols(SCols(OSPP).FID).SrcCol = OSPP
                End If
            End If
            If ASPP >= 0 AndAlso DCols(Keys(UCase("Employment.Payment.ShPPYTD"))).SrcCol < 0 Then
                SCols(ASPP).FID = VELROLIXBase.ColMatching.GetColID(DCols, "ShPPYTD")
                If SCols(ASPP).FID > -1 Then
                    DCols(SCols(ASPP).FID).SrcName = SCols(ASPP).Nm
                    DCols(SCols(ASPP).FID).SrcCol = ASPP
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Grows SCols by one with ReDim Preserve and stores the name, the one-based sheet column and
    ''' the matched destination index. The new index is returned and SC is advanced, so SC always
    ''' equals the number of entries.
    ''' </summary>
    Private Function AddSSCol(ByRef N As String, ByRef Col As Integer)
        If Not IsMissing(N) Then
            ReDim Preserve SCols(SC)
            SCols(SC) = New VELROLIXBase.SpreadsheetCols
            SCols(SC).Nm = N
            SCols(SC).ColId = Col
            SCols(SC).FID = GetColID(DCols, N)
            If SCols(SC).FID > -1 Then
                DCols(SCols(SC).FID).SrcName = N
                ' SrcCol holds the SCols index, while ColId holds the sheet column. If two headers
                ' match the same destination, the later one overwrites the link.
                DCols(SCols(SC).FID).SrcCol = SC
            End If
            AddSSCol = SC
            SC += 1
        Else
            AddSSCol = 0
        End If

    End Function

    ''' <summary>
    ''' Copies the FinalSubmission and QuestionsAndDeclarations values from the node into the
    ''' Imported_ fields as read. The employer reference is kept only when both parts are present.
    ''' For example, "123" and "AB456" give "123/AB456"; if either is empty, the result is "".
    ''' </summary>
    Private Sub ImportGlobal(Nd As Xml.XmlNode)
        Imported_BecauseSchemeCeased = GetXMLVal(Nd, "FinalSubmission/BecauseSchemeCeased")
        Imported_CeasedDate = GetXMLVal(Nd, "FinalSubmission/DateSchemeCeased")
        Imported_ForYear = GetXMLVal(Nd, "FinalSubmission/ForYear")
        Imported_FreeOfTaxPaymentsMadeToEmployee = GetXMLVal(Nd, "QuestionsAndDeclarations/FreeOfTaxPaymentsMadeToEmployee")
        Imported_ExpensesVouchersOrBenefitsFromOthers = GetXMLVal(Nd, "QuestionsAndDeclarations/ExpensesVouchersOrBenefitsFromOthers")
        Imported_PersonEmployeedOutsideUKWorkedFor30DaysOrMore = GetXMLVal(Nd, "QuestionsAndDeclarations/PersonEmployedOutsideUKWorkedFor30DaysOrMore")
        Imported_PayToSomeoneElse = GetXMLVal(Nd, "QuestionsAndDeclarations/PayToSomeoneElse")
        Imported_P11DFormsDue = GetXMLVal(Nd, "QuestionsAndDeclarations/P11DFormsDue")
        Imported_ServiceCompany = GetXMLVal(Nd, "QuestionsAndDeclarations/ServiceCompany")

        Dim Off, Ref As String
        Off = GetXMLVal(Nd, "EmpRefs/OfficeNo")
        Ref = GetXMLVal(Nd, "EmpRefs/PayeRef")
        If Off <> "" And Ref <> "" Then
            m_Loaded_XML_EmpRefTaxOff = Off & "/" & Ref
        Else
            m_Loaded_XML_EmpRefTaxOff = ""
        End If

    End Sub

    ''' <summary>
    ''' Loads F through LoadXMLObj using the enveloped or bare FullPaymentSubmission path. The bare
    ''' node is preferred when present; otherwise the enveloped one is used. Returns "" when loading
    ''' fails or either reference part is empty.
    ''' </summary>
    Public Function GetPAYERefFromFile(F As String) As String
        Dim oXMLDoc As New Xml.XmlDocument
        Dim Ret As String = ""
        Dim RNm As String = ""
        If LoadXMLObj(oXMLDoc, F, "//GovTalkMessage/Body/IRenvelope/FullPaymentSubmission", "//FullPaymentSubmission", True, RNm) Then
            Dim Nd As Xml.XmlNode
            If oXMLDoc.SelectSingleNode("//FullPaymentSubmission") Is Nothing Then
                Nd = oXMLDoc.SelectSingleNode("//GovTalkMessage/Body/IRenvelope/FullPaymentSubmission")
            Else
                Nd = oXMLDoc.SelectSingleNode("//FullPaymentSubmission")
            End If


            Dim Off, Ref As String
            Off = GetXMLVal(Nd, "EmpRefs/OfficeNo")
            Ref = GetXMLVal(Nd, "EmpRefs/PayeRef")
            If Off <> "" And Ref <> "" Then
                Ret = Off & "/" & Ref
            End If
        End If

        Return Ret
    End Function

End Class
