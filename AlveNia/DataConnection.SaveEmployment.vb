' Reads, writes and deletes payment rows in the Payments table, clears payroll default dates and
' records submissions, all through the shared Connection. Every public method takes one
' connection, runs its commands on it and closes it before returning. On an exception the method
' closes the connection, shows the message in a message box and returns a fallback value instead
' of rethrowing. GetLastSubEmployment fills an Employment from a stored row and calls SetOrigs,
' and SaveEmployment later writes the fields whose Touched_ flags are set, or every field on
' insert. AddSubToPR stores a submission only once per payroll, type and trimmed file name, and
' hands back the existing ID otherwise.
Imports System
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports VELROLIXDataClasses
Imports System.Xml

Partial Public Class DataConnection
    Inherits Object

    ''' <summary>
    ''' Builds an Employment from the row LastSubEmploymentRec returns for employee eID and filter
    ''' cetID, and stamps it with the caller's pID as its ID. If there is no connection, eID is not
    ''' positive or no row comes back, it returns a fresh InitNew object carrying eID instead. It
    ''' returns Nothing only after an exception.
    ''' </summary>
    Public Function GetLastSubEmployment(ByVal pID As Long, ByVal eID As Long, ByVal cetID As Long) As VELROLIXDataClasses.Employment
        Dim Ans As New Employment
        Dim gotIt As Boolean = False
        Dim cnn As OleDbConnection = Nothing
        Dim recordSet As OleDbDataReader = Nothing

        Try

            ' Commands run on this connection without calling Open, so Connection is expected to
            ' return it already open; Nothing means no database is available.
            cnn = Connection
            If Not cnn Is Nothing Then
                ' With eID zero or negative no query runs, gotIt stays False and the InitNew
                ' fallback below is used.
                If eID > 0 Then
                    recordSet = Me.LastSubEmploymentRec(cnn, eID, cetID)
                    ' Only the first row the reader yields is used; any further rows are ignored.
                    If recordSet.Read Then
                        ' ID comes from pID, not from the row. With pID = 0, a later
                        ' SaveEmployment sees ID <= 0 and inserts a new row. With pID = 57 it
                        ' updates paymentID 57 with these values.
                        Ans.ID = pID
                        Ans.EmpID = CLongS(GetText(recordSet, "employeeID"))
                        Ans.FPSSubmitted = SToB(GetText(recordSet, "FPSSubmitted"))
                        Ans.Refunded = SToB(GetText(recordSet, "Refunded"))
                        Ans.RefundID = GetText(recordSet, "RefundID")
                        Ans.PayId = GetText(recordSet, "PayId")
                        Ans.FTD_GrossPay = GetText(recordSet, "FTDGrossPay")
                        Ans.FTD_TaxablePay = GetText(recordSet, "FTDTaxablePay")
                        Ans.FTD_TotalTax = GetText(recordSet, "FTDTotalTax")
                        Ans.IncBHC = GetText(recordSet, "IncBHC")
                        Ans.OrigSortCode = GetText(recordSet, "OrigSortCode")
                        Ans.RecSortCode = GetText(recordSet, "RecSortCode")
                        Ans.BACSRndStr = GetText(recordSet, "BACSRndStr")
                        Ans.PayFreq = GetText(recordSet, "PayFreq")
                        Ans.PmtDate = GetText(recordSet, "PmtDate")
                        Ans.LateReason = GetText(recordSet, "LateReportingReason")
                        Ans.WeekNo = GetText(recordSet, "WeekNo")
                        Ans.MonthNo = GetText(recordSet, "MonthNo")
                        Ans.PeriodsCovered = GetText(recordSet, "PeriodsCovered")
                        Ans.HoursWorked = GetText(recordSet, "HoursWorked")
                        Ans.TaxCode = GetText(recordSet, "TaxCode")
                        Ans.BasisNonCumulative = GetText(recordSet, "BasisNonCumulative")
                        Ans.GrossPay = GetText(recordSet, "GrossPay")
                        Ans.GrossPayExcTCP = GetText(recordSet, "GrossPayExcTCP")
                        Ans.TaxablePay = GetText(recordSet, "TaxablePay")
                        Ans.NonTaxOrNICPmt = GetText(recordSet, "NonTaxOrNICPmt")
                        Ans.DednsFromNetPay = GetText(recordSet, "DednsFromNetPay")
                        Ans.PayAfterStatDedns = GetText(recordSet, "PayAfterStatDedns")
                        Ans.TaxDeductedOrRefunded = GetText(recordSet, "TaxDeductedOrRefunded")
                        Ans.TrivialCommutationPayment = GetText(recordSet, "TCPAmount")
                        Ans.TCPType = GetText(recordSet, "TCPType")
                        Ans.SCON = GetText(recordSet, "Payment/SCON")
                        Ans.UCFPLSNonTax = GetText(recordSet, "UCFPLSNonTax")
                        Ans.UCFPLSTot = GetText(recordSet, "UCFPLSTot")
                        Ans.UseEmeTaxCode = GetText(recordSet, "UseEmeTaxCode")
                        Ans.UseEmeTaxCode = GetText(recordSet, "UseEmeTaxCode")
                        Ans.PaytTyp = GetText(recordSet, "PaytTyp")
                        ' These six links are not read from the row; they are set to Nothing on
                        ' every load.
                        Ans.NILV = Nothing
                        Ans.SSPID = Nothing
                        Ans.SMPID = Nothing
                        Ans.OSPPID = Nothing
                        Ans.ASPPID = Nothing
                        Ans.SAPID = Nothing

                        Ans.ExtRef = GetText(recordSet, "ExtRef")
                        ' SetOrigs runs only after every field is assigned, so the loaded values
                        ' become the starting state for later change tracking.
                        Ans.SetOrigs()
                        gotIt = True
                    End If
                End If
                ' The reader is closed before its connection, and both are closed before Return,
                ' so the caller never receives anything still open.
                If Not (recordSet Is Nothing) AndAlso Not recordSet.IsClosed Then
                    recordSet.Close()
                End If
                If Not (cnn Is Nothing) Then
                    cnn.Close()
                End If
                ' No row was read, so the half-filled object is reset through InitNew and only the
                ' employee key is kept.
                If Not gotIt Then
                    Ans.InitNew()
                    Ans.EmpID = eID
                End If
                Return Ans
            End If
            ' Reached only when Connection returned Nothing. The caller still gets a usable new
            ' Employment rather than Nothing.
            Ans.InitNew()
            Ans.EmpID = eID
            Return Ans

        Catch ex As Exception
            If Not (recordSet Is Nothing) AndAlso Not recordSet.IsClosed Then
                recordSet.Close()
            End If
            If Not (cnn Is Nothing) Then
                cnn.Close()
            End If
            ' After the message box, control falls through to Return Nothing, so callers must
            ' check for Nothing before using the result.
            MsgBox(ex.Message)
        End Try
        Return Nothing
    End Function

     ''' <summary>
     ''' Returns the PmtDate text of the first row from LastSubEmploymentRecDate. It returns an
     ''' empty string when there is no connection, eID is not positive, no row matches, or an
     ''' exception occurs.
     ''' </summary>
     Public Function GetLastSubEmploymentDate(ByVal pID As Long, ByVal eID As Long, ByVal cetID As Long) As String
        Dim Ans As String = ""
        Dim cnn As OleDbConnection = Nothing
        Dim recordSet As OleDbDataReader = Nothing

        Try

            cnn = Connection
            If Not cnn Is Nothing Then
                If eID > 0 Then
                    recordSet = Me.LastSubEmploymentRecDate(cnn, eID, cetID)
                    ' No row leaves Ans as the empty string it started with.
                    If recordSet.Read Then
                        Ans = GetText(recordSet, "PmtDate")
                    End If
                    recordSet.Close()
                End If
                cnn.Close()
            End If
            Return Ans
        Catch ex As Exception
            If Not (recordSet Is Nothing) AndAlso Not recordSet.IsClosed Then
                recordSet.Close()
            End If
            If Not (cnn Is Nothing) Then
                cnn.Close()
            End If
            MsgBox(ex.Message)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Handles the names in B with IsPaid False first, then the names in A with IsPaid True, both
    ''' through the four-argument overload.
    ''' </summary>
    Private Sub SetIsPaidFlags(ByVal EN As XmlNode, ByVal B As String(), ByVal A As String(), ByVal Typ As String)
        SetIsPaidFlags(EN, B, Typ, False)
        SetIsPaidFlags(EN, A, Typ, True)
    End Sub

    Private Sub SetIsPaidFlags(ByVal EN As XmlNode, ByVal A As String(), ByVal Typ As String, ByVal IsPaid As Boolean)
    End Sub

    ''' <summary>
    ''' Writes Emp to Payments through SQLBuilder. An ID of zero or less produces an INSERT; any
    ''' positive ID produces an UPDATE of that paymentID. After an insert the generated key is
    ''' written back into Emp through ByRef.
    ''' </summary>
    Public Sub SaveEmployment(ByRef Emp As Employment, ByVal payrollID As Long, ByVal employeeID As Long)
        Dim cnn As OleDbConnection = Nothing
        Dim Doing_INSERT As Boolean

        Try
            cnn = Connection
            If Not cnn Is Nothing Then
                Dim SB As New SQLBuilder
                SB.TableName = "Payments"
                SB.IDName = "paymentID"
                SB.IDValue = CStr(Emp.ID)
                ' For example, Emp.ID = 0 gives True and an insert, while Emp.ID = 12 gives False
                ' and an update keyed on paymentID 12.
                Doing_INSERT = (Emp.ID <= 0)
                SB.IsInsert = Doing_INSERT
                ' The employeeID argument is applied only to new rows. An update keeps whatever
                ' EmpID the object already holds.
                If Doing_INSERT Then
                    Emp.EmpID = employeeID
                End If
                ' The third argument passes the field's Touched_ flag, forced to True on insert,
                ' so a new row receives every column listed here.
                SB.AddN("employeeID", CStr(Emp.EmpID), Emp.Touched_EmpID Or Doing_INSERT)
                SB.AddB("FPSSubmitted", Emp.FPSSubmitted, Emp.Touched_FPSSubmitted Or Doing_INSERT)
                SB.AddB("Refunded", Emp.Refunded, Emp.Touched_Refunded Or Doing_INSERT)
                SB.AddN("RefundID", Emp.RefundID, Emp.Touched_RefundID Or Doing_INSERT)
                SB.Add("PayId", Emp.PayId, Emp.Touched_PayId Or Doing_INSERT)
                SB.AddN("FTDGrossPay", Emp.FTD_GrossPay, Emp.Touched_FTD_GrossPay Or Doing_INSERT)
                SB.AddN("FTDTaxablePay", Emp.FTD_TaxablePay, Emp.Touched_FTD_TaxablePay Or Doing_INSERT)
                SB.AddN("FTDTotalTax", Emp.FTD_TotalTax, Emp.Touched_FTD_TotalTax Or Doing_INSERT)
                SB.AddB("IncBHC", Emp.IncBHC, Emp.Touched_IncBHC Or Doing_INSERT)
                SB.Add("OrigSortCode", Emp.OrigSortCode, Emp.Touched_OrigSortCode Or Doing_INSERT)
                SB.Add("RecSortCode", Emp.RecSortCode, Emp.Touched_RecSortCode Or Doing_INSERT)
                SB.Add("BACSRndStr", Emp.BACSRndStr, Emp.Touched_BACSRndStr Or Doing_INSERT)
                SB.Add("PayFreq", Emp.PayFreq, Emp.Touched_PayFreq Or Doing_INSERT)
                SB.AddD("PmtDate", Emp.PmtDate, Emp.Touched_PmtDate Or Doing_INSERT)
                SB.Add("lateReportingReason", Emp.LateReason, Emp.Touched_LateReason Or Doing_INSERT)
                SB.AddN("WeekNo", Emp.WeekNo, Emp.Touched_WeekNo Or Doing_INSERT)
                SB.AddN("MonthNo", Emp.MonthNo, Emp.Touched_MonthNo Or Doing_INSERT)
                SB.AddN("PeriodsCovered", Emp.PeriodsCovered, Emp.Touched_PeriodsCovered Or Doing_INSERT)
                SB.Add("HoursWorked", Emp.HoursWorked, Emp.Touched_HoursWorked Or Doing_INSERT)
                SB.Add("TaxCode", Emp.TaxCode, Emp.Touched_TaxCode Or Doing_INSERT)
                SB.AddB("BasisNonCumulative", Emp.BasisNonCumulative, Emp.Touched_BasisNonCumulative Or Doing_INSERT)
                SB.AddN("GrossPay", Emp.GrossPay, Emp.Touched_GrossPay Or Doing_INSERT)
                SB.AddN("GrossPayExcTCP", Emp.GrossPayExcTCP, Emp.Touched_GrossPayExcTCP Or Doing_INSERT)
                SB.AddN("TaxablePay", Emp.TaxablePay, Emp.Touched_TaxablePay Or Doing_INSERT)
                SB.AddN("DednsFromNetPay", Emp.DednsFromNetPay, Emp.Touched_DednsFromNetPay Or Doing_INSERT)
                SB.AddN("PayAfterStatDedns", Emp.PayAfterStatDedns, Emp.Touched_PayAfterStatDedns Or Doing_INSERT)
                SB.AddN("TaxDeductedOrRefunded", Emp.TaxDeductedOrRefunded, Emp.Touched_TaxDeductedOrRefunded Or Doing_INSERT)
                SB.AddN("TCPAmount", Emp.TrivialCommutationPayment, Emp.Touched_TrivialCommutationPayment Or Doing_INSERT)
                SB.Add("TCPType", Emp.TCPType, Emp.Touched_TCPType Or Doing_INSERT)
                SB.AddN("NonTaxOrNICPmt", Emp.NonTaxOrNICPmt, Emp.Touched_NonTaxOrNICPmt Or Doing_INSERT)
                SB.AddN("UCFPLSTot", Emp.UCFPLSTot, Emp.Touched_UCFPLSTot Or Doing_INSERT)
                SB.AddN("UCFPLSNonTax", Emp.UCFPLSNonTax, Emp.Touched_UCFPLSNonTax Or Doing_INSERT)
                SB.AddB("UseEmeTaxCode", Emp.UseEmeTaxCode, Emp.Touched_UseEmeTaxCode Or Doing_INSERT)
                SB.Add("PaytTyp", Emp.PaytTyp, Emp.Touched_PaytTyp Or Doing_INSERT)
                SB.Add("ExtRef", Emp.ExtRef, Emp.Touched_ExtRef Or Doing_INSERT)
                ' BuildStatement and SetParameters run only after every Add call. OLE DB binds ?
                ' placeholders by position, so the statement and its parameters must be produced
                ' from the same builder state.
                Dim cmd As New OleDbCommand(SB.BuildStatement, cnn)
                SB.SetParameters(cmd)
                cmd.ExecuteNonQuery()
                If SB.IsInsert Then
                    ' IDENTITY runs on the same connection, before it is closed, so that it reads
                    ' the key of the row just inserted; the key is written back through the ByRef
                    ' Emp.
                    Emp.ID = CLongS(IDENTITY(cnn))
                End If
                ' SetOrigs is reached only after the command and any key read succeed. A failed
                ' save leaves Emp's tracked state and, for an insert, its ID of zero or less
                ' unchanged.
                Emp.SetOrigs()
                If Not (cnn Is Nothing) Then
                    cnn.Close()
                End If
            End If
        Catch ex As Exception
            If Not (cnn Is Nothing) Then
                cnn.Close()
            End If
            ' The exception is not passed on, so callers cannot tell a failed save from a
            ' successful one except by Emp.ID staying at zero or less after an attempted insert.
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Performs the same insert-or-update on Payments as SaveEmployment, with the same columns and
    ''' the same Touched_ rules.
    ''' </summary>
    Public Sub SaveEmploymentWOStat(ByRef Emp As Employment, ByVal payrollID As Long, ByVal employeeID As Long)
        Dim cnn As OleDbConnection = Nothing
        Dim Doing_INSERT As Boolean

        Try
            cnn = Connection
            If Not cnn Is Nothing Then
                Dim SB As New SQLBuilder
                SB.TableName = "Payments"
                SB.IDName = "paymentID"
                SB.IDValue = CStr(Emp.ID)
                Doing_INSERT = (Emp.ID <= 0)
                SB.IsInsert = Doing_INSERT
                If Doing_INSERT Then
                    Emp.EmpID = employeeID
                End If
                SB.AddN("employeeID", CStr(Emp.EmpID), Emp.Touched_EmpID Or Doing_INSERT)
                SB.AddB("FPSSubmitted", Emp.FPSSubmitted, Emp.Touched_FPSSubmitted Or Doing_INSERT)
                SB.AddB("Refunded", Emp.Refunded, Emp.Touched_Refunded Or Doing_INSERT)
                SB.AddN("RefundID", Emp.RefundID, Emp.Touched_RefundID Or Doing_INSERT)
                SB.Add("PayId", Emp.PayId, Emp.Touched_PayId Or Doing_INSERT)
                SB.AddN("FTDGrossPay", Emp.FTD_GrossPay, Emp.Touched_FTD_GrossPay Or Doing_INSERT)
                SB.AddN("FTDTaxablePay", Emp.FTD_TaxablePay, Emp.Touched_FTD_TaxablePay Or Doing_INSERT)
                SB.AddN("FTDTotalTax", Emp.FTD_TotalTax, Emp.Touched_FTD_TotalTax Or Doing_INSERT)
                SB.AddB("IncBHC", Emp.IncBHC, Emp.Touched_IncBHC Or Doing_INSERT)
                SB.Add("OrigSortCode", Emp.OrigSortCode, Emp.Touched_OrigSortCode Or Doing_INSERT)
                SB.Add("RecSortCode", Emp.RecSortCode, Emp.Touched_RecSortCode Or Doing_INSERT)
                SB.Add("BACSRndStr", Emp.BACSRndStr, Emp.Touched_BACSRndStr Or Doing_INSERT)
                SB.Add("PayFreq", Emp.PayFreq, Emp.Touched_PayFreq Or Doing_INSERT)
                SB.AddD("PmtDate", Emp.PmtDate, Emp.Touched_PmtDate Or Doing_INSERT)
                SB.Add("lateReportingReason", Emp.LateReason, Emp.Touched_LateReason Or Doing_INSERT)
                SB.AddN("WeekNo", Emp.WeekNo, Emp.Touched_WeekNo Or Doing_INSERT)
                SB.AddN("MonthNo", Emp.MonthNo, Emp.Touched_MonthNo Or Doing_INSERT)
                SB.AddN("PeriodsCovered", Emp.PeriodsCovered, Emp.Touched_PeriodsCovered Or Doing_INSERT)
                SB.Add("HoursWorked", Emp.HoursWorked, Emp.Touched_HoursWorked Or Doing_INSERT)
                SB.Add("TaxCode", Emp.TaxCode, Emp.Touched_TaxCode Or Doing_INSERT)
                SB.AddB("BasisNonCumulative", Emp.BasisNonCumulative, Emp.Touched_BasisNonCumulative Or Doing_INSERT)
                SB.AddN("GrossPay", Emp.GrossPay, Emp.Touched_GrossPay Or Doing_INSERT)
                SB.AddN("GrossPayExcTCP", Emp.GrossPayExcTCP, Emp.Touched_GrossPayExcTCP Or Doing_INSERT)
                SB.AddN("TaxablePay", Emp.TaxablePay, Emp.Touched_TaxablePay Or Doing_INSERT)
                ' NonTaxOrNICPmt is added at this position here but later in SaveEmployment. That
                ' changes only the column order in the built statement, not the values written.
                SB.AddN("NonTaxOrNICPmt", Emp.NonTaxOrNICPmt, Emp.Touched_NonTaxOrNICPmt Or Doing_INSERT)
                SB.AddN("DednsFromNetPay", Emp.DednsFromNetPay, Emp.Touched_DednsFromNetPay Or Doing_INSERT)
                SB.AddN("PayAfterStatDedns", Emp.PayAfterStatDedns, Emp.Touched_PayAfterStatDedns Or Doing_INSERT)
                SB.AddN("TaxDeductedOrRefunded", Emp.TaxDeductedOrRefunded, Emp.Touched_TaxDeductedOrRefunded Or Doing_INSERT)
                SB.AddN("TCPAmount", Emp.TrivialCommutationPayment, Emp.Touched_TrivialCommutationPayment Or Doing_INSERT)
                SB.Add("TCPType", Emp.TCPType, Emp.Touched_TCPType Or Doing_INSERT)
                SB.AddN("UCFPLSTot", Emp.UCFPLSTot, Emp.Touched_UCFPLSTot Or Doing_INSERT)
                SB.AddN("UCFPLSNonTax", Emp.UCFPLSNonTax, Emp.Touched_UCFPLSNonTax Or Doing_INSERT)
                SB.AddB("UseEmeTaxCode", Emp.UseEmeTaxCode, Emp.Touched_UseEmeTaxCode Or Doing_INSERT)
                SB.Add("PaytTyp", Emp.PaytTyp, Emp.Touched_PaytTyp Or Doing_INSERT)
                SB.Add("ExtRef", Emp.ExtRef, Emp.Touched_ExtRef Or Doing_INSERT)
                Dim cmd As New OleDbCommand(SB.BuildStatement, cnn)
                SB.SetParameters(cmd)
                cmd.ExecuteNonQuery()
                If SB.IsInsert Then
                    ' The new key replaces Emp.ID only on insert, so a repeated save of the same
                    ' object becomes an update.
                    Emp.ID = CLongS(IDENTITY(cnn))
                End If
                Emp.SetOrigs()
                If Not (cnn Is Nothing) Then
                    cnn.Close()
                End If
            End If
        Catch ex As Exception
            If Not (cnn Is Nothing) Then
                cnn.Close()
            End If
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the Payments row whose paymentID equals Employment.ID. A non-positive or unknown ID
    ''' matches nothing and removes no rows.
    ''' </summary>
    Public Sub DeleteEmployment(ByRef Employment As Employment, ByVal payrollID As Long, ByVal employeeID As Long)
        Dim cnn As OleDbConnection = Nothing

        Try
            cnn = Connection
            If Not cnn Is Nothing Then
                Dim SQuery As New OleDbCommand("DELETE * FROM payments WHERE (((payments.paymentID)=?));", cnn)
                ' The parameter name is for readability only; OLE DB matches it to the single ? by
                ' position.
                SQuery.Parameters.AddWithValue("[paymentID]", Employment.ID)
                SQuery.ExecuteNonQuery()
                If Not (cnn Is Nothing) Then
                    cnn.Close()
                End If
            End If
        Catch ex As Exception
            If Not (cnn Is Nothing) Then
                cnn.Close()
            End If
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Sets defDate to NULL on the payroll with this payrollID. It returns False without touching
    ''' the database when payrollID is zero or negative, and False after an exception.
    ''' </summary>
    Public Function ClearDefDate(ByVal payrollID As Long) As Boolean
        Dim ans As Boolean = False
        If payrollID > 0 Then
            Dim cnn As OleDbConnection = Nothing
            Try
                cnn = Connection
                If Not cnn Is Nothing Then
                    Dim SQuery As New OleDbCommand("UPDATE payrolls SET defDate = NULL WHERE (((payrolls.payrollID)=?));", cnn)
                    SQuery.Parameters.AddWithValue("[payrollID]", payrollID)
                    SQuery.ExecuteNonQuery()
                    If Not (cnn Is Nothing) Then
                        cnn.Close()
                    End If
                End If
                ' Set whenever no exception occurred, including when Connection returned Nothing
                ' and no update was run.
                ans = True
            Catch ex As Exception
                If Not (cnn Is Nothing) Then
                    cnn.Close()
                End If
                MsgBox(ex.Message)
            End Try
        End If
        Return ans
    End Function

    ''' <summary>
    ''' Clears defDate on every payroll whose office number and reference, joined with a slash,
    ''' equal payrollRef. An empty payrollRef returns False without any query.
    ''' </summary>
    Public Function ClearDefDatePR(ByVal payrollRef As String) As Boolean
        Dim ans As Boolean = False
        If payrollRef <> "" Then
            Dim cnn As OleDbConnection = Nothing
            Try
                cnn = Connection
                If Not cnn Is Nothing Then
                    ' For example, HMRCOfficeNo "123" and HMRCOfficeRef "AB456" form "123/AB456",
                    ' so payrollRef "123/AB456" clears that row. The match covers every payroll
                    ' sharing the reference, not just one.
                    Dim SQuery As New OleDbCommand("UPDATE payrolls SET payrolls.defDate = Null WHERE [payrolls]![HMRCOfficeNo] & '/' & [payrolls]![HMRCOfficeRef]=[?];", cnn)
                    SQuery.Parameters.AddWithValue("[payrollRef]", payrollRef)
                    SQuery.ExecuteNonQuery()
                    If Not (cnn Is Nothing) Then
                        cnn.Close()
                    End If
                End If
                ans = True
            Catch ex As Exception
                If Not (cnn Is Nothing) Then
                    cnn.Close()
                End If
                MsgBox(ex.Message)
            End Try
        End If
        Return ans
    End Function

    ''' <summary>
    ''' Cuts a path back to the folder named by Typ. For Typ "FPS" and FN "C:\Data\FPS\file.xml",
    ''' "\FPS\" is found at position 8, and Mid from position 9 gives "FPS\file.xml". When the
    ''' segment is absent, FN is returned unchanged.
    ''' </summary>
    Private Function PrepFileName(ByVal Typ As String, ByVal FN As String) As String
        Dim Ans As String = FN
        Dim S As String = "\" & Typ & "\"
        ' CompareMethod.Text makes the folder match case-insensitive, and InStr finds only the
        ' first occurrence, so an earlier folder with the same name wins.
        Dim P As Integer = InStr(Ans, S, CompareMethod.Text)
        If P > 0 Then
            Ans = Mid(Ans, P + 1)
        End If
        Return Ans
    End Function

    ''' <summary>
    ''' Records a submission file for a payroll and returns its submission ID. An existing record
    ''' with the same payroll, type and trimmed file name is reused, so repeated calls do not add
    ''' duplicates. It returns 0 when there is no connection or on an exception raised before any ID
    ''' was found.
    ''' </summary>
    Public Function AddSubToPR(ByVal payrollID As Long, ByVal Typ As String, ByVal FN As String, ByVal RN As String) As Integer
        Dim cnn As OleDbConnection = Nothing
        Dim ID As Long = 0

        Try
            cnn = Connection
            If Not cnn Is Nothing Then
                ' The lookup uses the same trimmed name that the insert stores, so later calls
                ' with the full path still find this row.
                ID = GetExistingSubID(cnn, payrollID, Typ, PrepFileName(Typ, FN))
                If ID <= 0 Then
                    ' The seven parameters below are added in the same order as the column list,
                    ' because OLE DB binds the ? marks by position.
                    Dim SQuery As New OleDbCommand("INSERT INTO submissions([SenderID], [SubmissionType], [TimeStamp], [xmlFile], [RecFile], [documentRef], [status]) VALUES (?, ?, ?, ?, ?, ?, ?);", cnn)
                    SQuery.Parameters.AddWithValue("[prID]", payrollID)
                    SQuery.Parameters.AddWithValue("[Typ]", Typ)
                    ' The timestamp is stored as text in year-month-day hour-minute form, which
                    ' sorts in time order; seconds are dropped.
                    SQuery.Parameters.AddWithValue("[TS]", Format(Now, "yyyy-MM-dd HH:mm"))
                    SQuery.Parameters.AddWithValue("[FN]", PrepFileName(Typ, FN))
                    SQuery.Parameters.AddWithValue("[RN]", PrepFileName(Typ, RN))
                    SQuery.Parameters.AddWithValue("[DocRef]", GetDocumentRef(cnn, payrollID))
                    ' Every row inserted here has status SUCCESS; the method never writes another
                    ' status.
                    SQuery.Parameters.AddWithValue("[Stat]", "SUCCESS")
                    SQuery.ExecuteNonQuery()
                    ' The key is read on the same connection right after the insert and before
                    ' Close, so it belongs to the row just added.
                    ID = CLongS(IDENTITY(cnn))
                End If
                If Not (cnn Is Nothing) Then
                    cnn.Close()
                End If
            End If
        Catch ex As Exception
            If Not (cnn Is Nothing) Then
                cnn.Close()
            End If
            MsgBox(ex.Message)
        End Try
        ' Returns either the reused ID, the new key, or the zero or less value ID held when no
        ' insert completed.
        Return ID
    End Function

    ''' <summary>
    ''' Behaves like the four-argument AddSubToPR, except that the stored timestamp comes from TS
    ''' instead of the current time.
    ''' </summary>
    Public Function AddSubToPR(ByVal payrollID As Long, ByVal Typ As String, ByVal FN As String, ByVal RN As String, ByVal TS As String) As Integer
        Dim cnn As OleDbConnection = Nothing
        Dim ID As Long = 0

        Try
            cnn = Connection
            If Not cnn Is Nothing Then
                ID = GetExistingSubID(cnn, payrollID, Typ, PrepFileName(Typ, FN))
                If ID <= 0 Then
                    Dim SQuery As New OleDbCommand("INSERT INTO submissions([SenderID], [SubmissionType], [TimeStamp], [xmlFile], [RecFile], [documentRef], [status]) VALUES (?, ?, ?, ?, ?, ?, ?);", cnn)
                    SQuery.Parameters.AddWithValue("[prID]", payrollID)
                    SQuery.Parameters.AddWithValue("[Typ]", Typ)
                    ' CDate parses TS using the current culture. Text it cannot parse raises an
                    ' exception before the insert, so the method shows the message and returns the
                    ' non-positive ID from the lookup.
                    SQuery.Parameters.AddWithValue("[TS]", Format(CDate(TS), "yyyy-MM-dd HH:mm"))
                    SQuery.Parameters.AddWithValue("[FN]", PrepFileName(Typ, FN))
                    SQuery.Parameters.AddWithValue("[RN]", PrepFileName(Typ, RN))
                    SQuery.Parameters.AddWithValue("[DocRef]", GetDocumentRef(cnn, payrollID))
                    SQuery.Parameters.AddWithValue("[Stat]", "SUCCESS")
                    SQuery.ExecuteNonQuery()
                    ID = CLongS(IDENTITY(cnn))
                End If
                If Not (cnn Is Nothing) Then
                    cnn.Close()
                End If
            End If
        Catch ex As Exception
            If Not (cnn Is Nothing) Then
                cnn.Close()
            End If
            MsgBox(ex.Message)
        End Try
        Return ID
    End Function

End Class
