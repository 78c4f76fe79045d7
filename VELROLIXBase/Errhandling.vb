Public Module Errhandling

    ''' <summary>Shows the error an On Error handler caught (the Err object) to the user.</summary>
    Public Sub DispErr()
        MsgBox("Error " & Err.Number & ": " & Err.Description, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "   An Error Has Occurred")
    End Sub

    ''' <summary>Shows a caught exception to the user.</summary>
    Public Sub DispErr(ByVal ex As Exception)
        MsgBox(ex.Message, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "   An Error Has Occurred")
    End Sub

End Module
