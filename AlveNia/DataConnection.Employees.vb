' Reads payroll-run employees from an OLE DB database and reports, for a run, whether records
' remain to be submitted and how many payments it holds. Each public method takes a connection
' from Connection, passes it to a query helper (FullEmployeesList, ToBeSubmitedEmployeesList,
' NumberOfRecordsToSubnmit or NumberOfPayments), and closes what it opened before returning, on
' the normal path and in the Catch block. The two list methods copy each result row, column by
' column, into a new Employee, set the fields their query does not supply to empty strings, and
' finish each one with SetOrigs. Errors are shown with MsgBox; three methods then rethrow, while
' NoOfPayments returns its default of 0.
Imports System.Data.OleDb
Imports VELROLIXDataClasses

Partial Public Class DataConnection

#Region "GetEmployees..."

    ''' <summary>
    ''' Get Employees associated with a Payroll run
    ''' </summary>
    ''' <param name="pID">Payroll Run ID</param>
    ''' <returns>Array of Employees</returns>
    Public Function GetEmployees(ByVal pID As Long) As Employee()

        ' Index of the last filled slot. Starting at -1 puts the first row at 0, so after three
        ' rows intIndex is 2 and Emps holds elements 0 to 2.
        Dim intIndex As Integer = -1
        ' Stays Nothing until the first ReDim Preserve inside the loop creates the array.
        Dim Emps() As Employee = Nothing
        Dim cnn As OleDbConnection = Nothing
        ' Declared outside the Try so the Catch block can still reach the reader and close it.
        Dim dbReader As OleDbDataReader = Nothing

        Try
            ' A non-positive ID skips the whole block, so no connection is taken and none has to
            ' be closed.
            If pID > 0 Then
                cnn = Connection
                ' The empty Then branch makes a missing connection fall through to the returned
                ' Nothing without reading anything.
                If cnn Is Nothing Then
                Else
                    ' The reader is bound to cnn, so cnn has to stay open until the loop has
                    ' finished and the reader is closed.
                    dbReader = FullEmployeesList(cnn, pID)
                    Do While dbReader.Read()
                        intIndex += 1
                        ' Adds one element per row while keeping the employees already copied into
                        ' the lower indexes.
                        ReDim Preserve Emps(intIndex)
                        Emps(intIndex) = New Employee()
                        ' Only the two ID columns are converted to Long with CLongS; every other
                        ' column is stored as the text that GetText returns.
                        Emps(intIndex).PRID = CLongS(GetText(dbReader, "payrollID"))
                        Emps(intIndex).ID = CLongS(GetText(dbReader, "employeeID"))
                        Emps(intIndex).PaymentToNonInd = GetText(dbReader, "PaymentToNonInd")
                        Emps(intIndex).Ttl = GetText(dbReader, "Ttl")
                        Emps(intIndex).Fore1 = GetText(dbReader, "Fore1")
                        Emps(intIndex).Fore2 = GetText(dbReader, "Fore2")
                        Emps(intIndex).Initials = GetText(dbReader, "Initials")
                        Emps(intIndex).Sur = GetText(dbReader, "Sur")
                        Emps(intIndex).Gender = GetText(dbReader, "Gender")
                        Emps(intIndex).BirthDate = GetText(dbReader, "BirthDate")
                        Emps(intIndex).NINO = GetText(dbReader, "NINO")
                        Emps(intIndex).PayId = GetText(dbReader, "PayId")
                        Emps(intIndex).PassportNumber = GetText(dbReader, "PassportNumber")
                        ' The column names do not always match the property names: Address1 to
                        ' Address4 feed Line1 to Line4, W1M1 feeds BasisNonCumulative and
                        ' startDateSubmitted feeds NoStarter.
                        Emps(intIndex).Line1 = GetText(dbReader, "Address1")
                        Emps(intIndex).Line2 = GetText(dbReader, "Address2")
                        Emps(intIndex).Line3 = GetText(dbReader, "Address3")
                        Emps(intIndex).Line4 = GetText(dbReader, "Address4")
                        Emps(intIndex).UKPostcode = GetText(dbReader, "UKPostcode")
                        Emps(intIndex).ForeignCountry = GetText(dbReader, "ForeignCountry")
                        ' This query has no partner columns, so the partner fields are set to
                        ' empty strings and never carry a database value here.
                        Emps(intIndex).PrtnrTtl = ""
                        Emps(intIndex).PrtnrFore1 = ""
                        Emps(intIndex).PrtnrFore2 = ""
                        Emps(intIndex).PrtnrInitials = ""
                        Emps(intIndex).PrtnrSur = ""
                        Emps(intIndex).PrtnrBirthDate = ""
                        Emps(intIndex).PrtnrNINO = ""
                        Emps(intIndex).TaxCode = GetText(dbReader, "TaxCode")
                        Emps(intIndex).BasisNonCumulative = GetText(dbReader, "W1M1")
                        Emps(intIndex).IncBHC = GetText(dbReader, "IncBHC")
                        Emps(intIndex).OrigSortCode = GetText(dbReader, "OrigSortCode")
                        Emps(intIndex).RecSortCode = GetText(dbReader, "RecSortCode")
                        ' The NI letter, student loan, hours and director fields are not read from
                        ' this row either and are blanked.
                        Emps(intIndex).NILetter = ""
                        Emps(intIndex).StudentLoan = ""
                        Emps(intIndex).SrtrStudentLoan = ""
                        Emps(intIndex).PayFreq = GetText(dbReader, "PayFreq")
                        Emps(intIndex).HoursWorked = ""
                        Emps(intIndex).IsDirector = ""
                        Emps(intIndex).DirectorsNIC = ""
                        Emps(intIndex).ApptOfDirector = ""
                        Emps(intIndex).NoStarter = GetText(dbReader, "startDateSubmitted")
                        Emps(intIndex).StartDate = GetText(dbReader, "StartDate")
                        Emps(intIndex).LeavingDateSubmitted = GetText(dbReader, "LeaveDateSubmitted")
                        Emps(intIndex).LeavingDate = GetText(dbReader, "LeaveDate")
                        Emps(intIndex).Bereaved = GetText(dbReader, "OccPensionBereaved")
                        Emps(intIndex).occPenAmount = GetText(dbReader, "OccPensionAmount")
                        Emps(intIndex).Notes = GetText(dbReader, "Notes")
                        Emps(intIndex).OccPenInd = GetText(dbReader, "OccPenInd")
                        ' Starter declaration and residence fields are also blanked rather than
                        ' read.
                        Emps(intIndex).StartDec = ""
                        Emps(intIndex).Stay183DaysOrMore = ""
                        Emps(intIndex).StayLessThan183Days = ""
                        Emps(intIndex).InOutUK = ""
                        Emps(intIndex).EEACitizen = ""
                        Emps(intIndex).EPM6 = ""
                        ' The P45 values come from their own columns, separate from TaxCode and
                        ' W1M1 above, so both sets can differ on the same employee.
                        Emps(intIndex).P45TaxCode = GetText(dbReader, "P45TaxCode")
                        Emps(intIndex).P45BasisNonCumulative = GetText(dbReader, "P45W1M1")
                        Emps(intIndex).P45TotalPay = GetText(dbReader, "P45TotalPay")
                        Emps(intIndex).P45TotalTax = GetText(dbReader, "P45TotalTax")
                        Emps(intIndex).P45LeavingDate = GetText(dbReader, "P45LeavingDate")
                        Emps(intIndex).StartingForm = GetText(dbReader, "StartingForm")
                        Emps(intIndex).regPayAmount = GetText(dbReader, "regPayAmount")
                        ' The regular pay breakdown by hours or days is blanked; only regPayAmount
                        ' and the RegTxblAmt, RegNonTxblAmt and RegPaytTyp columns come from the
                        ' row.
                        Emps(intIndex).IsRegHours = ""
                        Emps(intIndex).RegNoHours = ""
                        Emps(intIndex).RegHourRate = ""
                        Emps(intIndex).IsRegDays = ""
                        Emps(intIndex).RegNoDays = ""
                        Emps(intIndex).RegDayRate = ""
                        Emps(intIndex).TaxWkOfApptOfDirector = ""
                        Emps(intIndex).PFTDTaxYearEndDate = GetText(dbReader, "PFTDTaxYearEndDate")
                        Emps(intIndex).PFTDGross = GetText(dbReader, "PFTDGross")
                        Emps(intIndex).PFTDTax = GetText(dbReader, "PFTDTax")
                        Emps(intIndex).RegTxblAmt = GetText(dbReader, "RegTxblAmt")
                        Emps(intIndex).RegNonTxblAmt = GetText(dbReader, "RegNonTxblAmt")
                        Emps(intIndex).RegPaytTyp = GetText(dbReader, "RegPaytTyp")
                        ' SetOrigs runs only after every field of the row has been assigned, so
                        ' whatever it records reflects the complete employee as loaded.
                        Emps(intIndex).SetOrigs()
                    Loop
                End If
                ' On the success path the reader is closed before its connection. It is still
                ' Nothing here when Connection gave Nothing.
                If dbReader Is Nothing OrElse dbReader.IsClosed Then
                Else
                    dbReader.Close()
                End If
                If cnn Is Nothing Then
                Else
                    ' The employees hold values copied out of the reader, so closing the
                    ' connection before they are returned leaves them intact.
                    cnn.Close()
                End If
            End If
        Catch ex As Exception
            ' dbReader is still Nothing if the failure came before FullEmployeesList returned,
            ' so it is tested before IsClosed is read.
            If Not (dbReader Is Nothing OrElse dbReader.IsClosed) Then
                dbReader.Close()
            End If
            ' The connection is closed after the reader, the same order as on the success path.
            If cnn Is Nothing Then
            Else
                cnn.Close()
            End If
            ' Errors are shown to the user and then rethrown, so the caller never takes a failed
            ' read for an empty run.
            MsgBox(ex.Message)
            ' Throw with no argument rethrows the caught exception with its original stack trace.
            Throw
        End Try
        ' Returns Nothing, not an empty array, when pID is not positive, no connection is
        ' available or the run has no rows. Callers must test for Nothing before using Length or
        ' For Each. After an error no rows are returned; the exception passes to the caller.
        Return Emps

    End Function

    ''' <summary>
    ''' Does a Payroll Run need submitting as there is an employee who
    '''   has not been submitted to HMRC
    ''' </summary>
    ''' <param name="PRID">Payroll Run ID</param>
    ''' <returns>Boolean: True if Payroll run needs to be sent to HMRC</returns>
    Public Function NeedsSubmission(ByVal PRID As Long) As Boolean
        ' Stays 0 when the connection is missing or PRID is not positive, which makes the method
        ' return False.
        Dim lngResult As Long = 0
        Dim P32Unsubmitted As New P32Rec
        Dim cnn As OleDbConnection = Nothing

        Try
            ' The connection is fetched before PRID is checked, so even a non-positive PRID takes
            ' a connection and closes it again.
            cnn = Connection
            If cnn Is Nothing OrElse PRID <= 0 Then
            Else
                ' The helper returns a count, not a flag, and the count is reduced to a Boolean
                ' only at the return.
                lngResult = NumberOfRecordsToSubnmit(cnn, PRID)
            End If
            If cnn Is Nothing Then
            Else
                cnn.Close()
            End If
        Catch ex As Exception
            ' Only the connection needs closing here, since this method opens no reader of its
            ' own.
            If cnn Is Nothing Then
            Else
                cnn.Close()
            End If
            ' After an error the message is shown and the exception is passed to the caller.
            MsgBox(ex.Message)
            Throw
        End Try
        ' True for any positive count: a count of 2 returns True, while 0 returns False.
        Return (lngResult > 0)

    End Function

    ''' <summary>
    ''' How many Payments has been has been made (i.e. employees submitted in the run)
    ''' </summary>
    ''' <param name="PRID">Payroll Run ID</param>
    ''' <returns> Integer (Long): The number of employees submitted in the run</returns>
    Public Function NoOfPayments(ByVal PRID As Long) As Long
        ' Keeps its initial 0 when the helper is not called or fails before assigning, and that 0
        ' is what the method returns.
        Dim lngResult As Long = 0
        Dim P32Unsubmitted As New P32Rec
        Dim cnn As OleDbConnection = Nothing

        Try
            cnn = Connection
            ' Same guard as NeedsSubmission: a missing connection or a non-positive PRID gives 0
            ' without querying.
            If cnn Is Nothing OrElse PRID <= 0 Then
            Else
                ' NumberOfPayments counts against the same connection, which is closed straight
                ' afterwards.
                lngResult = NumberOfPayments(cnn, PRID)
            End If
            If cnn Is Nothing Then
            Else
                cnn.Close()
            End If
        Catch ex As Exception
            If cnn Is Nothing Then
            Else
                cnn.Close()
            End If
            ' Unlike the other methods, the error is not rethrown, so the caller receives 0 and
            ' cannot tell a failure from a run with no payments.
            MsgBox(ex.Message)
        End Try
        Return lngResult

    End Function

    ''' <summary>
    ''' Get the Employees on a Payroll Run who have not been submitted to HMRC
    ''' </summary>
    ''' <param name="pID">Payroll RunID</param>
    ''' <returns>Array of Employees</returns>
    Public Function GetNonSubmiittedEmployees(ByVal pID As Long) As Employee()

        ' Starts at -1 for the same reason as in GetEmployees: the first row fills index 0.
        Dim intIndex As Integer = -1
        Dim Emps() As Employee = Nothing
        Dim cnn As OleDbConnection = Nothing
        ' Held outside the Try so the Catch block can close it.
        Dim dbReader As OleDbDataReader = Nothing

        Try
            ' Same guards as GetEmployees: a non-positive ID or a missing connection returns
            ' Nothing without reading.
            If pID > 0 Then
                cnn = Connection
                If cnn Is Nothing Then
                Else
                    ' ToBeSubmitedEmployeesList supplies only the run's employees its query
                    ' selects as still to be submitted; the column mapping below follows
                    ' GetEmployees.
                    dbReader = ToBeSubmitedEmployeesList(cnn, pID)
                    Do While dbReader.Read()
                        intIndex += 1
                        ReDim Preserve Emps(intIndex)
                        Emps(intIndex) = New Employee()
                        ' PRID is not assigned in this mapping, so each Employee keeps whatever
                        ' PRID a new Employee starts with; only employeeID is converted with
                        ' CLongS.
                        Emps(intIndex).ID = CLongS(GetText(dbReader, "employeeID"))
                        Emps(intIndex).PaymentToNonInd = GetText(dbReader, "PaymentToNonInd")
                        Emps(intIndex).Ttl = GetText(dbReader, "Ttl")
                        Emps(intIndex).Fore1 = GetText(dbReader, "Fore1")
                        Emps(intIndex).Fore2 = GetText(dbReader, "Fore2")
                        Emps(intIndex).Initials = GetText(dbReader, "Initials")
                        Emps(intIndex).Sur = GetText(dbReader, "Sur")
                        Emps(intIndex).Gender = GetText(dbReader, "Gender")
                        Emps(intIndex).BirthDate = GetText(dbReader, "BirthDate")
                        Emps(intIndex).NINO = GetText(dbReader, "NINO")
                        Emps(intIndex).PayId = GetText(dbReader, "PayId")
                        Emps(intIndex).PassportNumber = GetText(dbReader, "PassportNumber")
                        Emps(intIndex).Line1 = GetText(dbReader, "Address1")
                        Emps(intIndex).Line2 = GetText(dbReader, "Address2")
                        Emps(intIndex).Line3 = GetText(dbReader, "Address3")
                        Emps(intIndex).Line4 = GetText(dbReader, "Address4")
                        Emps(intIndex).UKPostcode = GetText(dbReader, "UKPostcode")
                        Emps(intIndex).ForeignCountry = GetText(dbReader, "ForeignCountry")
                        ' As in GetEmployees, partner, NI letter, student loan, director, starter
                        ' declaration and regular hours or days fields get empty strings rather
                        ' than row values.
                        Emps(intIndex).PrtnrTtl = ""
                        Emps(intIndex).PrtnrFore1 = ""
                        Emps(intIndex).PrtnrFore2 = ""
                        Emps(intIndex).PrtnrInitials = ""
                        Emps(intIndex).PrtnrSur = ""
                        Emps(intIndex).PrtnrBirthDate = ""
                        Emps(intIndex).PrtnrNINO = ""
                        Emps(intIndex).TaxCode = GetText(dbReader, "TaxCode")
                        Emps(intIndex).BasisNonCumulative = GetText(dbReader, "W1M1")
                        Emps(intIndex).IncBHC = GetText(dbReader, "IncBHC")
                        Emps(intIndex).OrigSortCode = GetText(dbReader, "OrigSortCode")
                        Emps(intIndex).RecSortCode = GetText(dbReader, "RecSortCode")
                        Emps(intIndex).NILetter = ""
                        Emps(intIndex).StudentLoan = ""
                        Emps(intIndex).SrtrStudentLoan = ""
                        Emps(intIndex).PayFreq = GetText(dbReader, "PayFreq")
                        Emps(intIndex).HoursWorked = ""
                        Emps(intIndex).IsDirector = ""
                        Emps(intIndex).DirectorsNIC = ""
                        Emps(intIndex).ApptOfDirector = ""
                        ' startDateSubmitted again feeds NoStarter, and the leave date columns
                        ' feed LeavingDateSubmitted and LeavingDate.
                        Emps(intIndex).NoStarter = GetText(dbReader, "startDateSubmitted")
                        Emps(intIndex).StartDate = GetText(dbReader, "StartDate")
                        Emps(intIndex).LeavingDateSubmitted = GetText(dbReader, "LeaveDateSubmitted")
                        Emps(intIndex).LeavingDate = GetText(dbReader, "leaveDate")
                        Emps(intIndex).Bereaved = GetText(dbReader, "OccPensionBereaved")
                        Emps(intIndex).occPenAmount = GetText(dbReader, "OccPensionAmount")
                        Emps(intIndex).Notes = GetText(dbReader, "Notes")
                        Emps(intIndex).OccPenInd = GetText(dbReader, "OccPenInd")
                        Emps(intIndex).StartDec = ""
                        Emps(intIndex).Stay183DaysOrMore = ""
                        Emps(intIndex).StayLessThan183Days = ""
                        Emps(intIndex).InOutUK = ""
                        Emps(intIndex).EEACitizen = ""
                        Emps(intIndex).EPM6 = ""
                        Emps(intIndex).P45TaxCode = GetText(dbReader, "P45TaxCode")
                        Emps(intIndex).P45BasisNonCumulative = GetText(dbReader, "P45W1M1")
                        Emps(intIndex).P45TotalPay = GetText(dbReader, "P45TotalPay")
                        Emps(intIndex).P45TotalTax = GetText(dbReader, "P45TotalTax")
                        Emps(intIndex).P45LeavingDate = GetText(dbReader, "P45LeavingDate")
                        Emps(intIndex).StartingForm = GetText(dbReader, "StartingForm")
                        Emps(intIndex).regPayAmount = GetText(dbReader, "regPayAmount")
                        Emps(intIndex).IsRegHours = ""
                        Emps(intIndex).RegNoHours = ""
                        Emps(intIndex).RegHourRate = ""
                        Emps(intIndex).IsRegDays = ""
                        Emps(intIndex).RegNoDays = ""
                        Emps(intIndex).RegDayRate = ""
                        Emps(intIndex).TaxWkOfApptOfDirector = ""
                        Emps(intIndex).PFTDTaxYearEndDate = GetText(dbReader, "PFTDTaxYearEndDate")
                        Emps(intIndex).PFTDGross = GetText(dbReader, "PFTDGross")
                        Emps(intIndex).PFTDTax = GetText(dbReader, "PFTDTax")
                        Emps(intIndex).RegTxblAmt = GetText(dbReader, "RegTxblAmt")
                        Emps(intIndex).RegNonTxblAmt = GetText(dbReader, "RegNonTxblAmt")
                        Emps(intIndex).RegPaytTyp = GetText(dbReader, "RegPaytTyp")
                        ' Called last for the same reason as in GetEmployees, once the row has
                        ' been fully copied.
                        Emps(intIndex).SetOrigs()
                    Loop
                End If
                ' The reader is closed first and then the connection, in the same order as
                ' GetEmployees.
                If dbReader Is Nothing OrElse dbReader.IsClosed Then
                Else
                    dbReader.Close()
                End If
                If cnn Is Nothing Then
                Else
                    cnn.Close()
                End If
            End If
        Catch ex As Exception
            ' dbReader is still Nothing if ToBeSubmitedEmployeesList failed, so it is tested
            ' before IsClosed is read.
            If Not (dbReader Is Nothing OrElse dbReader.IsClosed) Then
                dbReader.Close()
            End If
            ' The connection is closed whether the failure came from opening the reader or from
            ' reading a row.
            If cnn Is Nothing Then
            Else
                cnn.Close()
            End If
            MsgBox(ex.Message)
            ' Rethrown after the message, as in GetEmployees, so a failed read is not taken for a
            ' run with nobody left to submit.
            Throw
        End Try
        ' Returns Nothing when pID is not positive, there is no connection or no employee in the
        ' run is waiting. After an error no rows are returned; the exception passes to the caller.
        Return Emps

    End Function

#End Region 'GetEmployees...

End Class
