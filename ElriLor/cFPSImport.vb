' Holds the shared state for an FPS import: option flags, CSV and split-file settings, calculation
' switches, header and declaration values, and row and count arrays. Repeated references are
' tallied in a dictionary keyed by an upper-cased string, so each distinct reference has one entry
' with a running Count; InitRefDict empties it before a fresh tally. Long-running work can poll
' IsCancelled, which ends the work by throwing, and can report progress through WrapperFileProg.
' Several properties pass straight through to the shared Properties object, so a value set here is
' the same value read there.
Option Strict Off
Option Explicit On

Imports VELROLIXSubmitter.Misc
Imports AlveNia
Imports VELROLIXSubmitter
Imports VELROLIXDataClasses
Imports System.Linq
Imports VELROLIXBase
Imports VELROLIXBase.Validation
Imports VELROLIXBase.TaxYearEndDateHandler
Imports VELROLIXBase.File
Imports VELROLIXBase.Payroll.Generation

Partial Public Class cFPSImport
    Inherits _IImport

    Public IsAuto As Boolean
    'Members
    Public Canceller As Canceller = Nothing
    Public CallFileProg As [Delegate].IncFileProg
    ''' <summary>
    ''' Keyed by an upper-cased reference or key. A repeated key increments that entry's Count
    ''' instead of adding a second entry.
    ''' </summary>
    Public Dict As Dictionary(Of String, cFPSImport.PAYERefs) = New Dictionary(Of String, cFPSImport.PAYERefs)
    Public CalcTax As Boolean, CalcNI As Boolean, CalcSL As Boolean, CalcDEA As Boolean
    Public RatesFile As String
    Private TaxObj As DorveTor.CTaxCalc
    Private NIObj As DorveTor.CNICalcs
    Private DEAObj As DorveTor.cDEACalc
    Public WkBook As Microsoft.Office.Interop.Excel.Workbook
    Private m_DataCon As DataConnection
    Private m_prID As Long
    ''' <summary>
    ''' Win32 Sleep from kernel32. It blocks the calling thread for the given number of
    ''' milliseconds.
    ''' </summary>
    Public Declare Sub Sleep Lib "kernel32" (ByVal dwMilliseconds As Integer)
    Public RecFile() As String
    Public SenderID As String
    Public PayrollID As Integer
    Public CDGOpen As System.Windows.Forms.OpenFileDialog
    Public MoveFPS As MoveFPS
    Public SubmitStatistics As SubmitStatistics
    Public MoveReceipt As MoveReceipt
    Public NextFileName As NextFileName
    Public LoadPRData As LoadPRData
    Private UsePR As Boolean
    Public PayrollIDLookup As Dictionary(Of String, String)

    Public CSV_Delimeter As String
    Public CSV_IncHdrs As Boolean
    Public CSV_DateForm As String
    ''' <summary>
    ''' Defaults: CSV data is treated as encoded, and FPS output is not split unless a caller
    ''' changes these.
    ''' </summary>
    Public CSV_DataEnc As Boolean = True
    Public FPS_SplitFile As Boolean = False
    Public FPS_Files() As String = Nothing
    Public FPS_Rec() As Long = Nothing
    Public FPS_IsCSV As Boolean = False
    Private m_Loaded_XML_EmpRefTaxOff As String = ""
    Public ProgBar As ProgressBar

    ''' <summary>
    ''' Does nothing when no Canceller is attached. Otherwise it throws a plain Exception with the
    ''' message "Cancelled" once cancellation is requested, so a caller in a loop stops by unwinding
    ''' rather than by checking a return value.
    ''' </summary>
    Public Sub IsCancelled()
        If Me.Canceller IsNot Nothing Then

            If Me.Canceller.IsCancelled Then
                Dim e As New Exception("Cancelled")
                Throw e
            End If

        End If
    End Sub

    ''' <summary>
    ''' Calls the progress delegate with True only when one has been assigned, so callers need not
    ''' check for Nothing themselves.
    ''' </summary>
    Public Sub WrapperFileProg()
        If Me.CallFileProg IsNot Nothing Then
            CallFileProg(True)
        End If
    End Sub

    ''' <summary>
    ''' The key is UCase(fRef), so "abc1" and "ABC1" fall into the same entry. On first sight a
    ''' PAYERefs is built from the connection, payroll id and upper-cased reference. Each later
    ''' sight only increments its Count.
    ''' </summary>
    Private Sub AddRef(ByVal Con As DataConnection, ByVal fPRID As String, ByVal fRef As String)

        Dim K As String = UCase(fRef)
        If Dict.ContainsKey(K) Then
            With Dict.Item(K)
                .Count += 1
            End With
        Else
            Dim D As PAYERefs = New cFPSImport.PAYERefs(Con, fPRID, K)
            Dict.Add(K, D)
        End If

    End Sub

    ''' <summary>
    ''' The key comes from fKey rather than the reference. Two payrolls sharing one reference but
    ''' with different keys therefore get separate entries. If a key repeats with a different fRef,
    ''' the first stored reference is kept and only Count rises.
    ''' </summary>
    Private Sub AddPayrollRef(ByVal Con As DataConnection, ByVal fPRID As String, ByVal fRef As String, ByVal fKey As String)

        Dim K As String = UCase(fKey)
        If Dict.ContainsKey(K) Then
            With Dict.Item(K)
                .Count += 1
            End With
        Else
            Dim D As PAYERefs = New cFPSImport.PAYERefs(Con, fPRID, UCase(fRef))
            Dict.Add(K, D)
        End If

    End Sub

    ''' <summary>
    ''' Call this before tallying a new import. Without it, counts and entries from the previous run
    ''' carry over.
    ''' </summary>
    Public Sub InitRefDict()
        Dict.Clear()
    End Sub

    ''' <summary>
    ''' True when any one of the four calculation switches is set. The flags are plain fields, so
    ''' using Or rather than OrElse has no side effect.
    ''' </summary>
    Public ReadOnly Property DoCalcs() As Boolean
        Get
            Return CalcTax Or CalcNI Or CalcSL Or CalcDEA
        End Get
    End Property

    Public ReadOnly Property Loaded_XML_EmpRefTaxOff() As String
        Get
            Return m_Loaded_XML_EmpRefTaxOff
        End Get
    End Property

    ''' <summary>
    ''' Sorts the array in place, in the order defined by FPSComp. A Nothing array is left alone
    ''' instead of raising an error.
    ''' </summary>
    Private Sub sortRows(R() As FPSRow)
        If R IsNot Nothing Then
            Array.Sort(R, New FPSComp)
        End If
    End Sub

    Private RTY As String
    Private PerEnd As String
    Private relatedTaxYear As String
    Private mretDate As String
    Public Rows() As FPSRow = Nothing
    Public RC As Long

    ''' <summary>
    ''' String forms of the matching header and declaration booleans below, kept under the same
    ''' names with an Imported_ prefix.
    ''' </summary>
    Public Imported_BecauseSchemeCeased As String
    Public Imported_ForYear As String
    Public Imported_CeasedDate As String

    Public Imported_FreeOfTaxPaymentsMadeToEmployee As String
    Public Imported_ExpensesVouchersOrBenefitsFromOthers As String
    Public Imported_PersonEmployeedOutsideUKWorkedFor30DaysOrMore As String
    Public Imported_PayToSomeoneElse As String
    Public Imported_P11DFormsDue As String
    Public Imported_ServiceCompany As String
    Public UseTaxYearEnd As Integer
    Public GenIRMark() As String
    Public GenClass() As String
    Public GenMinDt() As String
    Public GenMaxDt() As String
    Public GenOffRef() As String
    Public GenOffNo() As String

    ''' <summary>
    ''' Each of these properties forwards to Properties. Setting one here changes what every other
    ''' reader of Properties sees.
    ''' </summary>
    Public Property AppDataPath() As String
        Get
            Return Properties.AppDataPath
        End Get
        Set(value As String)
            Properties.AppDataPath = value
        End Set
    End Property
    Public Property APP_REF() As String
        Get
            Return Properties.APP_REF
        End Get
        Set(ByVal value As String)
            Properties.APP_REF = value
        End Set
    End Property
    Public Property IsVista() As Boolean
        Get
            Return Properties.IsVista
        End Get
        Set(ByVal value As Boolean)
            Properties.IsVista = value
        End Set
    End Property
    Public Property SubTyp() As String
        Get
            Return Properties.SubTyp
        End Get
        Set(ByVal value As String)
            Properties.SubTyp = value
        End Set
    End Property
    ''' <summary>
    ''' Reads and writes Properties.EPSFolder, so FPSFolder and that setting share one stored value.
    ''' </summary>
    Public Property FPSFolder() As String
        Get
            Return Properties.EPSFolder
        End Get
        Set(ByVal value As String)
            Properties.EPSFolder = value
        End Set
    End Property
    Public Property PRODNM() As String
        Get
            Return Properties.PRODNM
        End Get
        Set(ByVal value As String)
            Properties.PRODNM = value
        End Set
    End Property
    Public Property PRODVER() As String
        Get
            Return Properties.PRODVER
        End Get
        Set(ByVal value As String)
            Properties.PRODVER = value
        End Set
    End Property
    Public Property SetYearFlag() As Boolean
        Get
            Return Properties.SetYearFlag
        End Get
        Set(ByVal value As Boolean)
            Properties.SetYearFlag = value
        End Set
    End Property


    Public Property CurrentTaxYearStartDate() As Date
        Get
            Return Properties.CurrentTaxYearStartDate
        End Get
        Set(value As Date)
            Properties.CurrentTaxYearStartDate = value
        End Set
    End Property

#Region "Dim's"


    Public Stats() As VELROLIXSubmitter.SubmitterStats
    Public RecCount() As Long
    Public MultiFPS As Boolean = False
    Private RequireECON As Boolean = False
    Public AutoProcess As Boolean = False
    Public PRFileGenBACSHash As Boolean = False
    Public IsPensions As Boolean
    Private SkipVal As Boolean = False
    Public Sheet As Integer
    Dim DC As Integer
    Dim SCols() As VELROLIXBase.SpreadsheetCols
    Dim SC As Integer
    Dim Keys As Collection
    Public HSCol As Integer = -1
    Public BHCol As Integer = -1
    Public GenPB As ProgressBar
    Public GenLbl As Label

    '+++Start Header Type Stuff (FinalSubmission, BecauseSchemeCeased, ForYear, ECON, CeasedDate)

#Region "Header Type Vars"
    '+++ Header Type Vars
    Public FinalSubmission As Boolean
    Public BecauseSchemeCeased As Boolean
    Public ForYear As Boolean
    Public ECON As String
    Public CeasedDate As String

    Public QuestionsAndDeclarations As Boolean
    Public FreeOfTaxPaymentsMadeToEmployee As Boolean
    Public ExpensesVouchersOrBenefitsFromOthers As Boolean
    Public PersonEmployeedOutsideUKWorkedFor30DaysOrMore As Boolean
    Public PayToSomeoneElse As Boolean
    Public P11DFormsDue As Boolean
    Public ServiceCompany As Boolean


    ''' <summary>
    ''' Each NotSet flag matches by name one of the declaration booleans above. It is kept separate
    ''' from that value, so a False answer and an unset answer can be told apart.
    ''' </summary>
    Public NotSetQuestionsAndDeclarations As Boolean
    Public NotSetFreeOfTaxPaymentsMadeToEmployee As Boolean
    Public NotSetExpensesVouchersOrBenefitsFromOthers As Boolean
    Public NotSetPersonEmployeedOutsideUKWorkedFor30DaysOrMore As Boolean
    Public NotSetPayToSomeoneElse As Boolean
    Public NotSetP11DFormsDue As Boolean
    Public NotSetServiceCompany As Boolean

#End Region


    ''+++End Header Type Stuff

#End Region


    ''' <summary>
    ''' Defaults to False. A caller must set it explicitly to change behaviour wherever it is
    ''' checked.
    ''' </summary>
    Public BypassCheck As Boolean = False

End Class
