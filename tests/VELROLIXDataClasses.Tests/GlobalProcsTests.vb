Imports System.Globalization
Imports System.Security.Cryptography
Imports System.Threading
Imports Xunit
Imports VELROLIXDataClasses

Public Class GlobalProcsTests

    Public Sub New()
        ' xUnit builds a new instance for each test, so every test runs under en-GB: "05/04/2024"
        ' reads as 5 April, and amounts use a comma for thousands and a point for decimals.
        Thread.CurrentThread.CurrentCulture = New CultureInfo("en-GB")
    End Sub

    <Fact>
    Public Sub DatesGoToTheDatabaseAsIsoText()
        Assert.Equal("2024-04-05", FormatXD(New Date(2024, 4, 5, 13, 30, 0)))
        ' Both Date and string inputs reduce to the date only; empty text and DBNull give "".
        Assert.Equal("2024-04-05", FormatXD("05/04/2024"))
        Assert.Equal("", FormatXD(""))
        Assert.Equal("", FormatXD(DBNull.Value))
        Assert.Equal("2024-04-05T13:30:00", FormatXDT(New Date(2024, 4, 5, 13, 30, 0)))
        Assert.Equal("05/04/2024", FormatD("2024-04-05"))
    End Sub

    <Fact>
    Public Sub AmountsFormatAndAddAsText()
        ' FormatC groups thousands while FormatC2 does not; text that is not a number passes
        ' through FormatC2 unchanged.
        Assert.Equal("1,234.50", FormatC("1234.5"))
        Assert.Equal("", FormatC(""))
        Assert.Equal("1234.50", FormatC2(1234.5D))
        Assert.Equal("n/a", FormatC2("n/a"))
        ' The P60 order: PFTD into this employment, then previous employment into the year.
        Dim ThisEmp As String = FormatC2(AddVString("1200.00", "8000.00"))
        Assert.Equal("9200.00", ThisEmp)
        Assert.Equal("14200.00", FormatC2(AddVString("5000.00", ThisEmp)))
        Assert.Equal("8000.00", FormatC2(AddVString("", "8000")))
        ' Text that does not parse gives 0, and "12.5" through CDecI also gives 0 rather than 12
        ' or 13.
        Assert.Equal(0D, CDecS("abc"))
        Assert.Equal(0, CDecI("12.5"))
    End Sub

    <Fact>
    Public Sub TaxYearRunsFromSixthAprilToFifth()
        ' 5 April belongs to the year that began the previous 6 April, and the end date drops the
        ' time of day.
        Assert.Equal(New Date(2023, 4, 6), GetTaxYrStartDate(New Date(2024, 4, 5)))
        Assert.Equal(New Date(2024, 4, 6), GetTaxYrStartDate(New Date(2024, 4, 6)))
        Assert.Equal(New Date(2024, 4, 5), GetTaxYrEndDate(New Date(2024, 4, 5, 18, 0, 0)))
        Assert.Equal(New Date(2025, 4, 5), GetTaxYrEndDate(New Date(2024, 4, 6)))
        Dim SD, ED As Date
        ' 31 January 2025 falls in the year from 2024-04-06 to 2025-04-05.
        GetTaxYrDate(New Date(2025, 1, 31), SD, ED)
        Assert.Equal(New Date(2024, 4, 6), SD)
        Assert.Equal(New Date(2025, 4, 5), ED)
    End Sub

    <Fact>
    Public Sub StoredFlagsAndKeysReadBack()
        For Each S In {"1", "-1", "True", "yes", "Y"}
            Assert.True(SToB(S), S)
        Next
        For Each S In {"0", "False", "", "N"}
            Assert.False(SToB(S), S)
        Next
        Assert.Equal(42L, CLongS("42"))
        Assert.Equal(0L, CLongS(""))
        ' The separator is added only between two non-empty parts; AddString appends ByRef into
        ' its first argument.
        Assert.Equal("564/A564", AddStrings("564", "A564", "/"))
        Assert.Equal("A564", AddStrings("", "A564", "/"))
        Dim N As String = "Smith"
        AddString(N, "John", ", ")
        Assert.Equal("Smith, John", N)
    End Sub

    <Fact>
    Public Sub EncryptorRoundTripsAndRefusesAnotherPassword()
        Dim E As New Encryptor
        Dim C1 As String = E.EncryptString("123/AB45678", "pw")
        Dim C2 As String = E.EncryptString("123/AB45678", "pw")
        Assert.NotEqual("123/AB45678", C1)
        ' The same text and password give different ciphertexts, yet a new Encryptor decrypts
        ' them, so nothing but the password must be kept beside the ciphertext.
        Assert.NotEqual(C1, C2)
        Assert.Equal("123/AB45678", E.DecryptString(C1, "pw"))
        Assert.Equal("123/AB45678", New Encryptor().DecryptString(C2, "pw"))
        ' A wrong password throws a CryptographicException or a subtype, rather than returning
        ' wrong text.
        Assert.ThrowsAny(Of CryptographicException)(Function() E.DecryptString(C1, "other"))
        Assert.Equal("", E.EncryptString("", "pw"))
        Assert.Equal("", E.DecryptString("", "pw"))
    End Sub

    <Fact>
    Public Sub OnlyChangedFieldsCountAsTouched()
        Dim P As New Payroll
        ' InitNew leaves every Touched flag false; a flag turns true when its field is changed,
        ' and SetOrigs makes the current values the baseline again.
        P.InitNew(False)
        Assert.False(P.Touched_payrollName)
        P.payrollName = "Weekly"
        Assert.True(P.Touched_payrollName)
        Assert.False(P.Touched_TaxRef)
        P.SetOrigs()
        Assert.False(P.Touched_payrollName)
    End Sub

End Class
