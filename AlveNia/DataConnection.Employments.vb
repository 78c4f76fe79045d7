' Loads an employee's payment rows from an OLE DB source into Employment and P11Employment
' objects. Each method takes the shared Connection, gets a data reader keyed on eID from a record
' helper (EmploymentsRec, P11EmploymentsRec or LastEmploymentRec), and copies columns into objects
' through GetText, CLongS, SToB and GetNodesTextDec. It then closes the reader before the
' connection. Any exception closes both, shows its message in a message box and makes the method
' return Nothing.
Imports VELROLIXDataClasses
Imports System.Data.OleDb

Partial Public Class DataConnection

    ''' <summary>
    ''' Builds one Employment per reader row. When there is no connection, eID is zero or negative,
    ''' or the query yields no rows, LRet is never assigned and the result is Nothing, not an empty
    ''' array.
    ''' </summary>
    Public Function GetEmployments(ByVal pID As Long, ByVal eID As Long) As Employment()
        Dim LRet() As Employment = Nothing
        Dim LConnection As OleDb.OleDbConnection = Nothing
        Dim lReader As OleDbDataReader = Nothing
        Try
            ' Connection is read once, and this same object is the one closed below. If it yields
            ' Nothing, no query runs and the method returns Nothing.
            LConnection = Connection
            If Not LConnection Is Nothing Then
                If eID > 0 Then
                    lReader = EmploymentsRec(LConnection, eID)
                    ' i starts at -1 and is incremented before the ReDim, so the first row gives
                    ' ReDim LRet(0), an array of one element. For example, three rows take i
                    ' through 0, 1 and 2, leaving an array of length 3.
                    Dim i As Integer = -1
                    Do While lReader.Read
                        i += 1
                        ' ReDim Preserve allocates a new array and keeps the existing elements on
                        ' every row, so earlier Employment objects survive each growth step.
                        ReDim Preserve LRet(i)
                        LRet(i) = New Employment
                        With LRet(i)
                            ' The key comes from the paymentID column and the owner from
                            ' employeeID. Both are converted from text by CLongS, while the
                            ' FPSSubmitted and Refunded flags go through SToB.
                            .ID = CLongS(GetText(lReader, "paymentID"))
                            .EmpID = CLongS(GetText(lReader, "employeeID"))
                            .FPSSubmitted = SToB(GetText(lReader, "FPSSubmitted"))
                            .Refunded = SToB(GetText(lReader, "Refunded"))
                            .RefundID = GetText(lReader, "RefundID")
                            .PayId = GetText(lReader, "PayId")
                            .FTD_GrossPay = GetText(lReader, "FTDGrossPay")
                            .FTD_TaxablePay = GetText(lReader, "FTDTaxablePay")
                            .FTD_TotalTax = GetText(lReader, "FTDTotalTax")
                            .IncBHC = GetText(lReader, "IncBHC")
                            .OrigSortCode = GetText(lReader, "OrigSortCode")
                            .RecSortCode = GetText(lReader, "RecSortCode")
                            .BACSRndStr = GetText(lReader, "BACSRndStr")
                            .PayFreq = GetText(lReader, "PayFreq")
                            .PmtDate = GetText(lReader, "PmtDate")
                            .LateReason = GetText(lReader, "LateReportingReason")
                            .WeekNo = GetText(lReader, "WeekNo")
                            .MonthNo = GetText(lReader, "MonthNo")
                            .PeriodsCovered = GetText(lReader, "PeriodsCovered")
                            .HoursWorked = GetText(lReader, "HoursWorked")
                            .TaxCode = GetText(lReader, "TaxCode")
                            .BasisNonCumulative = GetText(lReader, "BasisNonCumulative")
                            .GrossPay = GetText(lReader, "GrossPay")
                            .GrossPayExcTCP = GetText(lReader, "GrossPayExcTCP")
                            .TaxablePay = GetText(lReader, "TaxablePay")
                            .NonTaxOrNICPmt = GetText(lReader, "NonTaxOrNICPmt")
                            .DednsFromNetPay = GetText(lReader, "DednsFromNetPay")
                            .PayAfterStatDedns = GetText(lReader, "PayAfterStatDedns")
                            .TaxDeductedOrRefunded = GetText(lReader, "TaxDeductedOrRefunded")
                            .TrivialCommutationPayment = GetText(lReader, "TCPAmount")
                            .TCPType = GetText(lReader, "TCPType")
                            ' The column name contains a slash and must match the name the query
                            ' returns. GetLastEmployment reads it under the same name.
                            .SCON = GetText(lReader, "Payment/SCON")
                            .UCFPLSNonTax = GetText(lReader, "UCFPLSNonTax")
                            .UCFPLSTot = GetText(lReader, "UCFPLSTot")
                            .UseEmeTaxCode = GetText(lReader, "UseEmeTaxCode")
                            .PaytTyp = GetText(lReader, "PaytTyp")
                            ' These six ID fields are cleared on every loaded record instead of
                            ' being read from the row.
                            .NILV = Nothing
                            .SSPID = Nothing
                            .SMPID = Nothing
                            .OSPPID = Nothing
                            .ASPPID = Nothing
                            .SAPID = Nothing
                            .ExtRef = GetText(lReader, "ExtRef")
                            ' SetOrigs runs only after every field has been filled, so it sees the
                            ' fully loaded row.
                            .SetOrigs()
                        End With
                    Loop
                End If
                ' When eID is zero or negative, the reader was never opened and stays Nothing,
                ' which is why it is tested before closing.
                If Not lReader Is Nothing Then
                    If Not lReader.IsClosed Then
                        lReader.Close()
                    End If
                End If
                If Not LConnection Is Nothing Then
                    LConnection.Close()
                End If
            End If
            ' The result is assigned only after the reader and connection have been closed on the
            ' normal path.
            GetEmployments = LRet
        Catch ex As Exception
            ' The reader can still be Nothing here if the exception came from Connection or from
            ' EmploymentsRec itself.
            If Not lReader Is Nothing Then
                If Not lReader.IsClosed Then
                    lReader.Close()
                End If
            End If
            If Not LConnection Is Nothing Then
                LConnection.Close()
            End If
            ' After the message is shown, callers get Nothing, the same value as for "no rows".
            ' They cannot tell a failure from an empty result.
            MsgBox(ex.Message)
            GetEmployments = Nothing
        End Try
    End Function

    ''' <summary>
    ''' With no As clause this returns Object, holding a P11Employment array or Nothing. The guard
    ''' tests eID, which the query uses with the SD to ED range.
    ''' </summary>
    Public Function GetP11Employments(ByVal pID As Long, ByVal eID As Long, ByVal SD As Date, ByVal ED As Date)
        ' Stays Nothing unless at least one row is read, so the Object result is either Nothing or
        ' a non-empty P11Employment array.
        Dim LRet() As P11Employment = Nothing
        Dim LConnection As OleDb.OleDbConnection = Nothing
        Dim lReader As OleDbDataReader = Nothing
        Try
            LConnection = Connection
            If Not LConnection Is Nothing Then
                If eID > 0 Then
                    ' The query uses eID with SD and ED. pID is not passed on.
                    lReader = P11EmploymentsRec(LConnection, eID, SD, ED)
                    ' This loop counts from 0 and increments after the row is filled. The array
                    ' sizes match GetEmployments: n rows give an array of length n.
                    Dim i As Integer = 0
                    Do While lReader.Read
                        ReDim Preserve LRet(i)
                        LRet(i) = New P11Employment
                        With LRet(i)
                            .PmtDate = GetText(lReader, "PmtDate")
                            .WeekNo = GetText(lReader, "WeekNo")
                            .MonthNo = GetText(lReader, "MonthNo")
                            ' The amount fields that are not read from the row start as the text
                            ' "0.00" rather than being left empty.
                            LRet(i).GROSS = "0.00"
                            LRet(i).GROSS = "0.00"
                            LRet(i).LEL = "0.00"
                            LRet(i).PT = "0.00"
                            LRet(i).ST = "0.00"
                            LRet(i).LELPT = "0.00"
                            LRet(i).PTUAP = "0.00"
                            LRet(i).UAPUEL = "0.00"
                            LRet(i).TOTALCONT = "0.00"
                            LRet(i).EMPEECONT = "0.00"
                            LRet(i).EMPERCONT = "0.00"
                            LRet(i).SSP = "0.00"
                            LRet(i).SMP = "0.00"
                            LRet(i).OSPP = "0.00"
                            LRet(i).ASPP = "0.00"
                            LRet(i).SAP = "0.00"
                            LRet(i).SLD = "0.00"
                            ' These three values come from the Gross, PayTD and
                            ' TaxDeductedOrRefunded columns through GetNodesTextDec, not GetText.
                            LRet(i).PAYINCSTAT = GetNodesTextDec(lReader, "Gross")
                            LRet(i).PAYTD = GetNodesTextDec(lReader, "PayTD")
                            LRet(i).TAX = GetNodesTextDec(lReader, "TaxDeductedOrRefunded")
                        End With
                        i += 1
                    Loop
                End If
                If Not lReader Is Nothing Then
                    If Not lReader.IsClosed Then
                        lReader.Close()
                    End If
                End If
                If Not LConnection Is Nothing Then
                    LConnection.Close()
                End If
            End If
            ' No As clause is declared, so callers receive Object and must cast it back to a
            ' P11Employment array.
            GetP11Employments = LRet
        Catch ex As Exception
            If Not lReader Is Nothing Then
                If Not lReader.IsClosed Then
                    lReader.Close()
                End If
            End If
            If Not LConnection Is Nothing Then
                LConnection.Close()
            End If
            ' Failures are reported the same way as in GetEmployments: a message box, then a
            ' Nothing result.
            MsgBox(ex.Message)
            GetP11Employments = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Only the first row from LastEmploymentRec is used, and only if it is neither FPS-submitted
    ''' nor refunded. Otherwise the caller gets a freshly initialised Employment for eID, so only an
    ''' exception produces Nothing.
    ''' </summary>
    Public Function GetLastEmployment(ByVal pID As Long, ByVal eID As Long) As Employment
        Dim LRet As New Employment
        ' Records whether a row was copied into LRet. When it stays False, LRet is reset through
        ' InitNew after cleanup.
        Dim LDone As Boolean = False
        Dim LConnection As OleDb.OleDbConnection = Nothing
        Dim lReader As OleDbDataReader = Nothing
        Try
            LConnection = Connection
            If Not LConnection Is Nothing Then
                If eID > 0 Then
                    lReader = LastEmploymentRec(LConnection, eID)
                    If lReader.Read Then
                        ' For example, if the first row has FPSSubmitted true, both nested Ifs are
                        ' skipped, LDone stays False, and the method returns InitNew defaults with
                        ' EmpID set to eID.
                        If Not SToB(GetText(lReader, "FPSSubmitted")) Then
                            If Not SToB(GetText(lReader, "Refunded")) Then
                                With LRet
                                    ' Unlike GetEmployments, ID is taken from the pID argument
                                    ' rather than the paymentID column.
                                    .ID = pID
                                    .EmpID = CLongS(GetText(lReader, "employeeID"))
                                    ' Both flags are re-read here even though the guards above
                                    ' have already tested them, so the stored values come from the
                                    ' same columns.
                                    .FPSSubmitted = SToB(GetText(lReader, "FPSSubmitted"))
                                    .Refunded = SToB(GetText(lReader, "Refunded"))
                                    .RefundID = GetText(lReader, "RefundID")
                                    .PayId = GetText(lReader, "PayId")
                                    .FTD_GrossPay = GetText(lReader, "FTDGrossPay")
                                    .FTD_TaxablePay = GetText(lReader, "FTDTaxablePay")
                                    .FTD_TotalTax = GetText(lReader, "FTDTotalTax")
                                    .IncBHC = GetText(lReader, "IncBHC")
                                    .OrigSortCode = GetText(lReader, "OrigSortCode")
                                    .RecSortCode = GetText(lReader, "RecSortCode")
                                    .BACSRndStr = GetText(lReader, "BACSRndStr")
                                    .PayFreq = GetText(lReader, "PayFreq")
                                    .PmtDate = GetText(lReader, "PmtDate")
                                    .LateReason = GetText(lReader, "LateReportingReason")
                                    .WeekNo = GetText(lReader, "WeekNo")
                                    .MonthNo = GetText(lReader, "MonthNo")
                                    .PeriodsCovered = GetText(lReader, "PeriodsCovered")
                                    .HoursWorked = GetText(lReader, "HoursWorked")
                                    .TaxCode = GetText(lReader, "TaxCode")
                                    .BasisNonCumulative = GetText(lReader, "BasisNonCumulative")
                                    .GrossPay = GetText(lReader, "GrossPay")
                                    .GrossPayExcTCP = GetText(lReader, "GrossPayExcTCP")
                                    .TaxablePay = GetText(lReader, "TaxablePay")
                                    .NonTaxOrNICPmt = GetText(lReader, "NonTaxOrNICPmt")
                                    .DednsFromNetPay = GetText(lReader, "DednsFromNetPay")
                                    .PayAfterStatDedns = GetText(lReader, "PayAfterStatDedns")
                                    .TaxDeductedOrRefunded = GetText(lReader, "TaxDeductedOrRefunded")
                                    .TrivialCommutationPayment = GetText(lReader, "TCPAmount")
                                    .TCPType = GetText(lReader, "TCPType")
                                    .SCON = GetText(lReader, "Payment/SCON")
                                    .UCFPLSNonTax = GetText(lReader, "UCFPLSNonTax")
                                    .UCFPLSTot = GetText(lReader, "UCFPLSTot")
                                    .UseEmeTaxCode = GetText(lReader, "UseEmeTaxCode")
                                    .PaytTyp = GetText(lReader, "PaytTyp")
                                    .NILV = Nothing
                                    .SSPID = Nothing
                                    .SMPID = Nothing
                                    .OSPPID = Nothing
                                    .ASPPID = Nothing
                                    .SAPID = Nothing
                                    .ExtRef = GetText(lReader, "ExtRef")
                                    ' SetOrigs runs on the loaded row before LDone is set. A
                                    ' record reset by InitNew below does not pass through SetOrigs
                                    ' here.
                                    .SetOrigs()
                                    LDone = True
                                End With
                            End If
                        End If
                    End If
                End If
                ' The reader is closed before the connection, just as in the other two methods.
                If Not lReader Is Nothing Then
                    If Not lReader.IsClosed Then
                        lReader.Close()
                    End If
                End If
                If Not LConnection Is Nothing Then
                    LConnection.Close()
                End If
                ' This covers three cases: eID of zero or less, no rows, and a first row that was
                ' submitted or refunded. Each ends with default values tied to the requested
                ' employee.
                If Not LDone Then
                    LRet.InitNew()
                    LRet.EmpID = eID
                End If
                GetLastEmployment = LRet
            Else
                ' No connection means no query runs. The caller still receives a new record for
                ' eID instead of Nothing.
                LRet.InitNew()
                LRet.EmpID = eID
                GetLastEmployment = LRet
            End If
        Catch ex As Exception
            ' The cleanup repeats the normal path, because the exception may have come before or
            ' after the reader was opened.
            If Not lReader Is Nothing Then
                If Not lReader.IsClosed Then
                    lReader.Close()
                End If
            End If
            If Not LConnection Is Nothing Then
                LConnection.Close()
            End If
            MsgBox(ex.Message)
            ' Only this failure path returns Nothing. Every other path yields an Employment
            ' object.
            GetLastEmployment = Nothing
        End Try
    End Function

End Class
