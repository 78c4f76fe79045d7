''' <summary>
''' Key filter, list and form helpers of the NEST employers form (the modules it imports as
''' AlveNia.misc and AlveNia.miscData). A list row's data is its Tag, the record ID as text.
''' </summary>
Module misc
    ''' <summary>Lets digits and control keys through; any other key becomes 0 and is dropped.</summary>
    Public Function fNbrI(ByRef fKey As Short) As Short
        Select Case fKey
            Case 0 To 31, 48 To 57
                fNbrI = fKey
            Case Else
                fNbrI = 0
                fKey = fNbrI
        End Select
    End Function

    ''' <summary>The row whose Tag is ID, or Nothing.</summary>
    Public Function GetLVIByData(ByVal lv As ListView, ByVal ID As Long) As ListViewItem
        For Each LI As ListViewItem In lv.Items
            If Val(LI.Tag) = ID Then Return LI
        Next
        Return Nothing
    End Function

    ''' <summary>Selects the row whose Tag is ID and brings it into view; with no such row nothing is selected.</summary>
    Public Sub setLVByData(ByVal lv As ListView, ByVal ID As Long)
        lv.SelectedItems.Clear()
        Dim LI As ListViewItem = GetLVIByData(lv, ID)
        If LI IsNot Nothing Then
            LI.Selected = True
            LI.EnsureVisible()
        End If
    End Sub

    ''' <summary>
    ''' Empties the text boxes and combo boxes of the form and of its group boxes, as 008's
    ''' miscData.ClearForm does (that module needs 008's own program parts, so it cannot be shared).
    ''' </summary>
    Public Sub ClearForm(ByVal frm As Control)
        For Each c As Control In frm.Controls
            If TypeOf c Is GroupBox Then
                ClearForm(c)
            ElseIf TypeOf c Is TextBox Then
                c.Text = ""
            ElseIf TypeOf c Is ComboBox Then
                CType(c, ComboBox).SelectedIndex = -1
            End If
        Next
    End Sub
End Module
