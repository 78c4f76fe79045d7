Imports System.IO

''' <summary>
''' What every spreadsheet/CSV importer shares: the field list (DCols) the sheet's columns are
''' paired with, the progress bar and label it reports on, and the list of exceptions it finds,
''' kept in memory and, with FPS_ExceptionsToFile, also written to a file.
''' </summary>
Public MustInherit Class _IImport
    Public DCols() As ColMatching.Frmts
    Public PB As ProgressBar
    Public Lbl As Label
    Public Verbose As Boolean = True
    Public Submitted As Boolean = False
    Public _HasAllPRIDS As Boolean = True

    Public FPS_ExceptionsToFile As Boolean = False
    Public FPS_ExceptionsFolder As String = ""
    Public FPS_ExceptionsFile As String = ""
    Public FPS_FileFolder As String = ""
    ''' <summary>The most exceptions to collect before validation stops; 0 for no limit.</summary>
    Public FPS_MaxExc As Integer = 0
    Public FPS_MaxReached As Boolean = False
    ''' <summary>The record being validated and the number of records, for the message when FPS_MaxExc is reached.</summary>
    Public Exc_RecNumber As Long
    Public Exc_RecCount As Long

    ''' <summary>Headings the current tax year no longer uses; such columns are left out of the pairing.</summary>
    Protected MissingCols As New List(Of String)

    ''' <summary>Called by frmColHdrs with the user's pairings when OK is pressed.</summary>
    Public Overridable Sub GetResData(ByRef lv As ListView)
    End Sub

    ''' <summary>The heading that marks the column saying whether each row is to be included.</summary>
    Protected ReadOnly Property UCheckIncludeCol As String
        Get
            Return "HSINCLUDE"
        End Get
    End Property

    ''' <summary>A new temporary file for the CSV copy of a sheet.</summary>
    Protected ReadOnly Property CSVFileName As String
        Get
            Return Path.Combine(Path.GetTempPath(), "RTI " & Format(Now, "yyyyMMddHHmmss") & ".csv")
        End Get
    End Property

    Protected Function IsMissing(N As String) As Boolean
        Return MissingCols.Exists(Function(M) ColMatching.Flat(M) = ColMatching.Flat(N))
    End Function

    Protected Function IsAllTrue(B() As Boolean) As Boolean
        Return B IsNot Nothing AndAlso Array.TrueForAll(B, Function(V) V)
    End Function

#Region "Exceptions"
    ''' <summary>
    ''' Starts the exceptions file for the import of File: "&lt;file name&gt; Exceptions.csv" in
    ''' FPS_ExceptionsFolder, or beside File when no folder is set.
    ''' </summary>
    Protected Sub CreateFile(File As String)
        Dim Fldr As String = FPS_ExceptionsFolder
        If Fldr = "" Then Fldr = Path.GetDirectoryName(Path.GetFullPath(File))
        Directory.CreateDirectory(Fldr)
        FPS_ExceptionsFile = Path.Combine(Fldr, Path.GetFileNameWithoutExtension(File) & " Exceptions.csv")
        System.IO.File.WriteAllText(FPS_ExceptionsFile, "Row,Exception" & vbCrLf)
    End Sub

    ''' <summary>
    ''' Adds an exception for row R. When FPS_MaxExc is reached a last entry says so and
    ''' MaxExcMessage is thrown to stop the validation.
    ''' </summary>
    Protected Sub AddExc(ByRef E() As Exceptions, ByRef EC As Integer, ByRef R As String, ByRef Msg As String)
        AddOne(E, EC, R, Msg)
        If FPS_MaxExc > 0 AndAlso EC >= FPS_MaxExc AndAlso Not FPS_MaxReached Then
            FPS_MaxReached = True
            Dim M As String = String.Format("The maximum of {0} exceptions was reached at record {1} of {2}; the remaining records were not validated.", FPS_MaxExc, Exc_RecNumber, Exc_RecCount)
            AddOne(E, EC, "", M)
            Throw New MaxExcMessage(M)
        End If
    End Sub

    Private Sub AddOne(ByRef E() As Exceptions, ByRef EC As Integer, R As String, Msg As String)
        ReDim Preserve E(EC)
        E(EC).R = R
        E(EC).Msg = Msg
        EC += 1
        If FPS_ExceptionsToFile AndAlso FPS_ExceptionsFile <> "" Then
            System.IO.File.AppendAllText(FPS_ExceptionsFile, CSVField(R) & "," & CSVField(Msg) & vbCrLf)
        End If
    End Sub

    Private Shared Function CSVField(S As String) As String
        If S Is Nothing Then Return ""
        If S.IndexOfAny({","c, """"c, ControlChars.Cr, ControlChars.Lf}) < 0 Then Return S
        Return """" & S.Replace("""", """""") & """"
    End Function
#End Region

#Region "Progress"
    ''' <summary>Resets the bar to 2 steps (GO) or 4; the importers add their rows with IncPBMax.</summary>
    Protected Sub InitPB(Optional GO As Boolean = False)
        PB.Minimum = 0
        PB.Maximum = If(GO, 2, 4)
        PB.Value = 0
    End Sub

    Protected Sub IncPBMax(N As Integer)
        If N > 0 Then PB.Maximum += N
    End Sub

    ''' <summary>Steps the bar on by N, stopping at its maximum.</summary>
    Protected Sub IncPB(Optional N As Integer = 1)
        PB.Value = Math.Min(PB.Maximum, PB.Value + N)
    End Sub
#End Region

End Class
