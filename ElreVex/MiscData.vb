' Clears form fields and moves values between text boxes or combo boxes and child elements of an
' XML node, using each control's Name as the element name. The SetTextbox and SetCombobox routines
' load a control and store the loaded text in its Tag. The SetNode routines later compare Text
' with Tag, write only changed values and then refresh the Tag, so a load must come before a save
' for change detection to work. Sender ID and password are stored encrypted under EncSenderID and
' EncSenderPassword. In RTI.TestMode the office and sender fields use the fixed constants instead
' of the XML.
Imports System.Xml
Module miscData
    ''' <summary>
    ''' Only GroupBox children are searched recursively. Text boxes are emptied, combo boxes are
    ''' deselected, and other controls are left as they are.
    ''' </summary>
    Public Sub ClearForm(ByRef frm As Form)
        For Each c As Control In frm.Controls
            If TypeOf c Is GroupBox Then
                ClearFormGB(c)
            ElseIf TypeOf c Is TextBox Then
                c.Text = ""
            ElseIf TypeOf c Is ComboBox Then
                CType(c, ComboBox).SelectedIndex = -1
            End If
        Next
    End Sub
    Public Sub ClearFormGB(ByRef frm As GroupBox)
        For Each c As Control In frm.Controls
            If TypeOf c Is GroupBox Then
                ClearFormGB(c)
            ElseIf TypeOf c Is TextBox Then
                c.Text = ""
            ElseIf TypeOf c Is ComboBox Then
                CType(c, ComboBox).SelectedIndex = -1
            End If
        Next
    End Sub
    Public Const OffRef = "A564"
    Public Const OffNo = "564"
    Public Const sID = "<SENDER_ID>"
    Public Const SPWD = "<SENDER_PASSWORD>"
    Function GetTextTest(ByRef Node As XmlNode, ByRef N As String) As String
        On Error Resume Next
        GetTextTest = ""

        ' Names are compared case-insensitively. Outside test mode the two office names fall
        ' through to the final branch and are read like any other element.
        If StrComp(N, "HMRCOfficeNo", CompareMethod.Text) = 0 And RTI.TestMode Then
            GetTextTest = OffNo
        ElseIf StrComp(N, "HMRCOfficeRef", CompareMethod.Text) = 0 And RTI.TestMode Then
            GetTextTest = OffRef
        ElseIf StrComp(N, "SenderPassword", CompareMethod.Text) = 0 Then
            If RTI.TestMode Then GetTextTest = SPWD
            ' If decoding fails, On Error Resume Next keeps the empty string set at the top
            ' as the result.
            If Not RTI.TestMode Then GetTextTest = My.Application.AdvSetting.StringDec(Node.SelectSingleNode("EncSenderPassword").InnerText)
        ElseIf StrComp(N, "SenderID", CompareMethod.Text) = 0 Then
            If RTI.TestMode Then GetTextTest = sID
            If Not RTI.TestMode Then GetTextTest = My.Application.AdvSetting.StringDec(Node.SelectSingleNode("EncSenderID").InnerText)
        Else
            ' A missing element raises an error that On Error Resume Next skips, so the empty
            ' string set above is returned.
            GetTextTest = Node.SelectSingleNode(N).InnerText
        End If
    End Function
    ''' <summary>
    ''' Chooses the source the same way as GetTextTest, keyed by the text box's Name. If the element
    ''' is missing, the text box keeps its previous text, and that text then becomes its Tag.
    ''' </summary>
    Sub SetTextboxTest(ByRef Node As XmlNode, ByRef TB As TextBox)
        On Error Resume Next

        If StrComp(TB.Name, "HMRCOfficeNo", CompareMethod.Text) = 0 And RTI.TestMode Then
            TB.Text = OffNo
        ElseIf StrComp(TB.Name, "HMRCOfficeRef", CompareMethod.Text) = 0 And RTI.TestMode Then
            TB.Text = OffRef
        ElseIf StrComp(TB.Name, "SenderPassword", CompareMethod.Text) = 0 Then
            If RTI.TestMode Then
                TB.Text = SPWD
            Else
                TB.Text = My.Application.AdvSetting.StringDec(Node.SelectSingleNode("EncSenderPassword").InnerText)
            End If
        ElseIf StrComp(TB.Name, "SenderID", CompareMethod.Text) = 0 Then
            If RTI.TestMode Then
                TB.Text = sID
            Else
                TB.Text = My.Application.AdvSetting.StringDec(Node.SelectSingleNode("EncSenderID").InnerText)
            End If
        Else
            TB.Text = Node.SelectSingleNode(TB.Name).InnerText
        End If
        ' The Tag holds the loaded value so that SetNodeTest can detect edits.
        TB.Tag = TB.Text
    End Sub
    Sub SetCombobox(ByRef Node As XmlNode, ByRef TB As ComboBox)
        On Error Resume Next
        TB.Text = Node.SelectSingleNode(TB.Name).InnerText
        TB.Tag = TB.Text
    End Sub
    Sub SetNodeTest(ByRef Doc As XmlDocument, ByRef Node As XmlNode, ByRef TB As TextBox)
        On Error Resume Next
        ' Unchanged text is not written. The Tag is updated even where test mode skipped the
        ' write, so the same value is not tried again.
        If TB.Text <> TB.Tag Then
            If StrComp(TB.Name, "HMRCOfficeNo", CompareMethod.Text) = 0 And RTI.TestMode Then
                'do nothing in TestMode
            ElseIf StrComp(TB.Name, "HMRCOfficeRef", CompareMethod.Text) = 0 And RTI.TestMode Then
                'do nothing in TestMode
            ElseIf StrComp(TB.Name, "SenderPassword", CompareMethod.Text) = 0 Then
                ' The trimmed text is encrypted before it is stored. In test mode sender values
                ' are never written.
                If Not RTI.TestMode Then setNode(Doc, Node, "EncSenderPassword", My.Application.AdvSetting.StringEnc(Trim(TB.Text)))
            ElseIf StrComp(TB.Name, "SenderID", CompareMethod.Text) = 0 Then
                If Not RTI.TestMode Then setNode(Doc, Node, "EncSenderID", My.Application.AdvSetting.StringEnc(Trim(TB.Text)))
            Else
                setNode(Doc, Node, TB.Name, Trim(TB.Text))
            End If
            TB.Tag = TB.Text
        End If
    End Sub
    ''' <summary>
    ''' Reuses an existing child element of that name or appends a new one, so repeated saves do not
    ''' create duplicate elements.
    ''' </summary>
    Private Sub setNode(ByVal DOC As XmlDocument, ByRef Node As XmlNode, N As String, V As String)
        Dim EL As XmlElement

        EL = Node.SelectSingleNode(N)
        If EL Is Nothing Then
            EL = DOC.CreateElement(N)
            Node.AppendChild(EL)
        End If
        EL.InnerText = V
    End Sub
    Sub SetNodeCB(ByRef Doc As XmlDocument, ByRef Node As XmlNode, ByRef TB As ComboBox)
        On Error Resume Next
        ' Unlike the text box version, this stores the combo text without trimming it.
        If TB.Text <> TB.Tag Then
            Dim EL As XmlElement

            EL = Node.SelectSingleNode(TB.Name)
            If EL Is Nothing Then
                EL = Doc.CreateElement(TB.Name)
                Node.AppendChild(EL)
            End If
            EL.InnerText = TB.Text
            TB.Tag = TB.Text
        End If
    End Sub
    ''' <summary>
    ''' Writes V every time and does not touch any Tag.
    ''' </summary>
    Sub SetNodeText(ByRef Doc As XmlDocument, ByRef Node As XmlNode, ByRef Nm As String, ByRef V As String)
        On Error Resume Next
        Dim EL As XmlElement

        EL = Node.SelectSingleNode(Nm)
        If EL Is Nothing Then
            EL = Doc.CreateElement(Nm)
            Node.AppendChild(EL)
        End If
        EL.InnerText = V
    End Sub
    Public Function GetText(ByRef Node As XmlNode, ByRef N As String) As String
        On Error Resume Next

        ' If the element is missing, the result stays Nothing rather than an empty string.
        GetText = Node.SelectSingleNode(N).InnerText
    End Function
    Public Sub SetTextbox(ByRef Node As XmlNode, ByRef TB As TextBox)
        On Error Resume Next

        TB.Text = Node.SelectSingleNode(TB.Name).InnerText
        TB.Tag = TB.Text
    End Sub
    ''' <summary>
    ''' This text box overload writes the untrimmed Text on every call and leaves the Tag unchanged.
    ''' </summary>
    Sub setNode(ByRef Doc As XmlDocument, ByRef Node As XmlNode, ByRef TB As TextBox)
        On Error Resume Next
        Dim EL As XmlElement

        EL = Node.SelectSingleNode(TB.Name)
        If EL Is Nothing Then
            EL = Doc.CreateElement(TB.Name)
            Node.AppendChild(EL)
        End If
        EL.InnerText = TB.Text
    End Sub

End Module
