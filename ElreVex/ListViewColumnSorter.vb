''' <summary>
''' Compares two list items by the text in one column. Every item must have a subitem at SortColumn,
''' or Compare fails.
''' </summary>
Public Class ListViewColumnSorter
    Implements IComparer

    ' Specifies the column to be sorted 
    Private ColumnToSort As Integer

    ' Specifies the order in which to sort (i.e. 'Ascending'). 
    Private OrderOfSort As SortOrder

    ' Case insensitive comparer object 
    Private ObjectCompare As System.Collections.CaseInsensitiveComparer

    Public DataRangeCol As Integer = -1

    ' Class constructor.  Initializes various elements 
    Public Sub New()

        ' Initialize the column to '0'.  
        ColumnToSort = 0

        ' Initialize the sort order to 'none'. 
        OrderOfSort = SortOrder.None

        ' Initialize the CaseInsensitiveComparer object.  
        ObjectCompare = New System.Collections.CaseInsensitiveComparer()


    End Sub

    ' This method is inherited from the IComparer interface.  It compares the two objects passed using a case insensitive comparison. 
    Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare

        Dim retval As Integer
        Dim compareResult As Integer
        Dim listviewX As ListViewItem
        Dim listviewY As ListViewItem

        ' Cast the objects to be compared to ListViewItem objects. 
        listviewX = CType(x, ListViewItem)
        listviewY = CType(y, ListViewItem)

        ' Dates are tried first, then numbers, so text that reads as both sorts as a date. When
        ' only one side parses, the pair is compared as case-insensitive text.
        If IsDate(listviewX.SubItems(ColumnToSort).Text) And IsDate(listviewY.SubItems(ColumnToSort).Text) Then
            Dim DateX, DateY As Date
            DateX = CDate(listviewX.SubItems(ColumnToSort).Text)
            DateY = CDate(listviewY.SubItems(ColumnToSort).Text)
            compareResult = ObjectCompare.Compare(DateX, DateY)
        ElseIf IsNumeric(listviewX.SubItems(ColumnToSort).Text) And IsNumeric(listviewY.SubItems(ColumnToSort).Text) Then
            Dim DecX, DecY As Decimal
            DecX = CDec(listviewX.SubItems(ColumnToSort).Text)
            DecY = CDec(listviewY.SubItems(ColumnToSort).Text)
            compareResult = ObjectCompare.Compare(DecX, DecY)
        Else
            ' A range is tried only on DataRangeCol, after the date and number tests fail.
            If ColumnToSort = DataRangeCol Then
                If IsDateRange(listviewX.SubItems(ColumnToSort).Text) AndAlso IsDateRange(listviewY.SubItems(ColumnToSort).Text) Then
                    Dim DateX1, DateX2, DateY1, DateY2 As Date
                    DateX1 = GetStart(listviewX.SubItems(ColumnToSort).Text)
                    DateX2 = GetEnd(listviewX.SubItems(ColumnToSort).Text)
                    DateY1 = GetStart(listviewY.SubItems(ColumnToSort).Text)
                    DateY2 = GetEnd(listviewY.SubItems(ColumnToSort).Text)
                    ' Ranges order by start date; equal starts fall back to end date.
                    compareResult = ObjectCompare.Compare(DateX1, DateY1)
                    If compareResult = 0 Then
                        compareResult = ObjectCompare.Compare(DateX2, DateY2)
                    End If
                    ' This result is returned directly, so the ascending or descending
                    ' step below is applied here as well.
                    Return If(OrderOfSort = SortOrder.Ascending, compareResult, If(OrderOfSort = SortOrder.Descending, -compareResult, 0))
                End If
            End If
            compareResult = ObjectCompare.Compare(listviewX.SubItems(ColumnToSort).Text, listviewY.SubItems(ColumnToSort).Text)
        End If

        ' Calculate correct return value based on object comparison 
        If (OrderOfSort = SortOrder.Ascending) Then
            ' Ascending sort is selected, return normal result of compare operation 
            Return compareResult
        ElseIf (OrderOfSort = SortOrder.Descending) Then
            ' Descending sort is selected, return negative result of compare operation 
            Return (-compareResult)
        Else
            ' Return '0' to indicate they are equal 
            Return 0
        End If

    End Function

    ' Gets or sets the number of the column to which to apply the sorting operation.  
    Public Property SortColumn() As Integer
        Set(value As Integer)
            ColumnToSort = value
        End Set
        Get
            Return ColumnToSort
        End Get
    End Property


    ' Gets or sets the order of sorting to apply (for example, 'Ascending' or 'Descending'). 
    Public Property Order() As SortOrder
        Set(value As SortOrder)
            OrderOfSort = value
        End Set
        Get
            Return OrderOfSort
        End Get
    End Property

    ''' <summary>
    ''' True only for two parseable dates joined by the first " - ". Anything after that separator
    ''' is kept in the second part.
    ''' </summary>
    Private Function IsDateRange(S As String) As Boolean
        If S = "" Then
            IsDateRange = False
        Else
            Dim DR() As String = Split(S, " - ", 2)
            If UBound(DR) = 0 Then      'Not split
                IsDateRange = False
            ElseIf IsDate(DR(0)) AndAlso IsDate(DR(1)) Then
                IsDateRange = True
            Else
                IsDateRange = False
            End If
        End If
    End Function

    ''' <summary>
    ''' Call this only after IsDateRange is true; the text of the part is converted to a Date
    ''' implicitly.
    ''' </summary>
    Private Function GetStart(S As String) As Date
        Dim DR() As String = Split(S, " - ", 2)
        GetStart = DR(0)
    End Function

    Private Function GetEnd(S As String) As Date
        Dim DR() As String = Split(S, " - ", 2)
        GetEnd = DR(1)
    End Function

End Class
