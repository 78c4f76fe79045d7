''' <summary>
''' The tax authority's notices service: asks it, with a payroll's sender credentials, for the notices
''' of one kind issued after the payroll's high water mark, keeps each in a file and moves the mark on;
''' lists the notices kept for a payroll and exports them as CSV.
''' </summary>
Public Class cDPS
    ''' <summary>
    ''' Fetch builds the request envelope with these namespaces; the Fault lookup matches by local
    ''' name, so the reply's prefixes do not matter.
    ''' </summary>
    Public Const SOAP As String = "http://schemas.xmlsoap.org/soap/envelope/"
    Public Const WSSE As String = "http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-secext-1.0.xsd"
    ''' <summary>
    ''' Kinds in the order frmDPSBase offers them; each needs a key in that form's Folders map,
    ''' which it indexes without a check.
    ''' </summary>
    Public Shared ReadOnly Types() As String = {"RTI", "P6", "P9", "SL1", "SL2", "PGL1", "PGL2", "AR", "NOT"}
    Private Server, VendorID As String
    Private DataCon As AlveNia.DataConnection
    Private LoadPRDataForDPS As LoadPRDataForDPS

    ''' <summary>The service's address is HSDRTI/Servers/DPS in the program's settings file.</summary>
    Public Sub New(ByVal AppSettingsFile As String, ByVal VendorID As String, ByVal DataCon As AlveNia.DataConnection, ByVal LoadPRDataForDPS As LoadPRDataForDPS)
        Dim D As New XmlDocument
        D.Load(AppSettingsFile)
        Dim N As XmlNode = D.SelectSingleNode("HSDRTI/Servers/DPS")
        ' A missing node leaves Server "", and Fetch then refuses to run.
        Server = If(N Is Nothing, "", N.InnerText.Trim())
        Me.VendorID = VendorID
        Me.DataCon = DataCon
        Me.LoadPRDataForDPS = LoadPRDataForDPS
    End Sub

    ''' <summary>Retrieves the new notices of Typ for the payroll; each goes to the file NextFile names. Gives the files kept.</summary>
    Public Function Fetch(ByVal PRID As Integer, ByVal Typ As String, ByVal NextFile As Func(Of String)) As List(Of String)
        ' 0 is what frmDPSBase.PRID gives when no payroll is selected.
        If PRID <= 0 Then Throw New ApplicationException("Choose a payroll first.")
        If Server = "" Then Throw New ApplicationException("The notices service address (Servers/DPS) is not set in the settings file.")
        Dim SN As String = "", SP As String = "", TR As String = "", HWM As Integer
        ' Fills the sender name and password, the employer reference and this kind's current high
        ' water mark through the ByRef arguments.
        LoadPRDataForDPS(PRID, SN, SP, TR, HWM, Typ)
        ' Each value taken from the payroll or the vendor is escaped, so characters such as & and
        ' < stay text inside the XML.
        Dim E As Func(Of String, String) = AddressOf Global.System.Security.SecurityElement.Escape
        Dim Req As String = "<?xml version=""1.0"" encoding=""UTF-8""?><soap:Envelope xmlns:soap=""" & SOAP & """ xmlns:wsse=""" & WSSE & """><soap:Header><wsse:Security><wsse:UsernameToken>" &
            "<wsse:Username>" & E(SN) & "</wsse:Username><wsse:Password>" & E(SP) & "</wsse:Password></wsse:UsernameToken></wsse:Security></soap:Header><soap:Body><DPSretrieve>" &
            "<vendorID>" & E(VendorID) & "</vendorID><entityType>paye</entityType><entityId>" & E(TR) & "</entityId><dataType>" & Typ & "</dataType><highWaterMark>" & HWM & "</highWaterMark></DPSretrieve></soap:Body></soap:Envelope>"
        Dim Ans As New XmlDocument
        Using W As New Net.WebClient
            W.Encoding = Text.Encoding.UTF8
            W.Headers(Net.HttpRequestHeader.ContentType) = "text/xml; charset=utf-8"
            Try
                Ans.LoadXml(W.UploadString(Server, Req))
            Catch ex As Net.WebException When ex.Response IsNot Nothing
                Ans.LoadXml(New IO.StreamReader(ex.Response.GetResponseStream()).ReadToEnd())
            End Try
        End Using
        Dim Fault As XmlNode = Ans.SelectSingleNode("//*[local-name()='Fault']/faultstring")
        If Fault IsNot Nothing Then Throw New ApplicationException("The notices service refused the request: " & Fault.InnerText)

        Dim Kept As New List(Of String)
        ' Each Notice is copied into a document of its own, with an XML declaration, so that List
        ' and ExportCSV load files whose root is the Notice.
        For Each N As XmlElement In Ans.SelectNodes("//DPSretrieveResponse/DPSdata/Notice")
            Dim D As New XmlDocument
            D.AppendChild(D.CreateXmlDeclaration("1.0", "utf-8", Nothing))
            D.AppendChild(D.ImportNode(N, True))
            ' NextFile is called once per notice; when the reply holds no notices it is never
            ' called.
            Dim F As String = NextFile()
            D.Save(F)
            Kept.Add(F)
        Next
        ' Val reads the leading number of the text and gives 0 for text it cannot read.
        Dim Mark As Integer = CInt(Val(Ans.SelectSingleNode("//DPSretrieveResponse/highWaterMark").InnerText))
        ' The mark only moves forward: a reply with the same or a lower mark, such as 0, leaves
        ' the stored one, so the next Fetch asks from the same point.
        If Mark > HWM Then DataCon.HighWaterMark(Typ, PRID) = Mark
        Return Kept
    End Function

    ''' <summary>The notice files in Fldr issued to the payroll's employer reference, by name.</summary>
    Public Function List(ByVal PRID As Integer, ByVal Fldr As String) As List(Of String)
        Dim Found As New List(Of String)
        ' Missing input or a folder that does not exist gives an empty list rather than an error.
        If PRID <= 0 OrElse Fldr = "" OrElse Not IO.Directory.Exists(Fldr) Then Return Found
        Dim SN As String = "", SP As String = "", TR As String = "", HWM As Integer
        ' Only TR is used here, so no kind is passed.
        LoadPRDataForDPS(PRID, SN, SP, TR, HWM, "")
        For Each F As String In IO.Directory.GetFiles(Fldr, "*.xml")
            Dim D As New XmlDocument
            ' Files that are not well-formed XML are skipped instead of stopping the listing.
            Try
                D.Load(F)
            Catch
                Continue For
            End Try
            ' A file counts only when its root is Notice and its EmployerRef equals TR ignoring
            ' case, so "123/ab" matches "123/AB".
            If D.DocumentElement.LocalName = "Notice" AndAlso String.Equals(D.DocumentElement.GetAttribute("EmployerRef"), TR, StringComparison.OrdinalIgnoreCase) Then Found.Add(F)
        Next
        Found.Sort(StringComparer.OrdinalIgnoreCase)
        Return Found
    End Function

    ''' <summary>
    ''' One CSV line a notice: type, sequence number, issue date, then each detail the notices hold
    ''' (in the order first met); dates (yyyy-MM-dd) in DateFormat.
    ''' </summary>
    Public Shared Sub ExportCSV(ByVal Files As List(Of String), ByVal CSVFile As String, ByVal DateFormat As String)
        Dim Cols As New List(Of String)
        Dim Rows As New List(Of Dictionary(Of String, String))
        For Each F As String In Files
            Dim D As New XmlDocument
            D.Load(F)
            Dim R As New Dictionary(Of String, String) From {{"Type", D.DocumentElement.GetAttribute("Type")},
                {"SequenceNumber", D.DocumentElement.GetAttribute("SequenceNumber")}, {"Issued", D.DocumentElement.GetAttribute("Issued")}}
            ' Cols gains each child element name the first time any notice has it: notice 1 with
            ' A, B and notice 2 with B, C give columns A, B, C, and notice 1 gets "" under C.
            For Each C As XmlElement In D.DocumentElement.SelectNodes("*")
                ' A child name repeated within one notice keeps its last value.
                R(C.LocalName) = C.InnerText.Trim()
                If Not Cols.Contains(C.LocalName) Then Cols.Add(C.LocalName)
            Next
            Rows.Add(R)
        Next
        ' The three attribute columns go first, ahead of the detail columns in the order met.
        Cols.InsertRange(0, {"Type", "SequenceNumber", "Issued"})
        ' StreamWriter replaces any existing file and writes UTF-8.
        Using W As New IO.StreamWriter(CSVFile)
            W.WriteLine(String.Join(",", Cols.ToArray()))
            For Each R As Dictionary(Of String, String) In Rows
                Dim V As New List(Of String)
                For Each C As String In Cols
                    Dim S As String = If(R.ContainsKey(C), R(C), "")
                    Dim Dt As Date
                    ' Only values that parse exactly as yyyy-MM-dd are rewritten with the VB6
                    ' Format pattern; an empty DateFormat leaves every value as read.
                    If DateFormat <> "" AndAlso Date.TryParseExact(S, "yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, Dt) Then S = Compatibility.VB6.Format(Dt, DateFormat)
                    ' CSV quoting: a value holding a comma, quote or line break is wrapped in
                    ' quotes and its quotes doubled, so a"b,c becomes "a""b,c".
                    If S.IndexOfAny({","c, """"c, ControlChars.Cr, ControlChars.Lf}) >= 0 Then S = """" & S.Replace("""", """""") & """"
                    V.Add(S)
                Next
                W.WriteLine(String.Join(",", V.ToArray()))
            Next
        End Using
    End Sub
End Class
