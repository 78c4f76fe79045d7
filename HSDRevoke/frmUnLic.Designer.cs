namespace HSDRevoke
{
    internal partial class frmUnLic
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
                components.Dispose();
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.lblLicNo = new System.Windows.Forms.Label();
            this.txtLicNo = new System.Windows.Forms.TextBox();
            this.lblSerNo = new System.Windows.Forms.Label();
            this.txtSerNo = new System.Windows.Forms.TextBox();
            this.lblRevCode = new System.Windows.Forms.Label();
            this.txtRevCode = new System.Windows.Forms.TextBox();
            this.lblMsg = new System.Windows.Forms.Label();
            this.btnRevoke = new System.Windows.Forms.Button();
            this.btnClose = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // lblLicNo
            // 
            this.lblLicNo.Location = new System.Drawing.Point(12, 15);
            this.lblLicNo.Size = new System.Drawing.Size(90, 20);
            this.lblLicNo.Text = "Licence Key";
            // 
            // txtLicNo
            // 
            this.txtLicNo.Location = new System.Drawing.Point(108, 12);
            this.txtLicNo.ReadOnly = true;
            this.txtLicNo.Size = new System.Drawing.Size(280, 20);
            // 
            // lblSerNo
            // 
            this.lblSerNo.Location = new System.Drawing.Point(12, 43);
            this.lblSerNo.Size = new System.Drawing.Size(90, 20);
            this.lblSerNo.Text = "Serial Number";
            // 
            // txtSerNo
            // 
            this.txtSerNo.Location = new System.Drawing.Point(108, 40);
            this.txtSerNo.ReadOnly = true;
            this.txtSerNo.Size = new System.Drawing.Size(280, 20);
            // 
            // lblRevCode
            // 
            this.lblRevCode.Location = new System.Drawing.Point(12, 71);
            this.lblRevCode.Size = new System.Drawing.Size(90, 20);
            this.lblRevCode.Text = "Revoke Code";
            // 
            // txtRevCode
            // 
            this.txtRevCode.Location = new System.Drawing.Point(108, 68);
            this.txtRevCode.ReadOnly = true;
            this.txtRevCode.Size = new System.Drawing.Size(280, 20);
            // 
            // lblMsg
            // 
            this.lblMsg.Location = new System.Drawing.Point(12, 98);
            this.lblMsg.Size = new System.Drawing.Size(376, 45);
            // 
            // btnRevoke
            // 
            this.btnRevoke.Location = new System.Drawing.Point(200, 150);
            this.btnRevoke.Size = new System.Drawing.Size(107, 23);
            this.btnRevoke.TabIndex = 0;
            this.btnRevoke.Text = "Revoke Online";
            this.btnRevoke.Click += new System.EventHandler(this.btnRevoke_Click);
            // 
            // btnClose
            // 
            this.btnClose.Location = new System.Drawing.Point(313, 150);
            this.btnClose.Size = new System.Drawing.Size(75, 23);
            this.btnClose.TabIndex = 1;
            this.btnClose.Text = "Close";
            this.btnClose.Click += new System.EventHandler(this.btnClose_Click);
            // 
            // frmUnLic
            // 
            this.CancelButton = this.btnClose;
            this.ClientSize = new System.Drawing.Size(400, 185);
            this.Controls.Add(this.lblLicNo);
            this.Controls.Add(this.txtLicNo);
            this.Controls.Add(this.lblSerNo);
            this.Controls.Add(this.txtSerNo);
            this.Controls.Add(this.lblRevCode);
            this.Controls.Add(this.txtRevCode);
            this.Controls.Add(this.lblMsg);
            this.Controls.Add(this.btnRevoke);
            this.Controls.Add(this.btnClose);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmUnLic";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "   Revoke Licence";
            this.Load += new System.EventHandler(this.frmUnLic_Load);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private System.Windows.Forms.Label lblLicNo;
        private System.Windows.Forms.TextBox txtLicNo;
        private System.Windows.Forms.Label lblSerNo;
        private System.Windows.Forms.TextBox txtSerNo;
        private System.Windows.Forms.Label lblRevCode;
        private System.Windows.Forms.TextBox txtRevCode;
        private System.Windows.Forms.Label lblMsg;
        private System.Windows.Forms.Button btnRevoke;
        private System.Windows.Forms.Button btnClose;
    }
}
