Partial Class frmPlatDoc
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Friend WithEvents cmdPrint As System.Windows.Forms.Button
    Friend WithEvents cmdSign As System.Windows.Forms.Button
    Friend WithEvents cmdClnSeek As System.Windows.Forms.Button
    Friend WithEvents cmdRekvClear As System.Windows.Forms.Button
    Friend WithEvents frNalog As System.Windows.Forms.GroupBox
    Friend WithEvents lb101 As System.Windows.Forms.Label
    Friend WithEvents lb110 As System.Windows.Forms.Label
    Friend WithEvents lb109 As System.Windows.Forms.Label
    Friend WithEvents lb108 As System.Windows.Forms.Label
    Friend WithEvents lb107 As System.Windows.Forms.Label
    Friend WithEvents lb106 As System.Windows.Forms.Label
    Friend WithEvents lb105 As System.Windows.Forms.Label
    Friend WithEvents lb104 As System.Windows.Forms.Label
    Friend WithEvents tF109 As System.Windows.Forms.TextBox
    Friend WithEvents tF110 As System.Windows.Forms.TextBox
    Friend WithEvents tF105 As System.Windows.Forms.TextBox
    Friend WithEvents tF106 As System.Windows.Forms.TextBox
    Friend WithEvents tF107 As System.Windows.Forms.TextBox
    Friend WithEvents tF108 As System.Windows.Forms.TextBox
    Friend WithEvents tF101 As System.Windows.Forms.TextBox
    Friend WithEvents tF104 As System.Windows.Forms.TextBox
    Friend WithEvents frNazn As System.Windows.Forms.GroupBox
    Friend WithEvents tStavkaNds As System.Windows.Forms.TextBox
    Friend WithEvents cNDS As System.Windows.Forms.Button
    Friend WithEvents tNazn As System.Windows.Forms.TextBox
    Friend WithEvents lbDpolt As System.Windows.Forms.Label
    Friend WithEvents lbPriority As System.Windows.Forms.Label
    Friend WithEvents tPriority As System.Windows.Forms.TextBox
    Friend WithEvents tDpolt As System.Windows.Forms.TextBox
    Friend WithEvents lblDocStat As System.Windows.Forms.Label
    Friend WithEvents lblSIGN As System.Windows.Forms.Label
    Friend WithEvents cmdDesign As System.Windows.Forms.Button
    Friend WithEvents cmdNext As System.Windows.Forms.Button
    Friend WithEvents cmdPrev As System.Windows.Forms.Button
    Friend WithEvents btnNalogShow As System.Windows.Forms.Button
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents lb As System.Windows.Forms.Label
    Friend WithEvents FrameKP As System.Windows.Forms.GroupBox
    Friend WithEvents tSimKP1 As System.Windows.Forms.TextBox
    Friend WithEvents tKP1 As System.Windows.Forms.TextBox
    Friend WithEvents lbk As System.Windows.Forms.Label
    Friend WithEvents lbks As System.Windows.Forms.Label
    Friend WithEvents tSimKP4 As System.Windows.Forms.TextBox
    Friend WithEvents tSimKP3 As System.Windows.Forms.TextBox
    Friend WithEvents tSimKP2 As System.Windows.Forms.TextBox
    Friend WithEvents tKP4 As System.Windows.Forms.TextBox
#End Region

End Class
