Imports Mono.Data.Sqlite
Imports Xunit

Public Class ConverterTests

    <Fact>
    Public Sub TakesBlankDatabaseWithAPayrollToVersion16()
        Dim D As String = PayrollDb.NewDataFiles()
        ' A payroll kept before version 15, with its details in plain columns.
        Using C As New SqliteConnection("Data Source=" & IO.Path.Combine(D, "Settings", "Database", "Blank Payrolls.mdb"))
            C.Open()
            Scalar(C, "INSERT INTO payrolls(payrollName, TaxRef, empName) VALUES('Acme', '123PA00045678', 'Acme Ltd')")
            ' A payment flexibly accessing pension rights, kept before version 5 named its payment type.
            Scalar(C, "INSERT INTO payments(employeeID, FlexiblyAccPensRight) VALUES(1, 1)")
        End Using
        Dim Db As String = PayrollDb.Upgrade(D)
        Dim PR As VELROLIXDataClasses.Payroll = Nothing
        PayrollDb.Within(Sub() PR = New AlveNia.DataConnection(Db, "secret").GetPayroll(1))
        Assert.Equal("123PA00045678", PR.TaxRef)
        Assert.Equal("Acme Ltd", PR.empName)
        Using C As New SqliteConnection("Data Source=" & Db)
            C.Open()
            Assert.Equal(16L, Scalar(C, "SELECT MAX(Number) FROM Version"))
            ' 14 to 15 moved the payroll details into Enc columns and dropped the plain ones.
            Assert.Equal("EncTaxRef", Scalar(C, "SELECT group_concat(name) FROM pragma_table_info('payrolls') WHERE name IN ('TaxRef', 'EncTaxRef')"))
            Assert.Equal("FLEXIDD", Scalar(C, "SELECT PaytTyp FROM payments"))
            ' 10 to 11 made the NEST tables with autonumber keys.
            Scalar(C, "INSERT INTO NESTEmployers(OrganizationName) VALUES('x')")
            Assert.Equal(1L, Scalar(C, "SELECT NESTEmployerID FROM NESTEmployers"))
        End Using
    End Sub

    <Fact>
    Public Sub FailedMoveOfThePayrollDetailsIsShownAndNotRecorded()
        Dim D As String = PayrollDb.NewDataFiles()
        ' A payroll table without one of the plain columns that 14 to 15 moves.
        PayrollDb.Exec(IO.Path.Combine(D, "Settings", "Database", "Blank Payrolls.mdb"), "ALTER TABLE payrolls DROP COLUMN Postcode")
        Dim OK As Boolean = True
        Assert.Equal(1, PayrollDb.Messages(Sub() OK = New LantaLio.Converter(D, False, "secret").BeginDBOnly()))
        Assert.False(OK)
        Using C As New SqliteConnection("Data Source=" & IO.Path.Combine(D, "Settings", "Database", "Payrolls.mdb"))
            C.Open()
            Assert.True(CLng(Scalar(C, "SELECT MAX(Number) FROM Version")) < 15)
        End Using
    End Sub

    Private Function Scalar(ByVal C As SqliteConnection, ByVal Sql As String) As Object
        Using Cmd As New SqliteCommand(Sql, C)
            Return Cmd.ExecuteScalar()
        End Using
    End Function

End Class
