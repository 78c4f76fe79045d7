Imports System.Drawing.Imaging
Imports System.Drawing.Printing
Imports System.IO

''' <summary>
''' Prints forms (P45, P60) on a template: Settings\PrintTemplates\NAME.xml under AppDataPathString
''' places each field of a form at X, Y (mm, width W, height H; a Caption draws the box and its
''' caption, for plain paper) on each of the template's pages. A document goes to the printer
''' chosen in PrepPrinter; where no printer is installed its pages are written as PNG files to the
''' "Printed Forms" folder under AppDataPathString.
''' </summary>
Public Class TemplatePrinter
    ''' <summary>
    ''' When set, each document gets a TaxYearEnd field of the following year, so a start in year N
    ''' prints N + 1.
    ''' </summary>
    Public CurrentTaxYearStartDate As Date
    Public AppDataPathString As String

    ''' <summary>
    ''' Values passed to PrintP45 and SingleDocPrintP45 are matched to these names by position, so
    ''' arguments must follow this order; a template Field whose Name is one of them prints that
    ''' value.
    ''' </summary>
    Private Shared ReadOnly P45Names() As String = {"OfficeNo", "RefNo", "PayID", "NINO", "Title", "Surname", "Forename",
        "Initial", "PTNI", "LeavingDay", "LeavingMonth", "LeavingYear", "StudentLoan", "TaxCode", "W1M1", "WeekNo", "MonthNo",
        "P11Pay", "P11Tax", "EmpPay", "EmpTax", "PayrollDetails", "Male", "Female", "BirthDay", "BirthMonth", "BirthYear",
        "Address", "Postcode", "EmpAddress", "EmpPostcode", "P45Day", "P45Month", "P45Year", "Notes"}
    ''' <summary>
    ''' Matched by position to the values passed to the P60 methods, in the same way as P45Names.
    ''' </summary>
    Private Shared ReadOnly P60Names() As String = {"OfficeNo", "RefNo", "PayID", "NINO", "Surname", "Forename",
        "PrevPay", "PrevTax", "ThisPay", "ThisTax", "TotalPay", "TotalTax", "TaxCode", "NILetter", "LEL", "LELtoPT", "PTtoUEL",
        "EeNIC", "SMP", "SPP", "SAP", "ShPP", "SPBP", "StudentLoan", "PGLoan", "EmpAddress", "EmpPostcode"}

    ''' <summary>
    ''' PrintPage is raised for each printed page; Output also calls the handler directly to draw
    ''' the PNG pages.
    ''' </summary>
    Private WithEvents Doc As New PrintDocument
    Private Printer As PrinterSettings
    Private m_SingleDoc As Boolean
    Private TName As String
    ''' <summary>
    ''' One caption per template Page; each document is printed once per page, with the caption as
    ''' its heading.
    ''' </summary>
    Private Pages As New List(Of String)
    Private Fields As New List(Of XElement)
    Private OffX, OffY As Single
    ''' <summary>
    ''' Field values of each document in the run; PageNo runs across all of them.
    ''' </summary>
    Private Docs As New List(Of Dictionary(Of String, String))
    Private PageNo As Integer
    Private Prog As Form
    Private PBar As ProgressBar

    ''' <summary>True when the documents of one run go out as one document.</summary>
    Public ReadOnly Property SingleDoc As Boolean
        Get
            Return m_SingleDoc
        End Get
    End Property

    ''' <summary>
    ''' Readies a run of Count documents: with ChoosePrinter the print dialog picks the printer
    ''' (False when it is cancelled); a progress window counts the documents printed.
    ''' </summary>
    Public Function PrepPrinter(ByVal AsSingleDoc As Boolean, ByVal Count As Integer, ByVal ChoosePrinter As Boolean) As Boolean
        m_SingleDoc = AsSingleDoc
        Printer = Nothing
        ' New PrinterSettings gives the default printer; IsValid is False when none is installed,
        ' so Printer stays Nothing and Output writes PNG files.
        If New PrinterSettings().IsValid Then
            Printer = New PrinterSettings
            If ChoosePrinter Then
                ' The dialog edits the same PrinterSettings object, so the printer chosen carries
                ' into Printer.
                Using D As New PrintDialog With {.PrinterSettings = Printer, .UseEXDialog = True}
                    If D.ShowDialog() <> DialogResult.OK Then Return False
                End Using
            End If
        End If
        Prog = New Form With {.Text = "Printing", .FormBorderStyle = FormBorderStyle.FixedDialog, .ControlBox = False,
                              .StartPosition = FormStartPosition.CenterScreen, .Size = New Size(320, 80), .ShowInTaskbar = False}
        ' Kept at least 1 so that a Count of 0 still makes a valid bar.
        PBar = New ProgressBar With {.Dock = DockStyle.Fill, .Maximum = Math.Max(Count, 1)}
        Prog.Controls.Add(PBar)
        Prog.Show()
        ' Lets the window paint before printing keeps the UI thread busy.
        Application.DoEvents()
        Return True
    End Function

    ''' <summary>Loads the template NAME, its fields moved by the offsets (mm).</summary>
    Public Function LoadTemplate(ByVal Name As String, ByVal XOffSet As Decimal, ByVal YOffSet As Decimal) As Boolean
        Dim F As String = Path.Combine(AppDataPathString, "Settings", "PrintTemplates", Name & ".xml")
        If Not File.Exists(F) Then
            MsgBox("The print template " & F & " is missing.", MsgBoxStyle.Exclamation, "Print")
            Return False
        End If
        Dim T As XElement = XElement.Load(F)
        TName = Name
        Pages = T.Elements("Page").Select(Function(P) P.@Caption).ToList()
        Fields = T.Elements("Field").ToList()
        OffX = CSng(XOffSet) : OffY = CSng(YOffSet)
        ' A template with no Page element gives False, as there would be nothing to print.
        Return Pages.Count > 0
    End Function

    Public Sub PrintP45(ByVal ParamArray Values() As Object)
        PrintOne(P45Names, Values)
    End Sub

    Public Sub SingleDocPrintP45Init(ByVal Count As Integer, ByVal PayrollName As String)
        SingleDocInit(Count, PayrollName)
    End Sub

    ''' <summary>Document Index of the single document begun by SingleDocPrintP45Init.</summary>
    Public Sub SingleDocPrintP45(ByVal Index As Long, ByVal ParamArray Values() As Object)
        ' Index is zero-based and must be below the Count given to Init; rows never filled stay
        ' Nothing and are dropped at the end.
        Docs(CInt(Index)) = Values2Fields(P45Names, Values)
        StepProgress()
    End Sub

    Public Sub SingleDocPrintP45End()
        SingleDocEnd()
    End Sub

    Public Sub PrintP60(ByVal ParamArray Values() As Object)
        PrintOne(P60Names, Values)
    End Sub

    Public Sub SingleDocPrintP60Init(ByVal Count As Integer, ByVal PayrollName As String)
        SingleDocInit(Count, PayrollName)
    End Sub

    Public Sub SingleDocPrintP60(ByVal Index As Long, ByVal ParamArray Values() As Object)
        Docs(CInt(Index)) = Values2Fields(P60Names, Values)
        StepProgress()
    End Sub

    Public Sub SingleDocPrintP60End()
        SingleDocEnd()
    End Sub

    ''' <summary>Closes the progress window.</summary>
    Public Sub ResetProg()
        If Prog IsNot Nothing Then Prog.Close() : Prog.Dispose() : Prog = Nothing
    End Sub

    Private Sub SingleDocInit(ByVal Count As Integer, ByVal PayrollName As String)
        ' Count empty slots, so documents can be filled in any order by index.
        Docs = Enumerable.Repeat(Of Dictionary(Of String, String))(Nothing, Count).ToList()
        Doc.DocumentName = TName & " " & PayrollName
    End Sub

    ''' <summary>Prints the documents filled in; rows that were skipped leave no page.</summary>
    Private Sub SingleDocEnd()
        ' With Count 5 and indexes 0, 2 and 3 filled, three documents print, in index order.
        Docs.RemoveAll(Function(D) D Is Nothing)
        If Docs.Count > 0 Then Output()
    End Sub

    Private Sub PrintOne(ByVal Names() As String, ByVal Values() As Object)
        Docs = New List(Of Dictionary(Of String, String)) From {Values2Fields(Names, Values)}
        ' Surname and Forename are in both name lists, so this lookup works for P45 and P60; Trim
        ' drops the trailing spaces when they are blank.
        Doc.DocumentName = Trim(TName & " " & Docs(0)("Surname") & " " & Docs(0)("Forename"))
        Output()
        StepProgress()
    End Sub

    Private Function Values2Fields(ByVal Names() As String, ByVal Values() As Object) As Dictionary(Of String, String)
        ' Ignores case so a template's Name attributes match whatever their case.
        Dim D As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For I As Integer = 0 To Names.Length - 1
            ' Missing trailing values become "", and values beyond the names are ignored.
            Dim V As Object = If(I < Values.Length, Values(I), "")
            ' A Boolean prints as "X" for True and nothing for False; anything else is converted
            ' with CStr and trimmed.
            D(Names(I)) = If(TypeOf V Is Boolean, If(CBool(V), "X", ""), Trim(CStr(V)))
        Next
        ' A Date equal to Nothing is the unset default, which leaves TaxYearEnd out.
        If CurrentTaxYearStartDate <> Nothing Then D("TaxYearEnd") = CStr(CurrentTaxYearStartDate.Year + 1)
        Return D
    End Function

    Private Sub StepProgress()
        ' Capped at Maximum, since setting Value past it would throw.
        If PBar IsNot Nothing AndAlso PBar.Value < PBar.Maximum Then PBar.Value += 1 : Application.DoEvents()
    End Sub

    ''' <summary>Sends the documents in Docs to the printer, or to PNG files when there is none.</summary>
    Private Sub Output()
        ' Restarts at the first page of the first document for each output.
        PageNo = 0
        If Printer IsNot Nothing Then
            Doc.PrinterSettings = Printer
            ' StandardPrintController prints without the page-status dialog PrintDocument shows
            ' otherwise.
            Doc.PrintController = New StandardPrintController
            Doc.Print()
            Return
        End If
        Dim Fldr As String = Path.Combine(AppDataPathString, "Printed Forms")
        Directory.CreateDirectory(Fldr)
        ' Split and Join turn each character not allowed in a file name into "_", so "A/B" becomes
        ' "A_B"; the time stamp keeps runs apart.
        Dim FName As String = String.Join("_", Doc.DocumentName.Split(Path.GetInvalidFileNameChars())) & " " & Format(Now, "yyyyMMdd-HHmmss")
        Dim N As Integer = 0
        Dim More As Boolean = True
        Do While More
            ' An A4 page at 150 dots an inch.
            Using B As New Bitmap(1240, 1754)
                B.SetResolution(150, 150)
                Using G As Graphics = Graphics.FromImage(B)
                    G.Clear(Color.White)
                    ' The bounds are A4 in hundredths of an inch; positions come from the bitmap's
                    ' resolution, which SetResolution made 150.
                    Dim E As New PrintPageEventArgs(G, New Rectangle(0, 0, 827, 1169), New Rectangle(0, 0, 827, 1169), Nothing)
                    Doc_PrintPage(Doc, E)
                    ' Each loop writes one PNG; it stops when the handler reports no more pages.
                    More = E.HasMorePages
                End Using
                N += 1
                Using S As FileStream = File.Create(Path.Combine(Fldr, FName & " " & N & ".png"))
                    B.Save(S, ImageFormat.Png)
                End Using
            End Using
        Loop
    End Sub

    Private Sub Doc_PrintPage(ByVal sender As Object, ByVal e As PrintPageEventArgs) Handles Doc.PrintPage
        ' Integer division picks the document: with a two-page template, PageNo 3 draws document 1
        ' (3 \ 2) with page caption 1 (3 Mod 2).
        Dim D As Dictionary(Of String, String) = Docs(PageNo \ Pages.Count)
        Dim G As Graphics = e.Graphics
        ' Positions in mm, as device pixels.
        G.PageUnit = GraphicsUnit.Pixel
        ' At 150 dpi, 1 mm is about 5.9 pixels, so X 20 lands near 118 pixels.
        Dim KX As Single = G.DpiX / 25.4F, KY As Single = G.DpiY / 25.4F
        ' The line width is 0.25 mm.
        Using FT As New Font("Arial", 12, FontStyle.Bold), FV As New Font("Arial", 9), FC As New Font("Arial", 6), Ln As New Pen(Color.Black, 0.25F * KX)
            ' The page caption sits at 10 mm across and 8 mm down, shifted by the offsets like
            ' every field.
            G.DrawString(Pages(PageNo Mod Pages.Count), FT, Brushes.Black, (10 + OffX) * KX, (8 + OffY) * KY)
            For Each F As XElement In Fields
                ' Val gives 0 for a missing or non-numeric attribute; only X and Y take the
                ' offsets, since W and H are sizes.
                Dim R As New RectangleF((CSng(Val(F.@X)) + OffX) * KX, (CSng(Val(F.@Y)) + OffY) * KY, CSng(Val(F.@W)) * KX, CSng(Val(F.@H)) * KY)
                ' Boxes and their captions are drawn for fields with a Caption, the caption 3 mm
                ' above the box.
                If F.Attribute("Caption") IsNot Nothing Then
                    G.DrawRectangle(Ln, R.X, R.Y, R.Width, R.Height)
                    G.DrawString(F.@Caption, FC, Brushes.Black, R.X, R.Y - 3 * KY)
                End If
                Dim V As String = ""
                If D.TryGetValue(F.@Name, V) AndAlso V <> "" Then
                    ' Line breaks in a value are passed as LF alone; the text wraps inside the
                    ' box, inset 1 mm at the left, right and top.
                    G.DrawString(V.Replace(vbCrLf, vbLf), FV, Brushes.Black, New RectangleF(R.X + KX, R.Y + KY, R.Width - 2 * KX, R.Height - KY))
                End If
            Next
        End Using
        PageNo += 1
        ' Pages continue until every page of every document is drawn, so 3 documents on a two-page
        ' template give 6 pages.
        e.HasMorePages = PageNo < Docs.Count * Pages.Count
    End Sub

End Class
