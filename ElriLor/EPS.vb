' Declares the designer-side half of a Windows Forms dialog: its text boxes, labels and tooltip,
' plus fields for state used by the rest of the partial class, such as string arrays, file paths,
' flags and public members that callers can assign. The constructor builds the controls through
' InitializeComponent before anything else touches them. Dispose frees the designer's component
' container before the base form's own cleanup.
Imports System.Diagnostics
Imports System.Math
Imports VELROLIXXmlViewer
Imports VELROLIXSubmitter
Imports DorveTor

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class EPS
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' Public, unlike the Friend controls below, so code outside this assembly can reach it.
    ''' </summary>
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents NICCompSMP As System.Windows.Forms.TextBox
    Friend WithEvents NICCompSNCP As Windows.Forms.TextBox
    Friend WithEvents RecSNCP As Windows.Forms.TextBox
    Friend WithEvents Label33 As Windows.Forms.Label
    Friend WithEvents Label31 As Windows.Forms.Label
    Friend WithEvents Label30 As Windows.Forms.Label
    Friend WithEvents Label19 As Windows.Forms.Label
    Friend WithEvents Label17 As Windows.Forms.Label
    Friend WithEvents Label16 As Windows.Forms.Label
    Friend WithEvents Label15 As Windows.Forms.Label
    Friend WithEvents Label9 As Windows.Forms.Label
    Friend WithEvents Label35 As Windows.Forms.Label
    Friend WithEvents Label34 As Windows.Forms.Label
    Friend WithEvents Label37 As Windows.Forms.Label
    Friend WithEvents Label36 As Windows.Forms.Label

    ''' <summary>
    ''' Starts as False when the form is created; nothing in this file changes it.
    ''' </summary>
    Private importing As Boolean = False
    Public ShowEPS As ShowEPSImport
    Private SenderID As String
    Public RecFile As String = ""
    Public Submitted As Boolean = False
    Private XMLFile As String
    Private XMLConts As String
    ''' <summary>
    ''' These six arrays are declared without a size, so they stay Nothing until the class assigns
    ''' them.
    ''' </summary>
    Private GenIRMark() As String
    Private GenClass() As String
    Private GenMinDt() As String
    Private GenMaxDt() As String
    Private GenOffRef() As String
    Private GenOffNo() As String

    Public Stats() As VELROLIXSubmitter.SubmitterStats
    Public ValidateFolder As ValidateFolder
    Public DataCon As AlveNia.DataConnection
    Public ValidSenderDetails As ValidSenderDetails
    Public MoveEPS As MoveEPS
    Public SubmitStatistics As VELROLIXSubmitter.Misc.SubmitStatistics
    Public MoveReceipt As VELROLIXSubmitter.Misc.MoveReceipt
    Public NextFileName As NextFileName
    Public LoadPRData As LoadPRData
    Public GetALDetails As LoadALData
    Public IsALNotRequired As IsALNotReq
    Public AutoLoadData As Boolean
    ''' <summary>
    ''' Starts at -1 rather than the Integer default of 0.
    ''' </summary>
    Public AutosetPR As Integer = -1
    Private mAppRef As String
    Public ReqPwd As Boolean
    Public ReqSndrID As Boolean
    Public DefPath As String

    Public ValidateIRMark As Boolean = False
    Private m_UseTaxMonth As Date
    Private m_ORTaxMonth As Boolean = False
    Private XMLRef As String = ""

    ''' <summary>
    ''' InitializeComponent must run first so the WithEvents controls exist before any handler or
    ''' caller uses them.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        ' The container can be Nothing, and it is released only on the explicit dispose path, not
        ' during finalization.
        If Disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' Runs whatever the flag is, so the base form always gets its own cleanup.
        MyBase.Dispose(Disposing)
    End Sub

End Class
