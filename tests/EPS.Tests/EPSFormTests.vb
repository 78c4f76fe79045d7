Imports System.IO
Imports Mono.Data.Sqlite
Imports Xunit

''' <summary>
''' The EPS form as 017's mainMenu.SetEPSFormDetails / reportEA open it, on a payroll database the
''' Converter has upgraded: entries typed into the form, Generate File, and the file it leaves.
''' </summary>
Public Class EPSFormTests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets its own folder under the temp path, named with a GUID in "N" format
    ''' (32 hex digits, no dashes), so tests never share settings, database or output files. Dispose
    ''' deletes it.
    ''' </summary>
    Private ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "EPSTests" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' The EPS namespace written into Settings.xml below; the first test binds it to the prefix r.
    ''' If the two differ, each V lookup finds no node and fails on InnerText.
    ''' </summary>
    Private Const NS As String = "http://www.govtalk.gov.uk/taxation/PAYE/RTI/EmployerPaymentSummary/25-26/1"
    ''' <summary>
    ''' Opened on the upgraded Payrolls.mdb after the Converter has run, then shared by the form and
    ''' by the LoadPRData delegate.
    ''' </summary>
    Private ReadOnly DC As AlveNia.DataConnection
    ''' <summary>
    ''' The ID SavePayroll left on the payroll. OpenEPS hands it to the form as AutosetPR, and
    ''' LoadPRData looks the payroll up by it.
    ''' </summary>
    Private ReadOnly PRID As Integer
    ''' <summary>The captions of the message boxes the form showed, each closed as it came.</summary>
    Private ReadOnly Shown As New List(Of String)

    ''' <summary>
    ''' Builds the data folder tree under Dir, makes a blank SQLite database from BlankPayrolls.sql,
    ''' upgrades it with the Converter and stores one payroll. Each step needs the one before it.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(Path.Combine(Dir, "Settings", "xml"))
        Directory.CreateDirectory(Path.Combine(Dir, "Settings", "Database"))
        Directory.CreateDirectory(Path.Combine(Dir, "EPS"))
        ' EPS gets a single namespace starting 2025-04-06, the first day of the 2025-26 year that
        ' every test's Tax Month End falls in.
        File.WriteAllText(Path.Combine(Dir, "Settings", "xml", "Settings.xml"), "<HSDRTI><NamesSpaces><EPS StartDate=""2025-04-06"">" & NS & "</EPS></NamesSpaces></HSDRTI>")
        ' On a case-sensitive file system this file and the lower-case one written next are two
        ' separate files.
        File.WriteAllText(Path.Combine(Dir, "Settings", "xml", "UserSettings.xml"), "<HSDRTI/>")
        ' The Converter reads the user settings under this name.
        File.WriteAllText(Path.Combine(Dir, "Settings", "xml", "usersettings.xml"), "<HSDRTI/>")
        ' Opening the connection creates the file if it is missing. The whole SQL script, copied
        ' beside the test binary, is then run as one command.
        Using C As New SqliteConnection("Data Source=" & Path.Combine(Dir, "Settings", "Database", "Blank Payrolls.mdb"))
            C.Open()
            Using Cmd As New SqliteCommand(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BlankPayrolls.sql")), C)
                Cmd.ExecuteNonQuery()
            End Using
        End Using
        ' On an error the Converter shows a message box and would wait there.
        Dim Upgraded As Boolean
        ' BeginDBOnly runs on a pool thread, limited to two minutes. If the Converter blocks on a
        ' modal message box, Wait returns False and the test fails with this message instead of
        ' hanging. Upgraded is set inside the lambda and read only after Wait has returned True.
        Assert.True(Threading.Tasks.Task.Run(Sub() Upgraded = New LantaLio.Converter(Dir, False, "secret").BeginDBOnly()).Wait(TimeSpan.FromMinutes(2)), "the Converter showed a message box")
        Assert.True(Upgraded)
        ' The same password the Converter was given.
        DC = New AlveNia.DataConnection(Path.Combine(Dir, "Settings", "Database", "Payrolls.mdb"), "secret")
        Dim PR As New VELROLIXDataClasses.Payroll
        ' InitNew comes first so the fields set next are not overwritten.
        PR.InitNew(False)
        ' Office number 123 and reference AB45678 are what the first test expects in EmpRefs.
        PR.payrollName = "Acme Ltd" : PR.HMRCOfficeNo = "123" : PR.HMRCOfficeRef = "AB45678" : PR.TaxRef = "123PA00045678"
        DC.SavePayroll(PR)
        ' Read only after SavePayroll, which is where the stored record's ID comes from.
        PRID = PR.ID
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The recursive delete also removes the databases and any EPS file a test generated.
        Directory.Delete(Dir, True)
    End Sub

    ''' <summary>The form with what 017 hands it; the program's own calls are small working stand-ins.</summary>
    Private Function OpenEPS(ByVal TaxMonthEnd As Date) As ElriLor.EPS
        ' Every property is assigned before Show, so each is in place by the time the form loads.
        Dim F As New ElriLor.EPS
        F.DataCon = DC
        ' Both checks always return True, so Generate File is never stopped by folder or sender
        ' validation.
        F.ValidateFolder = Function(T As String, C As String) True
        F.ValidSenderDetails = Function(P As Integer) True
        F.AutosetPR = PRID
        F.AppRef = "RTIPRO1"
        F.AppDataPath = Dir
        F.APP_REF = "RTISUB"
        F.EPSFolder = Path.Combine(Dir, "EPS") & Path.DirectorySeparatorChar
        F.PRODNM = "RTI" : F.PRODVER = "1.0"
        ' MoveEPS does nothing, so the generated file stays in Dir\EPS, where the first test loads
        ' it.
        F.MoveEPS = Sub()
                    End Sub
        ' FN returns the bare file name by reference and the function returns the full path. For
        ' Typ "EPS" and PN "Acme Ltd", FN is "EPS Acme Ltd.xml", the file the first test opens.
        F.NextFileName = Function(Typ As String, PN As String, ByRef FN As String) As String
                             FN = Typ & " " & PN & ".xml"
                             Return Path.Combine(Dir, "EPS", FN)
                         End Function
        ' Office reference, office number, payroll name and tax reference come from the stored
        ' payroll i. Sender and contact values are fixed. Any ByRef field not assigned keeps
        ' whatever the caller passed.
        F.LoadPRData = Sub(ByRef i As Integer, ByRef SN As String, ByRef SP As String, ByRef HOR As String, ByRef HON As String, ByRef PN As String, ByRef tr As String, ByRef A1 As String, ByRef A2 As String, ByRef A3 As String, ByRef A4 As String, ByRef PC As String, ByRef CT As String, ByRef CF1 As String, ByRef CF2 As String, ByRef CS As String, ByRef CTN As String, ByRef ST As String, ByRef ECON As String, ByRef SAUTR As String, ByRef COTAXRef As String)
                           Dim PR As VELROLIXDataClasses.Payroll = DC.GetPayroll(i)
                           SN = "ISV123" : SP = "testing1" : HOR = PR.HMRCOfficeRef : HON = PR.HMRCOfficeNo : PN = PR.payrollName : tr = PR.TaxRef
                           CF1 = "Jane" : CS = "Payne" : CTN = "01234567890" : ST = "Employer"
                       End Sub
        ' 5 April 2026 is the last day of the 2025-26 year, so the tests expect TaxMonth 12 and
        ' RelatedTaxYear "25-26".
        F.UseTaxMonth = TaxMonthEnd
        F.ORTaxMonth = True
        F.Show()
        ' Lets the form handle the window messages queued by Show before the test reads or sets
        ' its controls.
        Application.DoEvents()
        Return F
    End Function

    Private Shared Function Box(ByVal F As Form, ByVal Name As String) As Control
        ' Find searches nested containers too (True). Indexing (0) throws when no control has that
        ' name, so a misspelt name fails at this point.
        Return F.Controls.Find(Name, True)(0)
    End Function

    ''' <summary>Clicks a button of the form; each message box it shows is noted and closed.</summary>
    Private Sub Click(ByVal F As Form, ByVal Name As String)
        ' The WinForms timer ticks on the UI thread. A message box opened during PerformClick runs
        ' its own modal loop, which still delivers Tick, so every 200 ms the handler records each
        ' box's caption and closes it. ToArray copies OpenForms first because closing a form
        ' changes that collection.
        Dim T As New Timer With {.Interval = 200}
        AddHandler T.Tick, Sub()
                               For Each O As Form In Application.OpenForms.Cast(Of Form).ToArray()
                                   If O.GetType().Name = "MessageBoxForm" Then Shown.Add(O.Text) : O.Close()
                               Next
                           End Sub
        T.Start()
        CType(Box(F, Name), Button).PerformClick()
        ' The click has returned by now, so no box from it is still open.
        T.Stop()
    End Sub

    ''' <summary>A key typed into a box, as the keyboard raises it; True when the box took it.</summary>
    Private Shared Function Typed(ByVal TB As Control, ByVal K As Char) As Boolean
        Dim E As New KeyPressEventArgs(K)
        ' OnKeyPress is protected, so it is called through reflection. The call reaches the box's
        ' KeyPress handlers, and a handler marks a rejected key by setting Handled. For example,
        ' "a" in RecSMP gives Handled True, so Typed returns False.
        GetType(Control).GetMethod("OnKeyPress", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(TB, {E})
        Return Not E.Handled
    End Function

    <Fact>
    Public Sub MonthsRecoverableAmountsGoIntoTheGeneratedEPSWithItsIRmark()
        Dim F As ElriLor.EPS = OpenEPS(#4/5/2026#)
        ' Setting Text directly bypasses the key filtering that Typed exercises.
        Box(F, "RecSMP").Text = "1500.00" : Box(F, "NICCompSMP").Text = "45.00"
        Box(F, "RecSAP").Text = "800.00" : Box(F, "RecSPBP").Text = "300.00"
        Box(F, "RecSNCP").Text = "120.00" : Box(F, "CISDeds").Text = "250.00"
        Box(F, "ApprLevy").Text = "1000.00" : Box(F, "AnnALAmt").Text = "15000.00"
        ' The test expects EmpAllceInd "yes" from this option.
        CType(Box(F, "optEAIY"), RadioButton).Checked = True
        Click(F, "GFileBtn")

        ' One box, captioned Generate File, means no validation message was shown along the way.
        Assert.Equal({"Generate File"}, Shown.ToArray())
        Dim Doc As New XmlDocument
        Doc.Load(Path.Combine(Dir, "EPS", "EPS Acme Ltd.xml"))
        Dim M As New XmlNamespaceManager(Doc.NameTable)
        M.AddNamespace("r", NS)
        ' Paths are relative to EmployerPaymentSummary. A missing element makes SelectSingleNode
        ' return Nothing, and InnerText then throws.
        Dim V = Function(X As String) Doc.SelectSingleNode("//r:EmployerPaymentSummary/" & X, M).InnerText
        Assert.Equal("123", V("r:EmpRefs/r:OfficeNo"))
        Assert.Equal("AB45678", V("r:EmpRefs/r:PayeRef"))
        Assert.Equal("yes", V("r:EmpAllceInd"))
        Assert.Equal("12", V("r:RecoverableAmountsYTD/r:TaxMonth"))
        Assert.Equal("1500.00", V("r:RecoverableAmountsYTD/r:SMPRecovered"))
        Assert.Equal("45.00", V("r:RecoverableAmountsYTD/r:NICCompensationOnSMP"))
        Assert.Equal("800.00", V("r:RecoverableAmountsYTD/r:SAPRecovered"))
        Assert.Equal("300.00", V("r:RecoverableAmountsYTD/r:SPBPRecovered"))
        Assert.Equal("120.00", V("r:RecoverableAmountsYTD/r:SNCPRecovered"))
        Assert.Equal("250.00", V("r:RecoverableAmountsYTD/r:CISDeductionsSuffered"))
        Assert.Equal("1000.00", V("r:ApprenticeshipLevy/r:LevyDueYTD"))
        Assert.Equal("12", V("r:ApprenticeshipLevy/r:TaxMonth"))
        Assert.Equal("15000.00", V("r:ApprenticeshipLevy/r:AnnualAllce"))
        Assert.Equal("25-26", V("r:RelatedTaxYear"))
        ' The mark the form's file carries is the one its Body gives, as the gateway works it out.
        Dim Sent As String = ""
        ' Sent receives, by reference, the mark the file carries, while Calc is worked out afresh
        ' from the GT-namespace Body.
        Dim Calc As String = Gateway.Gateway.IRmark(CType(Doc.GetElementsByTagName("Body", Gateway.Gateway.GT)(0), XmlElement), Sent)
        Assert.NotEqual("", Sent)
        Assert.Equal(Calc, Sent)
        ' Both buttons are enabled once generation succeeds; the second test checks SubFileBtn
        ' stays disabled after a refused one.
        Assert.True(F.SubFileBtn.Enabled AndAlso F.ViewFileBtn.Enabled)
        F.Close()
    End Sub

    <Fact>
    Public Sub AmountBoxesRefuseLettersAndATaxMonthOutsideTheYearIsReported()
        Dim F As ElriLor.EPS = OpenEPS(#4/5/2026#)
        Assert.False(Typed(Box(F, "RecSMP"), "a"c))
        Assert.True(Typed(Box(F, "RecSMP"), "5"c))
        ' rdMonth also refuses letters.
        Assert.False(Typed(Box(F, "rdMonth"), "x"c))
        Box(F, "RecSMP").Text = "1500"
        ' A Tax Month End Date in a year the form does not offer.
        F.rdYear.Text = "2027"
        Click(F, "GFileBtn")

        ' The match is exact, leading spaces included, because Click stores captions without
        ' trimming them.
        Assert.Equal({"   Invalid Value"}, Shown.ToArray())
        ' No file was written and Submit stays disabled, so validation stopped generation before
        ' NextFileName was reached.
        Assert.Empty(Directory.GetFiles(Path.Combine(Dir, "EPS")))
        Assert.False(F.SubFileBtn.Enabled)
        F.Close()
    End Sub

    <Fact>
    Public Sub DateBoxesShowTheWindowColourWhenEditableAndTheButtonFaceWhenNot()
        Dim F As ElriLor.EPS = OpenEPS(#4/5/2026#)
        ' Scheme ceased ticked: the ceased date can be typed in; period of inactivity unticked as the
        ' form opens: its dates can't.
        CType(Box(F, "chkSC"), CheckBox).Checked = True
        Assert.Equal(SystemColors.Window, Box(F, "ceasedDate").BackColor)
        Assert.False(CType(Box(F, "ceasedDate"), TextBox).ReadOnly)
        ' The inactivity checkbox is unticked when the form opens, so its day box shows the button
        ' face colour.
        Assert.Equal(SystemColors.Control, Box(F, "PIAFDDay").BackColor)
        F.Close()
    End Sub

End Class
