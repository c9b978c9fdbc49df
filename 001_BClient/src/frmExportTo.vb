''' <summary>
''' Dialog with an OK button that only closes it, restoring the form's saved settings on load and
''' saving them again on closing.
''' </summary>
Public Class frmExportTo

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.Close()
    End Sub

    Private Sub frmExportTo_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Call SaveFormSetting(Me, False)
    End Sub

    Private Sub frmExportTo_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Call RestoreFormSetting(Me, False)
    End Sub

End Class
