' Loads payroll and employee data from an OleDb database into WinForms list controls and a Payroll
' object, and writes a Payroll back. Each public method gets a connection from Connection, or uses
' the caller's ConnectionObj where offered. It gets a data reader from a query helper such as
' PaymentHistory, EmployeesList or PayrollRec and turns the rows into list items or fields. It
' then closes the reader and, when it opened it, the connection. Errors are caught, resources are
' closed and the message is shown with MsgBox rather than rethrown. GetPayroll and SavePayroll
' form a round trip: the same Encrypt/Decrypt key is applied to most Enc* columns, and both finish
' by calling SetOrigs on the record.
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports VELROLIXDataClasses

Partial Public Class DataConnection

    ''' <summary>
    ''' Fills lv with one row per payment for empID. Tag and Name both hold paymentID, so an item
    ''' can be found by key through the Items collection, which matches on Name.
    ''' </summary>
    Public Sub ListPayHistory(lv As ListView, empID As Long)

        Dim Con As OleDbConnection = Nothing
        Dim DR As OleDbDataReader = Nothing

        Try
            Con = Connection
            ' The list is cleared before the connection check, so a missing connection still
            ' leaves lv empty rather than showing stale rows.
            lv.Items.Clear()
            If (Not (Con Is Nothing)) Then

                DR = PaymentHistory(Con, empID)
                If (Not (DR.IsClosed)) Then
                    ' Items are gathered first and added in a single AddRange after the loop. A
                    ' failure during Read therefore leaves lv completely empty rather than partly
                    ' filled.
                    Dim ABrList As List(Of ListViewItem) = New List(Of ListViewItem)
                    Dim LI As ListViewItem

                    Do While DR.Read
                        LI = New ListViewItem()
                        ' Concatenating with "" turns a DBNull column into an empty string instead
                        ' of throwing on the conversion.
                        LI.Tag = "" & DR("paymentID")
                        LI.Name = "" & DR("paymentID")
                        ' The payment date is shown day first, so a value of 5 April 2024 appears
                        ' as 05/04/2024.
                        LI.Text = GetDateString(DR, "PmtDate", "dd/MM/yyyy")
                        LI.SubItems.Add("" & DR("PayFreq"))
                        LI.SubItems.Add(FormatC("" & DR("TaxablePay")))
                        LI.SubItems.Add(FormatC("" & DR("NonTaxOrNICPmt")))
                        LI.SubItems.Add(FormatC("" & DR("TaxDeductedOrRefunded")))
                        ' The last column is not read from a single field; GetPHPay derives it
                        ' from the current row before formatting.
                        LI.SubItems.Add(FormatC(GetPHPay(DR)))

                        ABrList.Add(LI)
                    Loop
                    lv.Items.AddRange(ABrList.ToArray)
                    DR.Close()
                End If
                ' This second check covers the path where DR was already closed when it came back,
                ' so the close inside the block above was skipped.
                If (Not (DR Is Nothing)) Then
                    If (Not (DR.IsClosed)) Then
                        DR.Close()
                    End If
                End If
                If (Not (Con Is Nothing)) Then Con.Close()
            End If
        Catch ex As Exception
            If (Not (DR Is Nothing)) Then
                If (Not (DR.IsClosed)) Then
                    DR.Close()
                End If
            End If
            If (Not (Con Is Nothing)) Then Con.Close()
            ' The exception is reported and swallowed, so callers cannot tell a failed load from
            ' an employee with no payments.
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Lists employees of payroll prID in a ListView. All rows from EmployeesList are read and
    ''' filtered here in code on the built name text, the PayId work number and leaver status. Tag
    ''' and Name carry employeeID for lookup.
    ''' </summary>
    Public Sub PopulatePREmpList(LV As ListView, prID As Long, STxt As String, WrkNo As String, IncLeavers As Boolean)
        Dim Con As OleDbConnection = Nothing
        Dim DR As OleDbDataReader = Nothing

        Try
            Con = Connection
            LV.Items.Clear()
            If (Not (Con Is Nothing)) Then
                DR = EmployeesList(Con, prID)
                If (Not (DR.IsClosed)) Then

                    Dim emp As String = ""
                    Dim wno As String = ""
                    Dim empID As String = ""

                    Dim ABrList As List(Of ListViewItem) = New List(Of ListViewItem)
                    Dim LI As ListViewItem
                    Do While DR.Read

                        empID = GetTextTest(DR, "employeeID")
                        emp = BuildEmpRec(DR)
                        wno = GetText(DR, "PayId")

                        ' AndAlso short-circuits, so IsValidLeaver is only consulted for rows
                        ' whose name and work number both pass their filters.
                        If (IsValidEmp(emp, STxt) AndAlso IsValidEmp(wno, WrkNo) AndAlso IsValidLeaver(DR, IncLeavers)) Then

                            LI = New ListViewItem()
                            LI.Tag = empID
                            LI.Name = empID
                            LI.Text = emp
                            LI.SubItems.Add(wno)

                            ABrList.Add(LI)
                        End If
                    Loop
                    ' As in ListPayHistory, nothing reaches LV until every row has been read and
                    ' filtered.
                    LV.Items.AddRange(ABrList.ToArray)
                    DR.Close()
                End If

                If (Not (DR Is Nothing)) Then
                    If (Not (DR.IsClosed)) Then
                        DR.Close()
                    End If
                End If
                If (Not (Con Is Nothing)) Then Con.Close()
            End If
        Catch ex As Exception
            If (Not (DR Is Nothing)) Then
                If (Not (DR.IsClosed)) Then
                    DR.Close()
                End If
            End If
            If (Not (Con Is Nothing)) Then Con.Close()
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' ListBox variant with no work-number filter. A plain ListBox has no tag per item, so the
    ''' employee ID is attached to each entry through SetItemData at the index Items.Add returns.
    ''' </summary>
    Public Sub PopulatePREmpList(lst As ListBox, prID As Long, STxt As String, IncLeavers As Boolean)
        Dim Con As OleDbConnection = Nothing
        Dim DR As OleDbDataReader = Nothing

        Try
            Con = Connection
            lst.Items.Clear()
            If (Not (Con Is Nothing)) Then
                DR = EmployeesList(Con, prID)
                If (Not (DR.IsClosed)) Then

                    Dim emp As String = ""
                    Dim wno As String = ""
                    Dim empID As String = ""

                    ' Unlike the ListView version, entries go straight into lst. An error midway
                    ' leaves the entries already added in place.
                    Do While DR.Read

                        empID = GetTextTest(DR, "employeeID")
                        emp = BuildEmpRec(DR)

                        If (IsValidEmp(emp, STxt) AndAlso IsValidLeaver(DR, IncLeavers)) Then

                            Dim I As Integer = lst.Items.Add(emp)
                            ' CInt throws on an empty or non-numeric employeeID. The catch below
                            ' then ends the loop, shows the message and keeps the partial list.
                            SetItemData(lst, I, CInt(empID))
                        End If
                    Loop
                    DR.Close()
                End If

                If (Not (DR Is Nothing)) Then
                    If (Not (DR.IsClosed)) Then
                        DR.Close()
                    End If
                End If
                If (Not (Con Is Nothing)) Then Con.Close()
            End If
        Catch ex As Exception
            If (Not (DR Is Nothing)) Then
                If (Not (DR.IsClosed)) Then
                    DR.Close()
                End If
            End If
            If (Not (Con Is Nothing)) Then Con.Close()
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' CheckedListBox variant with no text filters. Passing False to IsValidLeaver applies the
    ''' leaver check with IncLeavers off on every row. Each entry is an LstItem pairing the display
    ''' text with the numeric employee ID.
    ''' </summary>
    Public Sub PopulatePREmpList(lst As CheckedListBox, prID As Long)
        Dim Con As OleDbConnection = Nothing
        Dim DR As OleDbDataReader = Nothing

        Try
            Con = Connection
            lst.Items.Clear()
            If (Not (Con Is Nothing)) Then
                DR = EmployeesList(Con, prID)
                If (Not (DR.IsClosed)) Then

                    Dim emp As String = ""
                    Dim empID As String = ""

                    Do While DR.Read

                        empID = GetTextTest(DR, "employeeID")
                        emp = BuildEmpRec(DR)

                        ' With no search text, the leaver check is the only filter on the rows
                        ' EmployeesList returns.
                        If (IsValidLeaver(DR, False)) Then

                            lst.Items.Add(New LstItem(emp, CInt(empID)))
                        End If
                    Loop
                    DR.Close()
                End If

                If (Not (DR Is Nothing)) Then
                    If (Not (DR.IsClosed)) Then
                        DR.Close()
                    End If
                End If
                If (Not (Con Is Nothing)) Then Con.Close()
            End If
        Catch ex As Exception
            If (Not (DR Is Nothing)) Then
                If (Not (DR.IsClosed)) Then
                    DR.Close()
                End If
            End If
            If (Not (Con Is Nothing)) Then Con.Close()
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' CheckedListBox variant with the same three in-code filters as the ListView overload. Entries
    ''' are stored as LstItem so the checked items carry their employee IDs.
    ''' </summary>
    Public Sub PopulatePREmpList(lst As CheckedListBox, prID As Long, STxt As String, WrkNo As String, IncLeavers As Boolean)
        Dim Con As OleDbConnection = Nothing
        Dim DR As OleDbDataReader = Nothing

        Try
            Con = Connection
            lst.Items.Clear()
            If (Not (Con Is Nothing)) Then
                DR = EmployeesList(Con, prID)
                If (Not (DR.IsClosed)) Then

                    Dim emp As String = ""
                    Dim wno As String = ""
                    Dim empID As String = ""

                    Do While DR.Read

                        empID = GetTextTest(DR, "employeeID")
                        emp = BuildEmpRec(DR)
                        wno = GetText(DR, "PayId")

                        If (IsValidEmp(emp, STxt) AndAlso IsValidEmp(wno, WrkNo) AndAlso IsValidLeaver(DR, IncLeavers)) Then

                            lst.Items.Add(New LstItem(emp, CInt(empID)))
                        End If
                    Loop
                    DR.Close()
                End If

                If (Not (DR Is Nothing)) Then
                    If (Not (DR.IsClosed)) Then
                        DR.Close()
                    End If
                End If
                If (Not (Con Is Nothing)) Then Con.Close()
            End If
        Catch ex As Exception
            If (Not (DR Is Nothing)) Then
                If (Not (DR.IsClosed)) Then
                    DR.Close()
                End If
            End If
            If (Not (Con Is Nothing)) Then Con.Close()
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Here the work number, NINO and leaver flag go into the EmployeesList query itself, so the
    ''' database narrows the rows. The surname and leaver checks are still applied in code on what
    ''' comes back.
    ''' </summary>
    Public Sub PopulatePREmpList(lst As ListBox, prID As Long, Surname As String, NINO As String, WkNo As String, IncLeavers As Boolean)
        Dim Con As OleDbConnection = Nothing
        Dim DR As OleDbDataReader = Nothing

        Try
            Con = Connection
            lst.Items.Clear()
            If (Not (Con Is Nothing)) Then
                DR = EmployeesList(Con, prID, WkNo, NINO, IncLeavers)
                If (Not (DR.IsClosed)) Then

                    Dim emp As String = ""
                    Dim empID As String = ""

                    Do While DR.Read

                        empID = GetTextTest(DR, "employeeID")
                        emp = BuildEmpRec(DR)

                        ' IncLeavers is used twice, once in the query and once here, so both must
                        ' allow leavers for a leaver to appear.
                        If (IsValidEmp(emp, Surname) AndAlso IsValidLeaver(DR, IncLeavers)) Then

                            Dim I As Integer = lst.Items.Add(emp)
                            SetItemData(lst, I, CInt(empID))
                        End If
                    Loop
                    DR.Close()
                End If

                If (Not (DR Is Nothing)) Then
                    If (Not (DR.IsClosed)) Then
                        DR.Close()
                    End If
                End If
                If (Not (Con Is Nothing)) Then Con.Close()
            End If
        Catch ex As Exception
            If (Not (DR Is Nothing)) Then
                If (Not (DR.IsClosed)) Then
                    DR.Close()
                End If
            End If
            If (Not (Con Is Nothing)) Then Con.Close()
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Joins HMRCOfficeNo and HMRCOfficeRef with "/" through AddStrings for payroll pID. It uses
    ''' the caller's open connection and leaves it open. It returns "" when pID is not positive,
    ''' when no row exists or when anything throws, and shows no message.
    ''' </summary>
    Private Function GetDocumentRef(Con As OleDbConnection, pID As Long) As String

        Dim DR As OleDbDataReader = Nothing
        Dim DocRef As String = ""

        Try
            If (pID > 0) Then
                DR = PayrollRec(Con, pID)
                If (DR.Read) Then
                    ' Only the first row is read; a payroll ID is expected to match at most one
                    ' record.
                    DocRef = AddStrings(GetTextTest(DR, "HMRCOfficeNo"), GetTextTest(DR, "HMRCOfficeRef"), "/")
                End If
                If (Not (DR Is Nothing)) Then
                    If (Not (DR.IsClosed)) Then
                        DR.Close()
                    End If
                End If
            End If
        Catch ex As Exception
            If (Not (DR Is Nothing)) Then
                If (Not (DR.IsClosed)) Then
                    DR.Close()
                End If
            End If
        End Try

        Return DocRef

    End Function

    ''' <summary>
    ''' Returns the count from NoPayrolls. On any error the message is shown and 0 is returned, the
    ''' same as a database with no payrolls.
    ''' </summary>
    Public Function GetNumberOfPayrolls() As Long

        Dim Res As Long = 0
        Dim Con As OleDbConnection = Nothing

        Try
            Con = Connection
            Res = NoPayrolls(Con)
            ' The connection is closed here on success and in the catch on failure, so both paths
            ' release it.
            Con.Close()
        Catch ex As Exception
            If (Not (Con Is Nothing)) Then Con.Close()
            MsgBox(ex.Message)
        End Try

        Return Res

    End Function
    ''' <summary>
    ''' Returns the positive payroll IDs listed by FPSPayrollsList and passes back the NoFPSEmployee
    ''' count through EmpCnt.
    ''' </summary>
    Public Function GetPayrollsThatReqSubs(ByRef EmpCnt As Long) As Long()

        EmpCnt = 0
        Dim RES() As Long = Nothing
        Dim i As Long = 0
        Dim Con As OleDbConnection = Nothing
        Dim DR As OleDbDataReader = Nothing

        Try
            Con = Connection
            If (Not (Con Is Nothing)) Then
                ' EmpCnt is set before the list is read, so after a later failure the caller
                ' still sees this count along with any IDs already collected.
                EmpCnt = NoFPSEmployee(Con)
                DR = FPSPayrollsList(Con)

                ' Rows whose payrollID is zero or negative are skipped, so a null or unset ID
                ' never appears in the result.
                Do While DR.Read
                    Dim T As Long = GetInt(DR, "payrollID")
                    If (T > 0) Then
                        ' The array grows by one slot per kept ID. For rows 3, 0 and 7, RES ends
                        ' as {3, 7} with i at 2. With no positive IDs, RES stays Nothing rather
                        ' than becoming an empty array, so callers must test for Nothing.
                        ReDim Preserve RES(i)
                        RES(i) = T
                        i = i + 1
                    End If

                Loop
                If (Not (DR Is Nothing)) Then
                    If (Not (DR.IsClosed)) Then
                        DR.Close()
                    End If
                End If

                If (Not (Con Is Nothing)) Then Con.Close()
            End If

        Catch ex As Exception
            If (Not (DR Is Nothing)) Then
                If (Not (DR.IsClosed)) Then
                    DR.Close()
                End If
            End If
            If (Not (Con Is Nothing)) Then Con.Close()
            MsgBox(ex.Message)
        End Try

        ' After an exception, RES holds whatever IDs were collected before the failure.
        Return RES

    End Function

    ''' <summary>
    ''' Loads one Payrolls row into a new Payroll. DidOpenConnection records whether this call owns
    ''' the connection, so a ConnectionObj passed in by the caller is never closed here. A found row
    ''' comes back populated with SetOrigs called. A missing row or a pID that is not positive gets
    ''' InitNew(TestMode). A missing connection gets InitNew(False), and an exception returns
    ''' Nothing.
    ''' </summary>
    Public Function GetPayroll(pID As Long, Optional conObj As ConnectionObj = Nothing) As Payroll

        Dim Res As New Payroll
        Dim Found As Boolean = False
        Dim Con As OleDbConnection = Nothing
        Dim Enc As Encryptor = New Encryptor
        Dim DR As OleDbDataReader = Nothing
        Dim DidOpenConnection As Boolean = False

        Try
            If (conObj Is Nothing) Then
                Con = Connection
                DidOpenConnection = True
            Else
                Con = conObj.Con
            End If
            If (Not (Con Is Nothing)) Then
                If (pID > 0) Then
                    DR = PayrollRec(Con, pID)
                    If (DR.Read) Then
                        Res.ID = pID
                        Res.payrollName = GetTextTest(DR, "payrollName")
                        Res.HMRCOfficeName = GetTextTest(DR, "HMRCOfficeName")
                        Res.HMRCOfficeNo = GetTextTest(DR, "HMRCOfficeNo")
                        Res.HMRCOfficeRef = GetTextTest(DR, "HMRCOfficeRef")
                        ' Most Enc* columns pass through Decrypt with the key that SavePayroll's
                        ' Encrypt uses, so each loaded value is the plain text that was last
                        ' saved.
                        Res.TaxRef = Decrypt(Enc, GetTextTest(DR, "EncTaxRef"))
                        Res.SelfAssUnTaxRef = Decrypt(Enc, GetTextTest(DR, "EncSelfAssUnTaxRef"))
                        Res.CorpTaxRef = Decrypt(Enc, GetTextTest(DR, "EncCorpTaxRef"))
                        Res.senderType = GetTextTest(DR, "senderType")
                        ' SenderPassword and SenderID are copied without Decrypt, matching
                        ' SavePayroll, which writes them without Encrypt.
                        Res.SenderPassword = GetTextTest(DR, "EncSenderPassword")
                        Res.SenderID = GetTextTest(DR, "EncSenderID")
                        Res.ContactTtl = Decrypt(Enc, GetTextTest(DR, "EncContactTtl"))
                        Res.ContactFore1 = Decrypt(Enc, GetTextTest(DR, "EncContactFore1"))
                        Res.ContactFore2 = Decrypt(Enc, GetTextTest(DR, "EncContactFore2"))
                        Res.ContactSur = Decrypt(Enc, GetTextTest(DR, "EncContactSur"))
                        Res.contactTelNo = Decrypt(Enc, GetTextTest(DR, "EnccontactTelNo"))
                        Res.empName = Decrypt(Enc, GetTextTest(DR, "EncempName"))
                        Res.empAddress1 = Decrypt(Enc, GetTextTest(DR, "EncempAddress1"))
                        Res.empAddress2 = Decrypt(Enc, GetTextTest(DR, "EncempAddress2"))
                        Res.empAddress3 = Decrypt(Enc, GetTextTest(DR, "EncempAddress3"))
                        Res.empAddress4 = Decrypt(Enc, GetTextTest(DR, "EncempAddress4"))
                        Res.empPostcode = Decrypt(Enc, GetTextTest(DR, "EncempPostcode"))
                        Res.defDate = GetDateString(DR, "defDate", "")
                        ' Only the exact text DoNotSubmit counts as true. Any other value,
                        ' including blank, reads as False, and SavePayroll writes either that text
                        ' or "".
                        Res.DoNotSubmit = (GetTextTest(DR, "DoNotSubmit") = "DoNotSubmit")
                        Res.CurrTaxYrEndDate = GetDateString(DR, "CurrTaxYrEndDate", "")

                        ' The stored Ceased value is read through SToB and exposed as the strings
                        ' "yes" or "no" instead of a Boolean.
                        If (SToB(GetTextTest(DR, "Ceased"))) Then
                            Res.Ceased = "yes"
                        Else
                            Res.Ceased = "no"
                        End If
                        Res.DateCeased = GetDateString(DR, "DateCeased", "")
                        Res.EAApplicable = GetTextTest(DR, "EAApplicable")
                        Res.EAClaimed = GetTextTest(DR, "EAClaimed")

                        ' A blank value stays blank, so "not set" remains distinct from "N". Any
                        ' other value is normalised through SToB to "Y" or "N".
                        If ((Res.EAApplicable <> "")) Then
                            If (SToB(Res.EAApplicable)) Then
                                Res.EAApplicable = "Y"
                            Else
                                Res.EAApplicable = "N"
                            End If
                        End If
                        If ((Res.EAClaimed <> "")) Then
                            If (SToB(Res.EAClaimed)) Then
                                Res.EAClaimed = "Y"
                            Else
                                Res.EAClaimed = "N"
                            End If
                        End If

                        ' SetOrigs runs only after every field is assigned, so the values just
                        ' loaded count as the record's starting state.
                        Res.SetOrigs()
                        Found = True
                    End If
                End If
                If (Not (DR Is Nothing)) Then
                    If (Not (DR.IsClosed)) Then
                        DR.Close()
                    End If
                End If
                If (DidOpenConnection AndAlso Not (Con Is Nothing)) Then Con.Close()
                If (Not (Found)) Then
                    ' A missing row still yields a usable new Payroll rather than Nothing, set up
                    ' through InitNew with the current TestMode.
                    Res.InitNew(Me.TestMode)
                End If
                Return Res
            Else
                Res.InitNew(False)
                Return Res
            End If
        Catch ex As Exception
            If (Not (DR Is Nothing)) Then
                If (Not (DR.IsClosed)) Then
                    DR.Close()
                End If
            End If
            If (DidOpenConnection AndAlso Not (Con Is Nothing)) Then Con.Close()
            MsgBox(ex.Message)
            ' Returning Nothing here differs from the not-found case, so callers must check for
            ' Nothing before using the result.
            Return Nothing
        End Try

    End Function
    ''' <summary>
    ''' Reads only payrollName for pID. It returns "" when pID is not positive, when no row or
    ''' connection exists, or after a reported error. It follows the same connection ownership rule
    ''' as GetPayroll.
    ''' </summary>
    Public Function GetPayrollName(pID As Long, Optional conObj As ConnectionObj = Nothing) As String

        Dim RES As String = ""
        Dim Con As OleDbConnection = Nothing
        Dim Enc As Encryptor = New Encryptor
        Dim DR As OleDbDataReader = Nothing
        Dim DidOpenConnection As Boolean = False

        Try
            If (conObj Is Nothing) Then
                Con = Connection
                DidOpenConnection = True
            Else
                Con = conObj.Con
            End If
            If (Not (Con Is Nothing)) Then
                If (pID > 0) Then
                    DR = PayrollRec(Con, pID)
                    If (DR.Read) Then
                        RES = GetTextTest(DR, "payrollName")
                    End If
                End If
                If (Not (DR Is Nothing)) Then
                    If (Not (DR.IsClosed)) Then
                        DR.Close()
                    End If
                End If
                If (DidOpenConnection AndAlso Not (Con Is Nothing)) Then Con.Close()
            End If
        Catch ex As Exception
            If (Not (DR Is Nothing)) Then
                If (Not (DR.IsClosed)) Then
                    DR.Close()
                End If
            End If
            If (DidOpenConnection AndAlso Not (Con Is Nothing)) Then Con.Close()
            MsgBox(ex.Message)
        End Try

        Return RES
    End Function

    ''' <summary>
    ''' Writes PR through SQLBuilder. An ID of zero or less makes it an insert, otherwise an update
    ''' keyed on PayrollID. Each column is passed with its Touched_ flag, and several fields are
    ''' encrypted or converted on the way in. The connection is closed only when this call opened
    ''' it.
    ''' </summary>
    Public Sub SavePayroll(ByRef PR As Payroll, Optional conObj As ConnectionObj = Nothing)

        Dim Con As OleDbConnection = Nothing
        Dim DidOpenConnection As Boolean = False

        Try

            If (conObj Is Nothing) Then
                Con = Connection
                DidOpenConnection = True
            Else
                Con = conObj.Con
            End If

            If (Not (Con Is Nothing)) Then
                Dim Enc As Encryptor = New Encryptor
                Dim S As New SQLBuilder
                S.TableName = "Payrolls"
                S.IDName = "PayrollID"
                S.IDValue = CStr(PR.ID)

                S.IsInsert = (PR.ID <= 0)
                S.Add("payrollName", PR.payrollName, PR.Touched_payrollName)
                S.Add("HMRCOfficeName", PR.HMRCOfficeName, PR.Touched_HMRCOfficeName)
                S.Add("HMRCOfficeNo", PR.HMRCOfficeNo, PR.Touched_HMRCOfficeNo)
                S.Add("HMRCOfficeRef", PR.HMRCOfficeRef, PR.Touched_HMRCOfficeRef)
                ' These columns go through the same Encrypt key that GetPayroll's Decrypt uses,
                ' keeping the round trip symmetric.
                S.Add("EncTaxRef", Encrypt(Enc, PR.TaxRef), PR.Touched_TaxRef)
                S.Add("EncSelfAssUnTaxRef", Encrypt(Enc, PR.SelfAssUnTaxRef), PR.Touched_SelfAssUnTaxRef)
                S.Add("EncCorpTaxRef", Encrypt(Enc, PR.CorpTaxRef), PR.Touched_CorpTaxRef)
                S.Add("senderType", PR.senderType, PR.Touched_senderType)
                S.Add("EncSenderPassword", PR.SenderPassword, PR.Touched_SenderPassword)
                S.Add("EncSenderID", PR.SenderID, PR.Touched_SenderID)
                S.Add("EncContactTtl", Encrypt(Enc, PR.ContactTtl), PR.Touched_ContactTtl)
                S.Add("EncContactFore1", Encrypt(Enc, PR.ContactFore1), PR.Touched_ContactFore1)
                S.Add("EncContactFore2", Encrypt(Enc, PR.ContactFore2), PR.Touched_ContactFore2)
                S.Add("EncContactSur", Encrypt(Enc, PR.ContactSur), PR.Touched_ContactSur)
                S.Add("EnccontactTelNo", Encrypt(Enc, PR.contactTelNo), PR.Touched_contactTelNo)
                S.Add("EncempName", Encrypt(Enc, PR.empName), PR.Touched_empName)
                S.Add("EncempAddress1", Encrypt(Enc, PR.empAddress1), PR.Touched_empAddress1)
                S.Add("EncempAddress2", Encrypt(Enc, PR.empAddress2), PR.Touched_empAddress2)
                S.Add("EncempAddress3", Encrypt(Enc, PR.empAddress3), PR.Touched_empAddress3)
                S.Add("EncempAddress4", Encrypt(Enc, PR.empAddress4), PR.Touched_empAddress4)
                S.Add("EncempPostcode", Encrypt(Enc, PR.empPostcode), PR.Touched_empPostcode)
                S.AddD("defDate", PR.defDate, PR.Touched_defDate)
                ' DoNotSubmit is passed with True instead of a Touched_ flag, and stores the
                ' literal text that GetPayroll tests for.
                S.Add("DoNotSubmit", IIf(PR.DoNotSubmit, "DoNotSubmit", ""), True)
                S.AddD("CurrTaxYrEndDate", PR.CurrTaxYrEndDate, PR.Touched_CurrTaxYrEndDate)
                ' Ceased, which GetPayroll exposes as "yes"/"no", is handed back through AddB. The
                ' Y/N fields, which may also be blank, go through AddB2.
                S.AddB("Ceased", PR.Ceased, PR.Touched_Ceased)
                S.AddD("DateCeased", PR.DateCeased, PR.Touched_DateCeased)
                S.AddB2("EAApplicable", PR.EAApplicable, PR.Touched_EAApplicable)
                S.AddB2("EAClaimed", PR.EAClaimed, PR.Touched_EAClaimed)

                ' The SQL text and its parameters both come from the same builder, with the
                ' parameters applied to the command after the text is built.
                Dim CIns As OleDbCommand = New OleDbCommand(S.BuildStatement(), Con)
                S.SetParameters(CIns)
                CIns.ExecuteNonQuery()
                If (S.IsInsert) Then
                    ' After an insert, the new key is fetched through Con before it is closed and
                    ' stored in PR.ID, so a second save of the same object becomes an update.
                    PR.ID = CLongS(Me(Con))
                End If
                ' SetOrigs runs only after ExecuteNonQuery succeeds. If the write throws, this is
                ' skipped and PR keeps its pending changes.
                PR.SetOrigs()
                If (DidOpenConnection AndAlso Not (Con Is Nothing)) Then Con.Close()
            End If
        Catch ex As Exception
            If (DidOpenConnection AndAlso Not (Con Is Nothing)) Then Con.Close()
            MsgBox(ex.Message)
        End Try

    End Sub

    ' The Enc* payroll columns, with the key the Converter's step to version 15 encrypts them with.
    Const PayrollPWD As String = "ENCRYPTION_KEY_PLACEHOLDER"

    ''' <summary>
    ''' Encrypt and Decrypt both use PayrollPWD, so any string Encrypt produces can be recovered by
    ''' Decrypt.
    ''' </summary>
    Private Function Encrypt(ByVal Enc As Encryptor, ByVal S As String) As String
        Return Enc.EncryptString(S, PayrollPWD)
    End Function

    Private Function Decrypt(ByVal Enc As Encryptor, ByVal S As String) As String
        Return Enc.DecryptString(S, PayrollPWD)
    End Function

End Class
