' Builds and reads XML documents, and converts strings to and from numbers, dates and flags. The
' XMLData helpers append child elements to a parent node, mostly skipping empty values so that
' optional elements are left out, and they write decimals, dates and booleans in fixed text forms.
' The readers pull text back out with XPath. CompressString and DecompressNode are a pair: the
' first turns text into Base64 of GZip of UTF-8, and the second reverses that and splices the
' result into the node's parent as markup. The Converters helpers parse leniently, falling back to
' zero, and format with fixed patterns for display or storage.
Imports System.IO
Imports System.Collections.Generic

Public Module XMLData
    Public Function CompressString(ByVal S As String) As String
        Dim B() As Byte

        CompressString = ""
        Using MS As New MemoryStream
            ' The True leaveOpen flag keeps MS usable after Zip.Close. The Close must come before
            ' ToArray so the GZip trailer is flushed into the stream. An empty string still yields
            ' non-empty Base64 text.
            Using Zip As New Compression.GZipStream(MS, Compression.CompressionMode.Compress, True)
                B = System.Text.ASCIIEncoding.UTF8.GetBytes(S)
                Zip.Write(B, 0, B.Length)
                Zip.Close()
                CompressString = Convert.ToBase64String(MS.ToArray())
            End Using
        End Using
    End Function
    Public Sub DecompressNode(ByVal Nd As Xml.XmlNode)
        Try
            Dim MS As MemoryStream
            Dim Zip As Compression.GZipStream
            Dim Streamrdr As StreamReader
            Dim B() As Byte
            Dim S As String

            ' Reverses CompressString, so the node's text must be Base64 of GZip data. Any other
            ' text raises an exception, which the outer Catch swallows, leaving the document
            ' unchanged.
            B = Convert.FromBase64String(Nd.InnerText)
            MS = New MemoryStream(B)
            Zip = New Compression.GZipStream(MS, Compression.CompressionMode.Decompress, True)
            Streamrdr = New StreamReader(Zip)
            S = Streamrdr.ReadToEnd()
            MS.Close()
            Streamrdr.Close()

            With Nd.ParentNode
                ' Kids snapshots the children, Nd included, before the parse. If the parse fails,
                ' the original nodes can then be put back in their order before rethrowing to the
                ' outer Catch.
                Dim Kids As New List(Of Xml.XmlNode)
                For Each C As Xml.XmlNode In .ChildNodes
                    Kids.Add(C)
                Next
                .RemoveChild(Nd)
                Try
                    ' Setting InnerXml reserializes the remaining children plus the decompressed
                    ' text and replaces them with newly parsed nodes. References to the old
                    ' children held elsewhere are then no longer in the tree.
                    .InnerXml = .InnerXml + S
                Catch
                    While .HasChildNodes
                        .RemoveChild(.FirstChild)
                    End While
                    For Each K As Xml.XmlNode In Kids
                        .AppendChild(K)
                    Next
                    Throw
                End Try
            End With
        Catch ex As Exception

        End Try
    End Sub

    Public Sub AddTaxNode(ByRef PN As Xml.XmlNode, ByVal TC As String, ByVal BCN As String)
        Dim Nd As Xml.XmlNode
        Dim A As Xml.XmlAttribute

        If TC <> "" Then
            Nd = PN.OwnerDocument.CreateNode(Xml.XmlNodeType.Element, "TaxCode", "")
            Nd.InnerText = TC
            ' The flag arrives as text and goes through SToB, so "Y", "yes" or "1" set the
            ' attribute. AddTaxNodeFg does the same with a Boolean.
            If SToB(BCN) Then
                A = PN.OwnerDocument.CreateAttribute("BasisNonCumulative")
                A.Value = "yes"
                Nd.Attributes.Append(A)
            End If
            PN.AppendChild(Nd)
        End If
    End Sub

    Public Sub AddTaxNodeFg(ByRef PN As Xml.XmlNode, ByVal TC As String, ByVal BCN As Boolean)
        Dim Nd As Xml.XmlNode
        Dim A As Xml.XmlAttribute

        If TC <> "" Then
            Nd = PN.OwnerDocument.CreateNode(Xml.XmlNodeType.Element, "TaxCode", "")
            Nd.InnerText = TC
            If BCN Then
                A = PN.OwnerDocument.CreateAttribute("BasisNonCumulative")
                A.Value = "yes"
                Nd.Attributes.Append(A)
            End If
            PN.AppendChild(Nd)
        End If
    End Sub

    Public Sub AddNode(ByRef PN As Xml.XmlNode, ByVal Nm As String, ByVal Vl As String)
        ' An empty or Nothing value adds no element, which is how optional fields are left out of
        ' the output.
        If Vl <> "" Then
            Dim Nd As Xml.XmlNode

            Nd = PN.OwnerDocument.CreateNode(Xml.XmlNodeType.Element, Nm, "")
            Nd.InnerText = Vl
            PN.AppendChild(Nd)
        End If
    End Sub

    Public Sub AddNode(ByRef PN As Xml.XmlNode, ByVal Nm As String, ByVal Vl As String, ByVal AN As String, ByVal AV As String)
        Dim Nd As Xml.XmlNode

        If Vl <> "" Then
            Nd = PN.OwnerDocument.CreateNode(Xml.XmlNodeType.Element, Nm, "")
            Nd.InnerText = Vl
            PN.AppendChild(Nd)
            ' The attribute is added only when both its name and its value are non-empty. Whether
            ' the element exists depends only on Vl.
            If AV <> "" And AN <> "" Then
                Dim A As Xml.XmlAttribute

                A = PN.OwnerDocument.CreateNode(Xml.XmlNodeType.Attribute, AN, "")
                A.Value = AV
                Nd.Attributes.Append(A)
            End If
        End If
    End Sub

    Public Sub AddNode(ByRef PN As Xml.XmlNode, ByVal Nm As String, ByVal Vl As Decimal)
        Dim Nd As Xml.XmlNode

        Nd = PN.OwnerDocument.CreateNode(Xml.XmlNodeType.Element, Nm, "")
        ' Decimals are always written, even zero, with two decimals and no thousands separator;
        ' for example, 1234.5 gives 1234.50.
        Nd.InnerText = Format(Vl, "0.00")
        PN.AppendChild(Nd)
    End Sub
    Public Sub AddNode(ByRef PN As Xml.XmlNode, ByVal Nm As String, ByVal Vl As Decimal, ByVal AN As String, ByVal AV As String)
        Dim Nd As Xml.XmlNode

        Nd = PN.OwnerDocument.CreateNode(Xml.XmlNodeType.Element, Nm, "")
        Nd.InnerText = Format(Vl, "0.00")
        PN.AppendChild(Nd)
        If AV <> "" And AN <> "" Then
            Dim A As Xml.XmlAttribute

            A = PN.OwnerDocument.CreateNode(Xml.XmlNodeType.Attribute, AN, "")
            A.Value = AV
            Nd.Attributes.Append(A)
        End If
    End Sub
    Public Sub AddNode(ByRef PN As Xml.XmlNode, ByVal Nm As String, ByVal Vl As Boolean)
        Dim Nd As Xml.XmlNode

        Nd = PN.OwnerDocument.CreateNode(Xml.XmlNodeType.Element, Nm, "")
        ' Writes "no" for False, whereas AddYNode writes nothing for False.
        Nd.InnerText = IIf(Vl, "yes", "no")
        PN.AppendChild(Nd)
    End Sub
    Public Sub AddNode(ByVal PN As Xml.XmlNode, ByVal Nm As String, ByVal Dt As Date, ByVal Blank As Boolean)
        ' Blank suppresses the element. Otherwise the date is written as yyyy-MM-dd through the
        ' string overload, which also skips nothing here because the formatted text is never
        ' empty.
        If Not Blank Then AddNode(PN, Nm, Format(Dt, "yyyy-MM-dd"))
    End Sub
    Public Sub AddNode(ByVal PN As Xml.XmlNode, ByVal Nm As String, ByVal Dt As Date, ByVal Blank As Boolean, ByVal AN As String, ByVal AV As String)
        If Not Blank Then AddNode(PN, Nm, Format(Dt, "yyyy-MM-dd"), AN, AV)
    End Sub

    Public Sub AddDateNode(ByVal PN As Xml.XmlNode, ByVal Nm As String, ByVal fDt As String)
        Dim tDt As Date

        Try
            ' An empty or unparsable string makes CDate throw. The exception is caught, so no
            ' element is added.
            tDt = CDate(fDt)
            AddNode(PN, Nm, tDt, False)
        Catch ex As Exception

        End Try
    End Sub

    Public Sub AddDateNode(ByVal PN As Xml.XmlNode, ByVal Nm As String, ByVal fDt As String, ByVal AN As String, ByVal AV As String)
        Dim tDt As Date

        Try
            tDt = CDate(fDt)
            AddNode(PN, Nm, tDt, False, AN, AV)
        Catch ex As Exception

        End Try
    End Sub
    Public Sub AddNode(ByRef PN As Xml.XmlNode, ByVal Nm As String, ByVal Vl As UInt16)
        Dim Nd As Xml.XmlNode

        Nd = PN.OwnerDocument.CreateNode(Xml.XmlNodeType.Element, Nm, "")
        Nd.InnerText = CStr(Vl)
        PN.AppendChild(Nd)
    End Sub
    Public Sub AddNameNode(ByRef PN As Xml.XmlNode, ByVal Nm As String, ByVal Ttl As String, ByVal F1 As String, ByVal F2 As String, ByVal Init As String, ByVal Sur As String)
        Dim Nd As Xml.XmlNode

        ' The element is appended even when every part is empty. Empty parts are dropped, and two
        ' Fore children may appear in order.
        Nd = PN.OwnerDocument.CreateNode(Xml.XmlNodeType.Element, Nm, "")
        AddNode(Nd, "Ttl", Ttl)
        AddNode(Nd, "Fore", F1)
        AddNode(Nd, "Fore", F2)
        AddNode(Nd, "Initials", Init)
        AddNode(Nd, "Sur", Sur)
        PN.AppendChild(Nd)
    End Sub

    Public Sub AddAddressNode(ByRef PN As Xml.XmlNode, ByVal Nm As String, ByVal A1 As String, ByVal A2 As String, ByVal A3 As String, ByVal A4 As String, ByVal PC As String, ByVal FC As String)
        Dim Nd As Xml.XmlNode

        ' The address element is created only if at least one part has text. Empty lines are
        ' skipped, so later lines move up, and up to four Line children keep their order.
        If A1 <> "" Or A2 <> "" Or A3 <> "" Or A4 <> "" Or PC <> "" Or FC <> "" Then
            Nd = PN.OwnerDocument.CreateNode(Xml.XmlNodeType.Element, Nm, "")
            AddNode(Nd, "Line", A1)
            AddNode(Nd, "Line", A2)
            AddNode(Nd, "Line", A3)
            AddNode(Nd, "Line", A4)
            AddNode(Nd, "UKPostcode", PC)
            AddNode(Nd, "ForeignCountry", FC)
            PN.AppendChild(Nd)
        End If
    End Sub

    Public Function CalcTaxWk(ByVal sDt As String) As String
        ' Text that is not a date gives an empty string rather than an error.
        If IsDate(sDt) Then
            CalcTaxWk = CStr(CalcTaxWk(CDate(sDt)))
        Else
            CalcTaxWk = ""
        End If
    End Function

    Public Function CalcTaxWk(ByVal Dt As Date) As UInt16
        Dim FDate As Date

        ' The year starts on April 6 of the date's year, or of the previous year for dates before
        ' it. The week number is the whole days since that start divided by 7, plus 1. April 6
        ' itself gives 0\7+1 = 1, and April 19 gives 13\7+1 = 2. April 5 gives 364 or 365 days,
        ' which is 53.
        FDate = New Date(Dt.Year, 4, 6)
        If FDate > Dt Then FDate = FDate.AddYears(-1)
        CalcTaxWk = CUShort(CUShort(DateDiff(DateInterval.Day, FDate, Dt, FirstDayOfWeek.Sunday)) \ 7 + 1)
    End Function

    Public Sub AddYNode(ByRef PN As Xml.XmlNode, ByVal Nm As String, ByVal Vl As Boolean)
        If Vl Then
            Dim Nd As Xml.XmlNode

            Nd = PN.OwnerDocument.CreateNode(Xml.XmlNodeType.Element, Nm, "")
            Nd.InnerText = "yes"
            PN.AppendChild(Nd)
        End If
    End Sub

    Public Function GetText(ByRef Node As Xml.XmlNode, ByRef N As String) As String
        ' If the node is missing, the property access fails, and the error is skipped rather than
        ' raised to the caller.
        On Error Resume Next
        Return Node.SelectSingleNode(N).InnerText()
    End Function

    Public Function GetNIText(ByRef Node As Xml.XmlNode, ByRef N As String) As String
        Dim S As String
        Dim L As Integer

        On Error Resume Next
        S = Node.SelectSingleNode(N).InnerText()
        L = Len(S)
        ' Non-empty text shorter than 9 characters is padded with trailing spaces to 9, so 5
        ' characters get 4 spaces. Empty or longer text is returned as read.
        If L > 0 And L < 9 Then S = S + Space(9 - L)
        Return S
    End Function

    Public Function GetTextArr(ByRef Node As Xml.XmlNode, ByRef N As String, ByVal M As Long) As String()
        Dim xNL As Xml.XmlNodeList
        Dim xArr() As String
        Dim Lp As Integer

        xNL = Node.SelectNodes(N)
        ' The result always has exactly M entries. Missing matches become empty strings, matches
        ' beyond M are ignored, and M = 0 gives an empty array.
        ReDim xArr(M - 1)
        For Lp = 0 To M - 1
            If Lp < xNL.Count Then
                xArr(Lp) = xNL(Lp).InnerText
            Else
                xArr(Lp) = ""
            End If
        Next

        Return xArr
    End Function
End Module

Public Module Converters
    Public Function CDecS(ByVal S As String) As Decimal
        Dim D As Decimal

        ' Unparsable or empty text gives 0 instead of an exception. CDecI and CDecL follow the
        ' same rule for their types.
        If Decimal.TryParse(S, D) Then
            CDecS = D
        Else
            CDecS = 0
        End If
    End Function

    Public Function CDecI(ByVal S As String) As Integer
        Dim I As Integer

        If Integer.TryParse(S, I) Then
            CDecI = I
        Else
            CDecI = 0
        End If
    End Function

    Public Function CDecL(ByVal S As String) As Long
        Dim L As Long

        If Long.TryParse(S, L) Then
            CDecL = L
        Else
            CDecL = 0
        End If
    End Function
    Public Function CSDec(ByVal S As String) As String
        If S <> "" Then
            ' Empty text stays empty. Any other text is shown with thousands separators and two
            ' decimals, and non-numeric text becomes 0.00.
            CSDec = FormatC(CDecS(S))
        Else
            CSDec = ""
        End If
    End Function
    Public Function CRSDec(ByVal S As String) As String
        If S <> "" Then
            CRSDec = Format(CDecS(S), "0.00")
        Else
            CRSDec = ""
        End If
    End Function
    Public Function CFSDec5(ByVal S As String) As String
        Return FormatC5(CDecS(S))
    End Function
    Public Function FormatC5(ByVal D As Decimal) As String
        Return Format(D, "#,##0.00000")
    End Function
    Public Function CFSDec4(ByVal S As String) As String
        Return FormatC4(CDecS(S))
    End Function
    Public Function FormatC4(ByVal D As Decimal) As String
        Return Format(D, "#,##0.0000")
    End Function
    Public Function FormatC4(ByVal D As String) As String
        If D <> "" Then
            Return Format(CDecS(D), "#,##0.0000")
        Else
            Return ""
        End If
    End Function
    Public Function CFSDec(ByVal S As String) As String
        Return FormatC(CDecS(S))
    End Function
    Public Function FormatC(ByVal D As Decimal) As String
        Return Format(D, "#,##0.00")
    End Function
    Public Function FormatC2(ByVal D As Decimal) As String
        Return Format(D, "0.00")
    End Function
    Public Function FormatC2(ByVal D As String) As String
        Dim Bf As Decimal

        ' Text that is not a number is returned unchanged rather than as 0.00, unlike CRSDec.
        If Decimal.TryParse(D, Bf) Then
            Return FormatC2(Bf)
        Else
            Return D
        End If
    End Function
    Public Function FormatC(ByVal D As String) As String
        If D <> "" Then
            Return CFSDec(D)
        Else
            Return ""
        End If
    End Function
    Public Function FormatD(ByVal D As String) As String
        If D <> "" Then
            ' Unlike the numeric helpers, an unparsable non-empty string makes CDate throw to the
            ' caller.
            Return FormatD(CDate(D))
        Else
            Return ""
        End If
    End Function
    Public Function FormatD(ByVal D As Date) As String
        Return Format(D, "dd/MM/yyyy")
    End Function

    Public Function FormatI(ByVal I As String) As String
        If I <> "" Then
            ' CInt rounds fractional text, so "3.7" becomes 4. Non-numeric text throws.
            Return FormatI(CInt(I))
        Else
            Return ""
        End If
    End Function
    Public Function FormatI(ByVal I As Integer) As String
        Return Format(I, "0")
    End Function

    Public Function toDBDt(ByVal D As String) As String
        If D <> "" Then
            Return Format(CDate(D), "yyyy-MM-dd")
        Else
            Return ""
        End If
    End Function

    Public Function SToB(ByRef S As String) As Boolean
        Dim Sc As String

        Sc = UCase(S)
        ' Matching is case-insensitive through UCase. Any other text, including empty, gives
        ' False.
        Select Case Sc
            Case "1", "TRUE", "YES", "T", "Y"
                SToB = True
                Exit Function
        End Select

        SToB = False
    End Function
End Module
