' Stands in for Microsoft.Office.Interop.Excel.Application (Excel driven through COM), which Mono
' lacks. Workbooks are read and written with NPOI; a visible workbook is handed to the desktop's
' own program for its file type. Only the members the parts call.
Namespace Microsoft.Office.Interop.Excel

    Public Enum XlFileFormat
        xlCSV = 6
    End Enum

    Public Enum XlWindowState
        xlMinimized = -4140
        xlNormal = -4143
    End Enum

    Public Enum XlBuiltInDialog
        xlDialogSaveAs = 5
    End Enum

    Public Class Application
        Private m_Visible As Boolean
        Friend ActiveWorkbook As Workbook

        Public ReadOnly Property Workbooks As Workbooks
        Public Property SheetsInNewWorkbook As Integer = 1
        Public Property EnableEvents As Boolean = True
        Public Property WindowState As XlWindowState = XlWindowState.xlNormal

        Public Sub New()
            Workbooks = New Workbooks(Me)
        End Sub

        ''' <summary>
        ''' Making the application visible shows each open workbook; workbooks opened later are
        ''' shown when one of their sheets is activated or selected.
        ''' </summary>
        Public Property Visible As Boolean
            Get
                Return m_Visible
            End Get
            Set(value As Boolean)
                m_Visible = value
                If value Then
                    For Each WB As Workbook In Workbooks.List.ToArray()
                        WB.Show()
                    Next
                End If
            End Set
        End Property

        Public ReadOnly Property Dialogs As Dialogs
            Get
                Return New Dialogs(Me)
            End Get
        End Property

        ''' <summary>Closes every workbook without saving, as Excel does once its prompts are answered No.</summary>
        Public Sub Quit()
            For Each WB As Workbook In Workbooks.List.ToArray()
                WB.Close(False)
            Next
        End Sub
    End Class

    Public Class Workbooks
        Private ReadOnly App As Application
        Friend ReadOnly List As New List(Of Workbook)

        Friend Sub New(fApp As Application)
            App = fApp
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        Public Function Open(Filename As String, Optional UpdateLinks As Object = Nothing, Optional [ReadOnly] As Object = Nothing) As Workbook
            Dim WB As New Workbook(App, Filename)
            List.Add(WB)
            App.ActiveWorkbook = WB
            Return WB
        End Function

        Public Function Add(Optional Template As Object = Nothing) As Workbook
            Dim WB As New Workbook(App, App.SheetsInNewWorkbook)
            List.Add(WB)
            App.ActiveWorkbook = WB
            Return WB
        End Function
    End Class

    Public Class Dialogs
        Private ReadOnly App As Application

        Friend Sub New(fApp As Application)
            App = fApp
        End Sub

        Default Public ReadOnly Property Item(Index As XlBuiltInDialog) As Dialog
            Get
                Return New Dialog(App, Index)
            End Get
        End Property
    End Class

    Public Class Dialog
        Private ReadOnly App As Application
        Private ReadOnly Kind As XlBuiltInDialog

        Friend Sub New(fApp As Application, fKind As XlBuiltInDialog)
            App = fApp
            Kind = fKind
        End Sub

        ''' <summary>The Save As dialog: asks for a file name and saves the active workbook there.</summary>
        Public Function Show() As Boolean
            Dim WB As Workbook = App.ActiveWorkbook
            If WB Is Nothing Then Return False
            Using Dlg As New System.Windows.Forms.SaveFileDialog
                Dlg.FileName = WB.FullName
                Dlg.Filter = "Excel Workbook|*.xlsx;*.xls|All Files|*.*"
                If Dlg.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then Return False
                WB.SaveAs(Dlg.FileName)
            End Using
            Return True
        End Function
    End Class

End Namespace
