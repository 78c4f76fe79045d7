Imports System.Xml

''' <summary>
''' The NI thresholds and band rates held in TaxRates.xml (namespace "TaxRates.xsd"). Each
''' NIThresholds and NIRates element covers StartDate to EndDate, both inclusive; the first one
''' holding a date wins. Thresholds are annual pounds, rates are percentages.
''' </summary>
Friend Class CNIRates

    Public ProRata As Boolean
    Public TW2 As Int16

    Private Doc As XmlDocument
    Private NS As XmlNamespaceManager

    Public Function LoadData(ByVal Path As String) As Boolean
        Doc = Nothing
        If Path = "" OrElse Not IO.File.Exists(Path) Then Return False
        Doc = New XmlDocument
        Doc.Load(Path)
        NS = New XmlNamespaceManager(Doc.NameTable)
        NS.AddNamespace("n", "TaxRates.xsd")
        Return True
    End Function

    Friend Function GetNode(ByVal Name As String, ByVal Dt As Date, Optional ByVal Filter As String = "") As XmlElement
        If Doc Is Nothing Then Return Nothing
        For Each N As XmlElement In Doc.SelectNodes("n:VELROLIXTaxRates/n:Rates/n:" & Name & Filter, NS)
            If CDate(N.GetAttribute("StartDate")) <= Dt.Date AndAlso CDate(N.GetAttribute("EndDate")) >= Dt.Date Then Return N
        Next
        Return Nothing
    End Function

    Friend Function GetValue(ByVal N As XmlElement, ByVal Attr As String) As Decimal
        If N Is Nothing OrElse Not N.HasAttribute(Attr) Then Return 0
        Return Decimal.Parse(N.GetAttribute(Attr), Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' 0 when the file lacks either the thresholds or the band rates for the date.
    ''' </summary>
    Public Function HasNIRates(ByVal Dt As Date) As Integer
        If GetNode("NIThresholds", Dt) Is Nothing OrElse GetNode("NIRates", Dt) Is Nothing Then Return 0
        Return 1
    End Function

    Public Function BandLEL(ByVal Dt As Date) As Decimal
        Return GetValue(GetNode("NIThresholds", Dt), "LEL")
    End Function

    ''' <summary>
    ''' Directors on an annual earnings period use PTDir where the year has one.
    ''' </summary>
    Public Function BandPT(ByVal Dt As Date, ByVal IsDir As Boolean) As Decimal
        Dim N As XmlElement = GetNode("NIThresholds", Dt)
        If IsDir AndAlso N IsNot Nothing AndAlso N.HasAttribute("PTDir") Then Return GetValue(N, "PTDir")
        Return GetValue(N, "PT")
    End Function

    Public Function BandST(ByVal Dt As Date) As Decimal
        Return GetValue(GetNode("NIThresholds", Dt), "ST")
    End Function

    Public Function BandUAP(ByVal Dt As Date) As Decimal
        Return GetValue(GetNode("NIThresholds", Dt), "UAP")
    End Function

    Public Function BandFUST(ByVal Dt As Date) As Decimal
        Return GetValue(GetNode("NIThresholds", Dt), "FUST")
    End Function

    Public Function BandUEL(ByVal Dt As Date) As Decimal
        Return GetValue(GetNode("NIThresholds", Dt), "UEL")
    End Function

    ''' <summary>
    ''' The rate of one band for a letter: attribute eme/emr + band, or emeDir + band for a
    ''' director where the period has one. A letter or band the file does not list pays 0.
    ''' </summary>
    Private Function Rate(ByVal Dt As Date, ByVal NILetter As String, ByVal Who As String, ByVal Band As String, ByVal IsDir As Boolean) As Decimal
        Dim N As XmlElement = GetNode("NIRates", Dt)
        If N Is Nothing Then Return 0
        Dim L As XmlElement = N.SelectSingleNode("n:Letter[@ID='" & UCase(Trim(NILetter)).Replace("'", "") & "']", NS)
        If IsDir AndAlso L IsNot Nothing AndAlso L.HasAttribute(Who & "Dir" & Band) Then Return GetValue(L, Who & "Dir" & Band)
        Return GetValue(L, Who & Band)
    End Function

    Public Function emeBandB(ByVal Dt As Date, ByVal NILetter As String, ByVal IsDir As Boolean) As Decimal
        Return Rate(Dt, NILetter, "eme", "B", IsDir)
    End Function
    Public Function emeBandC(ByVal Dt As Date, ByVal NILetter As String, ByVal IsDir As Boolean) As Decimal
        Return Rate(Dt, NILetter, "eme", "C", IsDir)
    End Function
    Public Function emeBandD(ByVal Dt As Date, ByVal NILetter As String, ByVal IsDir As Boolean) As Decimal
        Return Rate(Dt, NILetter, "eme", "D", IsDir)
    End Function
    Public Function emeBandE(ByVal Dt As Date, ByVal NILetter As String, ByVal IsDir As Boolean) As Decimal
        Return Rate(Dt, NILetter, "eme", "E", IsDir)
    End Function
    Public Function emeBandF(ByVal Dt As Date, ByVal NILetter As String, ByVal IsDir As Boolean) As Decimal
        Return Rate(Dt, NILetter, "eme", "F", IsDir)
    End Function

    Public Function emrBandB(ByVal Dt As Date, ByVal NILetter As String) As Decimal
        Return Rate(Dt, NILetter, "emr", "B", False)
    End Function
    Public Function emrBandC(ByVal Dt As Date, ByVal NILetter As String) As Decimal
        Return Rate(Dt, NILetter, "emr", "C", False)
    End Function
    Public Function emrBandD(ByVal Dt As Date, ByVal NILetter As String) As Decimal
        Return Rate(Dt, NILetter, "emr", "D", False)
    End Function
    Public Function emrBandE(ByVal Dt As Date, ByVal NILetter As String) As Decimal
        Return Rate(Dt, NILetter, "emr", "E", False)
    End Function
    Public Function emrBandF(ByVal Dt As Date, ByVal NILetter As String) As Decimal
        Return Rate(Dt, NILetter, "emr", "F", False)
    End Function

End Class
