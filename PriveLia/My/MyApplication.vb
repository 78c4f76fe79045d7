' Handles the application framework's Startup event with an empty body, so startup adds no work.
Namespace My

    Partial Friend Class MyApplication

        Private Sub MyApplication_Startup(sender As Object, e As ApplicationServices.StartupEventArgs) Handles Me.Startup

        End Sub

    End Class

End Namespace
