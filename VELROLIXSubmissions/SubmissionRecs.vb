Imports System.IO

''' <summary>
''' The submission records of the payroll database (the submissions table and its archive,
''' ArcSubmissions), opened from the application data folder the programs pass.
''' </summary>
Public Class SubmissionRecs

    ''' <summary>
    ''' The payroll database the program uses: the alternative location kept in UserSettings.xml
    ''' (HSDRTI/Locations/Payroll, Type "Alt") when one is set, else Settings\Database\Payrolls.mdb.
    ''' </summary>
    Private Shared Function PayrollsFile(ByVal AppDataPath As String) As String
        Dim USF As String = Path.Combine(AppDataPath, "Settings", "xml", "UserSettings.xml")
        If File.Exists(USF) Then
            Dim Doc As New XmlDocument
            Doc.Load(USF)
            Dim Nd As XmlNode = Doc.SelectSingleNode("HSDRTI/Locations/Payroll")
            If Nd IsNot Nothing AndAlso Nd.InnerText <> "" AndAlso Nd.SelectSingleNode("@Type") IsNot Nothing AndAlso Nd.SelectSingleNode("@Type").Value <> "Std" Then Return Nd.InnerText
        End If
        Return Path.Combine(AppDataPath, "Settings", "Database", "Payrolls.mdb")
    End Function

    Public Shared Function GetDataAccessComp(ByVal APP_REF As String, ByVal AppDataPath As String) As cDataAccess
        Return New cDataAccess(PayrollsFile(AppDataPath))
    End Function

    ''' <summary>
    ''' Rule: once a day (Version.SubmissionArchiveDate before today), the records of submissions
    ''' sent before the start of the previous tax year (6 April) that no longer await a response
    ''' move, keeping their IDs, from submissions to ArcSubmissions; the date is then set to today.
    ''' </summary>
    Public Shared Sub ArchiveSubmissions(ByVal APP_REF As String, ByVal AppDataPath As String)
        Dim DA As cDataAccess = Nothing
        Try
            DA = GetDataAccessComp(APP_REF, AppDataPath)
            Dim Last As Object = DA.Value("SELECT SubmissionArchiveDate FROM Version;")
            If Last Is Nothing OrElse IsDBNull(Last) OrElse CDate(Last) < Today Then
                Dim TYStart As New Date(Today.Year, 4, 6)
                If Today < TYStart Then TYStart = TYStart.AddYears(-1)
                Dim Cutoff As Date = TYStart.AddYears(-1)
                DA.Exec("INSERT INTO ArcSubmissions SELECT subID, SubmissionType, SenderID, [TimeStamp], xmlFile, IRmark, Status, ClassString, documentRef, CorrelationID, RecFile, ErrorFile, MinDate, MaxDate, SubToServer, TestServer, TestInLive, doNotRequestResp FROM submissions WHERE [TimeStamp]<? AND (Status IS NULL OR Status<>?);", Cutoff, cDataAccess.AWAITING)
                DA.Exec("DELETE FROM submissions WHERE [TimeStamp]<? AND (Status IS NULL OR Status<>?);", Cutoff, cDataAccess.AWAITING)
                DA.Exec("UPDATE Version SET SubmissionArchiveDate=?;", Today)
            End If
        Catch ex As Exception
            ' A database that is missing or has no archive table yet is left as it is.
            Debug.WriteLine(ex.Message)
        End Try
        If DA IsNot Nothing Then DA.Close()
    End Sub
End Class
