' Stands in for Microsoft.VisualBasic.Compatibility.VB6.Support (the VB6 compatibility library),
' which Mono does not have: only the members the parts call (Format, GetItemData, SetItemData, GetItemString).
Imports System.Runtime.CompilerServices

Namespace Microsoft.VisualBasic.Compatibility.VB6

    Public Module Support

        Private ReadOnly ItemDatas As New ConditionalWeakTable(Of Control, Dictionary(Of Object, Integer))

        Private Class SameItem
            Implements IEqualityComparer(Of Object)
            Public Overloads Function Equals(x As Object, y As Object) As Boolean Implements IEqualityComparer(Of Object).Equals
                Return x Is y
            End Function
            Public Overloads Function GetHashCode(o As Object) As Integer Implements IEqualityComparer(Of Object).GetHashCode
                Return RuntimeHelpers.GetHashCode(o)
            End Function
        End Class

        ' VB6 reads y, d and m in either case; m is the month, except right after an hour (h or hh), where it is the minute.
        Public Function Format(Expression As Object, Optional Style As String = "", Optional DayOfWeek As FirstDayOfWeek = FirstDayOfWeek.Sunday, Optional WeekOfYear As FirstWeekOfYear = FirstWeekOfYear.Jan1) As String
            If TypeOf Expression Is Date AndAlso Style IsNot Nothing Then
                Dim S As String = Style.Replace("Y", "y").Replace("D", "d")
                Style = Text.RegularExpressions.Regex.Replace(S, "(?i)m+", Function(M) If(Text.RegularExpressions.Regex.IsMatch(S.Substring(0, M.Index), "(?i)h[^a-z]*$"), M.Value.ToLower(), M.Value.ToUpper()))
            End If
            Return Strings.Format(Expression, Style)
        End Function

        ' The data is kept with the list item, so it follows the item when the list is sorted or items are removed.
        Public Sub SetItemData(Control As Control, Index As Integer, ItemData As Integer)
            Dim Item As Object = CObj(Control).Items(Index)
            ItemDatas.GetValue(Control, Function(c) New Dictionary(Of Object, Integer)(New SameItem))(Item) = ItemData
        End Sub

        Public Function GetItemData(Control As Control, Index As Integer) As Integer
            Dim Item As Object = CObj(Control).Items(Index)
            Dim Datas As Dictionary(Of Object, Integer) = Nothing
            Dim D As Integer
            If ItemDatas.TryGetValue(Control, Datas) AndAlso Datas.TryGetValue(Item, D) Then Return D
            Return 0
        End Function

        Public Function GetItemString(Control As Control, Index As Integer) As String
            Return CType(Control, ListControl).GetItemText(CObj(Control).Items(Index))
        End Function

    End Module

End Namespace
