' Builds P60 year-end records for a payroll, stores them, lists them and reloads them, all through
' OleDb. PrepareP60Recs reads employees and their summed payments for the tax year that contains a
' date, and returns an array of P60Rec. CreateP60Recs writes one yearEnds row and one P60s row per
' record. CreateYEarEnd followed by SaveNewP60Rec does the same one record at a time.
' PopulateP60Lv and GetP60Rec read the saved rows back. Each method takes its own connection from
' Me.Connection, closes it itself, and reports errors with MsgBox instead of throwing.
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports VELROLIXDataClasses
Partial Public Class DataConnection
    ''' <summary>
    ''' Returns one P60Rec per employee row from EmpsForP60 for the tax year containing Dt, or
    ''' Nothing when no rows are read or no connection is available. On an exception it still
    ''' returns the records filled before the failure.
    ''' </summary>
    Public Function PrepareP60Recs(ByVal prID As Long, ByVal Dt As Date, Optional ByVal PB As System.Windows.Forms.ProgressBar = Nothing) As P60Rec()
        Dim P As P60Rec() = Nothing
        Dim nP As Integer = 0
        Dim PC As OleDbConnection = Nothing
        Dim PC1 As OleDbConnection = Nothing
        Dim DR As OleDbDataReader = Nothing
        Dim DR2 As OleDbDataReader = Nothing
        Try
            ' PC1 carries the per-employee payments query while DR is still reading on PC.
            PC = Me.Connection
            PC1 = Me.Connection
            If (Not PC Is Nothing And Not PC1 Is Nothing) Then
                ' TY and TE bound the tax year containing Dt; both date checks below treat them as
                ' inclusive limits.
                Dim TY As Date = GetTaxYrStartDate(Dt)
                Dim TE As Date = GetTaxYrEndDate(Dt)
                DR = EmpsForP60(PC, prID, TY, TE)
                Do While DR.Read
                    Dim empID As Long = CDecL(Me.GetText(DR, "employeeID"))
                    ' The array grows by one slot per row read, so nP always equals the number of
                    ' records filled.
                    ReDim Preserve P(nP)
                    P(nP) = New P60Rec
                    P(nP).EmployeeID = empID
                    P(nP).NINO = Me.GetText(DR, "NINO")
                    Dim F1 As String = Me.GetText(DR, "Fore1")
                    Dim F2 As String = Me.GetText(DR, "Fore2")
                    Dim F As String = AddStrings(F1, F2, " ")
                    ' Initials are stored only when the two forename columns combine to an empty
                    ' string.
                    If F = "" Then F = Me.GetText(DR, "Initials")
                    P(nP).ForenamesOrInitials = F
                    P(nP).Surname = Me.GetText(DR, "Sur")
                    P(nP).PayID = Me.GetText(DR, "PayId")
                    P(nP).Line1 = Me.GetText(DR, "Address1")
                    P(nP).Line2 = Me.GetText(DR, "Address2")
                    P(nP).Line3 = Me.GetText(DR, "Address3")
                    P(nP).Line4 = Me.GetText(DR, "Address4")
                    P(nP).UKPostcode = Me.GetText(DR, "UKPostcode")
                    P(nP).ForeignCountry = Me.GetText(DR, "ForeignCountry")
                    Dim sDate As String = Me.GetText(DR, "P45LeavingDate")
                    ' AndAlso stops CDate from running on an empty leaving date.
                    ' Earlier-employment pay and tax are kept only when the P45 leaving date falls
                    ' inside this tax year; any other date blanks both.
                    If (sDate <> "" AndAlso CDate(sDate) >= TY AndAlso CDate(sDate) <= TE) Then
                        P(nP).PayinPrevEmployment = Me.GetText(DR, "P45TotalPay")
                        P(nP).TaxInPrevEmployment = Me.GetText(DR, "P45TotalTax")
                    Else
                        P(nP).PayinPrevEmployment = ""
                        P(nP).TaxInPrevEmployment = ""
                    End If
                    P(nP).FinalTaxCode = Me.GetText(DR, "TaxCode")
                    ' Week1 and Month1 are set only for a non-cumulative basis; otherwise they
                    ' keep whatever the new P60Rec holds. Pay frequencies W1, W2 and W4 mark
                    ' Week1, and every other frequency marks Month1. The check is case-insensitive
                    ' through UCase.
                    If SToB(Me.GetText(DR, "BasisNonCumulative")) Then
                        Select Case UCase(Me.GetText(DR, "PayFreq"))
                            Case "W1", "W2", "W4"
                                P(nP).Week1 = "True"
                                P(nP).Month1 = ""
                            Case Else
                                P(nP).Week1 = ""
                                P(nP).Month1 = "True"
                        End Select
                    End If
                    Dim strLastAmendmentDate As String = Me.GetText(DR, "PFTDTaxYearEndDate")
                    Dim strLastPayGross As String = ""
                    Dim strLastPayTax As String = ""
                    ' IsDate guards CDate against blank or malformed values. The PFTD gross and
                    ' tax are picked up only when that date lies inside TY..TE; otherwise both
                    ' stay empty and add nothing below.
                    If IsDate(strLastAmendmentDate) AndAlso (CDate(strLastAmendmentDate) >= TY And CDate(strLastAmendmentDate) <= TE) Then
                        strLastPayGross = FormatC2(Me.GetText(DR, "PFTDGross"))
                        strLastPayTax = FormatC2(Me.GetText(DR, "PFTDTax"))
                    End If

                    ' Each employee gets a fresh reader on PC1, which is closed before the next
                    ' employee is read.
                    DR2 = PaymentsForP60(PC1, empID, TY, TE)
                    ' When no payment row comes back, the this-employment and total fields stay
                    ' unset, while the previous-employment values above are kept.
                    If DR2.Read Then
                        P(nP).PayInThisEmployment = FormatC2(Me.GetText(DR2, "SumOfTaxablePay"))
                        P(nP).TaxinThisEmployment = FormatC2(Me.GetText(DR2, "SumOfTaxDeductedOrRefunded"))
                        ' This-employment figures are the summed payments combined with the PFTD
                        ' amounts through AddVString. Year totals then combine the
                        ' previous-employment figures with those results, so the order of these
                        ' four lines matters.
                        P(nP).PayInThisEmployment = FormatC2(AddVString(strLastPayGross, P(nP).PayInThisEmployment))
                        P(nP).TaxinThisEmployment = FormatC2(AddVString(strLastPayTax, P(nP).TaxinThisEmployment))
                        P(nP).TotalPayForYear = FormatC2(AddVString(P(nP).PayinPrevEmployment, P(nP).PayInThisEmployment))
                        P(nP).TotalTaxForYear = FormatC2(AddVString(P(nP).TaxInPrevEmployment, P(nP).TaxinThisEmployment))
                    End If
                    DR2.Close()
                    nP += 1
                Loop
                ' The progress bar moves by one per call, after all employees have been read, not
                ' once per employee.
                If Not PB Is Nothing Then
                    PB.Value += 1
                End If
            End If
            If Not DR2 Is Nothing Then DR2.Close()
            If Not PC1 Is Nothing Then PC1.Close()
            If Not PC Is Nothing Then PC.Close()
        Catch ex As Exception
            If Not DR Is Nothing Then DR.Close()
            If Not DR2 Is Nothing Then DR2.Close()
            If Not PC1 Is Nothing Then PC1.Close()
            If Not PC Is Nothing Then PC.Close()
            MsgBox(ex.Message)
        End Try
        Return P
    End Function
    ''' <summary>
    ''' Inserts one yearEnds row for the payroll and date, then one P60s row per element of R under
    ''' that row's ID. Returns True only after every insert has run. An exception part-way leaves
    ''' the rows already inserted in place and returns False.
    ''' </summary>
    Public Function CreateP60Recs(ByVal prID As Long, ByVal Dt As Date,
                                 ByVal R() As P60Rec) As Boolean
        CreateP60Recs = False
        Dim PC As OleDbConnection = Nothing
        Try
            PC = Me.Connection
            If Not PC Is Nothing Then
                Dim P As New SQLBuilder
                With P
                    .TableName = "yearEnds"
                    .IDName = "yearEndID"
                    .IDValue = 0
                    .IsInsert = True
                    .AddN("payrollID", prID, True)
                    .AddD("taxYearEndDate", FormatXD(Dt), True)
                    ' IDValue 0 with IsInsert makes SQLBuilder produce an insert. SetParameters
                    ' must run after BuildStatement and before execution so the command carries
                    ' the column values.
                    Dim C As OleDbCommand = New OleDbCommand(.BuildStatement, PC)
                    .SetParameters(C)
                    C.ExecuteNonQuery()
                End With
                ' IDENTITY is read on the same connection straight after the yearEnds insert,
                ' before any P60 insert, and its result links every P60 row below to that year
                ' end.
                Dim yeID As String = IDENTITY(PC)
                ' R must hold at least one element. UBound on Nothing raises, which lands in the
                ' Catch after the yearEnds row has already been written.
                For i As Integer = 0 To UBound(R)
                    Dim Q As New SQLBuilder
                    With Q
                        .TableName = "P60s"
                        .IDName = "P60ID"
                        .IDValue = 0
                        .IsInsert = True
                        .AddN("yearEndID", yeID, True)
                        .AddN("EmployeeID", R(i).EmployeeID, True)
                        .Add("NINO", R(i).NINO, True)
                        .Add("ForenamesOrInitials", R(i).ForenamesOrInitials, True)
                        .Add("Surname", R(i).Surname, True)
                        .Add("PayID", R(i).PayID, True)
                        .Add("AddressLine1", R(i).Line1, True)
                        .Add("AddressLine2", R(i).Line2, True)
                        .Add("AddressLine3", R(i).Line3, True)
                        .Add("AddressLine4", R(i).Line4, True)
                        .Add("UKPostcode", R(i).UKPostcode, True)
                        .Add("ForeignCountry", R(i).ForeignCountry, True)
                        .AddN("PayinPrevEmployment", R(i).PayinPrevEmployment, True)
                        .AddN("TaxInPrevEmployment", R(i).TaxInPrevEmployment, True)
                        .AddN("PayInThisEmployment", R(i).PayInThisEmployment, True)
                        .AddN("TaxinThisEmployment", R(i).TaxinThisEmployment, True)
                        .AddN("TotalPayForYear", R(i).TotalPayForYear, True)
                        .AddN("TotalTaxForYear", R(i).TotalTaxForYear, True)
                        .Add("FinalTaxCode", R(i).FinalTaxCode, True)
                        ' Week1 and Month1 are passed as the strings PrepareP60Recs sets, "True"
                        ' or empty, and AddB converts them for the column.
                        .AddB("Week1", R(i).Week1, True)
                        .AddB("Month1", R(i).Month1, True)
                        ' The student loan and statutory-payment year-to-date fields are not
                        ' filled by PrepareP60Recs, so these columns get whatever the caller
                        ' placed in the record.
                        .AddN("StudentLoanDeductions", R(i).StudentLoanDeductions, True)
                        .AddN("SSPYTD", R(i).SSPYTD, True)
                        .AddN("SMPYTD", R(i).SMPYTD, True)
                        .AddN("OSPPYTD", R(i).OSPPYTD, True)
                        .AddN("SAPYTD", R(i).SAPYTD, True)
                        .AddN("ASPPYTD", R(i).ASPPYTD, True)
                        Dim C As OleDbCommand = New OleDbCommand(.BuildStatement, PC)
                        .SetParameters(C)
                        C.ExecuteNonQuery()
                    End With
                Next i
                If Not PC Is Nothing Then PC.Close()
                CreateP60Recs = True
            End If
        Catch Ex As Exception
            If Not PC Is Nothing Then PC.Close()
            MsgBox(Ex.Message)
        End Try
    End Function
    ' Adds a P60 Year End to the Database
    Public Function CreateP60Recs(ByVal prID As Long, ByVal Dt As Date,
                                ByVal R() As P60Rec, ByRef IDV As String) As Boolean
        ' Same inserts as the overload above. IDV receives the new yearEndID before any P60 row is
        ' written, so the caller has it even when a later P60 insert fails.
        CreateP60Recs = False
        Dim PC As OleDbConnection = Nothing
        Try
            PC = Me.Connection
            If Not PC Is Nothing Then
                Dim P As New SQLBuilder
                With P
                    .TableName = "yearEnds"
                    .IDName = "yearEndID"
                    .IDValue = 0
                    .IsInsert = True
                    .AddN("payrollID", prID, True)
                    .AddD("taxYearEndDate", FormatXD(Dt), True)
                    Dim C As OleDbCommand = New OleDbCommand(.BuildStatement, PC)
                    .SetParameters(C)
                    C.ExecuteNonQuery()
                End With
                Dim yeID As String = IDENTITY(PC)
                IDV = yeID
                For i As Integer = 0 To UBound(R)
                    Dim Q As New SQLBuilder
                    With Q
                        .TableName = "P60s"
                        .IDName = "P60ID"
                        .IDValue = 0
                        .IsInsert = True
                        .AddN("yearEndID", yeID, True)
                        .AddN("EmployeeID", R(i).EmployeeID, True)
                        .Add("NINO", R(i).NINO, True)
                        .Add("ForenamesOrInitials", R(i).ForenamesOrInitials, True)
                        .Add("Surname", R(i).Surname, True)
                        .Add("PayID", R(i).PayID, True)
                        .Add("AddressLine1", R(i).Line1, True)
                        .Add("AddressLine2", R(i).Line2, True)
                        .Add("AddressLine3", R(i).Line3, True)
                        .Add("AddressLine4", R(i).Line4, True)
                        .Add("UKPostcode", R(i).UKPostcode, True)
                        .Add("ForeignCountry", R(i).ForeignCountry, True)
                        .AddN("PayinPrevEmployment", R(i).PayinPrevEmployment, True)
                        .AddN("TaxInPrevEmployment", R(i).TaxInPrevEmployment, True)
                        .AddN("PayInThisEmployment", R(i).PayInThisEmployment, True)
                        .AddN("TaxinThisEmployment", R(i).TaxinThisEmployment, True)
                        .AddN("TotalPayForYear", R(i).TotalPayForYear, True)
                        .AddN("TotalTaxForYear", R(i).TotalTaxForYear, True)
                        .Add("FinalTaxCode", R(i).FinalTaxCode, True)
                        .AddB("Week1", R(i).Week1, True)
                        .AddB("Month1", R(i).Month1, True)
                        .AddN("StudentLoanDeductions", R(i).StudentLoanDeductions, True)
                        .AddN("SSPYTD", R(i).SSPYTD, True)
                        .AddN("SMPYTD", R(i).SMPYTD, True)
                        .AddN("OSPPYTD", R(i).OSPPYTD, True)
                        .AddN("SAPYTD", R(i).SAPYTD, True)
                        .AddN("ASPPYTD", R(i).ASPPYTD, True)
                        Dim C As OleDbCommand = New OleDbCommand(.BuildStatement, PC)
                        .SetParameters(C)
                        C.ExecuteNonQuery()
                    End With
                Next i
                If Not PC Is Nothing Then PC.Close()
                CreateP60Recs = True
            End If
        Catch Ex As Exception
            If Not PC Is Nothing Then PC.Close()
            MsgBox(Ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Clears lv and then adds one row per saved P60 for each payroll ID in prIDS for the year
    ''' ending TYED. When prIDS is Nothing or no connection is available, the list is left empty.
    ''' </summary>
    Public Sub PopulateP60Lv(ByRef lv As System.Windows.Forms.ListView, ByVal prIDS() As Long, ByVal TYED As Date)
        Dim PC As OleDbConnection = Nothing
        Dim DR As OleDbDataReader = Nothing
        Try
            PC = Me.Connection
            lv.Items.Clear()
            If Not prIDS Is Nothing AndAlso Not PC Is Nothing Then
                For i As Integer = 0 To UBound(prIDS)
                    ' The year-end date goes to P60List as a yyyy-MM-dd string, for example
                    ' 2020-04-05.
                    DR = P60List(PC, prIDS(i), Format$(TYED, "yyyy-MM-dd"))
                    ' A reader that P60List returns already closed is skipped, and the next
                    ' payroll ID is tried.
                    If Not DR.IsClosed Then
                        Dim n As Integer = 0
                        Do While DR.Read
                            ' n is never increased, so each row is inserted at index 0. The list
                            ' shows rows in the reverse of reader order, with later payrolls above
                            ' earlier ones.
                            With lv.Items.Insert(n, "")
                                Dim p60ID As Integer = CDecI(Me.GetText(DR, "p60ID"))
                                .Name = p60ID
                                ' Tag holds the payroll ID and P60 ID joined by a comma, such as
                                ' 3,17, so a selection can be passed back to GetP60Rec. Name holds
                                ' the P60 ID alone.
                                .Tag = prIDS(i) & "," & p60ID
                                .Text = Me.GetTextTest(DR, "PayID")
                                Dim foreName As Object = Me.GetTextTest(DR, "ForenamesOrInitials")
                                Dim sName As String = Me.GetTextTest(DR, "Surname")
                                Dim fName As String = foreName
                                ' fName starts as the forenames and goes to AddString with the
                                ' surname and a space. The columns after PayID are this combined
                                ' name, the surname, then the forenames on their own.
                                AddString(fName, sName, " ")
                                .SubItems.Add(fName)
                                .SubItems.Add(sName)
                                .SubItems.Add(foreName)
                            End With
                        Loop
                    End If
                    ' Each reader is closed before the next payroll's query opens another one on
                    ' the same connection.
                    If Not DR Is Nothing AndAlso Not DR.IsClosed Then DR.Close()
                Next i
                If Not PC Is Nothing Then PC.Close()
            End If
        Catch ex As Exception
            If Not DR Is Nothing AndAlso Not DR.IsClosed Then DR.Close()
            If Not PC Is Nothing Then PC.Close()
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Reloads one saved P60 row by p60ID into a new P60Rec with every field read as text. Returns
    ''' Nothing when p60ID is zero or negative, no connection is available, no row matches, or an
    ''' error occurs.
    ''' </summary>
    Public Function GetP60Rec(ByVal prID As Long, ByVal TYED As Date, ByVal p60ID As Long) As P60Rec
        Dim R As P60Rec = Nothing
        Dim PC As OleDbConnection = Nothing
        Dim DR As OleDbDataReader = Nothing
        Try
            ' A non-positive ID skips the query and opens no connection.
            If p60ID > 0 Then
                PC = Me.Connection
                If Not PC Is Nothing Then
                    DR = Me.P60Rec(PC, p60ID)
                    If DR.Read Then
                        R = New P60Rec
                        ' GetTextTest is used for every column here, where PrepareP60Recs reads
                        ' with GetText.
                        R.EmployeeID = Me.GetTextTest(DR, "EmployeeID")
                        R.NINO = Me.GetTextTest(DR, "NINO")
                        R.ForenamesOrInitials = Me.GetTextTest(DR, "ForenamesOrInitials")
                        R.Surname = Me.GetTextTest(DR, "Surname")
                        R.PayID = Me.GetTextTest(DR, "PayID")
                        R.Line1 = Me.GetTextTest(DR, "AddressLine1")
                        R.Line2 = Me.GetTextTest(DR, "AddressLine2")
                        R.Line3 = Me.GetTextTest(DR, "AddressLine3")
                        R.Line4 = Me.GetTextTest(DR, "AddressLine4")
                        R.UKPostcode = Me.GetTextTest(DR, "UKPostcode")
                        R.ForeignCountry = Me.GetTextTest(DR, "ForeignCountry")
                        R.PayinPrevEmployment = Me.GetTextTest(DR, "PayinPrevEmployment")
                        R.TaxInPrevEmployment = Me.GetTextTest(DR, "TaxInPrevEmployment")
                        R.PayInThisEmployment = Me.GetTextTest(DR, "PayInThisEmployment")
                        R.TaxinThisEmployment = Me.GetTextTest(DR, "TaxinThisEmployment")
                        R.TotalPayForYear = Me.GetTextTest(DR, "TotalPayForYear")
                        R.TotalTaxForYear = Me.GetTextTest(DR, "TotalTaxForYear")
                        R.FinalTaxCode = Me.GetTextTest(DR, "FinalTaxCode")
                        ' Week1 and Month1 come back as the stored values read as text, not as the
                        ' "True" or empty strings PrepareP60Recs builds.
                        R.Week1 = Me.GetTextTest(DR, "Week1")
                        R.Month1 = Me.GetTextTest(DR, "Month1")
                        R.StudentLoanDeductions = Me.GetTextTest(DR, "StudentLoanDeductions")
                        R.SSPYTD = Me.GetTextTest(DR, "SSPYTD")
                        R.SMPYTD = Me.GetTextTest(DR, "SMPYTD")
                        R.OSPPYTD = Me.GetTextTest(DR, "OSPPYTD")
                        R.SAPYTD = Me.GetTextTest(DR, "SAPYTD")
                        R.ASPPYTD = Me.GetTextTest(DR, "ASPPYTD")
                    End If
                End If
            End If
            ' Cleanup runs on the normal path too, including when no row was read.
            If Not DR Is Nothing AndAlso Not DR.IsClosed Then DR.Close()
            If Not PC Is Nothing Then PC.Close()

        Catch ex As Exception
            If Not DR Is Nothing AndAlso Not DR.IsClosed Then DR.Close()
            If Not PC Is Nothing Then PC.Close()
            MsgBox(ex.Message)
        End Try

        Return R
    End Function
    ''' <summary>
    ''' Inserts a single yearEnds row and returns its new ID, for use with SaveNewP60Rec one record
    ''' at a time.
    ''' </summary>
    Public Function CreateYEarEnd(ByVal prID As Long, ByVal Dt As Date) As Long
        CreateYEarEnd = 0
        ' -1 is the result when no connection is available or the insert throws; the 0 set just
        ' before is always overwritten.
        CreateYEarEnd = -1
        Dim PC As OleDbConnection = Nothing
        Try
            PC = Me.Connection
            If Not PC Is Nothing Then
                Dim P As New SQLBuilder
                With P
                    .TableName = "yearEnds"
                    .IDName = "yearEndID"
                    .IDValue = 0
                    .IsInsert = True
                    .AddN("payrollID", prID, True)
                    .AddD("taxYearEndDate", FormatXD(Dt), True)
                    Dim C As OleDbCommand = New OleDbCommand(.BuildStatement, PC)
                    .SetParameters(C)
                    C.ExecuteNonQuery()
                    ' CDecL converts the IDENTITY string to the Long that is returned.
                    CreateYEarEnd = CDecL(IDENTITY(PC))
                End With
            End If
        Catch Ex As Exception
            If Not PC Is Nothing Then PC.Close()
            MsgBox(Ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Inserts one P60s row for R under an existing year end, for example the ID returned by
    ''' CreateYEarEnd. Returns True only after the insert runs and the connection is closed.
    ''' </summary>
    Public Function SaveNewP60Rec(ByVal R As P60Rec, ByVal yeID As Long) As Boolean
        SaveNewP60Rec = False
        Dim PC As OleDbConnection = Nothing
        Try
            PC = Me.Connection
            If Not PC Is Nothing Then
                Dim Q As New SQLBuilder
                With Q
                    .TableName = "P60s"
                    .IDName = "P60ID"
                    .IDValue = 0
                    .IsInsert = True
                    ' yeID is not checked here; a -1 from a failed CreateYEarEnd would be passed
                    ' through unchanged.
                    .AddN("yearEndID", yeID, True)
                    .AddN("EmployeeID", R.EmployeeID, True)
                    .Add("NINO", R.NINO, True)
                    .Add("ForenamesOrInitials", R.ForenamesOrInitials, True)
                    .Add("Surname", R.Surname, True)
                    .Add("PayID", R.PayID, True)
                    .Add("AddressLine1", R.Line1, True)
                    .Add("AddressLine2", R.Line2, True)
                    .Add("AddressLine3", R.Line3, True)
                    .Add("AddressLine4", R.Line4, True)
                    .Add("UKPostcode", R.UKPostcode, True)
                    .Add("ForeignCountry", R.ForeignCountry, True)
                    .AddN("PayinPrevEmployment", R.PayinPrevEmployment, True)
                    .AddN("TaxInPrevEmployment", R.TaxInPrevEmployment, True)
                    .AddN("PayInThisEmployment", R.PayInThisEmployment, True)
                    .AddN("TaxinThisEmployment", R.TaxinThisEmployment, True)
                    .AddN("TotalPayForYear", R.TotalPayForYear, True)
                    .AddN("TotalTaxForYear", R.TotalTaxForYear, True)
                    .Add("FinalTaxCode", R.FinalTaxCode, True)
                    .AddB("Week1", R.Week1, True)
                    .AddB("Month1", R.Month1, True)
                    .AddN("StudentLoanDeductions", R.StudentLoanDeductions, True)
                    .AddN("SSPYTD", R.SSPYTD, True)
                    .AddN("SMPYTD", R.SMPYTD, True)
                    .AddN("OSPPYTD", R.OSPPYTD, True)
                    .AddN("SAPYTD", R.SAPYTD, True)
                    .AddN("ASPPYTD", R.ASPPYTD, True)
                    Dim C As OleDbCommand = New OleDbCommand(.BuildStatement, PC)
                    .SetParameters(C)
                    C.ExecuteNonQuery()
                End With
                If Not PC Is Nothing Then PC.Close()
                ' False is kept when no connection is available or the insert throws.
                SaveNewP60Rec = True
            End If
        Catch Ex As Exception
            If Not PC Is Nothing Then PC.Close()
            MsgBox(Ex.Message)
        End Try
    End Function
End Class
