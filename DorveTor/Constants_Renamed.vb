Public Module Constants_Renamed

    ''' <summary>
    ''' The kinds of rates TaxRates.xml holds, named in the error raised when a date has none.
    ''' </summary>
    Public Enum Srcs
        NI
        PAYE
        SL
        DEA
    End Enum

    ''' <summary>
    ''' Raised when TaxRates.xml holds no rates of the given kind for the date being calculated.
    ''' </summary>
    Public Sub NoXMLErr(ByVal Src As Srcs)
        Throw New ApplicationException("The rates file (TaxRates.xml) holds no " & Src.ToString & " rates for this date.")
    End Sub

End Module
