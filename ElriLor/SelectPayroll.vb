' Payroll picker dialog. InitForm must run first, because it supplies the data connection that
' every list refill uses. Typing in either filter box or toggling the ceased checkbox refills the
' list through PopLV. OK, or a double-click on an item, stores the chosen item's ID and the
' checkbox state, sets IsOK and closes the form. Cancel closes the form with IsOK left False, so
' callers should read prID and IncCeased only when IsOK is True.
Option Strict Off
Option Explicit On 
Imports AlveNia

Public Class SelectPayroll
#Region "Variables"
    Protected m_DataCon As DataConnection
    Protected m_IsOK As Boolean = False
    Protected m_prID As Long = 0
    Protected m_IncCeased As Boolean = False
#End Region

#Region "Properties"

    Public ReadOnly Property IsOK() As Boolean
        Get
            Return m_IsOK
        End Get
    End Property

    Public ReadOnly Property prID() As Long
        Get
            Return m_prID
        End Get
    End Property

    Public ReadOnly Property IncCeased() As Boolean
        Get
            Return m_IncCeased
        End Get
    End Property
#End Region

#Region "Public functions"
    Public Sub InitForm(ByVal f_IncCeased As Boolean, _
                        ByVal f_DataCon As DataConnection)
        m_DataCon = f_DataCon


        ' The connection is assigned above first because setting Checked may raise CheckedChanged,
        ' which refills the list through m_DataCon.
        chkIncCeased.Checked = f_IncCeased
        m_IncCeased = f_IncCeased
        PopLV()
    End Sub


#End Region

#Region "Event Handlers"

    Private Sub findPName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles findPName.TextChanged, findPRef.TextChanged, chkIncCeased.CheckedChanged
        PopLV()
    End Sub

    Private Sub PopLV()
        Dim ActiveOnly As Boolean = True

        ' A ticked box means ceased payrolls are included, so the filter stops restricting to
        ' active ones.
        If chkIncCeased.Checked Then ActiveOnly = False

        m_DataCon.PopulatePRLv(lvPayrolls, findPName.Text, findPRef.Text, ActiveOnly, Nothing)
    End Sub

    Private Sub CancelBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CancelBtn.Click
        Me.Close()
    End Sub

    Private Sub OkBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OkBtn.Click
        If lvPayrolls.SelectedItems.Count = 0 Then
            MsgBox("Please select a payroll")
            Exit Sub
        End If

        ' Only the first selected item counts, and its Tag is converted through a string to the
        ' ID.
        m_prID = Converters.CDecL(CStr(lvPayrolls.SelectedItems(0).Tag))
        m_IncCeased = chkIncCeased.Checked

        m_IsOK = True
        Me.Close()
    End Sub

    Protected m_CurX As Integer
    Protected m_CurY As Integer

    Private Sub lvPayrolls_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lvPayrolls.DoubleClick
        Dim myInfo As ListViewHitTestInfo
        ' DoubleClick gives no coordinates, so the last position recorded by MouseMove locates the
        ' item under the pointer.
        myInfo = lvPayrolls.HitTest(m_CurX, m_CurY)
        If Not myInfo Is Nothing AndAlso Not myInfo.Item Is Nothing Then
            myInfo.Item.Selected = True
            OkBtn_Click(eventSender, eventArgs)
        End If
    End Sub

    Private Sub lvPayrolls_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lvPayrolls.MouseMove
        m_CurX = eventArgs.X
        m_CurY = eventArgs.Y
    End Sub

    Private Sub lvPayrolls_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lvPayrolls.SelectedIndexChanged
    End Sub

#End Region

End Class
