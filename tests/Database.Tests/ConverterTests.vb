Imports Mono.Data.Sqlite
Imports Xunit

Public Class ConverterTests

    <Fact>
    Public Sub TakesBlankDatabaseToVersion16()
        Using C As New SqliteConnection("Data Source=" & PayrollDb.Upgraded())
            C.Open()
            Assert.Equal(16L, Scalar(C, "SELECT MAX(Number) FROM Version"))
            ' 14 to 15 moved the payroll details into Enc columns and dropped the plain ones.
            Assert.Equal("EncTaxRef", Scalar(C, "SELECT group_concat(name) FROM pragma_table_info('payrolls') WHERE name IN ('TaxRef', 'EncTaxRef')"))
            ' 10 to 11 made the NEST tables with autonumber keys.
            Scalar(C, "INSERT INTO NESTEmployers(OrganizationName) VALUES('x')")
            Assert.Equal(1L, Scalar(C, "SELECT NESTEmployerID FROM NESTEmployers"))
        End Using
    End Sub

    Private Function Scalar(ByVal C As SqliteConnection, ByVal Sql As String) As Object
        Using Cmd As New SqliteCommand(Sql, C)
            Return Cmd.ExecuteScalar()
        End Using
    End Function

End Class
