Partial Class EPS
    Inherits System.Windows.Forms.Form

    Friend WithEvents RecSMP As System.Windows.Forms.TextBox
    Friend WithEvents NICCompOSPP As System.Windows.Forms.TextBox
    Friend WithEvents RecOSPP As System.Windows.Forms.TextBox
    Friend WithEvents NICCompSAP As System.Windows.Forms.TextBox
    Friend WithEvents RecSAP As System.Windows.Forms.TextBox
    Friend WithEvents NICCompASPP As System.Windows.Forms.TextBox
    Friend WithEvents RecASPP As System.Windows.Forms.TextBox
    Friend WithEvents CISDeds As System.Windows.Forms.TextBox
    Friend WithEvents lblSMP As System.Windows.Forms.Label
    Friend WithEvents lblRecSMP As System.Windows.Forms.Label
    Friend WithEvents lblNICCompOSPP As System.Windows.Forms.Label
    Friend WithEvents lblRecOSPP As System.Windows.Forms.Label
    Friend WithEvents lblSAP As System.Windows.Forms.Label
    Friend WithEvents lblSPP As System.Windows.Forms.Label
    Friend WithEvents lblSPBP As System.Windows.Forms.Label
    Friend WithEvents lblShPP As System.Windows.Forms.Label
    Friend WithEvents lblCISDeds As System.Windows.Forms.Label
    Friend WithEvents gbPV As System.Windows.Forms.GroupBox
    Friend WithEvents CancelBtn As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
End Class
