Imports Xunit

Public Class StatutoryCalcsTests

    Private Shared ReadOnly RatesFile As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TaxRates.xml")

    ' Worked by hand for 2025-26, monthly pay of 3000 in month 1 unless said:
    ' 1257L: allowance 12579 / 12 = 1048.25, taxable 1951 at 20% = 390.20.
    ' Month 2, cumulative, 3000 and 390.20 before: taxable 3903 at 20% = 780.60, less 390.20.
    ' 1257L M1 in month 6 with earlier pay: taxed as month 1.
    ' S1257L: 236 at 19%, 1008 at 20%, 707 at 21% = 394.91.
    ' K500 on 200: 617 at 20% = 123.40, held to half the pay, 100.
    ' BR: 20% of 1000.
    <Theory>
    <InlineData("1257L", 1, 0, 0, 3000, 390.2)>
    <InlineData("1257L", 2, 3000, 390.2, 3000, 390.4)>
    <InlineData("1257L M1", 6, 15000, 1951, 3000, 390.2)>
    <InlineData("S1257L", 1, 0, 0, 3000, 394.91)>
    <InlineData("K500", 1, 0, 0, 200, 100)>
    <InlineData("BR", 1, 0, 0, 1000, 200)>
    Public Sub CalcPAYEGivesTheTaxForTheCode(Code As String, MonthNo As Integer, PayToDate As Decimal, TaxToDate As Decimal, Pay As Decimal, Tax As Decimal)
        Dim T As New CTaxCalc
        Assert.True(T.InitXML(RatesFile))
        Dim Due, ThisPE As Decimal
        T.CalcPAYE(Code, #6/30/2025#, False, "M", MonthNo, PayToDate, TaxToDate, Pay, Due, ThisPE, 1, 0, 0)
        Assert.Equal(Tax, ThisPE)
    End Sub

    ' Plan 1: 3000 - 26065 / 12 (2172.08) = 827.92 at 9% = 74; plan 2: 3000 - 2372.50 at 9% = 56.
    <Theory>
    <InlineData("01", 74)>
    <InlineData("2", 56)>
    Public Sub SLCalcsTakesThePlansRateAboveItsThreshold(Plan As String, Deduction As Decimal)
        Dim NI As New CNICalcs
        NI.InitXML(RatesFile)
        Assert.Equal(Deduction, NI.SLCalcs(#6/30/2025#, 3000, "Monthly", 1, Plan))
    End Sub

    ' 1500 a month lies in 1160.01-1615: 11% (higher rate 22%); 600 a fortnight is 300 a week, 11%.
    <Theory>
    <InlineData(1500, "MONTHLY", "NormalRate", 165)>
    <InlineData(1500, "MONTHLY", "HigherRate", 330)>
    <InlineData(600, "FORTNIGHTLY", "NormalRate", 66)>
    Public Sub CalcDEADedsTakesTheTablesPercentage(Net As Decimal, Freq As String, Rate As String, Deduction As Decimal)
        Dim D As New cDEACalc
        D.InitXML(RatesFile)
        Assert.Equal(Deduction, D.CalcDEADeds(#6/30/2025#, Net, Freq, 1, Rate))
    End Sub

End Class
