''' <summary>
''' One rejected row: R names the row (number, or number:reference) and Msg says why.
''' </summary>
Public Structure Exceptions
    Public R As String
    Public Msg As String
End Structure

''' <summary>
''' A column of the user's sheet: its heading (Nm), its 1-based position (ColId) and the index of
''' the field it feeds in DCols (FID), -1 when it matches none.
''' </summary>
Public Structure SpreadsheetCols
    Public Nm As String
    Public ColId As Integer
    Public FID As Integer
End Structure

''' <summary>
''' Thrown by AddExc when FPS_MaxExc exceptions have been found; the importers catch it to stop
''' validating and show what was found.
''' </summary>
Public Class MaxExcMessage
    Inherits Exception
    Public Sub New(Msg As String)
        MyBase.New(Msg)
    End Sub
End Class
