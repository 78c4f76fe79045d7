' Holds the state for importing year-end rows. Callers and other parts of the partial class set
' the CSV options, submission flags and per-submission arrays as public fields. ImportGlobal reads
' the employer office number and PAYE reference from an XML node into the read-only
' Loaded_XML_EmpRefTaxOff value, and passes part of the related tax year back to the caller.
' sortRows orders an EYURow array in place using EYUComp. The properties in the two regions keep
' no state of their own: each get and set passes straight through to the same-named member of
' Properties.
Imports VELROLIXBase
Imports VELROLIXBase.cVELROLIX_Base
Imports VELROLIXDataClasses
Imports ElriLor.My.Resources
Imports VELROLIXSubmissions
Imports VELROLIXSubmitter
Imports VELROLIXSubmitter.SubmitHelper
Imports VELROLIXSubmitter.Misc
Imports Microsoft.VisualBasic.FileIO
Imports System.Xml
Imports System.Data.OleDb
Imports System.Collections.Generic
Imports System.Security.Cryptography.X509Certificates


Imports System.Threading.Thread

Partial Public Class cEYUImport
    Inherits _IImport

    Public CSV_Delimeter As String
    Public CSV_IncHdrs As Boolean
    Public CSV_DateForm As String
    Public CSV_DataEnc As Boolean = True

    Private validEconEntered As String = ""

    Public CDGOpen As OpenFileDialog
    Public MoveEYU As MoveEYU
    Public SubmitStatistics As VELROLIXSubmitter.Misc.SubmitStatistics

    Public MoveReceipt As VELROLIXSubmitter.Misc.MoveReceipt
    Public NextFileName As NextFileName
    Public LoadPRData As LoadPRData

    Public EPS_YEAR As String
    Public UseTaxYearEnd As Integer

    ''' <summary>
    ''' Starts empty, so Loaded_XML_EmpRefTaxOff returns "" until ImportGlobal has read a node that
    ''' has both an office number and a reference.
    ''' </summary>
    Private m_Loaded_XML_EmpRefTaxOff As String = ""

    Public GenIRMark() As String
    Public GenClass() As String
    Public GenMinDt() As String
    Public GenMaxDt() As String
    Public GenOffRef() As String
    Public GenOffNo() As String
    Public Stats() As SubmitterStats
    Public RecCount() As Long
    Public PayrollIDLookup As Dictionary(Of String, String)
    Public UsePR As Boolean
    Public SenderID As String
    Public Sheet As Integer
    Public HSCol As Integer = -1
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
    Private RTY As String
    Private PerEnd As String
    Private relatedTaxYear As String
    Private mretDate As String

    ''' <summary>
    ''' Array.Sort reorders the caller's array in place using EYUComp's comparison, so nothing is
    ''' returned. A Nothing array makes Array.Sort throw, so Rows must be filled before this is
    ''' called.
    ''' </summary>
    Private Sub sortRows(ByVal R() As EYURow)
        Array.Sort(R, New EYUComp())
    End Sub

    Public Rows() As EYURow = Nothing
    Public RC As Long
    Private DC As Integer
    Private SCols() As SpreadsheetCols
    Private SC As Integer
    Private Keys As Collection
    Public BypassCheck As Boolean = False

    Public ReadOnly Property Loaded_XML_EmpRefTaxOff() As String
        Get
            Return m_Loaded_XML_EmpRefTaxOff
        End Get
    End Property

    ''' <summary>
    ''' RTY here is a ByRef parameter that hides the private RTY field, so the result goes into
    ''' whatever variable the caller passes rather than automatically into the field.
    ''' </summary>
    Private Sub ImportGlobal(ByVal Nd As XmlNode, ByRef RTY As String)
        Dim Off As String
        Dim Ref As String

        Off = ImportXML.GetXMLVal(Nd, "EmpRefs/OfficeNo")
        Ref = ImportXML.GetXMLVal(Nd, "EmpRefs/PayeRef")


        ' Mid is 1-based, so this takes the fourth and fifth characters of RelatedTaxYear; for
        ' example, "abcdef" gives "de". If the text has fewer than four characters, the result is
        ' "".
        RTY = Mid(ImportXML.GetXMLVal(Nd, "RelatedTaxYear"), 4, 2)

        ' Both parts must be non-empty; for example, Off "123" and Ref "AB456" give "123/AB456".
        ' Otherwise the value is reset to "", so a reference read from an earlier node does not
        ' survive.
        If Off <> "" And Ref <> "" Then
            m_Loaded_XML_EmpRefTaxOff = Off & "/" & Ref
        Else
            m_Loaded_XML_EmpRefTaxOff = ""
        End If


    End Sub

#Region "Properties exposed through VELROLIXSubmitter"
    ''' <summary>
    ''' Pass-through only: nothing is validated or cached here, so reading straight after a set
    ''' returns whatever Properties now holds.
    ''' </summary>
    Public Property AppDataPath() As String
        Get
            Return Properties.AppDataPath
        End Get
        Set(ByVal value As String)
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

    Public Property EYUFolder() As String
        Get
            Return Properties.EYUFolder
        End Get
        Set(ByVal value As String)
            Properties.EYUFolder = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the neighbouring properties, these two name VELROLIXSubmitter.Misc.Properties in full
    ''' rather than relying on the imported Properties name.
    ''' </summary>
    Public Property PRODNM() As String
        Get
            Return VELROLIXSubmitter.Misc.Properties.PRODNM
        End Get
        Set(ByVal Value As String)
            VELROLIXSubmitter.Misc.Properties.PRODNM = Value
        End Set
    End Property

    Public Property PRODVER() As String
        Get
            Return VELROLIXSubmitter.Misc.Properties.PRODVER
        End Get
        Set(ByVal Value As String)
            VELROLIXSubmitter.Misc.Properties.PRODVER = Value
        End Set
    End Property
#End Region

#Region "SetMenus"
    ''' <summary>
    ''' Like the properties above, SetYearFlag and CurrentTaxYearStartDate forward to Properties,
    ''' and any value is stored exactly as given.
    ''' </summary>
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
        Set(ByVal value As Date)
            Properties.CurrentTaxYearStartDate = value
        End Set
    End Property

#End Region

End Class
