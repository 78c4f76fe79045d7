Imports Xunit

Public Class NICalcsTests

    Private Shared Function Calc(ByVal PayDate As Date, ByVal Pay As Decimal, ByVal Letter As String, ByVal Freq As String,
                                 ByRef EmeConts As Decimal, ByRef EmrConts As Decimal) As CNICalcs
        Dim NI As New CNICalcs
        Assert.True(NI.InitXML(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TaxRates.xml")))
        Dim LEL, LELtoST, LELtoPT, PTtoUEL, PTtoFUST, FUSTtoUEL, OverUEL As Decimal
        NI.NICalcs(PayDate, Pay, Letter, Freq, LEL, LELtoST, LELtoPT, PTtoUEL, PTtoFUST, FUSTtoUEL, OverUEL, EmrConts, EmeConts, 1, False)
        Return NI
    End Function

    ' Expected figures are worked by hand from the published UK thresholds and rates:
    ' 2019-20 monthly (2016 regime): PT = ST = 719, 1281 x 12% and x 13.8%.
    ' 2021-22 weekly (2020 regime): ST 170, PT 184, UEL 967; 783 x 12% + 33 x 2%, 830 x 13.8%.
    ' 2024-25 monthly (2022 regime): ST 758, PT 1048; 1952 x 8%, 2242 x 13.8%.
    ' 2024-25 monthly, freeport letter F: employer pays only above the FUST of 2083, 917 x 13.8%.
    ' 2025-26 monthly: ST 417, employer 15%: 2583 x 15%.
    <Theory>
    <InlineData("2019-05-31", 2000, "A", "Monthly", 153.72, 176.78)>
    <InlineData("2021-06-04", 1000, "A", "Weekly", 94.62, 114.54)>
    <InlineData("2024-06-28", 3000, "A", "Monthly", 156.16, 309.4)>
    <InlineData("2024-06-28", 3000, "F", "Monthly", 156.16, 126.55)>
    <InlineData("2025-06-30", 3000, "A", "Monthly", 156.16, 387.45)>
    Public Sub NICalcsGivesEmployeeAndEmployerNIForEachRegime(PayDate As String, Pay As Decimal, Letter As String, Freq As String,
                                                              Eme As Decimal, Emr As Decimal)
        Dim EmeConts, EmrConts As Decimal
        Calc(Date.Parse(PayDate, Globalization.CultureInfo.InvariantCulture), Pay, Letter, Freq, EmeConts, EmrConts)
        Assert.Equal(Eme, EmeConts)
        Assert.Equal(Emr, EmrConts)
    End Sub

    <Fact>
    Public Sub NICalcsRefusesADateTheRatesFileDoesNotCover()
        Dim EmeConts, EmrConts As Decimal
        Assert.Throws(Of ApplicationException)(Sub() Calc(#4/6/2015#, 1000, "A", "Monthly", EmeConts, EmrConts))
    End Sub

End Class
