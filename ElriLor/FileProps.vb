' Builds paths for temporary CSV files under the user's temp folder.
Option Strict On
Public Module FileProps
#Region "File Locations"
    Public ReadOnly Property TempFolder As String
        Get
            Dim t As String = My.Computer.FileSystem.SpecialDirectories.Temp
            If t <> "" Then
                If Not t.EndsWith("\") Then
                    t &= "\"
                End If
            End If
            Return t
        End Get
    End Property


    Public ReadOnly Property CSVFileName As String
        Get
            ' Names carry a year-to-second timestamp, so two calls in the same second return the
            ' same path.
            Return TempFolder & "RTI " & Format(Now, "yyyyMMddHHmmss") & ".csv"
        End Get

    End Property

#End Region

End Module
