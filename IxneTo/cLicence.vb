Option Explicit On
Imports System.Windows.Forms
''' <summary>
''' The three GUIDs in ComClass must stay equal to ClassId, InterfaceId and EventsId. Changing any
''' of them breaks COM clients registered against the old values.
''' </summary>
<ComClass("827EBD29-BA9B-4232-A83E-5844CE7F1D4C", "4C5FBBD1-13FB-40CA-943D-7A18A6A2E1A0", "CB309579-517A-445A-AA26-743C9C400AA7")> Public Class cLicence

    Public Const ClassId As String = "827EBD29-BA9B-4232-A83E-5844CE7F1D4C"
    Public Const InterfaceId As String = "4C5FBBD1-13FB-40CA-943D-7A18A6A2E1A0"
    Public Const EventsId As String = "CB309579-517A-445A-AA26-743C9C400AA7"

    Dim FileLic As FileLicense
    Private m_ProgramLicensed As Boolean
    Private m_FailedCheckTests As Boolean
    Private m_LicenseNumber As String
    Private m_FullLicenseNumber As String
    Private m_PinNo As String
    Private m_InstDate As String
    Private m_SerialNumber As String
    ''' <summary>
    ''' Mask characters for Pack, UnPack and GenerateRevokeCode, indexes 0 to 19. They hold Chr(0)
    ''' until setMask runs, so every entry point that packs or unpacks calls setMask first.
    ''' </summary>
    Private pRef(19) As Char
    Private m_LD As String
    Private m_AltAppRef As String
    Private m_SuccessLicAppRef As String
    Private m_AppName As String
    Private m_LicFile As String
    Private m_UserNo As String
    Private m_IsUserNoReq As Boolean
    Private m_BData As String
    Private m_Data As String
    Private m_SerialFileName As String
    Private m_PinName As String
    Private m_AppPath As String
    Private m_Version As String
    Private m_FullVersion As String
    Private m_MsgTxtBox As Object
    Private m_BypassConCheck As Boolean
    Private m_PayloadFilePath As String

    Public Property FailedCheckTests As Boolean
        Get
            Return m_FailedCheckTests
        End Get
        Set(ByVal Value As Boolean)
            m_FailedCheckTests = Value
        End Set
    End Property

    Public Property ProgramLicensed() As Boolean
        Get
            Return (m_ProgramLicensed)
        End Get
        Set(ByVal Value As Boolean)
            m_ProgramLicensed = Value
        End Set
    End Property

    Public Property LicenseNumber() As String
        Get
            Return (m_LicenseNumber)
        End Get
        Set(ByVal Value As String)
            m_LicenseNumber = Value
        End Set
    End Property

    Public Property FullLicenseNumber() As String
        Get
            Return (m_FullLicenseNumber)
        End Get
        Set(ByVal Value As String)
            m_FullLicenseNumber = Value
        End Set
    End Property

    Public Property PinNo() As String
        Get
            Return (m_PinNo)
        End Get
        Set(ByVal Value As String)
            m_PinNo = Value
        End Set
    End Property

    Public Property InstDate() As String
        Get
            Return (m_InstDate)
        End Get
        Set(ByVal Value As String)
            m_InstDate = Value
        End Set
    End Property

    Public Property SerialNumber() As String
        Get
            Return (m_SerialNumber)
        End Get
        Set(ByVal Value As String)
            m_SerialNumber = Value
        End Set
    End Property

    Public Property LD() As String
        Get
            Return (m_LD)
        End Get
        Set(ByVal Value As String)
            m_LD = Value
        End Set
    End Property

    Public Property AltAppRef() As String
        Get
            Return (m_AltAppRef)
        End Get
        Set(ByVal Value As String)
            m_AltAppRef = Value
        End Set
    End Property

    Public Property SuccessLicAppRef() As String
        Get
            Return (m_SuccessLicAppRef)
        End Get
        Set(ByVal Value As String)
            m_SuccessLicAppRef = Value
        End Set
    End Property

    Public Property AppName() As String
        Get
            Return (m_AppName)
        End Get
        Set(ByVal Value As String)
            m_AppName = Value
        End Set
    End Property

    Public Property LicFile() As String
        Get
            Return (m_LicFile)
        End Get
        Set(ByVal Value As String)
            m_LicFile = Value
        End Set
    End Property

    Public Property UserNo() As String
        Get
            Return (m_UserNo)
        End Get
        Set(ByVal Value As String)
            m_UserNo = Value
        End Set
    End Property

    Public Property IsUserNoReq() As Boolean
        Get
            Return (m_IsUserNoReq)
        End Get
        Set(ByVal Value As Boolean)
            m_IsUserNoReq = Value
        End Set
    End Property

    Public Property IsAddIn As Boolean
        Get
            Return FileLic.IsAddIn
        End Get
        Set(ByVal Value As Boolean)
            FileLic.IsAddIn = Value
        End Set
    End Property

    Public Property BData() As String
        Get
            Return (m_BData)
        End Get
        Set(ByVal Value As String)
            m_BData = Value
        End Set
    End Property

    Public Property Data() As String
        Get
            Return (m_Data)
        End Get
        Set(ByVal Value As String)
            m_Data = Value
        End Set
    End Property

    Public Property SerialFileName() As String
        Get
            Return (m_SerialFileName)
        End Get
        Set(ByVal Value As String)
            m_SerialFileName = Value
        End Set
    End Property

    Public Property PinName() As String
        Get
            Return (m_PinName)
        End Get
        Set(ByVal Value As String)
            m_PinName = Value
        End Set
    End Property
    ''' <summary>
    ''' String, with length of four, containing the "major.minor.beta" version number of the application.
    ''' </summary>
    Public Property Version() As String
        Get
            Return (m_Version)
        End Get
        Set(ByVal Value As String)
            m_Version = Value
        End Set
    End Property
    ''' <summary>
    ''' String containing the full version number of the application e.g "1.2.4a"
    ''' </summary>
    Public Property FullVersion() As String
        Get
            Return (m_FullVersion)
        End Get
        Set(ByVal Value As String)
            m_FullVersion = Value
        End Set
    End Property

    Public Property MsgTxtBox() As Object
        Get
            Return (m_MsgTxtBox)
        End Get
        Set(ByVal Value As Object)
            m_MsgTxtBox = Value
        End Set
    End Property

    Public Property BypassConCheck() As Boolean
        Get
            Return (m_BypassConCheck)
        End Get
        Set(ByVal Value As Boolean)
            m_BypassConCheck = Value
        End Set
    End Property

    Public Property PayloadFilePath() As String
        Get
            Return (m_PayloadFilePath)
        End Get
        Set(ByVal Value As String)
            m_PayloadFilePath = Value
        End Set
    End Property
    ''' <summary>
    ''' Xml file containing details of which components are licensed.
    ''' </summary>
    Public ReadOnly Property UserSettingsFile() As String
        Get
            Dim OutPath As String
            OutPath = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
            If OutPath.EndsWith("\") = False Then
                OutPath += "\"
            End If
            OutPath += My.Application.Info.CompanyName
            ' The folder is chosen by the upper-cased AppRef. Unknown refs use the application
            ' folder instead of the common data folder.
            Select Case UCase(AppRef)
                Case "RTISUB", "RTIPRO1", "RTILITE1"
                    OutPath += "\RTI Submission"

                Case "PRBASIC1"
                    OutPath += "\RTI Payroll"
                Case "PRBASIC1L"
                    OutPath += "\RTI Payroll"

                Case "PRBASIC1P"
                    OutPath += "\RTI Payroll for Pensions"

                Case "VATPRO1"
                    OutPath += "\VAT Pro"

                Case "CISPRO1"
                    OutPath += "\CIS Pro"

                Case "P45PRT"
                    OutPath += "\VELROLIX PAYE Printer"

                Case "RTIEYU1"
                    OutPath += "\RTI EYU"

                Case "XMLUTIL"
                    OutPath += "\HSDXMLUtility"

                Case "HSDTRUSTS1"
                    OutPath += "\Trusts"

                Case "HSDLABELS1"
                    OutPath += "\VELROLIXLabels"

                Case "HSDFTP"
                    OutPath += "\HSDFTP"


                Case "HSDUTIL"
                    'load the application folder name from appName.txt
                    Dim AppFN As String

                    AppFN = My.Application.Info.DirectoryPath
                    If AppFN.EndsWith("\") = False Then
                        AppFN += "\"
                    End If
                    ' The file text is used as is, so appName.txt must hold only the folder name
                    ' with no line break.
                    Dim AppData = "\" + My.Computer.FileSystem.ReadAllText(AppFN + "appName.txt")
                    OutPath += AppData
                Case Else
                    OutPath = My.Application.Info.DirectoryPath
                    If OutPath.EndsWith("\") Then
                        ' The trailing backslash is dropped because one is added before Settings.
                        OutPath = Mid(OutPath, 1, Len(OutPath) - 1)
                    End If

            End Select
            Return OutPath + "\Settings\xml\UserSettings.xml"
        End Get
    End Property

    ''' <summary>
    ''' String containing the application reference of the running application.
    ''' </summary>
    Public Property AppRef() As String
        Get
            Return FileLic.AppRef
        End Get
        Set(ByVal Value As String)
            FileLic.AppRef = Value
        End Set
    End Property
    ''' <summary>
    ''' String containing the registry string of the serial file path.
    ''' </summary>
    Public Property SerialRegPath As String
        Get
            Return FileLic.SerialRegPath
        End Get
        Set(value As String)
            FileLic.SerialRegPath = value
        End Set
    End Property
    ''' <summary>
    ''' If a pin number 92 or 94 then literature reference will be different from application reference used for calculations
    ''' </summary>
    Public ReadOnly Property LicAppRef(pinNo As String) As String
        Get
            Dim OutData As String
            OutData = AltAppRef
            If OutData = "" Then OutData = AppRef
            If OutData = "RTISUB" Then
                ' For RTISUB only, a PIN starting "2" or "92" maps to RTIPRO1 and one starting "4"
                ' or "94" maps to RTILITE1. Any other PIN keeps RTISUB.
                If Left(pinNo, 1) = "2" Or Left(pinNo, 2) = "92" Then
                    OutData = "RTIPRO1"
                ElseIf Left(pinNo, 1) = "4" Or Left(pinNo, 2) = "94" Then
                    OutData = "RTILITE1"
                End If
            End If
            Return OutData
        End Get
    End Property
    ''' <summary>
    ''' String containing the path where the calling app's exe/ini/other application files are located.
    ''' </summary>
    Public Property AppPath() As String
        Get
            ' If AppPath was never set, this returns "\" alone.
            Return m_AppPath & IIf(Right(m_AppPath, 1) <> "\", "\", "")
        End Get
        Set(ByVal Value As String)
            ' Stored with exactly one trailing backslash.
            m_AppPath = Value & IIf(Right(Value, 1) <> "\", "\", "")
        End Set
    End Property

#Region "*****************Initialisation***********************"


    ''' <summary>
    ''' Initialises cLicence object.
    ''' </summary>
    Public Sub New(IsAPI As Boolean)
        MyBase.New()
        Try
            FileLic = New FileLicense
            FileLic.IsAPI = IsAPI
            IsUserNoReq = False
        Catch ex As Exception
            ' A failure is only shown to the user. FileLic may then be Nothing, and members that
            ' use it will throw.
            MsgBox(ex.Message)
        End Try
    End Sub

    Public Sub New()
        MyBase.New()
        Try
            FileLic = New FileLicense
            FileLic.IsAPI = False
            IsUserNoReq = False
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

#End Region

#Region "*******************NEW Licence system************************"

    ''' <summary>
    ''' Returns a boolean indicating whether or not license can still be used
    ''' Does appropriate tests to assess this.
    ''' Invokes new form to display message to user as to status.
    ''' Runs the online check test when the next test date has been reached.
    ''' </summary>
    Public Function CheckLicence() As Boolean
        ' Reset here so the flag reflects only the online test run by this call.
        m_FailedCheckTests = False
        FileLic.UpdateLic()
        Dim Res As Boolean
        Dim LastRunDate As String = ""
        Dim iDate As Date
        Dim DaysLeft As Long
        Dim NextTestDt As Date
        Dim BypassTests As Boolean
        BypassTests = False
        ' setMask must run before any Pack or UnPack work below.
        setMask()
        GetSerialNo()
        ' LastRunDate stays empty unless both a licence key and a stored last run date exist. An
        ' empty value sends the user down the first-run path.
        GetLicenceInfoReg(InstDate, LastRunDate, LicenseNumber, FullLicenseNumber, PinNo, m_UserNo)

        If LastRunDate = "" Then
            'Any code to be executed on the first run of the software should be placed here.
            'Bypass further tests and display message to user.
            Dim frmLic As New license With {.tmp = Me}
            frmLic.ShowDialog()
            ' Kept as a culture-formatted string so the CDate below parses it back with the same
            ' culture.
            LastRunDate = Now.Date
            frmLic.tmp = Nothing
            BypassTests = True
        End If

        Dim LastUsed As String
        ' A value already held in LD, from an earlier call or set by the caller, wins over the
        ' stored date.
        If LD = "" Then
            LastUsed = Format(CDate(LastRunDate), "ddyyMM")
        Else
            LastUsed = LD
        End If
        If (CheckLicenseInfo(InstDate, LastUsed, LicenseNumber) = True) Then
            ' LD now holds the code that passed, and WriteLicenseFile stores it as the last run
            ' date.
            LD = LastUsed
            If IsUserNoReq = True And UserNo <> "" Then FileLic.License("usrNo", "") = UserNo
            Res = True
            If FullLicenseNumber <> "" Then
                ' On the first-run path BypassTests is True, which only marks the licence as
                ' copied instead of rebuilding the full number.
                SetNextTestDate(BypassTests)
                GetExpiryDate()
                NextTestDt = ExtractNTD(LicenseNumber, FullLicenseNumber, SerialNumber)
                ' A next test date later than today but no more than two months ahead skips the
                ' online test. A date that has passed, or one more than two months ahead, falls
                ' through to it.
                If NextTestDt > Now.Date AndAlso NextTestDt <= Now.Date.AddMonths(2) Then
                    Return Res
                End If
                If LD = "" Then LD = LastUsed
                ' Res stays True whatever the online test returns. Callers see the outcome in
                ' ProgramLicensed and FailedCheckTests.
                If BypassConCheck = False Then
                    ProgramLicensed = CheckTest()
                End If
            End If
        Else
            ' Assigns the number 999, stored as the string "999".
            If IsUserNoReq = True And m_UserNo = "" Then m_UserNo = 999
            ' The trial lasts through the seventh day after the first run. Example: a first run on
            ' the 1st gives iDate the 8th; on the 8th DaysLeft is 0 and the trial still passes,
            ' and on the 9th it fails. Reading FirstRunDate stores today if no first run date is
            ' held.
            iDate = DateAdd("d", 7, FirstRunDate)

            If iDate >= Now.Date Then
                DaysLeft = Math.Abs(DateDiff("d", iDate, Now.Date))
                ' vbCr puts the day count on its own line.
                LicenseNumber = "Unlicensed Product " & vbCr & "(" & DaysLeft & " Days Remaining)"
                Res = True
            Else
                LicenseNumber = "Unlicensed Product"
                Res = False
            End If
        End If
        Return Res
    End Function


    ''' <summary>
    ''' Returns a boolean indicating whether the supplied licence number has been registered against the passed first run date 
    ''' in conjunction with the calling app's reference and the current serial number.
    ''' Sets ProgramLicensed variable.
    ''' </summary>
    ''' <param name="idt">String containing first run date code given in DDYYMM format</param>
    ''' <param name="sDt">String containing serial no code given in DDYYMM format</param>
    ''' <param name="LicenseNumber">String containing licence number to be checked. If blank then function exits with false result.</param>
    ''' <returns>Boolean</returns>
    Public Function CheckLicenseInfo(ByRef idt As String, ByRef sDt As String, ByRef LicenseNumber As String) As Boolean

        If (LicenseNumber > "" And serNoInteg(idt, sDt)) Then
            Dim PinCode As String
            Dim wN As String
            Dim wI As String
            Dim wS As String
            Dim wP As String
            Dim retStr As String
            ' Characters 11 to 15 of the key are the PIN. The stored key has no dashes, because
            ' UpdateLicFile removes them, so positions count from the raw key.
            PinCode = Mid(LicenseNumber, 11, 5)
            Dim NoW As Integer
            ' Day gap between the two codes, or 0 if either cannot be read.
            NoW = isDtCalc(idt, sDt)
            Dim iPrice As Long
            ' Example: sDt 150000 and PIN 12345 give Int(12.15) = 12, written as "12". A result
            ' over 99 is capped so this part stays two digits.
            iPrice = Int(Val(sDt) / Val(PinCode))
            If iPrice > 99 Then iPrice = 99
            ' wN is six digits: two from the quotient, the last three of the day gap, then 4 for
            ' an even gap or 5 for an odd one.
            wN = Right(Format(iPrice, "000"), 2)
            wN = wN & Right(Format(Math.Abs(NoW), "0000"), 3)
            If (Val(NoW) / 2 = Val(NoW) \ 2) Then
                wN = wN & "4"
            Else
                wN = wN & "5"
            End If
            wI = Format(clngS(sDt), "000000")

            Dim A As Integer
            Dim CheckNum As String
            CheckNum = ""
            ' Reverses the PIN and appends 0, so "12345" becomes "543210".
            For A = 1 To 5
                CheckNum = CheckNum & Mid(PinCode, 6 - A, 1)
            Next A
            CheckNum = CheckNum & "0"
            ' Always six digits, since the absolute difference of two six-digit values cannot
            ' exceed 999999.
            wP = Format(Math.Abs(Val(CheckNum) - Val(idt)), "000000")
            wS = ""
            ' Reverses the install code, so "010203" becomes "302010".
            For A = 1 To 6
                wS = wS & Mid(idt, 7 - A, 1)
            Next A
            Dim wNP, wIP, wPP, wSP As String
            wNP = Pack(wN)
            wIP = Pack(wI)
            wPP = Pack(wP)
            wSP = Pack(wS)
            retStr = ""
            ' Interleaves the four packed strings one character at a time into 20 characters.
            For A = 1 To 5
                retStr = retStr & Mid(wNP, A, 1)
                retStr = retStr & Mid(wIP, A, 1)
                retStr = retStr & Mid(wPP, A, 1)
                retStr = retStr & Mid(wSP, A, 1)
            Next A
            ' The expected key is 25 characters: ten interleaved characters, the five PIN
            ' characters, then the other ten. The match is exact and case-sensitive under the
            ' default Binary compare.
            retStr = Mid(retStr, 1, 10) & Mid(PinCode, 1, 5) & Mid(retStr, 11, 10)
            If LicenseNumber = retStr Then
                ProgramLicensed = True
                Return True
            Else
                ProgramLicensed = False
                Return False
            End If
        Else
            ProgramLicensed = False
            Return False
        End If

    End Function

    ''' <summary>
    ''' Returns a boolean indicating whether the passed install code and licence date codes are within a legitimate date range.
    ''' </summary>
    ''' <param name="chkI">String, containing a given install code </param>
    ''' <param name="chkS">String, containing a given last run date code </param>
    ''' <returns>Boolean result indicating whether or not all three date codes produce a sequence of numbers within a legitimate date range (e.g. reg date cannot be greater cannot be greater than today's date)</returns>
    Private Function serNoInteg(ByRef chkI As String, ByRef chkS As String) As Boolean
        'IMPORTANT : all three dates are in DDMMYY format
        On Error GoTo eH
        Dim serrNum, sUnp, sInst, serRevNo As String
        Dim A As Integer
        Dim sTmp, sCut As String
        Dim idt, sDate As Date
        Dim snp, idtp As String
        Dim Failed As Boolean = False
        serrNum = ""
        sUnp = ""
        sInst = ""
        serRevNo = ""
        sTmp = SerialNumber
        ' Dashes are dropped so the serial is read as one run of characters.
        Do While InStr(sTmp, "-") > 0
            sCut = Left(sTmp, InStr(sTmp, "-") - 1) & Mid(sTmp, InStr(sTmp, "-") + 1)
            sTmp = sCut
        Loop
        ' The 20 characters are four interleaved streams of five. Positions 1, 5, 9, 13 and 17
        ' form serrNum; 2, 6 and so on form sUnp; 3, 7 and so on form the install code; 4, 8 and
        ' so on form the second date code. Characters beyond the 20th are ignored here.
        For A = 1 To 20 Step 4
            serrNum = serrNum & Mid(sTmp, A, 1)
            sUnp = sUnp & Mid(sTmp, A + 1, 1)
            sInst = sInst & Mid(sTmp, A + 2, 1)
            serRevNo = serRevNo & Mid(sTmp, A + 3, 1)
        Next A
        Dim sN As Integer
        Dim rp As String
        ' The codes unpack to six digits read as day (1-2), year (3-4) and month (5-6), matching
        ' the DDYYMM codes used elsewhere.
        snp = UnPack(sInst)
        idtp = UnPack(serRevNo)
        ' serrNum is read in Pack order, and its digits 3 to 5 must equal the day count from the
        ' install date to the second date.
        rp = UnPack(serrNum, True)
        idt = DateSerial(Mid(snp, 3, 2), Mid(snp, 5, 2), Mid(snp, 1, 2))
        sDate = DateSerial(Mid(idtp, 3, 2), Mid(idtp, 5, 2), Mid(idtp, 1, 2))
        ' A negative gap formats with a minus sign, and a gap of 1000 days or more has four
        ' digits, so only gaps of 0 to 999 days can match.
        sN = Format((sDate - idt).TotalDays, "000")
        If Val(Mid(rp, 3, 3)) <> Val(sN) Then Failed = True
        If Failed = True Then
            serNoInteg = False
            Exit Function
        End If
        ' Both codes must equal the caller's strings character for character.
        If chkI = snp And chkS = idtp Then
            serNoInteg = True
        Else
            serNoInteg = False
        End If
        Exit Function
' Any runtime error while decoding, such as an unreadable date, sets Failed and resumes. The
' Failed test after the day-count comparison then returns False.
eH:
        Failed = True
        Resume Next
    End Function

    ''' <summary>
    ''' Establishes a list of characters used in Licence and serial No calculations.  
    ''' </summary>
    ''' <remarks>Generates a list of characters to be used in licence generation and test.</remarks>
    Private Sub setMask()
        Dim A As Integer
        ' Even slots get the digits 0 to 9 and odd slots the letters from A, so index 0 is "0", 1
        ' is "A", 2 is "1" and so on.
        For A = 0 To 18 Step 2
            pRef(A) = Chr(47 + (A + 2) / 2)
            pRef(A + 1) = Chr(64 + (A + 2) / 2)
        Next A
        ' Slot 17 would be "I" and is replaced by "K". Pack and UnPack use only slots 0 to 17
        ' (base 18), while GenerateRevokeCode uses all 20.
        pRef(17) = "K"
    End Sub

    ''' <summary>
    ''' Given a formatted array of values [wrapinfo], returns an array 
    ''' of strings as a result of splitting the source string into sections
    ''' based on the values specified in  the wrapinfo array. (See below.)
    ''' Called to split RTI submission files into HMRC-compliant XML schedule.
    ''' </summary>
    ''' <param name="SourceStr">String - which holds the entire raw submission file.</param>
    ''' <param name="aryDest">String array [Result information]</param>
    ''' <param name="ElementCount">Integer - number of elements written to aryDest</param>
    ''' <param name="WrapInfo">String containing string-break positions, e.g "15,-24,45,67"; a negative position keeps a trailing "-"</param>
    Public Sub SplitString(ByRef SourceStr As String, ByRef aryDest() As String, ByRef ElementCount As Integer, ByRef WrapInfo As String)
        ' SourceStr and WrapInfo are ByRef and are consumed, so the caller's variables hold
        ' leftover text afterwards.
        ElementCount = 0
        Dim CutVal As Integer
        Dim PrevCutVal As Integer
        PrevCutVal = 0
        Dim WrapV As Integer
        WrapV = InStr(WrapInfo, ",")
        Do While WrapV <> 0
            ElementCount = ElementCount + 1
            ReDim Preserve aryDest(ElementCount)
            ' Positions are absolute in the original string and must increase. Each position names
            ' a break character that is dropped. Example: "ABCDEFGHIJ" with "4,7" gives "ABC",
            ' "EF" and "HIJ".
            CutVal = Math.Abs(Val(Left(WrapInfo, WrapV - 1))) - PrevCutVal
            PrevCutVal = Math.Abs(Val(Left(WrapInfo, WrapV - 1)))
            aryDest(ElementCount - 1) = Left(SourceStr, CutVal - 1)
            ' A negative position appends "-" to the piece and keeps the break character at the
            ' start of the next piece, so "-4,7" gives "ABC-", "DEF" and "HIJ". Both counters step
            ' back one because the source now starts one character earlier.
            If Left(WrapInfo, 1) = "-" Then
                aryDest(ElementCount - 1) = aryDest(ElementCount - 1) & "-"
                SourceStr = Mid(SourceStr, CutVal)
                CutVal = CutVal - 1
                PrevCutVal = PrevCutVal - 1
            Else
                SourceStr = Mid(SourceStr, CutVal + 1)
            End If
            WrapInfo = Mid(WrapInfo, WrapV + 1)
            WrapV = InStr(WrapInfo, ",")
        Loop
        ' ElementCount ends as the number of filled pieces, which is the comma count plus two. The
        ' array keeps one extra empty slot at the end.
        ElementCount = ElementCount + 2
        ReDim Preserve aryDest(ElementCount)
        CutVal = Math.Abs(Val(WrapInfo)) - PrevCutVal
        aryDest(ElementCount - 2) = Left(SourceStr, CutVal - 1)
        If Left(WrapInfo, 1) = "-" Then
            aryDest(ElementCount - 2) = aryDest(ElementCount - 2) & "-"
            aryDest(ElementCount - 1) = Mid(SourceStr, CutVal)
        Else
            aryDest(ElementCount - 1) = Mid(SourceStr, CutVal + 1)
        End If
    End Sub

    ''' <summary>
    ''' Returns a 6 digit number from a 5 character encoded number.
    ''' </summary>
    ''' <param name="pd">String, holds Packed Date</param>
    ''' <param name="rl">Boolean, (optional param) whether or not the packed characters are read in reverse order</param>
    ''' <returns>String, unpacked date string in 6 DIGIT format</returns>
    Private Function UnPack(ByRef pd As String, Optional ByRef rl As Boolean = False) As String
        Dim A As Integer
        Dim UnP As Long
        UnP = 0
        Dim Val As Integer
        ' When rl is False the weight 18^(A-1) rises left to right, so the first character is the
        ' lowest digit. With rl True the last character is the lowest, which is the order Pack
        ' writes, so UnPack(Pack(x), True) gives x back.
        For A = 1 To 5
            Val = 0
            Dim B As Integer
            B = 0
            ' Only slots 0 to 18 are searched. A character that is not found counts as 0, the same
            ' as pRef(0).
            Do While Val = 0 And B < 19
                If rl = True Then
                    If pRef(B) = Mid(pd, 6 - A, 1) Then
                        Val = B
                    End If
                Else
                    If pRef(B) = Mid(pd, A, 1) Then
                        Val = B
                    End If
                End If
                B = B + 1
            Loop
            UnP = UnP + Val * (18 ^ (A - 1))
        Next A
        ' Six digits with leading zeros. A value above 999999 would give seven.
        UnPack = Format(UnP, "000000")
    End Function

    ''' <summary>
    ''' Writes FullLicenseNumber, LicenseNumber and PinNo to the licence store and saves the last run date.
    ''' </summary>
    Public Sub WriteLicenseFile()
        FileLic.WriteLicenseDetails(FullLicenseNumber, LicenseNumber, "", "", "", "", "", PinNo)
        ' LD is written as the stored last run date. An empty LD clears it, and the next
        ' CheckLicence then takes the first-run path.
        RegLicDate = LD
    End Sub

    ''' <summary>
    ''' When new product purchased (by e-mail) via Online License Administration, a new licence 
    ''' number is generated to unlock this. The file containing the previous licence number is updated accordingly.  
    ''' To do this - The The last run date in the licence file is read from the file (LastUsed- VB).   
    ''' The new licence and the last run date are written back to the licence file. 
    ''' </summary>
    ''' <param name="New_LicNo">   The new licence number generated on the Online License Administration site to unlock purchased product. </param>
    ''' <param name="NextTestDate">The packed next test date.</param>
    ''' <param name="CompName">The computer name is inserted as the final part of the licence.</param>
    Private Sub UpdateLicFile(ByRef New_LicNo As String, ByRef NextTestDate As String, ByRef CompName As String)
        'Overwrites the key file with the new licence number.
        Dim LastRunDate As String = ""
        Dim NewNo As String = ""
        Dim temp As String = ""
        Dim new_FullLicNo As String = ""
        ' The stored last run date is read before WriteLicenseDetails and written back after it,
        ' so it stays the one in force before the new key.
        GetLicenceInfoRegForUpdate(LastRunDate, NewNo, temp)
        NewNo = Replace(New_LicNo, "-", "")
        ' The stored full number is key, next test date, then computer name, with the computer
        ' name cut into groups of seven, so "ABCDEFGHIJ" becomes "ABCDEFG-HIJ".
        new_FullLicNo = NewNo & "-" & NextTestDate & "-" & Insert(CompName, 7, "-")
        FileLic.WriteLicenseDetails(new_FullLicNo, Replace(New_LicNo, "-", ""), "", "", "", "", "", "")
        RegLicDate = LastRunDate
    End Sub
    ''' <summary>
    ''' Writes variable SerialNumber into registry file
    ''' </summary>
    Public Sub WriteSerialNoToINI()
        FileLic.License("serialNo", "") = SerialNumber
    End Sub


    ''' <summary>
    ''' Gets the 20 digit serial no string from the licence store. Initialises class variable SerialNumber with value. 
    ''' </summary>
    Public Sub GetSerialNo()
        SerialNumber = ""
        SerialNumber = Trim(FileLic.License("serialNo", ""))

    End Sub

    ''' <summary>
    ''' Usage of WriteS ubroutine: First we calculate 2 codes.  
    ''' One is the Today's date minus the given installation code [iDate] 
    ''' translated to a date in the DDYYMM format. 
    ''' The other is the serial number calculation. 
    ''' Both code numbers are abstract from each other. 
    ''' This avoids writing a sequential series of numbers of 
    ''' direct time calculation using Serial Number and 
    ''' installation date that can be easily detected by 
    ''' code searching in the program file. Is a small obscurification effort. 
    ''' </summary>
    ''' <param name="FN">File path from which to write serial file - will generally be same as 'SerialRegPath'. </param>
    ''' <param name="serNum">String containing serial number of program.</param>
    ''' <param name="UN">String containing user number that is associated with the program's current serial number.</param>
    ''' <param name="Pin">String containing PIN number that initialises the program.</param>
    ''' <param name="PR">String containing code that is stored and compared to generate the first run date.</param>
    ''' <param name="PV">String containing password validation code stored to determine whether current computer name 
    ''' is same as that used when program was licenced.</param>
    ''' <param name="CN">String containing computer name to associate with licenced program.</param>
    Public Sub WriteSerialFileV2(ByRef FN As String, ByRef serNum As String, ByRef UN As String, ByRef Pin As String, ByRef PR As String, ByRef PV As String, ByRef CN As String)
        Dim doIt As Boolean = True
        Dim fPR As String
        If Dir(FN) <> "" Then
            ' DefaultButton2 makes No the default, so Enter keeps the existing file.
            doIt = (MsgBox("File already exists.  Do you want to overwrite the existing file?", MsgBoxStyle.YesNo + MsgBoxStyle.Question + MsgBoxStyle.Critical + MsgBoxStyle.DefaultButton2, "  File Exists") = vbYes)
        End If
        If doIt Then
            fPR = AppPath

            If Right(fPR, 1) <> "\" Then fPR = fPR & "\"
            ' tmp.ser in AppPath is overwritten every time, and LoadLicenceFileV2 compares against
            ' it.
            Dim sw As IO.StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(fPR & "tmp.ser", False)
            sw.WriteLine(serNum)
            sw.Close()

            If Right(fPR, 1) <> "\" Then fPR = fPR & "\"

            Dim sw2 As IO.StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(FN, False)
            sw2.WriteLine(serNum)
            sw2.WriteLine(UN)
            sw2.WriteLine(Pin)
            sw2.WriteLine(PR)
            sw2.WriteLine(PV)
            sw2.WriteLine(CN)

            sw2.Close()
        End If
    End Sub


    ''' <summary>
    ''' If serial numbers can be read both from ini file and serial reg path
    ''' </summary>
    ''' <param name="FN">String - file path from which serial file associated with validated program is loaded. Given as full filename and directory location. Supplied by LicenceForm form, called elsewhere in the program. Initialised as a literal.</param>
    ''' <param name="serNum">String containing serial number of program.</param>
    ''' <returns>Boolean on success or error</returns>
    Public Function LoadLicenceFileV2(ByRef licFrm As license, ByRef FN As String, ByRef serNum As String, ByRef LicNum As String, ByRef usrNum As String, ByRef idt As String, ByRef sDt As String) As Boolean
        Dim rSer, appP As String
        rSer = ""
        LoadLicenceFileV2 = False
        Dim sr As IO.StreamReader
        ' Only the first two lines are read: the serial, then the licence number.
        sr = My.Computer.FileSystem.OpenTextFileReader(FN)
        If sr.EndOfStream = False Then
            serNum = sr.ReadLine
        End If
        If sr.EndOfStream = False Then
            LicNum = sr.ReadLine
        End If
        sr.Close()
        usrNum = ""
        If IsUserNoReq = True Then
            ' When a user number is required, "licence/user" is split at "/". Any parts after the
            ' second are ignored.
            If InStr(1, LicNum, "/") > 0 Then
                Dim ua = Split(LicNum, "/")
                LicNum = ua(0)
                usrNum = ua(1)
            End If
        End If
        appP = AppPath
        If Right(appP, 1) <> "\" Then appP = appP & "\"
        ' tmp.ser is the serial copy written by WriteSerialFileV2. If it is absent, the serial
        ' typed on the form is used.
        If Dir(appP & "tmp.ser") = "" Then
            rSer = licFrm.serNo.Text
        Else
            Dim sr2 As IO.StreamReader
            sr2 = My.Computer.FileSystem.OpenTextFileReader(appP & "tmp.ser")
            If sr2.EndOfStream = False Then
                rSer = sr2.ReadLine()
            End If
            sr2.Close()
        End If
        ' Passing needs a non-empty serial that matches tmp.ser or the form, and an install code
        ' in the serial equal to this machine's install date code.
        If serNum <> "" AndAlso (rSer = serNum Or serNum = licFrm.serNo.Text) Then
            GetDates(serNum, idt, sDt)
            If (idt = GetInstallDate()) Then
                LoadLicenceFileV2 = True
            End If
        End If
    End Function

    Public Sub GetDatesFromSerial(ByRef SN As String, ByRef idt As String, ByRef sDt As String)
        GetDates(SN, idt, sDt)
    End Sub

    ''' <summary>
    '''   Extracts the install date and last run date codes from a serial number. 
    ''' </summary>
    ''' <param name="SN">String, Calculated Serial Number</param>
    ''' <param name="idt">String, containing installation date</param>
    ''' <param name="sDt">String, containing last date program used</param>
    Private Sub GetDates(ByRef SN As String, ByRef idt As String, ByRef sDt As String)


        Dim sNum As String
        Dim A As Integer
        Dim serrNum, serRevv, sUnp, sTmp As String
        serrNum = ""
        sUnp = ""
        sTmp = ""
        serRevv = ""
        sNum = Join(Split(SN, "-"), "")
        ' Same interleaving as serNoInteg. The third stream is the install code and the fourth the
        ' second date code, both unpacked with the first character lowest.
        For A = 1 To 20 Step 4
            serrNum = serrNum & Mid(sNum, A, 1)
            sUnp = sUnp & Mid(sNum, A + 1, 1)
            sTmp = sTmp & Mid(sNum, A + 2, 1)
            serRevv = serRevv & Mid(sNum, A + 3, 1)
        Next A
        idt = UnPack(sTmp)
        sDt = UnPack(serRevv)
    End Sub


    ''' <summary>
    ''' Returns the install date of the program in DDYYMM format.
    ''' Used in the calculation of serial No.
    ''' </summary>
    ''' <returns>String, containing the install date code</returns>
    Private Function GetInstallDate() As String
        'GETS DATE OF INSTALLATION
        Dim r As String
        r = Format(GetInstallDateAsDate(), "ddyyMM")
        GetInstallDate = r

    End Function


    ''' <summary>
    ''' Converts a 6 digit number pd into a packed 5 character string made of characters from pRef.
    ''' </summary>
    ''' <param name="pd">String argument - can contain the Unpacked Licence Number, Npacked serial Number,
    ''' Npacked password value or the Packed Reg Last Date </param>
    ''' <returns>5 character packed string</returns>
    Public Function Pack(ByRef pd As String) As String
        'Converts 6digit number to 5digit by taking and storing
        'each character of the 6 digit number and converting to a 5 figure
        'std-format number based zero is by the values of characters stored
        'in string pRef
        'Packed date numbers include: Packed Licence Number, Reg Last Run Date
        'Iinstallation Date, Next Test Date
        'Example [DD|YY|MM] (DateFormat= DDYYMM)
        'each digit holds a pointer to the relevant cahracter in string pRef
        'Pack function serves the purpose of stroing the whole date string in
        'one line of text rather than leaving is as sepatrate digits  each one
        'of which would have to be decimal encoded.
        Dim e, res As String
        Dim A As Integer
        Dim dV As Long
        e = ""
        ' Val gives 0 for a non-numeric string, so such input packs to five copies of pRef(0).
        dV = Val(pd)
        ' Base-18 digits, most significant first. Five digits reach 18^5 - 1 = 1,889,567, so any
        ' six-digit number fits. Example: 123456 = 1*104976 + 3*5832 + 3*324 + 0*18 + 12, giving
        ' pRef indexes 1, 3, 3, 0, 12, that is "ABB06".
        For A = 4 To 1 Step -1
            Dim r As Integer
            r = Int(dV / (18 ^ A))
            Dim Q As Long
            Q = dV - (r * (18 ^ A))
            e = e & pRef(r)
            dV = Q
        Next A
        ' The remainder left after the 18^1 step is the lowest digit.
        e = e & pRef(dV)
        res = e
        Pack = res
    End Function

    ''' <summary>
    ''' Returns the actual licence number (not the 5 figure package comprising install date, last run date and serial No) Reads licence number stored in the reg
    ''' </summary>
    ''' <returns>String containing current licence number</returns>
    Public Function ReadLicenceFile() As String
        Dim SerNo, ValNo As String
        SerNo = ""
        ValNo = ""
        SerNo = Trim(FileLic.License("LicenseKey", ""))
        SerNo = Replace(SerNo, "-", "")
        ' Inserts a dash after every five characters.
        SerNo = Insert(SerNo, 5, "-")
        PinNo = Trim(FileLic.License("PinNo", ""))
        If PinNo = "" And SerNo <> "" Then PinNo = Mid(Replace(SerNo, "-", ""), 11, 5)
        ValNo = SerNo
        ReadLicenceFile = ValNo
    End Function
    ''' <summary>
    ''' Removes license data from all locations.
    ''' </summary>
    Public Sub KillLicenceFile()
        FileLic.ClearLicenseDetails()
        ' Also clears the stored last run date, so the next CheckLicence takes the first-run path.
        RegLicDate = ""
    End Sub

    ''' <summary>
    ''' Returns the string s with string/char p inserted after every L characters.
    ''' </summary>
    ''' <param name="s">String, containing string to be broken</param>
    ''' <param name="L">Long, length of each section</param>
    ''' <param name="p">String, containing string to be inserted.</param>
    ''' <returns>String, containing source string s, which has been wrapped</returns>
    Private Function Insert(ByRef s As String, ByRef L As Long, ByRef p As String) As String
        Dim r As String
        Dim A, B As Long
        r = ""
        B = Len(s)
        ' Joins L-character chunks of s with p, so Insert("ABCDEFGHIJ", 5, "-") gives
        ' "ABCDE-FGHIJ". An empty s returns "".
        For A = 1 To B Step L
            If r <> "" Then r = r & p
            r = r & Mid(s, A, L)
        Next A
        Insert = r
    End Function
    ''' <summary>
    ''' Return value from licence file (a ReadSerialNo).  Obsolete now that no serial file is in use.
    ''' </summary>
    Public Function ReadSerialNo() As String
        ReadSerialNo = ""
        ReadSerialNo = Trim(FileLic.License("serialNo", ""))
    End Function

    ''' <summary>
    ''' Reads the full license key fromlicence file.
    ''' </summary>
    ''' <returns>String, which is a string of licence numbers, up to 40 digits (including seperating -'s)</returns>
    Public Function ReadFullLicKey() As String
        ReadFullLicKey = ""
        ReadFullLicKey = Trim(FileLic.License("FullLicenseKey", ""))
    End Function
    ''' <summary>
    ''' Returns a code which is used by the online licence 
    ''' administration system for clients who need to revoke their current licence.
    ''' Code is based on the serial number, the pin number and the current date, mixed and split into groups of six. 
    ''' </summary>
    ''' <param name="SN">String, containing serial number of current program version.</param>
    ''' <param name="PN">String, containing the pin no at which the program was initially licensed. </param>
    ''' <returns>String, code to be used to revoke current license on the product page of the product website.</returns>
    Public Function GenerateRevokeCode(ByRef SN As String, ByRef PN As String) As String
        Dim Res As String
        Dim S, sPM, P As String
        Dim A, s1, Slot, lPM, D As Long
        Res = ""
        sPM = ""
        ' Today's date read as a yyMMdd number. Adding the last five PIN digits and padding to
        ' seven digits gives sPM. CLng throws if those five characters are not numeric.
        lPM = Format(Now.Date, "yyMMdd")
        P = Right(PN, 5)
        D = CLng(P)
        sPM = Format(lPM + D, "0000000")
        S = Left(Replace(SN, "-", ""), 20)
        setMask()
        ' Res lists the 20 mask characters in index order, so InStr below gives the index plus
        ' one.
        For Slot = 0 To 19
            Res = Res & pRef(Slot)
        Next Slot
        For A = 1 To 20
            s1 = InStr(1, Res, Mid(S, A, 1)) - 1
            ' Each serial character's index is shifted by one digit of sPM, cycling every seven
            ' characters, and wrapped into 0 to 19.
            s1 = s1 + Val(Mid(sPM, ((A - 1) Mod 7) + 1, 1))
            s1 = s1 Mod 20
            GenerateRevokeCode = GenerateRevokeCode & pRef(s1)
        Next A
        Res = GenerateRevokeCode
        P = Right(PN, 5)
        ' 20 shifted characters plus two five-character packs make 30, which Mix reorders and
        ' Insert splits into five groups of six.
        GenerateRevokeCode = Res & Pack(P) & Pack(sPM)
        GenerateRevokeCode = Mix(GenerateRevokeCode)
        GenerateRevokeCode = Insert(GenerateRevokeCode, 6, "-")

    End Function

    ''' <summary>
    '''  This function toggles the first character with the last, 
    ''' then first with the penultimate and so on. It repeats until all 
    ''' characters have been treated (if the string has an odd number 
    ''' of characters, the middle one is left alone).
    ''' </summary>
    ''' <param name="R">String to be mixed</param>
    ''' <returns>String Mixed string</returns>
    Private Function Mix(ByRef R As String) As String
        Dim Res As String
        Dim L, A As Long
        Res = ""
        L = Len(R)
        ' Interleaves from both ends: "ABCDEF" becomes "AFBECD" and "ABCDE" becomes "AEBDC".
        If (L Mod 2) = 0 Then
            For A = 1 To (L / 2)
                Res = Res & Mid(R, A, 1) & Mid(R, L - A + 1, 1)
            Next A
        Else
            For A = 1 To ((L - 1) / 2)
                Res = Res & Mid(R, A, 1) & Mid(R, L - A + 1, 1)
            Next A
            Res = Res & Mid(R, (L + 1) / 2, 1)
        End If
        Mix = Res
    End Function

    ''' <summary>
    '''  Calls Online_Revoke, which sends the serial number, pin number, licence number
    ''' and revoke code to the revoke service so that the current licence is released.
    ''' </summary>
    Public Function OnlineRevoke(ByRef SN As String, ByRef PN As String) As Boolean
        setMask()
        Dim RevCode As String
        RevCode = GenerateRevokeCode(SN, PN)
        OnlineRevoke = WebLice.Online_Revoke(MsgTxtBox, SN, PN, LicenseNumber, AppRef, RevCode, Me.RevWebAdd, Version, UserSettingsFile)
    End Function

    ''' <summary>
    '''  Copies the back-up database to the data file location, asking first if a data file already exists. 
    ''' </summary>
    Public Sub CheckForDatabase()
        Dim [oF] As String
        ' Does nothing unless both names are set.
        If Data <> "" And BData <> "" Then
            [oF] = AppPath
            If Right([oF], 1) <> "\" Then [oF] = [oF] & "\"
            If Dir(Data) > "" Then
                If MsgBox("There is a data source from a previous installation on this machine.  Do you want to replace this data?" & vbCrLf & "Warning : The data will be unretrievable after overwriting", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "   Overwrite existing file?") = vbYes Then
                    ' The source is BData relative to AppPath, and the copy overwrites Data.
                    My.Computer.FileSystem.CopyFile([oF] & BData, Data, True)
                End If
            Else
                My.Computer.FileSystem.CopyFile([oF] & BData, Data, True)
            End If
        End If
    End Sub

    Private ReadOnly Property FirstRunDate As Date
        Get
            Dim T As String
            ' Stored under an empty setting name as yyyyMMdd. Val gives 0 for any missing part.
            T = FileLic.Setting("", IsAddIn, "")
            If T <> "" Then
                FirstRunDate = DateSerial(Val(Mid(T, 1, 4)), Val(Mid(T, 5, 2)), Val(Mid(T, 7, 2)))
            Else
                ' Side effect: the first read fixes the trial start to today.
                FileLic.Setting("", IsAddIn, "") = Format(Now.Date, "yyyyMMdd")
                FirstRunDate = Now.Date
            End If
        End Get
    End Property


    Private Property RegLicDate() As String
        Get
            Return FileLic.Setting("LD", IsAddIn, "")
        End Get
        Set(ByVal Value As String)
            FileLic.Setting("LD", IsAddIn, "") = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the address of the online licence test page for the calling App's ref, storing a default one in the settings file if none is held.   
    ''' </summary>
    Public ReadOnly Property TestWebAdd() As String
        Get
            Dim r As System.Xml.XmlDocument
            Dim lpath, rpath As String
            r = New System.Xml.XmlDocument()
            r.Load(FileLic.URL_SettingsFile(AppRef))
            rpath = ReadNode(r, FileLic.RtName & "/Servers/LicTest")

            If Trim(rpath) = "" Then
                lpath = ReadNode(r, FileLic.RtName & "/Servers/License")
                Dim A As Long
                ' Keeps everything up to the last "/" of the licence address and appends
                ' lictest.aspx. With no "/" the result is just "lictest.aspx".
                A = InStrRev(lpath, "/")
                rpath = Left(lpath, A) & "lictest.aspx"
                GetNode(r, FileLic.RtName & "/Servers/LicTest").InnerText = rpath
                ' The derived address is saved so later reads find it.
                r.Save(FileLic.URL_SettingsFile(AppRef))
            End If
            Return rpath

        End Get
    End Property

    Public ReadOnly Property LicWebAdd() As String
        Get
            Dim st As Locations
            Dim r As System.Xml.XmlDocument
            Dim tmp As String
            st = New Locations(AppName)
            r = New System.Xml.XmlDocument()
            r.Load(FileLic.URL_SettingsFile(AppRef))
            tmp = ReadNode(r, FileLic.RtName & "/Servers/License")
            Return tmp
        End Get
    End Property

    Public ReadOnly Property RevWebAdd() As String
        Get
            Dim st As Locations
            Dim r As System.Xml.XmlDocument
            Dim tmp As String
            st = New Locations(AppName)
            r = New System.Xml.XmlDocument()
            r.Load(FileLic.URL_SettingsFile(AppRef))
            tmp = ReadNode(r, FileLic.RtName & "/Servers/Revoke")
            Return tmp
        End Get
    End Property

    ''' <summary>
    ''' Returns LastRunDate, string containing the date when the licence file was last accessed.
    ''' </summary>
    Private Sub GetLicenceInfoRegForUpdate(ByRef LicenceDate As String, ByRef LicNo As String, ByRef fLicNo As String)
        LicNo = Trim(FileLic.License("LicenseKey", ""))
        fLicNo = Trim(FileLic.License("FullLicenseKey", ""))

        LicenceDate = RegLicDate

    End Sub

    Private Function IsFileBasedInstallDate() As Boolean
        If Dir(AppPath & "ST6UNST.LOG") = "" Then
            Return False
        Else
            Return True
        End If
    End Function

    Private Sub RemoveFileBasedInstallDate()
        Dim AppPth As String = AppPath & "ST6UNST.LOG"
        ' RenameFile takes a bare name, so the file stays in AppPath as ST6UNST.OLD. It throws if
        ' ST6UNST.OLD already exists.
        My.Computer.FileSystem.RenameFile(AppPth, "ST6UNST.OLD")
    End Sub


    ''' <summary>
    ''' Returns the installation date of the program which checks to see if the file ST6UNST.LOG is present.  
    ''' If a file based install date [FileBasedI] is not present, returns the date from registry.  
    ''' This is called by GetInstallDate.
    ''' </summary>
    ''' <returns>Date in GregorianDateFormat </returns>
    Private Function GetInstallDateAsDate() As Date
        Dim AppPth As String = AppPath & "ST6UNST.LOG"
        If Dir(AppPth) = "" Then
            GetInstallDateAsDate = GetInstallDateFromRegistry
        Else
            ' Uses the log file's creation date with the time dropped.
            GetInstallDateAsDate = My.Computer.FileSystem.GetFileInfo(AppPth).CreationTime.Date
        End If

    End Function


    Private Function GetInstallDateFromRegistry() As Date
        'if not found on disk
        'uses the install date held in the registry,
        'either from an already existing install (v5) or one that has been stored
        'previously by [v6] if a file-based install date is missing.
        Dim regDt As String = RegInstallDate
        ' The first call with nothing stored fixes today as the install date.
        If regDt = "" Then
            'store the current date as the install date
            regDt = Format(Now.Date, "yyyyMMdd")
            RegInstallDate = regDt
        End If
        GetInstallDateFromRegistry = DateSerial(Val(Mid(regDt, 1, 4)), Val(Mid(regDt, 5, 2)), Val(Mid(regDt, 7, 2)))
    End Function

    Private Property RegInstallDate() As String
        Get
            Dim Retval As String = FileLic.Setting("ID", IsAddIn, "")
            Return Retval
        End Get
        Set(ByVal Value As String)
            FileLic.Setting("ID", IsAddIn, "") = Value
        End Set
    End Property

    Public Sub RefreshExpiryDate()
        ' Legacy setups skip the expiry fetch.
        If IsLegacy = False Then
            Dim ND As String
            Dim LDate As String = ""
            ' The serial and licence fields are loaded before frmProcess receives this object.
            GetSerialNo()
            GetLicenceInfoReg(InstDate, LDate, LicenseNumber, FullLicenseNumber, PinNo, m_UserNo)

            Dim g As New frmProcess
            g.GetExpDate(Me)
            ND = g.ExpDate
            WriteExpDate(ND)
        End If
    End Sub


    Private Sub GetExpiryDate()
        If IsLegacy = False Then
            Dim GetDate As Boolean = False
            Dim LL As String
            LL = Trim(FileLic.License("CurrExpDate", ""))
            GetDate = StoB(FileLic.License("HasGotExpDate", ""))
            '********************This code used to allow temp extension of trial or other licences by using dates of the form 19xx-xx-xx...
            If (LL Like "[2-9][0-9][0-9][0-9]-0[1-9]-0[1-9]" Or LL Like "[2-9][0-9][0-9][0-9]-1[0-2]-0[1-9]" Or
                LL Like "[2-9][0-9][0-9][0-9]-0[1-9]-[1-2][0-9]" Or LL Like "[2-9][0-9][0-9][0-9]-1[0-2]-[1-2][0-9]" Or
                LL Like "[2-9][0-9][0-9][0-9]-0[1-9]-3[01]" Or LL Like "[2-9][0-9][0-9][0-9]-1[0-2]-3[01]") AndAlso IsDate(LL) Then
                GetDate = True
            End If

            If GetDate = False Then
                Dim g As New frmProcess
                g.GetExpDate(Me)
                LL = g.ExpDate
                WriteExpDate(LL)
            End If

        End If

    End Sub

    Private Sub SetNextTestDate(ByVal WasLic As Boolean)
        If IsLegacy = False Then
            ' Runs once per stored licence: after HasCopied is set, later calls do nothing.
            If HasCopied = False Then
                ' WasLic receives CheckLicence's first-run flag. On a first run only the flag is
                ' set.
                If WasLic = True Then
                    HasCopied = True
                Else
                    Dim SN As String
                    Dim LN As String
                    Dim LNum As String
                    Dim FPin As String
                    Dim Ndt As String
                    Dim NCno As String
                    SN = Replace(SerialNumber, "-", "")
                    LN = Replace(LicenseNumber, "-", "")
                    ' Characters from the 21st on of the dash-free serial are the packed computer
                    ' name.
                    NCno = Mid(SN, 21)
                    FPin = Mid(LN, 11, 5)
                    ' The key is regrouped into five groups of five characters.
                    LNum = Mid(LN, 1, 5) & "-" & Mid(LN, 6, 5) & "-" & Mid(LN, 11, 5) & "-" & Mid(LN, 16, 5) & "-" & Mid(LN, 21, 5)
                    Ndt = Format(Now.Date, "yyyy-MM-dd")
                    Dim r1 As String
                    ' Packs today's date, keyed by the PIN, as the next test date.
                    r1 = PackDate(FPin, Ndt)
                    FullLicenseNumber = LNum & "-" & r1 & "-" & NCno
                    WriteLicenseFile()
                    HasCopied = True
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Converts a stored string ('1', 'T' or 'Y' for true) to a boolean.
    ''' </summary>
    ''' <param name="s">String, containing boolean character to be converted</param>
    ''' <returns>Boolean, containing converted boolean value</returns>
    Private Function StoB(ByRef s As String) As Boolean
        Dim RetVal As Boolean
        ' Only the first non-blank character counts, case-insensitively. An empty string gives
        ' False.
        Select Case UCase(Left(Trim(s), 1))
            Case "1", "T", "Y"
                RetVal = True
            Case Else
                RetVal = False
        End Select
        Return RetVal
    End Function


    Public Sub WriteExpDate(ByRef dt As String)
        Dim tmp As String
        tmp = ""
        ' Input that is not a date writes an empty expiry.
        If IsDate(dt) Then tmp = Format(CDate(dt), "yyyy-MM-dd")
        FileLic.WriteLicenseDetails("", "", "", "", tmp, 1, "", PinNo)
    End Sub

    Public Sub ForceLeagacyIfXP(AppName As String)
        If Environment.OSVersion.Version.Major = 5 Then
            Dim st As New Locations(AppName)
            Dim r As System.Xml.XmlDocument
            Dim Ser As String
            r = New System.Xml.XmlDocument
            r.Load(FileLic.URL_SettingsFile(AppRef))
            Ser = ReadNode(r, FileLic.RtName & "/Servers/Revoke")
            ' Rewrites only while the settings point at the secure revoke server.
            If Ser = st.secure.Revoke Then
                ' All five server entries are swapped together so the settings never mix the two
                ' sets.
                With st.Legacy
                    GetNode(r, FileLic.RtName & "/Servers/Stat").InnerText = .Stat
                    GetNode(r, FileLic.RtName & "/Servers/UpdStat").InnerText = .UpdStat
                    GetNode(r, FileLic.RtName & "/Servers/License").InnerText = .License
                    GetNode(r, FileLic.RtName & "/Servers/Revoke").InnerText = .Revoke
                    GetNode(r, FileLic.RtName & "/Servers/LicTest").InnerText = .Test
                End With
                r.Save(FileLic.URL_SettingsFile(AppRef))
            End If
        End If
    End Sub

    Private ReadOnly Property IsLegacy As Boolean
        Get
            Dim retVal As Boolean
            ' OS major version 5 is always legacy. Otherwise the setup is legacy unless the stored
            ' revoke server equals the secure one from Locations.
            retVal = True
            If Environment.OSVersion.Version.Major <> 5 Then
                Dim st As New Locations(AppName)
                Dim r As Xml.XmlDocument
                Dim Ser As String
                r = New System.Xml.XmlDocument
                ' Each read loads the settings file from disk.
                r.Load(FileLic.URL_SettingsFile(AppRef))
                Ser = ReadNode(r, FileLic.RtName & "/Servers/Revoke")
                If Ser = st.secure.Revoke Then retVal = False
            End If
            Return retVal
        End Get
    End Property

    Public Function ReSetInstallDate() As String
        Dim sInst, eInst As String
        Dim dInst, dInst2 As Date
        dInst = GetInstallDateAsDate()
        sInst = Format(dInst, "yyyy-MM-dd")
        ' The log file must be renamed first, because while it exists its creation date wins over
        ' the stored install date.
        If IsFileBasedInstallDate() = True Then
            RemoveFileBasedInstallDate()
        End If
        RegInstallDate = Format(Now.Date, "yyyyMMdd")
        dInst2 = GetInstallDateAsDate()
        eInst = Format(dInst2, "yyyy-MM-dd")
        ' Only InstDate in memory is updated. A serial whose install code holds the old date stops
        ' matching unless both dates are the same.
        InstDate = Format(dInst2, "ddyyMM")
        Return " Old Install: " & sInst & ", New: " & eInst
    End Function


    Private Property HasCopied As Boolean
        Get
            Dim r As Boolean = StoB(FileLic.License("HasCopied", ""))
            Return r
        End Get
        Set(value As Boolean)
            ' Stored as "1" or an empty string.
            FileLic.License("HasCopied", "") = IIf(value, "1", "")
        End Set
    End Property

    Public ReadOnly Property StoredLicenseKey As String
        Get
            Return Trim(FileLic.License("LicenseKey", ""))
        End Get
    End Property

    Public ReadOnly Property StoredSerNo As String
        Get
            Return Trim(FileLic.License("serialNo", ""))
        End Get
    End Property

    Public ReadOnly Property StoredUserNo As String
        Get
            Return Trim(FileLic.License("usrNo", ""))
        End Get
    End Property

#End Region

#Region "Licence functions"


    Public Function IsLicensed() As Boolean
        'This function is needed as we want to be able to test licenses
        'without affecting the running of the original license by 
        'changing the ld value contained in the registry.
        Dim DaysLeft As Long
        Dim LastRunDate As String = ""
        Dim FullLicNo As String = ""
        IsLicensed = False
        ProgramLicensed = False
6:
        On Error GoTo ErrHand
        setMask()
        GetSerialNo()
        ' Unlike CheckLicence, this writes nothing: no LD update, no test date rebuild and no
        ' online test.
        GetLicenceInfoReg(InstDate, LastRunDate, LicenseNumber, FullLicNo, PinNo, m_UserNo)

        If LastRunDate <> "" Then
            Dim LastUsed As String
            If LD = "" Then
                LastUsed = Format(CDate(LastRunDate), "ddyyMM")
            Else
                LastUsed = LD
            End If

            If (CheckLicenseInfo(InstDate, LastUsed, LicenseNumber) = True) Then
                If IsUserNoReq = True Then FileLic.License("usrNo", "") = UserNo
                IsLicensed = True
            Else
                ' A failed key still passes during the seven-day trial.
                If WithInRange(DaysLeft) = True Then IsLicensed = True
            End If
        Else
            If WithInRange(DaysLeft) = True Then IsLicensed = True
        End If
' This label is also reached on normal completion, hence the Err.Number test. On an error,
' IsLicensed keeps the value it had when the error occurred.
ErrHand:
        If Err.Number > 0 Then
            MsgBox("-" & Err.Number & "-" & vbCr & "-" & Err.Description & "-" & vbCr & "-" & Err.Source & "-")
        End If
    End Function

#End Region

#Region "Check DueDate"

    ''' <summary>
    ''' Given the first run date, run an enqiry aginst dates and return Date differences
    ''' Used by IsLicensed func to check if progam is within the free trial period.  Checks the First run date against Now
    ''' </summary>
    ''' <param name="DL">Receives the number of trial days remaining.</param>
    Public Function WithInRange(ByRef DL As Long) As Boolean
        Dim iDate As Date = DateAdd("d", 7, FirstRunDate)
        If iDate >= Now.Date Then
            DL = Math.Abs(DateDiff("d", iDate, Now.Date))
            Return True
        End If
        Return False
    End Function
#End Region
#Region "Reset Licences"



    ''' <summary>
    ''' Called by clsToolBar when a new licence is required.
    ''' </summary>
    Public Sub ResetLicence()
        KillLicenceFile()
        Dim fMain As New license
        fMain.tmp = Me
        fMain.ShowDialog()
    End Sub
#End Region

    Private Function ExtractNTD(ByRef LN As String, ByRef FLN As String, ByRef SN As String) As Date
        'If new licence no, last date checked, computer name format then extract last date checked

        ' Newlicno should be in the form xyxx-xxxx-xxxx-xyxx-xxxx-xxxx-xxxx  - store in Licence file when new one needed.
        Dim LNum As String
        Dim FNum As String
        Dim SNum As String
        Dim FPin As String
        Dim NCno As String
        LNum = Replace(LN, "-", "")
        FNum = Replace(FLN, "-", "")
        SNum = Replace(SN, "-", "")
        ' Drops the leading licence characters, 25 for a five-group key.
        FNum = Mid(FNum, Len(LNum) + 1)
        FPin = Mid(LNum, 11, 5)
        NCno = Mid(SNum, 21)
        ' What remains between the licence part and the trailing serial characters (from the 21st
        ' on) is the packed test date. The full number must start with the same key and be at
        ' least as long as that tail, or Mid throws.
        Dim CompName As String = Mid(FNum, 1, Len(FNum) - Len(NCno))
        Return UnPackDate(FPin, CompName)

    End Function

    ''' <summary>
    ''' Runs the online check test when the next test date held in the full licence number has been reached.
    ''' </summary>
    ''' <returns>False if the check test fails, otherwise True.</returns>
    Public Function PerformCheckTest() As Boolean
        Dim LastRunDate As String = ""
        setMask()
        GetSerialNo()
        GetLicenceInfoReg(InstDate, LastRunDate, LicenseNumber, FullLicenseNumber, PinNo, m_UserNo)
        Dim NTD As Date = ExtractNTD(LicenseNumber, FullLicenseNumber, SerialNumber)

        ' Unlike CheckLicence there is no two-month window here: any date after today skips the
        ' test.
        If NTD <= Now.Date Then
            Return CheckTest()
        End If
        Return True
    End Function

    Public Function InternalCheckTest(ByRef frm As frmProcess, ByRef Pin As String, ByRef serNo As String, ByRef LicNo As String, ByRef FullLicNo As String, ByRef ErrMsg As String, ByRef ErrNo As Long, ByRef PackedCompName As String) As Boolean
        Dim FLicNum, NLicNum, SerNum As String
        Dim NextTestDt As String = ""
        InternalCheckTest = False
        ' FLicNum receives the dash-free serial and SerNum the dash-free full licence number.
        FLicNum = Replace(SerialNumber, "-", "")
        NLicNum = Replace(LicenseNumber, "-", "")
        SerNum = Replace(FullLicenseNumber, "-", "")
        'Reg has the last Date test was performed in it.
        Dim PassValue As String
        PackedCompName = Mid(FLicNum, 21)
        serNo = Mid(FLicNum, 1, 5) & "-" & Mid(FLicNum, 6, 5) & "-" & Mid(FLicNum, 11, 5) & "-" & Mid(FLicNum, 16, 5) & "-" & PackedCompName
        Pin = PinNo
        LicNo = Mid(NLicNum, 1, 5) & "-" & Mid(NLicNum, 6, 5) & "-" & Mid(NLicNum, 11, 5) & "-" & Mid(NLicNum, 16, 5) & "-" & Mid(NLicNum, 21, 5)
        ' After the 25 licence characters come the packed test date and then the packed computer
        ' name.
        PassValue = Mid(SerNum, 26)
        Dim PTestDate As String = Mid(PassValue, 1, Len(PassValue) - Len(PackedCompName))
        FullLicNo = LicNo & "-" & PTestDate & "-" & PackedCompName
        frm.Label12.Text = "Performing License Validation"
        ' Lets the label repaint before the blocking online call.
        Application.DoEvents()
        Dim vers As String
        vers = FullVersion
        If vers = "" Then vers = Version
        Dim ExpDate As String = ""
        If WebLice.fOnline_Test(frm.Label12, serNo, LicNo, FullLicNo, AppRef, Pin, Me.TestWebAdd, NextTestDt, ErrMsg, ErrNo, GetPayLoad, vers, ExpDate, UserSettingsFile) Then
            ' The payload file is deleted only after the server accepts the test.
            DeletePayLoad()
            frm.Label12.Text = "Updating License"
            ' The value returned in NextTestDt replaces the whole full licence number.
            FullLicenseNumber = NextTestDt
            ' LD is reloaded from the store first because WriteLicenseFile writes LD back as the
            ' last run date, so that date stays unchanged.
            LD = RegLicDate
            WriteLicenseFile()
            frm.Visible = False
            InternalCheckTest = True
            If ExpDate <> "" Then WriteExpDate(ExpDate)
        Else
            frm.Visible = False
        End If
    End Function

    Public Function GetExpDate(ByRef frm As Object, ByRef ErrMsg As String, ByRef ErrNo As Long, ByRef ExpDate As String) As Boolean
        Dim FLicNum, NLicNum, SerNum As String
        Dim NextTestDt As String = ""
        GetExpDate = False
        FLicNum = Replace(SerialNumber, "-", "")
        NLicNum = Replace(LicenseNumber, "-", "")
        SerNum = Replace(FullLicenseNumber, "-", "")

        Dim Pin As String
        Dim serNo As String
        Dim LicNo As String
        Dim FullLicNo As String
        'Reg has the last Date test was performed in it.
        Dim PackedCompName, PassValue, PTestDate As String
        PackedCompName = Mid(FLicNum, 21)
        serNo = Mid(FLicNum, 1, 5) & "-" & Mid(FLicNum, 6, 5) & "-" & Mid(FLicNum, 11, 5) & "-" & Mid(FLicNum, 16, 5) & "-" & PackedCompName
        Pin = PinNo
        LicNo = Mid(NLicNum, 1, 5) & "-" & Mid(NLicNum, 6, 5) & "-" & Mid(NLicNum, 11, 5) & "-" & Mid(NLicNum, 16, 5) & "-" & Mid(NLicNum, 21, 5)
        PassValue = Mid(SerNum, 26)
        PTestDate = Mid(PassValue, 1, Len(PassValue) - Len(PackedCompName))
        FullLicNo = LicNo & "-" & PTestDate & "-" & PackedCompName
        ' frm is typed Object, so Label12 and Visible are resolved at run time and the form passed
        ' in must have both.
        frm.Label12.Text = "Performing License Validation"
        Application.DoEvents()
        Dim vers As String
        vers = FullVersion
        If vers = "" Then vers = Version

        If WebLice.Online_ExpDate(frm.Label12, serNo, LicNo, FullLicNo, AppRef, Pin, Me.TestWebAdd, NextTestDt, ErrMsg, ErrNo, vers, ExpDate, UserSettingsFile) Then
            ' The form is hidden on both outcomes.
            frm.Visible = False
            GetExpDate = True
        Else
            frm.Visible = False
        End If
    End Function

    ''' <summary>
    ''' Only deletes the file if it actually exists
    ''' </summary>
    Private Sub DeletePayLoad()
        If PayloadFilePath <> "" Then
            If Dir(PayloadFilePath) <> "" Then
                Kill(PayloadFilePath)
            End If
        End If
    End Sub
    Private Function GetPayLoad() As String
        ' An empty path or a missing file sends an empty payload.
        If PayloadFilePath = "" Then Return ""
        If Dir(PayloadFilePath) = "" Then Return ""
        Return ReadFile(PayloadFilePath)
    End Function

    Private Function ReadFile(ByRef Pth As String) As String
        Dim tmp As String = ""
        If My.Computer.FileSystem.FileExists(Pth) = True Then
            tmp = My.Computer.FileSystem.ReadAllText(Pth)
        End If
        Return tmp
    End Function

    Public Sub SetupLic(ByRef LN As String, ByRef TD As String, ByRef PCN As String)
        ' The in-memory number keeps LN as given. The stored one is rebuilt by UpdateLicFile with
        ' dashes removed from LN.
        FullLicenseNumber = LN & "-" & TD & "-" & PCN
        UpdateLicFile(LN, TD, PCN)
    End Sub

    ''' <summary>
    ''' Calls CheckTest in frmProcess which runs the online check.
    ''' </summary>
    Private Function CheckTest() As Boolean
        Dim r As frmProcess
        r = New frmProcess
        CheckTest = r.CheckTest(Me)
        ' Only a failure sets the flag, and CheckLicence clears it at the start.
        If CheckTest = False Then m_FailedCheckTests = True
    End Function
#Region "Settings Functions"

    Private Function GetLicenceInfoReg(ByRef InstDate As String, ByRef LicenceDate As String, ByRef LicNo As String, ByRef fLicNo As String, ByRef fPinNo As String, ByRef UserNo As String) As Boolean

        LicNo = Trim(FileLic.License("LicenseKey", ""))
        fLicNo = Trim(FileLic.License("FullLicenseKey", ""))

        ' LicenceDate is written only when a key exists. With no key the caller's value is left as
        ' passed, which CheckLicence and IsLicensed initialise to "".
        If LicNo <> "" Then
            Dim LD As String
            LD = RegLicDate
            If LD <> "" Then
                ' The stored date is in DDYYMM order, with the year at 3-4 and the month at 5-6.
                ' The assignment turns the Date into a culture-formatted string.
                LicenceDate = DateSerial(Mid(LD, 3, 2), Mid(LD, 5, 2), Mid(LD, 1, 2))
            Else
                LicenceDate = ""
            End If
        End If


        ' The install date code is refreshed whether or not a key exists.
        InstDate = Format(GetInstallDateAsDate(), "ddyyMM")

        fPinNo = Trim(FileLic.License("PinNo", ""))
        If fPinNo = "" And LicNo <> "" Then
            ' Falls back to characters 11 to 15 of the dash-free key. Substring throws if that key
            ' is shorter than 15 characters.
            fPinNo = LicNo.Replace("-", "").Substring(10, 5)
        End If
        ' Without IsUserNoReq the user number is always cleared.
        If IsUserNoReq = True Then
            UserNo = Trim(FileLic.License("usrno", ""))
        Else
            UserNo = ""
        End If

    End Function
#End Region

#Region "checkS n D"

    ''' <summary>
    ''' Calculates the number of days between 2 passed date codes in format DDYYMM
    ''' </summary>
    ''' <param name="idt">date code in DDYYMM string format, given in registry </param>
    ''' <param name="sDt">Password function, Last test date</param>
    ''' <returns>Integer, number of days between the two dates, or 0 if they cannot be read</returns>
    Private Function isDtCalc(ByRef idt As String, ByRef sDt As String) As Integer
        Dim instD As Date
        Dim serD As Date
        Try
            instD = DateSerial(Mid(idt, 3, 2), Mid(idt, 5, 2), Mid(idt, 1, 2))
            serD = DateSerial(Mid(sDt, 3, 2), Mid(sDt, 5, 2), Mid(sDt, 1, 2))
            ' Days from idt to sDt, negative when sDt is earlier.
            isDtCalc = Format((serD - instD).Days, "000")
        Catch ex As Exception
            isDtCalc = 0
        End Try
    End Function

#End Region

End Class
