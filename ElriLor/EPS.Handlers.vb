' Handles events for the form's controls. Almost every edit, selection or check change calls
' DisableBtn, which turns off the submit and view buttons. ShowHideAL decides whether the levy
' fields are shown by passing the selected payroll item's data to the optional IsALNotRequired
' delegate. FindBtn opens a SelectPayroll dialog, repopulates the list through PopLV and then
' selects the chosen ID. ShowEPS and IsALNotRequired are each checked for Nothing before they are
' invoked.
Imports AlveNia 'VELROLIX140115 New Namespace
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.Compatibility.VB6


Partial Public Class EPS
    Inherits System.Windows.Forms.Form

#Region "Public Properties"
#End Region

    Public WithEvents lstPayroll As System.Windows.Forms.ComboBox

    Private Sub chkPIA_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkPIA.CheckedChanged
        If chkPIA.Checked = True Then
            ' Checking sets the from-date to NextTaxMonth2. Unchecking instead blanks both ISO
            ' date values.
            PIAFDDate = NextTaxMonth2
        Else
            PIAFDISO = ""
            PIATDISO = ""
        End If
        ' Runs whether the box was checked or unchecked.
        DisableBtn()
    End Sub

    Private Sub ImpExcCSVBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ImpExcCSVBtn.Click
        ' Does nothing when no ShowEPS delegate has been assigned.
        If Not (ShowEPS Is Nothing) Then
            ShowEPS.Invoke()
        End If
    End Sub

    Private Sub chkIncCeased_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkIncCeased.CheckedChanged
        PopLV()
    End Sub

    Private Sub MonthNo_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MonthNo.TextChanged
        ' Writing TaxMnthForLevy raises its TextChanged event, which the shared handler below also
        ' handles, so ShowHideAL and DisableBtn run too.
        TaxMnthForLevy.Text = MonthNo.Text
    End Sub

    Private Sub CISDeds_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CISDeds.TextChanged
    End Sub
    Private Sub DisableBtn()
        SubFileBtn.Enabled = False
        ViewFileBtn.Enabled = False
    End Sub
    Private Sub NPFPFDYear_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NICCompSMP.TextChanged, RecSMP.TextChanged, NICCompOSPP.TextChanged, RecOSPP.TextChanged, AccHolder.TextChanged, NICCompSAP.TextChanged, RecSAP.TextChanged, NICCompASPP.TextChanged, RecASPP.TextChanged, chkNPFP.CheckedChanged, NPFPTDYear.TextChanged, NPFPTDMonth.TextChanged, NPFPTDDay.TextChanged, NPFPFDYear.TextChanged, NPFPFDMonth.TextChanged, NPFPFDDay.TextChanged, PIATDYear.TextChanged, PIATDMonth.TextChanged, PIATDDay.TextChanged, PIAFDYear.TextChanged, PIAFDMonth.TextChanged, PIAFDDay.TextChanged, AccNo.TextChanged, BSocRef.TextChanged, SortCode.TextChanged, AnnALAmt.TextChanged, ApprLevy.TextChanged, TaxMnthForLevy.TextChanged, NICCompSPBP.TextChanged, RecSPBP.TextChanged
        ' Passing clr = False means the levy values are never cleared from here; only their
        ' visibility is recalculated.
        ShowHideAL(False, False)
        DisableBtn()
    End Sub

    Private Sub optEAIY_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optEAIY.CheckedChanged, optEAINS.CheckedChanged, optEAIN.CheckedChanged
        ' The event fires for both the newly unchecked and the newly checked button. Filtering on
        ' Checked runs showHideDem once per switch, but DisableBtn still runs twice.
        If CType(sender, RadioButton).Checked = True Then
            showHideDem()
        End If
        DisableBtn()
    End Sub
    Private Sub showHideDem()
        Dim isEAY As Boolean = optEAIY.Checked
        ' Every time optEAIY is selected, all five checkboxes are reset. Each reset that changes a
        ' box raises its CheckedChanged event, which calls DisableBtn.
        gbDeMinimisStateAid.Visible = isEAY
        If isEAY Then
            chkDMSAAgri.Checked = False
            chkDMSAFish.Checked = False
            chkDMSARoadT.Checked = False
            chkDMSANonApp.Checked = False
            chkDMSAInd.Checked = False
        End If
    End Sub
    Private Sub lstPayroll_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstPayroll.SelectedIndexChanged
        DisableBtn()
    End Sub
    Private Sub ShowHideAL(ByVal ForceShow As Boolean, ByVal clr As Boolean)
        Dim ShowAllDets As Boolean = True
        ' The details stay shown unless every condition holds. For example, with SelectedIndex =
        ' -1 the delegate is never called, so the fields remain visible.
        If Not (ForceShow) AndAlso Not (IsALNotRequired Is Nothing) AndAlso lstPayroll.SelectedIndex > -1 Then
            If IsALNotRequired.Invoke(GetItemData(lstPayroll, lstPayroll.SelectedIndex)) = True Then
                ShowAllDets = False
            End If
        End If

        lblApprLevy.Visible = ShowAllDets
        ApprLevy.Visible = ShowAllDets
        lblAnnALAmt.Visible = ShowAllDets
        AnnALAmt.Visible = ShowAllDets
        ' Values are cleared only when the fields are hidden and the caller asked for clearing.
        If (ShowAllDets = False) And (clr = True) Then
            ApprLevy.Text = ""
            AnnALAmt.Text = ""
            TaxMnthForLevy.Text = ""
        End If
        If ShowAllDets = True Then
            Dim shm As Boolean = False
            ' For example, ApprLevy = "" and AnnALAmt = "100" gives shm = True, so the levy month
            ' is shown.
            If ApprLevy.Text <> "" Or AnnALAmt.Text <> "" Then shm = True
            lblTaxMnthForLevy.Visible = shm
            TaxMnthForLevy.Visible = shm
        Else
            lblTaxMnthForLevy.Visible = False
            TaxMnthForLevy.Visible = False
        End If

    End Sub

    Private Sub FindBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FindBtn.Click
        Dim sp As New SelectPayroll
        sp.InitForm(chkIncCeased.Checked, DataCon) 'VELROLIX160930
        sp.ShowDialog()
        If sp.IsOK = True Then
            ' If this changes the checkbox, its handler already calls PopLV, so the list is
            ' populated twice. The list must be filled before SetLstOnID searches it for prID.
            chkIncCeased.Checked = sp.IncCeased
            PopLV()
            SetLstOnID(lstPayroll, sp.prID)
        End If
    End Sub

    Private Sub SetFieldOnTaxYear()
        ' isEY is fixed at True, so the four EA labels are always shown and the two EAP labels
        ' hidden.
        Dim isEY As Boolean = True
        showHideDem()
        lblEA1.Visible = isEY
        lblEA2.Visible = isEY
        lblEA3.Visible = isEY
        lblEA4.Visible = isEY
        lblEAP1.Visible = Not isEY
        lblEAP2.Visible = Not isEY
    End Sub

    Private Sub chkDMSAAgri_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDMSAAgri.CheckedChanged, chkDMSAFish.CheckedChanged, chkDMSARoadT.CheckedChanged, chkDMSANonApp.CheckedChanged, chkDMSAInd.CheckedChanged
        ' Any de minimis checkbox change disables the buttons.
        DisableBtn()
    End Sub
End Class
