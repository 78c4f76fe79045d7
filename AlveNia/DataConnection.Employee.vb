' Loads, saves and deletes employee records and loads employment records through OLE DB, as part
' of the DataConnection class. Each method gets a connection from the Connection property, does
' its work, then closes the reader and connection on both the normal path and in the Catch block,
' showing errors in a message box instead of rethrowing. Columns are copied into the data objects
' as text via GetText, and SetOrigs is called once loading or saving finishes. An ID of zero or
' less means a new record: GetEmployee and GetEmployment then hand back InitNew objects and
' SaveEmployee inserts rather than updates.
Imports System.Data.OleDb

Imports VELROLIXDataClasses

Partial Public Class DataConnection

#Region "Data Access"


    ''' <summary>
    ''' Returns a filled Employee for eID, a fresh InitNew Employee when eID is zero or negative,
    ''' and Nothing when there is no connection or no matching row.
    ''' </summary>
    Public Function GetEmployee(pID As Long, eID As Long) As Employee
        Dim res As Employee = Nothing
        Dim conn As OleDbConnection = Nothing
        Dim rdr As OleDbDataReader = Nothing
        Try
            ' For example, eID = 0 skips the database entirely and falls to the Else branch, so a
            ' blank employee can be created without a connection.
            If eID > 0 Then
                conn = Me.Connection
                ' If Connection yields Nothing, res stays Nothing and the caller receives Nothing
                ' rather than an empty Employee.
                If Not conn Is Nothing Then
                    rdr = Me.EmployeeRec(conn, eID)
                    ' Only the first row is read; if the reader has no rows res stays Nothing.
                    If rdr.Read Then
                        res = New Employee
                        ' Only the two keys are converted to Long with CLongS; every other field,
                        ' including dates, flags and amounts, is kept as the text GetText returns.
                        res.ID = CLongS(Me.GetText(rdr, "employeeID"))
                        res.PRID = CLongS(Me.GetText(rdr, "payrollID"))
                        res.PaymentToNonInd = Me.GetText(rdr, "PaymentToNonInd")
                        res.Ttl = Me.GetText(rdr, "Ttl")
                        res.Fore1 = Me.GetText(rdr, "Fore1")
                        res.Fore2 = Me.GetText(rdr, "Fore2")
                        res.Initials = Me.GetText(rdr, "Initials")
                        res.Sur = Me.GetText(rdr, "Sur")
                        res.Gender = Me.GetText(rdr, "Gender")
                        res.BirthDate = Me.GetText(rdr, "BirthDate")
                        res.NINO = Me.GetText(rdr, "NINO")
                        res.PayId = Me.GetText(rdr, "PayId")
                        res.PassportNumber = Me.GetText(rdr, "PassportNumber")
                        res.Line1 = Me.GetText(rdr, "Address1")
                        res.Line2 = Me.GetText(rdr, "Address2")
                        res.Line3 = Me.GetText(rdr, "Address3")
                        res.Line4 = Me.GetText(rdr, "Address4")
                        res.UKPostcode = Me.GetText(rdr, "UKPostcode")
                        res.ForeignCountry = Me.GetText(rdr, "ForeignCountry")
                        'Due to not having registered partners - these fields are not used.
                        res.PrtnrTtl = ""
                        res.PrtnrFore1 = ""
                        res.PrtnrFore2 = ""
                        res.PrtnrInitials = ""
                        res.PrtnrSur = ""
                        res.PrtnrBirthDate = ""
                        res.PrtnrNINO = ""
                        res.TaxCode = Me.GetText(rdr, "TaxCode")
                        res.BasisNonCumulative = Me.GetText(rdr, "BasisNonCumulative")
                        res.IncBHC = Me.GetText(rdr, "IncBHC")
                        res.OrigSortCode = Me.GetText(rdr, "OrigSortCode")
                        res.RecSortCode = Me.GetText(rdr, "RecSortCode")
                        'The C4D is not supported within the data file format for these fields, so they are not used.
                        res.NILetter = ""
                        res.StudentLoan = ""
                        res.SrtrStudentLoan = ""
                        res.PayFreq = Me.GetText(rdr, "PayFreq")
                        'These fields are not used on this software because directors and company appointments are not taken in to account.
                        res.HoursWorked = ""
                        res.IsDirector = ""
                        res.DirectorsNIC = ""
                        res.ApptOfDirector = ""
                        ' NoStarter is read from startDateSubmitted and written back by
                        ' SaveEmployee to StartDateSubmitted through AddB, so the property and
                        ' column names differ and both mappings must be changed together.
                        res.NoStarter = Me.GetText(rdr, "startDateSubmitted")
                        res.StartDate = Me.GetText(rdr, "StartDate")
                        ' As with NoStarter, the property name differs from the column
                        ' LeaveDateSubmitted, which SaveEmployee also uses.
                        res.LeavingDateSubmitted = Me.GetText(rdr, "LeaveDateSubmitted")
                        res.LeavingDate = Me.GetText(rdr, "LeaveDate")
                        ' Bereaved and occPenAmount map to the OccPension columns; SaveEmployee
                        ' writes them back with AddB and AddN respectively.
                        res.Bereaved = Me.GetText(rdr, "OccPensionBereaved")
                        res.occPenAmount = Me.GetText(rdr, "OccPensionAmount")
                        res.Notes = Me.GetText(rdr, "Notes")
                        res.OccPenInd = Me.GetText(rdr, "OccPenInd")
                        'The following details are not currently used by VELROLIX Payroll
                        res.StartDec = ""
                        res.Stay183DaysOrMore = ""
                        res.StayLessThan183Days = ""
                        res.InOutUK = ""
                        res.EEACitizen = ""
                        res.EPM6 = ""
                        res.P45TaxCode = Me.GetText(rdr, "P45TaxCode")
                        res.P45BasisNonCumulative = Me.GetText(rdr, "P45BasisNonCumulative")
                        res.P45TotalPay = Me.GetText(rdr, "P45TotalPay")
                        res.P45TotalTax = Me.GetText(rdr, "P45TotalTax")
                        res.P45LeavingDate = Me.GetText(rdr, "P45LeavingDate")
                        res.StartingForm = Me.GetText(rdr, "StartingForm")
                        'The following variables may not be used in the data format properly.
                        res.regPayAmount = Me.GetText(rdr, "regPayAmount")
                        res.IsRegHours = ""
                        res.RegNoHours = ""
                        res.RegHourRate = ""
                        res.IsRegDays = ""
                        res.RegNoDays = ""
                        res.RegDayRate = ""
                        res.TaxWkOfApptOfDirector = ""
                        'The following variables are used for validation
                        res.PFTDTaxYearEndDate = Me.GetText(rdr, "PFTDTaxYearEndDate")
                        res.PFTDGross = Me.GetText(rdr, "PFTDGross")
                        res.PFTDTax = Me.GetText(rdr, "PFTDTax")
                        res.RegTxblAmt = Me.GetText(rdr, "RegTxblAmt")
                        res.RegNonTxblAmt = Me.GetText(rdr, "RegNonTxblAmt")
                        res.RegPaytTyp = Me.GetText(rdr, "RegPaytTyp")

                        ' Runs only after every field has been assigned; SaveEmployee makes the
                        ' same call after a write, so a loaded and a freshly saved Employee are
                        ' left alike.
                        res.SetOrigs()
                    End If
                End If
                ' The reader is closed before its connection; the IsClosed check lets the same two
                ' lines be repeated in the Catch block without closing twice.
                If Not rdr Is Nothing AndAlso Not rdr.IsClosed Then rdr.Close()
                If Not conn Is Nothing Then conn.Close()
            Else
                'create a new object and return it.
                res = New Employee
                Call res.InitNew()
            End If
        Catch ex As Exception
            ' The cleanup is repeated here because the method has no Finally block, so without it
            ' a failing read would leave the reader and connection open.
            If Not rdr Is Nothing AndAlso Not rdr.IsClosed Then rdr.Close()
            If Not conn Is Nothing Then conn.Close()
            ' After the message, res is returned as it stands, which is Nothing if the failure
            ' came before New Employee and a partly filled object if it came during the field
            ' copy.
            MsgBox(ex.Message)
        End Try
        Return res
    End Function

    ''' <summary>
    ''' Emp is passed ByRef and changed in place: PRID on insert, ID after an insert, and SetOrigs
    ''' after a successful write.
    ''' </summary>
    Public Sub SaveEmployee(ByRef Emp As Employee, payrollID As Long)
        Dim conn As OleDbConnection = Nothing
        Try
            conn = Me.Connection
            If Not conn Is Nothing Then
                Dim stmtBuilder As New SQLBuilder
                With stmtBuilder
                    .TableName = "Employees"
                    .IDName = "employeeID"
                    .IDValue = Emp.ID
                    ' For example, ID 0 or -1 builds an insert, while ID 42 builds a statement
                    ' keyed on employeeID = 42 through IDName and IDValue.
                    Dim isInsert As Boolean = Emp.ID <= 0
                    .IsInsert = isInsert
                    ' payrollID is applied only to new employees; on an update the existing PRID
                    ' is kept and the argument has no effect.
                    If isInsert Then Emp.PRID = payrollID
                    ' The third argument is each field's Touched_ flag Or isInsert, so it is True
                    ' for every column on an insert and follows the individual Touched_ flags on
                    ' an update.
                    .Add("PayrollID", Emp.PRID, (Emp.Touched_PRID Or isInsert))
                    .AddB("PaymentToNonInd", Emp.PaymentToNonInd, Emp.Touched_PaymentToNonInd Or isInsert)
                    .Add("Ttl", Emp.Ttl, Emp.Touched_Ttl Or isInsert)
                    .Add("Fore1", Emp.Fore1, Emp.Touched_Fore1 Or isInsert)
                    .Add("Fore2", Emp.Fore2, Emp.Touched_Fore2 Or isInsert)
                    .Add("Initials", Emp.Initials, Emp.Touched_Initials Or isInsert)
                    .Add("Sur", Emp.Sur, Emp.Touched_Sur Or isInsert)
                    .Add("Gender", Emp.Gender, Emp.Touched_Gender Or isInsert)
                    ' Date columns go through AddD, flag columns through AddB and amount columns
                    ' through AddN, while GetEmployee reads all of them back as plain text; a new
                    ' column must use the variant matching its database type.
                    .AddD("BirthDate", Emp.BirthDate, Emp.Touched_BirthDate Or isInsert)
                    .Add("NINO", Emp.NINO, Emp.Touched_NINO Or isInsert)
                    .Add("PayId", Emp.PayId, Emp.Touched_PayId Or isInsert)
                    .Add("PassportNumber", Emp.PassportNumber, Emp.Touched_PassportNumber Or isInsert)
                    .Add("Address1", Emp.Line1, Emp.Touched_Line1 Or isInsert)
                    .Add("Address2", Emp.Line2, Emp.Touched_Line2 Or isInsert)
                    .Add("Address3", Emp.Line3, Emp.Touched_Line3 Or isInsert)
                    .Add("Address4", Emp.Line4, Emp.Touched_Line4 Or isInsert)
                    .Add("UKPostcode", Emp.UKPostcode, Emp.Touched_UKPostcode Or isInsert)
                    .Add("ForeignCountry", Emp.ForeignCountry, Emp.Touched_ForeignCountry Or isInsert)
                    .Add("TaxCode", Emp.TaxCode, Emp.Touched_TaxCode Or isInsert)
                    .AddB("BasisNonCumulative", Emp.BasisNonCumulative, Emp.Touched_BasisNonCumulative Or isInsert)
                    .AddB("IncBHC", Emp.IncBHC, Emp.Touched_IncBHC Or isInsert)
                    .Add("OrigSortCode", Emp.OrigSortCode, Emp.Touched_OrigSortCode Or isInsert)
                    .Add("RecSortCode", Emp.RecSortCode, Emp.Touched_RecSortCode Or isInsert)
                    .Add("PayFreq", Emp.PayFreq, Emp.Touched_PayFreq Or isInsert)
                    ' The NoStarter property is written to the StartDateSubmitted column, matching
                    ' the mapping in GetEmployee.
                    .AddB("StartDateSubmitted", Emp.NoStarter, Emp.Touched_NoStarter Or isInsert)
                    .AddD("StartDate", Emp.StartDate, Emp.Touched_StartDate Or isInsert)
                    .AddB("LeaveDateSubmitted", Emp.LeavingDateSubmitted, Emp.Touched_LeavingDateSubmitted Or isInsert)
                    .AddD("LeaveDate", Emp.LeavingDate, Emp.Touched_LeavingDate Or isInsert)
                    .AddB("OccPensionBereaved", Emp.Bereaved, Emp.Touched_Bereaved Or isInsert)
                    .AddN("OccPensionAmount", Emp.occPenAmount, Emp.Touched_occPenAmount Or isInsert)
                    .Add("Notes", Emp.Notes, Emp.Touched_Notes Or isInsert)
                    .AddB("OccPenInd", Emp.OccPenInd, Emp.Touched_OccPenInd Or isInsert)
                    .Add("P45TaxCode", Emp.P45TaxCode, Emp.Touched_P45TaxCode Or isInsert)
                    .AddB("P45BasisNonCumulative", Emp.P45BasisNonCumulative, Emp.Touched_P45BasisNonCumulative Or isInsert)
                    .AddN("P45TotalPay", Emp.P45TotalPay, Emp.Touched_P45TotalPay Or isInsert)
                    .AddN("P45TotalTax", Emp.P45TotalTax, Emp.Touched_P45TotalTax Or isInsert)
                    .AddD("P45LeavingDate", Emp.P45LeavingDate, Emp.Touched_P45LeavingDate Or isInsert)
                    .Add("StartingForm", Emp.StartingForm, Emp.Touched_StartingForm Or isInsert)
                    .AddN("regPayAmount", Emp.regPayAmount, Emp.Touched_regPayAmount Or isInsert)
                    .AddD("PFTDTaxYearEndDate", Emp.PFTDTaxYearEndDate, Emp.Touched_PFTDTaxYearEndDate Or isInsert)
                    .AddN("PFTDGross", Emp.PFTDGross, Emp.Touched_PFTDGross Or isInsert)
                    .AddN("PFTDTax", Emp.PFTDTax, Emp.Touched_PFTDTax Or isInsert)
                    .AddN("RegTxblAmt", Emp.RegTxblAmt, Emp.Touched_RegTxblAmt Or isInsert)
                    .AddN("RegNonTxblAmt", Emp.RegNonTxblAmt, Emp.Touched_RegNonTxblAmt Or isInsert)
                    .Add("RegPaytTyp", Emp.RegPaytTyp, Emp.Touched_RegPaytTyp Or isInsert)
                    ' The statement is built only after every column has been added, and
                    ' SetParameters must run on the command before ExecuteNonQuery so each
                    ' placeholder has its value.
                    Dim comm As OleDbCommand = New OleDbCommand(.BuildStatement(), conn)
                    .SetParameters(comm)
                    comm.ExecuteNonQuery()
                    ' After an insert, the value read through the class's default member on the
                    ' same still-open connection becomes Emp.ID, so a later SaveEmployee on this
                    ' object takes the update path as long as that value is above zero.
                    If .IsInsert Then Emp.ID = CLongS(Me(conn))
                End With
                ' Reached only when the write succeeded; on an exception SetOrigs is skipped,
                ' though PRID may already have been changed on an insert.
                Emp.SetOrigs()
                If Not conn Is Nothing Then conn.Close()
            End If
        Catch ex As Exception
            ' Because there is no Finally block, the connection is closed here as well, and the
            ' error is only shown, so the caller cannot tell from the return that the save failed.
            If Not conn Is Nothing Then conn.Close()
            MsgBox(ex.Message)
        End Try
    End Sub

    Public Sub DeleteEmployee(ByRef Employee As Employee, payrollID As Long)
        Dim conn As OleDbConnection = Nothing
        Try
            conn = Me.Connection
            If Not conn Is Nothing Then
                ' The row is matched on employeeID alone.
                Dim comm As New OleDbCommand(
                    "DELETE * FROM employees WHERE (((employees.employeeID)=?));", conn)
                ' OleDb parameters are bound by position to the ? placeholder, so the order of Add
                ' calls matters and the bracketed name does not.
                comm.Parameters.AddWithValue("[EmployeeID]", Employee.ID)
                comm.ExecuteNonQuery()
                If Not conn Is Nothing Then conn.Close()
            End If
        Catch ex As Exception
            If Not conn Is Nothing Then conn.Close()
            MsgBox(ex.Message)
        End Try
    End Sub

    Public Sub UpdateHoursWorked(payrollID As Long, EmpID As Long, HoursWorked As String)

    End Sub

    ''' <summary>
    ''' Returns the employment row for etID, a fresh InitNew Employment tied to eID when etID is
    ''' zero or negative, when no row matches, or when there is no connection, and Nothing when an
    ''' exception occurs.
    ''' </summary>
    Public Function GetEmployment(pID As Long, eID As Long, etID As Long) As Employment

        Dim res As New Employment
        Dim done As Boolean = False
        Dim conn As OleDbConnection = Nothing
        Dim rdr As OleDbDataReader = Nothing
        Try
            conn = Me.Connection
            If Not conn Is Nothing Then
                ' A connection is opened even when etID is zero or negative; it is closed again
                ' below before the default object is built.
                If etID > 0 Then
                    rdr = EmploymentRec(conn, etID)
                    If rdr.Read Then
                        ''''''''''''''
                        ' read etID
                        ''''''''''''''
                        res.ID = etID
                        res.EmpID = CLongS(Me.GetText(rdr, "employeeID"))
                        ' Only FPSSubmitted and Refunded are converted to Boolean with SToB; the
                        ' remaining fields stay as text.
                        res.FPSSubmitted = SToB(Me.GetText(rdr, "FPSSubmitted"))
                        res.Refunded = SToB(Me.GetText(rdr, "Refunded"))
                        res.RefundID = Me.GetText(rdr, "RefundID")
                        res.PayId = Me.GetText(rdr, "PayId")
                        res.FTD_GrossPay = Me.GetText(rdr, "FTDGrossPay")
                        res.FTD_TaxablePay = Me.GetText(rdr, "FTDTaxablePay")
                        res.FTD_TotalTax = Me.GetText(rdr, "FTDTotalTax")
                        res.IncBHC = Me.GetText(rdr, "IncBHC")
                        res.OrigSortCode = Me.GetText(rdr, "OrigSortCode")
                        res.RecSortCode = Me.GetText(rdr, "RecSortCode")
                        res.BACSRndStr = Me.GetText(rdr, "BACSRndStr")
                        res.PayFreq = Me.GetText(rdr, "PayFreq")
                        res.PmtDate = Me.GetText(rdr, "PmtDate")
                        res.LateReason = Me.GetText(rdr, "LateReportingReason")
                        res.WeekNo = Me.GetText(rdr, "WeekNo")
                        res.MonthNo = Me.GetText(rdr, "MonthNo")
                        res.PeriodsCovered = Me.GetText(rdr, "PeriodsCovered")
                        res.HoursWorked = Me.GetText(rdr, "HoursWorked")
                        res.TaxCode = Me.GetText(rdr, "TaxCode")
                        res.BasisNonCumulative = Me.GetText(rdr, "BasisNonCumulative")
                        res.GrossPay = Me.GetText(rdr, "GrossPay")
                        res.GrossPayExcTCP = Me.GetText(rdr, "GrossPayExcTCP")
                        res.TaxablePay = Me.GetText(rdr, "TaxablePay")
                        res.NonTaxOrNICPmt = Me.GetText(rdr, "NonTaxOrNICPmt")
                        res.DednsFromNetPay = Me.GetText(rdr, "DednsFromNetPay")
                        res.PayAfterStatDedns = Me.GetText(rdr, "PayAfterStatDedns")
                        res.TaxDeductedOrRefunded = Me.GetText(rdr, "TaxDeductedOrRefunded")
                        res.TrivialCommutationPayment = Me.GetText(rdr, "TCPAmount")
                        res.TCPType = Me.GetText(rdr, "TCPType")
                        ' The column name contains a slash and must match the table exactly for
                        ' GetText to find it.
                        res.SCON = Me.GetText(rdr, "Payment/SCON")
                        res.UCFPLSNonTax = Me.GetText(rdr, "UCFPLSNonTax")
                        res.UCFPLSTot = Me.GetText(rdr, "UCFPLSTot")
                        res.UseEmeTaxCode = Me.GetText(rdr, "UseEmeTaxCode")
                        res.PaytTyp = Me.GetText(rdr, "PaytTyp")
                        'These fields do not belong to a employment table but are required as part of the employment structure.
                        res.NILV = Nothing
                        res.SSPID = Nothing
                        res.SMPID = Nothing
                        res.OSPPID = Nothing
                        res.ASPPID = Nothing
                        res.SAPID = Nothing
                        res.ExtRef = Me.GetText(rdr, "ExtRef")
                        res.SetOrigs()
                        ' done marks that a row was copied, so the InitNew fallback below runs
                        ' only when the read found nothing.
                        done = True
                    End If
                End If
                If Not rdr Is Nothing AndAlso Not rdr.IsClosed Then rdr.Close()
                If Not conn Is Nothing Then conn.Close()
                ' For example, etID = 0 or an unmatched etID leaves done False, so res is reset by
                ' InitNew and linked to the employee through EmpID = eID.
                If Not done Then
                    ' no employment data - populate the default new Employment
                    res.InitNew()
                    res.EmpID = eID
                End If
                ' The result is set by assigning to the function name; the value is returned when
                ' the function ends.
                GetEmployment = res
            Else
                ' no connection - populate the default new Employment
                res.InitNew()
                res.EmpID = eID
                GetEmployment = res
            End If
        Catch ex As Exception
            If Not rdr Is Nothing AndAlso Not rdr.IsClosed Then rdr.Close()
            If Not conn Is Nothing Then conn.Close()
            MsgBox(ex.Message)
            ' Unlike GetEmployee, a failure here always returns Nothing rather than a partly
            ' filled object, so callers must check for Nothing.
            GetEmployment = Nothing
        End Try
    End Function

#End Region

End Class
