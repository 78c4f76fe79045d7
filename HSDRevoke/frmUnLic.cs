using System;
using System.Windows.Forms;

namespace HSDRevoke
{
    /// <summary>
    /// The revoke dialog: shows the installed licence and the revoke code made from it, and
    /// revokes the licence on the licence server; only the server's acceptance removes the
    /// licence from this computer and sets Revoke_Main.Revoked.
    /// </summary>
    internal partial class frmUnLic : Form
    {
        public frmUnLic()
        {
            InitializeComponent();
        }

        private void frmUnLic_Load(object sender, EventArgs e)
        {
            string sn = Revoke_Main.SerNo;
            string pn = Revoke_Main.PinNo;
            txtLicNo.Text = Revoke_Main.LicNo;
            txtSerNo.Text = sn;
            try
            {
                txtRevCode.Text = Revoke_Main.CL.GenerateRevokeCode(ref sn, ref pn);
            }
            catch (Exception ex)
            {
                lblMsg.Text = "No revoke code: " + ex.Message;
                btnRevoke.Enabled = false;
            }
        }

        private void btnRevoke_Click(object sender, EventArgs e)
        {
            string sn = Revoke_Main.SerNo;
            string pn = Revoke_Main.PinNo;
            lblMsg.Text = "";
            try
            {
                Revoke_Main.CL.LicenseNumber = Revoke_Main.LicNo;
                Revoke_Main.CL.MsgTxtBox = lblMsg;
                if (Revoke_Main.CL.OnlineRevoke(ref sn, ref pn))
                {
                    Revoke_Main.CL.KillLicenceFile();
                    Revoke_Main.Revoked = true;
                    btnRevoke.Enabled = false;
                }
            }
            catch (Exception ex)
            {
                lblMsg.Text = ex.Message;
            }
        }

        private void btnClose_Click(object sender, EventArgs e)
        {
            Close();
        }
    }
}
