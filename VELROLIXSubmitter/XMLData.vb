''' <summary>What the gateway answered: qualifier, correlation ID, where and how often to poll, the errors.</summary>
Public Module XMLData
    ''' <summary>
    ''' Parses the gateway's reply once, on construction, into the fields the submitter reads.
    ''' </summary>
    Friend Class Answer
        Public Doc As New XmlDocument
        Public Qualifier, CorrID, PollURL, Cls As String
        Public PollInterval As Integer = 1
        Public Errors As String = ""

        Public Sub New(ByVal Xml As String)
            ' Whitespace is preserved so that Save writes the answer as it came, apart from the
            ' added stylesheet line.
            Doc.PreserveWhitespace = True
            Doc.LoadXml(Xml)
            Dim NS As New XmlNamespaceManager(Doc.NameTable)
            ' The prefix g is bound to the XMLTasks.GT namespace, and every path is taken from the
            ' root element.
            NS.AddNamespace("g", XMLTasks.GT)
            Qualifier = Txt("g:Header/g:MessageDetails/g:Qualifier", NS)
            CorrID = Txt("g:Header/g:MessageDetails/g:CorrelationID", NS)
            Cls = Txt("g:Header/g:MessageDetails/g:Class", NS)
            PollURL = Txt("g:Header/g:MessageDetails/g:ResponseEndPoint", NS)
            Dim PI As XmlAttribute = Doc.DocumentElement.SelectSingleNode("g:Header/g:MessageDetails/g:ResponseEndPoint/@PollInterval", NS)
            ' The default of 1 second stays unless the attribute is positive; "10" gives 10.
            If PI IsNot Nothing AndAlso Val(PI.Value) > 0 Then PollInterval = CInt(Val(PI.Value))
            For Each E As XmlNode In Doc.DocumentElement.SelectNodes("g:GovTalkDetails/g:GovTalkErrors/g:Error", NS)
                ' Each error adds a line of the form "Number: Text".
                Errors &= E.SelectSingleNode("g:Number", NS).InnerText & ": " & E.SelectSingleNode("g:Text", NS).InnerText & vbCrLf
            Next
        End Sub

        Private Function Txt(ByVal P As String, ByVal NS As XmlNamespaceManager) As String
            Dim N As XmlNode = Doc.DocumentElement.SelectSingleNode(P, NS)
            ' A missing node gives "", so a reply without a class or poll address leaves those
            ' fields empty.
            Return If(N Is Nothing, "", N.InnerText.Trim())
        End Function

        ''' <summary>The answer as a file to keep, shown with the receipt stylesheet beside it.</summary>
        Public Sub Save(ByVal File As String)
            ' The href is relative, so the stylesheet must sit in the same folder as the saved
            ' file.
            Doc.InsertBefore(Doc.CreateProcessingInstruction("xml-stylesheet", "type=""text/xsl"" href=""HMRCReceipt.xsl"""), Doc.DocumentElement)
            Doc.Save(File)
        End Sub
    End Class
End Module
