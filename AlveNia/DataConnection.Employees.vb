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

        ' Starts at -1 so the first row read lands at index 0.
        Dim intIndex As Integer = -1
        Dim strrary() As Employee = Nothing
        Dim cnn As OleDbConnection = Nothing
        Dim dbReader As OleDbDataReader = Nothing

        Try
            If pID > 0 Then
                cnn = Connection
                If cnn Is Nothing Then
                Else
                    dbReader = FullEmployeesList(cnn, pID)
                    Do While dbReader.Read()
                        intIndex += 1
                        ' Grows the array by one slot per row, copying the earlier slots each
                        ' time. A run of 500 employees makes 500 resizes.
                        ReDim Preserve strrary(intIndex)
                        strrary(intIndex) = New Employee()
                        strrary(intIndex).PRID = CLongS(GetText(dbReader, "payrollID"))
                        strrary(intIndex).ID = CLongS(GetText(dbReader, "employeeID"))
                        ' Every field except PRID and ID is kept as the text GetText returns,
                        ' including dates and amounts. No parsing or range check is done here.
                        strrary(intIndex).PaymentToNonInd = GetText(dbReader, "PaymentToNonInd")
                        strrary(intIndex).Ttl = GetText(dbReader, "Ttl")
                        strrary(intIndex).Fore1 = GetText(dbReader, "Fore1")
                        strrary(intIndex).Fore2 = GetText(dbReader, "Fore2")
                        strrary(intIndex).Initials = GetText(dbReader, "Initials")
                        strrary(intIndex).Sur = GetText(dbReader, "Sur")
                        strrary(intIndex).Gender = GetText(dbReader, "Gender")
                        strrary(intIndex).BirthDate = GetText(dbReader, "BirthDate")
                        strrary(intIndex).NINO = GetText(dbReader, "NINO")
                        strrary(intIndex).PayId = GetText(dbReader, "PayId")
                        strrary(intIndex).PassportNumber = GetText(dbReader, "PassportNumber")
                        strrary(intIndex).Line1 = GetText(dbReader, "Address1")
                        strrary(intIndex).Line2 = GetText(dbReader, "Address2")
                        strrary(intIndex).Line3 = GetText(dbReader, "Address3")
                        strrary(intIndex).Line4 = GetText(dbReader, "Address4")
                        strrary(intIndex).UKPostcode = GetText(dbReader, "UKPostcode")
                        strrary(intIndex).ForeignCountry = GetText(dbReader, "ForeignCountry")
                        ' These fields are not read by this query. They are set to empty strings
                        ' rather than left unassigned.
                        strrary(intIndex).PrtnrTtl = ""
                        strrary(intIndex).PrtnrFore1 = ""
                        strrary(intIndex).PrtnrFore2 = ""
                        strrary(intIndex).PrtnrInitials = ""
                        strrary(intIndex).PrtnrSur = ""
                        strrary(intIndex).PrtnrBirthDate = ""
                        strrary(intIndex).PrtnrNINO = ""
                        strrary(intIndex).TaxCode = GetText(dbReader, "TaxCode")
                        strrary(intIndex).BasisNonCumulative = GetText(dbReader, "W1M1")
                        strrary(intIndex).IncBHC = GetText(dbReader, "IncBHC")
                        strrary(intIndex).OrigSortCode = GetText(dbReader, "OrigSortCode")
                        strrary(intIndex).RecSortCode = GetText(dbReader, "RecSortCode")
                        strrary(intIndex).NILetter = ""
                        strrary(intIndex).StudentLoan = ""
                        strrary(intIndex).SrtrStudentLoan = ""
                        strrary(intIndex).PayFreq = GetText(dbReader, "PayFreq")
                        strrary(intIndex).HoursWorked = ""
                        strrary(intIndex).IsDirector = ""
                        strrary(intIndex).DirectorsNIC = ""
                        strrary(intIndex).ApptOfDirector = ""
                        strrary(intIndex).NoStarter = GetText(dbReader, "startDateSubmitted")
                        strrary(intIndex).StartDate = GetText(dbReader, "StartDate")
                        strrary(intIndex).LeavingDateSubmitted = GetText(dbReader, "LeaveDateSubmitted")
                        strrary(intIndex).LeavingDate = GetText(dbReader, "LeaveDate")
                        strrary(intIndex).Bereaved = GetText(dbReader, "OccPensionBereaved")
                        strrary(intIndex).occPenAmount = GetText(dbReader, "OccPensionAmount")
                        strrary(intIndex).Notes = GetText(dbReader, "Notes")
                        strrary(intIndex).OccPenInd = GetText(dbReader, "OccPenInd")
                        strrary(intIndex).StartDec = ""
                        strrary(intIndex).Stay183DaysOrMore = ""
                        strrary(intIndex).StayLessThan183Days = ""
                        strrary(intIndex).InOutUK = ""
                        strrary(intIndex).EEACitizen = ""
                        strrary(intIndex).EPM6 = ""
                        strrary(intIndex).P45TaxCode = GetText(dbReader, "P45TaxCode")
                        strrary(intIndex).P45BasisNonCumulative = GetText(dbReader, "P45W1M1")
                        strrary(intIndex).P45TotalPay = GetText(dbReader, "P45TotalPay")
                        strrary(intIndex).P45TotalTax = GetText(dbReader, "P45TotalTax")
                        strrary(intIndex).P45LeavingDate = GetText(dbReader, "P45LeavingDate")
                        strrary(intIndex).StartingForm = GetText(dbReader, "StartingForm")
                        strrary(intIndex).regPayAmount = GetText(dbReader, "regPayAmount")
                        strrary(intIndex).IsRegHours = ""
                        strrary(intIndex).RegNoHours = ""
                        strrary(intIndex).RegHourRate = ""
                        strrary(intIndex).IsRegDays = ""
                        strrary(intIndex).RegNoDays = ""
                        strrary(intIndex).RegDayRate = ""
                        strrary(intIndex).TaxWkOfApptOfDirector = ""
                        strrary(intIndex).PFTDTaxYearEndDate = GetText(dbReader, "PFTDTaxYearEndDate")
                        strrary(intIndex).PFTDGross = GetText(dbReader, "PFTDGross")
                        strrary(intIndex).PFTDTax = GetText(dbReader, "PFTDTax")
                        strrary(intIndex).RegTxblAmt = GetText(dbReader, "RegTxblAmt")
                        strrary(intIndex).RegNonTxblAmt = GetText(dbReader, "RegNonTxblAmt")
                        strrary(intIndex).RegPaytTyp = GetText(dbReader, "RegPaytTyp")
                        ' Runs only after every field above has been assigned. Any new assignment
                        ' must go above this call so it is set before SetOrigs runs.
                        strrary(intIndex).SetOrigs()
                    Loop
                End If
                ' The reader is closed before its connection. Either check is false when the run
                ' had no connection, so both closes are skipped.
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
            ' dbReader is still Nothing if the failure came before FullEmployeesList returned,
            ' so it is tested before IsClosed is read.
            If Not (dbReader Is Nothing OrElse dbReader.IsClosed) Then
                dbReader.Close()
            End If
            If cnn Is Nothing Then
            Else
                cnn.Close()
            End If
            ' Errors are shown to the user and not rethrown. The caller sees the same kind of
            ' result as for an empty run and cannot tell the two apart.
            MsgBox(ex.Message)
        End Try
        ' Returns Nothing, not an empty array, when pID is not positive, no connection is
        ' available or the run has no rows. Callers must test for Nothing before using Length or
        ' For Each. After an error it returns the rows already read, or Nothing if none were read.
        Return strrary

    End Function

    ''' <summary>
    ''' Does a Payroll Run need submitting as there is an employee who
    '''   has not been submitted to HMRC
    ''' </summary>
    ''' <param name="PRID">Payroll Run ID</param>
    ''' <returns>Boolean: True if Payroll run needs to be sent to HMRC</returns>
    Public Function NeedsSubmission(ByVal PRID As Long) As Boolean
        Dim lngResult As Long = 0
        Dim P32Unsubmitted As New P32Rec
        Dim cnn As OleDbConnection = Nothing

        Try
            cnn = Connection
            ' Returns False without querying when there is no connection or PRID is zero or
            ' negative.
            If cnn Is Nothing OrElse PRID <= 0 Then
            Else
                lngResult = NumberOfRecordsToSubnmit(cnn, PRID)
            End If
            ' Each call closes the connection it got from Connection, whether or not a query was
            ' run.
            If cnn Is Nothing Then
            Else
                cnn.Close()
            End If
        Catch ex As Exception
            If cnn Is Nothing Then
            Else
                cnn.Close()
            End If
            ' After an error the message is shown and lngResult is still 0, so the run is reported
            ' as not needing submission.
            MsgBox(ex.Message)
        End Try
        ' A run needs submitting when at least one record is still to be submitted. For example, a
        ' count of 3 gives True and a count of 0 gives False.
        Return (lngResult > 0)

    End Function

    ''' <summary>
    ''' How many Payments has been has been made (i.e. employees submitted in the run)
    ''' </summary>
    ''' <param name="PRID">Payroll Run ID</param>
    ''' <returns> Integer (Long): The number of employees submitted in the run</returns>
    Public Function NoOfPayments(ByVal PRID As Long) As Long
        Dim lngResult As Long = 0
        Dim P32Unsubmitted As New P32Rec
        Dim cnn As OleDbConnection = Nothing

        Try
            cnn = Connection
            ' Gives 0 for a missing connection or a PRID that is not positive, the same as a run
            ' with no payments.
            If cnn Is Nothing OrElse PRID <= 0 Then
            Else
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
            ' After an error the message is shown and the count returned is 0.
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

        Dim intIndex As Integer = -1
        Dim strrary() As Employee = Nothing
        Dim cnn As OleDbConnection = Nothing
        Dim dbReader As OleDbDataReader = Nothing

        Try
            If pID > 0 Then
                cnn = Connection
                If cnn Is Nothing Then
                Else
                    ' Same field mapping as GetEmployees, but the rows come from the list of
                    ' employees still to be submitted for this run.
                    dbReader = ToBeSubmitedEmployeesList(cnn, pID)
                    Do While dbReader.Read()
                        intIndex += 1
                        ReDim Preserve strrary(intIndex)
                        strrary(intIndex) = New Employee()
                        ' Unlike GetEmployees, PRID is not read here, so each Employee keeps
                        ' whatever PRID the Employee constructor gives it.
                        strrary(intIndex).ID = CLongS(GetText(dbReader, "employeeID"))
                        strrary(intIndex).PaymentToNonInd = GetText(dbReader, "PaymentToNonInd")
                        strrary(intIndex).Ttl = GetText(dbReader, "Ttl")
                        strrary(intIndex).Fore1 = GetText(dbReader, "Fore1")
                        strrary(intIndex).Fore2 = GetText(dbReader, "Fore2")
                        strrary(intIndex).Initials = GetText(dbReader, "Initials")
                        strrary(intIndex).Sur = GetText(dbReader, "Sur")
                        strrary(intIndex).Gender = GetText(dbReader, "Gender")
                        strrary(intIndex).BirthDate = GetText(dbReader, "BirthDate")
                        strrary(intIndex).NINO = GetText(dbReader, "NINO")
                        strrary(intIndex).PayId = GetText(dbReader, "PayId")
                        strrary(intIndex).PassportNumber = GetText(dbReader, "PassportNumber")
                        strrary(intIndex).Line1 = GetText(dbReader, "Address1")
                        strrary(intIndex).Line2 = GetText(dbReader, "Address2")
                        strrary(intIndex).Line3 = GetText(dbReader, "Address3")
                        strrary(intIndex).Line4 = GetText(dbReader, "Address4")
                        strrary(intIndex).UKPostcode = GetText(dbReader, "UKPostcode")
                        strrary(intIndex).ForeignCountry = GetText(dbReader, "ForeignCountry")
                        strrary(intIndex).PrtnrTtl = ""
                        strrary(intIndex).PrtnrFore1 = ""
                        strrary(intIndex).PrtnrFore2 = ""
                        strrary(intIndex).PrtnrInitials = ""
                        strrary(intIndex).PrtnrSur = ""
                        strrary(intIndex).PrtnrBirthDate = ""
                        strrary(intIndex).PrtnrNINO = ""
                        strrary(intIndex).TaxCode = GetText(dbReader, "TaxCode")
                        strrary(intIndex).BasisNonCumulative = GetText(dbReader, "W1M1")
                        strrary(intIndex).IncBHC = GetText(dbReader, "IncBHC")
                        strrary(intIndex).OrigSortCode = GetText(dbReader, "OrigSortCode")
                        strrary(intIndex).RecSortCode = GetText(dbReader, "RecSortCode")
                        strrary(intIndex).NILetter = ""
                        strrary(intIndex).StudentLoan = ""
                        strrary(intIndex).SrtrStudentLoan = ""
                        strrary(intIndex).PayFreq = GetText(dbReader, "PayFreq")
                        strrary(intIndex).HoursWorked = ""
                        strrary(intIndex).IsDirector = ""
                        strrary(intIndex).DirectorsNIC = ""
                        strrary(intIndex).ApptOfDirector = ""
                        strrary(intIndex).NoStarter = GetText(dbReader, "startDateSubmitted")
                        strrary(intIndex).StartDate = GetText(dbReader, "StartDate")
                        strrary(intIndex).LeavingDateSubmitted = GetText(dbReader, "LeaveDateSubmitted")
                        strrary(intIndex).LeavingDate = GetText(dbReader, "leaveDate")
                        strrary(intIndex).Bereaved = GetText(dbReader, "OccPensionBereaved")
                        strrary(intIndex).occPenAmount = GetText(dbReader, "OccPensionAmount")
                        strrary(intIndex).Notes = GetText(dbReader, "Notes")
                        strrary(intIndex).OccPenInd = GetText(dbReader, "OccPenInd")
                        strrary(intIndex).StartDec = ""
                        strrary(intIndex).Stay183DaysOrMore = ""
                        strrary(intIndex).StayLessThan183Days = ""
                        strrary(intIndex).InOutUK = ""
                        strrary(intIndex).EEACitizen = ""
                        strrary(intIndex).EPM6 = ""
                        strrary(intIndex).P45TaxCode = GetText(dbReader, "P45TaxCode")
                        strrary(intIndex).P45BasisNonCumulative = GetText(dbReader, "P45W1M1")
                        strrary(intIndex).P45TotalPay = GetText(dbReader, "P45TotalPay")
                        strrary(intIndex).P45TotalTax = GetText(dbReader, "P45TotalTax")
                        strrary(intIndex).P45LeavingDate = GetText(dbReader, "P45LeavingDate")
                        strrary(intIndex).StartingForm = GetText(dbReader, "StartingForm")
                        strrary(intIndex).regPayAmount = GetText(dbReader, "regPayAmount")
                        strrary(intIndex).IsRegHours = ""
                        strrary(intIndex).RegNoHours = ""
                        strrary(intIndex).RegHourRate = ""
                        strrary(intIndex).IsRegDays = ""
                        strrary(intIndex).RegNoDays = ""
                        strrary(intIndex).RegDayRate = ""
                        strrary(intIndex).TaxWkOfApptOfDirector = ""
                        strrary(intIndex).PFTDTaxYearEndDate = GetText(dbReader, "PFTDTaxYearEndDate")
                        strrary(intIndex).PFTDGross = GetText(dbReader, "PFTDGross")
                        strrary(intIndex).PFTDTax = GetText(dbReader, "PFTDTax")
                        strrary(intIndex).RegTxblAmt = GetText(dbReader, "RegTxblAmt")
                        strrary(intIndex).RegNonTxblAmt = GetText(dbReader, "RegNonTxblAmt")
                        strrary(intIndex).RegPaytTyp = GetText(dbReader, "RegPaytTyp")
                        strrary(intIndex).SetOrigs()
                    Loop
                End If
                ' The reader is closed before its connection, on both the normal and the error
                ' path.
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
            If cnn Is Nothing Then
            Else
                cnn.Close()
            End If
            MsgBox(ex.Message)
        End Try
        ' Returns Nothing when pID is not positive, there is no connection or no employee in the
        ' run is waiting. The rows read before an error are returned as they stand.
        Return strrary

    End Function

#End Region 'GetEmployees...

End Class
