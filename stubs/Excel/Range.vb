' Stands in for the Range and Font objects of Microsoft.Office.Interop.Excel (Excel through COM),
' which Mono lacks: cells of an NPOI sheet. Only the members the parts call.
Imports NPOI.SS.UserModel

Namespace Microsoft.Office.Interop.Excel

    ''' <summary>
    ''' Maps Excel's Range and Font onto cells of an NPOI sheet through 1-based row and column
    ''' bounds and a kind that decides whether an index picks a row, a column or a cell. Every call
    ''' that changes cells marks the workbook unsaved.
    ''' </summary>
    Public Class Range
        Friend Const MaxRow As Integer = 1048576
        Friend Const MaxCol As Integer = 16384
        Friend Enum Kinds
            Cells
            Rows
            Columns
        End Enum

        Private ReadOnly WS As Worksheet
        Private ReadOnly R1, C1, R2, C2 As Integer
        Private ReadOnly Kind As Kinds

        Friend Sub New(fWS As Worksheet, fR1 As Integer, fC1 As Integer, fR2 As Integer, fC2 As Integer, Optional fKind As Kinds = Kinds.Cells)
            WS = fWS : R1 = fR1 : C1 = fC1 : R2 = fR2 : C2 = fC2 : Kind = fKind
        End Sub

        ' The last row and column of this range that can hold a cell of the sheet.
        Friend ReadOnly Property LastRow As Integer
            Get
                Return Math.Min(R2, WS.Sheet.LastRowNum + 1)
            End Get
        End Property

        Friend ReadOnly Property LastCol As Integer
            Get
                Dim M As Integer = 0
                For R As Integer = R1 To LastRow
                    Dim Rw As IRow = WS.Sheet.GetRow(R - 1)
                    If Rw IsNot Nothing Then M = Math.Max(M, CInt(Rw.LastCellNum))
                Next
                Return Math.Min(C2, M)
            End Get
        End Property

        Private Function GetCell(R As Integer, C As Integer, Create As Boolean) As ICell
            Dim Rw As IRow = WS.Sheet.GetRow(R - 1)
            If Rw Is Nothing Then
                If Not Create Then Return Nothing
                Rw = WS.Sheet.CreateRow(R - 1)
            End If
            Dim Cl As ICell = Rw.GetCell(C - 1)
            If Cl Is Nothing AndAlso Create Then Cl = Rw.CreateCell(C - 1)
            Return Cl
        End Function

        Friend Function CellText(R As Integer, C As Integer) As String
            Dim Cl As ICell = GetCell(R, C, False)
            If Cl Is Nothing Then Return ""
            Return WS.WB.Formatter.FormatCellValue(Cl, WS.WB.Evaluator)
        End Function

        Private Iterator Function ExistingCells() As IEnumerable(Of ICell)
            For R As Integer = R1 To LastRow
                Dim Rw As IRow = WS.Sheet.GetRow(R - 1)
                If Rw Is Nothing Then Continue For
                For C As Integer = C1 To Math.Min(C2, CInt(Rw.LastCellNum))
                    Dim Cl As ICell = Rw.GetCell(C - 1)
                    If Cl IsNot Nothing Then Yield Cl
                Next
            Next
        End Function

        Private Shared Function Given(O As Object) As Boolean
            Return O IsNot Nothing AndAlso O IsNot System.Reflection.Missing.Value
        End Function

        ''' <summary>
        ''' Cells(row, column) relative to this range; on Rows or Columns the n-th row or column,
        ''' and on Columns also letters such as "A:D". Assigning sets the value of those cells.
        ''' </summary>
        Default Public Property Item(RowIndex As Object, Optional ColumnIndex As Object = Nothing) As Object
            Get
                Return Part(RowIndex, ColumnIndex)
            End Get
            Set(value As Object)
                Part(RowIndex, ColumnIndex).Value = value
            End Set
        End Property

        Private Function Part(RowIndex As Object, ColumnIndex As Object) As Range
            Select Case Kind
                Case Kinds.Rows
                    Dim R As Integer = R1 + CInt(RowIndex) - 1
                    Return New Range(WS, R, C1, R, C2)
                Case Kinds.Columns
                    If TypeOf RowIndex Is String Then
                        Dim P() As String = CStr(RowIndex).Split(":"c)
                        Return New Range(WS, R1, ColNo(P(0)), R2, ColNo(P(P.Length - 1)))
                    End If
                    Dim C As Integer = C1 + CInt(RowIndex) - 1
                    Return New Range(WS, R1, C, R2, C)
                Case Else
                    Dim R As Integer = R1 + CInt(RowIndex) - 1
                    Dim C As Integer = C1 + If(Given(ColumnIndex), CInt(ColumnIndex), 1) - 1
                    Return New Range(WS, R, C, R, C)
            End Select
        End Function

        Private Shared Function ColNo(Letters As String) As Integer
            Return NPOI.SS.Util.CellReference.ConvertColStringToIndex(Letters.Trim().Replace("$", "")) + 1
        End Function

        Public ReadOnly Property Cells As Range
            Get
                Return New Range(WS, R1, C1, R2, C2)
            End Get
        End Property

        Public ReadOnly Property Rows As Range
            Get
                Return New Range(WS, R1, C1, R2, C2, Kinds.Rows)
            End Get
        End Property

        Public ReadOnly Property Columns As Range
            Get
                Return New Range(WS, R1, C1, R2, C2, Kinds.Columns)
            End Get
        End Property

        Public ReadOnly Property EntireColumn As Range
            Get
                Return New Range(WS, 1, C1, MaxRow, C2, Kinds.Columns)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Select Case Kind
                    Case Kinds.Rows : Return R2 - R1 + 1
                    Case Kinds.Columns : Return C2 - C1 + 1
                    Case Else : Return (R2 - R1 + 1) * (C2 - C1 + 1)
                End Select
            End Get
        End Property

        ''' <summary>The absolute address, e.g. "$B$1" or "$A$1:$C$3".</summary>
        Public ReadOnly Property Address As String
            Get
                Dim A As String = New NPOI.SS.Util.CellReference(R1 - 1, C1 - 1, True, True).FormatAsString()
                If R2 <> R1 OrElse C2 <> C1 Then A &= ":" & New NPOI.SS.Util.CellReference(R2 - 1, C2 - 1, True, True).FormatAsString()
                Return A
            End Get
        End Property

        ''' <summary>The text the first cell shows, in its number format.</summary>
        Public ReadOnly Property Text As Object
            Get
                Return CellText(R1, C1)
            End Get
        End Property

        ''' <summary>
        ''' The first cell's value: a number, a date for a date-formatted number, text or a
        ''' Boolean. Assigned text that reads as a number is stored as a number, and a leading
        ''' apostrophe keeps the rest as text, as typing it into Excel does.
        ''' </summary>
        Public Property Value As Object
            Get
                ' Only the first cell is read, unlike Excel, which gives a two-dimensional array
                ' for a range of several cells.
                Dim Cl As ICell = GetCell(R1, C1, False)
                If Cl Is Nothing Then Return Nothing
                Dim T As CellType = Cl.CellType
                If T = CellType.Formula Then T = Cl.CachedFormulaResultType
                Select Case T
                    Case CellType.Numeric
                        If DateUtil.IsCellDateFormatted(Cl) Then Return Cl.DateCellValue.Value
                        Return Cl.NumericCellValue
                    Case CellType.String : Return Cl.StringCellValue
                    Case CellType.Boolean : Return Cl.BooleanCellValue
                    Case Else : Return Nothing
                End Select
            End Get
            Set(value As Object)
                ' Unlike Excel, which sets every cell of the range, this leaves a cell unset when
                ' it lies below the sheet's last row or right of the last column that the range's
                ' rows hold, unless it is in the range's first row or column; on an empty sheet,
                ' assigning to A1:C3 sets A1 alone.
                For R As Integer = R1 To Math.Min(R2, Math.Max(LastRow, R1))
                    For C As Integer = C1 To Math.Min(C2, Math.Max(LastCol, C1))
                        SetCell(GetCell(R, C, True), value)
                    Next
                Next
                WS.WB.Saved = False
            End Set
        End Property

        Private Shared Sub SetCell(Cl As ICell, V As Object)
            Dim D As Double
            If V Is Nothing OrElse (TypeOf V Is String AndAlso CStr(V) = "") Then
                Cl.SetBlank()
            ElseIf TypeOf V Is Boolean Then
                Cl.SetCellValue(CBool(V))
            ElseIf TypeOf V Is String AndAlso CStr(V).StartsWith("'") Then
                Cl.SetCellValue(CStr(V).Substring(1))
            ElseIf IsNumeric(V) AndAlso Double.TryParse(CStr(V), Globalization.NumberStyles.Float, Globalization.CultureInfo.CurrentCulture, D) Then
                Cl.SetCellValue(D)
            Else
                Cl.SetCellValue(CStr(V))
            End If
        End Sub

        ''' <summary>Sets the number format of the cells the range holds, e.g. "yyyy-mm-dd" or "0.00".</summary>
        Public WriteOnly Property NumberFormat As Object
            Set(value As Object)
                ' Only cells that already exist take the format, and the value cannot be read
                ' back, whereas in Excel the empty cells of the range take it too and NumberFormat
                ' can be read.
                Dim Fmt As Short = WS.WB.Book.CreateDataFormat().GetFormat(CStr(value))
                For Each Cl As ICell In ExistingCells()
                    Cl.CellStyle = DerivedStyle(Cl.CellStyle, "F" & Fmt, Sub(S) S.DataFormat = Fmt)
                Next
                WS.WB.Saved = False
            End Set
        End Property

        ' A copy of a cell style with one change, made once per workbook and reused.
        Friend Function DerivedStyle(Orig As ICellStyle, Change As String, Apply As Action(Of ICellStyle)) As ICellStyle
            Dim Key As String = Orig.Index & "|" & Change
            Dim S As ICellStyle = Nothing
            If Not WS.WB.Styles.TryGetValue(Key, S) Then
                S = WS.WB.Book.CreateCellStyle()
                S.CloneStyleFrom(Orig)
                Apply(S)
                WS.WB.Styles(Key) = S
            End If
            Return S
        End Function

        Public ReadOnly Property Font As Font
            Get
                Return New Font(Me)
            End Get
        End Property

        Friend Sub SetBold(B As Boolean)
            For Each Cl As ICell In ExistingCells()
                Dim Orig As ICellStyle = Cl.CellStyle
                Cl.CellStyle = DerivedStyle(Orig, "B" & B, Sub(S)
                                                                Dim OrigFont As IFont = Orig.GetFont(WS.WB.Book)
                                                                Dim NF As IFont = WS.WB.Book.CreateFont()
                                                                NF.FontName = OrigFont.FontName
                                                                NF.FontHeightInPoints = OrigFont.FontHeightInPoints
                                                                NF.IsItalic = OrigFont.IsItalic
                                                                NF.Color = OrigFont.Color
                                                                NF.IsBold = B
                                                                S.SetFont(NF)
                                                            End Sub)
            Next
            WS.WB.Saved = False
        End Sub

        ''' <summary>Widens each column to its longest shown text.</summary>
        Public Sub AutoFit()
            ' Unlike Excel, this accepts a range that is not made of whole rows or columns, counts
            ' characters instead of measuring the font, reads every row of the sheet, and never
            ' makes a column narrower than ten characters.
            For C As Integer = C1 To Math.Max(C1, LastCol)
                Dim W As Integer = 8
                For R As Integer = 1 To WS.Sheet.LastRowNum + 1
                    W = Math.Max(W, CellText(R, C).Length)
                Next
                WS.Sheet.SetColumnWidth(C - 1, Math.Min(255, W + 2) * 256)
            Next
            WS.WB.Saved = False
        End Sub

        Public Sub [Select]()
            ' Excel would also make this range the selection; here the sheet is only activated.
            WS.Activate()
        End Sub
    End Class

    Public Class Font
        Private ReadOnly Rng As Range

        Friend Sub New(fRng As Range)
            Rng = fRng
        End Sub

        ''' <summary>
        ''' This is write-only and, like NumberFormat, it styles only cells that already exist,
        ''' unlike Excel's Font.Bold.
        ''' </summary>
        Public WriteOnly Property Bold As Object
            Set(value As Object)
                Rng.SetBold(CBool(value))
            End Set
        End Property
    End Class

End Namespace
