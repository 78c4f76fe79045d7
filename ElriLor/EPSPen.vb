' Windows Forms dialog that collects the fields of an Employer Payment Summary for one payroll,
' builds its XML file and hands that file to a submitter. Each date is typed into separate day,
' month and year text boxes, which are read and written through paired string and Date properties
' shared by the handlers and validators. Generating runs a chain of validators, then copies form
' values into cEPSImport and keeps the file name, file contents and Gen* arrays it returns.
' Viewing and submitting depend on those values, so Generate must run first, and changing the
' payroll disables both buttons again. An optional import fills the form from an existing EPS XML
' file, with the importing flag stopping handlers that would otherwise overwrite the imported
' values.
#Region "Imports statements"
Imports VELROLIXBase
Imports AlveNia
Imports Microsoft.VisualBasic.Compatibility.VB6

Imports VELROLIXSubmissions
Imports VELROLIXXmlViewer
#End Region

Partial Public Class EPSPen
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' True only while ImportXML runs. RetDateTB_TextChanged and chkPIA_CheckedChanged check it so
    ''' they do not replace the imported tax month or inactivity start date with computed defaults.
    ''' </summary>
    Private importing As Boolean = False

    ''' <summary>
    ''' These six arrays are copied from cEPSImport after each successful generation and passed
    ''' unchanged to the submitter in SubmitXML. GenOffNo and GenOffRef also go to
    ''' Properties.PerformTest, and the first GenIRMark entry is the mark checked before submission.
    ''' </summary>
    Private GenIRMark() As String
    Private GenClass() As String
    Private GenMinDt() As String
    Private GenMaxDt() As String
    Private GenOffRef() As String
    Private GenOffNo() As String
    ''' <summary>
    ''' Statistics produced during generation, passed on to cSubmit.Stats with the file.
    ''' </summary>
    Public Stats() As VELROLIXSubmitter.SubmitterStats
    ''' <summary>
    ''' Set from the selected payroll's item data when the file is generated, so it always belongs
    ''' to the payroll the file was built for.
    ''' </summary>
    Private SenderID As String
    ''' <summary>
    ''' Filled only after a successful submission, together with Submitted, so whoever opened the
    ''' form can read both once it closes.
    ''' </summary>
    Public RecFile As String = ""
    Public Submitted As Boolean = False

    ''' <summary>
    ''' Name of the last generated file inside EPSFolder. It stays Nothing until the first
    ''' generation, which SubFileBtn_Click checks, and it is cleared just before each new
    ''' generation.
    ''' </summary>
    Private XMLFile As String
    Private XMLConts As String
    ''' <summary>
    ''' Delegates supplied by the caller before the form is shown; several are only passed through
    ''' to cEPSImport or cSubmit.
    ''' </summary>
    Public ValidateFolder As ValidateFolder 'Function ref
    Public DataCon As DataConnection
    Public ValidSenderDetails As ValidSenderDetails 'Function ref
    Public MoveEPS As MoveEPS 'Function ref
    Public SubmitStatistics As VELROLIXSubmitter.Misc.SubmitStatistics
    Public MoveReceipt As VELROLIXSubmitter.Misc.MoveReceipt
    Public NextFileName As NextFileName 'Function ref
    Public LoadPRData As LoadPRData 'Function ref


    ''' <summary>
    ''' AutosetPR of -1 means no payroll is forced; any other value is selected and locked in the
    ''' payroll combo during Load.
    ''' </summary>
    Public AutoLoadData As Boolean
    Public AutosetPR As Integer = -1
    Private mAppRef As String
    Public ReqPwd As Boolean
    Public ReqSndrID As Boolean
    Public ValidateIRMark As Boolean = False

#Region "Validate Tax Month"
    ''' <summary>
    ''' Works out the 5 April that ends the selected tax year (5 April 2022 for 21-22, 5 April 2021
    ''' for 20-21, or 5 April 2014 if neither option is set) and asks Validation.validTaxMonth to
    ''' check MonthNo against it. That call fills S with the message that is shown when the check
    ''' fails.
    ''' </summary>
    Private Function validTaxMonth() As Boolean
        Dim RV As Boolean = False
        Dim S As String = ""
        Dim TYED As Date = New DateTime(2014, 4, 5)
        If opt2122.Checked Then
            TYED = New DateTime(2022, 4, 5)
        End If
        If opt2021.Checked Then
            TYED = New DateTime(2021, 4, 5)
        End If
        If Not Validation.validTaxMonth(MonthNo.Text, S, TYED) Then
            MsgBox(S, MsgBoxStyle.Exclamation, "Invalid Value")
        Else
            RV = True
        End If
        validTaxMonth = RV
    End Function
#End Region

#Region "Dates"
#Region "Period of Inactivity - Dates"

#Region "Period of Inactivity - To Date"
    ''' <summary>
    ''' Each date in the form follows the same pattern: a string property joins or splits
    ''' year-month-day text, and a Date property builds a real Date from it. The string getter
    ''' returns "" unless all three boxes hold text and does not pad the parts, so "2021-4-6" can
    ''' come back and still satisfy IsDate.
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
            ' Only a value with at least two dashes is split: part 0 is the year, part 1 the month
            ' and part 2 the day, and any parts after the third are dropped. Any other value,
            ' including "", clears month and year and leaves the day at 05, the day every To date
            ' of a period must fall on.
            If Value Like "*-*-*" Then
                Dim DS() As String = Value.Split(CChar("-"))
                PIATDDay.Text = DS(2)
                PIATDMonth.Text = DS(1)
                PIATDYear.Text = DS(0)
            Else
                PIATDDay.Text = "05"
                PIATDMonth.Text = ""
                PIATDYear.Text = ""
            End If
        End Set
    End Property

    Private Property PIATDDate() As Date
        Get
            ' Val turns empty or non-numeric text into 0, which New Date rejects with an
            ' exception, so callers test the string property with IsDate before reading this.
            Return New Date(CInt(Val(PIATDYear.Text)), CInt(Val(PIATDMonth.Text)), CInt(Val(PIATDDay.Text)))
        End Get
        Set(ByVal Value As Date)
            ' Writes two-digit day and month and a four-digit year, for example 5 Jul 2021 becomes
            ' "05", "07" and "2021", which matches the padding MonthTB_Validated applies to typed
            ' months.
            PIATDDay.Text = Format(Value.Day, "00")
            PIATDMonth.Text = Format(Value.Month, "00")
            PIATDYear.Text = Format(Value.Year, "0000")
        End Set
    End Property


#End Region

#Region "Period of Inactivity - From Date"
    ''' <summary>
    ''' Same read/write pattern as the To date, but a value with no dashes resets the day to 06
    ''' instead of 05, because ValidPOIA requires the From date to fall on the 6th.
    ''' </summary>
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
                ' 06 is kept as the default day so that clearing the period leaves the start day
                ' already on the 6th.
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
            PIAFDDay.Text = Format(Value.Day, "00")
            PIAFDMonth.Text = Format(Value.Month, "00")
            PIAFDYear.Text = Format(Value.Year, "0000")
        End Set
    End Property


#End Region
#End Region

#Region "No Payment For Period - Dates"

#Region "No Payment To Date"
    ''' <summary>
    ''' No-payment To date, following the same rules as the inactivity To date: it is blank unless
    ''' all three parts are filled, and it defaults the day to 05 when cleared.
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

    Private Property NPFPTDDate() As Date
        Get
            Return New Date(CInt(Val(NPFPTDYear.Text)), CInt(Val(NPFPTDMonth.Text)), CInt(Val(NPFPTDDay.Text)))
        End Get
        Set(ByVal Value As Date)
            NPFPTDDay.Text = Format(Value.Day, "00")
            NPFPTDMonth.Text = Format(Value.Month, "00")
            NPFPTDYear.Text = Format(Value.Year, "0000")
        End Set
    End Property

#End Region
#Region "No Payment From Date"
    ''' <summary>
    ''' No-payment From date. A value with no dashes resets the day to 06, the first day of a tax
    ''' month, and blanks month and year.
    ''' </summary>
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

    Private Property NPFPFDDate() As Date
        Get
            Return New Date(CInt(Val(NPFPFDYear.Text)), CInt(Val(NPFPFDMonth.Text)), CInt(Val(NPFPFDDay.Text)))
        End Get
        Set(ByVal Value As Date)
            NPFPFDDay.Text = Format(Value.Day, "00")
            NPFPFDMonth.Text = Format(Value.Month, "00")
            NPFPFDYear.Text = Format(Value.Year, "0000")
        End Set
    End Property
#End Region
#End Region

#Region "Retrospective Submissions - Dates"
    ''' <summary>
    ''' Tax month end date. Unlike the other setters, a value with no dashes leaves the three boxes
    ''' unchanged.
    ''' </summary>
    Private Property RetDate() As String
        Get
            Dim RV As String = ""
            If rdDay.Text <> "" And rdMonth.Text <> "" And rdYear.Text <> "" Then
                RV = rdYear.Text & "-" & rdMonth.Text & "-" & rdDay.Text
            End If
            RetDate = RV
        End Get
        Set(ByVal Value As String)
            If Value Like "*-*-*" Then
                Dim DS() As String = Value.Split(CChar("-"))
                rdDay.Text = DS(2)
                rdMonth.Text = DS(1)
                rdYear.Text = DS(0)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Setting this changes rdDay, rdMonth and rdYear, which fires RetDateTB_TextChanged for each
    ''' box, so MonthNo is recalculated unless an import is in progress.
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
#End Region
#End Region

#Region "Variables that are local classes of the form"
#Region "AppDataPath"
    ''' <summary>
    ''' The following properties pass straight through to the shared Properties object, so values
    ''' set here are seen by everything else that reads Properties.
    ''' </summary>
    Public Property AppDataPath() As String
        Get
            AppDataPath = Properties.AppDataPath
        End Get
        Set(ByVal Value As String)
            Properties.AppDataPath = Value
        End Set
    End Property
#End Region

#Region "APP_REF"
    Public Property APP_REF() As String
        Get
            APP_REF = Properties.APP_REF
        End Get
        Set(ByVal Value As String)
            Properties.APP_REF = Value
        End Set
    End Property
#End Region

#Region "AppRef"
    ''' <summary>
    ''' Stored locally, not in Properties. Setting it shows the XML import button only for the exact
    ''' value "RTIPRO1".
    ''' </summary>
    Public Property AppRef() As String
        Get
            AppRef = mAppRef
        End Get
        Set(ByVal Value As String)
            mAppRef = Value
            Button1.Visible = Value = "RTIPRO1"
        End Set
    End Property
#End Region

#Region "IsVista"
    Public Property IsVista() As Boolean
        Get
            IsVista = Properties.IsVista
        End Get
        Set(ByVal Value As Boolean)
            Properties.IsVista = Value
        End Set
    End Property
#End Region

#Region "SubTyp"
    Public Property SubTyp() As String
        Get
            SubTyp = Properties.SubTyp
        End Get
        Set(ByVal Value As String)
            Properties.SubTyp = Value
        End Set
    End Property
#End Region

#Region "EPSFolder"
    Public Property EPSFolder() As String
        Get
            EPSFolder = Properties.EPSFolder
        End Get
        Set(ByVal Value As String)
            Properties.EPSFolder = Value
        End Set
    End Property
#End Region

#Region "PRODNM"
    Public Property PRODNM() As String
        Get
            PRODNM = Properties.PRODNM
        End Get
        Set(ByVal Value As String)
            Properties.PRODNM = Value
        End Set
    End Property
#End Region

#Region "PRODVER"
    Public Property PRODVER() As String
        Get
            PRODVER = Properties.PRODVER
        End Get
        Set(ByVal Value As String)
            Properties.PRODVER = Value
        End Set
    End Property
#End Region

#Region "SetYearFlag"
    Public Property SetYearFlag() As Boolean
        Get
            SetYearFlag = Properties.SetYearFlag
        End Get
        Set(ByVal Value As Boolean)
            Properties.SetYearFlag = Value
        End Set
    End Property
#End Region

#Region "CurrentTaxYearStartDate"
    Public Property CurrentTaxYearStartDate() As Date
        Get
            CurrentTaxYearStartDate = Properties.CurrentTaxYearStartDate
        End Get
        Set(ByVal Value As Date)
            Properties.CurrentTaxYearStartDate = Value
        End Set
    End Property
#End Region

#End Region

#Region "UCase Properites"
    ''' <summary>
    ''' Gives the 5th of this month until the 19th, and the 5th of next month from the 20th onwards.
    ''' For example, on 10 March it returns 5 March and on 25 March it returns 5 April. Load uses it
    ''' as the default tax month end date.
    ''' </summary>
    Private ReadOnly Property PrevTaxMonthEndDate() As Date
        Get
            Dim CD As Date = Today
            Dim TMD As Date = New Date(Year(CD), Month(CD), 5)
            If CD.Day > 19 Then
                TMD = TMD.AddMonths(1)
            End If
            Return TMD
        End Get
    End Property

#End Region

#Region "Form Actions"
    ''' <summary>
    ''' Passes the last generated file name to DeleteSubmissions.DeleteFile for EPSFolder on every
    ''' close, whether or not that file was submitted.
    ''' </summary>
    Private Sub EPSPen_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        DeleteSubmissions.DeleteFile(EPSFolder, New String() {XMLFile})
    End Sub

    Private Sub EPS13_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' Before 20 April 2021 the 20-21 tax year is preselected; from then on the 21-22 year is.
        If Now.Date < #4/20/2021# Then
            opt2021.Checked = True
        Else
            opt2122.Checked = True
        End If
        ' Setting the date here fires the text-changed handler, which also fills MonthNo with the
        ' matching tax month number.
        RetDateDate = PrevTaxMonthEndDate
        ' The combo must be filled before SetComboOnID can select the forced payroll.
        DataCon.PopulatePRCB(cboPayroll, True)
        If AutosetPR > -1 Then
            SetComboOnID(cboPayroll, AutosetPR)
            cboPayroll.Enabled = False
            LoadEPS(AutosetPR)
        Else
            cboPayroll.Enabled = True
        End If
        ' Enables or disables the dependent date boxes and combos to match the initial state of
        ' the check boxes.
        EnabOpts()
    End Sub
#End Region

#Region "LoadEPS"
    Private Sub LoadEPS(ByVal pr As Integer)
    End Sub
#End Region

#Region "Commands on Form"
#Region "Generate File Cmd"
    ''' <summary>
    ''' Remembers whether Submit and View were enabled and disables all three buttons while
    ''' generating. After the Try block, Generate is always re-enabled and the other two go back to
    ''' their remembered state; a successful run sets both remembered flags to True.
    ''' </summary>
    Private Sub GFileBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles GFileBtn.Click
        Dim Oldsfb As Boolean = SubFileBtn.Enabled
        Dim Oldvfb As Boolean = ViewFileBtn.Enabled
        GFileBtn.Enabled = False
        SubFileBtn.Enabled = False
        ViewFileBtn.Enabled = False

        Dim EPSimp As cEPSImport
        Try
            ' Date range of the selected tax year: 6 April 2020 to 5 April 2021, or 6 April 2021
            ' to 5 April 2022 when 21-22 is chosen. TaxYearTo.Year, 2021 or 2022, is then given to
            ' the generator as the year of the tax year end.
            Dim TaxYearFrom As Date = #4/6/2020#
            Dim TaxYearTo As Date = #4/5/2021#
            If opt2122.Checked Then
                TaxYearFrom = #4/6/2021#
                TaxYearTo = #4/5/2022#
            End If
            If DecAndQuests() Then

                ' Each check below stops at the first failure, shows a message and usually moves
                ' focus to the field concerned; nothing is generated unless every check passes.
                If ValidateFolder.Invoke("EPS", Me.Text) Then
                    If Not System.Text.RegularExpressions.Regex.IsMatch(rdMonth.Text, "^[1-9]|0[1-9]|1[0-2]$") Then
                        MsgBox("Please enter a [Tax Month End Date].", MsgBoxStyle.Exclamation, "   Invalid Value")
                        rdMonth.Focus()
                    ElseIf Not System.Text.RegularExpressions.Regex.IsMatch(rdYear.Text, "^2[0-9]{3}|[0-9]{1,2}$") Then
                        MsgBox("Please enter a [Tax Month End Date].", MsgBoxStyle.Exclamation, "   Invalid Value")
                        rdYear.Focus()
                    ElseIf (RetDateDate < TaxYearFrom) OrElse
                           (RetDateDate > TaxYearTo) Then
                        MsgBox("Please enter a [Tax Month End Date] that is within the selected tax year.", MsgBoxStyle.Exclamation, "   Invalid Value")
                    ElseIf RetDateDate < #4/6/2013# Then
                        MsgBox("Please enter a [Tax Month End Date] that is after the 5th April 2013.", MsgBoxStyle.Exclamation, "   Invalid Value")
                    ElseIf cboPayroll.SelectedIndex < 0 Then
                        MsgBox("Please select a [Payroll].", MsgBoxStyle.Exclamation, "   Missing Value")
                        cboPayroll.Focus()
                    ElseIf validTaxMonth() AndAlso
                           ValidNPD() AndAlso
                           ValidPOIA() Then
                        ' ValidPFP only checks that at least one section check box is ticked or at
                        ' least one bank field is filled.
                        If Not ValidPFP() Then
                            MsgBox("On an EPS, at least one of [No Payment For Period], [Period Of Inactivity], [Account Information], [Recoverable Amounts Year to Date], [Questions and Declarations for Final Submissions] or [Employment Allowance Indicator] must be submitted.", MsgBoxStyle.Exclamation, "   Invalid Value")
                        Else
                            ' Bank details, sender details and payroll setup are validated only
                            ' after the dates, in this order, each showing its own message when it
                            ' fails.
                            If ValidDateSC() AndAlso
                               ValidBankAccDets() AndAlso
                               ValidSenderDetails(GetItemData(cboPayroll, cboPayroll.SelectedIndex)) AndAlso
                               PayrollValidation.ValidatePayroll(DataCon, GetItemData(cboPayroll, cboPayroll.SelectedIndex), ReqSndrID, ReqPwd, "") Then
                                EPSimp = New cEPSImport

                                ' The previous file is removed before a new one is generated, so
                                ' each form keeps at most one generated file in EPSFolder.
                                DeleteSubmissions.DeleteFile(EPSFolder, New String() {XMLFile})
                                EPSimp.MoveEPS = MoveEPS
                                EPSimp.SubmitStatistics = SubmitStatistics
                                EPSimp.MoveReceipt = MoveReceipt
                                EPSimp.NextFileName = NextFileName
                                EPSimp.LoadPRData = LoadPRData
                                EPSimp.UseTaxYearEnd = TaxYearTo.Year
                                EPSimp.PB = Prog
                                EPSimp.SetRTY(TaxYearTo.Year)
                                ' CheckState > 0 counts both Checked and Indeterminate as true.
                                EPSimp.BecauseSchemeCeased = chkSC.CheckState > 0
                                EPSimp.ForYear = chkFFY.CheckState > 0
                                EPSimp.DateSchemeCeased = ceasedDate.Text
                                ' All six questions and declarations are sent as not set, each
                                ' with a False value, no matter what is in the question combos on
                                ' the form.
                                EPSimp.NotSetFreeOfTaxPaymentsMadeToEmployee = True
                                EPSimp.NotSetExpensesVouchersOrBenefitsFromOthers = True
                                EPSimp.NotSetPersonEmployeedOutsideUKWorkedFor30DaysOrMore = True
                                EPSimp.NotSetPayToSomeoneElse = True
                                EPSimp.NotSetP11DFormsDue = True
                                EPSimp.NotSetServiceCompany = True
                                EPSimp.FreeOfTaxPaymentsMadeToEmployee = False
                                EPSimp.ExpensesVouchersOrBenefitsFromOthers = False
                                EPSimp.PersonEmployeedOutsideUKWorkedFor30DaysOrMore = False
                                EPSimp.PayToSomeoneElse = False
                                EPSimp.P11DFormsDue = False
                                EPSimp.ServiceCompany = False


                                ' CStr of the Boolean gives the text "True" or "False". The
                                ' no-payment dates are sent even when unticked; in that case they
                                ' are empty, because unticking clears them.
                                EPSimp.NoPaymentForPeriod = CStr(chkNPFP.CheckState > 0)
                                EPSimp.NoPaymentDatesFrom = NPFPFDISO
                                EPSimp.NoPaymentDatesTo = NPFPTDISO
                                ' Inactivity dates are passed only when the box is ticked;
                                ' otherwise the generator's own values for those fields are left
                                ' as they are.
                                If chkPIA.Checked Then
                                    EPSimp.PeriodOfInActivtyFrom = PIAFDISO
                                    EPSimp.PeriodOfInActivtyTo = PIATDISO
                                End If
                                EPSimp.AccHolder = AccHolder.Text
                                EPSimp.AccNo = AccNo.Text
                                EPSimp.SortCode = SortCode.Text
                                EPSimp.BSocRef = BSocRef.Text
                                ' Employment allowance and all recoverable year-to-date amounts
                                ' are sent as empty strings.
                                EPSimp.EmpAllInd = ""
                                EPSimp.TaxMonth = MonthNo.Text
                                EPSimp.RecAmntsYTDSMPRecovered = ""
                                EPSimp.RecAmntsYTDOSPPRecovered = ""
                                EPSimp.RecAmntsYTDSAPRecovered = ""
                                EPSimp.RecAmntsYTDASPPRecovered = ""
                                EPSimp.RecAmntsYTDNICCompensationOnSMP = ""
                                EPSimp.RecAmntsYTDNICCompensationOnOSPP = ""
                                EPSimp.RecAmntsYTDNICCompensationOnSAP = ""
                                EPSimp.RecAmntsYTDNICCompensationOnASPP = ""
                                EPSimp.RecAmntsYTDCISDeductionsSuffered = ""
                                ' Both are cleared before the call, whose result is then used as
                                ' the new file name and contents for View and Submit.
                                XMLFile = ""
                                XMLConts = ""
                                EPSimp.ProcessFile2013(GetItemData(cboPayroll, cboPayroll.SelectedIndex), XMLConts, XMLFile, True)
                                ' The generator's output arrays are kept because SubmitXML must
                                ' pass the same values to cSubmit.
                                GenIRMark = EPSimp.GenIRMark
                                GenClass = EPSimp.GenClass
                                GenMinDt = EPSimp.GenMinDt
                                GenMaxDt = EPSimp.GenMaxDt
                                GenOffRef = EPSimp.GenOffRef
                                GenOffNo = EPSimp.GenOffNo
                                Stats = EPSimp.Stats


                                SubFileBtn.Enabled = True
                                Oldsfb = True
                                ViewFileBtn.Enabled = True
                                Oldvfb = True
                                GFileBtn.Enabled = True
                                ' The payroll ID becomes the sender for the submission, so a later
                                ' change of payroll cannot alter it without a new generation, and
                                ' that change also disables Submit.
                                SenderID = CStr(GetItemData(cboPayroll, cboPayroll.SelectedIndex))

                                EPSimp = Nothing
                                MsgBox("The EPS file was successfully generated and is now ready to view or submit.", MsgBoxStyle.Information, "Generate File")
                            End If
                        End If

                    End If
                End If
            End If
        Catch ex As Exception
            EPSimp = Nothing
            Errhandling.DispErr()
        End Try
        GFileBtn.Enabled = True
        SubFileBtn.Enabled = Oldsfb
        ViewFileBtn.Enabled = Oldvfb
    End Sub
#End Region

#Region "View File Cmd"
    Private Sub ViewFileBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ViewFileBtn.Click
        ' Nothing is shown until a file has been generated; the viewer is given the full path
        ' built from EPSFolder and the file name.
        If XMLFile <> "" Then
            VELROLIXXmlViewer.HSDXMLViewer.ShowXML(EPSFolder & XMLFile, False)
        End If
    End Sub
#End Region


#Region "Submit File Cmd"
    Private Sub SubFileBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SubFileBtn.Click

        ' XMLFile is Nothing only before the first generation, so Submit does nothing before then.
        If XMLFile Is Nothing Then
            Exit Sub
        End If
        ' Gives PerformTest the office numbers and references from generation; a failed test ends
        ' the submission.
        If Not Properties.PerformTest(AppDataPath, GenOffNo, GenOffRef, Nothing) Then
            Exit Sub
        End If

        Dim IRMk As String = ""
        ' Only the first IR mark is checked, and an empty string is used when generation produced
        ' no mark array.
        If Not GenIRMark Is Nothing Then
            IRMk = GenIRMark(0)
        End If


        If Not ValidateIRMarks1("EPS", ValidateIRMark, EPSFolder, XMLFile, IRMk) Then
            Exit Sub
        End If
        ' SubmitXML sets Submitted only on success. A successful submission closes the form; a
        ' failed one disables View and Submit so the file has to be generated again.
        SubmitXML(XMLConts, XMLFile)

        If Submitted Then
            Me.Close()
        Else
            DisableBtn()
        End If
    End Sub

    ''' <summary>
    ''' Copies the generation results and application settings into a new cSubmit and calls
    ''' HMRCSubmitXML with the file name. Only when that call returns True are the receipt file name
    ''' stored in RecFile and Submitted set, for the caller to read.
    ''' </summary>
    Private Sub SubmitXML(ByRef xml As String, ByRef FN As String)
        Dim S As New VELROLIXSubmitter.cSubmit
        Dim Desc As String
        Dim ReceiptFile As String = ""
        Desc = "Report Type: Employer Payment Summary"
        S.DOCDESC = "EPS"
        S.AppPath = AppDataPath
        S.RegPath = APP_REF
        S.Sender = SenderID
        S.SubTyp = SubTyp
        S.IsVista = IsVista
        ' A one-element array, index 0, for the correlation ID.
        S.CorrID = New String(0) {}
        S.ComsFldr = Properties.XMLComsFldr("EPS")
        S.GenClass = GenClass
        S.GenIRMark = GenIRMark
        S.GenMaxDt = GenMaxDt
        S.GenMinDt = GenMinDt
        S.GenOffNo = GenOffNo
        S.GenOffRef = GenOffRef
        S.Stats = Stats

        If S.HMRCSubmitXML(SubmitStatistics, MoveReceipt, Properties.SubServer, EPSFolder, FN, Desc, "EPS", ReceiptFile, False) Then
            RecFile = ReceiptFile
            Submitted = True
        End If
    End Sub
#End Region

#Region "Close Form Cmd"
    Private Sub CancelBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CancelBtn.Click
        Me.Close()
    End Sub
#End Region
#End Region


#Region "Validate date text  and check or uncheck associated kary"
#Region "No payment for a period - Date Validations + Checking or unchecking options "
#Region "No Payment From Date - Date Validation"
    ''' <summary>
    ''' Key filter for the no-payment From date boxes: fNbrD returns the allowed key code, and a
    ''' code of 0 cancels the key press.
    ''' </summary>
    Private Sub NPFPFD_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs)
        Dim KeyAscii As Short = CShort(Asc(eventArgs.KeyChar))
        KeyAscii = fNbrD(KeyAscii)
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' When all three parts form a valid date the boxes are rewritten from the parsed Date; a
    ''' string that IsDate rejects clears month and year and resets the day to 06 through the
    ''' setter.
    ''' </summary>
    Private Sub NPFPFD_Validated(ByVal sender As Object, ByVal e As System.EventArgs)
        If NPFPFDISO <> "" Then
            If IsDate(NPFPFDISO) Then
                NPFPFDISO = Format(NPFPFDDate, "dd/MM/yyyy")
            Else
                NPFPFDISO = ""
            End If
        End If
    End Sub
#End Region

#Region "No Payment To Date - Date Validation"
    Private Sub NPFPTD_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs)
        Dim KeyAscii As Short = CShort(Asc(eventArgs.KeyChar))
        KeyAscii = fNbrD(KeyAscii)
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Rewrites a valid To date in year-month-day form so the setter can split it into padded
    ''' parts, for example "2021-5-5" becomes 05, 05 and 2021. An invalid date is cleared, and the
    ''' day resets to 05.
    ''' </summary>
    Private Sub NPFPTD_Validated(ByVal sender As Object, ByVal e As System.EventArgs)
        If NPFPTDISO <> "" Then
            If IsDate(NPFPTDISO) Then
                NPFPTDISO = Format(NPFPTDDate, "yyyy-MM-dd")
            Else
                NPFPTDISO = ""
            End If
        End If
    End Sub
#End Region

#End Region

#Region "Is period of inactivity - Date Validations + Checking or unchecking options "
#Region "Period of Inavtivity From Date - Date Validation"
    Private Sub PIAFD_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs)
        Dim KeyAscii As Short = CShort(Asc(eventArgs.KeyChar))
        KeyAscii = fNbrD(KeyAscii)
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Same normalising as the To dates, for the inactivity From date. If the date is invalid, the
    ''' setter resets the day to 06.
    ''' </summary>
    Private Sub PIAFD_Validated(ByVal sender As Object, ByVal e As System.EventArgs)
        If PIAFDISO <> "" Then
            If IsDate(PIAFDISO) Then
                PIAFDISO = Format(PIAFDDate, "yyyy-MM-dd")
            Else
                PIAFDISO = ""
            End If
        End If
    End Sub
#End Region

#Region "Period of Inavtivity To Date - Date Validations"
    Private Sub PIATD_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs)
        Dim KeyAscii As Short = CShort(Asc(eventArgs.KeyChar))
        KeyAscii = fNbrD(KeyAscii)
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Normalises the inactivity To date; if it is invalid, it is cleared and the day resets to 05.
    ''' </summary>
    Private Sub PIATD_Validated(ByVal sender As Object, ByVal e As System.EventArgs)
        If PIATDISO <> "" Then
            If IsDate(PIATDISO) Then
                PIATDISO = Format(PIATDDate, "yyyy-MM-dd")
            Else
                PIATDISO = ""
            End If
        End If
    End Sub
#End Region
#End Region

#Region "Date Ceased - Date Validations"
    ''' <summary>
    ''' Passes each key through fNbrD and writes back the resulting character.
    ''' </summary>
    Private Sub ceasedDate_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles ceasedDate.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        KeyAscii = fNbrD(KeyAscii)
        e.KeyChar = Chr(KeyAscii)
    End Sub

    ''' <summary>
    ''' Accepts any text that IsDate can parse and rewrites it as yyyy-MM-dd, the form sent to the
    ''' generator as DateSchemeCeased. Text that cannot be parsed is blanked.
    ''' </summary>
    Private Sub ceasedDate_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles ceasedDate.Validated
        If ceasedDate.Text <> "" Then
            If IsDate(ceasedDate.Text) Then
                ceasedDate.Text = Format(CDate(ceasedDate.Text), "yyyy-MM-dd")
            Else
                ceasedDate.Text = ""
            End If
        End If
    End Sub
#End Region
#End Region

#Region "Check or Uncheck options"

#Region "NPFP - Setting and Clearing dates + Enabling and Disabling associated dates"
    ''' <summary>
    ''' Handles both the no-payment and inactivity boxes. Unticking no-payment clears both of its
    ''' dates, so no stale dates are sent as empty-period values.
    ''' </summary>
    Private Sub chkNPFP_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkNPFP.CheckStateChanged, chkPIA.CheckStateChanged
        EnabOpts()

        If chkNPFP.CheckState = System.Windows.Forms.CheckState.Unchecked Then
            NPFPFDISO = ""
            NPFPTDISO = ""
        End If
    End Sub
#End Region

#Region "Final Submission - Enabling and disabling Date Ceased and Q n D's"
    Private Sub chkFFY_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkFFY.CheckedChanged
        EnabOpts()
    End Sub
    ''' <summary>
    ''' Unticking scheme ceased also clears the ceased date, so ValidDateSC and the generator never
    ''' see a leftover date.
    ''' </summary>
    Private Sub chkSC_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSC.CheckedChanged
        EnabOpts()
        If Not chkSC.Checked Then
            ceasedDate.Text = ""
        End If
    End Sub
#End Region

#End Region

#Region "Frequently used functions"
#Region "Making sure submission has been identified"
    ''' <summary>
    ''' False only when none of the four section boxes is ticked and all four bank fields are empty.
    ''' For example, entering only a building society reference is enough to pass this check.
    ''' </summary>
    Private Function ValidPFP() As Boolean
        Dim vp As Boolean
        vp = True
        If Not chkSC.Checked AndAlso
           Not chkFFY.Checked AndAlso
           Not chkNPFP.Checked AndAlso
           Not chkPIA.Checked AndAlso
           AccHolder.Text = "" AndAlso
           AccNo.Text = "" AndAlso
           SortCode.Text = "" AndAlso
           BSocRef.Text = "" Then
            vp = False
        End If

        ValidPFP = vp
    End Function
#End Region

#Region "Enabling disabling boxes"
    ''' <summary>
    ''' Enables each date group from its own check box, and the ceased date only while scheme ceased
    ''' is ticked. The six question combos are enabled while either final submission box is ticked.
    ''' </summary>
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

        EnabTB(ceasedDate, chkSC.Checked)


        Dim et As Boolean = chkSC.Checked Or chkFFY.Checked
        cbFOTPMTE.Enabled = et
        cbEVOBFO.Enabled = et
        cbPEOOUKWF30DOM.Enabled = et
        cbPTSE.Enabled = et
        cbP11DFD.Enabled = et
        cbServComp.Enabled = et
    End Sub
#End Region

#Region "Validate a NumberTextBox"
    ''' <summary>
    ''' Accepts empty text, or a whole part of at most N digits with no leading zero, plus an
    ''' optional decimal part of up to two digits. For example, with N = 5, "120.5" passes, while
    ''' "012" and ".5" fail because of the leading zero and the empty whole part.
    ''' </summary>
    Private Function ValidateNTB(ByRef TB As TextBox, ByRef N As Integer) As Boolean
        Dim RV As Boolean
        If TB.Text = "" Then
            RV = True
        Else
            Dim DP As Short = CShort(InStr(1, TB.Text, ".", CompareMethod.Binary))
            Dim SPD As String
            Dim DPD As String
            If DP > 0 Then
                SPD = Mid(TB.Text, 1, DP - 1)
                DPD = Mid(TB.Text, DP + 1)
            Else
                SPD = TB.Text
                DPD = ""
            End If
            If DPD = "" Then
                DPD = "0"
            End If
            If IsNumericString(SPD, N) And IsNumericString(DPD, 2, True) Then
                RV = True
            Else
                RV = False
            End If
        End If
        ValidateNTB = RV
    End Function

    ''' <summary>
    ''' Length 1 is checked before the limit test, so any single digit passes. Otherwise the length
    ''' must be between 1 and ML, and the first digit must be 1-9 unless IsRDP is set, which allows
    ''' decimals such as "05".
    ''' </summary>
    Private Function IsNumericString(ByRef N As String, ByRef ML As Integer, Optional ByVal IsRDP As Boolean = False) As Boolean
        Dim RV As Boolean
        Dim i1 As Integer
        Dim ThisLen As Integer = Len(N)
        Select Case ThisLen
            Case 1
                RV = N Like "[0-9]"
            Case Is > ML, Is < 1
                RV = False
            Case Else
                RV = True
                For i1 = 1 To ThisLen
                    If Not Mid(N, i1, 1) Like IIf(i1 = 1, IIf(IsRDP, "[0-9]", "[1-9]"), "[0-9]") Then
                        RV = False
                        Exit For
                    End If
                Next i1
        End Select
        IsNumericString = RV
    End Function
#End Region

#Region "Converting a combo box to a Boolean"
    Private Function CBBool(ByVal CB As ComboBox) As Boolean
        CBBool = String.Equals(CB.Text, "yes", StringComparison.OrdinalIgnoreCase)
    End Function
#End Region

#Region "Validate NPFP From and To Dates"
    ''' <summary>
    ''' Checks the ceased date only when scheme ceased is ticked. It must be a date, no later than
    ''' today, and within the selected tax year; for example, with 21-22 selected, 1 March 2021 is
    ''' rejected. The IsDate check must come first because the later CDate calls throw on text they
    ''' cannot parse.
    ''' </summary>
    Private Function ValidDateSC() As Boolean
        Dim RV As Boolean = False

        Dim TaxYearFrom As Date = #4/6/2020#
        Dim TaxYearTo As Date = #4/5/2021#
        If opt2122.Checked Then
            TaxYearFrom = #4/6/2021#
            TaxYearTo = #4/5/2022#
        End If


        If chkSC.Checked Then
            If Not IsDate(ceasedDate.Text) Then
                MsgBox("Please ented a date ceased.", MsgBoxStyle.Exclamation, "   Invalid Value")
                ceasedDate.Focus()
                Exit Function
            End If
        End If

        If chkSC.Checked Then
            If CDate(ceasedDate.Text) > Now.Date Then
                MsgBox("The [Date Scheme Ceased] must be today or earlier.", MsgBoxStyle.Exclamation, "   Invalid Value")
                ceasedDate.Focus()
                Exit Function
            End If
        End If

        If chkSC.Checked Then
            If (CDate(ceasedDate.Text) < TaxYearFrom) Or
               (CDate(ceasedDate.Text) > TaxYearTo) Then
                MsgBox("The [Date Scheme Ceased] must be in the selected tax year.", MsgBoxStyle.Exclamation, "   Invalid Value")
                ceasedDate.Focus()
                Exit Function
            End If
        End If

        RV = True

        ValidDateSC = RV
    End Function
#End Region

#Region "Dates that can be used in the form"
    ''' <summary>
    ''' With no-payment unticked this always passes. Otherwise both dates must parse, From must be
    ''' on or after the start of the tax year, To must be within the tax year and not after the end
    ''' of the current tax month, and From must come before To.
    ''' </summary>
    Private Function ValidNPD() As Boolean
        Dim RV As Boolean = False

        Dim TaxYearFrom As Date = #4/6/2020#
        Dim TaxYearTo As Date = #4/5/2021#
        If opt2122.Checked Then
            TaxYearFrom = #4/6/2021#
            TaxYearTo = #4/5/2022#
        End If


        ' Start of the current tax month: the 6th of this month, or of last month before the 6th.
        ' On 3 March this gives 6 February and a tmEnd of 5 March.
        Dim tmStart As Date = New DateTime(Now.Year, Now.Month, 6)
        If tmStart > Now.Date Then
            tmStart = tmStart.AddMonths(-1)
        End If
        Dim tmEnd As Date = tmStart.AddMonths(1).AddDays(-1)

        If chkNPFP.CheckState = System.Windows.Forms.CheckState.Unchecked Then
            RV = True
        Else
            ' The IsDate checks come before any comparison because the Date properties throw on
            ' incomplete text.
            If Not IsDate(NPFPFDISO) Then
                MsgBox("Please enter a valid [No Payment Made From Date] value.", MsgBoxStyle.Exclamation, "   Invalid Value")
                NPFPFDMonth.Focus()
            ElseIf Not IsDate(NPFPTDISO) Then
                MsgBox("Please enter a valid [No Payment Made To Date] value.", MsgBoxStyle.Exclamation, "   Invalid Value")
                NPFPTDMonth.Focus()
            ElseIf NPFPFDDate < TaxYearFrom Then
                MsgBox("Please make sure that the [No Payment Made From Date] is after 5th April " & CStr(Year(TaxYearFrom)) & ".", MsgBoxStyle.Exclamation, "   Invalid Values")
                NPFPFDMonth.Focus()
            ElseIf NPFPTDDate < TaxYearFrom Then
                MsgBox("Please make sure that the [No Payment Made To Date] is after 5th April " & CStr(Year(TaxYearFrom)) & ".", MsgBoxStyle.Exclamation, "   Invalid Values")
                NPFPTDMonth.Focus()
            ElseIf NPFPTDDate > TaxYearTo Then
                MsgBox("Please make sure that the [No Payment Made To Date] is on or before 5th April " & CStr(Year(TaxYearTo)) & ".", MsgBoxStyle.Exclamation, "   Invalid Values")
                NPFPTDMonth.Focus()
            ElseIf NPFPFDDate > CurrentTaxMonthEnd Then
                MsgBox("Please make sure that the [No Payment Made From Date] is before the end of the current tax month.", MsgBoxStyle.Exclamation, "   Invalid Values")
                NPFPFDMonth.Focus()
            ElseIf NPFPTDDate > CurrentTaxMonthEnd Then
                MsgBox("Please make sure that the [No payment Made To Date] is no later than the end of the current tax month.", MsgBoxStyle.Exclamation, "   Invalid Values")
                NPFPFDMonth.Focus()
            ElseIf NPFPFDDate >= NPFPTDDate Then
                MsgBox("Please make sure that the [No Payment Made From Date] is before [No Payment Made To Date].", MsgBoxStyle.Exclamation, "   Invalid Values")
            ElseIf NPFPTDDate > tmEnd Then
                MsgBox("Please make sure that the [No Payment Made From Date] is no later then the end of the current tax month.", MsgBoxStyle.Exclamation, "   Invalid Values")
            Else
                RV = True
            End If
        End If

        ValidNPD = RV
    End Function


    ''' <summary>
    ''' An empty period passes. Otherwise both dates must be given and valid, From must be exactly
    ''' the start of the next tax month, To must fall on a 5th after From, and the period can be at
    ''' most 12 months. For example, 6 April 2021 to 5 April 2022 passes, but 6 April 2021 to 5 May
    ''' 2022 fails because 5 May 2021 is later than 6 April 2021.
    ''' </summary>
    Private Function ValidPOIA() As Boolean
        Dim RV As Boolean = False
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
        ElseIf PIAFDDate < #4/6/2013# Then
            MsgBox("Please make sure that the [Period of Inactivity From Date] is after 5th April 2013.", MsgBoxStyle.Exclamation, "   Invalid Values")
            PIAFDMonth.Focus()
        ElseIf PIATDDate < #4/6/2013# Then
            MsgBox("Please make sure that the [Period Of Inactivity To Date] is after 5th April 2013.", MsgBoxStyle.Exclamation, "   Invalid Values")
            PIATDMonth.Focus()
        ElseIf PIAFDDate <> NextTaxMonth2 Then
            MsgBox("Please make sure that [Period Of Inactivity From Date] is the start of the next tax month", MsgBoxStyle.Exclamation, "   Invalid Values")
            PIAFDMonth.Focus()
        ElseIf PIAFDDate >= PIATDDate Then
            MsgBox("Please make sure that the [Period Of Inactivity From Date] is before [Period Of Inactivity To Date].", MsgBoxStyle.Exclamation, "   Invalid Values")
        ElseIf DateAndTime.Day(PIAFDDate) <> 6 Then
            MsgBox("Please make sure that the [Period Of Inactivity From Date] is the 6th of  the relevant month.", MsgBoxStyle.Exclamation, "   Invalid Values")
            PIAFDMonth.Focus()
        ElseIf DateAndTime.Day(PIATDDate) <> 5 Then
            MsgBox("Please make sure that the [Period Of Inactivity To Date] is the 5th of  the relevant month.", MsgBoxStyle.Exclamation, "   Invalid Values")
            PIATDMonth.Focus()
        ElseIf PIATDDate.AddMonths(-12) > PIAFDDate Then
            MsgBox("[Period of Inactivity] must be less than or equal to 12 months.", MsgBoxStyle.Exclamation, "   Invalid Values")
        Else
            RV = True
        End If

        ValidPOIA = RV
    End Function

#End Region

#Region "Check Questions and Declarations if necessary"
    Private Function ValidQnD(Optional ByVal Verbose As Boolean = True) As Boolean
        Dim RV As Boolean = True
        If chkFFY.Checked Or chkSC.Checked Then
            If (cbFOTPMTE.SelectedIndex < 0) OrElse
               (cbEVOBFO.SelectedIndex < 0) OrElse
               (cbPEOOUKWF30DOM.SelectedIndex < 0) OrElse
               (cbPTSE.SelectedIndex < 0) OrElse
               (cbP11DFD.SelectedIndex < 0) OrElse
               (cbServComp.SelectedIndex < 0) Then
                If Verbose Then
                    MsgBox("All of the Question and Declarations have to be answered if it is a Final Submission.", MsgBoxStyle.Exclamation, "   Missing Value")
                End If
                RV = False
            End If
        End If

        ValidQnD = RV
    End Function
#End Region

#Region "Check is have correct details for account details"
    ''' <summary>
    ''' Applies only while the bank details group is visible. Sort code must be exactly 6 digits and
    ''' account number exactly 8 digits; either may be empty here, and MissingBankAccDets then
    ''' catches a partly filled set.
    ''' </summary>
    Private Function ValidBankAccDets() As Boolean
        Dim RV As Boolean = False
        If gbBAD.Visible Then
            If Not ValidateNumberString(SortCode.Text, 6, 6, False) Then
                MsgBox("Please enter a valid [Sort Code].", MsgBoxStyle.Exclamation, "   Invalid Value")
                SortCode.Focus()
            ElseIf Not ValidateNumberString(AccNo.Text, 8, 8, False) Then
                MsgBox("Please enter a valid [Account Number].", MsgBoxStyle.Exclamation, "   Invalid Value")
                AccNo.Focus()
            ElseIf MissingBankAccDets() Then
                MsgBox("Please make sure that all the bank account details have been entered.", MsgBoxStyle.Exclamation, "   Missing Values")
            Else
                RV = True
            End If
        Else
            RV = True
        End If

        ValidBankAccDets = RV
    End Function

    ''' <summary>
    ''' No gap is reported when all four fields are empty, or when holder, account number and sort
    ''' code are all filled, so the building society reference is optional. Any other mix, such as
    ''' only a sort code, counts as missing details.
    ''' </summary>
    Public Function MissingBankAccDets() As Boolean
        Dim RV As Boolean = False
        If (AccHolder.Text = "") And (AccNo.Text = "") And (SortCode.Text = "") And (BSocRef.Text = "") Then
            RV = False
        ElseIf (AccHolder.Text <> "") And (AccNo.Text <> "") And (SortCode.Text <> "") Then
            RV = False
        Else
            RV = True
        End If
        MissingBankAccDets = RV
    End Function

    ''' <summary>
    ''' Takes the absolute values of both bounds and swaps them if they are in the wrong order, so
    ''' (8, 6) works like (6, 8). A bound of 0 fails every non-empty string. Empty text passes only
    ''' when Mand is False.
    ''' </summary>
    Private Function ValidateNumberString(ByVal S As String, ByVal Min As Integer, ByVal Max As Integer, ByVal Mand As Boolean)
        Dim RV As Boolean = False
        If (S = "") And (Not Mand) Then
            RV = True
        Else
            Dim TMin As Integer = Math.Abs(Min)
            Dim TMax As Integer = Math.Abs(Max)
            If (TMax > 0) And (TMin > 0) Then
                Dim LMin As Integer = TMin
                Dim LMax As Integer = TMax
                Dim X As Integer
                If LMin > LMax Then
                    X = LMax
                    LMax = LMin
                    LMin = X
                End If
                Dim RE As String = "^[0-9]{" & CStr(LMin) & "," & CStr(LMax) & "}$"
                If System.Text.RegularExpressions.Regex.IsMatch(S, RE) Then
                    RV = True
                End If
            End If
        End If
        ValidateNumberString = RV
    End Function

#End Region

#Region "Current Tax Year or previous tax month end date"
    Private ReadOnly Property EPSType() As String
        Get
            Dim RSD As Date = CDate(RetDate)
            Dim D As New Date(RSD.Year, RSD.Month, RSD.Day)
            Dim TYSD As New Date(RSD.Year, 4, 6)
            If D < TYSD Then
                TYSD = TYSD.AddYears(-1)
            End If
            Dim TYED As Date = TYSD.AddYears(1).AddDays(-1)
            Return Format(TYSD, "YY") & "-" & Format(TYED, "YY")
        End Get
    End Property

    ''' <summary>
    ''' Today's date, unless Properties.SERVSTAT is "1" and Properties.TIMESTAMP starts with a
    ''' yyyy-MM-dd date later than today, in which case that date is used. For example, a local date
    ''' of 1 March 2021 and a timestamp of "2021-03-02T09:00" give 2 March 2021.
    ''' </summary>
    Private ReadOnly Property CurrentDate() As Date
        Get
            Dim CD As Date = Now.Date
            If Properties.SERVSTAT = "1" Then
                Dim WidgetTS As String = Properties.TIMESTAMP
                If System.Text.RegularExpressions.Regex.IsMatch(WidgetTS, "^[0-9]{4}-[0-9]{2}-[0-9]{2}.*$") Then
                    Dim TSD As New Date(CInt(Mid(WidgetTS, 1, 4)), CInt(Mid(WidgetTS, 6, 2)), CInt(Mid(WidgetTS, 9, 2)))
                    If CD < TSD Then
                        CD = TSD
                    End If
                End If
            End If
            CurrentDate = CD
        End Get
    End Property

    ''' <summary>
    ''' Returns the 6th that follows the tax month end date, or the same month's 6th if the end date
    ''' falls before the 6th. For example, 5 July gives 6 July, and 20 July gives 6 August.
    ''' </summary>
    Private ReadOnly Property NextTaxMonth() As Date
        Get
            Dim RSD As Date = CDate(RetDate)
            Dim D As New Date(RSD.Year, RSD.Month, 6)
            If D < RSD Then
                D = D.AddMonths(1)
            End If
            NextTaxMonth = D
        End Get
    End Property

    ''' <summary>
    ''' Start of the next tax month counted from today: on 3 March this is 6 March, and from 6 March
    ''' onwards it is 6 April. ValidPOIA requires the inactivity From date to equal this value, and
    ''' chkPIA_CheckedChanged uses it as the default.
    ''' </summary>
    Private ReadOnly Property NextTaxMonth2() As Date
        Get
            Dim RSD As Date = Now.Date
            Dim D As New Date(RSD.Year, RSD.Month, 6)
            If D <= RSD Then
                D = D.AddMonths(1)
            End If
            NextTaxMonth2 = D
        End Get
    End Property

    ''' <summary>
    ''' End of the current tax month: the 5th of this month up to and including the 5th, and the 5th
    ''' of next month after that. For example, 5 March gives 5 March and 6 March gives 5 April.
    ''' </summary>
    Private ReadOnly Property CurrentTaxMonthEnd() As Date
        Get
            Dim RSD As Date = Now.Date
            Dim D As New Date(RSD.Year, RSD.Month, 5)
            If D < RSD Then
                D = D.AddMonths(1)
            End If
            CurrentTaxMonthEnd = D
        End Get
    End Property

#End Region

#End Region

    ' XML Import Stuff

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Lets the user pick a single existing .xml file, and shows a wait cursor while it is
        ' imported.
        CDGOpen.AddExtension = True
        CDGOpen.CheckFileExists = True
        CDGOpen.Multiselect = False
        CDGOpen.DefaultExt = ".xml"
        CDGOpen.Filter = "xml|*.xml"
        CDGOpen.FilterIndex = 1
        Dim dr As DialogResult = CDGOpen.ShowDialog()
        If dr = Windows.Forms.DialogResult.OK Then
            Dim FN As String = CDGOpen.FileName
            Me.Cursor = Cursors.WaitCursor
            ImportXML(FN)
            Me.Cursor = Cursors.Default
        End If
    End Sub
    Private Sub ImportXML(ByVal P As String)
        ' The flag is cleared after the Try block, so it is reset even when the import fails.
        importing = True
        Try
            Dim xmlDoc As New Xml.XmlDocument
            Dim ErrMess As String = ""
            ' LoadXMLObj is given both the full envelope path and the bare EmployerPaymentSummary
            ' root. The known "Invalid File Format" message is replaced with friendlier text,
            ' other messages are shown as they are, and an empty message gets a generic one.
            If Not ElriLor.ImportXML.LoadXMLObj(xmlDoc, P, "GovTalkMessage/Body/IRenvelope/EmployerPaymentSummary", "EmployerPaymentSummary", True, ErrMess) Then
                If ErrMess.ToUpper = "Invalid File Format".ToUpper Then
                    MsgBox("The selected xml file to be imported has an invalid format.", MsgBoxStyle.Exclamation, "Error Loading File")
                ElseIf ErrMess <> "" Then
                    MsgBox(ErrMess, MsgBoxStyle.Exclamation, "Error Loading File")
                Else
                    MsgBox("Could Not Import File", MsgBoxStyle.Exclamation, "Error Loading File")
                End If
            Else
                Dim ChkEPS As String = ""
                ' A file whose root is EmployerPaymentSummary needs no prefix; otherwise every
                ' path below is read through the full GovTalk envelope.
                If xmlDoc.SelectSingleNode("EmployerPaymentSummary") Is Nothing Then
                    ChkEPS = "GovTalkMessage/Body/IRenvelope/"
                End If
                Dim PRI As String = ""
                Dim OffRef As String = GetNode(xmlDoc, ChkEPS & "EmployerPaymentSummary/EmpRefs/OfficeNo", "T")
                Dim EmpRef As String = GetNode(xmlDoc, ChkEPS & "EmployerPaymentSummary/EmpRefs/PayeRef", "T")
                Dim sYear As String = GetNode(xmlDoc, ChkEPS & "EmployerPaymentSummary/RelatedTaxYear", "T")


                ' Only 21-22 and 20-21 change the tax year option; other years leave it as it was.
                If sYear = "21-22" Then
                    opt2122.Checked = True
                ElseIf sYear = "20-21" Then
                    opt2021.Checked = True
                End If
                ' The payroll is matched on the "office/reference" key from
                ' DataCon.PopulatePRList, whose value is parsed as the payroll ID. An unmatched
                ' file leaves the current selection.
                If OffRef <> "" And EmpRef <> "" Then
                    PRI = OffRef & "/" & EmpRef
                    Dim PRReference As Dictionary(Of String, String) = DataCon.PopulatePRList(Nothing)
                    If PRReference.ContainsKey(PRI) Then
                        Dim PRIString As String = PRReference(PRI)
                        SetComboOnID(cboPayroll, CLng(Val(PRIString)))
                    End If
                End If
                ' The no-payment box is set before its dates are loaded, because unticking it
                ' clears the dates. Ticking the inactivity box after its dates are loaded does not
                ' overwrite them, because importing is True.
                SetNode(xmlDoc, chkNPFP, ChkEPS & "EmployerPaymentSummary/NoPaymentForPeriod", "T")
                NPFPFDISO = GetNode(xmlDoc, ChkEPS & "EmployerPaymentSummary/NoPaymentDates/From", "D")
                NPFPTDISO = GetNode(xmlDoc, ChkEPS & "EmployerPaymentSummary/NoPaymentDates/To", "D")
                PIAFDISO = GetNode(xmlDoc, ChkEPS & "EmployerPaymentSummary/PeriodOfInactivity/From", "D")
                PIATDISO = GetNode(xmlDoc, ChkEPS & "EmployerPaymentSummary/PeriodOfInactivity/To", "D")
                chkPIA.Checked = PIAFDISO <> ""

                SetNode(xmlDoc, AccHolder, ChkEPS & "EmployerPaymentSummary/Account/AccountHoldersName", "T")
                SetNode(xmlDoc, AccNo, ChkEPS & "EmployerPaymentSummary/Account/AccountNo", "T")
                SetNode(xmlDoc, SortCode, ChkEPS & "EmployerPaymentSummary/Account/SortCode", "T")
                SetNode(xmlDoc, BSocRef, ChkEPS & "EmployerPaymentSummary/Account/BuildingSocRef", "T")

                Dim sMonth As String = ""
                sMonth = GetNode(xmlDoc, ChkEPS & "EmployerPaymentSummary/RecoverableAmountsYTD/TaxMonth", "T")
                ' A tax month of 1-12 sets MonthNo and derives the tax month end date as the 5th
                ' of (month + 4), wrapping into the next calendar year. For 21-22, month 1 gives 5
                ' May 2021, month 9 gives 5 January 2022, and month 12 gives 5 April 2022. Unknown
                ' years start from 2014.
                If System.Text.RegularExpressions.Regex.IsMatch(sMonth, "^([1-9]|1[0-2])$") Then
                    MonthNo.Text = sMonth
                    Dim mm As Integer = CInt(sMonth)
                    Dim yy As Integer = 2014
                    If sYear = "21-22" Then
                        yy = 2021
                    ElseIf sYear = "20-21" Then
                        yy = 2020
                    ElseIf sYear = "19-20" Then
                        yy = 2019
                    ElseIf sYear = "18-19" Then
                        yy = 2018
                    ElseIf sYear = "17-18" Then
                        yy = 2017
                    ElseIf sYear = "16-17" Then
                        yy = 2016
                    ElseIf sYear = "15-16" Then
                        yy = 2015
                    ElseIf sYear = "14-15" Then
                        yy = 2014
                    End If

                    mm = mm + 4
                    If mm > 12 Then
                        mm = mm - 12
                        yy = yy + 1
                    End If
                    Dim nd As New DateTime(yy, mm, 5)
                    RetDateDate = nd
                End If


                SetNode(xmlDoc, chkSC, ChkEPS & "EmployerPaymentSummary/FinalSubmission/BecauseSchemeCeased", "T")

                ' Read as a date, so the stored value is in yyyy-MM-dd form; a value CDate cannot
                ' parse throws, and the Catch shows its message.
                SetNode(xmlDoc, ceasedDate, ChkEPS & "EmployerPaymentSummary/FinalSubmission/DateSchemeCeased", "D")

                SetNode(xmlDoc, chkFFY, ChkEPS & "EmployerPaymentSummary/FinalSubmission/ForYear", "T")

                SetNode(xmlDoc, cbFOTPMTE, ChkEPS & "EmployerPaymentSummary/QuestionsAndDeclarations/FreeOfTaxPaymentsMadeToEmployee", "T")
                SetNode(xmlDoc, cbEVOBFO, ChkEPS & "EmployerPaymentSummary/QuestionsAndDeclarations/ExpensesVouchersOrBenefitsFromOthers", "T")
                SetNode(xmlDoc, cbPEOOUKWF30DOM, ChkEPS & "EmployerPaymentSummary/QuestionsAndDeclarations/PersonEmployedOutsideUKWorkedFor30DaysOrMore", "T")
                SetNode(xmlDoc, cbPTSE, ChkEPS & "EmployerPaymentSummary/QuestionsAndDeclarations/PayToSomeoneElse", "T")
                SetNode(xmlDoc, cbP11DFD, ChkEPS & "EmployerPaymentSummary/QuestionsAndDeclarations/P11DFormsDue", "T")
                SetNode(xmlDoc, cbServComp, ChkEPS & "EmployerPaymentSummary/QuestionsAndDeclarations/ServiceCompany", "T")
                ' Brings the enabled state of the controls in line with the check boxes just
                ' loaded.
                EnabOpts()
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Error Importing File")
        End Try
        importing = False
    End Sub

    Private Sub SetNode(ByVal D As Xml.XmlDocument, ByVal S As String, ByVal P As String, ByVal T As String)
        S = GetNode(D, P, T)
    End Sub

    ''' <summary>
    ''' Reads the node's text and puts it into the control; a missing node gives "", which empties a
    ''' text box, clears a combo selection or unticks a check box.
    ''' </summary>
    Private Sub SetNode(ByVal D As Xml.XmlDocument, ByRef C As Control, ByVal P As String, ByVal T As String)
        Dim V As String = GetNode(D, P, T)
        SetControl(C, V)
    End Sub

    Private Function SetNodeFg(ByVal D As Xml.XmlDocument, ByRef C As Control, ByVal P As String, ByVal T As String) As Boolean
        Dim V As String = GetNode(D, P, T)
        SetControl(C, V)
        Return V <> ""
    End Function

    ''' <summary>
    ''' The first letter of T picks the conversion: D reformats a date to yyyy-MM-dd, C normalises
    ''' an amount through ValidateTxtSt with up to 9 whole digits, and anything else returns the raw
    ''' text. A missing node gives "".
    ''' </summary>
    Private Function GetNode(ByVal D As Xml.XmlDocument, ByVal N As String, ByVal T As String) As String
        Dim RV As String = ""
        Dim NodeO As System.Xml.XmlNode = D.SelectSingleNode(N)
        If Not NodeO Is Nothing Then
            Select Case T.Substring(0, 1).ToUpper
                Case "D"
                    RV = Format(CDate(NodeO.InnerText), "yyyy-MM-dd")
                Case "C"
                    RV = ValidateTxtSt(NodeO.InnerText, 9)
                Case Else
                    RV = NodeO.InnerText
            End Select
        End If
        Return RV
    End Function

    ''' <summary>
    ''' Returns the amount with exactly two decimals, or "" if it breaks the IsNumericString rules.
    ''' For example, "123.5" becomes "123.50" and "123" becomes "123.00", while "0123" and "1.234"
    ''' become "".
    ''' </summary>
    Private Function ValidateTxtSt(ByVal S As String, ByRef N As Integer) As String
        ' This function validates the string in a way suitable for 999999999.99
        Dim RV As String
        If S = "" Then
            RV = S
        Else
            Dim DP As Short = CShort(InStr(1, S, ".", CompareMethod.Binary))
            Dim SPD As String
            Dim DPD As String
            If DP > 0 Then
                SPD = Mid(S, 1, DP - 1)
                DPD = Mid(S, DP + 1)
            Else
                SPD = S
                DPD = ""
            End If
            If DPD = "" Then
                DPD = "0"
            End If
            If IsNumericString(SPD, N) And IsNumericString(DPD, 2, True) Then
                RV = SPD & "." & Mid(IIf(DPD.Length = 1, DPD & "0", DPD), 1, 2) ' Saftey net
            Else
                RV = ""
            End If
        End If
        Return RV
    End Function


    ''' <summary>
    ''' Combo boxes are filled by position rather than by text: index 1 when Converters.SToB treats
    ''' the value as true, index 0 otherwise, and no selection for "". Each answer combo must
    ''' therefore keep its false-meaning item first and its true-meaning item second.
    ''' </summary>
    Private Sub SetControl(ByRef C As Control, ByVal V As String)
        If TypeOf C Is TextBox Then
            C.Text = V
        ElseIf TypeOf C Is ComboBox Then
            Dim CB As ComboBox = CType(C, ComboBox)
            If V = "" Then
                CB.SelectedIndex = -1
            ElseIf Converters.SToB(V) Then
                CB.SelectedIndex = 1
            Else
                CB.SelectedIndex = 0
            End If
        ElseIf TypeOf C Is CheckBox Then
            CType(C, CheckBox).Checked = Converters.SToB(V)
        End If
    End Sub

    Private Sub RecSSP_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub


    ''' <summary>
    ''' Fires once for each of the day, month and year boxes, so MonthNo is recalculated each time
    ''' the three parts form a valid date.
    ''' </summary>
    Private Sub RetDateTB_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdDay.TextChanged, rdMonth.TextChanged, rdYear.TextChanged
        If IsDate(RetDate) And cboPayroll.SelectedIndex > -1 Then
            Dim PR As Integer = GetItemData(cboPayroll, cboPayroll.SelectedIndex)
            LoadEPS(PR)
        End If
        If IsDate(RetDate) And Not importing Then
            Dim D As Date = RetDateDate
            ' Turns the end date into a tax month number: a day of 5 or less belongs to the month
            ' before, and April is counted as month 1. For example, 5 July gives 6 - 3 = 3; 6 July
            ' gives 4; 5 January gives 12 - 3 = 9; and 5 April gives 0, which wraps to 12.
            Dim M As Integer = D.Month
            If D.Day <= 5 Then
                M = M - 1
            End If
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

    ''' <summary>
    ''' Shared key filter for the month and year boxes of every date; ProcNbrSTB gets the text box
    ''' itself as well as the key, and a key code of 0 afterwards stops the key from being typed.
    ''' </summary>
    Private Sub MonthTB_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles rdMonth.KeyPress, rdYear.KeyPress, NPFPFDMonth.KeyPress, NPFPFDYear.KeyPress, NPFPTDMonth.KeyPress, NPFPTDYear.KeyPress, PIAFDMonth.KeyPress, PIAFDYear.KeyPress, PIATDMonth.KeyPress, PIATDYear.KeyPress
        Dim KeyAscii As Short = CShort(Asc(eventArgs.KeyChar))

        ProcNbrSTB(CType(eventSender, TextBox), KeyAscii)
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Accepts 1-12 with or without a leading zero and pads a single digit, so "4" becomes "04";
    ''' anything else, including "00" or "13", is cleared.
    ''' </summary>
    Private Sub MonthTB_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdMonth.Validated, NPFPFDMonth.Validated, NPFPTDMonth.Validated, PIAFDMonth.Validated, PIATDMonth.Validated
        Dim TB As TextBox = CType(sender, TextBox)
        If System.Text.RegularExpressions.Regex.IsMatch(TB.Text, "^([1-9]|0[1-9]|1[0-2])$") Then
            If Len(TB.Text) = 1 Then
                TB.Text = "0" & TB.Text
            End If
        Else
            TB.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Accepts a four-digit year starting with 2, or one or two digits, which are expanded to the
    ''' 2000s: "1" becomes "2001" and "21" becomes "2021". Other text, such as "1999", is cleared.
    ''' </summary>
    Private Sub YearTB_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdYear.Validated, NPFPFDYear.Validated, NPFPTDYear.Validated, PIAFDYear.Validated, PIATDYear.Validated
        Dim TB As TextBox = CType(sender, TextBox)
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

#Region "Questions and declaration boxes"
    Private Function DecAndQuests() As Boolean
        Dim RV As Boolean = True
        DecAndQuests = RV
    End Function

    Private Sub SetBoxs(ByVal frm As EPSDecReq)
        cbEVOBFO.SelectedIndex = frm.cbEVOBFO.SelectedIndex
        cbFOTPMTE.SelectedIndex = frm.cbFOTPMTE.SelectedIndex
        cbP11DFD.SelectedIndex = frm.cbP11DFD.SelectedIndex
        cbPEOOUKWF30DOM.SelectedIndex = frm.cbPEOOUKWF30DOM.SelectedIndex
        cbPTSE.SelectedIndex = frm.cbPTSE.SelectedIndex
        cbServComp.SelectedIndex = frm.cbServComp.SelectedIndex
    End Sub
    Private Sub SetRBoxs(ByVal frm As EPSDecReq)
        frm.cbEVOBFO.SelectedIndex = cbEVOBFO.SelectedIndex
        frm.cbFOTPMTE.SelectedIndex = cbFOTPMTE.SelectedIndex
        frm.cbP11DFD.SelectedIndex = cbP11DFD.SelectedIndex
        frm.cbPEOOUKWF30DOM.SelectedIndex = cbPEOOUKWF30DOM.SelectedIndex
        frm.cbPTSE.SelectedIndex = cbPTSE.SelectedIndex
        frm.cbServComp.SelectedIndex = cbServComp.SelectedIndex
    End Sub
#End Region

    ''' <summary>
    ''' Same numeric key filter for the account number and sort code boxes.
    ''' </summary>
    Private Sub BADNo_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles AccNo.KeyPress, SortCode.KeyPress
        Dim KeyAscii As Short = CShort(Asc(eventArgs.KeyChar))

        ProcNbrSTB(CType(eventSender, TextBox), KeyAscii)
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Character filter for the account holder and building society reference; ValStringSTB works
    ''' on the character, and a result with code 0 stops the key.
    ''' </summary>
    Private Sub BADStr_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles AccHolder.KeyPress, BSocRef.KeyPress
        Dim KeyAscii As Char = eventArgs.KeyChar
        ValStringSTB(KeyAscii)
        eventArgs.KeyChar = KeyAscii
        If Asc(KeyAscii) = 0 Then
            eventArgs.Handled = True
        End If
    End Sub

    Private Sub chkPIA_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkPIA.CheckedChanged
        ' Ticking the box by hand prefills the From date with the start of the next tax month, the
        ' only value ValidPOIA accepts. Unticking clears both dates, which also resets the day
        ' parts to 06 and 05.
        If chkPIA.Checked Then
            If Not importing Then PIAFDDate = NextTaxMonth2
        Else
            PIAFDISO = ""
            PIATDISO = ""
        End If
    End Sub
    ''' <summary>
    ''' Any payroll change disables View and Submit, so a file generated for the previous payroll
    ''' cannot be sent.
    ''' </summary>
    Private Sub cboPayroll_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboPayroll.SelectedIndexChanged
        DisableBtn()
    End Sub
    Private Sub DisableBtn()
        SubFileBtn.Enabled = False
        ViewFileBtn.Enabled = False
    End Sub
End Class
