Imports Microsoft.VisualBasic.Compatibility.VB6

Partial Public Class EPS
    Inherits System.Windows.Forms.Form

#Region "Variables that are local classes of the form"
    ''' <summary>
    ''' Like most pass-through properties here, nothing is stored on the form: reads and writes go
    ''' to Properties, and SubmitXML and SubFileBtn_Click read AppDataPath back from there.
    ''' </summary>
    Public Property AppDataPath() As String
        Get
            AppDataPath = Properties.AppDataPath
        End Get
        Set(ByVal Value As String)
            Properties.AppDataPath = Value
        End Set
    End Property

    ''' <summary>
    ''' SubmitXML sends this value to the submitter as its RegPath.
    ''' </summary>
    Public Property APP_REF() As String
        Get
            APP_REF = Properties.APP_REF
        End Get
        Set(ByVal Value As String)
            Properties.APP_REF = Value
        End Set
    End Property

    ''' <summary>
    ''' AppRef is the only property in this region kept on the form itself, in mAppRef.
    ''' </summary>
    Public Property AppRef() As String
        Get
            AppRef = mAppRef
        End Get
        Set(ByVal Value As String)
            mAppRef = Value
            ' The XML import button shows only when the value is exactly "RTIPRO1"; any other
            ' value, Nothing included, hides it.
            Button1.Visible = Value = "RTIPRO1"
        End Set
    End Property

    ''' <summary>
    ''' Only read back by SubmitXML, which hands it to the submitter.
    ''' </summary>
    Public Property IsVista() As Boolean
        Get
            IsVista = Properties.IsVista
        End Get
        Set(ByVal Value As Boolean)
            Properties.IsVista = Value
        End Set
    End Property

    Public Property SubTyp() As String
        Get
            SubTyp = Properties.SubTyp
        End Get
        Set(ByVal Value As String)
            Properties.SubTyp = Value
        End Set
    End Property

    ''' <summary>
    ''' Generated files are written and deleted in this folder. ViewFileBtn_Click joins it to
    ''' XMLFile with no separator, while DeleteSubmissions.DeleteFile adds a trailing backslash
    ''' itself.
    ''' </summary>
    Public Property EPSFolder() As String
        Get
            EPSFolder = Properties.EPSFolder
        End Get
        Set(ByVal Value As String)
            Properties.EPSFolder = Value
        End Set
    End Property

    Public Property PRODNM() As String
        Get
            PRODNM = Properties.PRODNM
        End Get
        Set(ByVal Value As String)
            Properties.PRODNM = Value
        End Set
    End Property

    Public Property PRODVER() As String
        Get
            PRODVER = Properties.PRODVER
        End Get
        Set(ByVal Value As String)
            Properties.PRODVER = Value
        End Set
    End Property

    Public Property SetYearFlag() As Boolean
        Get
            SetYearFlag = Properties.SetYearFlag
        End Get
        Set(ByVal Value As Boolean)
            Properties.SetYearFlag = Value
        End Set
    End Property

    Public Property CurrentTaxYearStartDate() As Date
        Get
            CurrentTaxYearStartDate = Properties.CurrentTaxYearStartDate
        End Get
        Set(ByVal Value As Date)
            Properties.CurrentTaxYearStartDate = Value
        End Set
    End Property

    ''' <summary>
    ''' The Tax Month End Date the form opens on when ORTaxMonth is set.
    ''' </summary>
    Public Property UseTaxMonth() As Date
        Get
            ' EPS_Load uses this date only when ORTaxMonth is True; otherwise PrevTaxMonthEndDate
            ' is used and this value is ignored.
            UseTaxMonth = m_UseTaxMonth
        End Get
        Set(ByVal Value As Date)
            m_UseTaxMonth = Value
        End Set
    End Property

    ''' <summary>
    ''' Must be set before the form loads, because EPS_Load reads it only once.
    ''' </summary>
    Public Property ORTaxMonth() As Boolean
        Get
            ORTaxMonth = m_ORTaxMonth
        End Get
        Set(ByVal Value As Boolean)
            m_ORTaxMonth = Value
        End Set
    End Property
#End Region

#Region "Dates"
    ''' <summary>
    ''' Builds yyyy-MM-dd from the three boxes as typed. If any box is blank the result is "", which
    ''' the validators read as "no date given".
    ''' </summary>
    Private Property PIATDISO() As String
        Get
            Dim RV As String = ""
            If PIATDDay.Text <> "" And PIATDMonth.Text <> "" And PIATDYear.Text <> "" Then
                RV = PIATDYear.Text & "-" & PIATDMonth.Text & "-" & PIATDDay.Text
            End If
            PIATDISO = RV
        End Get
        Set(ByVal Value As String)
            ' Like needs at least two hyphens. The year comes from the first part, the month from
            ' the second and the day from the third; any parts after the third are ignored.
            If Value Like "*-*-*" Then
                Dim DS() As String = Value.Split(CChar("-"))
                PIATDDay.Text = DS(2)
                PIATDMonth.Text = DS(1)
                PIATDYear.Text = DS(0)
            Else
                ' The day is reset to "05", not cleared, because inactivity periods end on the
                ' 5th. The getter still returns "" because the month and year boxes are blank.
                PIATDDay.Text = "05"
                PIATDMonth.Text = ""
                PIATDYear.Text = ""
            End If
        End Set
    End Property

    ''' <summary>
    ''' Val of a blank box is 0, and New Date throws on a 0 month or day. Callers therefore read
    ''' this only after IsDate has passed on PIATDISO, as ValidPOIA does.
    ''' </summary>
    Private ReadOnly Property PIATDDate() As Date
        Get
            Return New Date(CInt(Val(PIATDYear.Text)), CInt(Val(PIATDMonth.Text)), CInt(Val(PIATDDay.Text)))
        End Get
    End Property

    Private Property PIAFDISO() As String
        Get
            Dim RV As String = ""
            If PIAFDDay.Text <> "" And PIAFDMonth.Text <> "" And PIAFDYear.Text <> "" Then
                RV = PIAFDYear.Text & "-" & PIAFDMonth.Text & "-" & PIAFDDay.Text
            End If
            PIAFDISO = RV
        End Get
        Set(ByVal Value As String)
            If Value Like "*-*-*" Then
                Dim DS() As String = Value.Split(CChar("-"))
                PIAFDDay.Text = DS(2)
                PIAFDMonth.Text = DS(1)
                PIAFDYear.Text = DS(0)
            Else
                ' From dates start on the 6th, the day after a tax month ends, so this box keeps
                ' "06" when the date is cleared.
                PIAFDDay.Text = "06"
                PIAFDMonth.Text = ""
                PIAFDYear.Text = ""
            End If
        End Set
    End Property

    Private Property PIAFDDate() As Date
        Get
            Return New Date(CInt(Val(PIAFDYear.Text)), CInt(Val(PIAFDMonth.Text)), CInt(Val(PIAFDDay.Text)))
        End Get
        Set(ByVal Value As Date)
            ' Zero padding keeps the parts the same width as MonthTB_Validated produces, so a day
            ' of 6 becomes "06" and the ISO string stays yyyy-MM-dd.
            PIAFDDay.Text = Format(Value.Day, "00")
            PIAFDMonth.Text = Format(Value.Month, "00")
            PIAFDYear.Text = Format(Value.Year, "0000")
        End Set
    End Property

    ''' <summary>
    ''' Same rules as PIATDISO. chkNPFP_CheckStateChanged assigns "" here when the box is unticked,
    ''' which keeps the day "05" and blanks the month and year.
    ''' </summary>
    Private Property NPFPTDISO() As String
        Get
            Dim RV As String = ""
            If NPFPTDDay.Text <> "" And NPFPTDMonth.Text <> "" And NPFPTDYear.Text <> "" Then
                RV = NPFPTDYear.Text & "-" & NPFPTDMonth.Text & "-" & NPFPTDDay.Text
            End If
            NPFPTDISO = RV
        End Get
        Set(ByVal Value As String)
            If Value Like "*-*-*" Then
                Dim DS() As String = Value.Split(CChar("-"))
                NPFPTDDay.Text = DS(2)
                NPFPTDMonth.Text = DS(1)
                NPFPTDYear.Text = DS(0)
            Else
                NPFPTDDay.Text = "05"
                NPFPTDMonth.Text = ""
                NPFPTDYear.Text = ""
            End If
        End Set
    End Property

    ''' <summary>
    ''' Throws on blank boxes, so ValidNPD reads it only after IsDate has passed on NPFPTDISO.
    ''' </summary>
    Private ReadOnly Property NPFPTDDate() As Date
        Get
            Return New Date(CInt(Val(NPFPTDYear.Text)), CInt(Val(NPFPTDMonth.Text)), CInt(Val(NPFPTDDay.Text)))
        End Get
    End Property

    Private Property NPFPFDISO() As String
        Get
            Dim RV As String = ""
            If NPFPFDDay.Text <> "" And NPFPFDMonth.Text <> "" And NPFPFDYear.Text <> "" Then
                RV = NPFPFDYear.Text & "-" & NPFPFDMonth.Text & "-" & NPFPFDDay.Text
            End If
            NPFPFDISO = RV
        End Get
        Set(ByVal Value As String)
            If Value Like "*-*-*" Then
                Dim DS() As String = Value.Split(CChar("-"))
                NPFPFDDay.Text = DS(2)
                NPFPFDMonth.Text = DS(1)
                NPFPFDYear.Text = DS(0)
            Else
                NPFPFDDay.Text = "06"
                NPFPFDMonth.Text = ""
                NPFPFDYear.Text = ""
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same precondition: ValidNPD reads it only after IsDate(NPFPFDISO) has passed.
    ''' </summary>
    Private ReadOnly Property NPFPFDDate() As Date
        Get
            Return New Date(CInt(Val(NPFPFDYear.Text)), CInt(Val(NPFPFDMonth.Text)), CInt(Val(NPFPFDDay.Text)))
        End Get
    End Property

    ''' <summary>
    ''' RetDateTB_TextChanged tests this string with IsDate before it reads RetDateDate.
    ''' </summary>
    Private ReadOnly Property RetDate() As String
        Get
            Dim RV As String = ""
            If rdDay.Text <> "" And rdMonth.Text <> "" And rdYear.Text <> "" Then
                RV = rdYear.Text & "-" & rdMonth.Text & "-" & rdDay.Text
            End If
            RetDate = RV
        End Get
    End Property

    ''' <summary>
    ''' Each set writes the day, then the month, then the year. Each write raises
    ''' RetDateTB_TextChanged, so that handler briefly sees a new day with the old month and year.
    ''' </summary>
    Private Property RetDateDate() As Date
        Get
            Return New Date(CInt(Val(rdYear.Text)), CInt(Val(rdMonth.Text)), CInt(Val(rdDay.Text)))
        End Get
        Set(ByVal Value As Date)
            rdDay.Text = Format(Value.Day, "00")
            rdMonth.Text = Format(Value.Month, "00")
            rdYear.Text = Format(Value.Year, "0000")
        End Set
    End Property

    ''' <summary>
    ''' End of a tax month (the 5th) picked from today: up to the 19th this month's 5th, from the
    ''' 20th next month's.
    ''' </summary>
    Private ReadOnly Property PrevTaxMonthEndDate() As Date
        Get
            ' For example, the 10th gives the 5th of the same month and the 25th gives the 5th of
            ' the next month. On a December date past the 19th, AddMonths rolls over into January
            ' of the next year.
            Dim CD As Date = Today
            Dim TMD As Date = New Date(Year(CD), Month(CD), 5)
            If CD.Day > 19 Then
                TMD = TMD.AddMonths(1)
            End If
            Return TMD
        End Get
    End Property

    ''' <summary>
    ''' End (5th) of the tax month containing today.
    ''' </summary>
    Private ReadOnly Property CurrentTaxMonthEnd() As Date
        Get
            ' This uses a different cutoff from PrevTaxMonthEndDate: the 5th itself counts as the
            ' end of its own tax month, and from the 6th on the result is the next month's 5th.
            Dim RSD As Date = Now.Date
            Dim D As New Date(RSD.Year, RSD.Month, 5)
            If D < RSD Then
                D = D.AddMonths(1)
            End If
            CurrentTaxMonthEnd = D
        End Get
    End Property

    ''' <summary>
    ''' First and last day of the tax year picked with opt2425 / opt2526.
    ''' </summary>
    Private ReadOnly Property TaxYearFrom() As Date
        Get
            ' Only two tax years can be chosen. Whenever opt2425 is not checked, the later start
            ' applies.
            Return If(opt2425.Checked, #4/6/2024#, #4/6/2025#)
        End Get
    End Property

    Private ReadOnly Property TaxYearTo() As Date
        Get
            ' One year after the start, less a day, so the range ends on the 5th of April of the
            ' following year and includes both ends.
            Return TaxYearFrom.AddYears(1).AddDays(-1)
        End Get
    End Property
#End Region

#Region "Form Actions"
    ''' <summary>
    ''' Removes the last generated file, including after a successful submission, because
    ''' SubFileBtn_Click then closes the form. A blank or Nothing name is skipped, since VB compares
    ''' Nothing equal to "".
    ''' </summary>
    Private Sub EPS_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        DeleteSubmissions.DeleteFile(EPSFolder, New String() {XMLFile})
    End Sub

    ''' <summary>
    ''' Opens on the month 017 hands over (ORTaxMonth) or on the last tax month end, with the tax
    ''' year that month falls in.
    ''' </summary>
    Private Sub EPS_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' Picks the month end the form opens on, then checks the tax year it falls in.
        Dim TMED As Date = If(ORTaxMonth, UseTaxMonth, PrevTaxMonthEndDate)
        ' A month end on the 5th of April is still before the later year's start on the 6th, so it
        ' selects opt2425.
        If TMED < #4/6/2025# Then
            opt2425.Checked = True
        Else
            opt2526.Checked = True
        End If
        ' Setting this date raises RetDateTB_TextChanged, which works out MonthNo before the
        ' payroll list is filled.
        RetDateDate = TMED
        ' Import from CSV is offered only when the caller has supplied the ShowEPS delegate.
        ImpExcCSVBtn.Visible = Not (ShowEPS Is Nothing)
        PopLV()
        ' With AutosetPR the payroll is fixed: the list, the ceased filter and Find are disabled,
        ' and the payroll's levy details are loaded at once.
        If AutosetPR > -1 Then
            SetLstOnID(lstPayroll, AutosetPR)
            lstPayroll.Enabled = False
            chkIncCeased.Enabled = False
            FindBtn.Enabled = False
            LoadEPS(AutosetPR)
        End If
        SetFieldOnTaxYear()
        ' Applies the starting checkbox states to the date boxes, which are not set from the
        ' designer.
        EnabOpts()
    End Sub

    ''' <summary>
    ''' PopulatePRLst fills lstPayroll. GFileBtn_Click and RetDateTB_TextChanged read the payroll id
    ''' back with GetItemData.
    ''' </summary>
    Private Sub PopLV()
        ' Checked means ceased schemes are listed as well as live ones.
        DataCon.PopulatePRLst(lstPayroll, "", "", Not chkIncCeased.Checked)
    End Sub

    ''' <summary>
    ''' Levy details the program keeps for the payroll, when it hands a way to read them.
    ''' </summary>
    Private Sub LoadEPS(ByVal pr As Integer)
        ' Without GetALDetails the levy boxes keep whatever they already hold.
        If Not (GetALDetails Is Nothing) Then
            GetALDetails.Invoke(pr, ApprLevy.Text, AnnALAmt.Text)
        End If
        ShowHideAL(False, True)
    End Sub

    ''' <summary>
    ''' Both option buttons share this handler. Switching years raises it twice, once for the button
    ''' that clears and once for the button that sets.
    ''' </summary>
    Private Sub opt2425_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles opt2425.CheckedChanged, opt2526.CheckedChanged
        SetFieldOnTaxYear()
        DisableBtn()
    End Sub
#End Region

#Region "Commands on Form"
    ''' <summary>
    ''' The three buttons are disabled while the checks run, so a second click cannot start a second
    ''' run. Their old states are restored at the end, unless generation succeeds.
    ''' </summary>
    Private Sub GFileBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles GFileBtn.Click
        Dim Oldsfb As Boolean = SubFileBtn.Enabled
        Dim Oldvfb As Boolean = ViewFileBtn.Enabled
        GFileBtn.Enabled = False
        SubFileBtn.Enabled = False
        ViewFileBtn.Enabled = False

        Dim EPSimp As cEPSImport
        Try
            ' Each check shows its own message, and only the first failure is reported. Later
            ' checks run only once the earlier ones have passed.
            If ValidateFolder.Invoke("EPS", Me.Text) Then
                If Not System.Text.RegularExpressions.Regex.IsMatch(rdMonth.Text, "^[1-9]|0[1-9]|1[0-2]$") Then
                    MsgBox("Please enter a [Tax Month End Date].", MsgBoxStyle.Exclamation, "   Invalid Value")
                    rdMonth.Focus()
                ElseIf Not System.Text.RegularExpressions.Regex.IsMatch(rdYear.Text, "^2[0-9]{3}|[0-9]{1,2}$") Then
                    MsgBox("Please enter a [Tax Month End Date].", MsgBoxStyle.Exclamation, "   Invalid Value")
                    rdYear.Focus()
                ElseIf (RetDateDate < TaxYearFrom) OrElse (RetDateDate > TaxYearTo) Then
                    MsgBox("Please enter a [Tax Month End Date] that is within the selected tax year.", MsgBoxStyle.Exclamation, "   Invalid Value")
                ElseIf lstPayroll.SelectedIndex < 0 Then
                    MsgBox("Please select a [Payroll].", MsgBoxStyle.Exclamation, "   Missing Value")
                    lstPayroll.Focus()
                ElseIf validTaxMonth() AndAlso ValidNPD() AndAlso ValidPOIA() Then
                    ' Runs only after the date checks, so the user sees any date error before the
                    ' "nothing to send" message.
                    If Not ValidPFP() Then
                        MsgBox("On an EPS, at least one of [No Payment For Period], [Period Of Inactivity], [Account Information], [Recoverable Amounts Year to Date], [Questions and Declarations for Final Submissions] or [Employment Allowance Indicator] must be submitted.", MsgBoxStyle.Exclamation, "   Invalid Value")
                    ElseIf ValidDateSC() AndAlso
                           ValidBankAccDets() AndAlso
                           ValidSenderDetails(GetItemData(lstPayroll, lstPayroll.SelectedIndex)) AndAlso
                           PayrollValidation.ValidatePayroll(DataCon, GetItemData(lstPayroll, lstPayroll.SelectedIndex), ReqSndrID, ReqPwd, "") Then
                        ' A new importer is made for each generation, and any earlier file is
                        ' removed before it writes a new one.
                        EPSimp = New cEPSImport
                        ' One generated file is kept per form; FormClosing removes the last one.
                        DeleteSubmissions.DeleteFile(EPSFolder, New String() {XMLFile})
                        ' The callbacks come from whoever opened the form and are passed on
                        ' unchanged, so the importer calls back into that program rather than into
                        ' this form.
                        EPSimp.MoveEPS = MoveEPS
                        EPSimp.SubmitStatistics = SubmitStatistics
                        EPSimp.MoveReceipt = MoveReceipt
                        EPSimp.NextFileName = NextFileName
                        EPSimp.LoadPRData = LoadPRData
                        ' The year TaxYearTo falls in, which is the year the selected tax year
                        ' ends.
                        EPSimp.UseTaxYearEnd = TaxYearTo.Year
                        EPSimp.PB = Prog
                        EPSimp.SetRTY(TaxYearTo.Year)
                        ' CheckState above 0 counts Indeterminate as well as Checked as set.
                        EPSimp.BecauseSchemeCeased = chkSC.CheckState > 0
                        EPSimp.ForYear = chkFFY.CheckState > 0
                        EPSimp.DateSchemeCeased = ceasedDate.Text
                        ' These six flags are set to True on every generation, whatever the form
                        ' shows.
                        EPSimp.NotSetFreeOfTaxPaymentsMadeToEmployee = True
                        EPSimp.NotSetExpensesVouchersOrBenefitsFromOthers = True
                        EPSimp.NotSetPersonEmployeedOutsideUKWorkedFor30DaysOrMore = True
                        EPSimp.NotSetPayToSomeoneElse = True
                        EPSimp.NotSetP11DFormsDue = True
                        EPSimp.NotSetServiceCompany = True

                        ' CStr of a Boolean gives "True" or "False". The NPFP dates are always
                        ' sent, and they are "" when chkNPFP is unticked because its handler
                        ' clears them.
                        EPSimp.NoPaymentForPeriod = CStr(chkNPFP.CheckState > 0)
                        EPSimp.NoPaymentDatesFrom = NPFPFDISO
                        EPSimp.NoPaymentDatesTo = NPFPTDISO
                        ' Inactivity dates are sent only with chkPIA ticked. ValidPOIA checks any
                        ' dates present either way.
                        If chkPIA.Checked Then
                            EPSimp.PeriodOfInActivtyFrom = PIAFDISO
                            EPSimp.PeriodOfInActivtyTo = PIATDISO
                        End If
                        EPSimp.AccHolder = AccHolder.Text
                        EPSimp.AccNo = AccNo.Text
                        EPSimp.SortCode = SortCode.Text
                        EPSimp.BSocRef = BSocRef.Text
                        ' Three results: "yes", "no", or "" when neither option is chosen.
                        EPSimp.EmpAllInd = If(optEAIY.Checked, "yes", If(optEAIN.Checked, "no", ""))
                        ' The state aid boxes show, and count, only with a Yes to the allowance.
                        If optEAIY.Checked Then
                            EPSimp.DMSAAgri = If(chkDMSAAgri.Checked, "yes", "")
                            EPSimp.DMSAFish = If(chkDMSAFish.Checked, "yes", "")
                            EPSimp.DMSARoadT = If(chkDMSARoadT.Checked, "yes", "")
                            EPSimp.DMSAInd = If(chkDMSAInd.Checked, "yes", "")
                            EPSimp.DMSANonApp = If(chkDMSANonApp.Checked, "yes", "")
                        End If
                        ' MonthNo is set by RetDateTB_TextChanged or by ImportXML and is checked
                        ' by validTaxMonth before this point.
                        EPSimp.TaxMonth = MonthNo.Text
                        EPSimp.RecAmntsYTDSMPRecovered = RecSMP.Text
                        EPSimp.RecAmntsYTDOSPPRecovered = RecOSPP.Text
                        EPSimp.RecAmntsYTDSAPRecovered = RecSAP.Text
                        EPSimp.RecAmntsYTDASPPRecovered = RecASPP.Text
                        EPSimp.RecAmntsYTDSPBPRecovered = RecSPBP.Text
                        EPSimp.RecAmntsYTDSNCPRecovered = RecSNCP.Text
                        EPSimp.RecAmntsYTDNICCompensationOnSMP = NICCompSMP.Text
                        EPSimp.RecAmntsYTDNICCompensationOnOSPP = NICCompOSPP.Text
                        EPSimp.RecAmntsYTDNICCompensationOnSAP = NICCompSAP.Text
                        EPSimp.RecAmntsYTDNICCompensationOnASPP = NICCompASPP.Text
                        EPSimp.RecAmntsYTDNICCompensationOnSPBP = NICCompSPBP.Text
                        EPSimp.RecAmntsYTDNICCompensationOnSNCP = NICCompSNCP.Text
                        EPSimp.RecAmntsYTDCISDeductionsSuffered = CISDeds.Text
                        EPSimp.ALLevyDueYTD = ApprLevy.Text
                        EPSimp.ALAnnualAllce = AnnALAmt.Text
                        EPSimp.ALTaxMonth = TaxMnthForLevy.Text
                        ' Reset before generation, so a file name or text left from an earlier run
                        ' is not kept with the new one.
                        XMLFile = ""
                        XMLConts = ""
                        EPSimp.ProcessFile2013(GetItemData(lstPayroll, lstPayroll.SelectedIndex), XMLConts, XMLFile, True)
                        ' Kept on the form for SubmitXML and SubFileBtn_Click, which send and
                        ' check them along with the document.
                        GenIRMark = EPSimp.GenIRMark
                        GenClass = EPSimp.GenClass
                        GenMinDt = EPSimp.GenMinDt
                        GenMaxDt = EPSimp.GenMaxDt
                        GenOffRef = EPSimp.GenOffRef
                        GenOffNo = EPSimp.GenOffNo
                        Stats = EPSimp.Stats

                        ' After a successful generation, View and Submit are enabled whatever
                        ' their state was before.
                        Oldsfb = True
                        Oldvfb = True
                        ' The sender is fixed to the payroll used at generation.
                        SenderID = CStr(GetItemData(lstPayroll, lstPayroll.SelectedIndex))

                        EPSimp = Nothing
                        MsgBox("The EPS file was successfully generated and is now ready to view or submit.", MsgBoxStyle.Information, "Generate File")
                    End If
                End If
            End If
        Catch ex As Exception
            ' The message comes from Errhandling.DispErr. Execution then falls through to restore
            ' the buttons.
            EPSimp = Nothing
            Errhandling.DispErr()
        End Try
        ' Generate is always re-enabled. The other two buttons return to their saved or success
        ' states.
        GFileBtn.Enabled = True
        SubFileBtn.Enabled = Oldsfb
        ViewFileBtn.Enabled = Oldvfb
    End Sub

    Private Sub ViewFileBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ViewFileBtn.Click
        ' Before any generation, and after a reset, XMLFile is "", so there is nothing to view.
        If XMLFile <> "" Then
            VELROLIXXmlViewer.HSDXMLViewer.ShowXML(EPSFolder & XMLFile, False)
        End If
    End Sub

    Private Sub SubFileBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SubFileBtn.Click
        ' Only Nothing stops here; a "" name goes on to the checks below.
        If XMLFile Is Nothing Then
            Exit Sub
        End If
        ' Uses the office number and reference taken from the generated document.
        If Not Properties.PerformTest(AppDataPath, GenOffNo, GenOffRef, Nothing) Then
            Exit Sub
        End If
        Dim IRMk As String = ""
        ' Only the first IRmark is checked, because a single document is generated.
        If Not GenIRMark Is Nothing Then
            IRMk = GenIRMark(0)
        End If
        ' The file's IRmark is checked against the generated one before anything is sent.
        If Not ValidateIRMarks1("EPS", ValidateIRMark, EPSFolder, XMLFile, IRMk) Then
            Exit Sub
        End If
        ' SubmitXML sets Submitted only when the send succeeds.
        SubmitXML(XMLConts, XMLFile)

        ' On success the form closes; otherwise the file must be generated again.
        If Submitted Then
            Me.Close()
        Else
            DisableBtn()
        End If
    End Sub

    ''' <summary>
    ''' Sends the document as generated (xml), the text its IRmark was worked out on; FN names it in
    ''' the EPS folder.
    ''' </summary>
    Private Sub SubmitXML(ByRef xml As String, ByRef FN As String)
        ' Sends one document at a time. Each value filled in by generation is copied onto the
        ' submitter.
        Dim S As New VELROLIXSubmitter.cSubmit
        Dim ReceiptFile() As String = Nothing
        S.DOCDESC = "EPS"
        S.AppPath = AppDataPath
        S.RegPath = APP_REF
        S.Sender = SenderID
        S.SubTyp = SubTyp
        S.IsVista = IsVista
        ' New String(0) {} makes a one-element array whose element is Nothing.
        S.CorrID = New String(0) {}
        S.ComsFldr = Properties.XMLComsFldr("EPS")
        S.GenClass = GenClass
        S.GenIRMark = GenIRMark
        S.GenMaxDt = GenMaxDt
        S.GenMinDt = GenMinDt
        S.GenOffNo = GenOffNo
        S.GenOffRef = GenOffRef
        S.Stats = Stats

        ' The call returns one result per document sent. With only one document, element 0 decides
        ' success, and ReceiptFile is filled by reference.
        If S.HMRCSubmitXMLString(SubmitStatistics, MoveReceipt, Properties.SubServer, New String() {xml}, EPSFolder, New String() {FN}, "Report Type: Employer Payment Summary", "EPS", ReceiptFile, False)(0) Then
            RecFile = ReceiptFile(0)
            Submitted = True
        End If
    End Sub

    ''' <summary>
    ''' Closing raises FormClosing, which deletes any generated file.
    ''' </summary>
    Private Sub CancelBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CancelBtn.Click
        Me.Close()
    End Sub
#End Region

#Region "Validate boxes as typed"
    ''' <summary>
    ''' Amount boxes take digits and one point, at most 9 whole digits and 2 decimals.
    ''' </summary>
    Private Sub Amount_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles AnnALAmt.KeyPress, ApprLevy.KeyPress, CISDeds.KeyPress, NICCompSMP.KeyPress, NICCompOSPP.KeyPress, NICCompSAP.KeyPress, NICCompASPP.KeyPress, NICCompSPBP.KeyPress, RecSMP.KeyPress, RecOSPP.KeyPress, RecSAP.KeyPress, RecASPP.KeyPress, RecSPBP.KeyPress
        ' ProcNbrSTB sets KeyAscii to 0 to reject a key. The arguments 2 and 9 set the limits of 2
        ' decimals and 9 whole digits.
        Dim KeyAscii As Short = CShort(Asc(eventArgs.KeyChar))
        ProcNbrSTB(CType(eventSender, TextBox), KeyAscii, 2, 9)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub

    Private Sub Amount_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles AnnALAmt.Validated, ApprLevy.Validated, CISDeds.Validated, NICCompSMP.Validated, NICCompOSPP.Validated, NICCompSAP.Validated, NICCompASPP.Validated, NICCompSPBP.Validated, RecSMP.Validated, RecOSPP.Validated, RecSAP.Validated, RecASPP.Validated, RecSPBP.Validated
        ' Tidies the amount to 2 decimals when the box loses focus.
        ValNbrSTB(CType(sender, TextBox), 2)
    End Sub

    Private Sub TaxMnthForLevy_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TaxMnthForLevy.Validated
        ' One or two digits from 1 to 12 are accepted. Unlike MonthTB_Validated, "7" is not padded
        ' and "07" is kept as typed.
        If Not System.Text.RegularExpressions.Regex.IsMatch(TaxMnthForLevy.Text, "^(0?[1-9]|1[0-2])$") Then
            TaxMnthForLevy.Text = ""
        End If
    End Sub

    Private Sub ceasedDate_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles ceasedDate.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        ' fNbrD returns 0 for a rejected key, which then marks the key as handled.
        KeyAscii = fNbrD(KeyAscii)
        e.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            e.Handled = True
        End If
    End Sub

    Private Sub ceasedDate_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles ceasedDate.Validated
        If ceasedDate.Text <> "" Then
            ' IsDate and CDate follow the machine's culture, so the order of day and month as
            ' typed depends on the regional settings. The stored text is always yyyy-MM-dd.
            If IsDate(ceasedDate.Text) Then
                ceasedDate.Text = Format(CDate(ceasedDate.Text), "yyyy-MM-dd")
            Else
                ceasedDate.Text = ""
            End If
        End If
    End Sub

    Private Sub MonthTB_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles rdMonth.KeyPress, rdYear.KeyPress, NPFPFDMonth.KeyPress, NPFPFDYear.KeyPress, NPFPTDMonth.KeyPress, NPFPTDYear.KeyPress, PIAFDMonth.KeyPress, PIAFDYear.KeyPress, PIATDMonth.KeyPress, PIATDYear.KeyPress
        Dim KeyAscii As Short = CShort(Asc(eventArgs.KeyChar))
        ' The key is written back after the call, so any change ProcNbrSTB makes to the character
        ' is what the box receives.
        ProcNbrSTB(CType(eventSender, TextBox), KeyAscii)
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' A single-digit month is padded, so "4" becomes "04"; anything else not a month is cleared.
    ''' </summary>
    Private Sub MonthTB_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdMonth.Validated, NPFPFDMonth.Validated, NPFPTDMonth.Validated, PIAFDMonth.Validated, PIATDMonth.Validated
        Dim TB As TextBox = CType(sender, TextBox)
        ' For example "13" and "00" are cleared, "1" becomes "01", and "12" is left as it is.
        If System.Text.RegularExpressions.Regex.IsMatch(TB.Text, "^([1-9]|0[1-9]|1[0-2])$") Then
            If Len(TB.Text) = 1 Then
                TB.Text = "0" & TB.Text
            End If
        Else
            TB.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Short years are expanded into the 2000s: "7" becomes "2007" and "25" becomes "2025".
    ''' </summary>
    Private Sub YearTB_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdYear.Validated, NPFPFDYear.Validated, NPFPTDYear.Validated, PIAFDYear.Validated, PIATDYear.Validated
        Dim TB As TextBox = CType(sender, TextBox)
        ' A four-digit year not starting with 2 is cleared, as is any three-digit entry.
        If System.Text.RegularExpressions.Regex.IsMatch(TB.Text, "^(2[0-9]{3}|[0-9]{2}|[0-9])$") Then
            If Len(TB.Text) = 1 Then
                TB.Text = "200" & TB.Text
            End If
            If Len(TB.Text) = 2 Then
                TB.Text = "20" & TB.Text
            End If
        Else
            TB.Text = ""
        End If
    End Sub

    Private Sub BADNo_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles AccNo.KeyPress, SortCode.KeyPress
        Dim KeyAscii As Short = CShort(Asc(eventArgs.KeyChar))
        ' Sort code and account number take digits only. Their lengths are checked by
        ' ValidBankAccDets when the file is generated.
        ProcNbrSTB(CType(eventSender, TextBox), KeyAscii)
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub

    Private Sub BADStr_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles AccHolder.KeyPress, BSocRef.KeyPress
        Dim KeyAscii As Char = eventArgs.KeyChar
        ' ValStringSTB changes the character by reference, and a result of 0 rejects the key.
        ValStringSTB(KeyAscii)
        eventArgs.KeyChar = KeyAscii
        If Asc(KeyAscii) = 0 Then
            eventArgs.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Tax month number from the Tax Month End Date, counted from April as month 1 (the 5th of May
    ''' gives 1, the 5th of April 12). The recount is skipped while importing.
    ''' </summary>
    Private Sub RetDateTB_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdDay.TextChanged, rdMonth.TextChanged, rdYear.TextChanged
        ' Any edit to the Tax Month End Date reloads the selected payroll's levy details, also
        ' while importing.
        If IsDate(RetDate) And lstPayroll.SelectedIndex > -1 Then
            LoadEPS(GetItemData(lstPayroll, lstPayroll.SelectedIndex))
        End If
        If IsDate(RetDate) And Not importing Then
            Dim D As Date = RetDateDate
            Dim M As Integer = D.Month
            ' A date on or before the 5th belongs to the previous calendar month's tax month. For
            ' example, the 5th of July gives 7, then 6, then 3, and the 20th of January gives 1,
            ' then -2, then 10.
            If D.Day <= 5 Then
                M = M - 1
            End If
            ' The 1st to 5th of January steps back to December (12), which then becomes tax month
            ' 9.
            If M = 0 Then
                M = 12
            End If
            M = M - 3
            If M <= 0 Then
                M = M + 12
            End If
            MonthNo.Text = CStr(M)
        End If
    End Sub
#End Region

#Region "Check or Uncheck options"
    ''' <summary>
    ''' Also raised by chkPIA. The NPFP dates are cleared whenever chkNPFP is unchecked.
    ''' </summary>
    Private Sub chkNPFP_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkNPFP.CheckStateChanged, chkPIA.CheckStateChanged
        EnabOpts()
        ' The setters leave the default days in place, so the ISO getters return "" afterwards.
        ' PIA dates are not cleared when chkPIA is unticked.
        If chkNPFP.CheckState = System.Windows.Forms.CheckState.Unchecked Then
            NPFPFDISO = ""
            NPFPTDISO = ""
        End If
    End Sub

    Private Sub chkFFY_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkFFY.CheckedChanged
        EnabOpts()
    End Sub

    Private Sub chkSC_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSC.CheckedChanged
        EnabOpts()
        ' ImportXML sets this box before the date for this reason.
        If Not chkSC.Checked Then
            ceasedDate.Text = ""
        End If
    End Sub

    Private Sub EnabOpts()
        EnabTB(NPFPFDYear, chkNPFP.Checked)
        EnabTB(NPFPFDMonth, chkNPFP.Checked)
        EnabTB2(NPFPFDDay, chkNPFP.Checked)

        EnabTB(NPFPTDYear, chkNPFP.Checked)
        EnabTB(NPFPTDMonth, chkNPFP.Checked)
        EnabTB2(NPFPTDDay, chkNPFP.Checked)

        EnabTB(PIAFDYear, chkPIA.Checked)
        EnabTB(PIAFDMonth, chkPIA.Checked)
        EnabTB2(PIAFDDay, chkPIA.Checked)

        EnabTB(PIATDYear, chkPIA.Checked)
        EnabTB(PIATDMonth, chkPIA.Checked)
        EnabTB2(PIATDDay, chkPIA.Checked)

        ' The ceased date can only be typed while the scheme-ceased box is ticked.
        EnabTB(ceasedDate, chkSC.Checked)

        ' The final-submission declaration boxes are enabled when either final submission option
        ' is ticked.
        Dim et As Boolean = chkSC.Checked Or chkFFY.Checked
        cbFOTPMTE.Enabled = et
        cbEVOBFO.Enabled = et
        cbPEOOUKWF30DOM.Enabled = et
        cbPTSE.Enabled = et
        cbP11DFD.Enabled = et
        cbServComp.Enabled = et
    End Sub
#End Region

#Region "Validation on Generate"
    Private Function validTaxMonth() As Boolean
        Dim S As String = ""
        ' Validation.validTaxMonth fills S with the message to show and checks MonthNo against the
        ' end of the selected tax year.
        If Not Validation.validTaxMonth(MonthNo.Text, S, TaxYearTo) Then
            MsgBox(S, MsgBoxStyle.Exclamation, "Invalid Value")
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' False when nothing that makes an EPS is set: no final submission, no NPFP or inactivity, no
    ''' bank details, no allowance answer and no amount.
    ''' </summary>
    Private Function ValidPFP() As Boolean
        ' Any non-empty amount counts, so even "0.00" in one box passes. Any choice other than
        ' optEAINS, the unset option, also counts.
        Return chkSC.Checked OrElse chkFFY.Checked OrElse chkNPFP.Checked OrElse chkPIA.Checked OrElse
               (AccHolder.Text & AccNo.Text & SortCode.Text & BSocRef.Text) <> "" OrElse
               Not optEAINS.Checked OrElse
               (RecSMP.Text & RecOSPP.Text & RecSAP.Text & RecASPP.Text & RecSPBP.Text & RecSNCP.Text &
                NICCompSMP.Text & NICCompOSPP.Text & NICCompSAP.Text & NICCompASPP.Text & NICCompSPBP.Text & NICCompSNCP.Text &
                CISDeds.Text & ApprLevy.Text & AnnALAmt.Text) <> ""
    End Function

    ''' <summary>
    ''' When the scheme has ceased, the date must be a date, not after today, and in the selected
    ''' tax year.
    ''' </summary>
    Private Function ValidDateSC() As Boolean
        If chkSC.Checked Then
            If Not IsDate(ceasedDate.Text) Then
                MsgBox("Please ented a date ceased.", MsgBoxStyle.Exclamation, "   Invalid Value")
                ceasedDate.Focus()
                Return False
            ElseIf CDate(ceasedDate.Text) > Now.Date Then
                MsgBox("The [Date Scheme Ceased] must be today or earlier.", MsgBoxStyle.Exclamation, "   Invalid Value")
                ceasedDate.Focus()
                Return False
            ElseIf (CDate(ceasedDate.Text) < TaxYearFrom) Or (CDate(ceasedDate.Text) > TaxYearTo) Then
                MsgBox("The [Date Scheme Ceased] must be in the selected tax year.", MsgBoxStyle.Exclamation, "   Invalid Value")
                ceasedDate.Focus()
                Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Checked only while chkNPFP is ticked: both dates real, in the selected tax year, From before
    ''' To, and neither past the end of the current tax month.
    ''' </summary>
    Private Function ValidNPD() As Boolean
        Dim RV As Boolean = False
        ' With chkNPFP unticked the dates are not checked at all. GFileBtn_Click then sends them
        ' blank.
        If chkNPFP.CheckState = System.Windows.Forms.CheckState.Unchecked Then
            RV = True
        ElseIf Not IsDate(NPFPFDISO) Then
            MsgBox("Please enter a valid [No Payment Made From Date] value.", MsgBoxStyle.Exclamation, "   Invalid Value")
            NPFPFDMonth.Focus()
        ElseIf Not IsDate(NPFPTDISO) Then
            MsgBox("Please enter a valid [No Payment Made To Date] value.", MsgBoxStyle.Exclamation, "   Invalid Value")
            NPFPTDMonth.Focus()
        ElseIf NPFPFDDate < TaxYearFrom Then
            MsgBox("Please make sure that the [No Payment Made From Date] is after 5th April " & CStr(Year(TaxYearFrom)) & ".", MsgBoxStyle.Exclamation, "   Invalid Values")
            NPFPFDMonth.Focus()
        ElseIf NPFPTDDate > TaxYearTo Then
            MsgBox("Please make sure that the [No Payment Made To Date] is on or before 5th April " & CStr(Year(TaxYearTo)) & ".", MsgBoxStyle.Exclamation, "   Invalid Values")
            NPFPTDMonth.Focus()
        ElseIf NPFPFDDate > CurrentTaxMonthEnd Then
            MsgBox("Please make sure that the [No Payment Made From Date] is before the end of the current tax month.", MsgBoxStyle.Exclamation, "   Invalid Values")
            NPFPFDMonth.Focus()
        ElseIf NPFPTDDate > CurrentTaxMonthEnd Then
            MsgBox("Please make sure that the [No payment Made To Date] is no later than the end of the current tax month.", MsgBoxStyle.Exclamation, "   Invalid Values")
            NPFPTDMonth.Focus()
        ElseIf NPFPFDDate >= NPFPTDDate Then
            MsgBox("Please make sure that the [No Payment Made From Date] is before [No Payment Made To Date].", MsgBoxStyle.Exclamation, "   Invalid Values")
        Else
            RV = True
        End If
        Return RV
    End Function

    Private Function ValidPOIA() As Boolean
        Dim RV As Boolean = False
        ' Both blank passes, and a half-typed date also reads as blank, because each getter needs
        ' all three boxes filled.
        If PIAFDISO = "" And PIATDISO = "" Then
            RV = True
        ElseIf Not IsDate(PIAFDISO) And PIAFDISO <> "" Then
            MsgBox("Please enter a valid [Period Of Inactivity From Date] value.", MsgBoxStyle.Exclamation, "   Invalid Value")
            PIAFDMonth.Focus()
        ElseIf Not IsDate(PIATDISO) And PIATDISO <> "" Then
            MsgBox("Please enter a valid [Period Of Inactivity To Date] value.", MsgBoxStyle.Exclamation, "   Invalid Value")
            PIATDMonth.Focus()
        ElseIf PIATDISO = "" Or PIAFDISO = "" Then
            MsgBox("Both the [Period of Inactivity From] and  [Period of Inactivity To]  dates are required.", MsgBoxStyle.Exclamation, "   Invalid Value")
        ElseIf PIAFDDate <> NextTaxMonth2 Then
            MsgBox("Please make sure that [Period Of Inactivity From Date] is the start of the next tax month", MsgBoxStyle.Exclamation, "   Invalid Values")
            PIAFDMonth.Focus()
        ElseIf PIAFDDate >= PIATDDate Then
            MsgBox("Please make sure that the [Period Of Inactivity From Date] is before [Period Of Inactivity To Date].", MsgBoxStyle.Exclamation, "   Invalid Values")
        ElseIf DateAndTime.Day(PIATDDate) <> 5 Then
            MsgBox("Please make sure that the [Period Of Inactivity To Date] is the 5th of  the relevant month.", MsgBoxStyle.Exclamation, "   Invalid Values")
            PIATDMonth.Focus()
        ElseIf PIATDDate.AddMonths(-12) > PIAFDDate Then
            MsgBox("[Period of Inactivity] must be less than or equal to 12 months.", MsgBoxStyle.Exclamation, "   Invalid Values")
        Else
            RV = True
        End If
        Return RV
    End Function

    ''' <summary>
    ''' Sort code 6 digits and account number 8 digits, or blank, then holder, number and sort code
    ''' together or none of the four.
    ''' </summary>
    Private Function ValidBankAccDets() As Boolean
        Dim RV As Boolean = False
        ' The optional group lets a blank box pass here; completeness is checked in the next
        ' branch.
        If Not System.Text.RegularExpressions.Regex.IsMatch(SortCode.Text, "^([0-9]{6})?$") Then
            MsgBox("Please enter a valid [Sort Code].", MsgBoxStyle.Exclamation, "   Invalid Value")
            SortCode.Focus()
        ElseIf Not System.Text.RegularExpressions.Regex.IsMatch(AccNo.Text, "^([0-9]{8})?$") Then
            MsgBox("Please enter a valid [Account Number].", MsgBoxStyle.Exclamation, "   Invalid Value")
            AccNo.Focus()
        ElseIf (AccHolder.Text & AccNo.Text & SortCode.Text & BSocRef.Text) <> "" And
               (AccHolder.Text = "" Or AccNo.Text = "" Or SortCode.Text = "") Then
            MsgBox("Please make sure that all the bank account details have been entered.", MsgBoxStyle.Exclamation, "   Missing Values")
        Else
            RV = True
        End If
        Return RV
    End Function
#End Region

#Region "XML Import"
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        CDGOpen.AddExtension = True
        CDGOpen.CheckFileExists = True
        CDGOpen.Multiselect = False
        CDGOpen.DefaultExt = ".xml"
        CDGOpen.Filter = "xml|*.xml"
        CDGOpen.FilterIndex = 1
        ' The dialog opens in DefPath each time rather than the last folder used.
        CDGOpen.InitialDirectory = DefPath
        If CDGOpen.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Me.Cursor = Cursors.WaitCursor
            ImportXML(CDGOpen.FileName)
            Me.Cursor = Cursors.Default
        End If
    End Sub

    ''' <summary>
    ''' Fills the form from an EPS file: the payroll (by office number and PAYE reference), the tax
    ''' year and month, the periods, the amounts, bank details and final submission flags.
    ''' </summary>
    Private Sub ImportXML(ByVal P As String)
        ' importing stops RetDateTB_TextChanged from recounting MonthNo, so the imported tax month
        ' is kept. The flag is cleared after the Catch, so an error cannot leave it set.
        importing = True
        Try
            Dim xmlDoc As New Xml.XmlDocument
            Dim ErrMess As String = ""
            ' The file may hold the full GovTalk envelope or the summary as its root. The next
            ' check picks the path prefix that matches.
            If Not ElriLor.ImportXML.LoadXMLObj(xmlDoc, P, "GovTalkMessage/Body/IRenvelope/EmployerPaymentSummary", "EmployerPaymentSummary", True, ErrMess) Then
                If ErrMess.ToUpper = "Invalid File Format".ToUpper Then
                    MsgBox("The selected xml file to be imported has an invalid format.", MsgBoxStyle.Exclamation, "Error Loading File")
                ElseIf ErrMess <> "" Then
                    MsgBox(ErrMess, MsgBoxStyle.Exclamation, "Error Loading File")
                Else
                    MsgBox("Could Not Import File", MsgBoxStyle.Exclamation, "Error Loading File")
                End If
            Else
                Dim E As String = "EmployerPaymentSummary/"
                If xmlDoc.SelectSingleNode("EmployerPaymentSummary") Is Nothing Then
                    E = "GovTalkMessage/Body/IRenvelope/EmployerPaymentSummary/"
                End If
                Dim R As String = E & "RecoverableAmountsYTD/"
                Dim OffRef As String = GetNode(xmlDoc, E & "EmpRefs/OfficeNo", "T")
                Dim EmpRef As String = GetNode(xmlDoc, E & "EmpRefs/PayeRef", "T")
                Dim sYear As String = GetNode(xmlDoc, E & "RelatedTaxYear", "T")
                ' Only the two selectable years are recognised; any other year leaves the tax year
                ' option as it was.
                If sYear = "24-25" Then
                    opt2425.Checked = True
                ElseIf sYear = "25-26" Then
                    opt2526.Checked = True
                End If
                If OffRef <> "" And EmpRef <> "" Then
                    ' The payroll is found by "office/PAYE reference". When it is not found, the
                    ' current selection is left unchanged.
                    Dim PRReference As Dictionary(Of String, String) = DataCon.PopulatePRList(Nothing)
                    If PRReference.ContainsKey(OffRef & "/" & EmpRef) Then
                        SetLstOnID(lstPayroll, CLng(Val(PRReference(OffRef & "/" & EmpRef))))
                    End If
                End If
                ' The box is set before its dates, as unticking it clears them.
                SetNode(xmlDoc, chkNPFP, E & "NoPaymentForPeriod", "T")
                NPFPFDISO = GetNode(xmlDoc, E & "NoPaymentDates/From", "D")
                NPFPTDISO = GetNode(xmlDoc, E & "NoPaymentDates/To", "D")
                ' chkPIA is ticked if the From node is present, even when it is empty.
                chkPIA.Checked = Not (xmlDoc.SelectSingleNode(E & "PeriodOfInactivity/From") Is Nothing)
                PIAFDISO = GetNode(xmlDoc, E & "PeriodOfInactivity/From", "D")
                PIATDISO = GetNode(xmlDoc, E & "PeriodOfInactivity/To", "D")

                SetNode(xmlDoc, AccHolder, E & "Account/AccountHoldersName", "T")
                SetNode(xmlDoc, AccNo, E & "Account/AccountNo", "T")
                SetNode(xmlDoc, SortCode, E & "Account/SortCode", "T")
                SetNode(xmlDoc, BSocRef, E & "Account/BuildingSocRef", "T")

                Dim sEAI As String = GetNode(xmlDoc, E & "EmpAllceInd", "T")
                ' A value SToB reads as False selects No, and a missing value selects the unset
                ' option, so exactly one of the three is checked.
                optEAIY.Checked = Converters.SToB(sEAI)
                optEAIN.Checked = sEAI <> "" And Not Converters.SToB(sEAI)
                optEAINS.Checked = sEAI = ""

                ' "C" formats to two decimals, so a missing node gives "", but a node with
                ' non-numeric text gives "0.00".
                SetNode(xmlDoc, RecSMP, R & "SMPRecovered", "C")
                SetNode(xmlDoc, RecOSPP, R & "SPPRecovered", "C")
                SetNode(xmlDoc, RecSAP, R & "SAPRecovered", "C")
                SetNode(xmlDoc, RecASPP, R & "ShPPRecovered", "C")
                SetNode(xmlDoc, RecSPBP, R & "SPBPRecovered", "C")
                SetNode(xmlDoc, RecSNCP, R & "SNCPRecovered", "C")
                SetNode(xmlDoc, NICCompSMP, R & "NICCompensationOnSMP", "C")
                SetNode(xmlDoc, NICCompOSPP, R & "NICCompensationOnSPP", "C")
                SetNode(xmlDoc, NICCompSAP, R & "NICCompensationOnSAP", "C")
                SetNode(xmlDoc, NICCompASPP, R & "NICCompensationOnShPP", "C")
                SetNode(xmlDoc, NICCompSPBP, R & "NICCompensationOnSPBP", "C")
                SetNode(xmlDoc, NICCompSNCP, R & "NICCompensationOnSNCP", "C")
                SetNode(xmlDoc, CISDeds, R & "CISDeductionsSuffered", "C")
                SetNode(xmlDoc, ApprLevy, E & "ApprenticeshipLevy/LevyDueYTD", "C")
                SetNode(xmlDoc, AnnALAmt, E & "ApprenticeshipLevy/AnnualAllce", "C")

                Dim sMonth As String = GetNode(xmlDoc, R & "TaxMonth", "T")
                ' The month and date are set only when both the month and the "yy-yy" year are
                ' well formed; otherwise the form keeps its current month end.
                If System.Text.RegularExpressions.Regex.IsMatch(sMonth, "^([1-9]|1[0-2])$") AndAlso
                   System.Text.RegularExpressions.Regex.IsMatch(sYear, "^[0-9]{2}-[0-9]{2}$") Then
                    MonthNo.Text = sMonth
                    ' Tax month 1 ends on 5 May of the year the tax year starts in.
                    RetDateDate = New DateTime(2000 + CInt(sYear.Substring(0, 2)), 4, 5).AddMonths(CInt(sMonth))
                End If
                SetNode(xmlDoc, TaxMnthForLevy, E & "ApprenticeshipLevy/TaxMonth", "T")

                ' chkSC is set before its date because unticking it clears the date.
                SetNode(xmlDoc, chkSC, E & "FinalSubmission/BecauseSchemeCeased", "T")
                SetNode(xmlDoc, ceasedDate, E & "FinalSubmission/DateSchemeCeased", "D")
                SetNode(xmlDoc, chkFFY, E & "FinalSubmission/ForYear", "T")
                ' Brings the enabled state of the boxes into line with the imported flags.
                EnabOpts()
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Error Importing File")
        End Try
        importing = False
    End Sub

    Private Sub SetNode(ByVal D As Xml.XmlDocument, ByVal C As Control, ByVal P As String, ByVal T As String)
        Dim V As String = GetNode(D, P, T)
        If TypeOf C Is CheckBox Then
            ' Checkboxes take SToB of the text, so a missing node unticks them. Any other control
            ' gets the text, or "" when the node is missing.
            CType(C, CheckBox).Checked = Converters.SToB(V)
        Else
            C.Text = V
        End If
    End Sub

    ''' <summary>
    ''' "D" gives the date as yyyy-MM-dd, "C" an amount with two decimals; a missing node gives "".
    ''' </summary>
    Private Function GetNode(ByVal D As Xml.XmlDocument, ByVal N As String, ByVal T As String) As String
        Dim RV As String = ""
        Dim NodeO As System.Xml.XmlNode = D.SelectSingleNode(N)
        If Not NodeO Is Nothing Then
            Select Case T
                Case "D"
                    ' CDate throws on text that is not a date. ImportXML's Catch then stops the
                    ' import partway, leaving the fields already set.
                    RV = Format(CDate(NodeO.InnerText), "yyyy-MM-dd")
                Case "C"
                    RV = Format(Val(NodeO.InnerText), "0.00")
                Case Else
                    RV = NodeO.InnerText
            End Select
        End If
        Return RV
    End Function
#End Region
End Class
