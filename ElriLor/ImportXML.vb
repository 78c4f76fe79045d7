' Loads XML files into XmlDocument objects and reads trimmed values from them by XPath. A file can
' be loaded as it is, or with its namespace declarations and prefixes stripped first, so that
' plain unprefixed XPath matches elements that were namespaced in the file. The Get functions
' return empty strings rather than Nothing when the path matches nothing.
Imports System.IO
Imports System.Xml
Imports System.Text.RegularExpressions

Module ImportXML

    ''' <summary>
    ''' Returns the namespace of an IRenvelope element that is the first child of the envelope Body.
    ''' It returns "" when that element is absent or shares the envelope's own namespace, compared
    ''' case-insensitively. Load errors reach the caller.
    ''' </summary>
    Public Function GetNameSapceFromFile(FN As String) As String
        Dim Namespc As String = ""
        Dim tgUri As String = "http://www.govtalk.gov.uk/CM/envelope"
        Dim xDoc As XmlDocument = New XmlDocument

        xDoc.Load(FN)

        Dim nsmgr As XmlNamespaceManager = New XmlNamespaceManager(xDoc.NameTable)
        nsmgr.AddNamespace("n", tgUri)
        Dim xN As XmlNode = xDoc.SelectSingleNode("n:GovTalkMessage/n:Body", nsmgr)
        If xN Is Nothing = False AndAlso xN.FirstChild Is Nothing = False Then
            If xN.FirstChild.LocalName = "IRenvelope" Then
                Namespc = xN.FirstChild.NamespaceURI
                If StrComp(Namespc, tgUri, CompareMethod.Text) = 0 Then
                    Namespc = ""
                End If
            End If
        End If
        Return Namespc
    End Function

    ''' <summary>
    ''' Doc is ByRef, so a newly created document reaches the caller. With SONS the file is
    ''' namespace-stripped and accepted when either Pth or Pth2 matches; otherwise only Pth is
    ''' tested. Any exception yields False.
    ''' </summary>
    Public Function LoadXMLObj(ByRef Doc As XmlDocument, FN As String, Pth As String, Pth2 As String, Optional SONS As Boolean = False, Optional ByRef Msg As String = "") As Boolean
        Dim Ret As Boolean = False
        Msg = ""
        If Doc Is Nothing Then
            Doc = New XmlDocument
        End If
        If SONS Then
            Try
                If Dir(FN) <> "" Then
                    Dim RD As String = StripOutNS(FN)
                    If RD <> "" Then
                        Doc.LoadXml(RD)
                        If Doc.SelectSingleNode(Pth) Is Nothing = False OrElse Doc.SelectSingleNode(Pth2) Is Nothing = False Then
                            Ret = True
                        Else
                            ' Msg is set only when the file loaded but neither path matched; a
                            ' missing file leaves it empty.
                            Msg = "Invalid File Format"
                        End If
                    End If
                End If
            Catch ex As Exception
                Ret = False
            End Try
        Else
            Try
                Doc.Load(FN)
                If Doc.SelectSingleNode(Pth) Is Nothing = False Then
                    Ret = True
                End If
            Catch ex As Exception
                Ret = False
            End Try
        End If
        Return Ret
    End Function

    ''' <summary>
    ''' Runs five passes in order: drop prefixed xmlns declarations, drop default xmlns, strip
    ''' prefixes from opening tags, then from closing tags, then drop prefixed attributes, so
    ''' &lt;ns:A xmlns:ns="u" xsi:t="x"&gt; becomes &lt;A&gt;.
    ''' </summary>
    Private Function StripOutNS(File As String) As String
        Dim FS As FileStream = New FileStream(File, FileMode.Open, FileAccess.Read)
        Dim SR As StreamReader = New StreamReader(FS)
        Dim Orig As String = SR.ReadToEnd()
        SR.Close()
        FS.Close()

        Return Regex.Replace(Regex.Replace(Regex.Replace(Regex.Replace(Regex.Replace(Orig, " xmlns:[^"">=]*=""[^"">=]*""", ""), " xmlns=""[^"">=]*""", ""), "<[^/ ="">]*:", "<"), "</[^/ ="">]*:", "</"), " [^</>= ""]*:[^"">=]*=""[^"">=]*""", "")
    End Function


    Public Function GetXMLVal(N As XmlNode, XP As String) As String
        Dim Ret As String = ""
        Dim NN As XmlNode = N.SelectSingleNode(XP)
        If NN Is Nothing = False Then Ret = Trim(NN.InnerText)
        Return Ret
    End Function

    Public Function GetXMLValNINO(N As XmlNode, XP As String) As String
        Dim Ret As String = ""
        Dim NN As XmlNode = N.SelectSingleNode(XP)
        If NN Is Nothing = False Then Ret = Trim(NN.InnerText)
        If Ret <> "" Then
            ' Spaces are ignored for the test, so "AB 12 34 56" becomes "AB123456 " with one
            ' trailing space; other shapes are returned trimmed but unchanged.
            If Regex.IsMatch(Ret.Replace(" ", ""), "^[A-Z]{2}[0-9]{6}$") Then
                Ret = Ret.Replace(" ", "") & " "
            End If
        End If
        Return Ret
    End Function

    Public Function GetXMLVals(N As XmlNode, XP As String, U As Long) As String()
        ' The result has U entries: with U = 3 and two matches it is {first, second, ""}, and
        ' extra matches are ignored.
        Dim Ret(CInt(U) - 1) As String
        Dim NL As XmlNodeList = N.SelectNodes(XP)
        For i As Integer = 0 To U - 1L
            If i >= NL.Count Then
                Ret(i) = ""
            Else
                Ret(i) = Trim(NL.Item(i).InnerText)
            End If
        Next
        Return Ret
    End Function

    Public Function GetXMLAttr(N As XmlNode, XP As String) As String
        Dim Ret As String = ""
        Dim NN As XmlNode = N.SelectSingleNode(XP)
        ' Value is set for attribute and text nodes, so XP should select something like "@name";
        ' an element gives "".
        If NN Is Nothing = False Then Ret = Trim(NN.Value)
        Return Ret
    End Function


End Module
