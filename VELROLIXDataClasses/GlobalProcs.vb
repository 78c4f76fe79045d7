''' <summary>
''' Conversions and formats shared by the database layer, the importers and the programs. Dates
''' go to the database and the XML as "yyyy-MM-dd" (FormatXD) or "yyyy-MM-ddTHH:mm:ss" (FormatXDT);
''' money is shown as "#,##0.00" (FormatC) or sent as "0.00" (FormatC2). The CxxS/CDecx converters
''' give 0 for text they cannot read. The UK tax year runs from 6 April to 5 April.
''' </summary>
Public Module GlobalProcs

    ''' <summary>
    ''' A date, or text that reads as one, as "yyyy-MM-dd"; anything else (Nothing, DBNull, "",
    ''' text that is not a date) gives "".
    ''' </summary>
    Public Function FormatXD(ByVal D As Object) As String
        If IsDate(D) Then Return Format(CDate(D), "yyyy-MM-dd")
        Return ""
    End Function

    ''' <summary>
    ''' As FormatXD, with the time: "yyyy-MM-ddTHH:mm:ss".
    ''' </summary>
    Public Function FormatXDT(ByVal D As Object) As String
        If IsDate(D) Then Return Format(CDate(D), "yyyy-MM-ddTHH:mm:ss")
        Return ""
    End Function

    ''' <summary>
    ''' Numeric text (or a number) as a Long, rounded as CLng rounds; anything else gives 0.
    ''' </summary>
    Public Function CLongS(ByVal S As Object) As Long
        If IsNumeric(S) Then Return CLng(S)
        Return 0
    End Function

    Public Function CIntS(ByVal S As Object) As Integer
        If IsNumeric(S) Then Return CInt(S)
        Return 0
    End Function

    ''' <summary>
    ''' The CDec* converters parse with the current culture. Text that does not parse gives 0. CDecI
    ''' and CDecL take whole numbers only, so "12.5" gives 0.
    ''' </summary>
    Public Function CDecS(ByVal S As String) As Decimal
        Dim D As Decimal
        If Decimal.TryParse(S, D) Then Return D
        Return 0
    End Function

    Public Function CDecI(ByVal S As String) As Integer
        Dim I As Integer
        If Integer.TryParse(S, I) Then Return I
        Return 0
    End Function

    Public Function CDecL(ByVal S As String) As Long
        Dim L As Long
        If Long.TryParse(S, L) Then Return L
        Return 0
    End Function

    ''' <summary>
    ''' Case-insensitive: "1", "-1" (a Jet yes), "TRUE", "YES", "T" and "Y" are True; anything
    ''' else, "" included, is False.
    ''' </summary>
    Public Function SToB(ByVal S As String) As Boolean
        Select Case UCase(S)
            Case "1", "-1", "TRUE", "YES", "T", "Y"
                Return True
        End Select
        Return False
    End Function

    Public Function FormatC(ByVal D As Decimal) As String
        Return Format(D, "#,##0.00")
    End Function

    ''' <summary>
    ''' "" stays ""; other text that is not a number gives "0.00".
    ''' </summary>
    Public Function FormatC(ByVal D As String) As String
        If D = "" Then Return ""
        Return FormatC(CDecS(D))
    End Function

    Public Function FormatC2(ByVal D As Decimal) As String
        Return Format(D, "0.00")
    End Function

    ''' <summary>
    ''' Text that is not a number comes back unchanged.
    ''' </summary>
    Public Function FormatC2(ByVal D As String) As String
        Dim Bf As Decimal
        If Decimal.TryParse(D, Bf) Then Return FormatC2(Bf)
        Return D
    End Function

    Public Function FormatD(ByVal D As Date) As String
        Return Format(D, "dd/MM/yyyy")
    End Function

    ''' <summary>
    ''' "" stays ""; other text that is not a date makes CDate throw.
    ''' </summary>
    Public Function FormatD(ByVal D As String) As String
        If D = "" Then Return ""
        Return FormatD(CDate(D))
    End Function

    ''' <summary>
    ''' A National Insurance number as sent: spaces removed, upper case ("ab 12 34 56 c" gives
    ''' "AB123456C").
    ''' </summary>
    Public Function FormatNI(ByVal S As String) As String
        Return UCase(Replace(S, " ", ""))
    End Function

    ''' <summary>
    ''' 6 April of the tax year holding Dt: 5 April 2024 gives 6 April 2023, 6 April 2024 gives itself.
    ''' </summary>
    Public Function GetTaxYrStartDate(ByVal Dt As Date) As Date
        Dim SD As New Date(Dt.Year, 4, 6)
        If SD > Dt.Date Then SD = SD.AddYears(-1)
        Return SD
    End Function

    ''' <summary>
    ''' 5 April that ends the tax year holding Dt: 5 April 2024 gives itself, 6 April 2024 gives 5
    ''' April 2025.
    ''' </summary>
    Public Function GetTaxYrEndDate(ByVal Dt As Date) As Date
        Dim ED As New Date(Dt.Year, 4, 5)
        If ED < Dt.Date Then ED = ED.AddYears(1)
        Return ED
    End Function

    ''' <summary>
    ''' Both ends of the tax year holding Dt.
    ''' </summary>
    Public Sub GetTaxYrDate(ByVal Dt As Date, ByRef TYSD As Date, ByRef TYED As Date)
        TYSD = GetTaxYrStartDate(Dt)
        TYED = GetTaxYrEndDate(Dt)
    End Sub

    ''' <summary>
    ''' Appends V to S, with Sep between them only when both are non-empty.
    ''' </summary>
    Public Sub AddString(ByRef S As String, ByVal V As String, ByVal Sep As String)
        S = AddStrings(S, V, Sep)
    End Sub

    ''' <summary>
    ''' S1 and S2 joined by Sep (a line break unless given), Sep only when both are non-empty:
    ''' "564", "A564", "/" gives "564/A564"; "", "A564", "/" gives "A564".
    ''' </summary>
    Public Function AddStrings(ByVal S1 As String, ByVal S2 As String, Optional ByVal Sep As String = vbCrLf) As String
        If S1 <> "" And S2 <> "" Then Return S1 & Sep & S2
        Return S1 & S2
    End Function

    ''' <summary>
    ''' The sum of two amounts held as text, as text; text that is not a number counts as 0.
    ''' </summary>
    Public Function AddVString(ByVal V1 As String, ByVal V2 As String) As String
        Return CStr(CDecS(V1) + CDecS(V2))
    End Function

    ''' <summary>
    ''' Typed IIf: only the chosen value's type comes back, so IIf(B, "1", "") is a String.
    ''' </summary>
    Public Function IIf(Of T)(ByVal B As Boolean, ByVal TruePart As T, ByVal FalsePart As T) As T
        If B Then Return TruePart
        Return FalsePart
    End Function

End Module
