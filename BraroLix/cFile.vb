' Reprsents the file for processing and its status
Public Class cFile
    Implements IComparable(Of cFile)

    ''' <summary>
    ''' The constructor and NewXML set InProcess; later values come only through the Status
    ''' property.
    ''' </summary>
    Enum StatusType
        InProcess
        Failed
        Complete
    End Enum

    ' Do not alter even if not used, otherwise any existing settings will not work!
    Enum Sub_Order

        ''' <summary>
        ''' CompareTo sorts by these values: FPS (0) before EPS (1), NVR (2), EYU (3) and the NEST
        ''' kinds (4 to 6).
        ''' </summary>
        FPS
        EPS
        NVR
        EYU
        NEST_Empl
        NEST_Work
        NEST_Cont

    End Enum


    ''' <summary>
    ''' Thrown for an extension other than XML, for a body without an IRenvelope, or for an envelope
    ''' holding none of the four recognised submissions.
    ''' </summary>
    Public Class InvalidFileException
        Inherits Exception

        Public Sub New()
            MyBase.New("Invalid File")
        End Sub

    End Class


    ' More minor properties
    Protected m_Path As String
    Protected m_Name As String
    Protected m_NameWithOutExt As String
    Protected m_Type As String
    Protected m_Status As StatusType
    Protected m_NoRecs As Long
    Protected m_FileType As String
    Protected m_subTypeOrder As Sub_Order
    Protected m_SubFolder As String
    ''' <summary>
    ''' Combined with SubFolder and m_fldrName to build the Failed and Processed destinations.
    ''' </summary>
    Protected _m_CompletedFolder As String
    Protected m_fldrName As String
    Protected m_TaxYear As Integer


    ''' <summary>
    ''' Orders by subTypeOrder first and by Name within the same kind. An EPS a.xml against an FPS
    ''' b.xml returns 1 because EPS sorts later, while two FPS files compare by name through
    ''' String.Compare.
    ''' </summary>
    Public Function CompareTo(ByVal other As cFile) As Integer Implements IComparable(Of cFile).CompareTo
        Dim ret As Integer = 0

        Select Case subTypeOrder
            Case Is < other.subTypeOrder
                ret = -1
            Case other.subTypeOrder
                ret = [String].Compare(m_Name, other.Name)
            Case Is > other.subTypeOrder
                ret = 1
        End Select

        Return ret

    End Function

    ''' <summary>
    ''' The three year tests split TaxYear with no gap or overlap: up to 2019, exactly 2020, or 2021
    ''' and later.
    ''' </summary>
    Public ReadOnly Property Is1819() As Boolean
        Get
            Return (m_TaxYear <= 2019)
        End Get
    End Property

    Public ReadOnly Property Is1920() As Boolean
        Get
            Return (m_TaxYear = 2020)
        End Get
    End Property

    Public ReadOnly Property is2021() As Boolean
        Get
            Return (m_TaxYear >= 2021)
        End Get
    End Property

    ''' <summary>
    ''' Compared case-insensitively with the extension stored without its dot, so Pay.Xml counts as
    ''' XML.
    ''' </summary>
    Public ReadOnly Property IsXML() As Boolean
        Get
            Return (UCase(Me.m_FileType) = "XML")
        End Get
    End Property

    Public ReadOnly Property IsCSV() As Boolean
        Get
            Return (UCase(Me.m_FileType) = "CSV")
        End Get
    End Property

    Public Property SubFolder() As String
        Get
            Return m_SubFolder
        End Get
        Set(ByVal Value As String)
            m_SubFolder = Value
        End Set
    End Property

    Public Property Path() As String
        Get
            Return m_Path
        End Get
        Set(ByVal Value As String)
            m_Path = Value
        End Set
    End Property
    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal Value As String)
            m_Name = Value
        End Set
    End Property
    Public Property NameWithOutExt() As String
        Get
            Return m_NameWithOutExt
        End Get
        Set(ByVal Value As String)
            m_NameWithOutExt = Value
        End Set
    End Property
    Public Property Type() As String
        Get
            Return m_Type
        End Get
        Set(ByVal Value As String)
            m_Type = Value
        End Set
    End Property
    Public Property Status() As StatusType
        Get
            Return m_Status
        End Get
        Set(ByVal Value As StatusType)
            m_Status = Value
        End Set
    End Property
    Public Property NoRecs() As Long
        Get
            Return m_NoRecs
        End Get
        Set(ByVal Value As Long)
            m_NoRecs = Value
        End Set
    End Property

    Public Property FileType() As String
        Get
            Return m_FileType
        End Get
        Set(ByVal Value As String)
            m_FileType = Value
        End Set
    End Property

    Public Property subTypeOrder() As Sub_Order
        Get
            Return m_subTypeOrder
        End Get
        Set(ByVal Value As Sub_Order)
            m_subTypeOrder = Value
        End Set
    End Property

    Public Property TaxYear() As Integer
        Get
            Return m_TaxYear
        End Get
        Set(ByVal Value As Integer)
            m_TaxYear = Value
        End Set
    End Property

    ''' <summary>
    ''' Type and record count joined by a comma, so an FPS with 12 employees gives FPS,12.
    ''' </summary>
    Public ReadOnly Property Summary() As String
        Get
            Return m_Type & "," & m_NoRecs
        End Get
    End Property

    ''' <summary>
    ''' Accepts only an .xml extension, in any case, and throws InvalidFileException for anything
    ''' else; DefTaxYr is the year used when the file has no parseable PeriodEnd.
    ''' </summary>
    Public Sub New(ByVal File As System.IO.FileInfo, _
                   ByVal SF As String, ByVal CompFldr As String, ByVal DefTaxYr As Integer, _
                   ByVal FldrName As String)

        Try

            m_Name = File.Name
            m_Path = File.FullName
            m_Status = StatusType.InProcess

            m_FileType = File.Extension

            m_SubFolder = SF


            _m_CompletedFolder = CompFldr
            m_fldrName = FldrName

            'tidy up extension leaving just name
            If Not m_FileType = "" Then
                'strip dot
                If m_FileType.StartsWith(".") Then m_FileType = Mid(m_FileType, 2)
            End If

            If Not m_FileType = "" Then
                ' Removes the extension and its dot: Pay.XML has 7 characters, and 7 - 3 - 1 = 3
                ' leaves Pay.
                m_NameWithOutExt = Mid(m_Name, 1, Len(m_Name) - Len(m_FileType) - 1)
            Else
                m_NameWithOutExt = m_Name
            End If

            Select Case UCase(m_FileType)
                Case "XML"
                    NewXML(File, DefTaxYr)
                Case Else
                    Throw New InvalidFileException
            End Select

        Catch ex As Exception
            Throw ex
        End Try

    End Sub


    ''' <summary>
    ''' Fills Type, subTypeOrder, NoRecs and TaxYear from the first recognised submission inside the
    ''' first IRenvelope under GovTalkMessage/Body. A document without that Body leaves Bodet
    ''' Nothing, and the loop then fails with an exception other than InvalidFileException.
    ''' </summary>
    Public Sub NewXML(ByVal File As System.IO.FileInfo, ByVal DefTaxYear As Integer)

        Try


            m_Name = File.Name
            m_Path = File.FullName
            m_Status = StatusType.InProcess

            m_FileType = File.Extension

            'strip dot
            If Not m_FileType = "" Then
                'strip dot
                If m_FileType.StartsWith(".") Then m_FileType = Mid(m_FileType, 2)
            End If


            If UCase(m_FileType) = "XML" Then

                Dim xmlDoc As New Xml.XmlDocument()
                xmlDoc.Load(m_Path)

                'Create an XmlNamespaceManager for resolving namespaces.
                Dim nsmgr As New Xml.XmlNamespaceManager(xmlDoc.NameTable)
                ' Prefixes r and p are bound to the namespaces this file actually declares, on its
                ' root and its envelope, rather than to fixed ones.
                nsmgr.AddNamespace("r", xmlDoc.DocumentElement.NamespaceURI)

                Dim Bodet As Xml.XmlElement = xmlDoc.SelectSingleNode("//r:GovTalkMessage/r:Body", nsmgr)

                Dim IRE As Xml.XmlElement = Nothing

                For Each ChildNode As Xml.XmlElement In Bodet.ChildNodes
                    If ChildNode.LocalName = "IRenvelope" Then
                        IRE = ChildNode
                        Exit For
                    End If
                Next

                If IRE Is Nothing Then
                    Throw New InvalidFileException
                End If

                nsmgr.AddNamespace("p", IRE.NamespaceURI)

                ' Tried in the order FPS, EYU, EPS, NVR, and the first present wins; EPS counts as
                ' one record, while the others count their p:Employee elements.
                If CheckNode(IRE, nsmgr, "p:FullPaymentSubmission", True, "FPS", Sub_Order.FPS, DefTaxYear) = False Then
                    If CheckNode(IRE, nsmgr, "p:EarlierYearUpdate", True, "EYU", Sub_Order.EYU, DefTaxYear) = False Then
                        If CheckNode(IRE, nsmgr, "p:EmployerPaymentSummary", False, "EPS", Sub_Order.EPS, DefTaxYear) = False Then
                            If CheckNode(IRE, nsmgr, "p:NINOverificationRequest", True, "NVR", Sub_Order.NVR, DefTaxYear) = False Then
                                Throw New InvalidFileException
                            End If
                        End If
                    End If
                End If

            End If

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Returns False and changes nothing when the named element is absent. Otherwise TaxYear
    ''' becomes the calendar year of IRheader/PeriodEnd when that text parses as a date, and
    ''' UseTaxYear if not. An FPS with three Employee elements and no PeriodEnd gives NoRecs 3 and
    ''' the default year.
    ''' </summary>
    Private Function CheckNode(ByVal IRE As Xml.XmlElement, ByVal NSM As Xml.XmlNamespaceManager, ByVal Nm As String, ByVal IsMR As Boolean, ByVal TypCode As String, ByVal SubOrder As Sub_Order, ByVal UseTaxYear As Integer) As Boolean

        Dim FPS As Xml.XmlElement = IRE.SelectSingleNode(Nm, NSM)

        If FPS Is Nothing Then
            Return False
        End If

        m_Type = TypCode
        m_subTypeOrder = SubOrder

        If IsMR Then
            m_NoRecs = IRE.SelectNodes(Nm & "/p:Employee", NSM).Count
        Else
            m_NoRecs = 1
        End If

        m_TaxYear = UseTaxYear

        Dim ThisDate As Xml.XmlElement = IRE.SelectSingleNode("p:IRheader/p:PeriodEnd", NSM)

        If ThisDate IsNot Nothing Then

            ' TryParse overwrites this starting value either way; TaxYear changes only when
            ' parsing succeeds.
            Dim Dte As Date = New Date(UseTaxYear, 4, 5)

            If Date.TryParse(ThisDate.InnerText, Dte) Then
                m_TaxYear = Dte.Year
            End If

        End If

        Return True

    End Function


    ''' <summary>
    ''' Completed folder D:\Out, SubFolder XML and run name R give D:\Out\Failed\XML\R; SuccessFldr
    ''' uses Processed in place of Failed.
    ''' </summary>
    Private ReadOnly Property FailedFldr() As String
        Get
            Return _m_CompletedFolder & "\Failed\" & SubFolder & "\" & m_fldrName
        End Get
    End Property

    Private ReadOnly Property SuccessFldr() As String
        Get
            Return _m_CompletedFolder & "\Processed\" & SubFolder & "\" & m_fldrName
        End Get
    End Property

    Public Sub MoveFailed()

        Dim FD As System.IO.FileInfo = My.Computer.FileSystem.GetFileInfo(m_Path)

        Dim DP As String = FailedFldr

        If Not My.Computer.FileSystem.DirectoryExists(DP) Then
            My.Computer.FileSystem.CreateDirectory(DP)
        End If
        Dim DF As String = DP & "\" & Name

        ' FileInfo.MoveTo throws when the destination exists, so a same-named earlier file is
        ' deleted first and replaced.
        If My.Computer.FileSystem.FileExists(DF) Then
            My.Computer.FileSystem.DeleteFile(DF)
        End If

        FD.MoveTo(DF)

    End Sub

    Public Sub MoveSuccess()

        Dim FD As System.IO.FileInfo = My.Computer.FileSystem.GetFileInfo(m_Path)

        Dim DP As String = SuccessFldr

        If Not My.Computer.FileSystem.DirectoryExists(DP) Then
            My.Computer.FileSystem.CreateDirectory(DP)
        End If
        Dim DF As String = DP & "\" & Name

        If My.Computer.FileSystem.FileExists(DF) Then
            My.Computer.FileSystem.DeleteFile(DF)
        End If

        FD.MoveTo(DF)

        ' Once a file succeeds, this run's Failed folder for the same subfolder is removed if it
        ' is now empty.
        DeleteFailed()

    End Sub

    Private Sub DeleteFailed()


        Dim DP As String = FailedFldr

        If My.Computer.FileSystem.DirectoryExists(DP) Then
            Dim di As System.IO.DirectoryInfo = My.Computer.FileSystem.GetDirectoryInfo(DP)
            Try
                ' Delete without recursion removes only an empty folder; while other failed files
                ' remain it throws, and that error is ignored so the success move stands.
                di.Delete()
            Catch ex As Exception

            End Try
        End If

    End Sub

End Class
