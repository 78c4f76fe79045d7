''' <summary>
''' PAYE income tax by the exact percentage method, with the bands in TaxRates.xml (PAYEBands
''' for the UK, Scottish "S" and Welsh "C" regimes).
''' </summary>
Public Class CTaxCalc

    Private oRts As CNIRates

    Public Function InitXML(Optional ByRef P As String = "") As Boolean
        Dim strPath As String = P
        If strPath = "" Then
            strPath = XMLData.CombinePaths(My.Application.Info.DirectoryPath, "TaxRates.xml")
        End If
        oRts = New CNIRates
        Return oRts.LoadData(strPath)
    End Function

    ''' <summary>
    ''' Period is W, TW, FW (weeks) or M, Q, S, A (months); PeriodNo is the tax week or month of
    ''' the payment. On the cumulative basis the allowance and bands are those to date for
    ''' PeriodNo, and TaxThisPE is the tax due to date less TaxToDate (a refund when negative).
    ''' On the week 1 / month 1 basis (NonCum, or a W1/M1/X code) only this period's pay counts,
    ''' for the periods this payment covers (PC), or for WeekNoOverride weeks when given. K codes
    ''' take no more than half of this period's pay. TaxDueToDate returns the tax due on the
    ''' basis used; LastPeriodNo, the period of the previous payment, does not change the result.
    ''' </summary>
    Public Sub CalcPAYE(ByVal TaxCode As String, ByVal PayDate As Date, ByVal NonCum As Boolean, ByVal Period As String, ByVal PeriodNo As Integer,
                        ByVal PayToDate As Decimal, ByVal TaxToDate As Decimal, ByVal PayThisPE As Decimal, ByRef TaxDueToDate As Decimal,
                        ByRef TaxThisPE As Decimal, ByVal PC As Integer, ByVal WeekNoOverride As Integer, ByVal LastPeriodNo As Integer)
        Dim Code As String = UCase(Replace(Trim(TaxCode), " ", ""))
        Dim Regime As String = "UK"
        For Each Sfx As String In {"W1", "M1", "X"}
            If Code.Length > Sfx.Length AndAlso Code.EndsWith(Sfx) Then Code = Left(Code, Code.Length - Sfx.Length) : NonCum = True
        Next
        If Code.StartsWith("S") Or Code.StartsWith("C") Then Regime = Left(Code, 1) : Code = Mid(Code, 2)

        Dim Bands As Xml.XmlElement = oRts.GetNode("PAYEBands", PayDate, "[contains(concat(' ', @Regime, ' '), ' " & Regime & " ')]")
        If Bands Is Nothing Then Bands = oRts.GetNode("PAYEBands", PayDate, "[contains(concat(' ', @Regime, ' '), ' UK ')]")
        If Bands Is Nothing Then Call Constants_Renamed.NoXMLErr(Srcs.PAYE)

        ' Flat-rate codes: NT takes nothing, BR and D0 to D3 their one rate on all of this pay.
        If Code = "NT" Or Code = "BR" Or (Code Like "D#" And Bands.HasAttribute(Code)) Then
            TaxDueToDate = IIf(Code = "NT", 0, Int(PayThisPE * oRts.GetValue(Bands, Code)) / 100)
            TaxThisPE = TaxDueToDate
            Return
        End If

        Dim PerYear As Integer, Mult As Integer
        Select Case UCase(Period)
            Case "TW" : PerYear = 52 : Mult = 2
            Case "FW" : PerYear = 52 : Mult = 4
            Case "M" : PerYear = 12 : Mult = 1
            Case "Q" : PerYear = 12 : Mult = 3
            Case "S" : PerYear = 12 : Mult = 6
            Case "A" : PerYear = 12 : Mult = 12
            Case Else : PerYear = 52 : Mult = 1
        End Select
        Dim Units As Integer, Pay As Decimal
        If NonCum Then
            Units = IIf(WeekNoOverride > 0, WeekNoOverride, Mult * IIf(PC > 0, PC, 1))
            Pay = PayThisPE
        Else
            Units = IIf(PeriodNo > 0, PeriodNo, Mult)
            Pay = PayToDate + PayThisPE
        End If

        ' The allowance (or K code addition) is code x 10 + 9 a year, shared to the penny (up)
        ' per period; taxable pay is then cut to the whole pound.
        Dim IsK As Boolean = Code.StartsWith("K")
        Dim Num As String = IIf(IsK, Mid(Code, 2), Code)
        Num = Left(Num, Len(Num) - IIf(Num Like "*[A-Z]", 1, 0))
        Dim Adjust As Decimal = 0
        If IsNumeric(Num) AndAlso CInt(Num) > 0 Then Adjust = -Int(-(CInt(Num) * 10 + 9) / PerYear * 100) / 100 * Units
        Dim Taxable As Decimal = Int(IIf(IsK, Pay + Adjust, Pay - Adjust))
        If Taxable < 0 Then Taxable = 0

        ' Each band's limit to date is the annual limit shared out, rounded up to the pound; the
        ' tax on each band is cut to the penny.
        Dim Due As Decimal = 0, Lower As Decimal = 0, Upper As Decimal
        For Each B As Xml.XmlElement In Bands.GetElementsByTagName("Band", "TaxRates.xsd")
            Upper = IIf(B.HasAttribute("Limit"), -Int(-oRts.GetValue(B, "Limit") * Units / PerYear), Decimal.MaxValue)
            If Taxable > Lower Then Due += Int((Math.Min(Taxable, Upper) - Lower) * oRts.GetValue(B, "Rate")) / 100
            Lower = Upper
        Next
        TaxDueToDate = Due
        TaxThisPE = IIf(NonCum, Due, Due - TaxToDate)
        If IsK AndAlso TaxThisPE > PayThisPE / 2 Then TaxThisPE = Int(PayThisPE * 50) / 100
    End Sub

End Class
