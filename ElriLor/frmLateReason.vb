' Shows a fixed list of lettered reasons in a combo box and hands the chosen reason's letter back
' to the caller. LateReasonList fills itself with eight entries through ListFlds.AddRow. The
' caller must call LoadData before showing the form; it binds that list to cboLRR with nothing
' selected and fills the employee and date fields. Only the Continue button sets IsOK, LateReason
' and AppToAll, so closing any other way leaves IsOK False and LateReason empty.
Imports System.ComponentModel

Public Class frmLateReason

#Region "  List Classes"
    Public Class ListFld
        Private m_ID As Integer
        Public Property ID() As Integer
            Get
                Return m_ID
            End Get
            Set(ByVal value As Integer)
                m_ID = value
            End Set
        End Property
        Private m_Text As String
        Public Property Text() As String
            Get
                Return m_Text
            End Get
            Set(ByVal value As String)
                m_Text = value
            End Set
        End Property
        Private m_Ref As String
        Public Property Ref() As String
            Get
                Return m_Ref
            End Get
            Set(ByVal value As String)
                m_Ref = value
            End Set
        End Property
        ''' <summary>
        ''' The -1 default gives entries built without an ID, through the first two constructors, an
        ''' ID that matches no list position.
        ''' </summary>
        Private Sub Init(Optional ByVal fTxt As String = "", Optional ByVal fRef As String = "", Optional ByVal fID As Long = -1)
            m_Text = fTxt
            m_Ref = fRef
            m_ID = fID
        End Sub
        Public Sub New()
            Init()
        End Sub
        Public Sub New(ByVal fTxt As String)
            Init(fTxt)
        End Sub
        Public Sub New(ByVal fTxt As String, ByVal fRef As String)
            Init(fTxt, fRef)
        End Sub
        Public Sub New(ByVal fTxt As String, ByVal fRef As String, ByVal fID As Integer)
            Init(fTxt, fRef, fID)
        End Sub
        ''' <summary>
        ''' Returning Text lets a bound list show the description even where DisplayMember is not
        ''' set.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return m_Text
        End Function
    End Class
    Public Class ListFlds
        Inherits BindingList(Of ListFld)

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub ClearList()
            MyBase.Clear()
        End Sub

        ''' <summary>
        ''' The ID is the current Count, so inserting at that index appends: the first row gets 0
        ''' and the eighth gets 7. IDs match positions only while rows are appended after a
        ''' ClearList or a fresh list.
        ''' </summary>
        Public Sub AddRow(ByVal Txt As String, ByVal Ref As String)
            Dim fID As Integer = Count()

            MyBase.Insert(fID, New ListFld(Txt, Ref, fID))
        End Sub

        ''' <summary>
        ''' The text doubles as the Ref value.
        ''' </summary>
        Public Sub AddRow(ByVal Txt As String)
            Dim fID As Integer = Count()

            MyBase.Insert(fID, New ListFld(Txt, Txt, fID))
        End Sub
    End Class
    Public Class LateReasonList
        Inherits ListFlds

        Public Sub New()
            MyBase.New()
            ' The second argument is what LateReason returns, so picking "Reasonable excuse"
            ' yields "G".
            AddRow("Notional payment: Payment to Expat by third party or overseas employer", "A")
            AddRow("Notional payment: Employment related security", "B")
            AddRow("Notional payment: Other", "C")
            AddRow("Payment subject to Class 1 NICs but P11D/P9D for tax", "D")
            AddRow("Micro Employer using temporary ""on or before"" relaxation", "E")
            AddRow("No working sheet required; Impractical to report", "F")
            AddRow("Reasonable excuse", "G")
            AddRow("Correction to earlier submission", "H")
        End Sub
    End Class
#End Region

    Private _LRLst As New LateReasonList
    Private m_IsOK As Boolean = False
    Private m_LateReason As String = ""
    Private m_AppToAll As Boolean = False

#Region " Public Properties "
    Public ReadOnly Property IsOK() As Boolean
        Get
            Return m_IsOK
        End Get
    End Property
    Public ReadOnly Property LateReason() As String
        Get
            Return m_LateReason
        End Get
    End Property
    Public ReadOnly Property AppToAll() As Boolean
        Get
            Return m_AppToAll
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Gives an empty string when nothing is selected, as happens if Continue is pressed straight
    ''' after LoadData.
    ''' </summary>
    Private ReadOnly Property SLRR() As String
        Get
            Dim lfx As ListFld
            Dim rc As String

            lfx = cboLRR.SelectedItem
            If lfx Is Nothing Then
                rc = ""
            Else
                rc = lfx.Ref
            End If
            SLRR = rc
        End Get
    End Property
    Public Sub LoadData(ByVal EmpName As String, ByVal WorksNo As String, ByVal Dt As String, ByVal Typ As String)
        cboLRR.DataSource = _LRLst
        cboLRR.DisplayMember = "Text"
        ' Binding a DataSource selects the first item, so without this reset "A" would be
        ' preselected and the user would not be made to choose.
        cboLRR.SelectedIndex = -1
        txtEmpName.Text = EmpName
        txtWrkNo.Text = WorksNo
        txtLvDt.Text = Converters.FormatD(Dt)
        lblDate.Text = Trim(Typ) & " Date"
    End Sub

    Private Sub CancelBtn_Click(sender As Object, e As EventArgs) Handles CancelBtn.Click
        Me.Close()
    End Sub

    Private Sub ContinueBtn_Click(sender As Object, e As EventArgs) Handles ContinueBtn.Click
        ' No selection is required here, so IsOK can be True while LateReason is empty.
        m_AppToAll = chkATA.Checked
        m_LateReason = SLRR
        m_IsOK = True
        Me.Close()
    End Sub

End Class
