' Reads and writes payroll flags, NEST employer settings and monthly P32 records through OleDb
' commands whose values are bound as "?" parameters. Each method uses either the ConnectionObj
' passed in or the class's own Connection, and closes only the class's own connection, so a
' caller-supplied one stays open for further calls. Loads get a reader from NestEmployerRec,
' P32sList or P32Rec, copy columns through GetTextTest and then call SetOrigs. Saves pass each
' field and its Touched_ flag to SQLBuilder, skip execution when the built statement is empty, and
' after an insert store the value returned by Me(Connection) as the new ID. Errors are shown with
' MsgBox rather than rethrown, so callers see Nothing, False or the object as it stood.
Imports System.Data.OleDb
Imports VELROLIXDataClasses

Partial Public Class DataConnection

#Region "Payroll Methods"

#Region "Payroll Save/Delete"

    ''' <summary>
    ''' Marks one payroll as claimed by setting EAClaimed to 'Y' for the given PayrollID. If no
    ''' connection is available the method does nothing, and it reports no result, so callers cannot
    ''' tell whether a row matched.
    ''' </summary>
    Public Sub SetEAClaimed(ByRef PRID As Long, Optional ByVal conObj As ConnectionObj = Nothing)
        Dim Connection As OleDbConnection = Nothing, DoClose As Boolean = False
        Try
            ' DoClose records whether this method owns the connection; only then is it closed
            ' here, both on success and in the Catch.
            If (conObj Is Nothing) Then Connection = Me.Connection : DoClose = True Else Connection = conObj.Con
            If Not (Connection Is Nothing) Then
                Dim SaveCmd As New OleDbCommand("UPDATE Payrolls SET EAClaimed='Y' WHERE PayrollID = ?", Connection)
                SaveCmd.Parameters.AddWithValue("[PayrollID]", PRID)
                SaveCmd.ExecuteNonQuery()
                If DoClose AndAlso Not (Connection Is Nothing) Then Connection.Close()
            End If
        Catch ex As Exception
            If DoClose AndAlso Not (Connection Is Nothing) Then Connection.Close()
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes only the Payrolls row whose payrollID equals PR.ID; P32 rows for that payroll are
    ''' removed separately by DeleteP32s.
    ''' </summary>
    Public Sub DeletePayroll(ByRef PR As Payroll, Optional ByVal conObj As ConnectionObj = Nothing)
        Dim Connection As OleDbConnection = Nothing, DoClose As Boolean = False
        Try
            If (conObj Is Nothing) Then Connection = Me.Connection : DoClose = True Else Connection = conObj.Con
            If Not (Connection Is Nothing) Then
                Dim SaveCmd As New OleDbCommand("DELETE * FROM payrolls WHERE (((payrolls.payrollID)=?));", Connection)
                SaveCmd.Parameters.AddWithValue("[payrollID]", PR.ID)
                SaveCmd.ExecuteNonQuery()
                If DoClose AndAlso Not (Connection Is Nothing) Then Connection.Close()
            End If
        Catch ex As Exception
            If DoClose AndAlso Not (Connection Is Nothing) Then Connection.Close()
            MsgBox(ex.Message)
        End Try
    End Sub

#End Region

#Region "Fetch NestEmployer"

    ''' <summary>
    ''' Returns the NEST employer row for empID, or a NestEmployer prepared by InitNew when there is
    ''' no connection, when empID is zero or below, or when no row matches. After an exception it
    ''' shows the message and returns Nothing, so callers must handle both an empty object and
    ''' Nothing.
    ''' </summary>
    Public Function GetNestEmployer(ByVal empID As Long, Optional ByVal conObj As ConnectionObj = Nothing) As NestEmployer
        Dim NE As New NestEmployer, Found As Boolean = False
        Dim Connection As OleDbConnection = Nothing, DbReader As OleDbDataReader = Nothing, DoClose As Boolean = False
        Try
            If (conObj Is Nothing) Then Connection = Me.Connection : DoClose = True Else Connection = conObj.Con
            If Not (Connection Is Nothing) Then
                ' With empID of 0 or below no query runs, DbReader stays Nothing and Found stays
                ' False, so the InitNew branch further down supplies the result.
                If empID > 0 Then
                    DbReader = NestEmployerRec(Connection, empID)
                    If DbReader.Read Then
                        With NE
                            ' Only the first row the reader returns is used; any further rows are
                            ' ignored.
                            .NESTEmployerID = CLng(GetTextTest(DbReader, "NESTEmployerID"))
                            .NESTEmployerReferenceNumber = GetTextTest(DbReader, "NESTEmployerReferenceNumber")
                            .OrganizationName = GetTextTest(DbReader, "OrganizationName")
                            .EmployerStatus = GetTextTest(DbReader, "EmployerStatus")
                            .NESTUserID = GetTextTest(DbReader, "NESTUserID")
                            .NESTPassword = GetTextTest(DbReader, "NESTPassword")
                            .PAYEOffNo = GetTextTest(DbReader, "PAYEOffNo")
                            .PAYEOffRef = GetTextTest(DbReader, "PAYEOffRef")
                            ' SetOrigs runs after every field is filled; the save methods call it
                            ' again after writing, while the Touched_ flags passed to SQLBuilder
                            ' decide which columns are written.
                            .SetOrigs()
                        End With
                        Found = True
                    End If
                End If
                ' The reader is closed before its connection, because an open data reader keeps
                ' the connection busy.
                If Not DbReader Is Nothing AndAlso Not DbReader.IsClosed Then DbReader.Close()
                If DoClose AndAlso Not (Connection Is Nothing) Then Connection.Close()
                ' Found separates a matched row from an empty result, so a missing employer comes
                ' back as an InitNew object rather than a half-filled one.
                If Not Found Then NE.InitNew()
                Return NE
            Else
                NE.InitNew()
                Return NE
            End If
        Catch ex As Exception
            If Not DbReader Is Nothing AndAlso Not DbReader.IsClosed Then DbReader.Close()
            If DoClose AndAlso Not (Connection Is Nothing) Then Connection.Close()
            MsgBox(ex.Message)
            Return Nothing
        End Try
    End Function

#End Region

#Region "SaveNestEmployer"

    ''' <summary>
    ''' Writes a NestEmployer to the NESTEmployers table, inserting or updating according to its ID,
    ''' and refreshes the object afterwards.
    ''' </summary>
    Public Sub SaveNestEmployer(ByRef NE As NestEmployer, Optional ByVal conObj As ConnectionObj = Nothing)
        Dim Connection As OleDbConnection = Nothing, DoClose As Boolean = False
        Try
            If (conObj Is Nothing) Then Connection = Me.Connection : DoClose = True Else Connection = conObj.Con
            If Not Connection Is Nothing Then
                Dim sb As New SQLBuilder
                sb.TableName = "NESTEmployers"
                sb.IDName = "NESTEmployerID"
                sb.IDValue = NE.NESTEmployerID
                ' An ID of 0 or below selects an insert; a positive ID such as 17 is passed to the
                ' builder as IDValue, the row to update.
                sb.IsInsert = (NE.NESTEmployerID <= 0)
                Dim SaveCmd As OleDbCommand
                With NE
                    ' Each field is handed to the builder together with its Touched_ flag, so the
                    ' flag decides whether that column is included in the statement.
                    sb.Add("NESTEmployerReferenceNumber", .NESTEmployerReferenceNumber, .Touched_NESTEmployerReferenceNumber)
                    sb.Add("OrganizationName", .OrganizationName, .Touched_OrganizationName)
                    sb.Add("EmployerStatus", .EmployerStatus, .Touched_EmployerStatus)
                    sb.Add("NESTUserID", .NESTUserID, .Touched_NESTUserID)
                    sb.Add("NESTPassword", .NESTPassword, .Touched_NESTPassword)
                    sb.Add("PAYEOffNo", .PAYEOffNo, .Touched_PAYEOffNo)
                    sb.Add("PAYEOffRef", .PAYEOffRef, .Touched_PAYEOffRef)

                    SaveCmd = New OleDbCommand(sb.BuildStatement, Connection)
                    ' When BuildStatement returns an empty string no command is executed, yet
                    ' SetOrigs below still runs and the object is treated as saved.
                    If Not (SaveCmd.CommandText = "") Then
                        sb.SetParameters(SaveCmd)
                        SaveCmd.ExecuteNonQuery()
                        If sb.IsInsert Then
                            ' After an insert the new key is taken from Me(Connection) on the same
                            ' connection, so the object carries its database ID for later updates
                            ' and deletes.
                            .NESTEmployerID = CLongS(Me(Connection))
                        End If
                    End If
                    .SetOrigs()
                    If DoClose AndAlso Not (Connection Is Nothing) Then Connection.Close()
                End With
            End If
        Catch ex As Exception
            If DoClose AndAlso Not (Connection Is Nothing) Then Connection.Close()
            MsgBox(ex.Message)
        End Try
    End Sub

#End Region

#Region "Delete NestEmployer"

    ''' <summary>
    ''' Deletes the NESTEmployers row matching PR.NESTEmployerID, always using and then closing the
    ''' class's own connection, since there is no ConnectionObj parameter.
    ''' </summary>
    Public Sub DeleteNestEmployer(ByRef PR As NestEmployer)
        Dim Connection As OleDbConnection = Nothing
        Try
            Connection = Me.Connection
            If Not (Connection Is Nothing) Then
                Dim SaveCmd As New OleDbCommand("DELETE * FROM NESTEmployers WHERE (((NESTEmployers.NESTEmployerID)=?));", Connection)
                SaveCmd.Parameters.AddWithValue("[NESTEmployerID]", PR.NESTEmployerID)
                SaveCmd.ExecuteNonQuery()
                If Not (Connection Is Nothing) Then Connection.Close()
            End If
        Catch ex As System.Exception
            If Not (Connection Is Nothing) Then Connection.Close()
            MsgBox(ex.Message)
        End Try
    End Sub

#End Region
#Region "P32"

    ''' <summary>
    ''' Returns every P32 row that P32sList yields for payroll pID, one P32Rec per row, each marked
    ''' as existing with NewRec False. If no row is found, or pID is 0 or below, the result is
    ''' Nothing rather than an empty array; an exception also gives Nothing.
    ''' </summary>
    Public Function GetP32s(ByVal pID As Long) As P32Rec()
        Dim P32s() As P32Rec = Nothing
        Dim Connection As OleDbConnection = Nothing
        Dim DbReader As OleDbDataReader = Nothing
        Dim I As Integer = -1
        Try
            Connection = Me.Connection
            If Not Connection Is Nothing AndAlso pID > 0 Then
                DbReader = P32sList(Connection, pID)
                Do While DbReader.Read
                    I += 1
                    ' ReDim Preserve copies the existing records into the enlarged array, so the
                    ' growth cost rises with the number of rows read.
                    ReDim Preserve P32s(I)
                    P32s(I) = New P32Rec
                    With P32s(I)
                        .NewRec = False
                        ' Each column arrives through GetTextTest and is assigned straight to the
                        ' typed field, so any conversion happens in that assignment.
                        .PayrollID = GetTextTest(DbReader, "payrollID")
                        .P32ID = GetTextTest(DbReader, "P32ID")
                        .MonthNo = GetTextTest(DbReader, "MonthNo")
                        .TYStartDate = GetTextTest(DbReader, "TYStartDate")
                        .PymtFromDt = GetTextTest(DbReader, "PymtFromDt")
                        .PymtToDt = GetTextTest(DbReader, "PymtToDt")
                        .PAYEIncTax = GetTextTest(DbReader, "PAYEIncTax")
                        .StudLoanDeds = GetTextTest(DbReader, "StudLoanDeds")
                        .GrossNICs = GetTextTest(DbReader, "GrossNICs")
                        .IncTaxSubCont = GetTextTest(DbReader, "IncTaxSubCont")
                        .SSPRec = GetTextTest(DbReader, "SSPRec")
                        .SMPRec = GetTextTest(DbReader, "SMPRec")
                        .SMPNIComp = GetTextTest(DbReader, "SMPNIComp")
                        .OSPPRec = GetTextTest(DbReader, "OSPPRec")
                        .OSPPNIComp = GetTextTest(DbReader, "OSPPNIComp")
                        .ASPPRec = GetTextTest(DbReader, "ASPPRec")
                        .ASPPNIComp = GetTextTest(DbReader, "ASPPNIComp")
                        .SAPRec = GetTextTest(DbReader, "SAPRec")
                        .SAPNIComp = GetTextTest(DbReader, "SAPNIComp")
                        .TotDedsFromNICs = GetTextTest(DbReader, "TotDedsFromNICs")
                        .NetNICs = GetTextTest(DbReader, "NetNICs")
                        .AmountDue = GetTextTest(DbReader, "AmountDue")
                        .SetOrigs()
                    End With
                Loop
            End If
            If Not DbReader Is Nothing AndAlso Not DbReader.IsClosed Then DbReader.Close()
            ' Unlike the NEST methods, the P32 methods always take and close the class's own
            ' connection.
            If Not Connection Is Nothing Then Connection.Close()
        Catch ex As Exception
            If Not DbReader Is Nothing AndAlso Not DbReader.IsClosed Then DbReader.Close()
            If Not Connection Is Nothing Then Connection.Close()
            MsgBox(ex.Message)
            Return Nothing
        End Try
        Return P32s
    End Function

    ''' <summary>
    ''' Deletes every P32 row belonging to the payroll, matched on P32s.payrollID. Returns True only
    ''' after the delete command ran; no connection or an exception leaves the result False.
    ''' </summary>
    Public Function DeleteP32s(ByVal payrollID As Long) As Boolean
        Dim Connection As OleDbConnection = Nothing
        DeleteP32s = False
        Try
            Connection = Me.Connection
            If Not Connection Is Nothing Then
                Dim SaveCmd As New OleDbCommand("DELETE * FROM P32s WHERE (((P32s.payrollID)=?));", Connection)
                SaveCmd.Parameters.AddWithValue("[PayrollID]", payrollID)
                SaveCmd.ExecuteNonQuery()
                If Not (Connection Is Nothing) Then Connection.Close()
                DeleteP32s = True
            End If
        Catch ex As Exception
            If Not (Connection Is Nothing) Then Connection.Close()
            MsgBox(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Loads the P32 row for payroll pID chosen by P32Rec with DT and MN, or prepares a new record
    ''' for that payroll, date and month when no row exists.
    ''' </summary>
    Public Function GetP32(ByVal pID As Long, ByVal DT As String, ByVal MN As Integer) As P32Rec
        Dim P32 As New P32Rec
        Dim Connection As OleDbConnection = Nothing
        Dim DbReader As OleDbDataReader = Nothing
        Try
            Connection = Me.Connection
            If Not Connection Is Nothing Then
                ' With pID of 0 or below no query runs and the freshly constructed P32Rec is
                ' returned untouched, without InitNew.
                If pID > 0 Then
                    DbReader = P32Rec(Connection, pID, DT, MN)
                    If DbReader.Read Then
                        With P32
                            .NewRec = False
                            .PayrollID = GetTextTest(DbReader, "payrollID")
                            .P32ID = GetTextTest(DbReader, "P32ID")
                            .MonthNo = GetTextTest(DbReader, "MonthNo")
                            .TYStartDate = GetTextTest(DbReader, "TYStartDate")
                            .PymtFromDt = GetTextTest(DbReader, "PymtFromDt")
                            .PymtToDt = GetTextTest(DbReader, "PymtToDt")
                            .PAYEIncTax = GetTextTest(DbReader, "PAYEIncTax")
                            .StudLoanDeds = GetTextTest(DbReader, "StudLoanDeds")
                            .GrossNICs = GetTextTest(DbReader, "GrossNICs")
                            .IncTaxSubCont = GetTextTest(DbReader, "IncTaxSubCont")
                            .SSPRec = GetTextTest(DbReader, "SSPRec")
                            .SMPRec = GetTextTest(DbReader, "SMPRec")
                            .SMPNIComp = GetTextTest(DbReader, "SMPNIComp")
                            .OSPPRec = GetTextTest(DbReader, "OSPPRec")
                            .OSPPNIComp = GetTextTest(DbReader, "OSPPNIComp")
                            .ASPPRec = GetTextTest(DbReader, "ASPPRec")
                            .ASPPNIComp = GetTextTest(DbReader, "ASPPNIComp")
                            .SAPRec = GetTextTest(DbReader, "SAPRec")
                            .SAPNIComp = GetTextTest(DbReader, "SAPNIComp")
                            .TotDedsFromNICs = GetTextTest(DbReader, "TotDedsFromNICs")
                            .NetNICs = GetTextTest(DbReader, "NetNICs")
                            .AmountDue = GetTextTest(DbReader, "AmountDue")
                            .SetOrigs()
                        End With
                    Else
                        ' A missing row yields a record set up by InitNew and flagged NewRec, so a
                        ' later SaveP32 inserts it instead of updating.
                        P32.InitNew(DT, MN, pID)
                        P32.NewRec = True
                    End If
                End If
                If Not DbReader Is Nothing AndAlso Not DbReader.IsClosed Then DbReader.Close()
            End If
            If Not Connection Is Nothing Then Connection.Close()
        Catch ex As Exception
            If Not DbReader Is Nothing AndAlso Not DbReader.IsClosed Then DbReader.Close()
            If Not Connection Is Nothing Then Connection.Close()
            ' After an error the message is shown and P32 is still returned in whatever state it
            ' had reached, unlike GetP32s, which returns Nothing.
            MsgBox(ex.Message)
        End Try
        Return P32
    End Function

    ''' <summary>
    ''' Inserts or updates one P32 row, choosing insert from P32.NewRec rather than from the ID
    ''' value.
    ''' </summary>
    Public Sub SaveP32(ByRef P32 As P32Rec, ByVal payrollID As Long)
        Dim Connection As OleDbConnection = Nothing
        Try
            Connection = Me.Connection
            If Not Connection Is Nothing Then
                Dim sb As New SQLBuilder
                sb.TableName = "P32s"
                sb.IDName = "P32ID"
                sb.IDValue = P32.P32ID
                sb.IsInsert = P32.NewRec
                With P32
                    ' Each Touched_ flag is OR'd with NewRec, so on an insert every column is
                    ' passed as changed, while an update sends only touched fields. The three date
                    ' fields go through AddD and the rest through AddN.
                    sb.AddN("PayrollID", .PayrollID, .Touched_PayrollID Or .NewRec)
                    sb.AddN("MonthNo", .MonthNo, .Touched_MonthNo Or .NewRec)
                    sb.AddD("TYStartDate", .TYStartDate, .Touched_TYStartDate Or .NewRec)
                    sb.AddD("PymtFromDt", .PymtFromDt, .Touched_PymtFromDt Or .NewRec)
                    sb.AddD("PymtToDt", .PymtToDt, .Touched_PymtToDt Or .NewRec)
                    sb.AddN("PAYEIncTax", .PAYEIncTax, .Touched_PAYEIncTax Or .NewRec)
                    sb.AddN("StudLoanDeds", .StudLoanDeds, .Touched_StudLoanDeds Or .NewRec)
                    sb.AddN("GrossNICs", .GrossNICs, .Touched_GrossNICs Or .NewRec)
                    sb.AddN("IncTaxSubCont", .IncTaxSubCont, .Touched_IncTaxSubCont Or .NewRec)
                    sb.AddN("SSPRec", .SSPRec, .Touched_SSPRec Or .NewRec)
                    sb.AddN("SMPRec", .SMPRec, .Touched_SMPRec Or .NewRec)
                    sb.AddN("SMPNIComp", .SMPNIComp, .Touched_SMPNIComp Or .NewRec)
                    sb.AddN("OSPPRec", .OSPPRec, .Touched_OSPPRec Or .NewRec)
                    sb.AddN("OSPPNIComp", .OSPPNIComp, .Touched_OSPPNIComp Or .NewRec)
                    sb.AddN("ASPPRec", .ASPPRec, .Touched_ASPPRec Or .NewRec)
                    sb.AddN("ASPPNIComp", .ASPPNIComp, .Touched_ASPPNIComp Or .NewRec)
                    sb.AddN("SAPRec", .SAPRec, .Touched_SAPRec Or .NewRec)
                    sb.AddN("SAPNIComp", .SAPNIComp, .Touched_SAPNIComp Or .NewRec)
                    sb.AddN("TotDedsFromNICs", .TotDedsFromNICs, .Touched_TotDedsFromNICs Or .NewRec)
                    sb.AddN("NetNICs", .NetNICs, .Touched_NetNICs Or .NewRec)
                    sb.AddN("AmountDue", .AmountDue, .Touched_AmountDue Or .NewRec)
                End With
                Dim SaveCmd As New OleDbCommand(sb.BuildStatement, Connection)
                ' An empty statement means nothing is executed, but NewRec is still cleared and
                ' SetOrigs still called below.
                If Not (SaveCmd.CommandText = "") Then
                    sb.SetParameters(SaveCmd)
                    SaveCmd.ExecuteNonQuery()
                    If sb.IsInsert Then
                        ' The value returned by Me(Connection) becomes the new P32ID, which
                        ' DeleteP32 needs later to find this row.
                        P32.P32ID = Me(Connection)
                    End If
                End If
                ' Clearing NewRec after the save makes the next SaveP32 on this object an update
                ' of the same row.
                P32.NewRec = False
                P32.SetOrigs()
                If Not (Connection Is Nothing) Then Connection.Close()
            End If
        Catch ex As Exception
            If Not (Connection Is Nothing) Then Connection.Close()
            MsgBox(ex.Message)
        End Try
        Exit Sub
    End Sub

    ''' <summary>
    ''' Deletes the single P32 row whose P32ID equals PR.P32ID.
    ''' </summary>
    Public Sub DeleteP32(ByRef PR As P32Rec, ByVal payrollID As Long)
        Dim fsError As System.IO.FileStream = Nothing, Connection As OleDbConnection = Nothing
        Try
        ' The inner Try closes the connection and shows any database error; the outer Try catches
        ' anything raised from that handling and does not report it.
        Try
            Connection = Me.Connection
            If Not Connection Is Nothing Then
                Dim SaveCmd As New OleDbCommand("DELETE * FROM P32s WHERE (((P32s.P32ID)=?));", Connection)
                SaveCmd.Parameters.AddWithValue("[P32ID]", PR.P32ID)
                SaveCmd.ExecuteNonQuery()
                If Not (Connection Is Nothing) Then Connection.Close()
            End If
        Catch ex As System.Exception
            If Not (Connection Is Nothing) Then Connection.Close()
            MsgBox(ex.Message)
        End Try
        Catch ex As Exception
            If Not (fsError Is Nothing) Then fsError.Close()
        End Try
        Exit Sub
    End Sub

#End Region

#End Region


End Class
