Imports Microsoft.Office.Interop

''' <summary>
''' Pairs the headings of a sheet with the fields an importer reads. Each field is a Frmts entry
''' in DCols, added by AddFrmt (text), AddDFrmt (date) or AddCFrmt (money); Keys maps the field
''' name in upper case to its index in DCols.
''' </summary>
Public Module ColMatching

    ''' <summary>
    ''' A field: its heading (Nm), all the headings it is known by (Nms, Nm first), its kind, and
    ''' the sheet column paired with it (SrcCol, an index into the importer's SCols, -1 when none).
    ''' </summary>
    Public Structure Frmts
        Public Nm As String
        Public Nms() As String
        Public Typ As String
        Public SrcCol As Integer
        Public SrcName As String
    End Structure

    Public Sub AddFrmt(ByRef DCols() As Frmts, ByRef DC As Integer, ByRef Keys As Collection, Fld As String, ParamArray Nms() As String)
        AddField(DCols, DC, Keys, Fld, Nms, "")
    End Sub

    Public Sub AddDFrmt(ByRef DCols() As Frmts, ByRef DC As Integer, ByRef Keys As Collection, Fld As String, ParamArray Nms() As String)
        AddField(DCols, DC, Keys, Fld, Nms, "D")
    End Sub

    Public Sub AddCFrmt(ByRef DCols() As Frmts, ByRef DC As Integer, ByRef Keys As Collection, Fld As String, ParamArray Nms() As String)
        AddField(DCols, DC, Keys, Fld, Nms, "C")
    End Sub

    Private Sub AddField(ByRef DCols() As Frmts, ByRef DC As Integer, ByRef Keys As Collection, Fld As String, Nms() As String, Typ As String)
        ReDim Preserve DCols(DC)
        DCols(DC).Nm = Nms(0)
        DCols(DC).Nms = Nms
        DCols(DC).Typ = Typ
        DCols(DC).SrcCol = -1
        DCols(DC).SrcName = ""
        Keys.Add(DC, UCase(Fld))
        DC += 1
    End Sub

    ''' <summary>
    ''' The index in DCols of the field known by the heading N, ignoring case and spaces; -1 when
    ''' there is none.
    ''' </summary>
    Public Function GetColID(DCols() As Frmts, N As String) As Integer
        Dim H As String = Flat(N)
        If DCols IsNot Nothing Then
            For I As Integer = 0 To UBound(DCols)
                If Array.Exists(DCols(I).Nms, Function(F) Flat(F) = H) Then Return I
            Next
        End If
        Return -1
    End Function

    Friend Function Flat(S As String) As String
        Return UCase(Replace(Trim(S), " ", ""))
    End Function

    ''' <summary>The sheet columns (1-based) paired with date fields.</summary>
    Public Function GetDateCols(DCols() As Frmts, SCols() As SpreadsheetCols) As Integer()
        Return GetCols(DCols, SCols, "D")
    End Function

    ''' <summary>The sheet columns (1-based) paired with money fields.</summary>
    Public Function GetCurrCols(DCols() As Frmts, SCols() As SpreadsheetCols) As Integer()
        Return GetCols(DCols, SCols, "C")
    End Function

    Private Function GetCols(DCols() As Frmts, SCols() As SpreadsheetCols, Typ As String) As Integer()
        Dim Cols As New List(Of Integer)
        If DCols IsNot Nothing Then
            For Each F As Frmts In DCols
                If F.Typ = Typ AndAlso F.SrcCol >= 0 Then Cols.Add(SCols(F.SrcCol).ColId)
            Next
        End If
        Return Cols.ToArray()
    End Function

    ''' <summary>Date columns are shown as yyyy-mm-dd, the form the returns use, before the sheet is saved as CSV.</summary>
    Public Sub FormatDateSSCol(WS As Excel.Worksheet, Cols() As Integer)
        For Each C As Integer In Cols
            WS.Columns(C).NumberFormat = "yyyy-mm-dd"
        Next
    End Sub

    ''' <summary>Money columns are shown with two decimal places before the sheet is saved as CSV.</summary>
    Public Sub FormatCurrSSCol(WS As Excel.Worksheet, Cols() As Integer)
        For Each C As Integer In Cols
            WS.Columns(C).NumberFormat = "0.00"
        Next
    End Sub

End Module
