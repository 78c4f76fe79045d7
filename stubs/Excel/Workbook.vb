' Stands in for the Workbook, Sheets and Worksheet objects of Microsoft.Office.Interop.Excel
' (Excel through COM), which Mono lacks: an NPOI workbook read from and written to the file.
' Only the members the parts call.
Imports System.IO
Imports NPOI.SS.UserModel

Namespace Microsoft.Office.Interop.Excel

    ''' <summary>
    ''' Opens a workbook file, or makes a new workbook of XLSX sheets, into an NPOI book that Sheets
    ''' and Worksheet index by position. Each change made through a Range clears Saved. Save, SaveAs
    ''' and Show write the book back to its path.
    ''' </summary>
    Public Interface _Workbook
        Sub Close(Optional SaveChanges As Object = Nothing)
    End Interface

    Public Interface _Worksheet
        Sub SaveAs(Filename As String, Optional FileFormat As Object = Nothing)
    End Interface

    Public Class Workbook
        Implements _Workbook

        Private Shared NewCount As Integer
        Private ReadOnly m_App As Application
        Private m_Path As String = ""
        Private m_Shown As Boolean
        Friend ReadOnly Book As IWorkbook
        Friend ReadOnly Formatter As New DataFormatter(Globalization.CultureInfo.CurrentCulture)
        Friend ReadOnly Evaluator As IFormulaEvaluator
        Friend ReadOnly Styles As New Dictionary(Of String, ICellStyle)

        Public Event BeforeClose(ByRef Cancel As Boolean)
        Public Event BeforeSave(SaveAsUI As Boolean, ByRef Cancel As Boolean)

        Public Property Saved As Boolean = True

        Friend Sub New(App As Application, Filename As String)
            m_App = App
            m_Path = Path.GetFullPath(Filename)
            Using FS As New FileStream(m_Path, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                Book = WorkbookFactory.Create(FS)
            End Using
            Evaluator = Book.GetCreationHelper().CreateFormulaEvaluator()
        End Sub

        Friend Sub New(App As Application, NoSheets As Integer)
            m_App = App
            Book = New NPOI.XSSF.UserModel.XSSFWorkbook()
            For I As Integer = 1 To Math.Max(NoSheets, 1)
                Book.CreateSheet("Sheet" & I)
            Next
            NewCount += 1
            m_NewName = "Book" & NewCount
            Evaluator = Book.GetCreationHelper().CreateFormulaEvaluator()
        End Sub
        Private ReadOnly m_NewName As String

        Public ReadOnly Property Application As Application
            Get
                Return m_App
            End Get
        End Property

        Public ReadOnly Property FullName As String
            Get
                Return If(m_Path = "", m_NewName, m_Path)
            End Get
        End Property

        Public ReadOnly Property Worksheets As Sheets
            Get
                Return New Sheets(Me)
            End Get
        End Property

        Public ReadOnly Property Sheets As Sheets
            Get
                Return New Sheets(Me)
            End Get
        End Property

        Public Sub Activate()
            m_App.ActiveWorkbook = Me
        End Sub

        ''' <summary>Writes the workbook to its file when it holds changes not yet written.</summary>
        Public Sub Save()
            If m_App.EnableEvents Then
                Dim Cancel As Boolean = False
                RaiseEvent BeforeSave(False, Cancel)
                If Cancel Then Return
            End If
            If Not Saved Then Write(m_Path)
            Saved = True
        End Sub

        ''' <summary>
        ''' Excel raises BeforeSave for SaveAs as well, but this never raises it. Any format other
        ''' than xlCSV writes the book in the format it was read or made in, whatever the file's
        ''' extension.
        ''' </summary>
        Public Sub SaveAs(Filename As Object, Optional FileFormat As Object = Nothing)
            If FileFormat IsNot Nothing AndAlso FileFormat IsNot System.Reflection.Missing.Value AndAlso CInt(FileFormat) = XlFileFormat.xlCSV Then
                ActiveSheet.SaveAs(CStr(Filename), FileFormat)
                Return
            End If
            m_Path = Path.GetFullPath(CStr(Filename))
            Write(m_Path)
            Saved = True
        End Sub

        Public Sub Close(Optional SaveChanges As Object = Nothing) Implements _Workbook.Close
            If m_App.EnableEvents Then
                Dim Cancel As Boolean = False
                RaiseEvent BeforeClose(Cancel)
                If Cancel Then Return
            End If
            ' When SaveChanges is left out, unsaved changes are dropped without a word, where
            ' Excel with alerts on would ask the user.
            If SaveChanges IsNot Nothing AndAlso SaveChanges IsNot System.Reflection.Missing.Value AndAlso CBool(SaveChanges) Then Save()
            m_App.Workbooks.List.Remove(Me)
            If m_App.ActiveWorkbook Is Me Then m_App.ActiveWorkbook = Nothing
        End Sub

        Friend ReadOnly Property ActiveSheet As Worksheet
            Get
                Return New Worksheet(Me, Book.ActiveSheetIndex)
            End Get
        End Property

        Private Sub Write(F As String)
            Using FS As New FileStream(F, FileMode.Create, FileAccess.Write)
                Book.Write(FS, False)
            End Using
        End Sub

        ''' <summary>
        ''' Hands the workbook to the desktop's program for spreadsheets, once, when the
        ''' application is visible. A new or changed workbook is written first so that program
        ''' sees what is in it.
        ''' </summary>
        Friend Sub Show()
            If Not m_App.Visible OrElse m_Shown Then Return
            If m_Path = "" Then
                SaveAs(Path.Combine(Path.GetTempPath(), m_NewName & ".xlsx"))
            ElseIf Not Saved Then
                Write(m_Path)
                Saved = True
            End If
            m_Shown = True
            ' A desktop without a program for the file type leaves the workbook open unseen.
            Try
                Process.Start(New ProcessStartInfo(m_Path) With {.UseShellExecute = True})
            Catch ex As ComponentModel.Win32Exception
            End Try
        End Sub
    End Class

    Public Class Sheets
        Private ReadOnly WB As Workbook

        Friend Sub New(fWB As Workbook)
            WB = fWB
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return WB.Book.NumberOfSheets
            End Get
        End Property

        ''' <summary>By 1-based position or by sheet name.</summary>
        Default Public ReadOnly Property Item(Index As Object) As Worksheet
            Get
                If TypeOf Index Is String Then
                    Dim I As Integer = WB.Book.GetSheetIndex(CStr(Index))
                    If I < 0 Then Throw New ArgumentException("No sheet named " & CStr(Index))
                    Return New Worksheet(WB, I)
                End If
                Dim N As Integer = CInt(Index)
                If N < 1 OrElse N > Count Then Throw New ArgumentOutOfRangeException(NameOf(Index))
                Return New Worksheet(WB, N - 1)
            End Get
        End Property
    End Class

    Public Class Worksheet
        Implements _Worksheet

        Friend ReadOnly WB As Workbook
        Friend ReadOnly Sheet As ISheet
        Private ReadOnly Idx As Integer

        Friend Sub New(fWB As Workbook, fIdx As Integer)
            WB = fWB
            Idx = fIdx
            Sheet = fWB.Book.GetSheetAt(fIdx)
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return Sheet.SheetName
            End Get
        End Property

        Public ReadOnly Property Cells As Global.Microsoft.Office.Interop.Excel.Range
            Get
                Return New Global.Microsoft.Office.Interop.Excel.Range(Me, 1, 1, Global.Microsoft.Office.Interop.Excel.Range.MaxRow, Global.Microsoft.Office.Interop.Excel.Range.MaxCol)
            End Get
        End Property

        Public ReadOnly Property Rows As Global.Microsoft.Office.Interop.Excel.Range
            Get
                Return New Global.Microsoft.Office.Interop.Excel.Range(Me, 1, 1, Global.Microsoft.Office.Interop.Excel.Range.MaxRow, Global.Microsoft.Office.Interop.Excel.Range.MaxCol, Global.Microsoft.Office.Interop.Excel.Range.Kinds.Rows)
            End Get
        End Property

        Public ReadOnly Property Columns As Global.Microsoft.Office.Interop.Excel.Range
            Get
                Return New Global.Microsoft.Office.Interop.Excel.Range(Me, 1, 1, Global.Microsoft.Office.Interop.Excel.Range.MaxRow, Global.Microsoft.Office.Interop.Excel.Range.MaxCol, Global.Microsoft.Office.Interop.Excel.Range.Kinds.Columns)
            End Get
        End Property

        ''' <summary>From the first to the last row and column holding a cell; A1 alone on an empty sheet.</summary>
        Public ReadOnly Property UsedRange As Global.Microsoft.Office.Interop.Excel.Range
            Get
                Dim R1 As Integer = Integer.MaxValue, R2 As Integer = 0, C1 As Integer = Integer.MaxValue, C2 As Integer = 0
                For R As Integer = Sheet.FirstRowNum To Sheet.LastRowNum
                    Dim Rw As IRow = Sheet.GetRow(R)
                    If Rw IsNot Nothing AndAlso Rw.LastCellNum > 0 Then
                        R1 = Math.Min(R1, R + 1) : R2 = Math.Max(R2, R + 1)
                        C1 = Math.Min(C1, Rw.FirstCellNum + 1) : C2 = Math.Max(C2, CInt(Rw.LastCellNum))
                    End If
                Next
                If R2 = 0 Then Return New Global.Microsoft.Office.Interop.Excel.Range(Me, 1, 1, 1, 1)
                Return New Global.Microsoft.Office.Interop.Excel.Range(Me, R1, C1, R2, C2)
            End Get
        End Property

        ''' <summary>An A1-style address such as "A2" or "A1:C3".</summary>
        Public ReadOnly Property Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Global.Microsoft.Office.Interop.Excel.Range
            Get
                Dim A As String = CStr(Cell1)
                If Cell2 IsNot Nothing AndAlso Cell2 IsNot System.Reflection.Missing.Value Then A &= ":" & CStr(Cell2)
                Dim Ref As New NPOI.SS.Util.AreaReference(A.Replace("$", ""), WB.Book.SpreadsheetVersion)
                Return New Global.Microsoft.Office.Interop.Excel.Range(Me, Ref.FirstCell.Row + 1, Ref.FirstCell.Col + 1, Ref.LastCell.Row + 1, Ref.LastCell.Col + 1)
            End Get
        End Property

        Public Sub Activate()
            WB.Book.SetActiveSheet(Idx)
            WB.Activate()
            ' Unlike Excel, activating a sheet also opens the workbook in the desktop's
            ' spreadsheet program through Show.
            WB.Show()
        End Sub

        Public Sub [Select]()
            Activate()
        End Sub

        ''' <summary>
        ''' As a CSV file: the displayed text of every cell from A1 to the last used cell, one line
        ''' a row, fields with commas, quotes or line breaks quoted. Any other format writes the
        ''' whole workbook.
        ''' </summary>
        Public Sub SaveAs(Filename As String, Optional FileFormat As Object = Nothing) Implements _Worksheet.SaveAs
            ' Saving as CSV leaves the workbook's path and the sheet's name as they were, where
            ' Excel would take the CSV file as the workbook's new name and rename the sheet after
            ' it.
            If FileFormat Is Nothing OrElse FileFormat Is System.Reflection.Missing.Value OrElse CInt(FileFormat) <> XlFileFormat.xlCSV Then
                WB.SaveAs(Filename)
                Return
            End If
            Dim U As Global.Microsoft.Office.Interop.Excel.Range = UsedRange
            ' The machine's own text encoding, as Excel writes CSV, without a byte-order mark.
            Dim Enc As Text.Encoding = Text.Encoding.Default
            If TypeOf Enc Is Text.UTF8Encoding Then Enc = New Text.UTF8Encoding(False)
            Using SW As New StreamWriter(Filename, False, Enc)
                For R As Integer = 1 To U.LastRow
                    Dim Flds As New List(Of String)
                    For C As Integer = 1 To U.LastCol
                        Dim T As String = U.CellText(R, C)
                        If T.IndexOfAny({","c, """"c, ControlChars.Cr, ControlChars.Lf}) >= 0 Then T = """" & T.Replace("""", """""") & """"
                        Flds.Add(T)
                    Next
                    SW.Write(String.Join(",", Flds) & vbCrLf)
                Next
            End Using
        End Sub
    End Class

End Namespace
