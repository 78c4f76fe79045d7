' Runs parameterised OLE DB queries against the payroll database's payments, employees,
' submissions and HighWaterMark tables, and fills WinForms list controls from payroll and NEST
' employer lists. The private lookups take an open connection from the caller and never close it.
' On any exception they return 0 or an empty string, so a failed query looks the same as one that
' matched nothing. HighWaterMark and EndOfYrCounter get their own connection from Connection,
' close it, and rethrow errors after closing the reader and connection. The Populate routines
' clear the control first, add rows only after the reader is fully read, and report errors in a
' message box instead of raising them. OLE DB binds "?" markers by position, so each AddWithValue
' order must match the marker order in its SQL; the bracketed names are only labels.
Option Strict Off
Option Explicit On

Imports VELROLIXDataClasses
Imports System.Data.OleDb
Imports System.Threading.Thread
Imports System.Guid
Imports System.Math
Imports System.Xml.Serialization
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Public Class DataConnection

    Protected m_TestMode As Boolean = False

#Region "Get Properties"

    ''' <summary>
    ''' Counts an employee's payments with PmtDate between SD and ED inclusive and the given
    ''' PayFreq, whose week or month number is at least No. Example: Type "Weekly", No 10 counts
    ''' payments in that date range from week 10 onward.
    ''' </summary>
    Private ReadOnly Property NoPayments(ByVal DB As OleDbConnection, ByVal employeeID As Long, ByVal SD As Date, ByVal ED As Date, ByVal PF As String, ByVal Type As String, ByVal No As Integer) As Long
        Get
            NoPayments = 0

            Dim dbq As String = ""

            ' Only the first letter of Type is tested, ignoring case, so "W", "w" and "Weekly" all
            ' use WeekNo. Any other value, including an empty string, uses MonthNo.
            If UCase(Left(Type, 1)) = "W" Then
                dbq = "SELECT COUNT(paymentID) AS NoPayments FROM payments WHERE (((payments.employeeID)=?) AND ((payments.PmtDate)>=?) AND ((payments.PmtDate)<=?) AND ((payments.PayFreq)=?) AND ((payments.WeekNo)>=?));"
            Else
                dbq = "SELECT COUNT(paymentID) AS NoPayments FROM payments WHERE (((payments.employeeID)=?) AND ((payments.PmtDate)>=?) AND ((payments.PmtDate)<=?) AND ((payments.PayFreq)=?) AND ((payments.MonthNo)>=?));"
            End If

            Dim cmd As New OleDbCommand(dbq, DB)

            ' The values are added in the same order as the five markers: employee, start date,
            ' end date, frequency, period number. Reordering these lines would silently bind
            ' values to the wrong columns.
            cmd.Parameters.AddWithValue("[employeeID]", employeeID)
            cmd.Parameters.AddWithValue("[SD]", SD)
            cmd.Parameters.AddWithValue("[ED]", ED)

            cmd.Parameters.AddWithValue("[PF]", PF)
            cmd.Parameters.AddWithValue("[PNO]", No)

            Try
                Dim dbReader As OleDbDataReader = cmd.ExecuteReader()
                If dbReader.Read = True Then
                    ' Only the first row is read; COUNT always returns exactly one row when the
                    ' query succeeds.
                    NoPayments = CLongS(GetData(dbReader, "NoPayments"))
                End If
                dbReader.Close()
            Catch ex As Exception
                NoPayments = 0
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Same count as the five-filter NoPayments, but leaves out refunded payments. A payment counts
    ''' when Refunded is NULL, 0 or False, which covers both numeric and Boolean storage of the
    ''' flag.
    ''' </summary>
    Private ReadOnly Property NoPaymentsNR(ByVal DB As OleDbConnection, ByVal employeeID As Long, ByVal SD As Date, ByVal ED As Date, ByVal PF As String, ByVal Type As String, ByVal No As Integer) As Long
        Get
            NoPaymentsNR = 0

            Dim dbq As String = ""

            If UCase(Left(Type, 1)) = "W" Then
                dbq = "SELECT COUNT(paymentID) AS NoPayments FROM payments WHERE (((payments.employeeID)=?) AND ((payments.PmtDate)>=?) AND ((payments.PmtDate)<=?) AND ((payments.PayFreq)=?) AND ((payments.WeekNo)>=?)) AND ((payments.Refunded IS NULL) OR (payments.Refunded=0) OR (payments.Refunded=False));"
            Else
                dbq = "SELECT COUNT(paymentID) AS NoPayments FROM payments WHERE (((payments.employeeID)=?) AND ((payments.PmtDate)>=?) AND ((payments.PmtDate)<=?) AND ((payments.PayFreq)=?) AND ((payments.MonthNo)>=?)) AND ((payments.Refunded IS NULL) OR (payments.Refunded=0) OR (payments.Refunded=False));"
            End If

            Dim cmd As New OleDbCommand(dbq, DB)

            cmd.Parameters.AddWithValue("[employeeID]", employeeID)
            cmd.Parameters.AddWithValue("[SD]", SD)
            cmd.Parameters.AddWithValue("[ED]", ED)

            cmd.Parameters.AddWithValue("[PF]", PF)
            cmd.Parameters.AddWithValue("[PNO]", No)

            Try
                Dim dbReader As OleDbDataReader = cmd.ExecuteReader()
                If dbReader.Read = True Then
                    NoPaymentsNR = CLongS(GetData(dbReader, "NoPayments"))
                End If
                dbReader.Close()
            Catch ex As Exception
                NoPaymentsNR = 0
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Counts an employee's payments for one exact week or month number and pay frequency, with no
    ''' date limit. Type selects WeekNo or MonthNo in the same way as the other overload.
    ''' </summary>
    Private ReadOnly Property NoPayments(ByVal DB As OleDbConnection, ByVal employeeID As Long, ByVal PF As String, ByVal Type As String, ByVal No As Integer) As Long
        Get
            NoPayments = 0

            Dim dbq As String

            If UCase(Left(Type, 1)) = "W" Then
                dbq = "SELECT COUNT(paymentID) AS NoPayments FROM payments WHERE (((payments.employeeID)=?) AND ((payments.PayFreq)=?) AND ((payments.WeekNo)=?));"
            Else
                dbq = "SELECT COUNT(paymentID) AS NoPayments FROM payments WHERE (((payments.employeeID)=?) AND ((payments.PayFreq)=?) AND ((payments.MonthNo)=?));"
            End If

            Dim cmd As New OleDbCommand(dbq, DB)

            cmd.Parameters.AddWithValue("[employeeID]", employeeID)
            cmd.Parameters.AddWithValue("[PF]", PF)
            cmd.Parameters.AddWithValue("[PNO]", No)

            Try
                Dim dbReader As OleDbDataReader = cmd.ExecuteReader()
                If dbReader.Read = True Then
                    NoPayments = CLongS(GetData(dbReader, "NoPayments"))
                End If
                dbReader.Close()
            Catch ex As Exception
                NoPayments = 0
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Counts only payments whose Refunded flag is 1 or True, for the same employee, frequency and
    ''' period filters as the four-filter NoPayments. With the same arguments, every payment counted
    ''' here is also counted there.
    ''' </summary>
    Private ReadOnly Property NoPaymentsRefunded(ByVal DB As OleDbConnection, ByVal employeeID As Long, ByVal PF As String, ByVal Type As String, ByVal No As Integer) As Long
        Get
            NoPaymentsRefunded = 0

            Dim dbq As String

            If UCase(Left(Type, 1)) = "W" Then
                dbq = "SELECT COUNT(paymentID) AS NoPayments FROM payments WHERE (((payments.employeeID)=?) AND ((payments.PayFreq)=?) AND ((payments.WeekNo)=?) AND ((payments.Refunded=1) OR (payments.Refunded=True)));"
            Else
                dbq = "SELECT COUNT(paymentID) AS NoPayments FROM payments WHERE (((payments.employeeID)=?) AND ((payments.PayFreq)=?) AND ((payments.MonthNo)=?) AND ((payments.Refunded=1) OR (payments.Refunded=True)));"
            End If

            Dim cmd As New OleDbCommand(dbq, DB)

            cmd.Parameters.AddWithValue("[employeeID]", employeeID)
            cmd.Parameters.AddWithValue("[PF]", PF)
            cmd.Parameters.AddWithValue("[PNO]", No)

            Try
                Dim dbReader As OleDbDataReader = cmd.ExecuteReader()
                If dbReader.Read = True Then
                    NoPaymentsRefunded = CLongS(GetData(dbReader, "NoPayments"))
                End If
                dbReader.Close()
            Catch ex As Exception
                NoPaymentsRefunded = 0
            End Try
        End Get
    End Property

    ''' <summary>
    ''' One query sums gross pay, taxable pay and tax deducted or refunded over every payment on or
    ''' after SD, with no end date. Nm chooses which alias to return: "GPTD", "TPTD" or "TDORTD".
    ''' Example: Nm "TPTD" returns the taxable-pay total.
    ''' </summary>
    Private ReadOnly Property FigToDate(ByVal DB As OleDbConnection, ByVal employeeID As Long, ByVal SD As Date, ByVal Nm As String) As Decimal
        Get
            FigToDate = 0

            Dim cmd As New OleDbCommand("SELECT Sum([GrossPay]) AS GPTD, Sum([TaxablePay]) AS TPTD, Sum([TaxDeductedOrRefunded]) AS TDORTD FROM payments WHERE (((payments.employeeID)=?) AND ((payments.PmtDate)>=?));", DB)

            cmd.Parameters.AddWithValue("[employeeID]", employeeID)
            ' The start date goes through FormatXD here, whereas the NoPayments queries bind Date
            ' values directly.
            cmd.Parameters.AddWithValue("[TYSD]", FormatXD(SD))

            Try
                Dim dbReader As OleDbDataReader = cmd.ExecuteReader()
                If dbReader.Read = True Then
                    FigToDate = CDecS(GetData(dbReader, Nm))
                End If
                dbReader.Close()
            Catch ex As Exception
                FigToDate = 0
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Returns the latest PmtDate for the employee between SD and ED, as text from FormatXD. When
    ''' PP is positive, the payment whose paymentID equals PP is left out of the search. When PP is
    ''' 0 or negative, every payment in the range is considered. No refund filter is applied.
    ''' </summary>
    Private ReadOnly Property PrevDate(ByVal DB As OleDbConnection, ByVal employeeID As Long, ByVal SD As Date, ByVal ED As Date, ByVal PP As Integer) As String
        Get
            PrevDate = ""

            Dim cmd As OleDbCommand

            ' Each branch adds exactly as many parameters as its SQL has markers, so the extra
            ' paymentID value is bound only in the first branch.
            If PP > 0 Then
                cmd = New OleDbCommand("SELECT Max([PmtDate]) AS MaxDate FROM payments WHERE (((payments.employeeID)=?) AND ((payments.PmtDate)>=?) AND ((payments.PmtDate)<=?) AND ((payments.paymentID)<>?));", DB)
                cmd.Parameters.AddWithValue("[employeeID]", employeeID)
                cmd.Parameters.AddWithValue("[SD]", FormatXD(SD))
                cmd.Parameters.AddWithValue("[ED]", FormatXD(ED))
                cmd.Parameters.AddWithValue("[PaymentID]", PP)
            Else
                cmd = New OleDbCommand("SELECT Max([PmtDate]) AS MaxDate FROM payments WHERE (((payments.employeeID)=?) AND ((payments.PmtDate)>=?) AND ((payments.PmtDate)<=?));", DB)
                cmd.Parameters.AddWithValue("[employeeID]", employeeID)
                cmd.Parameters.AddWithValue("[SD]", FormatXD(SD))
                cmd.Parameters.AddWithValue("[ED]", FormatXD(ED))
            End If

            Try
                Dim dbReader As OleDbDataReader = cmd.ExecuteReader()
                If dbReader.Read = True Then
                    ' With no matching rows, Max yields a single NULL row, so the result is
                    ' whatever FormatXD makes of that value.
                    PrevDate = FormatXD(GetData(dbReader, "MaxDate"))
                End If
                dbReader.Close()
            Catch ex As Exception
                PrevDate = ""
            End Try
        End Get
    End Property

    Private ReadOnly Property PrevPaymenttDate(ByVal DB As OleDbConnection, ByVal empID As Long, ByVal SD As String, ByVal PD As String, ByVal payt As Long) As String
        Get
            PrevPaymenttDate = ""

            ' Max(PmtDate) is taken over all of the employee's unrefunded payments in the range,
            ' leaving out payment payt. The WHERE clause filters individual payments before the
            ' maximum is found.
            Dim dbCmd As New OleDbCommand("SELECT Max(payments.PmtDate) AS PrevPmtDate FROM payments WHERE (((payments.employeeID)=?) AND ((payments.PmtDate)>=?) AND ((payments.PmtDate)<=?) AND ((payments.paymentID)<>?)) AND (Payments.Refunded IS NULL OR Payments.Refunded=0);", DB)

            dbCmd.Parameters.AddWithValue("[empID]", empID)
            ' SD and PD are strings and are bound as given, without the FormatXD step that
            ' PrevDate applies. Unlike NoPaymentsNR, this refund test does not accept
            ' Refunded=False.
            dbCmd.Parameters.AddWithValue("[SD]", SD)
            dbCmd.Parameters.AddWithValue("[PD]", PD)
            dbCmd.Parameters.AddWithValue("[paytID]", payt)

            Try
                Dim dbReader As OleDbDataReader = dbCmd.ExecuteReader()
                If dbReader.Read = True Then
                    PrevPaymenttDate = FormatXD(GetData(dbReader, "PrevPmtDate"))
                End If
                dbReader.Close()
            Catch ex As Exception
                PrevPaymenttDate = ""
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Reads or writes one integer stored per payroll ID (i) and type string (Typ) in the
    ''' HighWaterMark table. Get returns 0 when no row exists for that pair.
    ''' </summary>
    Public Property HighWaterMark(ByVal Typ As String, ByVal i As Integer) As Integer
        Get
            HighWaterMark = 0

            Dim DBConnection As OleDbConnection = Nothing
            Dim DBReader As OleDbDataReader = Nothing

            Try
                ' The property opens its own connection on each access and closes it before
                ' returning, so callers pass no connection.
                DBConnection = Connection
                If Not DBConnection Is Nothing Then
                    Dim Cmd As New OleDbCommand("SELECT HighWaterMark.HighWaterMark, HighWaterMark.hwID FROM HighWaterMark WHERE (((HighWaterMark.payrollID)=?) AND ((HighWaterMark.Type)=?));", DBConnection)

                    Cmd.Parameters.AddWithValue("[prID]", i)
                    Cmd.Parameters.AddWithValue("[Typ]", Typ)

                    DBReader = Cmd.ExecuteReader

                    If DBReader.Read = True Then
                        HighWaterMark = CIntS(GetData(DBReader, "HighWaterMark"))
                    End If

                    DBReader.Close()

                    If Not DBConnection Is Nothing Then DBConnection.Close()

                End If
            Catch ex As Exception
                If Not DBReader Is Nothing Then
                    If Not DBReader.IsClosed Then DBReader.Close()
                End If
                If Not DBConnection Is Nothing Then DBConnection.Close()
                ' The reader and connection are closed before the exception is rethrown, so a
                ' failure leaves nothing open.
                Throw ex
            End Try
        End Get
        Set(ByVal Value As Integer)
            ' Set updates the existing row or inserts a new one. It first reads hwID for the (i,
            ' Typ) pair; an idValue of 0 or less means no row exists, so the builder is put in
            ' insert mode.
            Dim DBConnection As OleDbConnection = Nothing
            Dim DBReader As OleDbDataReader = Nothing

            Try
                DBConnection = Connection
                If Not DBConnection Is Nothing Then

                    Dim idValue As Integer = 0

                    Dim Cmd As New OleDbCommand("SELECT HighWaterMark.HighWaterMark, HighWaterMark.hwID FROM HighWaterMark WHERE (((HighWaterMark.payrollID)=?) AND ((HighWaterMark.Type)=?));", DBConnection)

                    Cmd.Parameters.AddWithValue("[prID]", i)
                    Cmd.Parameters.AddWithValue("[Typ]", Typ)

                    DBReader = Cmd.ExecuteReader

                    If DBReader.Read = True Then
                        idValue = CIntS(GetData(DBReader, "hwID"))
                    End If

                    ' The reader is closed before the second command runs on the same connection.
                    DBReader.Close()

                    Dim Build As New SQLBuilder
                    Build.IDName = "hwID"
                    Build.TableName = "HighWaterMark"
                    Build.IDValue = idValue
                    ' Example: the first Set for payroll 3 and type "X" finds no row, so idValue
                    ' stays 0 and an insert is built. A later Set finds that row's hwID and builds
                    ' an update keyed on it.
                    Build.IsInsert = (idValue <= 0)

                    ' payrollID and Type are passed with a flag that is True only when inserting.
                    ' The HighWaterMark value itself always passes True.
                    Build.Add("payrollID", i, (idValue <= 0))
                    Build.Add("Type", Typ, (idValue <= 0))
                    Build.AddN("HighWaterMark", Value, True)

                    Cmd = New OleDbCommand(Build.BuildStatement, DBConnection)
                    Build.SetParameters(Cmd)
                    Cmd.ExecuteNonQuery()

                    If Not DBConnection Is Nothing Then DBConnection.Close()

                    If Not DBReader Is Nothing Then
                        If Not DBReader.IsClosed Then DBReader.Close()
                    End If

                    If Not DBConnection Is Nothing Then DBConnection.Close()
                End If
            Catch ex As Exception
                If Not DBReader Is Nothing Then
                    If Not DBReader.IsClosed Then DBReader.Close()
                End If
                If Not DBConnection Is Nothing Then DBConnection.Close()
                Throw ex
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Returns the number of employee records in payroll prID. For prID of 0 or less the body is
    ''' skipped and the property returns Long's default, 0. Dt does not affect the result.
    ''' </summary>
    Public ReadOnly Property EndOfYrCounter(ByVal prID As Integer, ByVal Dt As Date) As Long
        Get
            If prID > 0 Then
                'Fields.1.52
                Dim CounterValue As Long = 0

                Dim DBConnection As OleDbConnection = Nothing
                Dim DBReader As OleDbDataReader = Nothing

                Try
                    DBConnection = Connection
                    If Not DBConnection Is Nothing Then
                        Dim Cmd As New OleDbCommand("SELECT Count(employees.employeeID) AS NoRecs FROM employees WHERE  (((employees.payrollID)=?));", DBConnection)

                        Cmd.Parameters.AddWithValue("[prID]", prID)

                        DBReader = Cmd.ExecuteReader

                        If DBReader.Read = True Then
                            ' The count is added once to a zero start, so the result equals
                            ' NoRecs, or 0 if no row was read.
                            CounterValue += CLongS(GetData(DBReader, "NoRecs"))
                        End If

                        DBReader.Close()

                        If Not DBConnection Is Nothing Then DBConnection.Close()

                    End If
                Catch ex As Exception
                    If Not DBReader Is Nothing Then
                        If Not DBReader.IsClosed Then DBReader.Close()
                    End If
                    If Not DBConnection Is Nothing Then DBConnection.Close()
                    Throw ex
                End Try
                EndOfYrCounter = CounterValue
            End If
        End Get
    End Property

    ''' <summary>
    ''' Finds the employeeID whose PayId matches within one payroll; only the first matching row is
    ''' used. Returns 0 when nothing matches or the query fails. The markers bind PayID first, then
    ''' prID, matching the WHERE clause order.
    ''' </summary>
    Private ReadOnly Property GetEIDForWkNo(ByVal DB As OleDbConnection, ByVal prID As Long, ByVal PayID As String) As Long
        Get
            GetEIDForWkNo = 0

            Dim cmd As OleDbCommand

            cmd = New OleDbCommand("SELECT employees.employeeID FROM employees WHERE employees.PayId=? AND employees.payrollID=?;", DB)

            cmd.Parameters.AddWithValue("[PayID]", PayID)
            cmd.Parameters.AddWithValue("[prID]", prID)

            Try
                Dim dbReader As OleDbDataReader = cmd.ExecuteReader()
                If dbReader.Read = True Then
                    GetEIDForWkNo = CDecL(GetData(dbReader, "employeeID"))
                End If
                dbReader.Close()
            Catch ex As Exception
                GetEIDForWkNo = 0
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Same lookup as GetEIDForWkNo but keyed on NINO within the payroll. If several employees
    ''' share a NINO, only the first row returned is used.
    ''' </summary>
    Private ReadOnly Property GetEIDForNINO(ByVal DB As OleDbConnection, ByVal prID As Long, ByVal NINO As String) As Long
        Get
            GetEIDForNINO = 0

            Dim cmd As OleDbCommand

            cmd = New OleDbCommand("SELECT employees.employeeID FROM employees WHERE employees.NINO=? AND employees.payrollID=?;", DB)

            cmd.Parameters.AddWithValue("[NINO]", NINO)
            cmd.Parameters.AddWithValue("[prID]", prID)

            Try
                Dim dbReader As OleDbDataReader = cmd.ExecuteReader()
                If dbReader.Read = True Then
                    GetEIDForNINO = CDecL(GetData(dbReader, "employeeID"))
                End If
                dbReader.Close()
            Catch ex As Exception
                GetEIDForNINO = 0
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Finds an existing submission with the given type, sender and xmlFile name. The payroll ID is
    ''' matched against SenderID. Returns 0 when none exists.
    ''' </summary>
    Private ReadOnly Property GetExistingSubID(ByVal DB As OleDbConnection, ByVal prID As Long, ByVal Typ As String, ByVal FN As String) As Long
        Get
            GetExistingSubID = 0

            Dim cmd As OleDbCommand

            cmd = New OleDbCommand("SELECT submissions.subID FROM submissions WHERE submissions.SubmissionType=? AND submissions.SenderID=? AND submissions.xmlFile=?;", DB)

            cmd.Parameters.AddWithValue("[TYP]", Typ)
            cmd.Parameters.AddWithValue("[SID]", prID)
            cmd.Parameters.AddWithValue("[FN]", FN)

            Try
                Dim dbReader As OleDbDataReader = cmd.ExecuteReader()
                If dbReader.Read = True Then
                    GetExistingSubID = CDecL(GetData(dbReader, "subID"))
                End If
                dbReader.Close()
            Catch ex As Exception
                GetExistingSubID = 0
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Counts employees in one payroll that still need reporting: either a leave date is set but
    ''' leaveDateSubmitted is NULL or 0, or the employee has at least one payment with FPSSubmitted
    ''' NULL or 0. The count runs over Employees rows, so an employee with many unsubmitted payments
    ''' still counts once.
    ''' </summary>
    Private ReadOnly Property NoFPSEmployee(ByVal DB As OleDbConnection, ByVal prID As Long) As Long
        Get
            NoFPSEmployee = 0

            Dim dbCmd As OleDbCommand

            ' The payroll filter is written as [prID] rather than "?"; the single added parameter
            ' supplies it. The payments subquery is not limited to the payroll, but the outer
            ' payrollID test is.
            dbCmd = New OleDbCommand("SELECT COUNT(*) AS NoRecsPerPR FROM Employees WHERE employees.payrollID=[prID] AND ((Not employees.leaveDate Is Null AND (employees.leaveDateSubmitted Is Null Or employees.leaveDateSubmitted=0)) OR (employeeID IN (SELECT employeeID FROM Payments WHERE payments.FPSSubmitted Is Null Or payments.FPSSubmitted=0)));", DB)

            dbCmd.Parameters.AddWithValue("[prID]", prID)

            Try
                Dim dbReader As OleDbDataReader = dbCmd.ExecuteReader()

                If dbReader.Read = True Then
                    NoFPSEmployee = CLongS(GetData(dbReader, "NoRecsPerPR"))
                End If
                dbReader.Close()
            Catch ex As Exception
                NoFPSEmployee = 0
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Same pending-report criteria as the payroll-specific overload, counted across every payroll
    ''' in the database.
    ''' </summary>
    Private ReadOnly Property NoFPSEmployee(ByVal DB As OleDbConnection) As Long
        Get
            NoFPSEmployee = 0

            Dim dbCmd As New OleDbCommand("SELECT Count(*) AS NoRecs FROM Employees WHERE ((Not (Employees.leaveDate) Is Null) AND ((Employees.leaveDateSubmitted) Is Null Or (Employees.leaveDateSubmitted)=0)) OR (((Employees.employeeID) In (SELECT employeeID FROM Payments WHERE payments.FPSSubmitted Is Null Or payments.FPSSubmitted=0)));", DB)

            Try
                Dim dbReader As OleDbDataReader = dbCmd.ExecuteReader()
                If dbReader.Read = True Then
                    NoFPSEmployee = CLongS(GetData(dbReader, "NoRecs"))
                End If
                dbReader.Close()
            Catch ex As Exception
                NoFPSEmployee = 0
            End Try

        End Get
    End Property

    ''' <summary>
    ''' Returns the SenderID stored on submission subID, or 0 when it is missing or the query fails.
    ''' This is the reverse of GetExistingSubID, which finds a submission from its sender.
    ''' </summary>
    Private ReadOnly Property SenderIDForSub(ByVal DB As OleDbConnection, ByVal subID As Long) As Long
        Get
            SenderIDForSub = 0

            Dim dbCmd As OleDbCommand

            dbCmd = New OleDbCommand("SELECT submissions.SenderID FROM submissions WHERE submissions.subID=?;", DB)

            dbCmd.Parameters.AddWithValue("[SID]", subID)

            Try
                Dim dbReader As OleDbDataReader = dbCmd.ExecuteReader()

                If dbReader.Read = True Then
                    SenderIDForSub = CDecL(GetData(dbReader, "SenderID"))
                End If
                dbReader.Close()
            Catch ex As Exception
                SenderIDForSub = 0
            End Try
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Only stores the database path and password; no connection is opened here.
    ''' </summary>
    Public Sub New(ByVal Pth As String, ByVal Pwd As String)
        m_Password = Pwd
        m_Path = Pth
    End Sub

    Public Sub Open()
    End Sub

    Public Sub Close()
    End Sub

    ''' <summary>
    ''' Fills lv with payrolls from PayrollsList, filtered by name, reference and ExcCeased. Each
    ''' item shows payrollName with HMRCOfficeRef as a subitem; Tag and Name both hold payrollID as
    ''' text.
    ''' </summary>
    Public Sub PopulatePRLv(ByRef lv As System.Windows.Forms.ListView, Optional ByVal Pname As String = "", Optional ByVal PRef As String = "", Optional ByVal ExcCeased As Boolean = False, Optional ByVal ConObj As ConnectionObj = Nothing)

        Dim dbReader As OleDbDataReader = Nothing
        Dim dbConn As OleDbConnection = Nothing
        Dim RelCon As Boolean = False

        Try

            ' When the caller supplies ConObj, its connection is used and left open for the
            ' caller. Otherwise a connection is taken from Connection, and RelCon marks it as this
            ' routine's to close.
            If ConObj Is Nothing Then
                dbConn = Connection
                RelCon = True
            Else
                dbConn = ConObj.Con
            End If

            ' The list is cleared before querying. Items are added in one AddRange only after the
            ' whole reader is consumed, so an error part-way leaves the list empty, not
            ' half-filled.
            lv.Items.Clear()

            If Not dbConn Is Nothing Then
                dbReader = Me.PayrollsList(dbConn, Pname, PRef, ExcCeased)

                Dim lst As New List(Of System.Windows.Forms.ListViewItem)

                If dbReader.IsClosed = False Then
                    Do While dbReader.Read
                        Dim lvtem As New System.Windows.Forms.ListViewItem

                        lvtem.Tag = GetTextTest(dbReader, "payrollID")
                        lvtem.Text = GetTextTest(dbReader, "payrollName")
                        lvtem.SubItems.Add(GetTextTest(dbReader, "HMRCOfficeRef"))
                        ' Setting Name to the ID lets callers find an item by payroll ID through
                        ' the ListView's key-based lookups.
                        lvtem.Name = lvtem.Tag
                        lst.Add(lvtem)
                    Loop
                    dbReader.Close()
                    lv.Items.AddRange(lst.ToArray)
                End If

                If Not dbReader Is Nothing Then
                    If dbReader.IsClosed = False Then dbReader.Close()
                End If
                If RelCon = True Then If Not dbConn Is Nothing Then dbConn.Close()

            End If

        Catch ex As Exception
            If Not dbReader Is Nothing Then
                If dbReader.IsClosed = False Then dbReader.Close()
            End If
            ' The connection is closed on error only if this routine opened it; a caller-supplied
            ' connection stays open.
            If RelCon = True Then If Not dbConn Is Nothing Then dbConn.Close()
            ' Errors are shown to the user and not rethrown, so callers cannot tell a failed load
            ' from an empty one.
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Fills lv with NEST employers matching OrgName and EmpRef: OrganizationName as text, the
    ''' reference number as a subitem, and NESTEmployerID as Tag and Name. Unlike PopulatePRLv, it
    ''' always opens and closes its own connection.
    ''' </summary>
    Public Sub PopulateNestLV(ByRef lv As System.Windows.Forms.ListView, ByVal OrgName As String, ByVal EmpRef As String)

        Dim dbReader As OleDbDataReader = Nothing
        Dim dbConnection As OleDbConnection = Nothing

        Try
            dbConnection = Connection

            lv.Items.Clear()

            If Not dbConnection Is Nothing Then
                dbReader = NESTEmployerList(dbConnection, OrgName, EmpRef)
                Dim lst As New List(Of System.Windows.Forms.ListViewItem)

                If dbReader.IsClosed = False Then
                    Do While dbReader.Read
                        Dim lvtem As New System.Windows.Forms.ListViewItem
                        lvtem.Tag = GetTextTest(dbReader, "NESTEmployerID")
                        lvtem.Text = GetTextTest(dbReader, "OrganizationName")
                        lvtem.SubItems.Add(GetTextTest(dbReader, "NESTEmployerReferenceNumber"))
                        lvtem.Name = lvtem.Tag
                        lst.Add(lvtem)
                    Loop
                    dbReader.Close()
                    lv.Items.AddRange(lst.ToArray)
                End If

                If Not dbReader Is Nothing Then
                    If dbReader.IsClosed = False Then dbReader.Close()
                End If
                If Not dbConnection Is Nothing Then dbConnection.Close()

            End If

        Catch ex As Exception
            If Not dbReader Is Nothing Then
                If dbReader.IsClosed = False Then dbReader.Close()
            End If
            If Not dbConnection Is Nothing Then dbConnection.Close()
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Fills a ListBox with NEST employer names and attaches each NESTEmployerID to its row as item
    ''' data, so a selected index can be mapped back to an ID.
    ''' </summary>
    Public Sub PopulateNestList(ByRef Lst As System.Windows.Forms.ListBox, ByVal OrgName As String, ByVal EmpRef As String)
        Dim lvCount As Integer = 0

        Dim dbConnection As OleDbConnection = Nothing
        Dim dbReader As OleDbDataReader = Nothing

        Try
            dbConnection = Connection

            Lst.Items.Clear()

            If Not dbConnection Is Nothing Then
                dbReader = NESTEmployerList(dbConnection, OrgName, EmpRef)
                If dbReader.IsClosed = False Then
                    Do While dbReader.Read
                        Dim TagS As String = GetTextTest(dbReader, "NESTEmployerID")
                        ' lvCount gives each new row the next index, keeping reader order. The
                        ' third argument is built from the ID; for ID 7 it is "Employer 7".
                        Lst.Items.Insert(lvCount, GetTextTest(dbReader, "OrganizationName", "Employer " & TagS))
                        ' The ID is stored at the same index just inserted, so names and item data
                        ' stay paired. Unlike the ListView routines, rows are added one at a time
                        ' as they are read.
                        VB6.SetItemData(Lst, lvCount, CIntS(GetTextTest(dbReader, "NESTEmployerID")))
                        lvCount += 1
                    Loop
                End If

                If Not dbReader Is Nothing Then
                    If dbReader.IsClosed = False Then dbReader.Close()
                End If
                If Not dbConnection Is Nothing Then dbConnection.Close()

            End If

        Catch ex As Exception
            If Not dbReader Is Nothing Then
                If dbReader.IsClosed = False Then dbReader.Close()
            End If
            If Not dbConnection Is Nothing Then dbConnection.Close()
            MsgBox(ex.Message)
        End Try

    End Sub

End Class
