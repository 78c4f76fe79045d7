Imports System.Xml

''' <summary>
''' Expenses and benefits (EXB): a file already in the EXB form (a GovTalk message, or only its
''' IRenvelope) is read again and checked, and its body (ExpensesAndBenefits) is sent under the
''' chosen payroll's sender details in a new GovTalk envelope with its own IRmark
''' (HmrcRtiXml.PayeExbDocument). A file holding no ExpensesAndBenefits is refused.
''' </summary>
Public Class cBENSImport
    Inherits VELROLIXBase._IImport

    Public CDGOpen As System.Windows.Forms.OpenFileDialog
    Public MoveEXB As MoveEXB
    Public SubmitStatistics As VELROLIXSubmitter.Misc.SubmitStatistics
    Public MoveReceipt As VELROLIXSubmitter.Misc.MoveReceipt
    Public NextFileName As NextFileName
    Public LoadPRData As LoadPRData
    Public GenIRMark() As String
    Public GenClass() As String
    Public GenMinDt() As String
    Public GenMaxDt() As String
    Public GenOffRef() As String
    Public GenOffNo() As String
    Public Stats() As VELROLIXSubmitter.SubmitterStats
    Public RecCount() As Long

    ''' <summary>Records in the file: P11D forms, P46(Car) forms, and both together.</summary>
    Public P11DRecCount As Long
    Public P46CarRecordCount As Long
    Public RC As Long
    ''' <summary>The year the tax year of the file ends in, from its IRheader's PeriodEnd: "2025" for 2025-04-05.</summary>
    Public xmlRTY As String = ""

    Private Body As XmlNode
    Private PerEnd As String = ""
    Private m_Loaded_XML_EmpRefTaxOff As String = ""

    Public ReadOnly Property Loaded_XML_EmpRefTaxOff() As String
        Get
            Return m_Loaded_XML_EmpRefTaxOff
        End Get
    End Property

    Public Property AppDataPath() As String
        Get
            Return Properties.AppDataPath
        End Get
        Set(ByVal Value As String)
            Properties.AppDataPath = Value
        End Set
    End Property
    Public Property APP_REF() As String
        Get
            Return Properties.APP_REF
        End Get
        Set(ByVal Value As String)
            Properties.APP_REF = Value
        End Set
    End Property
    Public Property IsVista() As Boolean
        Get
            Return Properties.IsVista
        End Get
        Set(ByVal Value As Boolean)
            Properties.IsVista = Value
        End Set
    End Property
    Public Property SubTyp() As String
        Get
            Return Properties.SubTyp
        End Get
        Set(ByVal Value As String)
            Properties.SubTyp = Value
        End Set
    End Property
    Public Property EXBFolder() As String
        Get
            Return Properties.EXBFolder
        End Get
        Set(ByVal Value As String)
            Properties.EXBFolder = Value
        End Set
    End Property
    Public Property PRODNM() As String
        Get
            Return Properties.PRODNM
        End Get
        Set(ByVal Value As String)
            Properties.PRODNM = Value
        End Set
    End Property
    Public Property PRODVER() As String
        Get
            Return Properties.PRODVER
        End Get
        Set(ByVal Value As String)
            Properties.PRODVER = Value
        End Set
    End Property
    Public Property SetYearFlag() As Boolean
        Get
            Return Properties.SetYearFlag
        End Get
        Set(ByVal Value As Boolean)
            Properties.SetYearFlag = Value
        End Set
    End Property
    Public Property CurrentTaxYearStartDate() As Date
        Get
            Return Properties.CurrentTaxYearStartDate
        End Get
        Set(ByVal Value As Date)
            Properties.CurrentTaxYearStartDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads the file: its employer reference and tax year from the IRheader, and its records. With
    ''' "Decompress Expenses and Benefits File" set, a compressed part of the body is expanded
    ''' first. False, with the exceptions shown, when the file is not EXB or has no period end.
    ''' </summary>
    Public Function ProcessXML2013(ByVal File As String) As Boolean
        Dim Ret As Boolean = False
        Dim E As String = ""
        Dim Exs() As VELROLIXBase.Exceptions = Nothing
        Dim EC As Integer = 0
        Dim Doc As New XmlDocument

        InitPB(True)
        Body = Nothing
        RC = 0 : P11DRecCount = 0 : P46CarRecordCount = 0
        xmlRTY = ""
        m_Loaded_XML_EmpRefTaxOff = ""
        If FPS_ExceptionsToFile Then Me.CreateFile(File)

        Lbl.Text = "Loading: Expenses and Benefits"
        Lbl.Refresh()
        If Not LoadXMLObj(Doc, File, "//GovTalkMessage/Body/IRenvelope/ExpensesAndBenefits", "//IRenvelope/ExpensesAndBenefits", True, E) Then
            Call AddExc(Exs, EC, "", "Error Loading File" & IIf(E <> "", " - " & E, ""))
        Else
            Dim Env As XmlNode = Doc.SelectSingleNode("//IRenvelope[ExpensesAndBenefits]")
            If Properties.DecompressEXB = "1" Then
                Dim CP As XmlNode = Env.SelectSingleNode("ExpensesAndBenefits/CompressedPart")
                If CP IsNot Nothing Then XMLData.DecompressNode(CP)
            End If
            Body = Env.SelectSingleNode("ExpensesAndBenefits")

            Dim Off As String = GetXMLVal(Env, "IRheader/Keys/Key[@Type='TaxOfficeNumber']")
            Dim Ref As String = GetXMLVal(Env, "IRheader/Keys/Key[@Type='TaxOfficeReference']")
            If Off <> "" And Ref <> "" Then m_Loaded_XML_EmpRefTaxOff = Off & "/" & Ref

            Dim PE As String = GetXMLVal(Env, "IRheader/PeriodEnd")
            If IsDate(PE) Then
                xmlRTY = CStr(Year(CDate(PE)))
            Else
                Call AddExc(Exs, EC, "", "The file has no period end (IRheader/PeriodEnd) to give its tax year")
            End If

            P11DRecCount = Body.SelectNodes("P11D").Count
            P46CarRecordCount = Body.SelectNodes("P46Car").Count
            RC = P11DRecCount + P46CarRecordCount
            PB.Value = PB.Maximum
        End If

        If EC > 0 Then
            DispExceptions(Exs, EC)
        Else
            Ret = True
        End If
        Return Ret
    End Function

    Private Sub DispExceptions(ByVal Es() As VELROLIXBase.Exceptions, ByVal EC As Integer)
        If Not FPS_ExceptionsToFile Then
            Dim Frm As New frmExc
            Frm.Text = "   Expenses and Benefits Exceptions"
            Frm.lvExcs.Items.Clear()
            For Cnt As Integer = 0 To EC - 1
                Frm.lvExcs.Items.Add(Es(Cnt).R).SubItems.Add(Es(Cnt).Msg)
            Next Cnt
            Frm.ShowDialog()
        ElseIf Verbose Then
            MsgBox(String.Format("{0} Exception{1} have been found.  Please see ""{2}"" for details.", EC, IIf(EC = 1, "", "s"), FPS_ExceptionsFile), MsgBoxStyle.Exclamation, "   Exceptions Have Occurred")
        End If
    End Sub

    ''' <summary>The PeriodEnd the new document carries: the end of the tax year the form shows ("2025-04-05").</summary>
    Public Sub SetRTY(ByVal retDate As String)
        PerEnd = retDate
    End Sub

    ''' <summary>
    ''' Writes the file to send for payroll PI into the EXB folder and returns its name; Conts gets
    ''' the text sent, and the Gen arrays, Stats and RecCount what the submitter records of it.
    ''' </summary>
    Public Function GenerateFile(ByVal PI As Integer, ByVal RC As Integer, ByRef Conts() As String) As String()
        Dim FN(0) As String
        Dim PayRoll As String = "", OffRef As String = "", SndName As String = "", SndPass As String = ""
        Dim OffNo As String = "", SchRef As String = "", FCTtl As String = "", FCFor1 As String = "", FCFor2 As String = ""
        Dim FCSur As String = "", FCTel As String = "", senderType As String = "", X As String = ""

        MoveEXB()
        LoadPRData(PI, SndName, SndPass, OffRef, OffNo, PayRoll, SchRef, X, X, X, X, X, FCTtl, FCFor1, FCFor2, FCSur, FCTel, senderType, X, X, X)

        Dim Obj As New HmrcRtiXml.PayeExbDocument
        Obj.Init()
        Obj.SenderType = senderType
        Obj.SndrName = SndName
        Obj.SndrPassword = SndPass
        Obj.HMRCOfficeRef = OffRef
        Obj.HMRCOfficeNo = OffNo
        Obj.PayRollName = PayRoll
        Obj.TaxRef = SchRef
        Obj.URI = Properties.VENDORID
        Obj.PROD = Me.PRODNM
        Obj.VER = Me.PRODVER
        Obj.TS = Properties.SERVSTAT
        Obj.TESTINLIVE = Properties.TESTINLIVE
        Obj.TIMESTAMP = Properties.TIMESTAMP
        Obj.PeriodEnd = PerEnd
        Obj.DocumentNS = Properties.EXBNS
        Obj.ContTtl = FCTtl
        Obj.ContFore1 = FCFor1
        Obj.ContFore2 = FCFor2
        Obj.ContSur = FCSur
        Obj.ContTelNo = FCTel
        Obj.StartDoc2013(Body)
        IncPB()

        Dim N As String = NextFileName("EXB", PayRoll, FN(0))
        If EXBFolder = "" Then EXBFolder = Mid(N, 1, Len(N) - Len(FN(0)))
        Conts = {Obj.XML}
        Obj.Save(N)

        Dim St As New VELROLIXSubmitter.SubmitterStats(OffRef, OffNo)
        St.RC = RC
        GenClass = {Obj.GenClass}
        GenIRMark = {Obj.GenIRMArk}
        GenMinDt = {Obj.GenMinDate}
        GenMaxDt = {Obj.GenMaxDate}
        GenOffNo = {Obj.GenHMRCOffNo}
        GenOffRef = {Obj.GenHMRCOffRef}
        Stats = {St}
        RecCount = {St.RC}
        Return FN
    End Function

End Class
