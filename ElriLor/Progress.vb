''' <summary>
''' A small window that shows what a long task is doing (DeleteSubmissions).
''' </summary>
Public Class Progress
End Class
