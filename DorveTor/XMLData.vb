''' <summary>
''' Joins a folder and a file name, as when locating TaxRates.xml beside the application.
''' </summary>
Friend Module XMLData

    Public Function CombinePaths(ByVal Path1 As String, ByVal Path2 As String) As String
        ' Adds a separator only when Path1 lacks one; a rooted Path2 replaces Path1.
        Return IO.Path.Combine(Path1, Path2)
    End Function

End Module
