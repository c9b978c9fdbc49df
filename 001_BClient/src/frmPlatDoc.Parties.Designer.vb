Partial Class frmPlatDoc
    Inherits System.Windows.Forms.Form

    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents frSender As System.Windows.Forms.GroupBox
    Friend WithEvents tKPPA As System.Windows.Forms.TextBox
    Friend WithEvents tINNA As System.Windows.Forms.TextBox
    Friend WithEvents lbKPPA As System.Windows.Forms.Label
    Friend WithEvents lbINNA As System.Windows.Forms.Label
    Friend WithEvents tCNameA As System.Windows.Forms.TextBox
    Friend WithEvents lbRscha As System.Windows.Forms.Label
    Friend WithEvents cmbRscha As System.Windows.Forms.ComboBox
    Friend WithEvents frReceiver As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmbRschb As System.Windows.Forms.ComboBox
    Friend WithEvents tCNameB As System.Windows.Forms.TextBox
    Friend WithEvents lbKPPB As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents tKPPB As System.Windows.Forms.TextBox
    Friend WithEvents tINNB As System.Windows.Forms.TextBox
    Friend WithEvents frBSender As System.Windows.Forms.GroupBox
    Friend WithEvents lbKSA As System.Windows.Forms.Label
    Friend WithEvents tBNameA As System.Windows.Forms.TextBox
    Friend WithEvents lbBICA As System.Windows.Forms.Label
    Friend WithEvents tBicA As System.Windows.Forms.TextBox
    Friend WithEvents tKschA As System.Windows.Forms.TextBox
    Friend WithEvents frBReceiver As System.Windows.Forms.GroupBox
    Friend WithEvents tKschB As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents tBNameB As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents tBicB As System.Windows.Forms.TextBox
    Friend WithEvents cmbTdoc As System.Windows.Forms.ComboBox
    Friend WithEvents tNplat As System.Windows.Forms.TextBox
    Friend WithEvents lbNumDoc As System.Windows.Forms.Label
    Friend WithEvents tDplat As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents cmbPochta As System.Windows.Forms.ComboBox
    Friend WithEvents lbPost As System.Windows.Forms.Label
    Friend WithEvents lblSplatStr As System.Windows.Forms.Label
    Friend WithEvents tSplatRub As System.Windows.Forms.TextBox
    Friend WithEvents TSplatKop As System.Windows.Forms.TextBox
    Friend WithEvents cmdBnkSeek As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
End Class
