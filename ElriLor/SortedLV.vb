' A ListView that keeps a ListViewColumnSorter as its item sorter, so header clicks and SortOnCol
' calls change the sorter's column and order and then re-sort the rows.
Imports System.Windows.Forms

Public Class SortedLV
Inherits ListView
    Private ColSrtr As ListViewColumnSorter
    Public Sub SortOnCol(ByVal id As Integer)
        ' Repeating the current column toggles direction, while a different column starts
        ' ascending, so clicking column 2 twice gives ascending then descending.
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
        Sort()
    End Sub

    Public Sub SortOnCol(ByVal id As Integer, ByVal Order As SortOrder)
        ColSrtr.SortColumn = id
        ColSrtr.Order = Order
        Sort()
    End Sub

    Public Property DataRangeCol As Integer
        Get
            Return ColSrtr.DataRangeCol
        End Get
        Set(ByVal Value As Integer)
            ColSrtr.DataRangeCol = Value
        End Set
    End Property

    Public Sub New()
        ' Created first because every other member reads the sorter.
        ColSrtr = New ListViewColumnSorter()
        Me.ListViewItemSorter = ColSrtr
    End Sub

    Protected Overrides Sub OnColumnClick(e As ColumnClickEventArgs)
        MyBase.OnColumnClick(e)
        SortOnCol(e.Column)
    End Sub
End Class
