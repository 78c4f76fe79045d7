' Reads employer pension references and payroll rows through OleDb readers and turns them into
' lookup dictionaries, filled list and combo boxes, and a list of FullDataItem records. Each
' working method gets a reader from a query helper in this partial class (NESTEMPREFList,
' PayrollsList or FullDataExp), walks it row by row, then closes the reader and, when it opened
' it, the connection. Methods with an optional ConnectionObj reuse the caller's connection and
' leave it open; the others take the class's Connection and close it both after the loop and in
' the catch block. The lookup and control methods show errors in a message box and return what
' they gathered, while ListFullData rethrows after cleanup.
Imports VELROLIXDataClasses
Imports System.Data.OleDb
Imports Microsoft.VisualBasic.Compatibility

Partial Public Class DataConnection
    'get values into a dictionary
    Public Function PopulateNestIDList(Optional conObj As ConnectionObj = Nothing) As Dictionary(Of String, String)
        ' Result maps each uppercased employer reference number to its employer ID; an empty
        ' dictionary comes back when there is no connection or no rows.
        Dim D As New Dictionary(Of String, String)
        Dim NESTdr As OleDbDataReader = Nothing
        ' closecon records whether this method owns the connection, so a connection lent by the
        ' caller is never closed here.
        Dim mycnn As OleDbConnection = Nothing, closecon As Boolean = False
        Try
            'get connection
            If conObj Is Nothing Then
                ' With no ConnectionObj the class's Connection is used, and this method must close
                ' it before returning.
                mycnn = Connection
                closecon = True
            Else
                ' A caller's connection stays open afterwards so the caller can run further
                ' queries on it.
                mycnn = conObj.Con
            End If

            If mycnn Is Nothing = False Then

                NESTdr = NESTEMPREFList(mycnn)
                ' The loop runs only on an open reader; the Close inside and the check below both
                ' leave the reader closed whichever way this block ends.
                If NESTdr.IsClosed = False Then
                    Do While NESTdr.Read()
                        'ID
                        Dim ID As Long = CDecL(GetTextTest(NESTdr, "NESTEmployerID"))

                        ' Keys are uppercased, so "ab123" and "AB123" are one entry and only the
                        ' first row for a reference is kept. The Long ID goes into a String-valued
                        ' dictionary, so ID 42 is stored as "42".
                        Dim CORD As String = UCase(GetTextTest(NESTdr, "NESTEmployerReferenceNumber"))
                        If D.ContainsKey(CORD) = False Then D.Add(CORD, ID)
                    Loop
                    NESTdr.Close()
                End If
                If NESTdr Is Nothing = False Then
                    If NESTdr.IsClosed = False Then NESTdr.Close()
                End If
                ' Only a connection this method took from Connection is closed; a borrowed one is
                ' left alone.
                If closecon = True Then If mycnn Is Nothing = False Then mycnn.Close()
            End If
        Catch ex As Exception
            ' On any failure the reader and an owned connection are released before the message is
            ' shown.
            If NESTdr Is Nothing = False Then
                If NESTdr.IsClosed = False Then NESTdr.Close()
            End If
            If closecon = True Then If mycnn Is Nothing = False Then mycnn.Close()
            ' The error is not rethrown, so the caller gets whatever entries were added before the
            ' failure, possibly none.
            MsgBox(ex.Message)
        End Try
        Return D
    End Function
    'populate the pension ref Dictionary
    Public Function PopulateNestList() As Dictionary(Of String, NestEmpRef)
        ' Same walk as PopulateNestIDList, but each uppercased reference maps to a full NestEmpRef
        ' built from the ID, reference, user ID, password and organisation name columns; this
        ' method always uses and closes the class's Connection.
        Dim D As New Dictionary(Of String, NestEmpRef)
        Dim mycnn As OleDbConnection = Nothing
        Dim dr As OleDbDataReader = Nothing
        Try
            'get connection
            mycnn = Connection
            If mycnn Is Nothing = False Then

                dr = NESTEMPREFList(mycnn)
                If dr.IsClosed = False Then
                    Do While dr.Read()
                        'ID
                        Dim ID As Long = CDecL(GetTextTest(dr, "NESTEmployerID"))
                        Dim CORD As String = UCase(GetTextTest(dr, "NESTEmployerReferenceNumber"))
                        Dim UserID As String = GetTextTest(dr, "NESTUserID")
                        Dim UserPass As String = GetTextTest(dr, "NESTPassword")
                        Dim OrgNAme As String = GetTextTest(dr, "OrganizationName")
                        ' Duplicate references keep the first row read; later rows with the same
                        ' uppercased reference are skipped.
                        If D.ContainsKey(CORD) = False Then D.Add(CORD, New NestEmpRef(ID, CORD, UserID, UserPass, OrgNAme))
                    Loop
                    dr.Close()
                End If
                If dr Is Nothing = False Then
                    If dr.IsClosed = False Then dr.Close()
                End If
                ' The connection is always closed here because this method never borrows one.
                If mycnn Is Nothing = False Then mycnn.Close()
            End If
        Catch ex As Exception
            If dr Is Nothing = False Then
                If dr.IsClosed = False Then dr.Close()
            End If
            If mycnn Is Nothing = False Then mycnn.Close()
            ' Errors are reported by message only, so a partly built dictionary is returned.
            MsgBox(ex.Message)
        End Try
        Return D
    End Function
    'get values into a Lookup dictionary
    Public Function PopulatePRList(Optional conObj As ConnectionObj = Nothing) As Dictionary(Of String, String)
        ' Result maps a combined HMRC reference to a payroll ID for looking up payrolls by their
        ' external reference.
        Dim D As New Dictionary(Of String, String)
        Dim prdr As OleDbDataReader = Nothing
        Dim mycnn As OleDbConnection = Nothing, closecon As Boolean = False
        Try
            'get connection
            If conObj Is Nothing Then
                mycnn = Connection
                closecon = True
            Else
                mycnn = conObj.Con
            End If
            If mycnn Is Nothing = False Then
                prdr = PayrollsList(mycnn)
                If prdr.IsClosed = False Then
                    Do While prdr.Read()
                        'PAyroll ID
                        Dim cord As String = GetTextTest(prdr, "HMRCOfficeRef")
                        Dim ONO As String = GetTextTest(prdr, "HMRCOfficeNo")
                        Dim PRID As String = GetTextTest(prdr, "payrollID")
                        ' The key puts the office number first, then a slash, then the office
                        ' reference: office number 123 with reference AB456 gives "123/AB456".
                        ' Callers must build lookup keys in this same order and case, since no
                        ' uppercasing is done here.
                        Dim bcRef As String = ONO & "/" & cord
                        ' When two payrolls share a key, the first one read wins.
                        If D.ContainsKey(bcRef) = False Then D.Add(bcRef, PRID)
                    Loop
                    prdr.Close()
                End If
                If prdr Is Nothing = False Then
                    If prdr.IsClosed = False Then prdr.Close()
                End If
                ' Closes the connection only when it came from Connection rather than the caller.
                If closecon = True Then If mycnn Is Nothing = False Then mycnn.Close()
            End If
        Catch ex As Exception
            If prdr Is Nothing = False Then
                If prdr.IsClosed = False Then prdr.Close()
            End If
            If closecon = True Then If mycnn Is Nothing = False Then mycnn.Close()
            ' The message box replaces any rethrow, so the caller cannot tell a failure from a
            ' short list.
            MsgBox(ex.Message)
        End Try
        Return D
    End Function
    ' populate the payroll from the database
    Public Sub PopulatePRCB(ByRef cb As ComboBox, Optional ByRef AutoSel As Boolean = True)
        ' Fills a ComboBox with one entry per payroll, each carrying its payroll ID as item data.
        Dim prdr As OleDbDataReader = Nothing
        Dim mycnn As OleDbConnection = Nothing
        Try
            'get connection
            mycnn = Connection
            ' The box is cleared before the connection is checked, so a missing connection leaves
            ' it empty rather than showing stale payrolls.
            cb.Items.Clear()
            If mycnn Is Nothing = False Then
                prdr = PayrollsList(mycnn)
                If prdr.IsClosed = False Then
                    ' x starts at zero and rises once per row, so each insert lands at the end and
                    ' indexes follow reader order.
                    Dim x As Integer
                    Do While prdr.Read()
                        'Payroll ID
                        Dim PrID As String = GetTextTest(prdr, "payrollID")
                        ' For payroll ID 7 the alternative text handed to GetTextTest is "Payroll
                        ' 7", used as the display text when the name column gives none.
                        cb.Items.Insert(x, GetTextTest(prdr, "payrollName", "Payroll " & PrID))
                        ' SetItemData ties the numeric payroll ID to index x, so code reading the
                        ' selection should take the ID from item data, not from the shown text.
                        VB6.SetItemData(cb, x, CIntS(GetTextTest(prdr, "payrollID")))
                        x = x + 1
                    Loop
                    prdr.Close()
                End If
                If prdr Is Nothing = False Then
                    If prdr.IsClosed = False Then prdr.Close()
                End If
                If mycnn Is Nothing = False Then mycnn.Close()
            End If
        Catch ex As Exception
            If prdr Is Nothing = False Then
                If prdr.IsClosed = False Then prdr.Close()
            End If
            If mycnn Is Nothing = False Then mycnn.Close()
            MsgBox(ex.Message)
        End Try
        ' With AutoSel set and exactly one payroll listed, it is preselected; this check runs even
        ' after an error, when the count is usually zero.
        If AutoSel = True Then If cb.Items.Count = 1 Then cb.SelectedIndex = 0
    End Sub
    ' allocate a dataset
    Public Sub PopulatePRLst(ByRef Lst As ListBox, Optional ByRef AutoSel As Boolean = True)
        ' ListBox counterpart of PopulatePRCB, listing every payroll with its ID as item data.
        Dim prdr As OleDbDataReader = Nothing
        Dim mycnn As OleDbConnection = Nothing
        Try
            'get connection
            mycnn = Connection
            ' Cleared first so an unavailable connection yields an empty list.
            Lst.Items.Clear()
            If mycnn Is Nothing = False Then
                prdr = PayrollsList(mycnn)
                If prdr.IsClosed = False Then
                    Dim x As Integer
                    Do While prdr.Read()
                        'Payroll ID
                        Dim PrID As String = GetTextTest(prdr, "payrollID")
                        Lst.Items.Insert(x, GetTextTest(prdr, "payrollName", "Payroll " & PrID))
                        ' Index x pairs the shown name with its payroll ID for later lookup
                        ' through item data.
                        VB6.SetItemData(Lst, x, CIntS(GetTextTest(prdr, "payrollID")))
                        x = x + 1
                    Loop
                    prdr.Close()
                End If
                If prdr Is Nothing = False Then
                    If prdr.IsClosed = False Then prdr.Close()
                End If
                If mycnn Is Nothing = False Then mycnn.Close()
            End If
        Catch ex As Exception
            If prdr Is Nothing = False Then
                If prdr.IsClosed = False Then prdr.Close()
            End If
            If mycnn Is Nothing = False Then mycnn.Close()
            MsgBox(ex.Message)
        End Try
        ' A single listed payroll is selected automatically when AutoSel is True.
        If AutoSel = True Then If Lst.Items.Count = 1 Then Lst.SelectedIndex = 0
    End Sub
    'allocate dataset to a listbox with parameters
    Public Sub PopulatePRLst(ByRef Lst As ListBox, Pname As String, PRef As String, ExcCeased As Boolean, Optional ByRef AutoSel As Boolean = True)
        ' Filtered ListBox version: the name, reference and ceased flag are passed to the
        ' PayrollsList overload, which decides which payrolls come back.
        Dim prdr As OleDbDataReader = Nothing
        Dim mycnn As OleDbConnection = Nothing
        Try
            'get connection
            mycnn = Connection
            Lst.Items.Clear()
            If mycnn Is Nothing = False Then
                ' Pname, PRef and ExcCeased are passed through unchanged; this method applies no
                ' filtering of its own.
                prdr = PayrollsList(mycnn, Pname, PRef, ExcCeased)
                If prdr.IsClosed = False Then
                    Dim x As Integer
                    Do While prdr.Read()
                        'Payroll ID
                        Dim PrID As String = GetTextTest(prdr, "payrollID")
                        Lst.Items.Insert(x, GetTextTest(prdr, "payrollName", "Payroll " & PrID))
                        VB6.SetItemData(Lst, x, CIntS(GetTextTest(prdr, "payrollID")))
                        x = x + 1
                    Loop
                    prdr.Close()
                End If
                If prdr Is Nothing = False Then
                    If prdr.IsClosed = False Then prdr.Close()
                End If
                If mycnn Is Nothing = False Then mycnn.Close()
            End If
        Catch ex As Exception
            If prdr Is Nothing = False Then
                If prdr.IsClosed = False Then prdr.Close()
            End If
            If mycnn Is Nothing = False Then mycnn.Close()
            MsgBox(ex.Message)
        End Try
        ' If the filter matches exactly one payroll it is selected, which lets a search jump
        ' straight to a single result.
        If AutoSel = True Then If Lst.Items.Count = 1 Then Lst.SelectedIndex = 0
    End Sub
    'allocate dataset to a combobox with parameters
    Public Sub PopulatePRLst(ByRef Lst As ComboBox, Pname As String, PRef As String, ExcCeased As Boolean, Optional ByRef AutoSel As Boolean = True)
        ' ComboBox twin of the filtered ListBox overload; only the control type differs.
        Dim prdr As OleDbDataReader = Nothing
        Dim mycnn As OleDbConnection = Nothing
        Try
            'get connection
            mycnn = Connection
            Lst.Items.Clear()
            If mycnn Is Nothing = False Then
                ' Same filtered query as the ListBox overload, so both controls show the same
                ' payroll set for the same arguments.
                prdr = PayrollsList(mycnn, Pname, PRef, ExcCeased)
                If prdr.IsClosed = False Then
                    Dim x As Integer
                    Do While prdr.Read()
                        'Payroll ID
                        Dim PrID As String = GetTextTest(prdr, "payrollID")
                        Lst.Items.Insert(x, GetTextTest(prdr, "payrollName", "Payroll " & PrID))
                        VB6.SetItemData(Lst, x, CIntS(GetTextTest(prdr, "payrollID")))
                        x = x + 1
                    Loop
                    prdr.Close()
                End If
                If prdr Is Nothing = False Then
                    If prdr.IsClosed = False Then prdr.Close()
                End If
                If mycnn Is Nothing = False Then mycnn.Close()
            End If
        Catch ex As Exception
            If prdr Is Nothing = False Then
                If prdr.IsClosed = False Then prdr.Close()
            End If
            If mycnn Is Nothing = False Then mycnn.Close()
            MsgBox(ex.Message)
        End Try
        ' Autoselects when the filter leaves exactly one entry.
        If AutoSel = True Then If Lst.Items.Count = 1 Then Lst.SelectedIndex = 0
    End Sub

    ' list smp items for an employee
    Public Sub ListSMPRecForEmployee(ByVal lv As ListView, ByVal prID As Integer, ByVal empID As Integer)
        lv.Items.Clear()
    End Sub
    ' list SAP items for an employee
    Public Sub ListSAPRecForEmployee(ByVal lv As ListView, ByVal prID As Integer, ByVal empID As Integer)
        lv.Items.Clear()
    End Sub
    ' list OSPP items for an employee
    Public Sub ListOSPPRecForEmployee(ByVal lv As ListView, ByVal prID As Integer, ByVal empID As Integer)
        lv.Items.Clear()
    End Sub
    ' list ASPP items for an employee
    Public Sub ListASPPRecForEmployee(ByVal lv As ListView, ByVal prID As Integer, ByVal empID As Integer)
        lv.Items.Clear()
    End Sub
    ' list SSP items for an employee
    Public Sub ListSSPRecForEmployee(ByVal lv As ListView, ByVal prID As Integer, ByVal empID As Integer)
        lv.Items.Clear()
    End Sub
    'populate Smp schedule
    Public Sub PopulateSMPSchedule(ByVal lv As ListView, ByVal prID As Integer, ByVal empID As Integer, ByVal SIDS() As Integer)
        lv.Items.Clear()
    End Sub
    'Populate OSPP Schedule
    Public Sub PopulateOSPPSchedule(ByVal lv As ListView, ByVal prID As Integer, ByVal empID As Integer, ByVal SIDS() As Integer, ByVal PaymentDate As String)
        lv.Items.Clear()
    End Sub
    'Populate ASPP Schedule
    Public Sub PopulateASPPSchedule(ByVal lv As ListView, ByVal prID As Integer, ByVal empID As Integer, ByVal SIDS() As Integer, ByVal PaymentDate As String)
        lv.Items.Clear()
    End Sub
    'Populate SAP Schedule
    Public Sub PopulateSAPSchedule(ByVal lv As ListView, ByVal prID As Integer, ByVal empID As Integer, ByVal SIDS() As Integer, ByVal PaymentDate As String)
        lv.Items.Clear()
    End Sub
    'Populate SSP Schedule
    Public Sub PopulateSSPSchedule(ByVal lv As ListView, ByVal prID As Integer, ByVal empID As Integer, ByVal SIDS() As Integer, ByVal PaymentDate As String)
        lv.Items.Clear()
    End Sub
    'list the full data
    Public Function ListFullData(ByVal prId As Long) As List(Of FullDataItem)
        Dim mycnn As OleDbConnection = Nothing
        Dim fdr As OleDbDataReader = Nothing
        ' One FullDataItem is added per reader row, in reader order, with money values stored as
        ' "0.00" formatted strings.
        Dim arrData As New List(Of FullDataItem)
        Try
            mycnn = Connection
            If mycnn Is Nothing = False Then
                fdr = FullDataExp(mycnn, prId)
                If fdr.IsClosed = False Then
                    'run through all the records next
                    Do While fdr.Read()
                        'get a generic line
                        Dim strRPT As String = UCase(Trim(GetData(fdr, "RegPaytTyp")))

                        'the first step is to get the taxyear details
                        'only get the data for this EOY
                        'use the CurrTaxYrEndDate and the PFTD data as needed
                        'check the tax year end date
                        Dim sDate As Date
                        ' sDate becomes the start of the tax year that ends on CurrTaxYrEndDate;
                        ' the later date tests all compare against it.
                        Dim yrEnd As Date
                        Dim strTempString As String = "CurrTaxYrEndDate"
                        ' The column is read as "yyyy-MM-dd" text, then parsed back to a Date for
                        ' GetTaxYrStartDate.
                        If Date.TryParse(GetDateString(fdr, strTempString, "yyyy-MM-dd"), yrEnd) = True Then
                            sDate = GetTaxYrStartDate(yrEnd)
                        Else ' outside the range so fail safe to the all details corresponding to this year
                            ' When the year end cannot be parsed, the tax year containing the
                            ' current date is used instead.
                            sDate = GetTaxYrStartDate(Now)
                        End If
                        'create a new record
                        Dim fDI As New FullDataItem
                        'external ref
                        fDI.ExtRef = GetData(fdr, "HMRCOfficeNo") & "/" & GetData(fdr, "HMRCOfficeRef")
                        ' Concatenating with "" turns a database null into an empty string instead
                        ' of failing.
                        fDI.PayId = "" & fdr.Item("PayId")
                        fDI.TaxCode = "" & fdr.Item("TaxCode")
                        ' W1M1 is "1" when the row is on a non-cumulative basis, otherwise "0".
                        fDI.W1M1 = IIf(SToB("" & fdr.Item("BasisNonCumulative")), "1", "0") 'w1m1
                        'now get the adjusted value for gross
                        strTempString = "PFTDGross" 'default to returning a decimal
                        ' GetDec reads the previous figures to date; they are kept only if they
                        ' belong to the tax year starting at sDate.
                        Dim PFTDGross As Decimal = GetDec(fdr, strTempString)
                        strTempString = "PFTDTax" 'default to returning a decimal
                        Dim PFTDTax As Decimal = GetDec(fdr, strTempString)
                        strTempString = "PFTDTaxYearEndDate"
                        Dim PFtdyrend As Date
                        ' A PFTD year end before sDate means an earlier tax year, so both figures
                        ' are zeroed; an unreadable date zeroes them too.
                        If Date.TryParse(GetDateString(fdr, strTempString, "yyyy-MM-dd"), PFtdyrend) = True Then
                            If PFtdyrend < sDate Then
                                PFTDGross = Decimal.Zero
                                PFTDTax = Decimal.Zero
                            End If
                        Else
                            PFTDGross = Decimal.Zero
                            PFTDTax = Decimal.Zero
                        End If
                        strTempString = "Gross" 'default to returning a decimal
                        ' Current and previous figures are added: Gross 1000 with PFTDGross 500
                        ' and Tax 200 with PFTDTax 100 gives GrossPay "1500.00", Tax "300.00" and
                        ' NetPay "1200.00". Taxable pay here is increased by PFTDGross.
                        Dim ThisGross As Decimal = GetDec(fdr, strTempString) + PFTDGross
                        strTempString = "Taxable" 'default to returning a decimal
                        Dim ThisTaxable As Decimal = GetDec(fdr, strTempString) + PFTDGross
                        strTempString = "Tax" 'default to returning a decimal
                        Dim ThisTax As Decimal = GetDec(fdr, strTempString) + PFTDTax
                        'set these values
                        fDI.GrossPay = Format(ThisGross, "0.00")
                        fDI.TaxablePay = Format(ThisTaxable, "0.00")
                        fDI.Tax = Format(ThisTax, "0.00")
                        ' TaxPaid always equals Tax, and OutstandingTax is always "0.00".
                        fDI.TaxPaid = Format(ThisTax, "0.00")
                        fDI.OutstandingTax = "0.00"
                        ' Net pay is the combined gross minus the combined tax, both including the
                        ' PFTD amounts.
                        fDI.NetPay = Format(ThisGross - ThisTax, "0.00")
                        strTempString = "P45LeavingDate"
                        Dim P45LeaveDate As Date
                        ' P45 pay and tax count only when the leaving date falls on or after
                        ' sDate; an earlier or unparsable date gives "0.00" for both.
                        If Date.TryParse(GetDateString(fdr, strTempString, "yyyy-MM-dd"), P45LeaveDate) = True Then
                            If P45LeaveDate >= sDate Then
                                fDI.PrevPay = Format(GetDec(fdr, "P45TotalPay"), "0.00")
                                fDI.PrevTax = Format(GetDec(fdr, "P45TotalTax"), "0.00")
                            Else
                                fDI.PrevPay = "0.00"
                                fDI.PrevTax = "0.00"
                            End If
                        Else
                            fDI.PrevPay = "0.00"
                            fDI.PrevTax = "0.00"
                        End If
                        'done up to prevtax
                        fDI.PensionType = ""
                        fDI.PenRef = ""
                        ' BenRef is "1" only for the trimmed, uppercased payment type DEATHBEN.
                        fDI.BenRef = IIf(strRPT = "DEATHBEN", "1", "0")
                        fDI.RelPenRef = ""

                        fDI.BenDiedUnder75 = ""

                        ' The stored frequency code, uppercased, is mapped to its text form; a
                        ' code outside this list leaves PaytFreq unchanged from the new item.
                        Select Case UCase(("" & fdr.Item("PayFreq")))
                            Case "W1"
                                fDI.PaytFreq = "Weekly"
                            Case "W2"
                                fDI.PaytFreq = "Fortnightly"
                            Case "W4"
                                fDI.PaytFreq = "FourWeekly"
                            Case "M1"
                                fDI.PaytFreq = "CalendarMonthly"
                            Case "M3"
                                fDI.PaytFreq = "Quarterly"
                            Case "M6"
                                fDI.PaytFreq = "BiAnnually"
                            Case "MA"
                                fDI.PaytFreq = "Annually"
                            Case "IO"
                                fDI.PaytFreq = "OneOff"
                            Case "IR"
                                fDI.PaytFreq = "Irregular"
                        End Select

                        fDI.PaytMethod = ""
                        fDI.PayeeType = ""
                        fDI.CustRef = ""
                        ' For a payment to a non-individual the Sur column becomes the
                        ' organisation name, and personal fields such as name, gender, birth date
                        ' and NINO stay unset.
                        If SToB("" & fdr.Item("PaymentToNonInd")) Then
                            fDI.OrgName = "" & fdr.Item("Sur")
                        Else
                            fDI.Surname = "" & fdr.Item("Sur")
                            fDI.Forename = "" & fdr.Item("Fore1")
                            fDI.Title = "" & fdr.Item("Ttl")
                            fDI.MiddleName = "" & fdr.Item("Fore2")
                            fDI.Gender = "" & fdr.Item("Gender")
                            fDI.DOB = "" & fdr.Item("BirthDate")
                            fDI.DOD = ""
                            ' FormatNI receives the raw NINO text, with null already turned into
                            ' an empty string.
                            fDI.NINO = FormatNI("" & fdr.Item("NINO"))
                        End If
                        fDI.TaxableMinor = ""
                        fDI.Address1 = "" & fdr.Item("Address1")
                        fDI.Address2 = "" & fdr.Item("Address2")
                        fDI.Address3 = "" & fdr.Item("Address3")
                        fDI.Address4 = "" & fdr.Item("Address4")
                        ' A non-empty UK postcode fills Postcode; otherwise ForeignCountry fills
                        ' Country, so only one of the two is set.
                        If "" & fdr.Item("UKPostcode") <> "" Then fDI.Postcode = "" & fdr.Item("UKPostcode") Else fDI.Country = "" & fdr.Item("ForeignCountry")

                        fDI.PayeeAccName = ""
                        fDI.PayeeAccNumber = ""
                        fDI.PayeeAccSortCode = ""
                        fDI.PayeeAccRollNo = ""
                        fDI.PayeeAccBIC = ""
                        fDI.PayeeAccIBAN = ""
                        fDI.PayeeAccCountry = ""
                        fDI.PayeeAccInterInd = ""
                        'add the employers account if required
                        fDI.PayerAccName = ""
                        fDI.PayerAccNumber = ""
                        fDI.PayerAccSortCode = ""
                        fDI.PayerAccRollNo = ""
                        fDI.PayerAccBIC = ""
                        fDI.PayerAccIBAN = ""
                        fDI.PayerAccCountry = ""
                        fDI.PayerAccInterInd = ""
                        fDI.PayerAccFileRef = ""
                        fDI.CharityInd = ""
                        'startdate should be the first pay this  year
                        strTempString = "StartDate"
                        ' Start and leave dates are read as "yyyy-MM-dd" strings, parsed back into
                        ' d, and written as "dd/MM/yyyy".
                        Dim strStartDate As String = GetDateStringS(fdr, strTempString, "yyyy-MM-dd")

                        strTempString = "leaveDate"
                        Dim strEndDate As String = GetDateString(fdr, strTempString, "yyyy-MM-dd")
                        Dim d As Date

                        ' A start date before sDate is moved up to sDate, and a missing start date
                        ' becomes sDate, so StartDate never falls before the tax year.
                        If Date.TryParse(strStartDate, d) = True Then
                            If d < sDate Then d = sDate
                            fDI.StartDate = Format(d, "dd/MM/yyyy")
                        Else
                            fDI.StartDate = Format(sDate, "dd/MM/yyyy")
                        End If
                        ' EndDate is set only when a leave date parses, and it is raised to sDate
                        ' if earlier; otherwise it stays unset.
                        If Date.TryParse(strEndDate, d) = True Then
                            If d < sDate Then d = sDate
                            fDI.EndDate = Format(d, "dd/MM/yyyy")
                        End If
                        fDI.OccPenInd = ""
                        'nominalannual amount
                        fDI.NomAnnAmount = Format(GetDec(fdr, "OccPensionAmount"), "0.00")
                        ' SIHind is "1" when the payment type is ILL, otherwise "0".
                        If strRPT = "ILL" Then fDI.SIHind = "1" Else fDI.SIHind = "0"
                        arrData.Add(fDI)
                    Loop
                    fdr.Close()
                End If
                If fdr Is Nothing = False Then
                    If fdr.IsClosed = False Then fdr.Close()
                End If
                ' The class's Connection is closed after reading, since this method always opens
                ' its own.
                If mycnn Is Nothing = False Then mycnn.Close()
            End If
        Catch ex As Exception
            ' On failure the reader and connection are released first, so the rethrow below does
            ' not leave them open.
            If fdr Is Nothing = False Then
                If fdr.IsClosed = False Then fdr.Close()
            End If
            If mycnn Is Nothing = False Then mycnn.Close()
            ' Unlike the other methods here, errors propagate to the caller, so no partial list is
            ' returned.
            Throw ex

        End Try
        ' On success the list holds one entry per row read; with no connection or a closed reader
        ' it is empty.
        Return arrData
    End Function
End Class
