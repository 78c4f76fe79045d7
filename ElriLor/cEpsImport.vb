' Builds an HMRC RTI Employer Payment Summary (EPS) document from values a caller places in this
' object's public fields, saves it to disk, and can hand it to the shared submitter. The caller
' assigns the fields and delegates, calls SetRTY to fix the tax-year label and period end, then
' calls ProcessFile2013. That method generates the XML through GenerateXML2013 and GenBody2013,
' and it may stamp a stylesheet instruction into the saved file. UseTaxYearEnd decides which
' elements are filled and which document generator runs. Generation leaves header details in the
' Gen* and Stats arrays and the payroll ID in senderID, which SubmitXML then passes to the
' submitter.
Imports VELROLIXSubmissions
Imports System.Windows.Forms
Imports VELROLIXSubmitter.cSubmit
Imports VELROLIXSubmitter.Misc
Imports System.Xml
Imports AlveNia

Public Class cEPSImport

    ''' <summary>
    ''' Starts False and is set True only by SubmitXML after a successful submission; no method here
    ''' resets it, so a reused instance keeps True.
    ''' </summary>
    Public Submitted As Boolean = False
    ''' <summary>
    ''' De minimis state aid values; GenBody2013 copies them into the document only when
    ''' UseTaxYearEnd is 2021 or later, and DMSAAmt only when it is exactly 2021.
    ''' </summary>
    Public DMSAAgri As String
    Public DMSAFish As String
    Public DMSARoadT As String
    Public DMSANonApp As String
    Public DMSAAmt As String
    Public DMSAInd As String

    ''' <summary>
    ''' This and the properties below forward to Properties, so their values are kept there rather
    ''' than in this instance; SubmitXML, GenBody2013 and ProcessFile2013 read them from there.
    ''' </summary>
    Public Property AppDataPath As String
        Get
            Return Properties.AppDataPath
        End Get
        Set(value As String)
            Properties.AppDataPath = value
        End Set
    End Property

    Public Property APP_REF As String
        Get
            Return Properties.APP_REF
        End Get
        Set(value As String)
            Properties.APP_REF = value
        End Set
    End Property

    Public Property IsVista As Boolean
        Get
            Return Properties.IsVista
        End Get
        Set(value As Boolean)
            Properties.IsVista = value
        End Set
    End Property

    Public Property SubTyp As String
        Get
            Return Properties.SubTyp
        End Get
        Set(value As String)
            Properties.SubTyp = value
        End Set
    End Property

    ''' <summary>
    ''' Used as a plain string prefix: ProcessFile2013 builds the path as EPSFolder &amp; FN with no
    ''' separator added, so the value needs its trailing path separator.
    ''' </summary>
    Public Property EPSFolder As String
        Get
            Return Properties.EPSFolder
        End Get
        Set(value As String)
            Properties.EPSFolder = value
        End Set
    End Property

    Public Property PRODNM As String
        Get
            Return Properties.PRODNM
        End Get
        Set(value As String)
            Properties.PRODNM = value
        End Set
    End Property

    Public Property PRODVER As String
        Get
            Return Properties.PRODVER
        End Get
        Set(value As String)
            Properties.PRODVER = value
        End Set
    End Property

    Public Property SetYearFlag As Boolean
        Get
            Return Properties.SetYearFlag
        End Get
        Set(value As Boolean)
            Properties.SetYearFlag = value
        End Set
    End Property

    Public Property CurrentTaxYearStartDate As Date
        Get
            Return Properties.CurrentTaxYearStartDate
        End Get
        Set(value As Date)
            Properties.CurrentTaxYearStartDate = value
        End Set
    End Property

    ''' <summary>
    ''' Submits a generated EPS through cSubmit, copying in the generation details that
    ''' GenerateXML2013 left in the Gen* and Stats arrays, so it depends on an earlier
    ''' ProcessFile2013 run; that run also sets senderID, which is Nothing before it. FN and
    ''' EPSFolder go to the submitter together with the SubmitStatistics and MoveReceipt delegates.
    ''' </summary>
    Private Sub SubmitXML(ByRef XML As String, ByRef FN As String)

        Dim SUB1 As New VELROLIXSubmitter.cSubmit
        Dim Desc As String
        Dim RecF As String
        RecF = ""
        Desc = "Report Type: Employer Payment Summary"

        SUB1.DOCDESC = "EPS"
        SUB1.AppPath = AppDataPath
        SUB1.RegPath = APP_REF

        SUB1.Sender = senderID
        SUB1.SubTyp = SubTyp
        SUB1.IsVista = IsVista

        ReDim SUB1.CorrID(0)
        ' The communications folder is looked up under the key "EPS", the same document type
        ' passed to HMRCSubmitXML below.
        SUB1.ComsFldr = Properties.XMLComsFldr("EPS")

        SUB1.GenClass = GenClass
        SUB1.GenIRMark = GenIRMark
        SUB1.GenMaxDt = GenMaxDt
        SUB1.GenMinDt = GenMinDt
        SUB1.GenOffNo = GenOffNo
        SUB1.GenOffRef = GenOffRef
        SUB1.Stats = Stats

        ' Submitted and RecFile change only when the submitter reports success, and RecFile takes
        ' whatever RecF holds after the call.
        If SUB1.HMRCSubmitXML(SubmitStatistics, MoveReceipt, Properties.SubServer, EPSFolder, FN, Desc, "EPS", RecF, False) Then
            RecFile = RecF
            Submitted = True
        End If


    End Sub

    Public PB As ProgressBar
    ''' <summary>
    ''' Holds the payroll ID from the last ProcessFile2013 call, converted from Integer to String on
    ''' assignment; SubmitXML sends it as Sender.
    ''' </summary>
    Private senderID As String

    Public EPSType As String
    Public FinalSubmission As Boolean
    Public BecauseSchemeCeased As Boolean
    Public DateSchemeCeased As String
    Public ForYear As Boolean
    Public ECON As String
    Public QuestionsAndDeclarations As Boolean
    Public FreeOfTaxPaymentsMadeToEmployee As Boolean
    Public ExpensesVouchersOrBenefitsFromOthers As Boolean
    Public PersonEmployeedOutsideUKWorkedFor30DaysOrMore As Boolean
    Public PayToSomeoneElse As Boolean
    Public P11DFormsDue As Boolean
    Public ServiceCompany As Boolean
    Public NotSetQuestionsAndDeclarations As Boolean
    Public NotSetFreeOfTaxPaymentsMadeToEmployee As Boolean
    Public NotSetExpensesVouchersOrBenefitsFromOthers As Boolean
    Public NotSetPersonEmployeedOutsideUKWorkedFor30DaysOrMore As Boolean
    Public NotSetPayToSomeoneElse As Boolean
    Public NotSetP11DFormsDue As Boolean
    Public NotSetServiceCompany As Boolean

    ''' <summary>
    ''' RTY (a short label such as "22-23") and PerEnd (a date such as "2023-04-05") are set only by
    ''' SetRTY and read by GenBody2013; until SetRTY runs they are Nothing.
    ''' </summary>
    Private RTY As String
    Private PerEnd As String
    Private relatedTaxYear As String
    Private mretDate As String
    Public NoPaymentForPeriod As String
    Public NoPaymentDatesFrom As String
    Public NoPaymentDatesTo As String
    Public PeriodOfInActivtyFrom As String
    Public PeriodOfInActivtyTo As String
    Public RecAmntsYTDAdvance As String
    'New fields
    Public TaxMonth As String
    Public RecAmntsYTDSSPRecovered As String
    Public RecAmntsYTDSMPRecovered As String
    Public RecAmntsYTDOSPPRecovered As String
    Public RecAmntsYTDSAPRecovered As String
    Public RecAmntsYTDASPPRecovered As String
    Public RecAmntsYTDSPBPRecovered As String
    Public RecAmntsYTDSNCPRecovered As String
    Public RecAmntsYTDNICCompensationOnSMP As String
    Public RecAmntsYTDNICCompensationOnOSPP As String
    Public RecAmntsYTDNICCompensationOnSAP As String
    Public RecAmntsYTDNICCompensationOnASPP As String
    Public RecAmntsYTDNICCompensationOnSPBP As String
    Public RecAmntsYTDNICCompensationOnSNCP As String
    Public RecAmntsYTDCISDeductionsSuffered As String
    Public RecAmntsYTDNICsHoliday As String
    Public BSocRef As String

    Public EmpAllInd As String
    ''' <summary>
    ''' Header details of the last generated document; GenerateXML2013 resizes each to one element
    ''' at index 0, and SubmitXML passes them to the submitter.
    ''' </summary>
    Public GenIRMark() As String
    Public GenClass() As String
    Public GenMinDt() As String
    Public GenMaxDt() As String
    Public GenOffRef() As String
    Public GenOffNo() As String
    Public Stats() As VELROLIXSubmitter.SubmitterStats

    ''' <summary>
    ''' Tax-year end used to choose the namespace, optional elements, generator and stylesheet;
    ''' SetRTY takes its year as a separate argument, so the two are set independently. For example,
    ''' 2021 enables the de minimis and SPBP fields and, like any year from 2018, runs
    ''' GenerateDoc2017.
    ''' </summary>
    Public UseTaxYearEnd As Integer

    Public AccHolder As String
    Public AccNo As String
    Public SortCode As String
    Public ALLevyDueYTD As String
    Public ALAnnualAllce As String
    Public ALTaxMonth As String

    ''' <summary>
    ''' Creates the EPS object, fills it through GenBody2013, then saves it under a name obtained
    ''' from the NextFileName delegate. The returned string is EPSD.XML read before saving.
    ''' ProcessFile2013 later loads EPSFolder &amp; FN, so it relies on FN holding the saved file's
    ''' name after this call.
    ''' </summary>
    Private Function GenerateXML2013(ByRef prID As Integer, Optional ByRef FN As String = "") As String

        Dim EPSD As New HmrcRtiXml.EmployerPaymentSummary
        EPSD.Init()
        GenBody2013(EPSD, prID)

        Dim XML As String
        XML = EPSD.XML
        Dim EPSFileno As Integer
        EPSD.Save(NextFileName.Invoke("EPS", EPSD.PayRollName, FN))

        'Record file info
        EPSFileno = 0
        ReDim Preserve GenClass(EPSFileno)
        GenClass(EPSFileno) = EPSD.GenClass
        ReDim Preserve GenIRMark(EPSFileno)
        GenIRMark(EPSFileno) = EPSD.GenIRMArk
        ReDim Preserve GenMinDt(EPSFileno)
        GenMinDt(EPSFileno) = EPSD.GenMinDate
        ReDim Preserve GenMaxDt(EPSFileno)
        GenMaxDt(EPSFileno) = EPSD.GenMaxDate
        ReDim Preserve GenOffNo(EPSFileno)
        GenOffNo(EPSFileno) = EPSD.GenHMRCOffNo
        ReDim Preserve GenOffRef(EPSFileno)
        GenOffRef(EPSFileno) = EPSD.GenHMRCOffRef

        ReDim Preserve Stats(EPSFileno)
        ' Stats pairs this document's office reference and office number for the submitter.
        Stats(EPSFileno) = New VELROLIXSubmitter.SubmitterStats(EPSD.GenHMRCOffRef, EPSD.GenHMRCOffNo)

        EPSD = Nothing

        Return XML
    End Function
    ''' <summary>
    ''' Copies payroll identity from LoadPRData, product and server settings from Properties, and
    ''' the caller's public fields into the EPS object, then runs the generator that matches
    ''' UseTaxYearEnd. Fields outside a year's range are left unset on obj.
    ''' </summary>
    Private Sub GenBody2013(ByRef obj As HmrcRtiXml.EmployerPaymentSummary, ByRef prID As Integer)
        Dim PayRollName As String = ""
        Dim SenderOfficeRef As String = ""
        Dim SenderName As String = ""
        Dim SenderPassword As String = ""
        Dim HMRCPayOffice As String = ""
        Dim PayReference As String = ""
        Dim PayAccOfficeRef As String = ""
        Dim SndrTelNo As String = ""
        Dim SndrEMail As String = ""
        Dim ContFore As String = ""
        Dim SndrSur As String = ""
        Dim ContSur As String = ""
        Dim SndrTtl As String = ""
        Dim SenderTTL As String = ""
        Dim ContFore1 As String = ""
        Dim ContFore2 As String = ""
        Dim SenderType As String = ""
        Dim ContTelNo As String = ""
        Dim Reserved1 As String = ""
        Dim Reserved2 As String = ""
        ' The locals are passed in for LoadPRData to fill from payroll record prID; wherever the
        ' delegate does not write one, obj receives its empty-string start value.
        LoadPRData.Invoke(prID, SenderName, SenderPassword, SenderOfficeRef, HMRCPayOffice, PayRollName, PayReference, SndrEMail, SndrTelNo, ContFore, SndrSur, SndrTtl, SenderTTL, ContFore1, ContFore2, ContSur, ContTelNo, SenderType, Reserved1, Reserved2, PayAccOfficeRef)

        obj.SenderType = SenderType
        obj.SndrName = SenderName
        obj.SndrPassword = SenderPassword
        obj.HMRCOfficeRef = SenderOfficeRef
        obj.HMRCOfficeNo = HMRCPayOffice
        obj.PayRollName = PayRollName
        obj.TaxRef = PayReference
        obj.COTaxRef = PayAccOfficeRef

        obj.URI = Properties.VENDORID
        obj.PROD = PRODNM
        obj.VER = PRODVER
        obj.TS = Properties.SERVSTAT
        obj.TESTINLIVE = Properties.TESTINLIVE
        obj.TIMESTAMP = Properties.TIMESTAMP
        ' PerEnd and RTY (below) come from SetRTY, so it must run before generation or both are
        ' Nothing.
        obj.PeriodEnd = PerEnd

        ' The document namespace is looked up by tax-year end, so each year can carry its own
        ' schema namespace.
        obj.DocumentNS = Properties.EPSNS(UseTaxYearEnd)

        obj.ContTtl = SenderTTL
        obj.ContFore1 = ContFore1
        obj.ContFore2 = ContFore2
        obj.ContSur = ContSur
        obj.ContTelNo = ContTelNo
        obj.RelatedTaxYear = RTY

        obj.NoPaymentForPeriod = NoPaymentForPeriod
        obj.NoPaymentDatesFrom = NoPaymentDatesFrom
        obj.NoPaymentDatesTo = NoPaymentDatesTo
        obj.PeriodOfInActivtyFrom = PeriodOfInActivtyFrom
        obj.PeriodOfInActivtyTo = PeriodOfInActivtyTo
        obj.EmpAllInd = EmpAllInd

        ' Worked case: 2021 sets all five de minimis categories plus the aid amount; 2022 onward
        ' sets the categories only; 2020 and earlier set none.
        If UseTaxYearEnd >= 2021 Then

            obj.DeMinimisStateAid_Agri = DMSAAgri
            obj.DeMinimisStateAid_FisheriesAqua = DMSAFish
            obj.DeMinimisStateAid_RoadTrans = DMSARoadT
            obj.DeMinimisStateAid_Indust = DMSAInd
            obj.DeMinimisStateAid_NA = DMSANonApp

            If UseTaxYearEnd = 2021 Then
                obj.DeMinimisStateAid_Aid = DMSAAmt
            End If
        End If
        obj.TaxMonth = TaxMonth
        obj.RecAmntsYTDSMPRecovered = RecAmntsYTDSMPRecovered
        obj.RecAmntsYTDOSPPRecovered = RecAmntsYTDOSPPRecovered
        obj.RecAmntsYTDSAPRecovered = RecAmntsYTDSAPRecovered
        obj.RecAmntsYTDASPPRecovered = RecAmntsYTDASPPRecovered
        obj.RecAmntsYTDNICCompensationOnSNCP = RecAmntsYTDNICCompensationOnSNCP
        obj.RecAmntsYTDNICCompensationOnSMP = RecAmntsYTDNICCompensationOnSMP
        obj.RecAmntsYTDNICCompensationOnOSPP = RecAmntsYTDNICCompensationOnOSPP
        obj.RecAmntsYTDNICCompensationOnSAP = RecAmntsYTDNICCompensationOnSAP
        obj.RecAmntsYTDNICCompensationOnASPP = RecAmntsYTDNICCompensationOnASPP
        obj.RecAmntsYTDCISDeductionsSuffered = RecAmntsYTDCISDeductionsSuffered

        ' SPBP amounts start at 2021 and SNCP recovered at 2026; for 2025, SNCP recovered stays
        ' unset.
        If UseTaxYearEnd >= 2021 Then
            obj.RecAmntsYTDSPBPRecovered = RecAmntsYTDSPBPRecovered
            obj.RecAmntsYTDNICCompensationOnSPBP = RecAmntsYTDNICCompensationOnSPBP
        End If
        If UseTaxYearEnd >= 2026 Then
            obj.RecAmntsYTDSNCPRecovered = RecAmntsYTDSNCPRecovered
            obj.RecAmntsYTDNICCompensationOnSNCP = RecAmntsYTDNICCompensationOnSNCP
        End If

        obj.AccHolder = AccHolder
        obj.AccNo = AccNo
        obj.SortCode = SortCode
        obj.BSocRef = BSocRef

        obj.BecauseSchemeCeased = BecauseSchemeCeased
        obj.ForYear = ForYear
        obj.DateSchemeCeased = DateSchemeCeased

        ' 2018 or later adds the apprenticeship levy fields and runs GenerateDoc2017; 2016 and
        ' 2017 run GenerateDoc2015; 2015 runs GenerateDoc2014; anything earlier runs
        ' GenerateDoc2013, the only generator called without MaxFileSize. For example, 2017 runs
        ' GenerateDoc2015 and leaves the levy fields unset.
        If UseTaxYearEnd >= 2018 Then
            obj.ALAnnAllowance = ALAnnualAllce
            obj.ALLevyDueYTD = ALLevyDueYTD
            obj.ALTaxMonth = ALTaxMonth
            obj.GenerateDoc2017(Properties.MaxFileSize)
        ElseIf UseTaxYearEnd >= 2016 Then
            obj.GenerateDoc2015(Properties.MaxFileSize)
        ElseIf UseTaxYearEnd = 2015 Then
            obj.GenerateDoc2014(Properties.MaxFileSize)
        Else
            '2013-14
            obj.GenerateDoc2013()

        End If

    End Sub

    ''' <summary>
    ''' Maps a tax-year end to the period end date and short year label that GenBody2013 writes.
    ''' Years from 2017 up use &gt;= tests, so 2030 falls into the 2026 branch ("2026-04-05",
    ''' "25-26"). 2016 and 2015 match exactly, and any smaller value, zero included, gives
    ''' "2014-04-05" and "13-14". Example: 2023 yields "2023-04-05" and "22-23". mretDate records
    ''' today's date as yyyy-MM-dd.
    ''' </summary>
    Public Sub SetRTY(ByVal UseTaxYearEndDate As Integer)
        mretDate = Format(Now, "yyyy-MM-dd")
        If UseTaxYearEndDate >= 2026 Then
            relatedTaxYear = "2026-04-05"
            RTY = "25-26"
        ElseIf UseTaxYearEndDate >= 2025 Then
            relatedTaxYear = "2025-04-05"
            RTY = "24-25"
        ElseIf UseTaxYearEndDate >= 2024 Then
            relatedTaxYear = "2024-04-05"
            RTY = "23-24"
        ElseIf UseTaxYearEndDate >= 2023 Then
            relatedTaxYear = "2023-04-05"
            RTY = "22-23"
        ElseIf UseTaxYearEndDate >= 2022 Then
            relatedTaxYear = "2022-04-05"
            RTY = "21-22"
        ElseIf UseTaxYearEndDate >= 2021 Then
            relatedTaxYear = "2021-04-05"
            RTY = "20-21"
        ElseIf UseTaxYearEndDate >= 2020 Then
            relatedTaxYear = "2020-04-05"
            RTY = "19-20"
        ElseIf UseTaxYearEndDate >= 2019 Then
            relatedTaxYear = "2019-04-05"
            RTY = "18-19"
        ElseIf UseTaxYearEndDate >= 2018 Then
            relatedTaxYear = "2018-04-05"
            RTY = "17-18"
        ElseIf UseTaxYearEndDate >= 2017 Then
            relatedTaxYear = "2017-04-05"
            RTY = "16-17"
        ElseIf UseTaxYearEndDate = 2016 Then
            relatedTaxYear = "2016-04-05"
            RTY = "15-16"
        ElseIf UseTaxYearEndDate = 2015 Then
            relatedTaxYear = "2015-04-05"
            RTY = "14-15"
        Else
            relatedTaxYear = "2014-04-05"
            RTY = "13-14"
        End If
        ' PerEnd always mirrors relatedTaxYear, so the period end equals the chosen year's 5 April
        ' date.
        PerEnd = relatedTaxYear
    End Sub

    ''' <summary>
    ''' The range 0 to 3 matches the three IncPB calls in ProcessFile2013; PB must be assigned first
    ''' or this throws NullReferenceException.
    ''' </summary>
    Private Sub InitPB()
        PB.Minimum = 0
        PB.Maximum = 3
        PB.Value = 0

    End Sub

    ''' <summary>
    ''' Advances by one but never past Maximum, so extra calls leave the bar full; at each positive
    ''' multiple of 200 it also lets Windows process pending messages.
    ''' </summary>
    Private Sub IncPB()
        If PB.Value > 0 AndAlso PB.Value Mod 200 = 0 Then
            Application.DoEvents()
        End If

        If PB.Value < PB.Maximum Then
            PB.Value = PB.Value + 1
        End If
    End Sub

    ''' <summary>
    ''' Delegates the caller must assign: MoveEPS runs before generation and before the stylesheet
    ''' step, NextFileName names the saved file, LoadPRData supplies payroll details, and
    ''' SubmitStatistics and MoveReceipt go to the submitter.
    ''' </summary>
    Public MoveEPS As MoveEPS

    Public SubmitStatistics As VELROLIXSubmitter.Misc.SubmitStatistics
    Public MoveReceipt As VELROLIXSubmitter.Misc.MoveReceipt
    Public NextFileName As NextFileName
    Public LoadPRData As LoadPRData

    ''' <summary>
    ''' Clears fXML and FN, generates and saves the document, and when AddPI is set adds an
    ''' xml-stylesheet instruction to the saved file. fXML receives the XML string read before that
    ''' instruction is added, so it never contains it. PI is the payroll ID passed to LoadPRData and
    ''' stored in senderID.
    ''' </summary>
    Public Sub ProcessFile2013(ByRef PI As Integer, ByRef fXML As String, ByRef FN As String, ByVal AddPI As Boolean)
        InitPB()
        fXML = ""
        FN = ""
        IncPB()
        MoveEPS.Invoke()
        fXML = GenerateXML2013(PI, FN)


        If AddPI Then
            MoveEPS.Invoke()
            Dim xmlDoc As XmlDocument
            Dim newPI As XmlProcessingInstruction
            Dim stylesheet As String
            xmlDoc = New XmlDocument()
            'Make it compatible with IE
            If UseTaxYearEnd < 2026 Then
                stylesheet = "EPS 24-25.xsl"
            Else
                stylesheet = "EPS 25-26.xsl"
            End If
            xmlDoc.Load(EPSFolder & FN)
            newPI = xmlDoc.CreateProcessingInstruction("xml-stylesheet", "type=""text/xsl"" href=""" & stylesheet & """")


            'add the processing instruction to the document
            If xmlDoc.FirstChild.NodeType <> XmlNodeType.XmlDeclaration Then
                xmlDoc.InsertBefore(newPI, xmlDoc.FirstChild)
            Else
                xmlDoc.InsertAfter(newPI, xmlDoc.FirstChild)
            End If
            ' Saving overwrites the file that GenerateXML2013 wrote at the same EPSFolder & FN
            ' path.
            xmlDoc.Save(EPSFolder & FN)
            newPI = Nothing
            xmlDoc = Nothing

        End If
        IncPB()
        ' Implicit Integer to String conversion; SubmitXML reads this value as the sender.
        senderID = PI


        ' The third increment brings the bar to its maximum of 3.
        IncPB()


    End Sub

    ''' <summary>
    ''' Receipt file path reported by the submitter; it is set only after a successful SubmitXML and
    ''' stays empty otherwise.
    ''' </summary>
    Public RecFile As String = ""


End Class
