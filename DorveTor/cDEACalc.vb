''' <summary>
''' Direct Earnings Attachment deductions (DWP): a percentage of the net earnings of the payment,
''' chosen from the daily, weekly or monthly table in TaxRates.xml by the earnings for one day,
''' week or month. Fortnightly and four-weekly pay use the weekly table, quarterly, six-monthly
''' and annual pay the monthly one.
''' </summary>
Public Class cDEACalc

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
    ''' Rate is "NormalRate" or "HigherRate"; any other rate deducts nothing.
    ''' </summary>
    Public Function CalcDEADeds(ByVal Dt As Date, ByVal NetEarnings As Decimal, ByVal Freq As String, ByVal PC As Integer, ByVal Rate As String) As Decimal
        Dim Table As String, Units As Integer
        Select Case UCase(Freq)
            Case "WEEKLY" : Table = "WEEKLY" : Units = 1
            Case "FORTNIGHTLY" : Table = "WEEKLY" : Units = 2
            Case "4 WEEKLY" : Table = "WEEKLY" : Units = 4
            Case "QUARTERLY" : Table = "MONTHLY" : Units = 3
            Case "6 MONTHLY" : Table = "MONTHLY" : Units = 6
            Case "ANNUALLY" : Table = "MONTHLY" : Units = 12
            Case "DAILY" : Table = "DAILY" : Units = 1
            Case Else : Table = "MONTHLY" : Units = 1
        End Select
        If Rate <> "NormalRate" And Rate <> "HigherRate" Then Return 0
        If NetEarnings <= 0 Then Return 0

        Dim T As Xml.XmlElement = oRts.GetNode("DEABands", Dt, "[@Freq='" & Table & "']")
        If T Is Nothing Then Call Constants_Renamed.NoXMLErr(Srcs.DEA)
        Dim PerUnit As Decimal = NetEarnings / (Units * IIf(PC > 0, PC, 1))
        Dim Pct As Decimal = 0
        For Each B As Xml.XmlElement In T.GetElementsByTagName("Band", "TaxRates.xsd")
            Pct = oRts.GetValue(B, Rate)
            If B.HasAttribute("UpTo") AndAlso PerUnit > oRts.GetValue(B, "UpTo") Then Continue For
            Exit For
        Next
        Return Int(NetEarnings * Pct) / 100
    End Function

End Class
