' Drives a multi-page data-entry wizard that collects one employee's corrected payroll figures
' into a single cEYUData record and hands it to a cEYUImport instance before opening the EYU
' dialog. ProcessWizard loops over the Stage enum and opens one modal form per stage. Each form
' gets three delegates: a Load method copies m_Data into the controls, a Save method copies them
' back, and a Validate method calls Save first and stops at the first failing check. m_Data and
' NICPage are shared by every page and survive repeated runs until ClearWiz replaces them.
' UseTaxYearEnd, IsPforP and IsPensionData decide which fields appear and are saved.
Imports VELROLIXSubmitter.Misc
Imports AlveNia
Imports VELROLIXDataClasses

''' <summary>
''' Holds the wizard state and every page handler. The collaborator fields below are copied by
''' StartWizard into the shared Importer, into the EYU dialog, or into both, so callers must assign
''' them before starting the wizard. Nothing in the pages reads them directly.
''' </summary>
Public Class EYUWizard
  ''' <summary>
  ''' Defaults to False. When True, the first page is titled for a pensioner and the pay page keeps
  ''' only the taxable pay and tax deducted rows. The route goes straight from the pay page to the
  ''' leaving page and back, so the NI, statutory pay and partner pages are never shown.
  ''' </summary>
  Public IsPforP As Boolean = False
  ''' <summary>
  ''' Defaults to True. It decides whether StarterTyp is set to NWPEN when an employee record is
  ''' loaded. It also decides whether the leaving page shows and saves trivial commutation, flexible
  ''' drawdown and pension flag fields, and it is the index passed to the starter form's default
  ''' property.
  ''' </summary>
  Public IsPensionData As Boolean = True
  Public CDGOpen As System.Windows.Forms.OpenFileDialog
  ''' <summary>
  ''' Collaborators passed through unchanged: CDGOpen goes only to Importer, ValidateFolder and
  ''' ValidSenderDetails go only to the dialog, and the rest go to both. None of the page handlers
  ''' in this class uses them.
  ''' </summary>
  Public MoveEYU As MoveEYU
  Public SubmitStatistics As VELROLIXSubmitter.Misc.SubmitStatistics
  Public MoveReceipt As VELROLIXSubmitter.Misc.MoveReceipt
  Public NextFileName As NextFileName
  Public LoadPRData As LoadPRData
  ''' <summary>
  ''' ReqPwd and ReqSndrID are copied to the dialog in both StartWizard overloads and are not read
  ''' anywhere else in this class.
  ''' </summary>
  Public ReqPwd As Boolean
  Public ReqSndrID As Boolean
  ''' <summary>
  ''' After any run that reaches the dialog, this is first set to an empty string and then, on a
  ''' submission, to the first entry of the dialog's RecFile array. When ProcessWizard is cancelled
  ''' the dialog never opens and the previous value is left untouched.
  ''' </summary>
  Public RecFile As String
  ''' <summary>
  ''' Tax year end as a four-digit year. It is compared against 2016, 2017, 2018, 2019 and 2020
  ''' throughout to pick controls, labels, saved fields and checks. For example, a value of 2019
  ''' shows the disguised remuneration row on the pay page but not the postgraduate loan row.
  ''' </summary>
  Public UseTaxYearEnd As Integer
  ''' <summary>
  ''' Handed to the dialog as DataCon in both overloads, including the one that receives its own
  ''' DataConnection argument.
  ''' </summary>
  Public DCon As DataConnection
  Public ValidateFolder As ValidateFolder
  Public ValidSenderDetails As ValidSenderDetails
  ' These don't exist in EYA library so had to add manually
  Public fAppDataPath As String
  ''' <summary>
  ''' The f-prefixed values are copied only into Importer. The dialog takes its equivalents from
  ''' Properties instead, so the two sets of values come from separate sources.
  ''' </summary>
  Public fAPP_REF As String
  Public fIsVista As Boolean
  Public fSubTyp As String
  Public fEYUFolder As String
  Public fPRODNM As String
  Public fPRODVER As String
  Public fSetYearFlag As Boolean
  Public fCurrentTaxYearStartDate As Date

  ' To allow external program to pass in 'Data
  Protected m_Data As New cEYUData

  ' Yes really, the import code should read data from PR and is much better if within the library.
  Protected Importer As New cEYUImport

  ''' <summary>
  ''' One-based number of the NI page being edited, so the matching entry is m_Data.NIL(NICPage -
  ''' 1). ShowNextNICPage stops it at 4, ShowPrevNICPage stops it at 1, and ClearWiz resets it to 1.
  ''' </summary>
  Protected NICPage As Integer = 1

  ''' <summary>
  ''' Stores the given path in Properties.AppDataPath with one trailing backslash removed, so
  ''' "Data\" becomes "Data" and "Data" is stored unchanged. AppDataPath is the only Properties
  ''' member this class assigns; the dialog later reads the other Properties values as they already
  ''' stand.
  ''' </summary>
  Sub New(fAppDataPth As String)
    ' An empty path fails EndsWith, falls through to the Else branch and is stored as given.
    If fAppDataPth <> "" And fAppDataPth.EndsWith("\") Then
      ' Mid with a length of Len - 1 drops exactly the last character, which the condition
      ' guarantees is the backslash.
      Properties.AppDataPath = Mid(fAppDataPth, 1, Len(fAppDataPth) - 1)
    Else
      Properties.AppDataPath = fAppDataPth
    End If
  End Sub

  ''' <summary>
  ''' Runs the wizard without pre-filling anything, so the pages start from whatever m_Data already
  ''' holds. Returns True only when the dialog reports Submitted. A cancelled wizard, or a dialog
  ''' closed without submitting, returns False and keeps m_Data for the next call.
  ''' </summary>
  Public Function StartWizard() As Boolean
    Dim SubRes As Boolean = False

    ' Importer is one instance for the life of this object. It is configured here, used by the
    ' Process stage of ProcessWizard, and later handed to the dialog as ExtImporter, so the wizard
    ' and the dialog work with the same configured importer.
    Importer.CDGOpen = CDGOpen
    Importer.MoveEYU = MoveEYU
    Importer.SubmitStatistics = SubmitStatistics
    Importer.MoveReceipt = MoveReceipt
    Importer.NextFileName = NextFileName
    Importer.LoadPRData = LoadPRData
    Importer.UseTaxYearEnd = UseTaxYearEnd

    'Added these manually as wasn't in original libraru and had to add. Actual version does not exists in EYA
    Importer.AppDataPath = fAppDataPath
    Importer.APP_REF = fAPP_REF
    Importer.IsVista = fIsVista
    Importer.SubTyp = fSubTyp
    Importer.EYUFolder = fEYUFolder
    Importer.PRODNM = fPRODNM
    Importer.PRODVER = fPRODVER
    Importer.SetYearFlag = fSetYearFlag
    Importer.CurrentTaxYearStartDate = fCurrentTaxYearStartDate

    ' The wizard must get through its Process stage before the dialog opens. A False result here
    ' means the user cancelled, and the method returns False without showing anything else.
    If ProcessWizard() Then
      Dim EYU As New EYU

      EYU.ReqPwd = ReqPwd
      EYU.ReqSndrID = ReqSndrID
      EYU.ExtImporter = Importer
      EYU.UseTaxYearEnd = UseTaxYearEnd
      EYU.ValidateFolder = ValidateFolder
      EYU.DataCon = DCon
      EYU.ValidSenderDetails = ValidSenderDetails

      EYU.MoveEYU = MoveEYU
      EYU.SubmitStatistics = SubmitStatistics
      EYU.MoveReceipt = MoveReceipt
      EYU.NextFileName = NextFileName
      EYU.LoadPRData = LoadPRData

      'set invisible
      EYU.AppDataPath = Properties.AppDataPath
      ' These settings are read from Properties, not from the f-prefixed fields given to Importer
      ' above.
      EYU.APP_REF = Properties.APP_REF
      EYU.IsVista = Properties.IsVista
      EYU.SubTyp = Properties.SubTyp
      EYU.EYUFolder = Properties.EYUFolder
      EYU.PRODNM = Properties.PRODNM
      EYU.PRODVER = Properties.PRODVER
      EYU.SetYearFlag = Properties.SetYearFlag
      EYU.CurrentTaxYearStartDate = Properties.CurrentTaxYearStartDate

      EYU.ProcWizard = True
      ' Passing ProcessWizard and ClearWiz as delegates lets the dialog reopen the wizard pages
      ' over the same m_Data and reset that state through this object. The delegate types are
      ' declared at the end of the class.
      EYU.ProcessWizard = AddressOf ProcessWizard
      EYU.ClearWizard = AddressOf ClearWiz

      ' ShowDialog blocks until the dialog closes, which is why Submitted and RecFile are read
      ' only after this call.
      EYU.ShowDialog()

      RecFile = ""
      If EYU.Submitted Then
        SubRes = True
        ' Only the first receipt file name is kept, and only when the dialog supplied an array.
        If EYU.RecFile IsNot Nothing Then RecFile = EYU.RecFile(0)
        ' State is cleared only after a submission. A dialog closed without submitting keeps the
        ' entered figures, so the next StartWizard call opens with them.
        ClearWiz()
      End If
      ' A form shown with ShowDialog is not disposed when it closes, so it is disposed explicitly
      ' here.
      EYU.Dispose()
    Else
      ' cancelled
    End If

    Return SubRes
  End Function

  ''' <summary>
  ''' Variant for one known employee. It loads the record with DC.GetEmployee and copies it into
  ''' m_Data before the first page, so the employee page opens pre-filled. It then tells the dialog
  ''' to pre-select and lock the payroll given by prID. The return value follows the same rules as
  ''' the parameterless overload.
  ''' </summary>
  Public Function StartWizard(DC As DataConnection, prID As Long, empID As Long) As Boolean
    Dim SubRes As Boolean = False

    Importer.CDGOpen = CDGOpen
    Importer.MoveEYU = MoveEYU
    Importer.SubmitStatistics = SubmitStatistics
    Importer.MoveReceipt = MoveReceipt
    Importer.NextFileName = NextFileName
    Importer.LoadPRData = LoadPRData
    Importer.UseTaxYearEnd = UseTaxYearEnd

    'Added these manually as wasn't in original libraru and had to add. Actual version does not exists in EYA
    Importer.AppDataPath = fAppDataPath
    Importer.APP_REF = fAPP_REF
    Importer.IsVista = fIsVista
    Importer.SubTyp = fSubTyp
    Importer.EYUFolder = fEYUFolder
    Importer.PRODNM = fPRODNM
    Importer.PRODVER = fPRODVER
    Importer.SetYearFlag = fSetYearFlag
    Importer.CurrentTaxYearStartDate = fCurrentTaxYearStartDate


    ' DC is used only for this lookup; the dialog is still given the DCon field as its connection
    ' further down.
    Dim Emp As Employee = DC.GetEmployee(prID, empID)
    ' The Employee overload of SaveWizEmpDetails also resets StarterTyp from IsPensionData, which
    ' replaces any starter type an earlier run left in m_Data.
    SaveWizEmpDetails(Emp)

    If ProcessWizard() Then
      Dim EYU As New EYU

      EYU.ReqPwd = ReqPwd
      EYU.ReqSndrID = ReqSndrID
      EYU.ExtImporter = Importer
      EYU.UseTaxYearEnd = UseTaxYearEnd
      EYU.ValidateFolder = ValidateFolder
      EYU.DataCon = DCon
      EYU.ValidSenderDetails = ValidSenderDetails

      EYU.MoveEYU = MoveEYU
      EYU.SubmitStatistics = SubmitStatistics
      EYU.MoveReceipt = MoveReceipt
      EYU.NextFileName = NextFileName
      EYU.LoadPRData = LoadPRData

      'set invisible
      EYU.AppDataPath = Properties.AppDataPath
      EYU.APP_REF = Properties.APP_REF
      EYU.IsVista = Properties.IsVista
      EYU.SubTyp = Properties.SubTyp
      EYU.EYUFolder = Properties.EYUFolder
      EYU.PRODNM = Properties.PRODNM
      EYU.PRODVER = Properties.PRODVER
      EYU.SetYearFlag = Properties.SetYearFlag
      EYU.CurrentTaxYearStartDate = Properties.CurrentTaxYearStartDate

      ' DisablePR together with AutoSelPR set to prID makes the dialog pre-select this payroll.
      ' The other overload leaves both at the dialog's own defaults.
      EYU.DisablePR = True
      EYU.AutoSelPR = prID
      EYU.ProcWizard = True
      EYU.ProcessWizard = AddressOf ProcessWizard
      EYU.ClearWizard = AddressOf ClearWiz

      EYU.ShowDialog()

      RecFile = ""
      If EYU.Submitted Then
        SubRes = True
        If EYU.RecFile IsNot Nothing Then RecFile = EYU.RecFile(0)
        ClearWiz()
      End If
      EYU.Dispose()
    Else
      ' cancelled
    End If

    Return SubRes
  End Function
  ''' <summary>
  ''' Replaces the whole data record and returns to NI page 1. It is called after a submission and
  ''' is also exposed to the dialog through the ClearWizard delegate.
  ''' </summary>
  Protected Sub ClearWiz()
    m_Data = New cEYUData
    NICPage = 1
  End Sub

  ''' <summary>
  ''' State machine over Stage: each pass shows one modal page and maps its Direction to the next
  ''' stage. Returns True only from the Process stage, when Importer.ProcesssWizard accepts m_Data.
  ''' Leaving through Cancelled returns the function's default of False. m_Data is never reset here,
  ''' so a second run opens every page with the earlier values.
  ''' </summary>
  Protected Function ProcessWizard() As Boolean
    Dim Stg As Stage = EYUWizard.Stage.EmployeeDetails
    ' OldStg holds the stage just left. Only PartnerDets reads it, to tell whether that stage was
    ' reached going forward or going back.
    Dim OldStg As EYUWizard.Stage = EYUWizard.Stage.EmployeeDetails

    ' The loop ends as soon as a page produces Cancelled or the Process stage produces Finished.
    While Stg <> Stage.Cancelled And Stg <> Stage.Finished
      Select Case Stg
        Case Stage.Cancelled
          OldStg = Stg
          Exit Function
        Case Stage.EmployeeDetails
          ' Every visit creates a new form, so what the page displays comes entirely from its Load
          ' delegate, never from an earlier form instance.
          Dim inF As New WizEmpDets
          If IsPforP Then
            inF.Text = "   Earlier Year Update: Pensioner Details"
          Else
            inF.Text = "   Earlier Year Update: Employee Details"
          End If
          ' Each Validate method in this class calls its Save method before checking, so m_Data
          ' holds the typed entries even when validation fails and the page is shown again.
          inF.LoadData = AddressOf LoadWizEmpDetails
          inF.SaveData = AddressOf SaveWizEmpDetails
          inF.ValidateData = AddressOf ValidateWizEmpDetails
          inF.ShowDialog()
          OldStg = Stg
          Select Case inF.Direction
            ' Back on the first page has no earlier stage to go to, so it ends the wizard just
            ' like Cancel.
            Case NextStep.Back
              Stg = Stage.Cancelled
            Case NextStep.Cancelled
              Stg = Stage.Cancelled
            Case NextStep.Forward
              Stg = Stage.PayAndDeds
          End Select
          inF.Dispose()

        Case Stage.PayAndDeds
          Dim inF As New WizPayAndDeds
          SetPandDForm(inF)
          inF.LoadData = AddressOf LoadWizPnDDetails
          inF.SaveData = AddressOf SaveWizPnDDetails
          inF.ValidateData = AddressOf ValidateWizPnDDetails

          inF.ShowDialog()
          OldStg = Stg
          Select Case inF.Direction
            Case NextStep.Back
              Stg = Stage.EmployeeDetails
            Case NextStep.Cancelled
              Stg = Stage.Cancelled
            Case NextStep.Forward
              ' For IsPforP the route jumps straight to the leaving page, bypassing the NI,
              ' statutory pay and partner stages.
              If IsPforP Then
                Stg = Stage.LeavingDets
              Else
                Stg = Stage.NIConts
              End If
          End Select
          inF.Dispose()

        Case Stage.NIConts
          Dim inF As New WizNIC
          ' The NI form receives the year itself, in addition to the year-dependent layout that
          ' LoadWizNICDetails applies to it.
          inF.UseTaxYearEnd = UseTaxYearEnd
          inF.LoadData = AddressOf LoadWizNICDetails
          inF.SaveData = AddressOf SaveWizNICDetails
          inF.ValidateData = AddressOf ValidateWizNICDetails
          ' NextPage and PrevPage let the NI form move between up to four NI letter pages without
          ' leaving this stage. Both handlers validate and save the current page before switching.
          inF.NextPage = AddressOf ShowNextNICPage
          inF.PrevPage = AddressOf ShowPrevNICPage
          inF.ShowDialog()
          OldStg = Stg
          Select Case inF.Direction
            Case NextStep.Back
              Stg = Stage.PayAndDeds
            Case NextStep.Cancelled
              Stg = Stage.Cancelled
            Case NextStep.Forward
              Stg = Stage.StatPayts
          End Select
          inF.Dispose()

        Case Stage.StatPayts
          Dim inF As New WizStat
          ' The labels switch at 2016. ValidateWizStatDetails switches its message wording at the
          ' same year, so the two must stay in step.
          If UseTaxYearEnd < 2016 Then
            inF.lblOSPP.Text = "Ordinary Statutory Paternity Pay (OSPP)"
            inF.lblASPP.Text = "Additional Statutory Paternity Pay (ASPP)"
          Else
            inF.lblOSPP.Text = "Statutory Paternity Pay (SPP)"
            inF.lblASPP.Text = "Shared Parental Pay (ShPP)"
          End If
          inF.LoadData = AddressOf LoadWizStatDetails
          inF.SaveData = AddressOf SaveWizStatDetails
          inF.ValidateData = AddressOf ValidateWizStatDetails
          inF.ShowDialog()
          OldStg = Stg
          Select Case inF.Direction
            Case NextStep.Back
              Stg = Stage.NIConts
            Case NextStep.Cancelled
              Stg = Stage.Cancelled
            Case NextStep.Forward
              Stg = Stage.PartnerDets
          End Select
          inF.Dispose()

        Case Stage.PartnerDets
          ' The partner page is shown only when EtPymtASPPYTD, the adjustment on the second
          ' paternity or parental pay row, has an entry. When it is skipped, the direction of
          ' travel is kept. Example: the adjustment is blank and the user presses Back on the
          ' leaving page, so OldStg is LeavingDets and the next stage is StatPayts. Pressing
          ' Forward from the statutory page instead leads on to LeavingDets.
          If m_Data.EtPymtASPPYTD = "" Then
            If OldStg = Stage.LeavingDets Then
              ' OldStg is updated before Stg changes, so the next stage sees PartnerDets as the
              ' stage it came from.
              OldStg = Stg
              Stg = Stage.StatPayts
            Else
              OldStg = Stg
              Stg = Stage.LeavingDets
            End If
          Else

            Dim inF As New WizPtnr
            inF.LoadData = AddressOf LoadWizPtnrDetails
            inF.SaveData = AddressOf SaveWizPtnrDetails
            inF.ValidateData = AddressOf ValidateWizPtnrDetails
            inF.ShowDialog()
            OldStg = Stg
            Select Case inF.Direction
              Case NextStep.Back
                Stg = Stage.StatPayts
              Case NextStep.Cancelled
                Stg = Stage.Cancelled
              Case NextStep.Forward
                Stg = Stage.LeavingDets
            End Select
            inF.Dispose()
          End If

        Case Stage.LeavingDets
          Dim inF As New WizLeave
          inF.LoadData = AddressOf LoadWizLeaveDetails
          inF.SaveData = AddressOf SaveWizLeaveDetails
          inF.ValidateData = AddressOf ValidateWizLeaveDetails
          inF.ShowDialog()
          OldStg = Stg
          Select Case inF.Direction
            Case NextStep.Back
              ' Mirrors the forward route. IsPforP goes back to the pay page; otherwise the route
              ' goes back to PartnerDets, which may pass straight on to StatPayts when its page is
              ' skipped.
              If IsPforP Then
                Stg = Stage.PayAndDeds
              Else
                Stg = Stage.PartnerDets
              End If
            Case NextStep.Cancelled
              Stg = Stage.Cancelled
            Case NextStep.Forward
              Stg = Stage.StarterDets
          End Select
          inF.Dispose()

        Case Stage.StarterDets
          Dim inF As New WizStarter
          ' Sets the year and the IsPforP layout on the starter form before it is shown.
          SetStarterFomr(inF)
          inF.LoadData = AddressOf LoadWizStarterDetails
          inF.SaveData = AddressOf SaveWizStarterDetails
          inF.ValidateData = AddressOf ValidateWizStarterDetails
          inF.ShowDialog()
          OldStg = Stg
          Select Case inF.Direction
            Case NextStep.Back
              Stg = Stage.LeavingDets
            Case NextStep.Cancelled
              Stg = Stage.Cancelled
            Case NextStep.Forward
              Stg = Stage.Process
          End Select
          inF.Dispose()

        ' Both a False result and an exception send the user back to the starter page instead of
        ' ending the wizard. Every entry stays in m_Data and can be edited before the next
        ' attempt.
        Case Stage.Process
          Try
            ' Create and process
            If Importer.ProcesssWizard(m_Data) Then
              Stg = Stage.Finished
              ' Assigning to the function name sets the return value without leaving the method.
              ' The loop then exits because Stg is now Finished.
              ProcessWizard = True
            Else
              Stg = Stage.StarterDets
            End If
          Catch ex As Exception
            ' Only the exception's message is shown to the user; the loop then continues at the
            ' starter page.
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Error Occurred")
            Stg = Stage.StarterDets
          End Try
      End Select
    End While
  End Function

  ''' <summary>
  ''' Shows or hides pay page rows, then moves the buttons and the form's bottom edge to just below
  ''' the last visible row. strtTop is the row pitch and formOffset the space between the Next
  ''' button and the form's bottom. Example: PTaxPay at 40 and PTaxDed at 66 give a pitch of 26. A
  ''' 400-high form with NextBtn at 350 gives an offset of 50. With ASLR at 200 as the last row, the
  ''' buttons go to 226 and the height becomes 276.
  ''' </summary>
  Private Sub SetPandDForm(frm As WizPayAndDeds)
    Dim strtTop As Integer = frm.PTaxDed.Top - frm.PTaxPay.Top
    Dim formOffset As Integer = frm.Height - frm.NextBtn.Top
    ' The pensioner layout keeps only taxable pay and tax deducted, so the buttons are placed one
    ' pitch below ATaxDed.
    If IsPforP Then
      frm.Label1.Text = "Pensioner"
      frm.Label8.Visible = False
      frm.PBensTaxed.Visible = False
      frm.CBensTaxed.Visible = False
      frm.ABensTaxed.Visible = False

      frm.Label9.Visible = False
      frm.PEPCViaNPA.Visible = False
      frm.CEPCViaNPA.Visible = False
      frm.AEPCViaNPA.Visible = False

      frm.Label10.Visible = False
      frm.PEPCNotNPA.Visible = False
      frm.CEPCNotNPA.Visible = False
      frm.AEPCNotNPA.Visible = False

      frm.Label11.Visible = False
      frm.PSLR.Visible = False
      frm.CSLR.Visible = False
      frm.ASLR.Visible = False

      frm.PDRI.Visible = False
      frm.CDRI.Visible = False
      frm.ADRI.Visible = False
      frm.Label15.Visible = False

      frm.Label16.Visible = False
      frm.PPGL.Visible = False
      frm.CPGL.Visible = False
      frm.APGL.Visible = False

      frm.PDRI.Visible = False
      frm.CDRI.Visible = False
      frm.ADRI.Visible = False
      frm.Label15.Visible = False

      frm.CancelBtn.Top = frm.ATaxDed.Top + strtTop
      frm.BackBtn.Top = frm.ATaxDed.Top + strtTop
      frm.NextBtn.Top = frm.ATaxDed.Top + strtTop
      frm.Height = frm.NextBtn.Top + formOffset
    Else
      frm.Label1.Text = "Employee"
      frm.Label8.Visible = True
      frm.PBensTaxed.Visible = True
      frm.CBensTaxed.Visible = True
      frm.ABensTaxed.Visible = True

      frm.Label9.Visible = True
      frm.PEPCViaNPA.Visible = True
      frm.CEPCViaNPA.Visible = True
      frm.AEPCViaNPA.Visible = True

      frm.Label10.Visible = True
      frm.PEPCNotNPA.Visible = True
      frm.CEPCNotNPA.Visible = True
      frm.AEPCNotNPA.Visible = True

      frm.Label11.Visible = True
      frm.PSLR.Visible = True
      frm.CSLR.Visible = True
      frm.ASLR.Visible = True

      ' The postgraduate loan row appears from 2020 and the disguised remuneration row from 2019.
      ' The buttons are then placed one pitch under ADRI when that row is visible, and under ASLR
      ' otherwise.
      If UseTaxYearEnd >= 2020 Then
        frm.Label16.Visible = True
        frm.PPGL.Visible = True
        frm.CPGL.Visible = True
        frm.APGL.Visible = True
      Else
        frm.Label16.Visible = False
        frm.PPGL.Visible = False
        frm.CPGL.Visible = False
        frm.APGL.Visible = False
      End If

      If UseTaxYearEnd >= 2019 Then
        frm.PDRI.Visible = True
        frm.CDRI.Visible = True
        frm.ADRI.Visible = True
        frm.Label15.Visible = True

        frm.CancelBtn.Top = frm.ADRI.Top + strtTop
        frm.BackBtn.Top = frm.ADRI.Top + strtTop
        frm.NextBtn.Top = frm.ADRI.Top + strtTop
        frm.Height = frm.NextBtn.Top + formOffset
      Else
        frm.PDRI.Visible = False
        frm.CDRI.Visible = False
        frm.ADRI.Visible = False
        frm.Label15.Visible = False

        frm.CancelBtn.Top = frm.ASLR.Top + strtTop
        frm.BackBtn.Top = frm.ASLR.Top + strtTop
        frm.NextBtn.Top = frm.ASLR.Top + strtTop
        frm.Height = frm.NextBtn.Top + formOffset
      End If
    End If

  End Sub

  ''' <summary>
  ''' For IsPforP, hides the gb1 group and shows Label6 in its place. It then moves gbNewDets so the
  ''' original gap (strtDelta) between gb1's bottom and gbNewDets's top is kept under whichever
  ''' control now sits above it. Example: gb1 at 10 with height 100 and gbNewDets at 120 give a gap
  ''' of 10. With Label6 at 10 and height 20, gbNewDets moves up to 40.
  ''' </summary>
  Private Sub SetStarterFomr(frm As WizStarter)
    frm.UseTaxYearEnd = UseTaxYearEnd
    Dim strtDelta As Integer = frm.gbNewDets.Top - frm.gb1.Top - frm.gb1.Height
    If IsPforP Then
      frm.gb1.Visible = False
      frm.Label6.Visible = True
      frm.gbNewDets.Top = frm.Label6.Top + frm.Label6.Height + strtDelta
    Else
      frm.gb1.Visible = True
      frm.Label6.Visible = False
      frm.gbNewDets.Top = frm.gb1.Top + frm.gb1.Height + strtDelta
    End If
  End Sub

  ''' <summary>
  ''' Counts the address lines that are not blank after trimming. For example, "Line A", "", "   "
  ''' and "Line D" count as 2. The employee page uses the count to require two lines when the NI
  ''' number is empty or a foreign country is given.
  ''' </summary>
  Private ReadOnly Property NoAddLine As UInt16
    Get
      Dim res As UInt16 = 0
      Dim Val1 As UInt16 = 1
      If Trim(m_Data.EDAddLine1) <> "" Then res += Val1
      If Trim(m_Data.EDAddLine2) <> "" Then res += Val1
      If Trim(m_Data.EDAddLine3) <> "" Then res += Val1
      If Trim(m_Data.EDAddLine4) <> "" Then res += Val1

      Return res
    End Get
  End Property

  ''' <summary>
  ''' Removes spaces and upper-cases the value, then appends one space only when the result is
  ''' exactly two letters followed by six digits. Example: "ab 12 34 56" becomes "AB123456 " with a
  ''' trailing space, while "AB123456C" is returned unchanged. Both SaveWizEmpDetails overloads
  ''' store this result, so the reloaded text carries the space.
  ''' </summary>
  Private Function PRocessNINO(OldNINO As String) As String
    Dim NINO As String = UCase(Replace(OldNINO, " ", ""))
    If System.Text.RegularExpressions.Regex.IsMatch(NINO, "^[A-Z]{2}[0-9]{6}$") Then
      NINO = NINO & " "
    End If
    Return NINO
  End Function

  ''' <summary>
  ''' Fills m_Data from a stored employee record before the wizard starts. Unlike the form overload,
  ''' it also sets StarterTyp: NWPEN when IsPensionData is set, otherwise an empty string. That
  ''' value decides which branch ValidateWizStarterDetails runs.
  ''' </summary>
  Private Sub SaveWizEmpDetails(emp As Employee)
    m_Data.EtPaymentToANonIndividual = emp.PaymentToNonInd
    m_Data.EDTtl = emp.Ttl
    m_Data.EDFore1 = emp.Fore1
    m_Data.EDFore2 = emp.Fore2
    m_Data.EDInitials = emp.Initials
    m_Data.EDSur = emp.Sur
    m_Data.EDGender = emp.Gender
    m_Data.EDBirthDate = Converters.toDBDt(emp.BirthDate)
    m_Data.EDNINO = PRocessNINO(emp.NINO)
    m_Data.EtPayId = emp.PayId
    m_Data.EDPassportNumber = emp.PassportNumber
    m_Data.EDAddLine1 = emp.Line1
    m_Data.EDAddLine2 = emp.Line2
    m_Data.EDAddLine3 = emp.Line3
    m_Data.EDAddLine4 = emp.Line4
    m_Data.EDAddUKPostcode = emp.UKPostcode
    m_Data.EDAddForeignCountry = emp.ForeignCountry
    If IsPensionData Then
      m_Data.StarterTyp = "NWPEN"
    Else
      m_Data.StarterTyp = ""
    End If
  End Sub

  ''' <summary>
  ''' Copies every control on the employee page into m_Data. It serves as the form's SaveData
  ''' delegate and is also called first by ValidateWizEmpDetails. The check box is stored with CStr
  ''' of a Boolean and is later passed to Converters.SToB wherever it is tested.
  ''' </summary>
  Private Sub SaveWizEmpDetails(frm As WizEmpDets)
    m_Data.EtPaymentToANonIndividual = CStr(frm.chkPTNI.Checked)
    m_Data.EDTtl = frm.Ttl.Text
    m_Data.EDFore1 = frm.Fore1.Text
    m_Data.EDFore2 = frm.Fore2.Text
    m_Data.EDInitials = frm.Init.Text
    m_Data.EDSur = frm.Surname.Text
    m_Data.EDGender = frm.Gender
    m_Data.EDBirthDate = Converters.toDBDt(frm.DOB.Text)
    m_Data.EDNINO = PRocessNINO(frm.NINO.Text)
    m_Data.EtPayId = frm.WorkNo.Text
    m_Data.EDPassportNumber = frm.PassportNo.Text
    m_Data.EDAddLine1 = frm.Add1.Text
    m_Data.EDAddLine2 = frm.Add2.Text
    m_Data.EDAddLine3 = frm.Add3.Text
    m_Data.EDAddLine4 = frm.Add4.Text
    m_Data.EDAddUKPostcode = frm.PostCode.Text
    m_Data.EDAddForeignCountry = frm.Country.Text
  End Sub

  ''' <summary>
  ''' Checks the employee page in screen order and stops at the first failure. It shows a message
  ''' and, where one control is to blame, moves focus to it. Returns True only after every check
  ''' passes, so the wizard never moves forward from this page with an invalid record.
  ''' </summary>
  Private Function ValidateWizEmpDetails(frm As WizEmpDets) As Boolean
    SaveWizEmpDetails(frm)
    Dim Res As Boolean = False
    If Not WizardValidation.ValidTitle(m_Data.EDTtl, True) Then
      MsgBox("Please enter a valid [Title]", MsgBoxStyle.Exclamation, "   Invalid Value")
      frm.Ttl.Focus()
      Return Res
    End If

    If Not WizardValidation.ValidFore(m_Data.EDFore1, True) Then
      MsgBox("Please enter a valid [Forename 1]", MsgBoxStyle.Exclamation, "   Invalid Value")
      frm.Fore1.Focus()
      Return Res
    End If

    If Not WizardValidation.ValidFore(m_Data.EDFore2, True) Then
      MsgBox("Please enter a valid [Forename 2]", MsgBoxStyle.Exclamation, "   Invalid Value")
      frm.Fore2.Focus()
      Return Res
    End If

    If Not WizardValidation.ValidInit(m_Data.EDInitials, True) Then
      MsgBox("Please enter a valid [Initials]", MsgBoxStyle.Exclamation, "   Invalid Value")
      frm.Init.Focus()
      Return Res
    End If

    ' The forenames and initials validators are called with True, so each of those fields may be
    ' blank on its own. At least one of the three must still have text.
    If m_Data.EDFore1 = "" And m_Data.EDFore2 = "" And m_Data.EDInitials = "" Then
      MsgBox("Either the [Forenames] or the [Initials] have to be entered", MsgBoxStyle.Exclamation, "   Invalid Values")
      Return Res
    End If

    If Not WizardValidation.ValidSur(m_Data.EDSur, True) Then
      ' The message uses the surname label's own text with any asterisk removed, so the wording
      ' matches what the screen shows.
      MsgBox("Please enter a valid [" & Trim(Replace(frm.Label6.Text, "*", "")) & "]", MsgBoxStyle.Exclamation, "   Invalid Value")
      frm.Surname.Focus()
      Return Res
    End If

    If m_Data.EDGender = "" Then
      MsgBox("Please select a [Gender]", MsgBoxStyle.Exclamation, "   Invalid Value")
      Return Res
    End If

    ' The date of birth may be empty only when the payment-to-non-individual box is ticked.
    If m_Data.EDBirthDate = "" And Not Converters.SToB(m_Data.EtPaymentToANonIndividual) Then
      MsgBox("Please enter a valid [Date of Birth]", MsgBoxStyle.Exclamation, "   Invalid Value")
      frm.DOB.Focus()
      Return Res
    End If

    ' AndAlso keeps CDate from running on an empty value, which it could not convert.
    If m_Data.EDBirthDate <> "" AndAlso CDate(m_Data.EDBirthDate) > Now Then
      MsgBox("Please enter a valid [Date of Birth] that is before the current date.", MsgBoxStyle.Exclamation, "   Invalid Value")
      frm.DOB.Focus()
      Return Res
    End If

    ' Upper age bound: a birth date exactly 130 years before today is rejected, and one a day
    ' later is accepted. This check uses only the date part of Now, while the previous check
    ' compares against the full current time.
    If m_Data.EDBirthDate <> "" AndAlso CDate(m_Data.EDBirthDate) <= Now.Date.AddYears(-130) Then
      MsgBox("Please enter a valid [Date of Birth] that is no more than 130 years before the current date.", MsgBoxStyle.Exclamation, "   Invalid Value")
      frm.DOB.Focus()
      Return Res
    End If

    ' The NI number is checked after PRocessNINO has normalised it, so spacing and letter case in
    ' the typed text do not matter here.
    If Not Validation.ValidNINO(m_Data.EDNINO) Then
      MsgBox("Please enter a valid [NI Number]", MsgBoxStyle.Exclamation, "   Invalid Value")
      frm.NINO.Focus()
      Return Res
    End If

    If Not WizardValidation.ValidWorksNo(m_Data.EtPayId) Then
      MsgBox("Please enter a valid [Works Number]", MsgBoxStyle.Exclamation, "   Invalid Value")
      frm.WorkNo.Focus()
      Return Res
    End If

    If Not WizardValidation.ValidPPNo(m_Data.EDPassportNumber) Then
      MsgBox("Please enter a valid [Passport Number]", MsgBoxStyle.Exclamation, "   Invalid Value")
      frm.PassportNo.Focus()
      Return Res
    End If

    If Not WizardValidation.ValidAdd(m_Data.EDAddLine1) Then
      MsgBox("Please enter a valid [Address Line 1]", MsgBoxStyle.Exclamation, "   Invalid Value")
      frm.Add1.Focus()
      Return Res
    End If

    If Not WizardValidation.ValidAdd(m_Data.EDAddLine2) Then
      MsgBox("Please enter a valid [Address Line 2]", MsgBoxStyle.Exclamation, "   Invalid Value")
      frm.Add2.Focus()
      Return Res
    End If

    If Not WizardValidation.ValidAdd(m_Data.EDAddLine3) Then
      MsgBox("Please enter a valid [Address Line 3]", MsgBoxStyle.Exclamation, "   Invalid Value")
      frm.Add3.Focus()
      Return Res
    End If

    If Not WizardValidation.ValidAdd(m_Data.EDAddLine4) Then
      MsgBox("Please enter a valid [Address Line 4]", MsgBoxStyle.Exclamation, "   Invalid Value")
      frm.Add4.Focus()
      Return Res
    End If

    If Not WizardValidation.ValidPC(m_Data.EDAddUKPostcode) Then
      MsgBox("Please enter a valid [UK Post code]", MsgBoxStyle.Exclamation, "   Invalid Value")
      frm.PostCode.Focus()
      Return Res
    End If

    If Not WizardValidation.ValidCountry(m_Data.EDAddForeignCountry) Then
      MsgBox("Please enter a valid [Non UK Country]", MsgBoxStyle.Exclamation, "   Invalid Value")
      frm.Country.Focus()
      Return Res
    End If

    ' A UK postcode and a non-UK country cannot both be given, but either one or neither may be.
    If m_Data.EDAddUKPostcode <> "" And m_Data.EDAddForeignCountry <> "" Then
      MsgBox("Please only supply one of [UK Post Code] or [Non UK Country].", MsgBoxStyle.Exclamation, "   Invalid Value")
      Return Res
    End If

    If NoAddLine < 2 And m_Data.EDNINO = "" Then
      If Converters.SToB(m_Data.EtPaymentToANonIndividual) Then
        MsgBox("At least 2 [Address Lines] must be entered.", MsgBoxStyle.Exclamation, "   Invalid Value")
      Else
        MsgBox("At least 2 [Address Lines] must be entered if [NI Number] has not been entered.", MsgBoxStyle.Exclamation, "   Invalid Value")
      End If
      Return Res
    End If

    ' A foreign-country address also needs two lines, even when an NI number is present.
    If NoAddLine < 2 And m_Data.EDAddForeignCountry <> "" Then
      MsgBox("At least 2 [Address Lines] must be entered if [Non UK Coutry] has been supplied.", MsgBoxStyle.Exclamation, "   Invalid Value")
      Return Res
    End If


    Return True
  End Function

  ''' <summary>
  ''' Reverse of the form overload of SaveWizEmpDetails. An empty stored birth date is shown as
  ''' empty instead of being passed through Converters.FormatD.
  ''' </summary>
  Private Sub LoadWizEmpDetails(frm As WizEmpDets)
    frm.Ttl.Text = m_Data.EDTtl
    frm.Fore1.Text = m_Data.EDFore1
    frm.Fore2.Text = m_Data.EDFore2
    frm.Init.Text = m_Data.EDInitials
    frm.Surname.Text = m_Data.EDSur
    frm.Gender = m_Data.EDGender
    If m_Data.EDBirthDate = "" Then
      frm.DOB.Text = ""
    Else
      frm.DOB.Text = Converters.FormatD(m_Data.EDBirthDate)
    End If
    frm.NINO.Text = m_Data.EDNINO
    frm.WorkNo.Text = m_Data.EtPayId
    frm.PassportNo.Text = m_Data.EDPassportNumber
    frm.Add1.Text = m_Data.EDAddLine1
    frm.Add2.Text = m_Data.EDAddLine2
    frm.Add3.Text = m_Data.EDAddLine3
    frm.Add4.Text = m_Data.EDAddLine4
    frm.PostCode.Text = m_Data.EDAddUKPostcode
    frm.Country.Text = m_Data.EDAddForeignCountry
    frm.chkPTNI.Checked = Converters.SToB(m_Data.EtPaymentToANonIndividual)
  End Sub

  ''' <summary>
  ''' Saves the pay page's three columns: Prev controls into the previously submitted fields, C
  ''' controls into the correct-amount fields, and A controls into the unprefixed adjustment fields.
  ''' The tax code is upper-cased before it is stored.
  ''' </summary>
  Private Sub SaveWizPnDDetails(frm As WizPayAndDeds)
    m_Data.EtPymtTaxCode = UCase(frm.taxCode.Text)
    m_Data.EtPymtTaxCodeBasisNonCumulative = frm.W1M1
    m_Data.PrevEtPymtTaxablePay = frm.PTaxPay.Text
    m_Data.PrevEtPymtTaxDeductedOrRefunded = frm.PTaxDed.Text
    m_Data.PrevEtPymtBenefitsTaxedViaPayroll = frm.PBensTaxed.Text
    m_Data.PrevEtPymtEmpeePenContribnsPaid = frm.PEPCViaNPA.Text
    m_Data.PrevEtPymtEmpeePenContribnsNotPaid = frm.PEPCNotNPA.Text
    m_Data.PrevEtPymtStudentLoanRecovered = frm.PSLR.Text
    m_Data.CurrEtPymtTaxablePay = frm.CTaxPay.Text
    m_Data.CurrEtPymtTaxDeductedOrRefunded = frm.CTaxDed.Text
    m_Data.CurrEtPymtBenefitsTaxedViaPayroll = frm.CBensTaxed.Text
    m_Data.CurrEtPymtEmpeePenContribnsPaid = frm.CEPCViaNPA.Text
    m_Data.CurrEtPymtEmpeePenContribnsNotPaid = frm.CEPCNotNPA.Text
    m_Data.CurrEtPymtStudentLoanRecovered = frm.CSLR.Text
    m_Data.EtPymtTaxablePay = frm.ATaxPay.Text
    m_Data.EtPymtTaxDeductedOrRefunded = frm.ATaxDed.Text
    m_Data.EtPymtBenefitsTaxedViaPayroll = frm.ABensTaxed.Text
    m_Data.EtPymtEmpeePenContribnsPaid = frm.AEPCViaNPA.Text
    m_Data.EtPymtEmpeePenContribnsNotPaid = frm.AEPCNotNPA.Text
    m_Data.EtPymtStudentLoanRecovered = frm.ASLR.Text

    ' The tax regime is written only from 2017; earlier years leave the stored value untouched.
    ' From 2020 the Welsh box takes priority, so the result is C, then S, then empty.
    If UseTaxYearEnd >= 2017 Then
      If UseTaxYearEnd >= 2020 And frm.chkWelshTR.Checked Then
        m_Data.TaxRegime = "C"
      ElseIf frm.chkScotTR.Checked Then
        m_Data.TaxRegime = "S"
      Else
        m_Data.TaxRegime = ""
      End If
    End If

    ' Rows that the year does not use are blanked rather than left alone, so m_Data holds no
    ' values for rows the pay page hides.
    If UseTaxYearEnd >= 2019 Then
      m_Data.PrevDRIncome = Converters.FormatC(frm.PDRI.Text)
      m_Data.CurrDRIncome = Converters.FormatC(frm.CDRI.Text)
      m_Data.DRIncome = Converters.FormatC(frm.ADRI.Text)
    Else
      m_Data.PrevDRIncome = ""
      m_Data.CurrDRIncome = ""
      m_Data.DRIncome = ""
    End If

    If UseTaxYearEnd >= 2020 Then
      m_Data.PrevPostGrad = Converters.FormatC(frm.PPGL.Text)
      m_Data.CurrPostGrad = Converters.FormatC(frm.CPGL.Text)
      m_Data.PostGrad = Converters.FormatC(frm.APGL.Text)
    Else
      m_Data.PrevPostGrad = ""
      m_Data.CurrPostGrad = ""
      m_Data.PostGrad = ""
    End If
  End Sub

  ''' <summary>
  ''' Validates the pay page row by row. For each row, the previous and correct amounts use the
  ''' pence check and the adjustment uses the N variant. An adjustment is required whenever a
  ''' correct amount is given, and ValidAmt then requires adjustment = correct - previous. The
  ''' student loan row uses the pound variants. The rows added in later years are checked afterwards
  ''' by ValidPnD2019 and ValidPnD2020.
  ''' </summary>
  Private Function ValidateWizPnDDetails(frm As WizPayAndDeds) As Boolean
    SaveWizPnDDetails(frm)
    Dim Res As Boolean = False

    If m_Data.EtPymtTaxCode = "" Then
      MsgBox("Please enter a valid [Final Tax Code].", MsgBoxStyle.Exclamation, "   Invalid Value")
      frm.taxCode.Focus()
      Return Res
    End If

    ' The Scottish regime is passed as S when its box is ticked; the Welsh box plays no part in
    ' this check.
    If Not Validation.ValidTaxCode(m_Data.EtPymtTaxCode, UseTaxYearEnd, Misc.IIf(frm.chkScotTR.Checked, "S", "")) Then
      MsgBox("Please enter a valid [Final Tax Code].", MsgBoxStyle.Exclamation, "   Invalid Value")
      frm.taxCode.Focus()
      Return Res
    End If

    ' The week 1/month 1 choice comes from the form and must be answered one way or the other; an
    ' empty value means nothing was chosen.
    If m_Data.EtPymtTaxCodeBasisNonCumulative = "" Then
      MsgBox("Please select whether or not the [Final Tax Code] was on a week 1/month 1 basis.", MsgBoxStyle.Exclamation, "   Invalid Value")
      Return Res
    End If

    If Not Validation.ValidAmtPence(m_Data.PrevEtPymtTaxablePay, 9) Then
      MsgBox("Please enter a valid Taxable Pay [previously submitted] amount.", MsgBoxStyle.Exclamation, "   Invalid Value")
      frm.PTaxPay.Focus()
      Return Res
    End If

    If Not Validation.ValidAmtPence(m_Data.CurrEtPymtTaxablePay, 9) Then
      MsgBox("Please enter a valid Taxable Pay [correct amount] amount.", MsgBoxStyle.Exclamation, "   Invalid Value")
      frm.CTaxPay.Focus()
      Return Res
    End If

    If Not Validation.ValidAmtPenceN(m_Data.EtPymtTaxablePay, 9) Then
      MsgBox("Please enter a valid Taxable Pay [adjustment] amount.", MsgBoxStyle.Exclamation, "   Invalid Value")
      frm.ATaxPay.Focus()
      Return Res
    End If

    ' A correct amount with a blank adjustment is rejected here, before the arithmetic check runs.
    If m_Data.CurrEtPymtTaxablePay <> "" And m_Data.EtPymtTaxablePay = "" Then
      MsgBox("The Taxable Pay [adjustment] amount needs to be entered if the [correct amount] has been entered.", MsgBoxStyle.Exclamation, "   Invalid Value")
      frm.ATaxPay.Focus()
      Return Res
    End If

    If Not ValidAmt(m_Data.PrevEtPymtTaxablePay, m_Data.CurrEtPymtTaxablePay, m_Data.EtPymtTaxablePay) Then
      MsgBox("The Taxable Pay [adjustment] amount should equal the [correct amount] minus the [previously submitted amount].", MsgBoxStyle.Exclamation, "   Invalid Value")
      Return Res
    End If

    If Not Validation.ValidAmtPence(m_Data.PrevEtPymtTaxDeductedOrRefunded, 9) Then
      MsgBox("Please enter a valid Tax Deducted [previously submitted] amount.", MsgBoxStyle.Exclamation, "   Invalid Value")
      frm.PTaxDed.Focus()
      Return Res
    End If

    If Not Validation.ValidAmtPence(m_Data.CurrEtPymtTaxDeductedOrRefunded, 9) Then
      MsgBox("Please enter a valid Tax Deducted [correct amount] amount.", MsgBoxStyle.Exclamation, "   Invalid Value")
      frm.CTaxDed.Focus()
      Return Res
    End If

    If Not Validation.ValidAmtPenceN(m_Data.EtPymtTaxDeductedOrRefunded, 9) Then
      MsgBox("Please enter a valid Tax Deducted [adjustment] amount.", MsgBoxStyle.Exclamation, "   Invalid Value")
      frm.ATaxDed.Focus()
      Return Res
    End If

    If m_Data.CurrEtPymtTaxDeductedOrRefunded <> "" And m_Data.EtPymtTaxDeductedOrRefunded = "" Then
      MsgBox("The Tax Deducted [adjustment] amount needs to be entered if the [correct amount] has been entered.", MsgBoxStyle.Exclamation, "   Invalid Value")
      frm.ATaxDed.Focus()
      Return Res
    End If

    If Not ValidAmt(m_Data.PrevEtPymtTaxDeductedOrRefunded, m_Data.CurrEtPymtTaxDeductedOrRefunded, m_Data.EtPymtTaxDeductedOrRefunded) Then
      MsgBox("The Tax Deducted [adjustment] amount should equal the [correct amount] minus the [previously submitted amount].", MsgBoxStyle.Exclamation, "   Invalid Value")
      Return Res
    End If

    If Not Validation.ValidAmtPence(m_Data.PrevEtPymtBenefitsTaxedViaPayroll, 9) Then
      MsgBox("Please enter a valid Benefits Taxed via Payroll [previously submitted] amount.", MsgBoxStyle.Exclamation, "   Invalid Value")
      frm.PBensTaxed.Focus()
      Return Res
    End If

    If Not Validation.ValidAmtPence(m_Data.CurrEtPymtBenefitsTaxedViaPayroll, 9) Then
      MsgBox("Please enter a valid Benefits Taxed via Payroll [correct amount] amount.", MsgBoxStyle.Exclamation, "   Invalid Value")
      frm.CBensTaxed.Focus()
      Return Res
    End If

    If Not Validation.ValidAmtPenceN(m_Data.EtPymtBenefitsTaxedViaPayroll, 9) Then
      MsgBox("Please enter a valid Benefits Taxed via Payroll [adjustment] amount.", MsgBoxStyle.Exclamation, "   Invalid Value")
      frm.ABensTaxed.Focus()
      Return Res
    End If

    If m_Data.CurrEtPymtBenefitsTaxedViaPayroll <> "" And m_Data.EtPymtBenefitsTaxedViaPayroll = "" Then
      MsgBox("The Benefits Taxed via Payroll [adjustment] amount needs to be entered if the [correct amount] has been entered.", MsgBoxStyle.Exclamation, "   Invalid Value")
      frm.ABensTaxed.Focus()
      Return Res
    End If

    If Not ValidAmt(m_Data.PrevEtPymtBenefitsTaxedViaPayroll, m_Data.CurrEtPymtBenefitsTaxedViaPayroll, m_Data.EtPymtBenefitsTaxedViaPayroll) Then
      MsgBox("The Benefits Taxed via Payroll [adjustment] amount should equal the [correct amount] minus the [previously submitted amount].", MsgBoxStyle.Exclamation, "   Invalid Value")
      Return Res
    End If

    If Not Validation.ValidAmtPence(m_Data.PrevEtPymtEmpeePenContribnsPaid, 9) Then
      MsgBox("Please enter a valid Employee pension contributions paid via ""net pay arrangements"" [previously submitted] amount.", MsgBoxStyle.Exclamation, "   Invalid Value")
      frm.PEPCViaNPA.Focus()
      Return Res
    End If

    If Not Validation.ValidAmtPence(m_Data.CurrEtPymtEmpeePenContribnsPaid, 9) Then
      MsgBox("Please enter a valid Employee pension contributions paid via ""net pay arrangements"" [correct amount] amount.", MsgBoxStyle.Exclamation, "   Invalid Value")
      frm.CEPCViaNPA.Focus()
      Return Res
    End If

    If Not Validation.ValidAmtPenceN(m_Data.EtPymtEmpeePenContribnsPaid, 9) Then
      MsgBox("Please enter a valid Employee pension contributions paid via ""net pay arrangements"" [adjustment] amount.", MsgBoxStyle.Exclamation, "   Invalid Value")
      frm.AEPCViaNPA.Focus()
      Return Res
    End If

    If m_Data.CurrEtPymtEmpeePenContribnsPaid <> "" And m_Data.EtPymtEmpeePenContribnsPaid = "" Then
      MsgBox("The Employee pension contributions paid via ""net pay arrangements"" [adjustment] amount needs to be entered if the [correct amount] has been entered.", MsgBoxStyle.Exclamation, "   Invalid Value")
      frm.AEPCViaNPA.Focus()
      Return Res
    End If

    If Not ValidAmt(m_Data.PrevEtPymtEmpeePenContribnsPaid, m_Data.CurrEtPymtEmpeePenContribnsPaid, m_Data.EtPymtEmpeePenContribnsPaid) Then
      MsgBox("The Employee pension contributions paid via ""net pay arrangements"" [adjustment] amount should equal the [correct amount] minus the [previously submitted amount].", MsgBoxStyle.Exclamation, "   Invalid Value")
      Return Res
    End If

    If Not Validation.ValidAmtPence(m_Data.PrevEtPymtEmpeePenContribnsNotPaid, 9) Then
      MsgBox("Please enter a valid Employee pension contributions not paid via ""net pay arrangements"" [previously submitted] amount.", MsgBoxStyle.Exclamation, "   Invalid Value")
      frm.PEPCNotNPA.Focus()
      Return Res
    End If

    If Not Validation.ValidAmtPence(m_Data.CurrEtPymtEmpeePenContribnsNotPaid, 9) Then
      MsgBox("Please enter a valid Employee pension contributions not paid via ""net pay arrangements"" [correct amount] amount.", MsgBoxStyle.Exclamation, "   Invalid Value")
      frm.CEPCNotNPA.Focus()
      Return Res
    End If

    If Not Validation.ValidAmtPenceN(m_Data.EtPymtEmpeePenContribnsNotPaid, 9) Then
      MsgBox("Please enter a valid Employee pension contributions not paid via ""net pay arrangements"" [adjustment] amount.", MsgBoxStyle.Exclamation, "   Invalid Value")
      frm.AEPCNotNPA.Focus()
      Return Res
    End If

    If m_Data.CurrEtPymtEmpeePenContribnsNotPaid <> "" And m_Data.EtPymtEmpeePenContribnsNotPaid = "" Then
      MsgBox("The Employee pension contributions not paid via ""net pay arrangements"" [adjustment] amount needs to be entered if the [correct amount] has been entered.", MsgBoxStyle.Exclamation, "   Invalid Value")
      frm.AEPCNotNPA.Focus()
      Return Res
    End If

    If Not ValidAmt(m_Data.PrevEtPymtEmpeePenContribnsNotPaid, m_Data.CurrEtPymtEmpeePenContribnsNotPaid, m_Data.EtPymtEmpeePenContribnsNotPaid) Then
      MsgBox("The Employee pension contributions not paid via ""net pay arrangements"" [adjustment] amount should equal the [correct amount] minus the [previously submitted amount].", MsgBoxStyle.Exclamation, "   Invalid Value")
      Return Res
    End If

    ' Student loan rows use the whole-pound checks where every other pay row uses pence.
    If Not Validation.ValidAmtPound(m_Data.PrevEtPymtStudentLoanRecovered, 9) Then
      MsgBox("Please enter a valid Student Loan Repayments [previously submitted] amount.  This must be in whole pounds only.", MsgBoxStyle.Exclamation, "   Invalid Value")
      frm.PSLR.Focus()
      Return Res
    End If

    If Not Validation.ValidAmtPound(m_Data.CurrEtPymtStudentLoanRecovered, 9) Then
      MsgBox("Please enter a valid Student Loan Repayments [correct amount] amount.  This must be in whole pounds only.", MsgBoxStyle.Exclamation, "   Invalid Value")
      frm.CSLR.Focus()
      Return Res
    End If

    If Not Validation.ValidAmtPoundN(m_Data.EtPymtStudentLoanRecovered, 9) Then
      MsgBox("Please enter a valid Student Loan Repayments [adjustment] amount.  This must be in whole pounds only.", MsgBoxStyle.Exclamation, "   Invalid Value")
      frm.ASLR.Focus()
      Return Res
    End If

    If m_Data.CurrEtPymtStudentLoanRecovered <> "" And m_Data.EtPymtStudentLoanRecovered = "" Then
      MsgBox("The Student Loan Repayments [adjustment] amount needs to be entered if the [correct amount] has been entered.", MsgBoxStyle.Exclamation, "   Invalid Value")
      frm.ASLR.Focus()
      Return Res
    End If

    If Not ValidAmt(m_Data.PrevEtPymtStudentLoanRecovered, m_Data.CurrEtPymtStudentLoanRecovered, m_Data.EtPymtStudentLoanRecovered) Then
      MsgBox("The Student Loan Repayments [adjustment] amount should equal the [correct amount] minus the [previously submitted amount].", MsgBoxStyle.Exclamation, "   Invalid Value")
      Return Res
    End If

    ' OrElse stops at the first failing group, so only one message appears. Each helper returns
    ' True for years before its own threshold.
    If Not ValidPnD2019(frm) OrElse Not ValidPnD2020(frm) Then
      Return False
    End If
    Return True
  End Function

  ''' <summary>
  ''' Checks the disguised remuneration rows, but only from 2019. res starts True so earlier years
  ''' pass without any checks. Inside the year branch it is set to False and becomes True again only
  ''' after every check passes.
  ''' </summary>
  Private Function ValidPnD2019(frm As WizPayAndDeds) As Boolean
    Dim res As Boolean = True
    If UseTaxYearEnd >= 2019 Then
      res = False
      If Not Validation.ValidAmtPence(m_Data.PrevDRIncome, 9) Then
        MsgBox("Please enter a valid Disguised Remuneration Income [previously submitted] amount.", MsgBoxStyle.Exclamation, "   Invalid Value")
        frm.PDRI.Focus()
        Return res
      End If

      If Not Validation.ValidAmtPence(m_Data.CurrDRIncome, 9) Then
        MsgBox("Please enter a valid Disguised Remuneration Income [correct amount] amount.", MsgBoxStyle.Exclamation, "   Invalid Value")
        frm.CDRI.Focus()
        Return res
      End If

      If Not Validation.ValidAmtPenceN(m_Data.DRIncome, 9) Then
        MsgBox("Please enter a valid Disguised Remuneration Income [adjustment] amount.  This must be in whole pounds only.", MsgBoxStyle.Exclamation, "   Invalid Value")
        frm.ADRI.Focus()
        Return res
      End If

      If m_Data.CurrDRIncome <> "" And m_Data.DRIncome = "" Then
        MsgBox("The Disguised Remuneration Income [adjustment] amount needs to be entered if the [correct amount] has been entered.", MsgBoxStyle.Exclamation, "   Invalid Value")
        frm.ADRI.Focus()
        Return res
      End If

      If Not ValidAmt(m_Data.PrevDRIncome, m_Data.CurrDRIncome, m_Data.DRIncome) Then
        MsgBox("The Disguised Remuneration Income [adjustment] amount should equal the [correct amount] minus the [previously submitted amount].", MsgBoxStyle.Exclamation, "   Invalid Value")
        Return res
      End If
      res = True
    End If

    Return res
  End Function

  ''' <summary>
  ''' Same pattern for the postgraduate loan rows from 2020: earlier years return True at once,
  ''' later years return True only when all five checks pass.
  ''' </summary>
  Private Function ValidPnD2020(frm As WizPayAndDeds) As Boolean
    Dim res As Boolean = True
    If UseTaxYearEnd >= 2020 Then
      res = False
      If Not Validation.ValidAmtPence(m_Data.PrevPostGrad, 9) Then
        MsgBox("Please enter a valid Postgraduation Loan Repayments [previously submitted] amount.", MsgBoxStyle.Exclamation, "   Invalid Value")
        frm.PPGL.Focus()
        Return res
      End If

      If Not Validation.ValidAmtPence(m_Data.CurrPostGrad, 9) Then
        MsgBox("Please enter a valid Postgraduation Loan Repayments [correct amount] amount.", MsgBoxStyle.Exclamation, "   Invalid Value")
        frm.CPGL.Focus()
        Return res
      End If

      If Not Validation.ValidAmtPenceN(m_Data.PostGrad, 9) Then
        MsgBox("Please enter a valid Postgraduation Loan Repayments [adjustment] amount.  This must be in whole pounds only.", MsgBoxStyle.Exclamation, "   Invalid Value")
        frm.APGL.Focus()
        Return res
      End If

      If m_Data.CurrPostGrad <> "" And m_Data.PostGrad = "" Then
        MsgBox("The Postgraduation Loan Repayments [adjustment] amount needs to be entered if the [correct amount] has been entered.", MsgBoxStyle.Exclamation, "   Invalid Value")
        frm.APGL.Focus()
        Return res
      End If

      If Not ValidAmt(m_Data.PrevPostGrad, m_Data.CurrPostGrad, m_Data.PostGrad) Then
        MsgBox("The Postgraduation Loan Repayments [adjustment] amount should equal the [correct amount] minus the [previously submitted amount].", MsgBoxStyle.Exclamation, "   Invalid Value")
        Return res
      End If
      res = True
    End If

    Return res
  End Function

  ''' <summary>
  ''' Fills the pay page from m_Data, formatting amounts with Converters.FormatC. The Welsh box is
  ''' hidden first and shown again only from 2020; the Scottish box is shown from 2017. Because
  ''' SaveWizPnDDetails stores C in preference to S, a ticked Welsh box reloads ticked with the
  ''' Scottish box clear.
  ''' </summary>
  Private Sub LoadWizPnDDetails(frm As WizPayAndDeds)
    frm.empName.Text = m_Data.EmployeeName
    frm.workNo.Text = m_Data.EtPayId
    frm.taxCode.Text = m_Data.EtPymtTaxCode
    frm.W1M1 = m_Data.EtPymtTaxCodeBasisNonCumulative

    frm.PTaxPay.Text = Converters.FormatC(m_Data.PrevEtPymtTaxablePay)
    frm.PTaxDed.Text = Converters.FormatC(m_Data.PrevEtPymtTaxDeductedOrRefunded)
    frm.PBensTaxed.Text = Converters.FormatC(m_Data.PrevEtPymtBenefitsTaxedViaPayroll)
    frm.PEPCViaNPA.Text = Converters.FormatC(m_Data.PrevEtPymtEmpeePenContribnsPaid)
    frm.PEPCNotNPA.Text = Converters.FormatC(m_Data.PrevEtPymtEmpeePenContribnsNotPaid)
    frm.PSLR.Text = Converters.FormatC(m_Data.PrevEtPymtStudentLoanRecovered)

    frm.CTaxPay.Text = Converters.FormatC(m_Data.CurrEtPymtTaxablePay)
    frm.CTaxDed.Text = Converters.FormatC(m_Data.CurrEtPymtTaxDeductedOrRefunded)
    frm.CBensTaxed.Text = Converters.FormatC(m_Data.CurrEtPymtBenefitsTaxedViaPayroll)
    frm.CEPCViaNPA.Text = Converters.FormatC(m_Data.CurrEtPymtEmpeePenContribnsPaid)
    frm.CEPCNotNPA.Text = Converters.FormatC(m_Data.CurrEtPymtEmpeePenContribnsNotPaid)
    frm.CSLR.Text = Converters.FormatC(m_Data.CurrEtPymtStudentLoanRecovered)

    frm.ATaxPay.Text = Converters.FormatC(m_Data.EtPymtTaxablePay)
    frm.ATaxDed.Text = Converters.FormatC(m_Data.EtPymtTaxDeductedOrRefunded)
    frm.ABensTaxed.Text = Converters.FormatC(m_Data.EtPymtBenefitsTaxedViaPayroll)
    frm.AEPCViaNPA.Text = Converters.FormatC(m_Data.EtPymtEmpeePenContribnsPaid)
    frm.AEPCNotNPA.Text = Converters.FormatC(m_Data.EtPymtEmpeePenContribnsNotPaid)
    frm.ASLR.Text = Converters.FormatC(m_Data.EtPymtStudentLoanRecovered)

    frm.chkWelshTR.Visible = False
    If UseTaxYearEnd >= 2020 Then
      Dim chckWTR As Boolean = False
      If UCase(m_Data.TaxRegime) = "C" Then
        chckWTR = True
      End If
      frm.chkWelshTR.Checked = chckWTR
      frm.chkWelshTR.Visible = True
    End If

    If UseTaxYearEnd >= 2017 Then
      Dim chckSTR As Boolean = False
      If UCase(m_Data.TaxRegime) = "S" Then
        chckSTR = True
      End If
      frm.chkScotTR.Checked = chckSTR
      frm.chkScotTR.Visible = True
    Else
      frm.chkScotTR.Visible = False
    End If

    ' The year-gated rows are filled under the same thresholds that SetPandDForm uses to make them
    ' visible.
    If UseTaxYearEnd >= 2019 Then
      frm.PDRI.Text = Converters.FormatC(m_Data.PrevDRIncome)
      frm.CDRI.Text = Converters.FormatC(m_Data.CurrDRIncome)
      frm.ADRI.Text = Converters.FormatC(m_Data.DRIncome)
    End If

    If UseTaxYearEnd >= 2020 Then
      frm.PPGL.Text = Converters.FormatC(m_Data.PrevPostGrad)
      frm.CPGL.Text = Converters.FormatC(m_Data.CurrPostGrad)
      frm.APGL.Text = Converters.FormatC(m_Data.PostGrad)
    End If
  End Sub

  ''' <summary>
  ''' Writes the NI page into the NIL entry for the current page. ChekcNIL is called first, as in
  ''' LoadWizNICDetails, before the collection is indexed with NICPage - 1.
  ''' </summary>
  Private Sub SaveWizNICDetails(frm As WizNIC)
    m_Data.ChekcNIL()
    With m_Data.NIL(NICPage - 1)
      .EtNILnVNIletter = frm.NILetter
      ' SCON and the two UAP bands are stored only up to 2016, and the PT to UEL band only from
      ' 2017. This matches the controls LoadWizNICDetails shows for each year.
      If UseTaxYearEnd <= 2016 Then .ETNILnVSCON = frm.SCON.Text
      .PrevEtNILnVAtLEL = frm.PtoLEL.Text
      .CurrEtNILnVAtLEL = frm.CtoLEL.Text
      .EtNILnVAtLEL = frm.AtoLEL.Text
      .PrevEtNILnVLELtoPT = frm.PAboveLEL.Text
      .CurrEtNILnVLELtoPT = frm.CAboveLEL.Text
      .EtNILnVLELtoPT = frm.AAboveLEL.Text

      If UseTaxYearEnd <= 2016 Then
        .PrevEtNILnVPTtoUAP = frm.PPTtoUAP.Text
        .CurrEtNILnVPTtoUAP = frm.CPTtoUAP.Text
        .EtNILnVPTtoUAP = frm.APTtoUAP.Text
        .PrevEtNILnVUAPtoUEL = frm.PUAPtoUEL.Text
        .CurrEtNILnVUAPtoUEL = frm.CUAPtoUEL.Text
        .EtNILnVUAPtoUEL = frm.AUAPtoUEL.Text
      End If

      If UseTaxYearEnd >= 2017 Then
        .PrevEtNILnVPTtoUEL = frm.PPTtoUEL.Text
        .CurrEtNILnVPTtoUEL = frm.CPTtoUEL.Text
        .EtNILnVPTtoUEL = frm.APTtoUEL.Text
      End If

      .PrevEtNILnVTotalEmpNIC = frm.PEmperNI.Text
      .CurrEtNILnVTotalEmpNIC = frm.CEmperNI.Text
      .EtNILnVTotalEmpNIC = frm.AEmperNI.Text
      .PrevEtNILnVEmpeeContribns = frm.PEmpeeNI.Text
      .CurrEtNILnVEmpeeContribns = frm.CEmpeeNI.Text
      .EtNILnVEmpeeContribns = frm.AEmpeeNI.Text
      .EtNILnVGEForNICsYTD = frm.AGE.Text
      .PrevEtNILnVGEForNICsYTD = frm.PGE.Text
      .CurrEtNILnVGEForNICsYTD = frm.CGE.Text
      ' The refund choice is kept only when the employee contributions adjustment is negative. For
      ' example, -12.50 keeps the form's choice, while 0 or 5.00 stores an empty string.
      ' ValidateWizNICDetails tests the same sign.
      If Converters.CDecS(.EtNILnVEmpeeContribns) < 0 Then
        .EtNILnVNICRefund = frm.NICRefunded
      Else
        .EtNILnVNICRefund = ""
      End If
    End With
  End Sub


  ''' <summary>
  ''' Validates the current NI page, plus a letter-uniqueness check across all pages. A page whose
  ''' entry reports IsBlank passes at once, so an extra empty page added by ShowNextNICPage does not
  ''' stop the user leaving the stage. The rest follows the previous/correct/adjustment pattern of
  ''' the pay page, with bands gated by year.
  ''' </summary>
  Private Function ValidateWizNICDetails(frm As WizNIC) As Boolean
    SaveWizNICDetails(frm)
    Dim Res As Boolean = False
    With m_Data.NIL(NICPage - 1)
      If .IsBlank Then
        Return True
      End If

      If .EtNILnVNIletter = "" Then
        MsgBox("Please select a [NI Letter]", MsgBoxStyle.Exclamation, "   Invalid Value")
        frm.cboNILtr.Focus()
        Return Res
      End If

      ' Validation.ValidMaleNIL decides from the gender, letter and year together; the message
      ' names the letters it reports.
      If Not Validation.ValidMaleNIL(m_Data.EDGender, .EtNILnVNIletter, UseTaxYearEnd) Then
        MsgBox("The [NI letter] field cannot be B, E, O or T if the employee is male.", MsgBoxStyle.Exclamation, "   Invalid Value")
        Return Res
      End If

      ' A SCON is format-checked only when one is present. Whether one is required is decided
      ' separately below.
      If .ETNILnVSCON <> "" Then
        If Not Validation.ValidSCON(.ETNILnVSCON) Then
          MsgBox("Please enter a valid [SCON]", MsgBoxStyle.Exclamation, "   Invalid Value")
          frm.SCON.Focus()
          Return Res
        End If
      End If

      ' RequiredSCON reports when the chosen letter needs a SCON that is missing. The message
      ' wording depends on whether the year is 2016 or later.
      If Validation.RequiredSCON(.ETNILnVSCON, .EtNILnVNIletter, UseTaxYearEnd) Then
        If UseTaxYearEnd >= 2016 Then
          MsgBox("There must be an entry in [SCON] if [NILetter] is one of 'D', 'E', 'I', 'K', 'L', 'N', 'O' or 'V'. If you do not know the relevant SCON you can find it on your Employer's Contracting-out Certificate or by contacting your Pension Scheme Provider.", MsgBoxStyle.Exclamation, "   Invalid Value")
        Else
          MsgBox("There must be an entry in [SCON] if [NILETTER] is one of 'D', 'E', 'L', 'N', 'O'. Please check. If the SCON is not yet known please enter S2769999P - This will be valid on a temporary basis so please contact your pension scheme administrator to obtain the correct SCON.", MsgBoxStyle.Exclamation, "   Invalid Value")
        End If
        frm.SCON.Focus()
        Return Res
      End If

      ' From 2016 this one SCON value is refused. It is read from the form's text, upper-cased,
      ' rather than from the stored field.
      If UseTaxYearEnd >= 2016 And UCase(frm.SCON.Text) = "S2769999P" Then
        MsgBox("The entry in [SCON] of 'S2769999P' is not an acceptable entry. Please enter the correct SCON. If you don't know your SCON you can find it on your Employer's Contracting-out certificate or by contacting your Pension Scheme.", MsgBoxStyle.Exclamation, "   Invalid Value")
        frm.SCON.Focus()
        Return Res
      End If

      If Not Validation.ValidAmtPence(.PrevEtNILnVGEForNICsYTD, 9) Then
        MsgBox("Please ented a valid Gross Earnings for NIC [previously submitted] amount.", MsgBoxStyle.Exclamation, "   Invalid Value")
        frm.PGE.Focus()
        Return Res
      End If

      If Not Validation.ValidAmtPence(.CurrEtNILnVGEForNICsYTD, 9) Then
        MsgBox("Please ented a valid Gross Earnings for NIC [correct amount] amount.", MsgBoxStyle.Exclamation, "   Invalid Value")
        frm.CGE.Focus()
        Return Res
      End If

      If Not Validation.ValidAmtPenceN(.EtNILnVGEForNICsYTD, 9) Then
        MsgBox("Please ented a valid Gross Earnings for NIC [adjustment] amount.", MsgBoxStyle.Exclamation, "   Invalid Value")
        frm.AGE.Focus()
        Return Res
      End If

      If .CurrEtNILnVGEForNICsYTD <> "" And .EtNILnVGEForNICsYTD = "" Then
        MsgBox("The Gross Earnings for NIC [adjustment] amount needs to be entered if the [correct amount] has been entered.", MsgBoxStyle.Exclamation, "   Invalid Value")
        frm.AGE.Focus()
        Return Res
      End If

      If Not ValidAmt(.PrevEtNILnVGEForNICsYTD, .CurrEtNILnVGEForNICsYTD, .EtNILnVGEForNICsYTD) Then
        MsgBox("The Gross Earnings for NIC [adjustment] amount should equal the [correct amount] minus the [previously submitted amount].", MsgBoxStyle.Exclamation, "   Invalid Value")
        Return Res
      End If

      ' Earnings at the lower earnings limit use the whole-pound checks, unlike the other NI
      ' bands.
      If Not Validation.ValidAmtPound(.PrevEtNILnVAtLEL, 4) Then
        MsgBox("Please ented a valid Earnings at lower earnings limit (LEL) [previously submitted] amount.  The amount must be in whole pounds only.", MsgBoxStyle.Exclamation, "   Invalid Value")
        frm.PtoLEL.Focus()
        Return Res
      End If

      If Not Validation.ValidAmtPound(.CurrEtNILnVAtLEL, 4) Then
        MsgBox("Please ented a valid Earnings at lower earnings limit (LEL) [correct amount] amount.  The amount must be in whole pounds only.", MsgBoxStyle.Exclamation, "   Invalid Value")
        frm.CtoLEL.Focus()
        Return Res
      End If

      If Not Validation.ValidAmtPoundN(.EtNILnVAtLEL, 4) Then
        MsgBox("Please ented a valid Earnings at lower earnings limit (LEL) [adjustment] amount.  The amount must be in whole pounds only.", MsgBoxStyle.Exclamation, "   Invalid Value")
        frm.AtoLEL.Focus()
        Return Res
      End If

      If .CurrEtNILnVAtLEL <> "" And .EtNILnVAtLEL = "" Then
        MsgBox("The Earnings at lower earnings limit (LEL) [adjustment] amount needs to be entered if the [correct amount] has been entered.", MsgBoxStyle.Exclamation, "   Invalid Value")
        frm.AtoLEL.Focus()
        Return Res
      End If

      If Not ValidAmt(.PrevEtNILnVAtLEL, .CurrEtNILnVAtLEL, .EtNILnVAtLEL) Then
        MsgBox("The Earnings at lower earnings limit (LEL) [adjustment] amount should equal the [correct amount] minus the [previously submitted amount].", MsgBoxStyle.Exclamation, "   Invalid Value")
        Return Res
      End If

      If Not Validation.ValidAmtPence(.PrevEtNILnVLELtoPT, 4) Then
        MsgBox("Please ented a valid Earnings above LEL [previously submitted] amount.", MsgBoxStyle.Exclamation, "   Invalid Value")
        frm.PAboveLEL.Focus()
        Return Res
      End If

      If Not Validation.ValidAmtPence(.CurrEtNILnVLELtoPT, 4) Then
        MsgBox("Please ented a valid Earnings above LEL [correct amount] amount.", MsgBoxStyle.Exclamation, "   Invalid Value")
        frm.CAboveLEL.Focus()
        Return Res
      End If

      If Not Validation.ValidAmtPenceN(.EtNILnVLELtoPT, 4) Then
        MsgBox("Please ented a valid Earnings above LEL [adjustment] amount.", MsgBoxStyle.Exclamation, "   Invalid Value")
        frm.AAboveLEL.Focus()
        Return Res
      End If

      If .CurrEtNILnVLELtoPT <> "" And .EtNILnVLELtoPT = "" Then
        MsgBox("The Earnings above LEL [adjustment] amount needs to be entered if the [correct amount] has been entered.", MsgBoxStyle.Exclamation, "   Invalid Value")
        frm.AAboveLEL.Focus()
        Return Res
      End If

      If Not ValidAmt(.PrevEtNILnVLELtoPT, .CurrEtNILnVLELtoPT, .EtNILnVLELtoPT) Then
        MsgBox("The Earnings above LEL [adjustment] amount should equal the [correct amount] minus the [previously submitted amount].", MsgBoxStyle.Exclamation, "   Invalid Value")
        Return Res
      End If

      ' Each UAP check carries its own year condition, so every one of them is skipped from 2017
      ' on.
      If UseTaxYearEnd <= 2016 Then
        If Not Validation.ValidAmtPence(.PrevEtNILnVPTtoUAP, 5) Then
          MsgBox("Please ented a valid Earnings from Primary Threshold to Upper Accrual Point [previously submitted] amount.", MsgBoxStyle.Exclamation, "   Invalid Value")
          frm.PPTtoUAP.Focus()
          Return Res
        End If
      End If

      If UseTaxYearEnd <= 2016 Then
        If Not Validation.ValidAmtPence(.CurrEtNILnVPTtoUAP, 5) Then
          MsgBox("Please ented a valid Earnings from Primary Threshold to Upper Accrual Point [correct amount] amount.", MsgBoxStyle.Exclamation, "   Invalid Value")
          frm.CPTtoUAP.Focus()
          Return Res
        End If
      End If

      If UseTaxYearEnd <= 2016 Then
        If Not Validation.ValidAmtPenceN(.EtNILnVPTtoUAP, 5) Then
          MsgBox("Please ented a valid Earnings from Primary Threshold to Upper Accrual Point [adjustment] amount.", MsgBoxStyle.Exclamation, "   Invalid Value")
          frm.APTtoUAP.Focus()
          Return Res
        End If
      End If

      If UseTaxYearEnd <= 2016 AndAlso .CurrEtNILnVPTtoUAP <> "" And .EtNILnVPTtoUAP = "" Then
        MsgBox("The Earnings from Primary Threshold to Upper Accrual Point [adjustment] amount needs to be entered if the [correct amount] has been entered.", MsgBoxStyle.Exclamation, "   Invalid Value")
        frm.APTtoUAP.Focus()
        Return Res
      End If

      If UseTaxYearEnd <= 2016 AndAlso Not ValidAmt(.PrevEtNILnVPTtoUAP, .CurrEtNILnVPTtoUAP, .EtNILnVPTtoUAP) Then
        MsgBox("The Earnings from Primary Threshold to Upper Accrual Point [adjustment] amount should equal the [correct amount] minus the [previously submitted amount].", MsgBoxStyle.Exclamation, "   Invalid Value")
        Return Res
      End If

      If UseTaxYearEnd <= 2016 Then
        If Not Validation.ValidAmtPence(.PrevEtNILnVUAPtoUEL, 5) Then
          MsgBox("Please ented a valid Earnings from Upper Accrual Point to Upper Earnings Limit [previously submitted] amount.", MsgBoxStyle.Exclamation, "   Invalid Value")
          frm.PUAPtoUEL.Focus()
          Return Res
        End If
      End If

      If UseTaxYearEnd <= 2016 Then
        If Not Validation.ValidAmtPence(.CurrEtNILnVUAPtoUEL, 5) Then
          MsgBox("Please ented a valid Earnings from Upper Accrual Point to Upper Earnings Limit [correct amount] amount.", MsgBoxStyle.Exclamation, "   Invalid Value")
          frm.CUAPtoUEL.Focus()
          Return Res
        End If
      End If

      If UseTaxYearEnd <= 2016 Then
        If Not Validation.ValidAmtPenceN(.EtNILnVUAPtoUEL, 5) Then
          MsgBox("Please ented a valid Earnings from Upper Accrual Point to Upper Earnings Limit [adjustment] amount.", MsgBoxStyle.Exclamation, "   Invalid Value")
          frm.AUAPtoUEL.Focus()
          Return Res
        End If
      End If

      If UseTaxYearEnd <= 2016 AndAlso .CurrEtNILnVUAPtoUEL <> "" And .EtNILnVUAPtoUEL = "" Then
        MsgBox("The Earnings from Upper Accrual Point to Upper Earnings Limit [adjustment] amount needs to be entered if the [correct amount] has been entered.", MsgBoxStyle.Exclamation, "   Invalid Value")
        frm.AUAPtoUEL.Focus()
        Return Res
      End If

      If UseTaxYearEnd <= 2016 AndAlso Not ValidAmt(.PrevEtNILnVUAPtoUEL, .CurrEtNILnVUAPtoUEL, .EtNILnVUAPtoUEL) Then
        MsgBox("The Earnings from Upper Accrual Point to Upper Earnings Limit [adjustment] amount should equal the [correct amount] minus the [previously submitted amount].", MsgBoxStyle.Exclamation, "   Invalid Value")
        Return Res
      End If

      ' The single PT to UEL band applies only from 2017, in place of the two UAP bands above.
      If UseTaxYearEnd >= 2017 Then
        If Not Validation.ValidAmtPence(.PrevEtNILnVPTtoUEL, 5) Then
          MsgBox("Please ented a valid Earnings from Primary Threshold to Upper Earnings Limit [previously submitted] amount.", MsgBoxStyle.Exclamation, "   Invalid Value")
          frm.PPTtoUEL.Focus()
          Return Res
        End If
      End If

      If UseTaxYearEnd >= 2017 Then
        If Not Validation.ValidAmtPence(.CurrEtNILnVPTtoUEL, 5) Then
          MsgBox("Please ented a valid Earnings from Primary Threshold to Upper Earnings Limit [correct amount] amount.", MsgBoxStyle.Exclamation, "   Invalid Value")
          frm.CPTtoUEL.Focus()
          Return Res
        End If
      End If

      If UseTaxYearEnd >= 2017 Then
        If Not Validation.ValidAmtPenceN(.EtNILnVPTtoUEL, 5) Then
          MsgBox("Please ented a valid Earnings from Primary Threshold to Upper Earnings Limit [adjustment] amount.", MsgBoxStyle.Exclamation, "   Invalid Value")
          frm.APTtoUEL.Focus()
          Return Res
        End If
      End If

      If UseTaxYearEnd >= 2017 AndAlso .CurrEtNILnVPTtoUEL <> "" And .EtNILnVPTtoUEL = "" Then
        MsgBox("The Earnings from Primary Threshold to Upper Earnings Limit [adjustment] amount needs to be entered if the [correct amount] has been entered.", MsgBoxStyle.Exclamation, "   Invalid Value")
        frm.APTtoUEL.Focus()
        Return Res
      End If

      If UseTaxYearEnd >= 2017 AndAlso Not ValidAmt(.PrevEtNILnVPTtoUEL, .CurrEtNILnVPTtoUEL, .EtNILnVPTtoUEL) Then
        MsgBox("The Earnings from Primary Threshold to Upper Earnings Limit [adjustment] amount should equal the [correct amount] minus the [previously submitted amount].", MsgBoxStyle.Exclamation, "   Invalid Value")
        Return Res
      End If

      If Not Validation.ValidAmtPence(.PrevEtNILnVTotalEmpNIC, 9) Then
        MsgBox("Please ented a valid Employers NI Contributions [previously submitted] amount.", MsgBoxStyle.Exclamation, "   Invalid Value")
        frm.PEmperNI.Focus()
        Return Res
      End If

      If Not Validation.ValidAmtPence(.CurrEtNILnVTotalEmpNIC, 9) Then
        MsgBox("Please ented a valid Employers NI Contributions [correct amount] amount.", MsgBoxStyle.Exclamation, "   Invalid Value")
        frm.CEmperNI.Focus()
        Return Res
      End If

      If Not Validation.ValidAmtPenceN(.EtNILnVTotalEmpNIC, 9) Then
        MsgBox("Please ented a valid Employers NI Contributions [adjustment] amount.", MsgBoxStyle.Exclamation, "   Invalid Value")
        frm.AEmperNI.Focus()
        Return Res
      End If

      If .CurrEtNILnVTotalEmpNIC <> "" And .EtNILnVTotalEmpNIC = "" Then
        MsgBox("The Employers NI Contributions [adjustment] amount needs to be entered if the [correct amount] has been entered.", MsgBoxStyle.Exclamation, "   Invalid Value")
        frm.AEmperNI.Focus()
        Return Res
      End If

      If Not ValidAmt(.PrevEtNILnVTotalEmpNIC, .CurrEtNILnVTotalEmpNIC, .EtNILnVTotalEmpNIC) Then
        MsgBox("The Employers NI Contributions [adjustment] amount should equal the [correct amount] minus the [previously submitted amount].", MsgBoxStyle.Exclamation, "   Invalid Value")
        Return Res
      End If

      If Not Validation.ValidAmtPence(.PrevEtNILnVEmpeeContribns, 9) Then
        MsgBox("Please ented a valid Employee contributions due on earnings [previously submitted] amount.", MsgBoxStyle.Exclamation, "   Invalid Value")
        frm.PEmpeeNI.Focus()
        Return Res
      End If

      If Not Validation.ValidAmtPence(.CurrEtNILnVEmpeeContribns, 9) Then
        MsgBox("Please ented a valid Employee contributions due on earnings [correct amount] amount.", MsgBoxStyle.Exclamation, "   Invalid Value")
        frm.CEmpeeNI.Focus()
        Return Res
      End If

      If Not Validation.ValidAmtPenceN(.EtNILnVEmpeeContribns, 9) Then
        MsgBox("Please ented a valid Employee contributions due on earnings [adjustment] amount.", MsgBoxStyle.Exclamation, "   Invalid Value")
        frm.AEmpeeNI.Focus()
        Return Res
      End If

      If .CurrEtNILnVEmpeeContribns <> "" And .EtNILnVEmpeeContribns = "" Then
        MsgBox("The Employee contributions due on earnings [adjustment] amount needs to be entered if the [correct amount] has been entered.", MsgBoxStyle.Exclamation, "   Invalid Value")
        frm.AEmpeeNI.Focus()
        Return Res
      End If

      If Not ValidAmt(.PrevEtNILnVEmpeeContribns, .CurrEtNILnVEmpeeContribns, .EtNILnVEmpeeContribns) Then
        MsgBox("The Employee contributions due on earnings [adjustment] amount should equal the [correct amount] minus the [previously submitted amount].", MsgBoxStyle.Exclamation, "   Invalid Value")
        Return Res
      End If

      ' These two checks make the refund choice agree with the sign of the adjustment. A zero or
      ' positive adjustment must carry no refund choice, and a negative one must carry one.
      If Converters.CDecS(.EtNILnVEmpeeContribns) >= 0 And .EtNILnVNICRefund <> "" Then
        MsgBox("NIC Refund must only be supplied if employee contributions due on earnings [adjustment] amount is less then 0", MsgBoxStyle.OkOnly)
        Return Res
      End If

      If Converters.CDecS(.EtNILnVEmpeeContribns) < 0 And .EtNILnVNICRefund = "" Then
        MsgBox("NIC Refund must only be supplied if employee contributions due on earnings [adjustment] amount is less then 0", MsgBoxStyle.OkOnly)
        Return Res
      End If

      ' For letter X every band adjustment must be zero. The employee contributions check passes
      ' "XCW", so letters C and W also require a zero there.
      If Not Validation.ValidZeroForLetter(.EtNILnVAtLEL, .EtNILnVNIletter, "X") Then
        MsgBox("The earnings at lower earnings limit [adjustment] must be 0 if the NI Letter is X", MsgBoxStyle.Exclamation, "   Invalid Value")
        Return Res
      End If

      If Not Validation.ValidZeroForLetter(.EtNILnVLELtoPT, .EtNILnVNIletter, "X") Then
        MsgBox("The above LEL [adjustment] must be 0 if the NI Letter is X", MsgBoxStyle.Exclamation, "   Invalid Value")
        Return Res
      End If

      If Not Validation.ValidZeroForLetter(.EtNILnVPTtoUAP, .EtNILnVNIletter, "X") Then
        MsgBox("The above PT ot UAP [adjustment] must be 0 if the NI Letter is X", MsgBoxStyle.Exclamation, "   Invalid Value")
        Return Res
      End If

      If Not Validation.ValidZeroForLetter(.EtNILnVUAPtoUEL, .EtNILnVNIletter, "X") Then
        MsgBox("The above UAP to UEL [adjustment] must be 0 if the NI Letter is X", MsgBoxStyle.Exclamation, "   Invalid Value")
        Return Res
      End If

      If Not Validation.ValidZeroForLetter(.EtNILnVTotalEmpNIC, .EtNILnVNIletter, "X") Then
        MsgBox("The Employers NI Contributions [adjustment] must be 0 if the NI Letter is X", MsgBoxStyle.Exclamation, "   Invalid Value")
        Return Res
      End If

      If Not Validation.ValidZeroForLetter(.EtNILnVEmpeeContribns, .EtNILnVNIletter, "XCW") Then
        MsgBox("The Employee contributions due on earnings [adjustment] must be 0 if the NI Letter is X, C or W", MsgBoxStyle.Exclamation, "   Invalid Value")
        Return Res
      End If

      ' Runs last and covers every stored page, so a duplicate letter is reported even when it was
      ' entered on an earlier page.
      If Not ValidNIL() Then
        MsgBox("The NI letters must be different if multiple NI figures for an employee are present.", MsgBoxStyle.Exclamation, "   Invalid Value")
        Return Res
      End If

    End With
    Return True
  End Function

  ''' <summary>
  ''' Adds each page's letter as a key in a Visual Basic Collection and fails on the first letter
  ''' seen twice. For example, pages with A, M, A fail at the third page. Collection keys compare
  ''' without regard to case.
  ''' </summary>
  Private Function ValidNIL() As Boolean
    Dim Coll As New Collection
    Dim Res As Boolean = True

    For i = 0 To m_Data.NILCount - 1
      If Coll.Contains(m_Data.NIL(i).EtNILnVNIletter) Then
        Res = False
        Exit For
      Else
        Coll.Add(m_Data.NIL(i).EtNILnVNIletter, m_Data.NIL(i).EtNILnVNIletter)
      End If
    Next
    Coll.Clear()
    Coll = Nothing

    Return Res
  End Function


  ''' <summary>
  ''' Returns the wording for a missing ECON. The True branch lists eight letters; the False branch
  ''' lists five and points to the Payroll Details screen.
  ''' </summary>
  Public ReadOnly Property ECONMessaged(Use1516 As Boolean) As String
    Get
      Dim Res As String = ""
      If Use1516 Then
        Res = "[ECON] is mandatory if any [NILetter] is one of 'D', 'E', 'I', 'K', 'L', 'N', 'O' or 'V'."
      Else
        Res = "The ECON must be supplied if any of the NI letters are D, E, L, N or O.  Please enter this on the [Payroll Details] screen."
      End If
      Return Res
    End Get
  End Property

  ' Return Bottom of label
  Private Function SetTBTops(top As Integer, lbl As System.Windows.Forms.Label, ParamArray txtB As System.Windows.Forms.TextBox()) As Integer
    ' Lays out one row: every text box moves to top, and the label is centred against the first
    ' box and then raised one pixel. The top of the next row is returned. Example: box height 20
    ' and label height 13 give a difference of 7, halved up to 4, minus 1, so 3. The label sits 3
    ' below top and the next row starts at top + 34.
    Dim Res As Integer = top
    ' With no text box array, the label alone takes the row at top and the next row starts 14
    ' below its bottom.
    If txtB Is Nothing Then
      lbl.Top = top
      Res = top + lbl.Height + 14
    Else
      Dim LDelta As Integer
      LDelta = txtB(0).Height - lbl.Height
      Dim neg As Boolean = LDelta < 0
      ' The halving works on the magnitude and the sign is restored afterwards, so rounding goes
      ' away from zero both ways. A difference of 7 becomes 4, and -3 becomes -2 and then -3 after
      ' the one-pixel lift.
      LDelta = CInt(Math.Ceiling(Math.Abs(LDelta) / 2))
      If neg Then LDelta = 0 - LDelta
      LDelta -= 1

      lbl.Top = top + LDelta
      For i = 0 To UBound(txtB)
        txtB(i).Top = top
      Next
      Res = top + txtB(0).Height + 14
    End If
    Return Res
  End Function

  Private Sub LoadWizNICDetails(frm As WizNIC)
    ' Add a default entry
    m_Data.ChekcNIL()
    ' The note shows the page position, such as "2 of 3 NI Letters", using the count after
    ' ChekcNIL has run.
    frm.empName.Text = m_Data.EmployeeName
    frm.workNo.Text = m_Data.EtPayId
    frm.lblNote.Text = NICPage & " of " & m_Data.NILCount & " NI Letters"
    ' From 2017 the SCON box and both UAP bands are hidden and the single PT to UEL band is shown.
    ' Earlier years do the reverse. Either way, the rows are re-stacked from the gross earnings
    ' row so hidden rows leave no gaps.
    If UseTaxYearEnd >= 2017 Then
      frm.SCON.Visible = False
      frm.lblSCON.Visible = False
      frm.lblPTtoUAP.Visible = False
      frm.PPTtoUAP.Visible = False
      frm.CPTtoUAP.Visible = False
      frm.APTtoUAP.Visible = False
      frm.lblUAPtoUEL.Visible = False
      frm.PUAPtoUEL.Visible = False
      frm.CUAPtoUEL.Visible = False
      frm.AUAPtoUEL.Visible = False

      frm.lblPTtoUEL.Visible = True
      frm.PPTtoUEL.Visible = True
      frm.CPTtoUEL.Visible = True
      frm.APTtoUEL.Visible = True

      ' Each SetTBTops call returns the top for the next row, so the order of these calls is the
      ' on-screen order.
      Dim NextTop As Integer = frm.PGE.Top
      NextTop = SetTBTops(NextTop, frm.lblGE, frm.PGE, frm.CGE, frm.AGE)
      NextTop = SetTBTops(NextTop, frm.lbltoLEL, frm.PtoLEL, frm.CtoLEL, frm.AtoLEL)
      NextTop = SetTBTops(NextTop, frm.lblAboveLEL, frm.PAboveLEL, frm.CAboveLEL, frm.AAboveLEL)
      NextTop = SetTBTops(NextTop, frm.lblPTtoUEL, frm.PPTtoUEL, frm.CPTtoUEL, frm.APTtoUEL)
      NextTop = SetTBTops(NextTop, frm.lblEmperNI, frm.PEmperNI, frm.CEmperNI, frm.AEmperNI)
      NextTop = SetTBTops(NextTop, frm.lblEmpeeNI, frm.PEmpeeNI, frm.CEmpeeNI, frm.AEmpeeNI)
    Else
      frm.SCON.Visible = True
      frm.lblSCON.Visible = True
      frm.lblPTtoUAP.Visible = True
      frm.PPTtoUAP.Visible = True
      frm.CPTtoUAP.Visible = True
      frm.APTtoUAP.Visible = True
      frm.lblUAPtoUEL.Visible = True
      frm.PUAPtoUEL.Visible = True
      frm.CUAPtoUEL.Visible = True
      frm.AUAPtoUEL.Visible = True

      frm.lblPTtoUEL.Visible = False
      frm.PPTtoUEL.Visible = False
      frm.CPTtoUEL.Visible = False
      frm.APTtoUEL.Visible = False

      Dim NextTop As Integer = frm.PGE.Top
      NextTop = SetTBTops(NextTop, frm.lblGE, frm.PGE, frm.CGE, frm.AGE)
      NextTop = SetTBTops(NextTop, frm.lbltoLEL, frm.PtoLEL, frm.CtoLEL, frm.AtoLEL)
      NextTop = SetTBTops(NextTop, frm.lblAboveLEL, frm.PAboveLEL, frm.CAboveLEL, frm.AAboveLEL)
      NextTop = SetTBTops(NextTop, frm.lblPTtoUAP, frm.PPTtoUAP, frm.CPTtoUAP, frm.APTtoUAP)
      NextTop = SetTBTops(NextTop, frm.lblUAPtoUEL, frm.PUAPtoUEL, frm.CUAPtoUEL, frm.AUAPtoUEL)
      NextTop = SetTBTops(NextTop, frm.lblEmperNI, frm.PEmperNI, frm.CEmperNI, frm.AEmperNI)
      NextTop = SetTBTops(NextTop, frm.lblEmpeeNI, frm.PEmpeeNI, frm.CEmpeeNI, frm.AEmpeeNI)
    End If

    ' Only the current page's entry is put on the form; the other pages stay in m_Data until the
    ' user moves to them.
    With m_Data.NIL(NICPage - 1)
      frm.NILetter = .EtNILnVNIletter
      If UseTaxYearEnd <= 2016 Then frm.SCON.Text = .ETNILnVSCON
      frm.PtoLEL.Text = Converters.FormatC(.PrevEtNILnVAtLEL)
      frm.CtoLEL.Text = Converters.FormatC(.CurrEtNILnVAtLEL)
      frm.AtoLEL.Text = Converters.FormatC(.EtNILnVAtLEL)
      frm.PAboveLEL.Text = Converters.FormatC(.PrevEtNILnVLELtoPT)
      frm.CAboveLEL.Text = Converters.FormatC(.CurrEtNILnVLELtoPT)
      frm.AAboveLEL.Text = Converters.FormatC(.EtNILnVLELtoPT)

      If UseTaxYearEnd <= 2016 Then
        frm.PPTtoUAP.Text = Converters.FormatC(.PrevEtNILnVPTtoUAP)
        frm.CPTtoUAP.Text = Converters.FormatC(.CurrEtNILnVPTtoUAP)
        frm.APTtoUAP.Text = Converters.FormatC(.EtNILnVPTtoUAP)
        frm.PUAPtoUEL.Text = Converters.FormatC(.PrevEtNILnVUAPtoUEL)
        frm.CUAPtoUEL.Text = Converters.FormatC(.CurrEtNILnVUAPtoUEL)
        frm.AUAPtoUEL.Text = Converters.FormatC(.EtNILnVUAPtoUEL)
      End If

      If UseTaxYearEnd >= 2017 Then
        frm.PPTtoUEL.Text = Converters.FormatC(.PrevEtNILnVPTtoUEL)
        frm.CPTtoUEL.Text = Converters.FormatC(.CurrEtNILnVPTtoUEL)
        frm.APTtoUEL.Text = Converters.FormatC(.EtNILnVPTtoUEL)
      End If

      frm.PEmperNI.Text = Converters.FormatC(.PrevEtNILnVTotalEmpNIC)
      frm.CEmperNI.Text = Converters.FormatC(.CurrEtNILnVTotalEmpNIC)
      frm.AEmperNI.Text = Converters.FormatC(.EtNILnVTotalEmpNIC)
      frm.PEmpeeNI.Text = Converters.FormatC(.PrevEtNILnVEmpeeContribns)
      frm.CEmpeeNI.Text = Converters.FormatC(.CurrEtNILnVEmpeeContribns)
      frm.AEmpeeNI.Text = Converters.FormatC(.EtNILnVEmpeeContribns)
      frm.AGE.Text = Converters.FormatC(.EtNILnVGEForNICsYTD)
      frm.PGE.Text = Converters.FormatC(.PrevEtNILnVGEForNICsYTD)
      frm.CGE.Text = Converters.FormatC(.CurrEtNILnVGEForNICsYTD)
      frm.NICRefunded = .EtNILnVNICRefund

    End With
  End Sub

  ''' <summary>
  ''' Moves to the next NI page, at most page 4. The current page must validate first, which also
  ''' saves it. When the new page number passes NILCount, AddNIL appends an entry. The same form is
  ''' then reloaded with the new page's values, so no new form is opened.
  ''' </summary>
  Public Function ShowNextNICPage(frm As WizNIC) As Boolean
    Dim ReDisp As Boolean = False
    If NICPage + 1 > 4 Then Return ReDisp
    If Not ValidateWizNICDetails(frm) Then Return ReDisp

    NICPage += 1
    If NICPage > m_Data.NILCount Then
      m_Data.AddNIL()
    End If
    LoadWizNICDetails(frm)
    Return ReDisp
  End Function

  ''' <summary>
  ''' Moves back one page, never below page 1. The current page must validate before it is left, so
  ''' invalid entries block going back as well as forward.
  ''' </summary>
  Public Function ShowPrevNICPage(frm As WizNIC) As Boolean
    Dim ReDisp As Boolean = False
    If NICPage - 1 < 1 Then Return ReDisp
    If Not ValidateWizNICDetails(frm) Then Return ReDisp

    NICPage -= 1
    LoadWizNICDetails(frm)
    Return ReDisp
  End Function

  ''' <summary>
  ''' Saves the four statutory pay rows. The OSPP fields hold the row labelled OSPP before 2016 and
  ''' SPP after; the ASPP fields hold the row labelled ASPP or ShPP.
  ''' </summary>
  Private Sub SaveWizStatDetails(frm As WizStat)
    m_Data.EtPymtSMPYTD = frm.ASMP.Text
    m_Data.PrevEtPymtSMPYTD = frm.PSMP.Text
    m_Data.CurrEtPymtSMPYTD = frm.CSMP.Text
    m_Data.EtPymtOSPPYTD = frm.AOSPP.Text
    m_Data.PrevEtPymtOSPPYTD = frm.POSPP.Text
    m_Data.CurrEtPymtOSPPYTD = frm.COSPP.Text
    m_Data.EtPymtSAPYTD = frm.ASAP.Text
    m_Data.PrevEtPymtSAPYTD = frm.PSAP.Text
    m_Data.CurrEtPymtSAPYTD = frm.CSAP.Text
    m_Data.EtPymtASPPYTD = frm.AASPP.Text
    m_Data.PrevEtPymtASPPYTD = frm.PASPP.Text
    m_Data.CurrEtPymtASPPYTD = frm.CASPP.Text
  End Sub

  ''' <summary>
  ''' Applies the pay page's row pattern to SMP, OSPP, SAP and ASPP. The labels and short names used
  ''' in messages switch at 2016, matching the labels ProcessWizard sets on the form.
  ''' </summary>
  Private Function ValidateWizStatDetails(frm As WizStat) As Boolean
    SaveWizStatDetails(frm)
    Dim POSPPLbl As String = "Ordinary Statutory Paternity Pay (OSPP)"
    Dim PASPPLbl As String = "Additional Statutory Paternity Pay (ASPP)"
    Dim POSPPFld As String = "OSPP"
    Dim PASPPFld As String = "ASPP"
    If UseTaxYearEnd >= 2016 Then
      POSPPLbl = "Statutory Paternity Pay (SPP)"
      POSPPFld = "SPP"
      PASPPLbl = "Shared Parental Pay (ShPP)"
      PASPPFld = "ShPP"
    End If

    Dim Res As Boolean = False

    If Not Validation.ValidAmtPence(m_Data.PrevEtPymtSMPYTD, 9) Then
      MsgBox("Please ented a valid Statutory Maternity Pay (SMP) [previously submitted] amount.", MsgBoxStyle.Exclamation, "   Invalid Value")
      frm.PSMP.Focus()
      Return Res
    End If

    If Not Validation.ValidAmtPence(m_Data.CurrEtPymtSMPYTD, 9) Then
      MsgBox("Please ented a valid Statutory Maternity Pay (SMP) [correct amount] amount.", MsgBoxStyle.Exclamation, "   Invalid Value")
      frm.CSMP.Focus()
      Return Res
    End If

    If Not Validation.ValidAmtPenceN(m_Data.EtPymtSMPYTD, 9) Then
      MsgBox("Please ented a valid Statutory Maternity Pay (SMP) [adjustment] amount.", MsgBoxStyle.Exclamation, "   Invalid Value")
      frm.ASMP.Focus()
      Return Res
    End If

    ' A non-zero SMP adjustment requires gender F; a zero adjustment passes for any gender.
    If Converters.CDecS(m_Data.EtPymtSMPYTD) <> 0 And m_Data.EDGender <> "F" Then
      MsgBox("Invalid [Gender] for [SMP].", MsgBoxStyle.Exclamation, "   Invalid Value")
      Return Res
    End If

    If m_Data.CurrEtPymtSMPYTD <> "" And m_Data.EtPymtSMPYTD = "" Then
      MsgBox("The SMP [adjustment] amount needs to be entered if the [correct amount] has been entered.", MsgBoxStyle.Exclamation, "   Invalid Value")
      frm.ASMP.Focus()
      Return Res
    End If

    If Not ValidAmt(m_Data.PrevEtPymtSMPYTD, m_Data.CurrEtPymtSMPYTD, m_Data.EtPymtSMPYTD) Then
      MsgBox("The SMP [adjustment] amount should equal the [correct amount] minus the [previously submitted amount].", MsgBoxStyle.Exclamation, "   Invalid Value")
      Return Res
    End If

    If Not Validation.ValidAmtPence(m_Data.PrevEtPymtOSPPYTD, 9) Then
      MsgBox("Please ented a valid " & POSPPLbl & " [previously submitted] amount.", MsgBoxStyle.Exclamation, "   Invalid Value")
      frm.POSPP.Focus()
      Return Res
    End If

    If Not Validation.ValidAmtPence(m_Data.CurrEtPymtOSPPYTD, 9) Then
      MsgBox("Please ented a valid " & POSPPLbl & " [correct amount] amount.", MsgBoxStyle.Exclamation, "   Invalid Value")
      frm.COSPP.Focus()
      Return Res
    End If

    If Not Validation.ValidAmtPenceN(m_Data.EtPymtOSPPYTD, 9) Then
      MsgBox("Please ented a valid " & POSPPLbl & " [adjustment] amount.", MsgBoxStyle.Exclamation, "   Invalid Value")
      frm.AOSPP.Focus()
      Return Res
    End If

    If m_Data.CurrEtPymtOSPPYTD <> "" And m_Data.EtPymtOSPPYTD = "" Then
      MsgBox("The " & POSPPFld & " [adjustment] amount needs to be entered if the [correct amount] has been entered.", MsgBoxStyle.Exclamation, "   Invalid Value")
      frm.AOSPP.Focus()
      Return Res
    End If

    If Not ValidAmt(m_Data.PrevEtPymtOSPPYTD, m_Data.CurrEtPymtOSPPYTD, m_Data.EtPymtOSPPYTD) Then
      MsgBox("The " & POSPPFld & " [adjustment] amount should equal the [correct amount] minus the [previously submitted amount].", MsgBoxStyle.Exclamation, "   Invalid Value")
      Return Res
    End If

    If Not Validation.ValidAmtPence(m_Data.PrevEtPymtSAPYTD, 9) Then
      MsgBox("Please ented a valid Statutory Adoption Pay (SAP) [previously submitted] amount.", MsgBoxStyle.Exclamation, "   Invalid Value")
      frm.PSAP.Focus()
      Return Res
    End If

    If Not Validation.ValidAmtPence(m_Data.CurrEtPymtSAPYTD, 9) Then
      MsgBox("Please ented a valid Statutory Adoption Pay (SAP) [correct amount] amount.", MsgBoxStyle.Exclamation, "   Invalid Value")
      frm.CSAP.Focus()
      Return Res
    End If

    If Not Validation.ValidAmtPenceN(m_Data.EtPymtSAPYTD, 9) Then
      MsgBox("Please ented a valid Statutory Adoption Pay (SAP) [adjustment] amount.", MsgBoxStyle.Exclamation, "   Invalid Value")
      frm.ASAP.Focus()
      Return Res
    End If

    If m_Data.CurrEtPymtSAPYTD <> "" And m_Data.EtPymtSAPYTD = "" Then
      MsgBox("The SAP [adjustment] amount needs to be entered if the [correct amount] has been entered.", MsgBoxStyle.Exclamation, "   Invalid Value")
      frm.ASAP.Focus()
      Return Res
    End If

    If Not ValidAmt(m_Data.PrevEtPymtSAPYTD, m_Data.CurrEtPymtSAPYTD, m_Data.EtPymtSAPYTD) Then
      MsgBox("The SAP [adjustment] amount should equal the [correct amount] minus the [previously submitted amount].", MsgBoxStyle.Exclamation, "   Invalid Value")
      Return Res
    End If

    ' The ASPP row is checked with 6 where the other statutory rows use 9.
    If Not Validation.ValidAmtPence(m_Data.PrevEtPymtASPPYTD, 6) Then
      MsgBox("Please ented a valid " & PASPPLbl & " [previously submitted] amount.", MsgBoxStyle.Exclamation, "   Invalid Value")
      frm.PASPP.Focus()
      Return Res
    End If

    If Not Validation.ValidAmtPence(m_Data.CurrEtPymtASPPYTD, 6) Then
      MsgBox("Please ented a valid " & PASPPLbl & " [correct amount] amount.", MsgBoxStyle.Exclamation, "   Invalid Value")
      frm.CASPP.Focus()
      Return Res
    End If

    If Not Validation.ValidAmtPenceN(m_Data.EtPymtASPPYTD, 6) Then
      MsgBox("Please ented a valid " & PASPPLbl & " [adjustment] amount.", MsgBoxStyle.Exclamation, "   Invalid Value")
      frm.AASPP.Focus()
      Return Res
    End If

    If m_Data.CurrEtPymtASPPYTD <> "" And m_Data.EtPymtASPPYTD = "" Then
      MsgBox("The " & PASPPFld & " [adjustment] amount needs to be entered if the [correct amount] has been entered.", MsgBoxStyle.Exclamation, "   Invalid Value")
      frm.AASPP.Focus()
      Return Res
    End If

    If Not ValidAmt(m_Data.PrevEtPymtASPPYTD, m_Data.CurrEtPymtASPPYTD, m_Data.EtPymtASPPYTD) Then
      MsgBox("The " & PASPPFld & " [adjustment] amount should equal the [correct amount] minus the [previously submitted amount].", MsgBoxStyle.Exclamation, "   Invalid Value")
      Return Res
    End If

    Return True
  End Function

  Private Sub LoadWizStatDetails(frm As WizStat)
    frm.empName.Text = m_Data.EmployeeName
    frm.workNo.Text = m_Data.EtPayId

    frm.ASMP.Text = Converters.FormatC(m_Data.EtPymtSMPYTD)
    frm.PSMP.Text = Converters.FormatC(m_Data.PrevEtPymtSMPYTD)
    frm.CSMP.Text = Converters.FormatC(m_Data.CurrEtPymtSMPYTD)

    frm.AOSPP.Text = Converters.FormatC(m_Data.EtPymtOSPPYTD)
    frm.POSPP.Text = Converters.FormatC(m_Data.PrevEtPymtOSPPYTD)
    frm.COSPP.Text = Converters.FormatC(m_Data.CurrEtPymtOSPPYTD)

    frm.ASAP.Text = Converters.FormatC(m_Data.EtPymtSAPYTD)
    frm.PSAP.Text = Converters.FormatC(m_Data.PrevEtPymtSAPYTD)
    frm.CSAP.Text = Converters.FormatC(m_Data.CurrEtPymtSAPYTD)

    frm.AASPP.Text = Converters.FormatC(m_Data.EtPymtASPPYTD)
    frm.PASPP.Text = Converters.FormatC(m_Data.PrevEtPymtASPPYTD)
    frm.CASPP.Text = Converters.FormatC(m_Data.CurrEtPymtASPPYTD)

  End Sub

  Private Sub SaveWizPtnrDetails(frm As WizPtnr)
    m_Data.EDPtnrInitials = frm.PtnrInit.Text
    m_Data.EDPtnrFore1 = frm.PtnrFore1.Text
    m_Data.EDPtnrFore2 = frm.PtnrFore2.Text
    m_Data.EDPtnrSur = frm.PtnrSur.Text
    m_Data.EDPtnrNINO = frm.PtnrNINO.Text
  End Sub

  ''' <summary>
  ''' Partner details are optional as a whole: the page passes when every field is empty. Once any
  ''' field has text, a forename or initials and a valid surname are required, and a given NI number
  ''' must satisfy WizValidNINO. The partner NI number is stored as typed, without PRocessNINO.
  ''' </summary>
  Private Function ValidateWizPtnrDetails(frm As WizPtnr) As Boolean
    SaveWizPtnrDetails(frm)
    Dim Res As Boolean = False

    If m_Data.EDPtnrNINO <> "" _
      OrElse m_Data.EDPtnrFore1 <> "" _
      OrElse m_Data.EDPtnrFore2 <> "" _
      OrElse m_Data.EDPtnrInitials <> "" _
      OrElse m_Data.EDPtnrSur <> "" _
      Then

      If m_Data.EDPtnrNINO <> "" And Not WizardValidation.WizValidNINO(m_Data.EDPtnrNINO) Then
        MsgBox("Please enter a valid [NI number].", MsgBoxStyle.Exclamation, "   Invalid Value")
        frm.PtnrNINO.Focus()
        Return Res
      End If

      If Not WizardValidation.ValidFore(m_Data.EDPtnrFore1, True) Then
        MsgBox("Please enter a valid [Forename 1]", MsgBoxStyle.Exclamation, "   Invalid Value")
        frm.PtnrFore1.Focus()
        Return Res
      End If

      If Not WizardValidation.ValidFore(m_Data.EDPtnrFore2, True) Then
        MsgBox("Please enter a valid [Forename 2]", MsgBoxStyle.Exclamation, "   Invalid Value")
        frm.PtnrFore2.Focus()
        Return Res
      End If

      If Not WizardValidation.ValidInit(m_Data.EDPtnrInitials, True) Then
        MsgBox("Please enter a valid [Initials]", MsgBoxStyle.Exclamation, "   Invalid Value")
        frm.PtnrInit.Focus()
        Return Res
      End If

      If m_Data.EDPtnrFore1 = "" And m_Data.EDPtnrFore2 = "" And m_Data.EDPtnrInitials = "" Then
        MsgBox("Either the [Forenames] or the [Initials] have to be entered", MsgBoxStyle.Exclamation, "   Invalid Values")
        Return Res
      End If

      ' A surname is required whenever any forename or initial is present. This explicit check
      ' comes before ValidSur so that an empty surname is reported.
      If (m_Data.EDPtnrFore1 <> "" OrElse m_Data.EDPtnrFore2 <> "" OrElse m_Data.EDPtnrInitials <> "") _
        And m_Data.EDPtnrSur = "" Then
        MsgBox("Please enter a valid [Surname]", MsgBoxStyle.Exclamation, "   Invalid Value")
        frm.PtnrSur.Focus()
        Return Res
      End If


      If Not WizardValidation.ValidSur(m_Data.EDPtnrSur, True) Then
        MsgBox("Please enter a valid [Surname]", MsgBoxStyle.Exclamation, "   Invalid Value")
        frm.PtnrSur.Focus()
        Return Res
      End If
    End If

    Return True
  End Function

  Private Sub LoadWizPtnrDetails(frm As WizPtnr)
    frm.PtnrInit.Text = m_Data.EDPtnrInitials
    frm.PtnrFore1.Text = m_Data.EDPtnrFore1
    frm.PtnrFore2.Text = m_Data.EDPtnrFore2
    frm.PtnrSur.Text = m_Data.EDPtnrSur
    frm.PtnrNINO.Text = m_Data.EDPtnrNINO
  End Sub

  ''' <summary>
  ''' The leaving date is always saved, but the pension fields are saved only when IsPensionData is
  ''' set. Otherwise they keep whatever m_Data already held.
  ''' </summary>
  Private Sub SaveWizLeaveDetails(frm As WizLeave)
    m_Data.EtLeavingDate = Converters.toDBDt(frm.LeavingDate.Text)
    If IsPensionData Then
      m_Data.EtPymtTrivialCommutationPayment1 = Converters.FormatC2(frm.TCP1.Text)
      m_Data.EtPymtTrivialCommutationPayment2 = Converters.FormatC2(frm.TCP2.Text)
      m_Data.EtPymtTrivialCommutationPayment3 = Converters.FormatC2(frm.TCP3.Text)
      m_Data.EtPymtTrivialCommutationPaymentType1 = frm.TCPTyp1
      m_Data.EtPymtTrivialCommutationPaymentType2 = frm.TCPTyp2
      m_Data.EtPymtTrivialCommutationPaymentType3 = frm.TCPTyp3

      ' Each flag is stored as "yes" or an empty string, and only from the year its box exists.
      ' Flexibly accessing starts in 2016, death benefits and the drawdown amounts in 2017, and
      ' serious ill health in 2018.
      If UseTaxYearEnd >= 2016 AndAlso frm.chkFPAR.Checked Then
        m_Data.FlexiblyAccessingPensionRights = "yes"
      Else
        m_Data.FlexiblyAccessingPensionRights = ""
      End If

      If UseTaxYearEnd >= 2017 AndAlso frm.chkPDB.Checked Then
        m_Data.PensionDeathBenefits = "yes"
      Else
        m_Data.PensionDeathBenefits = ""
      End If

      If UseTaxYearEnd >= 2017 Then
        m_Data.FDTaxable = Converters.FormatC2(frm.FDTaxable.Text)
        m_Data.FDNonTaxable = Converters.FormatC2(frm.FDNonTaxable.Text)
      Else
        m_Data.FDTaxable = ""
        m_Data.FDNonTaxable = ""
      End If

      If UseTaxYearEnd >= 2018 AndAlso frm.chkSIHLS.Checked Then
        m_Data.SerIllHlthLS = "yes"
      Else
        m_Data.SerIllHlthLS = ""
      End If
    End If
  End Sub

  ''' <summary>
  ''' An empty leaving date is allowed. A given date must pass ValidSLDateV2 and then ValidSLDate,
  ''' and the messages describe the range each one enforces. When the date fails, its message is
  ''' shown, DtOk stays False and Res returns False without checking any amounts.
  ''' </summary>
  Private Function ValidateWizLeaveDetails(frm As WizLeave) As Boolean
    SaveWizLeaveDetails(frm)
    Dim Res As Boolean = False
    Dim DtOk As Boolean = False

    If m_Data.EtLeavingDate = "" Then
      DtOk = True
    Else
      If Not Validation.ValidSLDateV2(m_Data.EtLeavingDate, UseTaxYearEnd) Then
        MsgBox("The [Leaving Date] field must be within the previous 6 tax years.", MsgBoxStyle.Exclamation, "   Invalid Value")
        frm.LeavingDate.Focus()
      ElseIf Not Validation.ValidSLDate(m_Data.EtLeavingDate) Then
        MsgBox("The [Leaving Date] field cannot be more than 30 days in the future.", MsgBoxStyle.Exclamation, "   Invalid Value")
        frm.LeavingDate.Focus()
      Else
        DtOk = True
      End If
    End If

    If DtOk Then
      If Not Validation.ValidAmtPoundN(m_Data.EtPymtTrivialCommutationPayment1, 5) Then
        MsgBox("Please ented a valid [trivial commutation payment amount].  The amount must be in whole pounds only.", MsgBoxStyle.Exclamation, "   Invalid Value")
        frm.TCP1.Focus()
        Return Res
      End If

      ' Each of the three trivial commutation amounts needs a type selected once the amount is
      ' filled.
      If m_Data.EtPymtTrivialCommutationPayment1 <> "" And m_Data.EtPymtTrivialCommutationPaymentType1 = "" Then
        MsgBox("Please select a [trivial commutation payment type].", MsgBoxStyle.Exclamation, "   Invalid Value")
        frm.cboTyp1.Focus()
        Return Res
      End If

      If Not Validation.ValidAmtPoundN(m_Data.EtPymtTrivialCommutationPayment2, 5) Then
        MsgBox("Please ented a valid [trivial commutation payment amount].  The amount must be in whole pounds only.", MsgBoxStyle.Exclamation, "   Invalid Value")
        frm.TCP2.Focus()
        Return Res
      End If

      If m_Data.EtPymtTrivialCommutationPayment2 <> "" And m_Data.EtPymtTrivialCommutationPaymentType2 = "" Then
        MsgBox("Please select a [trivial commutation payment type].", MsgBoxStyle.Exclamation, "   Invalid Value")
        frm.cboTyp2.Focus()
        Return Res
      End If

      If Not Validation.ValidAmtPoundN(m_Data.EtPymtTrivialCommutationPayment3, 5) Then
        MsgBox("Please ented a valid [trivial commutation payment amount].  The amount must be in whole pounds only.", MsgBoxStyle.Exclamation, "   Invalid Value")
        frm.TCP3.Focus()
        Return Res
      End If

      If m_Data.EtPymtTrivialCommutationPayment3 <> "" And m_Data.EtPymtTrivialCommutationPaymentType3 = "" Then
        MsgBox("Please select a [trivial commutation payment type].", MsgBoxStyle.Exclamation, "   Invalid Value")
        frm.cboTyp3.Focus()
        Return Res
      End If

      ' Res becomes True only when the flexible drawdown checks pass as well.
      If ValdiateFDAmts(frm) Then Res = True
    End If
    Return Res
  End Function

  ''' <summary>
  ''' Applies only to pension data from 2017; otherwise it returns True. Flags and drawdown amounts
  ''' must agree both ways: a ticked flag needs at least one amount, and an amount needs at least
  ''' one ticked flag. From 2018 the serious ill-health flag also counts. Example: flexibly
  ''' accessing ticked with both amounts blank fails the first check, and a taxable amount with
  ''' nothing ticked fails the second.
  ''' </summary>
  Private Function ValdiateFDAmts(frm As WizLeave) As Boolean
    Dim Res As Boolean = False
    If UseTaxYearEnd >= 2017 And IsPensionData Then

      If Not Validation.ValidAmtPenceN(m_Data.FDTaxable, 9) Then
        MsgBox("Please ented a valid [Flexible Drawdown Taxable Amount].", MsgBoxStyle.Exclamation, "   Invalid Value")
        frm.FDTaxable.Focus()
        Return Res
      End If

      If Not Validation.ValidAmtPenceN(m_Data.FDNonTaxable, 9) Then
        MsgBox("Please ented a valid [Flexible Drawdown Non-taxable Amount].", MsgBoxStyle.Exclamation, "   Invalid Value")
        frm.FDNonTaxable.Focus()
        Return Res
      End If

      If UseTaxYearEnd >= 2018 Then
        ' Or and And evaluate every operand here, unlike OrElse; only the combined result decides
        ' the outcome.
        If (Converters.SToB(m_Data.FlexiblyAccessingPensionRights) Or Converters.SToB(m_Data.PensionDeathBenefits) Or Converters.SToB(m_Data.SerIllHlthLS)) _
          And (m_Data.FDTaxable = "" And m_Data.FDNonTaxable = "") Then
          MsgBox("Either [Flexible Drawdown Taxable Amount] or [Flexible Drawdown Non-taxable Amount] are required if either [Flexibly Accessing Pension Rights], [Pension Death Benefit] or [Serious Ill Health Lump Sum] has been selected.", MsgBoxStyle.OkOnly)
          Return Res
        End If

        If Not Converters.SToB(m_Data.FlexiblyAccessingPensionRights) _
          And Not Converters.SToB(m_Data.PensionDeathBenefits) _
          And Not Converters.SToB(m_Data.SerIllHlthLS) _
          And (m_Data.FDTaxable <> "" Or m_Data.FDNonTaxable <> "") Then
          MsgBox("Either [Flexibly Accessing Pension Rights], [Pension Death Benefit] or [Serious Ill Health Lump Sum] must be selected if either [Flexible Drawdown Taxable Amount] or [Flexible Drawdown Non-taxable Amount] has been entered.", MsgBoxStyle.OkOnly)
          Return Res
        End If

      Else
        If (Converters.SToB(m_Data.FlexiblyAccessingPensionRights) Or Converters.SToB(m_Data.PensionDeathBenefits)) _
          And (m_Data.FDTaxable = "" And m_Data.FDNonTaxable = "") Then
          MsgBox("Either [Flexible Drawdown Taxable Amount] or [Flexible Drawdown Non-taxable Amount] are required if either [Flexibly Accessing Pension Rights] or [Pension Death Benefit] has been selected.", MsgBoxStyle.OkOnly)
          Return Res
        End If

        If Not Converters.SToB(m_Data.FlexiblyAccessingPensionRights) _
          And Not Converters.SToB(m_Data.PensionDeathBenefits) _
          And (m_Data.FDTaxable <> "" Or m_Data.FDNonTaxable <> "") Then
          MsgBox("Either [Flexibly Accessing Pension Rights] or [Pension Death Benefit] must be selected if either [Flexible Drawdown Taxable Amount] or [Flexible Drawdown Non-taxable Amount] has been entered.", MsgBoxStyle.OkOnly)
          Return Res
        End If
      End If

    Else
      Return True
    End If

    Return True
  End Function

  ''' <summary>
  ''' First sets the pension controls' visibility from IsPensionData alone, then, for pension data,
  ''' hides the controls for years before they apply. Values are filled in only for pension data.
  ''' </summary>
  Private Sub LoadWizLeaveDetails(frm As WizLeave)
    frm.empName.Text = m_Data.EmployeeName
    frm.workNo.Text = m_Data.EtPayId

    frm.TCP1.Visible = IsPensionData
    frm.TCP2.Visible = IsPensionData
    frm.TCP3.Visible = IsPensionData
    frm.cboTyp1.Visible = IsPensionData
    frm.cboTyp2.Visible = IsPensionData
    frm.cboTyp3.Visible = IsPensionData
    frm.lblTCP1.Visible = IsPensionData
    frm.lblTCP2.Visible = IsPensionData
    frm.lblTCP3.Visible = IsPensionData

    frm.chkFPAR.Visible = IsPensionData
    frm.LeavingDate.Text = Converters.FormatD(m_Data.EtLeavingDate)

    frm.chkPDB.Visible = IsPensionData
    frm.lblFDTaxable.Visible = IsPensionData
    frm.lblFDNonTaxable.Visible = IsPensionData
    frm.FDTaxable.Visible = IsPensionData
    frm.FDNonTaxable.Visible = IsPensionData

    frm.chkSIHLS.Visible = IsPensionData

    If IsPensionData Then
      frm.TCP1.Text = Converters.FormatC(m_Data.EtPymtTrivialCommutationPayment1)
      frm.TCP2.Text = Converters.FormatC(m_Data.EtPymtTrivialCommutationPayment2)
      frm.TCP3.Text = Converters.FormatC(m_Data.EtPymtTrivialCommutationPayment3)
      frm.TCPTyp1 = m_Data.EtPymtTrivialCommutationPaymentType1
      frm.TCPTyp2 = m_Data.EtPymtTrivialCommutationPaymentType2
      frm.TCPTyp3 = m_Data.EtPymtTrivialCommutationPaymentType3

      If UseTaxYearEnd >= 2016 Then
        frm.chkFPAR.Visible = IsPensionData
        frm.chkFPAR.Checked = Converters.SToB(m_Data.FlexiblyAccessingPensionRights)
      Else
        frm.chkFPAR.Visible = False
      End If

      If UseTaxYearEnd >= 2017 Then
        frm.chkPDB.Visible = IsPensionData
        frm.chkPDB.Checked = Converters.SToB(m_Data.PensionDeathBenefits)
        frm.lblFDTaxable.Visible = IsPensionData
        frm.lblFDNonTaxable.Visible = IsPensionData
        frm.FDTaxable.Visible = IsPensionData
        frm.FDNonTaxable.Visible = IsPensionData
        frm.FDTaxable.Text = Converters.FormatC(m_Data.FDTaxable)
        frm.FDNonTaxable.Text = Converters.FormatC(m_Data.FDNonTaxable)
      Else
        frm.chkPDB.Visible = False
        frm.lblFDTaxable.Visible = False
        frm.lblFDNonTaxable.Visible = False
        frm.FDTaxable.Visible = False
        frm.FDNonTaxable.Visible = False
      End If

      If UseTaxYearEnd >= 2018 Then
        frm.chkSIHLS.Visible = IsPensionData
        frm.chkSIHLS.Checked = Converters.SToB(m_Data.SerIllHlthLS)
      Else
        frm.chkSIHLS.Visible = False
      End If

    End If
  End Sub

  ''' <summary>
  ''' The starter type is read through the form's default property, indexed by IsPensionData. The
  ''' postgraduate flag is stored only from 2020.
  ''' </summary>
  Private Sub SaveWizStarterDetails(frm As WizStarter)
    m_Data.StarterTyp = frm(IsPensionData)
    m_Data.EtStrStartDate = frm.StartDateTxt
    m_Data.EtStrStartDec = frm.StarterDec
    m_Data.EtStrSecondedEEACommCit = frm.EEACommCit
    m_Data.EtStrSecondedEPM6 = frm.EPM6
    m_Data.EtStrSecondedStayOver6Months = frm.Sec183DayOrMore
    m_Data.EtStrSecondedStayLessThan6Months = frm.Sec183DayLess
    m_Data.EtStrSecondedInOutUK = frm.SecInOut
    m_Data.EtStrOccPensionAmount = frm.OccPenAmt
    m_Data.EtStrOccPensionBereaved = frm.IsBereaved
    m_Data.EtStrStudentLoan = frm.SL
    If UseTaxYearEnd >= 2020 Then m_Data.HasPostGrad = frm.PGL
  End Sub

  ''' <summary>
  ''' Writes StarterTyp back through the same indexed default property. A type set from the employee
  ''' record, such as NWPEN, therefore appears on the page.
  ''' </summary>
  Private Sub LoadWizStarterDetails(frm As WizStarter)
    frm.empName.Text = m_Data.EmployeeName
    frm.workNo.Text = m_Data.EtPayId
    frm(IsPensionData) = m_Data.StarterTyp
    frm.StartDateTxt = m_Data.EtStrStartDate
    frm.StarterDec = m_Data.EtStrStartDec
    frm.EEACommCit = m_Data.EtStrSecondedEEACommCit
    frm.EPM6 = m_Data.EtStrSecondedEPM6
    frm.Sec183DayOrMore = m_Data.EtStrSecondedStayOver6Months
    frm.Sec183DayLess = m_Data.EtStrSecondedStayLessThan6Months
    frm.SecInOut = m_Data.EtStrSecondedInOutUK
    frm.OccPenAmt = m_Data.EtStrOccPensionAmount
    frm.IsBereaved = m_Data.EtStrOccPensionBereaved
    frm.SL = m_Data.EtStrStudentLoan
    If UseTaxYearEnd >= 2020 Then frm.PGL = m_Data.HasPostGrad
  End Sub

  ''' <summary>
  ''' Branches on the starter type without regard to case. NWEMP needs a declaration when there is a
  ''' start date. SECNW needs one of three seconded statements when there is a start date, and
  ''' allows the EEA and EPM6 flags only alongside such a statement. NWPEN needs an annual amount
  ''' when there is a start date or the bereaved flag, and always validates that amount. Any other
  ''' type passes.
  ''' </summary>
  Private Function ValidateWizStarterDetails(frm As WizStarter) As Boolean
    SaveWizStarterDetails(frm)
    Dim Res As Boolean = False

    Select Case UCase(m_Data.StarterTyp)
      Case "NWEMP"
        ' In every branch the start date is optional. When one is given, it must pass ValidateDate
        ' and then ValidSLDate, which the message describes as no more than 30 days ahead.
        If m_Data.EtStrStartDate <> "" Then
          If Not Validation.ValidateDate(m_Data.EtStrStartDate, False) Then
            MsgBox("Invaild [Start Date] field.", MsgBoxStyle.Exclamation, "   Invalid Value")
            Return Res
          End If
        End If

        If m_Data.EtStrStartDate <> "" AndAlso Not Validation.ValidSLDate(m_Data.EtStrStartDate) Then
          MsgBox("The value of the [Start Date] field cannot be more than 30 days in the future.", MsgBoxStyle.Exclamation, "   Invalid Value")
          Return Res
        End If

        If m_Data.EtStrStartDate <> "" And m_Data.EtStrStartDec = "" Then
          MsgBox("The [Starting Declartion] is required if [Start Date is supplied]", MsgBoxStyle.Exclamation, "   Invalid Value")
          Return Res
        End If

        Return True
      Case "SECNW"
        Dim IsStY As Boolean
        ' IsStY is True when any of the stay-less-than, stay-over or in-and-out-of-UK statements
        ' is set.
        IsStY = Converters.SToB(m_Data.EtStrSecondedStayLessThan6Months) OrElse Converters.SToB(m_Data.EtStrSecondedStayOver6Months) OrElse Converters.SToB(m_Data.EtStrSecondedInOutUK)
        If m_Data.EtStrStartDate <> "" Then
          If Not Validation.ValidateDate(m_Data.EtStrStartDate, False) Then
            MsgBox("Invaild [Start Date] field.", MsgBoxStyle.Exclamation, "   Invalid Value")
            Return Res
          End If
        End If

        If m_Data.EtStrStartDate <> "" AndAlso Not Validation.ValidSLDate(m_Data.EtStrStartDate) Then
          MsgBox("The value of the [Start Date] field cannot be more than 30 days in the future.", MsgBoxStyle.Exclamation, "   Invalid Value")
          Return Res
        End If

        If m_Data.EtStrStartDate <> "" And Not IsStY Then
          MsgBox("The [Seconded Employee Statement] is required if the [Start Date] is supplied", MsgBoxStyle.Exclamation, "   Invalid Value")
          Return Res
        End If

        If Converters.SToB(m_Data.EtStrSecondedEEACommCit) And Not IsStY Then
          MsgBox("The [EEA Citizen] field can only be set if one of the seconded fields has been entered.", MsgBoxStyle.Exclamation, "   Invalid Value")
          Return Res
        End If
        If Converters.SToB(m_Data.EtStrSecondedEPM6) And Not IsStY Then
          MsgBox("The [EPM6] field can only be set if one of the seconded fields has been entered.", MsgBoxStyle.Exclamation, "   Invalid Value")
          Return Res
        End If
        Return True
      Case "NWPEN"
        If m_Data.EtStrStartDate <> "" Then
          If Not Validation.ValidateDate(m_Data.EtStrStartDate, False) Then
            MsgBox("Invaild [Start Date] field.", MsgBoxStyle.Exclamation, "   Invalid Value")
            Return Res
          End If
        End If

        If m_Data.EtStrStartDate <> "" AndAlso Not Validation.ValidSLDate(m_Data.EtStrStartDate) Then
          MsgBox("The value of the [Start Date] field cannot be more than 30 days in the future.", MsgBoxStyle.Exclamation, "   Invalid Value")
          Return Res
        End If

        If m_Data.EtStrStartDate <> "" And m_Data.EtStrOccPensionAmount = "" Then
          MsgBox("The [Annual Amount of Pension or Annuity] is required if the [Start Date] has been supplied.", MsgBoxStyle.Exclamation, "   Invalid Value")
          Return Res
        End If

        ' Runs even without a start date, so any amount that is typed must be valid.
        If Not Validation.ValidAmtPence(m_Data.EtStrOccPensionAmount, 9) Then
          MsgBox("Please enter a valid [Annual Amount of Pension or Annuity].", MsgBoxStyle.Exclamation, "   Invalid Value")
          Return Res
        End If

        If Converters.SToB(m_Data.EtStrOccPensionBereaved) And m_Data.EtStrOccPensionAmount = "" Then
          MsgBox("The [Annual Amount of Pension or Annuity] is required if [Bereaved] has been checked.", MsgBoxStyle.Exclamation, "   Invalid Value")
          Return Res
        End If

        Return True
      Case Else
        Return True
    End Select
  End Function

  ''' <summary>
  ''' Checks that the adjustment equals the correct amount minus the previous one, but only when
  ''' both of those are filled; otherwise it returns True. Example: previous 100.00 and correct
  ''' 150.00 need 50.00, so 40.00 fails. Previous 150.00 and correct 100.00 need -50.00. Decimal
  ''' arithmetic keeps pence exact.
  ''' </summary>
  Private Function ValidAmt(PA As String, CA As String, AA As String) As Boolean
    If PA <> "" And CA <> "" Then
      ' SCA receives the previous amount, SYA the correct amount and CYA the adjustment, as the
      ' callers pass them.
      Dim SCA As Decimal = Converters.CDecS(PA)
      Dim SYA As Decimal = Converters.CDecS(CA)
      Dim CYA As Decimal = Converters.CDecS(AA)

      If SYA - SCA <> CYA Then
        Return False
      End If
      Return True
    Else
      Return True
    End If
  End Function

  ''' <summary>
  ''' These delegate types match the signatures of ClearWiz and of the Load methods above, which are
  ''' passed to the forms and to the dialog with AddressOf.
  ''' </summary>
  Public Delegate Sub ClearWizard()

  Public Delegate Sub LoadWizEmpDets(frm As WizEmpDets)
  Public Delegate Sub LoadWizLeaveDets(frm As WizLeave)
  Public Delegate Sub LoadWizNIC(frm As WizNIC)
  Public Delegate Sub LoadWizPnDDets(frm As WizPayAndDeds)
  Public Delegate Sub LoadWizPtnrDets(frm As WizPtnr)
  Public Delegate Sub LoadWizStarterDets(frm As WizStarter)
  Public Delegate Sub LoadWizStatDets(frm As WizStat)

  ''' <summary>
  ''' The value each page form reports in Direction after it closes. ProcessWizard maps Back and
  ''' Forward to neighbouring stages and Cancelled to Stage.Cancelled.
  ''' </summary>
  Public Enum NextStep
    Back = -1
    Cancelled = 0
    Forward = 1
  End Enum

  ''' <summary>
  ''' Match ShowNextNICPage and ShowPrevNICPage, which the NI form calls to change pages.
  ''' </summary>
  Public Delegate Function NextNICPage(frm As WizNIC) As Boolean
  Public Delegate Function PrevNICPage(frm As WizNIC) As Boolean

  ''' <summary>
  ''' Matches ProcessWizard, which both StartWizard overloads hand to the dialog.
  ''' </summary>
  Public Delegate Function ProcWizard() As Boolean

  ''' <summary>
  ''' Match the Save methods; each copies its page's controls into m_Data and is also called by the
  ''' matching Validate method.
  ''' </summary>
  Public Delegate Sub SaveWizEmpDets(frm As WizEmpDets)
  Public Delegate Sub SaveWizLeaveDets(frm As WizLeave)
  Public Delegate Sub SaveWizNIC(frm As WizNIC)
  Public Delegate Sub SaveWizPnDDets(frm As WizPayAndDeds)
  Public Delegate Sub SaveWizPtnrDets(frm As WizPtnr)
  Public Delegate Sub SaveWizStarterDets(frm As WizStarter)
  Public Delegate Sub SaveWizStatDets(frm As WizStat)

  ''' <summary>
  ''' Stages in page order. ProcessWizard moves by naming the next stage explicitly, never by
  ''' arithmetic on these values. Cancelled and Finished are the two values that end its loop.
  ''' </summary>
  Public Enum Stage
    Cancelled = 0
    EmployeeDetails = 1
    PayAndDeds = 2
    NIConts = 3
    StatPayts = 4
    PartnerDets = 5
    LeavingDets = 6
    StarterDets = 7
    Process = 8
    Finished = 9
  End Enum

  ''' <summary>
  ''' Match the Validate methods; each saves its page first and returns True only after every check
  ''' for that page passes.
  ''' </summary>
  Public Delegate Function ValidateWizEmpDets(frm As WizEmpDets) As Boolean
  Public Delegate Function ValidateWizLeaveDets(frm As WizLeave) As Boolean
  Public Delegate Function ValidateWizNIC(frm As WizNIC) As Boolean
  Public Delegate Function ValidateWizPnDDets(frm As WizPayAndDeds) As Boolean
  Public Delegate Function ValidateWizPtnrDets(frm As WizPtnr) As Boolean
  Public Delegate Function ValidateWizStarterDets(frm As WizStarter) As Boolean
  Public Delegate Function ValidateWizStatDets(frm As WizStat) As Boolean


End Class
