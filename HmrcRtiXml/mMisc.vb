' Shared helpers for building GovTalk XML. They format date and currency text with a fall-back to
' the raw input, parse loose boolean and decimal text, and add elements or attributes while
' skipping blank values. They also compute the IRmark. The Body is cloned, given the root
' namespace, canonicalised and hashed with SHA-1, and the Base64 result is inserted into IRheader
' just before Sender. The size limit passed to AddIRMark can suppress the mark when the saved
' document is too large.
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Security.Cryptography.Xml
Imports System.IO
Imports System.Text
Imports System.Xml
Module mMisc
    Public Function FormatDate(ByVal V As String, ByVal frmt As String) As String
        Dim NV As DateTime
        ' Text that does not parse comes back unchanged, so "n/a" stays "n/a".
        If DateTime.TryParse(V, NV) Then
            Return Format(NV, frmt)
        Else
            Return V
        End If
    End Function
    Public Function FormatCur(ByVal V As String, ByVal frmt As String) As String
        Dim NV As Decimal
        If Decimal.TryParse(V, NV) Then
            Return Format(NV, frmt)
        Else
            Return V
        End If
    End Function

    Public Sub AddAttribute(ByVal Doc As XmlDocument, ByRef Nd As XmlNode, ByVal Nm As String, ByVal Val As String)
        Dim o As XmlAttribute
        o = Doc.CreateAttribute(Nm)
        o.Value = Val
        Nd.Attributes.Append(o)
        o = Nothing
    End Sub
    Public Function StringToBool(ByRef S As String) As Boolean
        'assume no 
        StringToBool = False
        Select Case UCase(S)
            ' The match ignores case, so "yes" and "t" are True, while "no" and "" stay False.
            Case Is = "1", "TRUE", "YES", "T", "Y"
                StringToBool = True
            Case Else
        End Select
    End Function
    Public Sub AddTimeStamp(ByRef TS As String, ByRef objXML As XmlDocument, ByRef Obj As XmlNode)
        Dim s As String
        s = TS
        ' A blank timestamp uses the current local time in the form yyyy-MM-ddTHH:mm:ss.
        If s = "" Then
            s = Format(Now(), "yyyy-MM-ddTHH:mm:ss")
        End If
        AddNode(objXML, Obj, "Timestamp", s)
    End Sub
    Private Sub AddNode(ByRef objXML As XmlDocument, ByRef Obj As XmlNode, ByRef n As String, ByRef v As String, Optional ByRef IsDt As Boolean = False)
        Dim tmpnode As XmlNode

        ' Blank or whitespace-only values add nothing, and kept values are trimmed.
        If Trim(v) <> "" Then
            tmpnode = objXML.CreateElement(n)
            If IsDt Then
                ' Numeric strings stay as typed even if IsDate would accept them. Only non-numeric
                ' date text is reformatted to yyyy-MM-dd.
                If Not IsNumeric(v) And IsDate(v) Then
                    tmpnode.InnerText = FormatDate(v, "yyyy-MM-dd")
                Else
                    tmpnode.InnerText = Trim(v)
                End If
            Else
                tmpnode.InnerText = Trim(v)
            End If
            Obj.AppendChild(tmpnode)
        End If
    End Sub
    Public Sub AddNINode(ByRef Obj As XmlNode, ByRef n As String, ByRef v As String)
        Dim tmpNode As XmlNode

        If Trim(v) <> "" Then
            tmpNode = Obj.OwnerDocument.CreateElement(n)
            ' Appending nine spaces and taking the left nine pads short values and cuts long ones,
            ' so "AB123456" becomes "AB123456 ".
            tmpNode.InnerText = Left(v & New String(" ", 9), 9)
            Obj.AppendChild(tmpNode)
        End If
    End Sub
    Public Sub AddIRMark(ByRef objXML As XmlDocument, ByRef fIRMark As String, ByVal maxSL As Long)
        Dim sTFName As String, lSize As Long, oXMLNode As XmlNode, sNS As String, sTR As String, IRM As String, Anode As XmlNode
        lSize = 0
        'If maxSL > 0 then we need to check the size of the file to see if it is ok to send
        If maxSL > 0 Then
            ' The document is saved to a temp file only to measure its size, and the file is
            ' deleted afterwards. If saving fails, lSize stays 0 and the mark is still added.
            sTFName = My.Computer.FileSystem.GetTempFileName()
            Try
                objXML.Save(sTFName)
                If My.Computer.FileSystem.FileExists(sTFName) Then
                    lSize = My.Computer.FileSystem.GetFileInfo(sTFName).Length
                    My.Computer.FileSystem.DeleteFile(sTFName)
                End If
            Catch ex As Exception
                If My.Computer.FileSystem.FileExists(sTFName) Then
                    My.Computer.FileSystem.DeleteFile(sTFName)
                End If
            End Try
        End If

        'if the file size is ok...or maxSL <= 0....proceed and add the IR mark to the required place
        If maxSL <= 0 OrElse lSize < maxSL Then
            ' The Body is cloned so the namespace attribute added for hashing never changes the
            ' real document.
            oXMLNode = objXML.SelectSingleNode("GovTalkMessage").SelectSingleNode("Body").CloneNode(True)
            ' The namespace comes from the root's first attribute. If the clone already carried
            ' the same declaration, the Replace below collapses the doubled text to a single one.
            sNS = "xmlns=" & Chr(34) & objXML.SelectSingleNode("GovTalkMessage").Attributes(0).InnerText & Chr(34)
            AddAttribute(objXML, oXMLNode, "xmlns", objXML.SelectSingleNode("GovTalkMessage").Attributes(0).InnerText)
            sTR = oXMLNode.OuterXml
            sTR = Replace(sTR, sNS & " " & sNS, sNS)
            IRM = GenIRMark(sTR)
            fIRMark = IRM
            ' The mark is computed before this insert, so it is not part of its own hash. It goes
            ' immediately before the Sender child of IRheader.
            Anode = GenNodeV2(objXML, objXML.SelectSingleNode("GovTalkMessage").SelectSingleNode("Body").SelectSingleNode("IRenvelope").SelectSingleNode("IRheader"), "IRmark", IRM, "Sender")
            AddAttribute(objXML, Anode, "Type", "generic")
            oXMLNode = Nothing
        End If
    End Sub
    ''' <summary>
    ''' C14N canonicalisation without comments, then SHA-1, gives 20 bytes, which encode as a
    ''' 28-character Base64 string. Empty input returns "".
    ''' </summary>
    Private Function GenIRMark(ByVal s As String) As String
        If s <> "" Then
            Dim ms As Stream = New MemoryStream(System.Text.Encoding.UTF8.GetBytes(s))
            Dim trans As Transform = New XmlDsigC14NTransform()
            Dim sha As Security.Cryptography.SHA1
            Dim hash() As Byte
            trans.LoadInput(ms)
            sha = Security.Cryptography.SHA1.Create()
            hash = trans.GetDigestedOutput(sha)
            Return Convert.ToBase64String(hash)
        Else
            Return ""
        End If

    End Function
    ''' <summary>
    ''' Works like AddNode but inserts before the child named B. If no such child exists,
    ''' InsertBefore receives Nothing and appends at the end. A blank value returns Nothing.
    ''' </summary>
    Private Function GenNodeV2(ByRef objXML As XmlDocument, ByRef Obj As XmlNode, ByRef n As String, ByRef v As String, ByRef B As String, Optional ByRef IsDt As Boolean = False) As XmlNode
        Dim tmpnode As XmlNode
        tmpnode = Nothing

        If Trim(v) <> "" Then
            tmpnode = objXML.CreateElement(n)
            If IsDt Then
                If Not IsNumeric(v) And IsDate(v) Then
                    tmpnode.InnerText = Format(CDate(v), "yyyy-MM-dd")
                Else
                    tmpnode.InnerText = Trim(v)
                End If
            Else
                tmpnode.InnerText = Trim(v)
            End If
            Obj.InsertBefore(tmpnode, Obj.SelectSingleNode(B))
        End If
        Return tmpnode
    End Function


    Public Function Val2(ByRef e As String) As Decimal
        Dim num As Decimal
        num = 0
        ' A failed parse leaves num at 0, so "abc" gives 0 and "12.50" gives 12.5.
        Decimal.TryParse(e, num)
        Return num

    End Function
    Public Function StripOutPence(ByRef n As String) As String
        StripOutPence = n
        If IsNumeric(n) Then
            'find the last decimal place
            Dim p As Int16
            ' Cuts at the last "." without rounding, so "123.99" becomes "123". Non-numeric text
            ' or text without a point is returned unchanged.
            p = InStrRev(n, ".")
            If p > 0 Then
                StripOutPence = Mid(n, 1, p - 1)
            End If
        End If
    End Function

End Module
