Imports System.IO
Imports HSDRTIPrinting
Imports Xunit

''' <summary>
''' TemplatePrinter as cP60Import drives it with the option to print P60s as one document, on the
''' print templates the program ships; with no printer installed here the pages are PNG files in
''' "Printed Forms".
''' </summary>
Public Class TemplatePrinterTests
    Implements IDisposable

    Private ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "PrintingTests" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Dim T As String = Path.Combine(Dir, "Settings", "PrintTemplates")
        Directory.CreateDirectory(T)
        For Each F As String In Directory.GetFiles(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PrintTemplates"))
            File.Copy(F, Path.Combine(T, Path.GetFileName(F)))
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Dir, True)
    End Sub

    Private Function NewPrinter() As TemplatePrinter
        Return New TemplatePrinter With {.CurrentTaxYearStartDate = New Date(2025, 4, 6), .AppDataPathString = Dir}
    End Function

    Private Function Pages() As String()
        Dim P() As String = Directory.GetFiles(Path.Combine(Dir, "Printed Forms"), "*.png")
        Array.Sort(P)
        Return P
    End Function

    ''' <summary>Whether anything is printed in the box at X, Y (mm) W wide and H high of a 150 dpi page.</summary>
    Friend Shared Function Inked(ByVal Page As String, ByVal X As Integer, ByVal Y As Integer, ByVal W As Integer, ByVal H As Integer) As Boolean
        Using B As New Bitmap(Page)
            For PX As Integer = CInt((X + 1) * 150 / 25.4) To CInt((X + W - 1) * 150 / 25.4)
                For PY As Integer = CInt((Y + 1) * 150 / 25.4) To CInt((Y + H - 1) * 150 / 25.4)
                    If B.GetPixel(PX, PY).GetBrightness() < 0.5 Then Return True
                Next
            Next
        End Using
        Return False
    End Function

    <Fact>
    Public Sub P60sForTwoEmployeesAsOneDocumentGiveAPageEach()
        Dim P As TemplatePrinter = NewPrinter()
        Assert.True(P.PrepPrinter(True, 2, True))
        Assert.True(P.LoadTemplate("P60FULL", 0, 0))
        Assert.True(P.SingleDoc)
        P.SingleDocPrintP60Init(2, "Acme Ltd")
        For I As Integer = 0 To 1
            P.SingleDocPrintP60(I, "123", "AB45678", "E00" & I, "AB12345" & I & "C", "Worker" & I, "Ann", "", "", "20000.00", "2000.00",
                                "20000.00", "2000.00", "1257L", "A", "6396.00", "6174.00", "7430.00", "594.40", "", "", "", "", "",
                                "", "", "Acme Ltd", "XY9 8ZW")
        Next
        P.SingleDocPrintP60End()
        P.ResetProg()
        Dim Pg() As String = Pages()
        Assert.Equal(2, Pg.Length)
        Assert.All(Pg, Sub(F) Assert.StartsWith("P60FULL Acme Ltd ", Path.GetFileName(F)))
        Assert.All(Pg, Sub(F) Assert.True(Inked(F, 10, 43, 50, 8), "NINO on " & F))
    End Sub

End Class
