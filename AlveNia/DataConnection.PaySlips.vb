' Builds payslip data from payment and employee records over OleDb, and also finds an employee's
' latest payment, marks a payroll's payments as printed and matches employees by PayID and NINO.
' The querying methods get a connection from Connection() and close their readers and that
' connection on both the normal and the error path. Exceptions are shown with MsgBox rather than
' rethrown, so callers learn of a failure only from a returned Nothing, -1 or False. The public
' GetPaySlips overloads fetch rows through PayslipRecs or PayslipRec and hand each row to the
' private reader-based overload, which formats names and addresses and reduces to-date totals
' using GetP45AmountInfo.
Imports System.Data.OleDb
Imports VELROLIXDataClasses

Partial Public Class DataConnection

#Region "Payslips"

  ''' <summary>
  ''' Adds the row's NonTaxOrNICPmt to PayAfterStatDedns and formats the sum with FormatC; for
  ''' example 500.00 and 20.00 give FormatC(520.00).
  ''' </summary>
  Protected Function GetPHPay(ByVal DR As OleDbDataReader) As String
    Dim nontaxornicpmt As Decimal
    Dim paystatamt As Decimal = GetDec(DR, "PayAfterStatDedns")
    nontaxornicpmt = GetDec(DR, "NonTaxOrNICPmt")
    Return FormatC(paystatamt + nontaxornicpmt)
  End Function

  Public Function GetPaySlipData(ByVal prID As Long) As PayslipData()
    Return Nothing
  End Function

#End Region

  ''' <summary>
  ''' ParamArray gathers the arguments into an array that is returned as is, so a list of column
  ''' names can be written inline, as in the GetDec calls in the reader-based GetPaySlips.
  ''' </summary>
  Private Function StrArr(ByVal ParamArray Arr() As String) As String()
    Return Arr
  End Function

#Region "Last PaymentID"

  ''' <summary>
  ''' Returns the PaymentID of employee eID's most recent qualifying payment, or -1 when prID is not
  ''' positive, no row qualifies or an error occurs. prID only gates the lookup; the queries filter
  ''' on eID alone.
  ''' </summary>
  Public Function LastPPID(ByVal prID As Long, ByVal eID As Long) As Long
    Dim ppID As Long = -1
    Dim Con As OleDbConnection = Nothing
    Dim cReader As OleDbDataReader = Nothing
    Dim dReader As OleDbDataReader = Nothing

    Try

      Con = Connection()
      If Con IsNot Nothing Then
        If prID > 0 Then
          ' get last PP
          Dim cCmd As New OleDbCommand("SELECT TOP 1 PaymentID FROM payments " _
              & " WHERE employeeID=? AND NOT ((Refunded = 1 OR Refunded=YES) AND (SubID>0)) AND NOT (FPSSubmitted = 1 OR FPSSubmitted=YES) ORDER BY PmtDate DESC, paymentID DESC;", Con)
          ' OleDb binds ? placeholders by position, so the parameter name is not used and only the
          ' order of AddWithValue calls matters.
          cCmd.Parameters.AddWithValue("[ID]", eID)
          cReader = cCmd.ExecuteReader
          If cReader.Read Then
            ppID = CLongS(GetData(cReader, "paymentID"))
          End If
          If cReader IsNot Nothing Then
            If Not cReader.IsClosed Then cReader.Close()
          End If
          ' The first query skips payments already FPS-submitted; if it finds nothing, the same
          ' search runs again with only the refund test. This yields a submitted payment rather
          ' than -1 when every payment has been submitted.
          If ppID <= 0 Then ' try again without the fps test
            Dim dCmd As New OleDbCommand("SELECT TOP 1 PaymentID FROM payments " _
                & " WHERE employeeID=? AND NOT ((Refunded = 1 OR Refunded=YES) AND (SubID>0)) ORDER BY PmtDate DESC, paymentID DESC;", Con)
            dCmd.Parameters.AddWithValue("[ID]", eID)
            dReader = dCmd.ExecuteReader
            If dReader.Read Then
              ppID = CLongS(GetData(dReader, "paymentID"))
            End If
            If dReader IsNot Nothing Then
              If Not dReader.IsClosed Then dReader.Close()
            End If
          End If
        End If
        ' Readers may already be closed inside the branch above, so each close is guarded by
        ' IsClosed to avoid closing twice.
        If cReader IsNot Nothing Then
          If Not cReader.IsClosed Then cReader.Close()
        End If
        If dReader IsNot Nothing Then
          If Not dReader.IsClosed Then dReader.Close()
        End If
        If Con IsNot Nothing Then Con.Close()
      End If
    Catch ex As Exception
      If cReader IsNot Nothing Then
        If Not cReader.IsClosed Then cReader.Close()
      End If
      If dReader IsNot Nothing Then
        If Not dReader.IsClosed Then dReader.Close()
      End If
      If Con IsNot Nothing Then Con.Close()
      MsgBox(ex.Message)
    End Try
    Return ppID
  End Function

#End Region

  Public Sub LoadEPS(ByVal pr As Integer, ByVal RetDate As String, ByRef fRecSSP As String, ByRef fRecSMP As String, ByRef fNICCompSMP As String, ByRef fRecOSPP As String, ByRef fNICCompOSPP As String, ByRef fRecASPP As String, ByRef fNICCompASPP As String, ByRef fRecSAP As String, ByRef fNICCompSAP As String, ByRef fCISDed As String, ByRef fApprLevy As String, ByRef fAnnALAmt As String, ByRef fRecSPBP As String, ByRef fNICCompSPBP As String)

    fRecSSP = ""
    fRecSMP = ""
    fNICCompSMP = ""
    fRecOSPP = ""
    fNICCompOSPP = ""
    fRecASPP = ""
    fNICCompASPP = ""
    fRecSAP = ""
    fNICCompSAP = ""
    fApprLevy = ""
    fAnnALAmt = ""
    fRecSAP = ""
    fNICCompSAP = ""
    fRecSPBP = ""
    fNICCompSPBP = ""

  End Sub
  ''' <summary>
  ''' Looks up XPath S under N and, when the node's text or attribute value is numeric, adds it to
  ''' the running total held in TB, writing back FormatC2 of the sum. For example TB "10.50" and a
  ''' node value "2.25" leave TB as FormatC2(12.75). A missing node, a null N or non-numeric text
  ''' leaves TB unchanged.
  ''' </summary>
  Private Sub AddVal(ByVal N As Xml.XmlNode, ByRef TB As String, ByVal S As String)
    Dim XN As Xml.XmlNode = Nothing
    Dim V As String
    Dim CD As Decimal
    Dim ND As Decimal

    If N IsNot Nothing Then XN = N.SelectSingleNode(S)
    If XN Is Nothing Then
      V = ""
    Else
      If XN.NodeType = Xml.XmlNodeType.Attribute Then
        V = XN.Value
      Else
        V = XN.InnerText
      End If
    End If

    If IsNumeric(V) Then
      CD = CDecS(TB)
      ND = CDecS(V)
      V = FormatC2(CD + ND)
      TB = V
    End If
  End Sub


  Public Function UpdateStatPayts(ByVal prID As String, ByVal typ As String, ByVal CR As UpdateRate) As Boolean

  End Function

  Public Function UpdateCurrentTaxDate(ByVal prID As Long, ByVal NoYrs As Integer, ByVal Def As Date) As Boolean
    ' updates tax EYE by NoYrs
    Dim Con As OleDbConnection = Nothing

    Try
      If prID > 0 Then
        Con = Connection()
        If Con IsNot Nothing Then
          ' The date is read and written back through the same CurrTaxYearEndDate property with
          ' the same connection and arguments, shifted by NoYrs years (a negative NoYrs moves it
          ' back).
          CurrTaxYearEndDate(Con, prID, Def) = CurrTaxYearEndDate(Con, prID, Def).AddYears(NoYrs)
          Con.Close()
        End If
      End If
    Catch ex As Exception
      If Con IsNot Nothing Then Con.Close()
      MsgBox(ex.Message)
    End Try

  End Function


  Public Function UpdateHoursWorked(ByVal prID As Long) As Boolean

  End Function

#Region "New PaySlips"

  ''' <summary>
  ''' Returns one PayslipData per row that PayslipRecs yields for payroll prID, in reader order. The
  ''' result is Nothing when prID is not positive, when there are no rows, when no connection is
  ''' available or after an error.
  ''' </summary>
  Public Function GetPaySlips(ByVal prID As Long) As PayslipData()
    Dim Ps() As PayslipData = Nothing
    Dim Con As OleDbConnection = Nothing
    Dim Reader As OleDbDataReader = Nothing

    Try
      Con = Connection()

      If Con IsNot Nothing Then
        If prID > 0 Then
          Reader = PayslipRecs(Con, prID)
          ''get the payslip data from the pay record
          Dim cnt As Integer = -1
          Do While Reader.Read
            cnt = cnt + 1

            ' The array grows by one element per row, so its length always equals the number of
            ' rows read.
            ReDim Preserve Ps(cnt)
            ' The employee ID for the to-date adjustment is taken from the row itself.
            Ps(cnt) = GetPaySlips(Reader, GlobalProcs.CDecL(GetText(Reader, "employeeID")))
          Loop
        End If
        If Reader IsNot Nothing Then
          If Not Reader.IsClosed Then Reader.Close()
        End If
        If Con IsNot Nothing Then Con.Close()
        Return Ps
      Else
        Return Nothing
      End If
    Catch ex As Exception
      If Reader IsNot Nothing Then
        If Not Reader.IsClosed Then Reader.Close()
      End If
      If Con IsNot Nothing Then Con.Close()
      MsgBox(ex.Message)
      Return Nothing
    End Try
  End Function

  ''' <summary>
  ''' Fetches one record per ID in etID through PayslipRec, reusing a single connection. IDs whose
  ''' query returns no row add no entry, so the result can be shorter than etID and its indexes need
  ''' not line up with it; if no ID yields a row the result is Nothing.
  ''' </summary>
  Public Function GetPaySlips(ByVal etID() As Long) As PayslipData()
    Dim Ps() As PayslipData = Nothing
    Dim Con As OleDbConnection = Nothing
    Dim Reader As OleDbDataReader = Nothing

    If etID Is Nothing Then Return Nothing

    Try
      Con = Connection()
      If Con IsNot Nothing Then
        Dim cnt As Integer = -1
        For Pt As Integer = 0 To UBound(etID)
          Reader = PayslipRec(Con, etID(Pt))
          If Reader.Read Then
            cnt = cnt + 1

            ReDim Preserve Ps(cnt)
            Ps(cnt) = GetPaySlips(Reader, GlobalProcs.CDecL(GetText(Reader, "employeeID")))
          End If

          ' The reader is closed before the next iteration opens a new one on the same connection.
          If Reader IsNot Nothing Then
            If Not Reader.IsClosed Then Reader.Close()
          End If
        Next
        If Con IsNot Nothing Then Con.Close()
        Return Ps
      Else
        Return Nothing
      End If
    Catch ex As Exception
      If Reader IsNot Nothing Then
        If Not Reader.IsClosed Then Reader.Close()
      End If
      If Con IsNot Nothing Then Con.Close()
      MsgBox(ex.Message)
      Return Nothing
    End Try
  End Function

  ''' <summary>
  ''' Builds a single payslip for payment ppID, passing empID rather than the row's employeeID for
  ''' the to-date adjustment. It returns Nothing when ppID is not positive or the payment has no
  ''' row.
  ''' </summary>
  Public Function GetPaySlips(ByVal prID As Long, ByVal empID As Long, ByVal ppID As Long) As PayslipData
    Dim Ps As PayslipData = Nothing
    Dim Con As OleDbConnection = Nothing
    Dim Reader As OleDbDataReader = Nothing

    Try
      Con = Connection()
      If Con IsNot Nothing Then
        If ppID > 0 Then
          Reader = PayslipRec(Con, ppID)

          If Reader.Read Then
            Ps = GetPaySlips(Reader, empID)
          End If
        End If
        If Reader IsNot Nothing Then
          If Not Reader.IsClosed Then Reader.Close()
        End If
        If Con IsNot Nothing Then Con.Close()
        Return Ps
      Else
        Return Nothing
      End If
    Catch ex As Exception
      If Reader IsNot Nothing Then
        If Not Reader.IsClosed Then Reader.Close()
      End If
      If Con IsNot Nothing Then Con.Close()
      MsgBox(ex.Message)
      Return Nothing
    End Try
  End Function

  ''' <summary>
  ''' Maps one payment row onto a PayslipData. Several figures are fixed at zero, and the to-date
  ''' totals are then reduced by the amounts GetP45AmountInfo reports for employee peID up to the
  ''' payment date.
  ''' </summary>
  Private Function GetPaySlips(ByVal DR As OleDbDataReader, ByVal peID As Long) As PayslipData

    Dim EmpeeTTD As Decimal
    Dim EmpeeDedT As Decimal

    Dim Ps As PayslipData = New PayslipData()

    Ps.Add = BuildAddress(GetText(DR, "PaymentToNonInd"), GetText(DR, "Ttl"), GetText(DR, "Fore1"), GetText(DR, "Fore2"), _
          GetText(DR, "Initials"), GetText(DR, "Sur"), GetText(DR, "Address1"), GetText(DR, "Address2"), GetText(DR, "Address3"), _
          GetText(DR, "Address4"), GetText(DR, "UKPostcode"), GetText(DR, "ForeignCountry"))

    Ps.PRName = GetText(DR, "PayrollName")
    Ps.GPDesc = GetText(DR, "PayFreq")
    ' GPAmt excludes payments that are neither taxed nor subject to NIC; for example GrossPay 1000
    ' with NonTaxOrNICPmt 50 gives 950, while GrossPayForPS keeps the full 1000.
    Ps.GPAmt = (GetDec(DR, "GrossPay") - GetDec(DR, "NonTaxOrNICPmt"))
    Ps.Stat = 0
    Ps.BenefitsTaxedViaPayroll = 0
    Ps.NonTaxOrNICPmt = GetDec(DR, "NonTaxOrNICPmt")
    Ps.TaxDeductedOrRefunded = GetDec(DR, "TaxDeductedOrRefunded")
    Ps.EmpeeContribnsInPd = 0
    Ps.StudentLoanRecovered = 0
    Ps.EmpeeContribnsPaid = 0
    Ps.EmpeeContribnsNotPaid = 0
    Ps.DednsFromNetPay = GetDec(DR, "DednsFromNetPay")
    Ps.ItemsSubjectToClass1NIC = 0
    ' Both column names go to GetDec as one array, so the to-date gross, taxable pay and total tax
    ' come from one of two candidate columns.
    Ps.GrossPayTDForPS = GetDec(DR, StrArr("GrossPay", "FTDGrossPay"))
    Ps.TaxablePayTD = GetDec(DR, StrArr("TaxablePay", "FTDTaxablePay"))
    Ps.TotalTaxTD = GetDec(DR, StrArr("TaxDeductedOrRefunded", "FTDTotalTax"))
    Ps.EmpeeContribnsYTD = 0
    Ps.StudentLoansTD = 0
    Ps.EmpeeContribnsPaidYTD = 0
    Ps.EmpeeContribnsNotPaidYTD = 0

    Ps.TaxablePay = GetDec(DR, "TaxablePay")
    Ps.GrossPayForPS = GetDec(DR, "GrossPay")
    Ps.GrossEarningsForNICsInPd = 0
    Ps.NINO = GetText(DR, "NINO")
    ' A weekly period is assumed; when WeekNo is empty the period number comes from MonthNo and
    ' the suffix switches to " M1".
    Dim strTC As String = " W1"
    Ps.PerNo = GetText(DR, "WeekNo")
    If Ps.PerNo = "" Then
      Ps.PerNo = GetText(DR, "MonthNo")
      strTC = " M1"
    End If
    Ps.PmtDate = GetText(DR, "PmtDate")
    Ps.TaxCode = GetText(DR, "TaxCode")
    ' Non-cumulative codes get the suffix appended, so "1257L" on a weekly payslip becomes "1257L
    ' W1".
    If SToB(GetText(DR, "BasisNonCumulative")) Then Ps.TaxCode = Ps.TaxCode & strTC
    Ps.PayId = GetText(DR, "PayId")
    Ps.Name = BuildName(GetText(DR, "PaymentToNonInd"), GetText(DR, "Ttl"), GetText(DR, "Fore1"), GetText(DR, "Fore2"), _
          GetText(DR, "Initials"), GetText(DR, "Sur"), True)
    Ps.NetPay = CDecS(GetPay(DR))

    ''calculate the correct NTD and NTP on the fly
    EmpeeDedT = 0
    ' Both start at zero so that, if GetP45AmountInfo sets neither, the to-date figures pass
    ' through unchanged.
    EmpeeTTD = 0
    ' CDate throws if PmtDate is not a valid date; the exception reaches the caller's Catch, which
    ' shows it and returns Nothing.
    GetP45AmountInfo(peID, CDate(Ps.PmtDate), EmpeeTTD, EmpeeDedT)
    ' For example GrossPayTDForPS 12000 with EmpeeTTD 3000 becomes 9000, and TaxablePayTD is
    ' reduced by the same 3000.
    Ps.GrossPayTDForPS -= EmpeeTTD
    Ps.TaxablePayTD -= EmpeeTTD
    Ps.TotalTaxTD -= EmpeeDedT
    Return Ps
  End Function

  ''' <summary>
  ''' Puts the name (title, forenames, surname) and each non-empty address line on its own line,
  ''' separated by vbCrLf. A postcode, when present, is used instead of the country. For example
  ''' title "Mr", forename "A", surname "B", A1 "1 High St", empty A2 to A4 and postcode "X1 1X"
  ''' give three lines: "Mr A B", "1 High St", "X1 1X". Parameter S holds the surname on entry and
  ''' is reused to build the result.
  ''' </summary>
  Private Function BuildAddress(ByVal PTNI As String, ByVal T As String, ByVal F1 As String, ByVal F2 As String, _
        ByVal I As String, ByVal S As String, ByVal A1 As String, ByVal A2 As String, ByVal A3 As String, _
        ByVal A4 As String, ByVal pc As String, ByVal C As String) As String
    S = BuildName(PTNI, T, F1, F2, I, S, False)
    S = S + IIf(S <> "" And A1 <> "", vbCrLf, "") + A1
    S = S + IIf(S <> "" And A2 <> "", vbCrLf, "") + A2
    S = S + IIf(S <> "" And A3 <> "", vbCrLf, "") + A3
    S = S + IIf(S <> "" And A4 <> "", vbCrLf, "") + A4
    If pc <> "" Then
      S = S + IIf(S <> "", vbCrLf, "") + pc
    ElseIf C <> "" Then
      S = S + IIf(S <> "", vbCrLf, "") + C
    End If

    BuildAddress = S

  End Function
  ''' <summary>
  ''' When SToB(PTNI) is true only S is returned, with no title or forenames. Otherwise the two
  ''' forenames are joined with a space, falling back to the initials only when both are empty. FS
  ''' True gives "forenames surname" and False puts the title in front. For example title "Mr", no
  ''' forenames, initials "J" and surname "K" give "J K" with FS True and "Mr J K" with FS False;
  ''' empty parts never leave doubled or leading spaces.
  ''' </summary>
  Private Function BuildName(ByVal PTNI As String, ByVal T As String, ByVal F1 As String, ByVal F2 As String, _
        ByVal I As String, ByVal S As String, ByVal FS As Boolean) As String

    Dim CustName As String = ""
    Dim SName As String
    Dim MName As String

    If SToB(PTNI) Then
      BuildName = S
      Exit Function
    End If


    MName = F1 & IIf(F1 <> "" And F2 <> "", " ", "") & F2
    If MName = "" Then
      MName = I
    End If
    SName = S
    If FS Then
      CustName = MName & IIf(MName <> "" And SName <> "", " ", "") & SName
    Else
      CustName = T & IIf(T <> "" And MName <> "", " ", "") & MName
      CustName = CustName & IIf(CustName <> "" And SName <> "", " ", "") & SName
    End If
    BuildName = CustName

  End Function
  ''' <summary>
  ''' Same forename and initials rules as BuildName, but gives "surname, forenames" with no title;
  ''' for example surname "K" with forenames "A" and "B" gives "K, A B". The comma appears only when
  ''' both parts are non-empty.
  ''' </summary>
  Private Function BuildFullName(ByVal PTNI As String, ByVal T As String, ByVal F1 As String, ByVal F2 As String, _
        ByVal I As String, ByVal S As String) As String

    Dim SName As String
    Dim MName As String

    If SToB(PTNI) Then
      BuildFullName = S
      Exit Function
    End If


    MName = F1 & IIf(F1 <> "" And F2 <> "", " ", "") & F2
    If MName = "" Then MName = I
    SName = S

    BuildFullName = SName & IIf(MName <> "" And SName <> "", ", ", "") & MName


  End Function

#End Region


  ''' <summary>
  ''' Sets Printed to 1 on every payment of employees in payroll pr whose Printed is null or 0, so
  ''' payments already marked are not touched and running it again changes nothing.
  ''' </summary>
  Public Sub SetPrinted(ByVal pr As Long)
    Dim Con As OleDbConnection = Nothing

    Try

      Con = Connection()
      If Con IsNot Nothing Then
        Dim cCmd As New OleDbCommand("UPDATE (Payments INNER JOIN employees ON Payments.employeeID = employees.employeeID) INNER JOIN Payrolls ON employees.payrollID = Payrolls.payrollID SET Payments.Printed = 1 WHERE ((([Payrolls].[payrollID])=?) AND (((Payments.Printed) Is Null OR (Payments.Printed)=0)));", Con)
        cCmd.Parameters.AddWithValue("[prID]", pr)
        cCmd.ExecuteNonQuery()
        If Con IsNot Nothing Then Con.Close()
      End If

    Catch ex As Exception
      If Con IsNot Nothing Then Con.Close()
      MsgBox(ex.Message)
    End Try

  End Sub

#Region "Taxcode match"

  ''' <summary>
  ''' Counts employees in payroll prID matching PAyID and NINO, and reports the count in MatchMsg
  ''' and as the result (True for one or more matches). When PAyID is given, its matches are counted
  ''' first; more than one with a NINO supplied narrows the count to rows matching both, which can
  ''' drop it to zero. A zero count with a NINO then falls back to NINO alone. For example PayID
  ''' "12" matching two employees, one of whom also has the NINO, gives "1 Match Found".
  ''' </summary>
  Public Function IsTaxcodeMatched(ByVal prID As Long, ByVal NINO As String, ByVal PAyID As String, ByRef MatchMsg As String) As Boolean
    Dim Matchs As Integer = 0
    Dim Con As OleDbConnection = Nothing
    Dim Reader As OleDbDataReader = Nothing

    MatchMsg = ""

    Try
      ' With both values blank no query runs and the count stays 0, giving "No Match Found" and
      ' False.
      If Trim(PAyID) <> "" Or Trim(NINO) <> "" Then
        Con = Connection()
        If Con IsNot Nothing Then
          If Trim(PAyID) <> "" Then
            Dim sSQL As String = "SELECT Count(EmployeeID) AS NoUpds FROM Employees WHERE PayrollID=? AND PayID=?"
            Dim Cmd As OleDbCommand = New OleDbCommand(sSQL, Con)
            Cmd.Parameters.AddWithValue("prID", prID)
            Cmd.Parameters.AddWithValue("PAyID", Trim(PAyID))

            Reader = Cmd.ExecuteReader
            If Reader.Read Then
              Matchs = CIntS(GetData(Reader, "NoUpds"))
            End If
            Reader.Close()

            If Matchs > 1 And Trim(NINO) <> "" Then
              Matchs = 0
              sSQL = "SELECT Count(EmployeeID) AS NoUpds FROM Employees WHERE PayrollID=? AND PayID=? AND NINO=?"
              Cmd = New OleDbCommand(sSQL, Con)
              Cmd.Parameters.AddWithValue("prID", prID)
              Cmd.Parameters.AddWithValue("PAyID", Trim(PAyID))
              Cmd.Parameters.AddWithValue("NINO", Trim(NINO))

              Reader = Cmd.ExecuteReader
              If Reader.Read Then
                Matchs = CIntS(GetData(Reader, "NoUpds"))
              End If
              Reader.Close()
            End If
          End If
          If NINO <> "" And Matchs = 0 Then
            Dim sSQL As String = "SELECT Count(EmployeeID) AS NoUpds FROM Employees WHERE PayrollID=? AND NINO=?"
            Dim Cmd As OleDbCommand = New OleDbCommand(sSQL, Con)
            Cmd.Parameters.AddWithValue("prID", prID)
            Cmd.Parameters.AddWithValue("NINO", Trim(NINO))

            Reader = Cmd.ExecuteReader
            If Reader.Read Then
              Matchs = CIntS(GetData(Reader, "NoUpds"))
            End If
            Reader.Close()
          End If
          Con.Close()
        End If
      End If

      Select Case Matchs
        Case 0
          MatchMsg = "No Match Found"
          Return False
        Case 1
          MatchMsg = "1 Match Found"
          Return True
        Case Else
          MatchMsg = Matchs & " Matches Found"
          Return True
      End Select
    Catch ex As Exception
      ' After an error the function ends without a Return, so it yields the Boolean default,
      ' False, with MatchMsg holding the error text.
      MatchMsg = "Error: " & ex.Message
      If Reader IsNot Nothing Then
        Reader.Close()
      End If
      If Con IsNot Nothing Then
        Con.Close()
      End If
      MsgBox(ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Applies the same PayID, then PayID plus NINO, then NINO-only cascade as IsTaxcodeMatched, but
  ''' returns the matching EmployeeIDs. It runs on the caller's open connection and does not close
  ''' it. The array is Nothing when nothing matches, when both keys are blank or when an error
  ''' occurs before any row is added.
  ''' </summary>
  Private Function TaxcodeMatchs(ByVal Con As OleDbConnection, ByVal prID As Long, ByVal NINO As String, ByVal PAyID As String) As Long()
    Dim EArr() As Long
    Dim Matchs As Integer = 0
    Dim Reader As OleDbDataReader = Nothing

    Try
      If Trim(PAyID) <> "" Or Trim(NINO) <> "" Then
        If Trim(PAyID) <> "" Then
          Dim sSQL As String = "SELECT EmployeeID FROM Employees WHERE PayrollID=? AND PayID=?"
          Dim Cmd As OleDbCommand = New OleDbCommand(sSQL, Con)
          Cmd.Parameters.AddWithValue("prID", prID)
          Cmd.Parameters.AddWithValue("PAyID", Trim(PAyID))

          Reader = Cmd.ExecuteReader
          While Reader.Read
            ReDim Preserve EArr(Matchs)
            EArr(Matchs) = CDecL(GetData(Reader, "EmployeeID"))
            Matchs = Matchs + 1
          End While
          Reader.Close()

          If Matchs > 1 And Trim(NINO) <> "" Then
            Matchs = 0
            ' The earlier PayID-only matches are discarded so that only rows matching both keys
            ' are returned.
            EArr = Nothing
            sSQL = "SELECT EmployeeID FROM Employees WHERE PayrollID=? AND PayID=? AND NINO=?"
            Cmd = New OleDbCommand(sSQL, Con)
            Cmd.Parameters.AddWithValue("prID", prID)
            Cmd.Parameters.AddWithValue("PAyID", Trim(PAyID))
            Cmd.Parameters.AddWithValue("NINO", Trim(NINO))

            Reader = Cmd.ExecuteReader
            While Reader.Read
              ReDim Preserve EArr(Matchs)
              EArr(Matchs) = CDecL(GetData(Reader, "EmployeeID"))
              Matchs = Matchs + 1
            End While
            Reader.Close()
          End If
        End If
        If Trim(NINO) <> "" And Matchs = 0 Then
          Dim sSQL As String = "SELECT EmployeeID FROM Employees WHERE PayrollID=? AND NINO=?"
          Dim Cmd As OleDbCommand = New OleDbCommand(sSQL, Con)
          Cmd.Parameters.AddWithValue("prID", prID)
          Cmd.Parameters.AddWithValue("NINO", Trim(NINO))

          Reader = Cmd.ExecuteReader
          While Reader.Read
            ReDim Preserve EArr(Matchs)
            EArr(Matchs) = CDecL(GetData(Reader, "EmployeeID"))
            Matchs = Matchs + 1
          End While
          Reader.Close()
        End If
      End If

    Catch ex As Exception
      If Reader IsNot Nothing Then
        Reader.Close()
      End If
      MsgBox(ex.Message)
    End Try

    Return EArr
  End Function

#End Region


End Class
