' XML helpers: ReadNode reads a value by XPath and returns "" on a missing node, and GetNode finds
' the element at a slash-separated path or creates each missing level.
Option Compare Binary
Option Explicit On
Option Infer On

Imports System.Xml

Public Module Misc

    Public Function ReadNode(ByVal Nd As XmlNode, ByVal Pth As String) As String
        Dim R As String = ""
        If Nd IsNot Nothing Then
            Dim N As Xml.XmlNode = Nd.SelectSingleNode(Pth)
            If N IsNot Nothing Then
                ' Attributes give their Value; any other node gives InnerText, which joins the
                ' text of all its descendants.
                If N.NodeType = Xml.XmlNodeType.Attribute Then
                    R = N.Value
                Else
                    R = N.InnerText
                End If
            End If
        End If
        Return R
    End Function

    Public Function GetNode(ByRef Doc As XmlDocument, ByRef N As String) As Xml.XmlElement
        Dim Rt As Xml.XmlElement = Nothing
        Dim NdP As Xml.XmlElement = Nothing
        Rt = Doc.SelectSingleNode(N)
        ' The path is walked one component at a time only when the whole-path lookup fails; for
        ' example, "a/b" on an empty document creates a as the root, then b under a, and returns
        ' b.
        If Rt Is Nothing Then
            Dim Cmps() As String = Split(N, "/")
            For I As Integer = 0 To UBound(Cmps)
                If NdP Is Nothing Then
                    Rt = Doc.SelectSingleNode(Cmps(I))
                    If Rt Is Nothing Then
                        Rt = Doc.CreateElement(Cmps(I))
                        Doc.AppendChild(Rt)
                    End If
                Else
                    Rt = NdP.SelectSingleNode(Cmps(I))
                    If Rt Is Nothing Then
                        Rt = Doc.CreateElement(Cmps(I))
                        NdP.AppendChild(Rt)
                    End If
                End If
                ' The found or created element becomes the parent for the next component.
                NdP = Rt
            Next
            NdP = Nothing

        End If
        Return Rt

    End Function


End Module
