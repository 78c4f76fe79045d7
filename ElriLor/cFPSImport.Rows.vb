' Loads Full Payment Submission rows from a delimited text file, optionally computes tax, NI,
' student loan and DEA figures for each row, and checks PAYE references. GetData2013FileS reads
' the file line by line, filters rows with ValidRow and builds each row through GetRows2013,
' appending it to a growing array. Problems are added to the shared exception array E and its
' count EC through AddExc, and loading carries on. The status label and progress bar are updated
' as rows are loaded and validated, and FP carries a running count of accepted rows between calls.
Imports VELROLIXBase
Imports System.Text.RegularExpressions

Partial Public Class cFPSImport
    Inherits VELROLIXBase._IImport

    ''' <summary>
    ''' Runs only when IsAuto or UsePAYERefFromSS is set. Every non-empty PAYE ref is stored through
    ''' AddRef. When UsePR is on, a row is also reported if its ref is missing, or if it has a ref
    ''' but no PRID.
    ''' </summary>
    Public Sub MakePRCol(Con As AlveNia.DataConnection,
                         R() As FPSRow, ByVal RC As Long, ByVal Offset As Long, ByVal TotNR As Long,
                         ByRef E() As Exceptions, ByRef EC As Integer, ByVal IsXML As Boolean)
        If IsAuto OrElse Properties.UsePAYERefFromSS Then
            For i = 0 To RC - 1
                ' Sets the row number shown in error messages. XML rows are numbered i+1 and other
                ' rows i+2, so for i=0 a text row is reported as 2.
                Dim l = i + Misc.IIf(IsXML, 1, 2)
                'Remember the PAYE ref for future uploads
                If R(i).PAYEREF <> "" Then AddRef(Con, R(i).PRID, R(i).PAYEREF)
                'If not using PR...just ignore this code
                If UsePR Then
                    'Validate
                    If R(i).PAYEREF = "" Then AddExc(E, EC, GetID(IsXML, R(i), l), "Missing [PAYE Ref] field.")
                    ' An empty PRID next to a non-empty PAYE ref means the ref matched none of the
                    ' stored refs.
                    If R(i).PRID = "" And R(i).PAYEREF <> "" Then AddExc(E, EC, GetID(IsXML, R(i), l), "The supplied [PAYE Ref] field does not match with any of the stored PAYE refs.")
                End If
                ' In VB, + binds tighter than &, so the sum is worked out before it is joined to
                ' the text. For example, Offset=100 and i=0 give "Record - 101".
                Lbl.Text = "Validation: Full Payment Submission: Record - " & i + 1 + Offset & " of " & TotNR
                Lbl.Refresh()
                IncPB()
                Lbl.Refresh()
            Next
        End If
    End Sub
    Private Sub GetData2013FileS(ByRef N As String, ByRef R() As FPSRow, ByRef RC As Integer, ByVal NR As Long, ByVal Del As String, ByVal IncHdrs As Boolean, ByVal CSV As Boolean, ByRef FP As Long, ByRef E() As Exceptions, ByRef EC As Integer, ByVal OffSet As Integer, ByVal TotNR As Long)

        ' Declared outside the Try so that the Catch can close the parser if opening or reading
        ' fails.
        Dim FileReader As Microsoft.VisualBasic.FileIO.TextFieldParser = Nothing
        Try
            Dim CCode As Integer
            CCode = 2
            Dim NewFPSR As FPSRow
            Dim RowR() As String

            RC = 0
            Dim enc As System.Text.Encoding

            ' Detects the file's encoding before the parser opens it, so fields are decoded
            ' correctly.
            enc = Misc.GetFileEncoding(N)
            FileReader = New Microsoft.VisualBasic.FileIO.TextFieldParser(N, enc)

            FileReader.TextFieldType = FileIO.FieldType.Delimited
            FileReader.SetDelimiters(Del)
            ' Quoted-field handling is set only for CSV input. Other delimiters keep the parser's
            ' default.
            If CSV Then FileReader.HasFieldsEnclosedInQuotes = CSV_DataEnc
            Dim R0 As Long
            R0 = 0
            ' The header row is read and thrown away. If reading it fails, the error is logged
            ' under "Hdr" and data loading still goes ahead.
            If IncHdrs Then
                R0 += 1
                Try
                    If Not FileReader.EndOfData Then
                        RowR = FileReader.ReadFields()
                    End If
                Catch exc As Exception
                    AddExc(E, EC, "Hdr", "ERROR:" & exc.Message)
                End Try
            End If
            Lbl.Text = "Loading: Full Payment Submission"
            Lbl.Refresh()
            ' SkipVal is refreshed from Properties before any rows are processed.
            SkipVal = Properties.SkipValidation

            While Not FileReader.EndOfData
                Try
                    Lbl.Refresh()
                    ' LineNumber is read before ReadFields, so CCode holds the number of the line
                    ' about to be parsed. It is then used as the row's ID and, shifted by OffSet,
                    ' as its reported position.
                    CCode = FileReader.LineNumber
                    RowR = FileReader.ReadFields
                    ' Blank rows, and rows whose HSCol flag is not true, are left out of R. They
                    ' still advance the progress bar through IncPB(2).
                    If ValidRow(RowR) Then
                        Lbl.Text = "Loading: Full Payment Submission: Record - " & RC + 1 + FP & " of " & TotNR
                        Lbl.Refresh()
                        NewFPSR = GetRows2013(RowR, CSV, CCode, E, EC, CCode + OffSet)
                        ' Grows R by exactly one slot, so R always holds RC accepted rows and
                        ' nothing else.
                        ReDim Preserve R(RC)
                        R(RC) = NewFPSR
                        RC += 1
                        IncPB()
                    Else
                        IncPB(2)
                    End If
                    CCode += 1
                Catch exc As Exception
                    AddExc(E, EC, CCode, "ERROR:" & exc.Message)
                End Try
            End While
            ' Adds this file's accepted rows to FP so that record numbers in the label continue
            ' across later calls.
            FP += RC
            FileReader.Close()
        Catch ex As Exception
            ' On a failure at file level, the parser is closed and the exception is passed to the
            ' caller.
            If Not FileReader Is Nothing Then FileReader.Close() : FileReader = Nothing
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Validates every row with row numbers starting at 1. UsePR is shared state, so forcing it
    ''' False here also turns off PAYE ref checks in any later MakePRCol call.
    ''' </summary>
    Public Sub Validation2013NoMsg(ByVal R() As FPSRow, ByVal RC As Long, ByRef E() As Exceptions, ByRef EC As Integer)
        UsePR = False
        For i = 0 To RC - 1
            Validate2013(R(i), i + 1, E, EC, True)
        Next
    End Sub

    ''' <summary>
    ''' A row counts as valid when at least one field is non-empty. If HSCol is set (not -1), the
    ''' field at HSCol must also convert to true through SToB. When that column is past the end of
    ''' the row, the empty string is used; for example, HSCol=3 on a two-field row tests SToB("").
    ''' </summary>
    Private Function ValidRow(ByVal Fld() As String) As Boolean
        Dim Rv As Boolean = False
        If Not Fld Is Nothing Then
            Dim i As Integer
            For i = 0 To UBound(Fld)
                If Fld(i) <> "" Then
                    Rv = True : Exit For
                End If
            Next
        End If
        If Rv AndAlso HSCol > -1 Then
            Dim H As String = ""
            If HSCol <= UBound(Fld) Then H = Fld(HSCol)
            Rv = SToB(H)
        End If
        Return Rv
    End Function
    ''' <summary>
    ''' Uppercases the ref before the lookup, so the keys in PayrollIDLookup must be stored in upper
    ''' case to match. Returns an empty string when there is no lookup or no match.
    ''' </summary>
    Public Function GetPRID(ByVal Ref As String) As String
        Dim Rv As String = ""
        If Not PayrollIDLookup Is Nothing Then
            Dim Ky As String = UCase(Ref)
            If PayrollIDLookup.ContainsKey(Ky) Then Rv = PayrollIDLookup(Ky)
        End If
        Return Rv
    End Function

    ''' <summary>
    ''' Builds the row with the three-argument overload. When DoCalcs is set, it then runs each
    ''' enabled calculation. Each calculation has its own flag, so an invalid input logs an error
    ''' and skips only the calculation it feeds, while the row itself is still returned.
    ''' </summary>
    Private Function GetRows2013(ByVal Flds() As String, ByVal CSV As Boolean, ByVal RID As Long, ByRef E() As Exceptions, ByRef EC As Long, ByVal ri As Integer) As FPSRow
        Dim Rv As FPSRow = GetRows2013(Flds, CSV, RID)

        Dim IsXML As Boolean = False
        If DoCalcs Then
            If CalcTax Then
                Dim DoTax As Boolean = True
                ' The previous pay and tax amounts may be empty. Only non-empty values must pass
                ' ValidAmtPenceR. The previous payment date is always passed to ValidateDate.
                If Rv.Payts(0).PrevPayInEmp <> "" Then
                    If Not ValidAmtPenceR(Rv.Payts(0).PrevPayInEmp, 9) Then
                        AddExc(E, EC, GetID(IsXML, Rv, ri), "Invalid or missing [Previous Pay In This Employment] field.")
                        DoTax = False
                    End If
                End If
                If Rv.Payts(0).PrevTaxInEmp <> "" Then
                    If Not ValidAmtPenceR(Rv.Payts(0).PrevTaxInEmp, 9) Then
                        AddExc(E, EC, GetID(IsXML, Rv, ri), "Invalid or missing [Previous Tax In This Employment] field.")
                        DoTax = False
                    End If
                End If
                If Not ValidateDate(Rv.Payts(0).PrevPaymentDate, False) Then
                    AddExc(E, EC, GetID(IsXML, Rv, ri), "Invalid [Previous Payment Date] field.")
                    DoTax = False
                End If
                If Rv.Payts(0).PrevPayInPrevEmp <> "" Then
                    If Not ValidAmtPenceR(Rv.Payts(0).PrevPayInPrevEmp, 9) Then
                        AddExc(E, EC, GetID(IsXML, Rv, ri), "Invalid [Pay In Prev Employment] field.")
                        DoTax = False
                    End If
                End If
                If Rv.Payts(0).PrevTaxInPrevEmp <> "" Then
                    If Not ValidAmtPenceR(Rv.Payts(0).PrevTaxInPrevEmp, 9) Then
                        AddExc(E, EC, GetID(IsXML, Rv, ri), "Invalid [Tax In Prev Employment] field.")
                        DoTax = False
                    End If
                End If
                If DoTax Then
                    TaxCalc(Rv)
                End If
            End If
            If CalcNI Then
                ' NI is handled separately for each of the four slots, p=1 to 4, and only for
                ' slots whose pay subject to NIC is above zero. Each slot has its own DoNI flag.
                For p = 1 To 4
                    If CDecS(Rv.Payts(0).EtNILnVPaySubjectToNIC(p)) > 0 Then
                        Dim DoNI As Boolean = True
                        If Rv.Payts(0).PrevEmployerNICToDate(p) <> "" Then
                            If Not ValidAmtPenceR(Rv.Payts(0).PrevEmployerNICToDate(p), 9) Then
                                AddExc(E, EC, GetID(IsXML, Rv, ri), "Invalid or missing [Prev Employee NIC To Date 1] field.")
                                DoNI = False
                            End If
                        End If
                        If Rv.Payts(0).PrevEmployeeNICToDate(p) <> "" Then
                            If Not ValidAmtPenceR(Rv.Payts(0).PrevEmployeeNICToDate(p), 9) Then
                                AddExc(E, EC, GetID(IsXML, Rv, ri), "Invalid or missing [Prev Employer NIC To Date 1] field.")
                                DoNI = False
                            End If
                        End If
                        ' Unlike the two checks above, these amounts are passed to ValidAmtPence
                        ' even when empty, so whether an empty value passes is decided by
                        ' ValidAmtPence.
                        If Not ValidAmtPence(Rv.Payts(0).PrevGrossEarningsForNICsYTD(p), 9) Then
                            AddExc(E, EC, GetID(IsXML, Rv, ri), "Invalid [Prev Gross Earnings For NICs YTD 1] field.")
                            DoNI = False
                        End If
                        If Not ValidAmtPence(Rv.Payts(0).PrevLELYTD(p), 9) Then
                            AddExc(E, EC, GetID(IsXML, Rv, ri), "Invalid [Prev LEL YTD 1] field.")
                            DoNI = False
                        End If
                        If Not ValidAmtPence(Rv.Payts(0).PrevLELtoPTYTD(p), 9) Then
                            AddExc(E, EC, GetID(IsXML, Rv, ri), "Invalid [Prev LEL to PT YTD 1] field.")
                            DoNI = False
                        End If
                        If Not ValidAmtPence(Rv.Payts(0).PrevPTtoUELYTD(p), 9) Then
                            AddExc(E, EC, GetID(IsXML, Rv, ri), "Invalid [Prev PT to UEL YTD 1] field.")
                            DoNI = False
                        End If
                        If DoNI Then
                            NICalc(Rv, p)
                        End If
                    End If
                Next
            End If
            If CalcSL Then
                Dim DoSL As Boolean = True
                If Not validYesNo(Rv.Payts(0).CalcStudLoanDeds, False) Then
                    AddExc(E, EC, GetID(IsXML, Rv, ri), "Invalid [Calc Student Loan Deductions] field.")
                    DoSL = False
                End If
                ' The plan type and previous recovery are checked only when the calc flag reads as
                ' yes. DoSL may already be False because of the flag check above.
                If SToB(Rv.Payts(0).CalcStudLoanDeds) Then
                    ' Accepts "1", "2", "01" or "02".
                    If Not Regex.IsMatch(Rv.Payts(0).EtPymtStudentLoanPlanType, "^[0]{0,1}[12]$") Then
                        AddExc(E, EC, GetID(IsXML, Rv, ri), "Invalid [Student Loan Plan Type] field.  Should be either 1 or 2") : DoSL = False
                    End If

                    If Rv.Payts(0).PrevStudLoanRec <> "" Then
                        If Not ValidAmtPenceR(Rv.Payts(0).PrevStudLoanRec, 9) Then AddExc(E, EC, GetID(IsXML, Rv, ri), "Invalid or missing [Prev Student Loan Recovered] field.") : DoSL = False
                    End If
                    If DoSL Then
                        SLCalc(Rv)
                    End If
                End If
            End If

            If CalcDEA Then
                Dim DoDEA As Boolean = True
                If Not validYesNo(Rv.Payts(0).DirectEarningsAttachment, False) Then
                    AddExc(E, EC, GetID(IsXML, Rv, ri), "Invalid [Direct Earnings Attachment] field.")
                    DoDEA = False
                End If
                If Not ValidDEARate(Rv.Payts(0).DEARate) Then
                    AddExc(E, EC, GetID(IsXML, Rv, ri), "Invalid [DEA Rate] field.")
                    DoDEA = False
                End If
                If Not ValidAmtPence(Rv.Payts(0).GrossEarningsforDEA, 9) Then
                    AddExc(E, EC, GetID(IsXML, Rv, ri), "Invalid [Gross Earnings for DEA] field.")
                    DoDEA = False
                End If
                ' These checks require that the DEA flag and the DEA rate are given together.
                ' DEACalc then runs only when the flag is yes and every check has passed.
                If SToB(Rv.Payts(0).DirectEarningsAttachment) And Rv.Payts(0).DEARate = "" Then
                    AddExc(E, EC, GetID(IsXML, Rv, ri), "[DEA Rate] must be entered if [Direct Earnings Attachment] is yes.")
                    DoDEA = False
                End If
                If Rv.Payts(0).DEARate <> "" And Not SToB(Rv.Payts(0).DirectEarningsAttachment) Then
                    AddExc(E, EC, GetID(IsXML, Rv, ri), "[Direct Earnings Attachment] must be yes if [DEA Rate] is entered.")
                    DoDEA = False
                End If
                If SToB(Rv.Payts(0).DirectEarningsAttachment) And Rv.Payts(0).GrossEarningsforDEA = "" Then
                    AddExc(E, EC, GetID(IsXML, Rv, ri), "[Gross Earnings for DEA] must be yes if [Direct Earnings Attachment] is yes.")
                    DoDEA = False
                End If
                If SToB(Rv.Payts(0).DirectEarningsAttachment) Then
                    If DoDEA Then
                        DEACalc(Rv)
                    End If
                End If

            End If
        End If
        Return Rv
    End Function

    ''' <summary>
    ''' Accepts H, HIGHER, L or LOWER in any case, and also the empty string, because the checks in
    ''' GetRows2013 decide whether a rate is required.
    ''' </summary>
    Private Function ValidDEARate(ByVal s As String) As Boolean
        Dim Rv As Boolean
        Select Case UCase(s)
            Case "H", "HIGHER", "L", "LOWER", ""
                Rv = True
            Case Else
                Rv = False
        End Select
        Return Rv
    End Function

End Class
