Imports System.IO
Imports System.Xml.Xsl

''' <summary>
''' Shows submitted documents and receipts, one tab each, through the stylesheet the document names
''' in its xml-stylesheet instruction when that file is kept beside it; otherwise as indented XML.
''' </summary>
Public Class HSDXMLViewer

    ''' <summary>Where the viewer writes the pages it shows; cleared at every start of the program.</summary>
    Private Shared ReadOnly Property ViewFolder As String
        Get
            Return Path.Combine(Path.GetTempPath(), "VELROLIXXmlViewer")
        End Get
    End Property

    Public Shared Sub InitViewer()
        If Directory.Exists(ViewFolder) Then Directory.Delete(ViewFolder, True)
        Directory.CreateDirectory(ViewFolder)
    End Sub

    Public Shared Sub ShowXML(ByVal File As String, ByVal SaveXML As Boolean)
        ShowXML(New String() {File}, Nothing, SaveXML)
    End Sub

    Public Shared Sub ShowXML(ByVal Files() As String, Optional ByVal SaveXML As Boolean = False)
        ShowXML(Files, Nothing, SaveXML)
    End Sub

    Public Shared Sub ShowXML(ByVal Files() As String, ByVal Hdrs() As String, ByVal SaveXML As Boolean)
        Dim frm As New frmXMLViewer
        frm.btnSave.Visible = SaveXML
        For i As Integer = 0 To UBound(Files)
            Dim Hdr As String = Path.GetFileName(Files(i))
            If Hdrs IsNot Nothing AndAlso i <= UBound(Hdrs) AndAlso Hdrs(i) <> "" Then Hdr = Hdrs(i)
            frm.AddPage(Hdr, Files(i), Render(Files(i)))
        Next
        frm.ShowDialog()
    End Sub

    ''' <summary>
    ''' The text shown for one file: its stylesheet's output when the stylesheet it names exists,
    ''' else the XML indented. A file that cannot be read shows why.
    ''' </summary>
    Private Shared Function Render(ByVal File As String) As String
        Try
            Dim Doc As New XmlDocument
            Doc.Load(File)
            Dim Xsl As String = StyleSheet(Doc, File)
            If Xsl <> "" Then
                Dim T As New XslCompiledTransform
                T.Load(Xsl)
                Dim SW As New StringWriter
                T.Transform(Doc, Nothing, SW)
                Dim Html As String = SW.ToString()
                If Not Directory.Exists(ViewFolder) Then Directory.CreateDirectory(ViewFolder)
                IO.File.WriteAllText(Path.Combine(ViewFolder, Path.GetFileNameWithoutExtension(File) & ".html"), Html)
                Html = Text.RegularExpressions.Regex.Replace(Html, "<(br|/p|/tr|/h\d|/div)[^>]*>", vbCrLf, Text.RegularExpressions.RegexOptions.IgnoreCase)
                Html = Text.RegularExpressions.Regex.Replace(Html, "<(style|script)[^>]*>.*?</\1>", "", Text.RegularExpressions.RegexOptions.Singleline Or Text.RegularExpressions.RegexOptions.IgnoreCase)
                Return Net.WebUtility.HtmlDecode(Text.RegularExpressions.Regex.Replace(Html, "<[^>]+>", " "))
            End If
            Dim SB As New Text.StringBuilder
            Using W As XmlWriter = XmlWriter.Create(SB, New XmlWriterSettings With {.Indent = True, .NewLineChars = vbCrLf, .OmitXmlDeclaration = True})
                Doc.Save(W)
            End Using
            Return SB.ToString()
        Catch ex As Exception
            Return "The file " & File & " cannot be shown: " & ex.Message
        End Try
    End Function

    ''' <summary>The stylesheet named by the document's xml-stylesheet instruction, beside the file, or "".</summary>
    Private Shared Function StyleSheet(ByVal Doc As XmlDocument, ByVal File As String) As String
        For Each N As XmlNode In Doc.ChildNodes
            If N.NodeType = XmlNodeType.ProcessingInstruction AndAlso N.Name = "xml-stylesheet" Then
                Dim M = Text.RegularExpressions.Regex.Match(N.Value, "href\s*=\s*[""']([^""']+)[""']")
                If M.Success Then
                    Dim P As String = Path.Combine(Path.GetDirectoryName(Path.GetFullPath(File)), M.Groups(1).Value.Replace("\", Path.DirectorySeparatorChar))
                    If IO.File.Exists(P) Then Return P
                End If
            End If
        Next
        Return ""
    End Function
End Class
