' Collects column-name and value pairs for one table row and turns them into a parameterised OleDb
' INSERT or UPDATE; FullDataItem separately flattens a record of payment fields into one CSV line.
' Callers set TableName and choose insert or update mode, setting IDName and IDValue for an
' update. They add fields through the Add methods, which normalise each value to a string. They
' then call BuildStatement or BuildStatement2 for the command text and SetParameters on the same
' command. The builders and SetParameters walk the shared arrays in the same order and skip empty
' names, so each ? placeholder meets its own parameter.
Imports VELROLIXDataClasses

''' <summary>
''' One builder holds the fields for a single statement; no member here clears the arrays, so a new
''' row needs a new instance.
''' </summary>
Class SQLBuilder

    Private _TableName As String
    ''' <summary>
    ''' IDName and IDValue are read only in update mode, for the WHERE clause and its trailing
    ''' parameter.
    ''' </summary>
    Private _IDName As String = ""
    Private _IDValue As String = ""
    ''' <summary>
    ''' Stays Nothing until the first Add, and Count, the indexers and the builders all treat
    ''' Nothing as no fields.
    ''' </summary>
    Private _Names() As String = Nothing
    ''' <summary>
    ''' Always the same length as _Names, because every Add method resizes both arrays in one ReDim.
    ''' </summary>
    Private _Values() As String
    ''' <summary>
    ''' A new builder starts in insert mode.
    ''' </summary>
    Private _IsInsert As Boolean = True

    Property TableName() As String
        Get
            Return (_TableName)
        End Get
        Set(ByVal Value As String)
            _TableName = Value
        End Set
    End Property

    Property IDName() As String
        Get
            Return (_IDName)
        End Get
        Set(ByVal Value As String)
            _IDName = Value
        End Set
    End Property

    Property IDValue() As String
        Get
            Return (_IDValue)
        End Get
        Set(ByVal Value As String)
            _IDValue = Value
        End Set
    End Property

    Property IsInsert() As Boolean
        Get
            Return _IsInsert
        End Get
        Set(ByVal Value As Boolean)
            _IsInsert = Value
        End Set
    End Property

    ''' <summary>
    ''' This is the inverse view of the same flag, so setting IsUpdate to True is the same as
    ''' setting IsInsert to False.
    ''' </summary>
    Property IsUpdate() As Boolean
        Get
            Return Not _IsInsert
        End Get
        Set(ByVal Value As Boolean)
            _IsInsert = Not Value
        End Set
    End Property

    ''' <summary>
    ''' The default indexer returns an empty string instead of throwing when out of range, so index
    ''' 5 on a three-field builder gives "".
    ''' </summary>
    Default ReadOnly Property Name(ByVal i As Integer) As Object
        Get
            If (_Names Is Nothing OrElse i < 0 OrElse i > UBound(_Names)) Then
                Return ("")
            Else
                Return (_Names(i))
            End If
        End Get
    End Property

    ReadOnly Property Value(ByVal i As Integer) As Object
        Get
            If (_Values Is Nothing OrElse i < 0 OrElse i > UBound(_Values)) Then
                Return ("")
            Else
                Return (_Values(i))
            End If
        End Get
    End Property

    ReadOnly Property Count() As Integer
        Get
            If _Names Is Nothing Then
                Return (0)
            Else
                ' UBound is the last index, so three added fields give UBound 2 and a count of 3.
                Return (UBound(_Names) + 1)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Stores V unchanged; when Touched is False nothing is appended, so that field is left out of
    ''' the statement and an UPDATE leaves its column as it was.
    ''' </summary>
    Sub Add(ByVal N As String, ByVal V As String, ByVal Touched As Boolean)

        If Touched Then
            Dim i As Integer = 0

            If _Names IsNot Nothing Then
                i = UBound(_Names) + 1
            End If
            ' The first Add gives i = 0 and one-element arrays; later ones extend both arrays by
            ' one and keep the pairs aligned.
            ReDim Preserve _Names(i), _Values(i)
            _Names(i) = N
            _Values(i) = V
        End If

    End Sub

    ''' <summary>
    ''' Whatever SToB makes of the text decides between "1" and "0".
    ''' </summary>
    Sub AddB(ByVal N As String, ByVal V As String, ByVal Touched As Boolean)

        If Touched Then
            Dim i As Integer = 0

            If _Names IsNot Nothing Then
                i = UBound(_Names) + 1
            End If
            ReDim Preserve _Names(i), _Values(i)
            _Names(i) = N
            If SToB(V) Then
                _Values(i) = "1"
            Else
                _Values(i) = "0"
            End If
        End If

    End Sub

    ''' <summary>
    ''' Unlike AddB, it gives three outcomes: blank input stays blank, and other text becomes "Y" or
    ''' "N".
    ''' </summary>
    Sub AddB2(ByVal N As String, ByVal V As String, ByVal Touched As Boolean)

        If Touched Then
            Dim i As Integer = 0

            If _Names IsNot Nothing Then
                i = UBound(_Names) + 1
            End If
            ReDim Preserve _Names(i), _Values(i)
            _Names(i) = N
            ' Blank is tested before SToB so that an unset value is stored as an empty string
            ' rather than as "N".
            If V = "" Then
                _Values(i) = ""
            ElseIf SToB(V) Then
                _Values(i) = "Y"
            Else
                _Values(i) = "N"
            End If
        End If

    End Sub

    ''' <summary>
    ''' This overload takes a real Boolean, so no text conversion is needed before choosing "1" or
    ''' "0".
    ''' </summary>
    Sub AddB(ByVal N As String, ByVal V As Boolean, ByVal Touched As Boolean)

        If Touched Then
            Dim i As Integer = 0

            If _Names IsNot Nothing Then
                i = UBound(_Names) + 1
            End If
            ReDim Preserve _Names(i), _Values(i)
            _Names(i) = N
            If V Then
                _Values(i) = "1"
            Else
                _Values(i) = "0"
            End If
        End If

    End Sub

    ''' <summary>
    ''' Text that parses as a date is cut down to year-month-day and any time part is dropped;
    ''' anything else becomes the "&lt;NULL&gt;" marker that SetParameters turns into DBNull.
    ''' </summary>
    Sub AddD(ByVal N As String, ByVal V As String, ByVal Touched As Boolean)

        If Touched Then
            Dim i As Integer = 0

            If _Names IsNot Nothing Then
                i = UBound(_Names) + 1
            End If
            ReDim Preserve _Names(i), _Values(i)
            _Names(i) = N
            If IsDate(V) Then
                _Values(i) = Format(CDate(V), "yyyy-MM-dd")
            Else
                _Values(i) = "<NULL>"
            End If
        End If

    End Sub

    ''' <summary>
    ''' Like AddD but keeps hours and minutes; seconds are dropped by the format.
    ''' </summary>
    Sub AddTS(ByVal N As String, ByVal V As String, ByVal Touched As Boolean)

        If Touched Then
            Dim i As Integer = 0

            If _Names IsNot Nothing Then
                i = UBound(_Names) + 1
            End If
            ReDim Preserve _Names(i), _Values(i)
            _Names(i) = N
            If IsDate(V) Then
                _Values(i) = Format(CDate(V), "yyyy-MM-dd HH:mm")
            Else
                _Values(i) = "<NULL>"
            End If
        End If

    End Sub

    ''' <summary>
    ''' Numeric text is passed through as typed, so "12.50" stays "12.50", while "" or "abc" becomes
    ''' "&lt;NULL&gt;".
    ''' </summary>
    Sub AddN(ByVal N As String, ByVal V As String, ByVal Touched As Boolean)

        If Touched Then
            Dim i As Integer = 0

            If _Names IsNot Nothing Then
                i = UBound(_Names) + 1
            End If
            ReDim Preserve _Names(i), _Values(i)
            _Names(i) = N
            ' And, not AndAlso, so both tests are evaluated; the blank check makes an empty string
            ' go to "<NULL>".
            If IsNumeric(V) And V <> "" Then
                _Values(i) = V
            Else
                _Values(i) = "<NULL>"
            End If
        End If

    End Sub

    ''' <summary>
    ''' With fields A and B on table T, insert mode gives "INSERT INTO T(A, B) VALUES(?, ?)" and
    ''' update mode with IDName Id gives "UPDATE T SET A=?, B=? WHERE Id=?"; with no fields added
    ''' the result is "".
    ''' </summary>
    Function BuildStatement() As String

        Dim SQL As String = ""

        If _Names IsNot Nothing Then
            If _IsInsert Then
                Dim cc As String = ""
                Dim vc As String = ""

                For i As Integer = 0 To UBound(_Names)
                    ' Entries with an empty name produce no column or placeholder, and
                    ' SetParameters skips them as well, so the counts still match.
                    If _Names(i) <> "" Then
                        ' cc and vc always grow together, so checking cc alone decides whether
                        ' both need a separator.
                        If cc <> "" Then
                            cc &= ", "
                            vc &= ", "
                        End If
                        cc &= _Names(i)
                        vc &= "?"
                    End If
                Next

                SQL = "INSERT INTO " & _TableName & "(" & cc & ") VALUES(" & vc & ")"
            Else
                Dim nv As String = ""

                For i As Integer = 0 To UBound(_Names)
                    If _Names(i) <> "" Then
                        If nv <> "" Then
                            nv &= ", "
                        End If
                        nv &= _Names(i) & "=?"
                    End If
                Next

                SQL = "UPDATE " & _TableName & " SET " & nv & " WHERE " & _IDName & "=?"
            End If
        End If
        Return (SQL)

    End Function

    ''' <summary>
    ''' Same as BuildStatement except that insert column names are wrapped in brackets, giving "("
    ''' &amp; "[A], [B]" &amp; ")"; the update branch is identical and leaves names bare.
    ''' </summary>
    Function BuildStatement2() As String

        Dim SQL As String = ""

        If _Names IsNot Nothing Then
            If _IsInsert Then
                Dim cc As String = ""
                Dim vc As String = ""

                For i As Integer = 0 To UBound(_Names)
                    If _Names(i) <> "" Then
                        If cc <> "" Then
                            cc &= ", "
                            vc &= ", "
                        End If
                        cc &= "[" & _Names(i) & "]"
                        vc &= "?"
                    End If
                Next

                SQL = "INSERT INTO " & _TableName & "(" & cc & ") VALUES(" & vc & ")"
            Else
                Dim nv As String = ""

                For i As Integer = 0 To UBound(_Names)
                    If _Names(i) <> "" Then
                        If nv <> "" Then
                            nv &= ", "
                        End If
                        nv &= _Names(i) & "=?"
                    End If
                Next

                SQL = "UPDATE " & _TableName & " SET " & nv & " WHERE " & _IDName & "=?"
            End If
        End If
        Return (SQL)

    End Function

    ''' <summary>
    ''' Must follow the statement built from this same builder; OleDb binds parameters by position,
    ''' so they are added in array order with the ID last, matching the ? order.
    ''' </summary>
    Sub SetParameters(ByRef Cmd As OleDb.OleDbCommand)

        If _Names IsNot Nothing Then
            For i As Integer = 0 To UBound(_Names)
                ' The name test mirrors AddParam's skip, so a "<NULL>" entry with no name adds no
                ' parameter.
                If _Values(i) = "<NULL>" AndAlso _Names(i) <> "" Then
                    Cmd.Parameters.AddWithValue("[" & _Names(i) & "]", DBNull.Value)
                Else
                    AddParam(Cmd, _Names(i), _Values(i))
                End If
            Next
            ' The WHERE placeholder is the last ? in the UPDATE text, so the ID value has to be
            ' the last parameter.
            If Not _IsInsert Then
                AddParam(Cmd, _IDName, _IDValue)
            End If
        End If

    End Sub

    ''' <summary>
    ''' An empty name is skipped here, which keeps the parameter count equal to the placeholder
    ''' count.
    ''' </summary>
    Private Sub AddParam(ByRef Cmd As OleDb.OleDbCommand, ByVal N As String, ByVal V As String)

        If N <> "" Then
            Cmd.Parameters.AddWithValue("[" & N & "]", V)
        End If

    End Sub

End Class

''' <summary>
''' Holds one output record as plain strings, all starting as "", declared in the order the CSV
''' columns are written.
''' </summary>
Public Class FullDataItem

    Public ExtRef As String = ""
    Public PayId As String = ""
    Public TaxCode As String = ""
    Public W1M1 As String = ""
    Public GrossPay As String = ""
    Public TaxablePay As String = ""
    Public Tax As String = ""
    Public TaxPaid As String = ""
    Public OutstandingTax As String = ""
    Public NetPay As String = ""
    Public PrevPay As String = ""
    Public PrevTax As String = ""
    Public PensionType As String = ""
    Public PenRef As String = ""
    Public BenRef As String = ""
    Public RelPenRef As String = ""
    Public BenDiedUnder75 As String = ""
    Public PaytFreq As String = ""
    Public PaytMethod As String = ""
    Public PayeeType As String = ""
    Public CustRef As String = ""
    Public Surname As String = ""
    Public Forename As String = ""
    Public Title As String = ""
    Public MiddleName As String = ""
    Public Gender As String = ""
    Public DOB As String = ""
    Public DOD As String = ""
    Public NINO As String = ""
    Public TaxableMinor As String = ""
    Public Address1 As String = ""
    Public Address2 As String = ""
    Public Address3 As String = ""
    Public Address4 As String = ""
    Public Postcode As String = ""
    Public Country As String = ""
    Public PayeeAccName As String = ""
    Public PayeeAccNumber As String = ""
    Public PayeeAccSortCode As String = ""
    Public PayeeAccRollNo As String = ""
    Public PayeeAccBIC As String = ""
    Public PayeeAccIBAN As String = ""
    Public PayeeAccCountry As String = ""
    Public PayeeAccInterInd As String = ""
    Public PayerAccName As String = ""
    Public PayerAccNumber As String = ""
    Public PayerAccSortCode As String = ""
    Public PayerAccRollNo As String = ""
    Public PayerAccBIC As String = ""
    Public PayerAccIBAN As String = ""
    Public PayerAccCountry As String = ""
    Public PayerAccInterInd As String = ""
    Public PayerAccFileRef As String = ""
    Public OrgName As String = ""
    Public CharityInd As String = ""
    Public StartDate As String = ""
    Public EndDate As String = ""
    Public OccPenInd As String = ""
    Public NomAnnAmount As String = ""
    Public SIHind As String = ""

    ''' <summary>
    ''' Joins every field with commas in declaration order; only free-text fields such as names,
    ''' title, address lines, postcode, account names and organisation name pass True so that they
    ''' can be quoted, and the rest are written raw.
    ''' </summary>
    ReadOnly Property CSVLine() As String
        Get
            Return (PrepString(ExtRef, False) & "," & PrepString(PayId, False) & "," & PrepString(TaxCode, False) & "," & PrepString(W1M1, False) & "," &
                    PrepString(GrossPay, False) & "," & PrepString(TaxablePay, False) & "," & PrepString(Tax, False) & "," & PrepString(TaxPaid, False) & "," &
                    PrepString(OutstandingTax, False) & "," & PrepString(NetPay, False) & "," & PrepString(PrevPay, False) & "," & PrepString(PrevTax, False) & "," &
                    PrepString(PensionType, False) & "," & PrepString(PenRef, False) & "," & PrepString(BenRef, False) & "," & PrepString(RelPenRef, False) & "," &
                    PrepString(BenDiedUnder75, False) & "," & PrepString(PaytFreq, False) & "," & PrepString(PaytMethod, False) & "," & PrepString(PayeeType, False) & "," &
                    PrepString(CustRef, False) & "," & PrepString(Surname, True) & "," & PrepString(Forename, True) & "," & PrepString(Title, True) & "," &
                    PrepString(MiddleName, True) & "," & PrepString(Gender, False) & "," & PrepString(DOB, False) & "," & PrepString(DOD, False) & "," &
                    PrepString(NINO, False) & "," & PrepString(TaxableMinor, False) & "," & PrepString(Address1, True) & "," & PrepString(Address2, True) & "," &
                    PrepString(Address3, True) & "," & PrepString(Address4, True) & "," & PrepString(Postcode, True) & "," & PrepString(Country, False) & "," &
                    PrepString(PayeeAccName, True) & "," & PrepString(PayeeAccNumber, False) & "," & PrepString(PayeeAccSortCode, False) & "," & PrepString(PayeeAccRollNo, False) & "," &
                    PrepString(PayeeAccBIC, False) & "," & PrepString(PayeeAccIBAN, False) & "," & PrepString(PayeeAccCountry, False) & "," & PrepString(PayeeAccInterInd, False) & "," &
                    PrepString(PayerAccName, True) & "," & PrepString(PayerAccNumber, False) & "," & PrepString(PayerAccSortCode, False) & "," & PrepString(PayerAccRollNo, False) & "," &
                    PrepString(PayerAccBIC, False) & "," & PrepString(PayerAccIBAN, False) & "," & PrepString(PayerAccCountry, False) & "," & PrepString(PayerAccInterInd, False) & "," &
                    PrepString(PayerAccFileRef, False) & "," & PrepString(OrgName, True) & "," & PrepString(CharityInd, False) & "," & PrepString(StartDate, False) & "," &
                    PrepString(EndDate, False) & "," & PrepString(OccPenInd, False) & "," & PrepString(NomAnnAmount, False) & "," & PrepString(SIHind, False))
        End Get
    End Property

    ''' <summary>
    ''' Quotes only when fg is True and s holds a comma, doubling inner quotes, so A"B,C becomes
    ''' "A""B,C"; text without a comma comes back unchanged even when fg is True.
    ''' </summary>
    Private Function PrepString(ByVal s As String, ByVal fg As Boolean) As String

        If fg And InStr(s, ",") > 0 Then
            Return ("""" & s.Replace("""", """""") & """")
        Else
            Return (s)
        End If

    End Function

End Class
