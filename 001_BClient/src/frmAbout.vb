' About window: its link passes WWW_BANK to StartItask, any key press reaching the form closes it,
' and double-clicking lbHid displays hiddenTx through ShowText.
Imports System.Windows.Forms

Public Class frmAbout

    Private Sub LinkLabel1_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        StartItask(WWW_BANK)
    End Sub

    Private Sub frmAbout_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        Me.Close()
    End Sub

    Private Sub lbHid_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbHid.DoubleClick
        ' The title reads "Debug" and the last two strings read "Print" and "Close".
        ShowText(hiddenTx, "Отладка", False, "Печать", "Закрыть")
    End Sub
End Class
