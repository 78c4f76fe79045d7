' Copies a ListView's headers and rows into a new one-sheet Excel workbook, bolds the header row,
' auto-fits the used columns and leaves Excel open and visible for the user. Line breaks become
' bare carriage returns in the ListView itself as well as in the cells.
Imports System.Reflection
Imports System.Windows.Forms
Imports Microsoft.Office.Interop.Excel
Imports Microsoft.Office.Interop
Module Export


    Public Sub exportToExcel(lstvw As ListView)
        Dim xlApplication As Excel.Application
        Dim xlWorkBook As Excel.Workbook
        Dim xlWorkSheet As Excel.Worksheet
        Dim i As Integer, Cnt As Integer, CR As Integer
        Dim ColLetter As String = ""
        xlApplication = New Excel.Application
        xlApplication.SheetsInNewWorkbook = 1
        xlWorkBook = xlApplication.Workbooks.Add(Reflection.Missing.Value)
        xlWorkSheet = CType(xlWorkBook.Worksheets(1), Excel.Worksheet)
        xlWorkSheet.Activate()
        Dim C2Limiter As Integer = lstvw.Columns.Count - 1
        For i = 0 To C2Limiter
            lstvw.Columns(i).Text = lstvw.Columns(i).Text.Replace(vbCrLf, vbCr)
            xlWorkSheet.Cells(1, i + 1) = lstvw.Columns(i).Text
            'Build column letters (for auto fit)
            ColLetter = Split(xlWorkSheet.Cells(1, i + 1).Address, "$")(1)
        Next
        For CR = 0 To lstvw.Items.Count - 1
            lstvw.Items(CR).Text = lstvw.Items(CR).Text.Replace(vbCrLf, vbCr)
            ' A leading apostrophe makes Excel store the item text as text, so values such as
            ' leading-zero codes are not turned into numbers.
            xlWorkSheet.Cells(CR + 2, 1) = "'" & lstvw.Items(CR).Text
            Cnt = lstvw.Items(CR).SubItems.Count - 1
            ' Sub-items beyond the header count are dropped.
            If Cnt > C2Limiter Then Cnt = C2Limiter
            For i = 1 To Cnt
                lstvw.Items(CR).SubItems(i).Text = lstvw.Items(CR).SubItems(i).Text.Replace(vbCrLf, vbCr)
                xlWorkSheet.Cells(CR + 2, i + 1) = lstvw.Items(CR).SubItems(i).Text
            Next
        Next
        xlWorkSheet.Rows(1, Reflection.Missing.Value).Font.Bold = True
        xlWorkSheet.Columns("A:" & ColLetter, Reflection.Missing.Value).EntireColumn.AutoFit()
        xlWorkBook.Activate()
        xlApplication.Visible = True
    End Sub

End Module
