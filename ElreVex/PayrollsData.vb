' Reads a payroll record through My.Application.DataCon and returns its fields through ByRef
' parameters for different screens and submissions. Each loader first empties every output, so a
' payroll number of zero or less returns only empty values, and 0 for the high-water mark. Sender
' credentials come from the application-wide AdvSetting values when those are set. Otherwise they
' are decrypted from the payroll record, or replaced by fixed constants in RTI.TestMode.
' HighWaterMark exposes DataCon's counter, kept per type and per payroll, as a read-write
' property.
Imports AlveNia
Module PayrollsData

    Public Property HighWaterMark(ByVal Typ As String, ByVal i As Integer) As Integer
        Get
            Return My.Application.DataCon.HighWaterMark(Typ, i)
        End Get
        Set(ByVal Value As Integer)
            My.Application.DataCon.HighWaterMark(Typ, i) = Value
        End Set
    End Property

    ''' <summary>
    ''' Fills the full set of payroll details. ECON is cleared here but never given a value.
    ''' </summary>
    Public Sub LoadPRData(ByRef i As Integer, ByRef SN As String, ByRef SP As String, ByRef HOR As String, ByRef HON As String, ByRef PN As String, ByRef tr As String, ByRef A1 As String, ByRef A2 As String, ByRef A3 As String, ByRef A4 As String, ByRef PC As String, ByRef CT As String, ByRef CF1 As String, ByRef CF2 As String, ByRef CS As String, ByRef CTN As String, ByRef ST As String, Optional ByRef ECON As String = "", Optional ByRef SAUTR As String = "", Optional ByRef COTAXRef As String = "")
        Dim PR As VELROLIXDataClasses.Payroll

        SN = ""
        SP = ""
        HOR = ""
        HON = ""
        PN = ""
        tr = ""
        A1 = ""
        A2 = ""
        A3 = ""
        A4 = ""
        PC = ""
        CT = ""
        CF1 = ""
        CF2 = ""
        CS = ""
        CTN = ""
        ST = ""
        SAUTR = ""
        ECON = ""
        COTAXRef = ""

        If i > 0 Then
            PR = My.Application.DataCon.GetPayroll(i, Nothing)
            PN = PR.payrollName
            ST = PR.senderType
            SN = My.Application.AdvSetting.SenderID
            SP = My.Application.AdvSetting.SenderPassword

            ' A non-empty application setting is kept as it is in both modes. Only an empty one is
            ' filled, from the constant or from the payroll's stored encrypted value.
            If RTI.TestMode Then
                If SN = "" Then SN = "<SENDER_ID>"
                If SP = "" Then SP = "<SENDER_PASSWORD>"
            Else
                If SN = "" Then SN = My.Application.AdvSetting.StringDec(PR.SenderID)
                If SP = "" Then SP = My.Application.AdvSetting.StringDec(PR.SenderPassword)
            End If
            HOR = PR.HMRCOfficeRef
            HON = PR.HMRCOfficeNo
            tr = PR.TaxRef
            A1 = PR.empAddress1
            A2 = PR.empAddress2
            A3 = PR.empAddress3
            A4 = PR.empAddress4
            PC = PR.empPostcode
            CT = PR.ContactTtl
            CF1 = PR.ContactFore1
            CF2 = PR.ContactFore2
            CS = PR.ContactSur
            CTN = PR.contactTelNo
            SAUTR = PR.SelfAssUnTaxRef
            COTAXRef = PR.CorpTaxRef
        End If
    End Sub
    ''' <summary>
    ''' Ignores i and always returns an empty string.
    ''' </summary>
    Public Function GetEcon(ByVal i As Long) As String
        GetEcon = ""
    End Function
    ''' <summary>
    ''' Gathers what a submission needs: the credentials, a tax reference, and the high-water mark
    ''' stored for Typ on this payroll.
    ''' </summary>
    Public Sub LoadPRDataForDPS(ByRef i As Integer, ByRef SN As String, ByRef SP As String, ByRef tr As String, ByRef HWM As Integer, ByRef Typ As String)
        Dim PR As VELROLIXDataClasses.Payroll

        SN = ""
        SP = ""
        tr = ""
        HWM = 0
        If i > 0 Then
            PR = My.Application.DataCon.GetPayroll(i, Nothing)
            SN = My.Application.AdvSetting.SenderID
            SP = My.Application.AdvSetting.SenderPassword
            If RTI.TestMode Then
                If SN = "" Then SN = "<SENDER_ID>"
                If SP = "" Then SP = "<SENDER_PASSWORD>"
            Else
                If SN = "" Then SN = My.Application.AdvSetting.StringDec(PR.SenderID)
                If SP = "" Then SP = My.Application.AdvSetting.StringDec(PR.SenderPassword)
            End If
            If RTI.TestMode Then
                tr = "123/A6"
            Else
                ' Joins the office number and the office reference with a slash; for example,
                ' number 123 and reference AB1 give "123/AB1".
                tr = PR.HMRCOfficeNo & "/" & PR.HMRCOfficeRef
            End If
            HWM = HighWaterMark(Typ, i)
        End If
    End Sub

    ''' <summary>
    ''' Returns only the office number and reference, the employer name and the address, with no
    ''' test-mode handling.
    ''' </summary>
    Public Sub LoadPRDataForFormPrint(ByRef i As Integer, ByRef HON As String, ByRef HOR As String, ByRef EN As String, ByRef EA1 As String, ByRef EA2 As String, ByRef EA3 As String, ByRef EA4 As String, ByRef EPC As String)
        Dim PR As VELROLIXDataClasses.Payroll
        HON = ""
        HOR = ""
        EN = ""
        EA1 = ""
        EA2 = ""
        EA3 = ""
        EA4 = ""
        EPC = ""

        If i > 0 Then
            PR = My.Application.DataCon.GetPayroll(i, Nothing)

            HON = PR.HMRCOfficeNo
            HOR = PR.HMRCOfficeRef
            EN = PR.empName
            EA1 = PR.empAddress1
            EA2 = PR.empAddress2
            EA3 = PR.empAddress3
            EA4 = PR.empAddress4
            EPC = PR.empPostcode
        End If
    End Sub
    ''' <summary>
    ''' Uses the same credential lookup as LoadPRData, without the other fields.
    ''' </summary>
    Public Sub LoadSender(ByRef i As Integer, ByRef SN As String, ByRef SP As String)
        Dim PR As VELROLIXDataClasses.Payroll
        SN = ""
        SP = ""
        If i > 0 Then
            PR = My.Application.DataCon.GetPayroll(i, Nothing)

            SN = My.Application.AdvSetting.SenderID
            SP = My.Application.AdvSetting.SenderPassword
            If RTI.TestMode Then
                If SN = "" Then SN = "<SENDER_ID>"
                If SP = "" Then SP = "<SENDER_PASSWORD>"
                Exit Sub
            Else
                If SN = "" Then SN = My.Application.AdvSetting.StringDec(PR.SenderID)
                If SP = "" Then SP = My.Application.AdvSetting.StringDec(PR.SenderPassword)
            End If
        End If
    End Sub
End Module
