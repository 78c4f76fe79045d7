''' <summary>
''' A ListView that sorts its items through one ListViewColumnSorter, installed as the item sorter
''' in the constructor; a column click or a SortOnCol call sets that sorter's column and order, then
''' re-sorts.
''' </summary>
Public Class SortedLV
    Inherits ListView
    Private ColSrtr As New ListViewColumnSorter()

    Public Sub SortOnCol(ByVal id As Integer)
        ' Clicking the current column again flips the direction; None and Descending both become
        ' Ascending, so the first click on column 0 sorts ascending.
        If id = ColSrtr.SortColumn Then
            If ColSrtr.Order = SortOrder.Ascending Then
                ColSrtr.Order = SortOrder.Descending
            Else
                ColSrtr.Order = SortOrder.Ascending
            End If
        Else
            ColSrtr.SortColumn = id
            ColSrtr.Order = SortOrder.Ascending
        End If
        Me.Sort()
    End Sub

    Public Sub SortOnCol(ByVal id As Integer, Order As SortOrder)
        ColSrtr.SortColumn = id
        ColSrtr.Order = Order
        Me.Sort()
    End Sub

    ''' <summary>
    ''' Passes through to the sorter, where -1 means no column is read as a date range.
    ''' </summary>
    Public Property DataRangeCol As Integer
        Get
            DataRangeCol = ColSrtr.DataRangeCol
        End Get
        Set(value As Integer)
            ColSrtr.DataRangeCol = value
        End Set
    End Property

    Public Sub New()

        Me.ListViewItemSorter = CType(ColSrtr, System.Collections.IComparer)

    End Sub

    Protected Overrides Sub OnColumnClick(e As ColumnClickEventArgs)
        MyBase.OnColumnClick(e)
        Me.SortOnCol(e.Column)
    End Sub

End Class
