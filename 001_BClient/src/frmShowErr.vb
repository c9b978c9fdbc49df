''' <summary>
''' Shows the error text passed to set_text in a box, and OKButton_Click closes the form.
''' </summary>
Public NotInheritable Class frmShowErr

    Public Sub set_text(ByVal err_text As String)
        txParamErrors.Text = err_text
    End Sub

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

End Class
