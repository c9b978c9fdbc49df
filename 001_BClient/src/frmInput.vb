''' <summary>
''' Single-line text prompt whose result is read from text_in. text_in mirrors the text box on every
''' change. Enter closes with DialogResult OK, and Escape empties text_in and closes without setting
''' OK. F2 replaces the text with clipboard text. The window's settings are restored on load and
''' saved on closing through RestoreFormSetting and SaveFormSetting.
''' </summary>
Public Class frmInput
    Public text_in As String = ""

    Private Sub txInput_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txInput.KeyPress
        Dim Key As Integer = Asc(e.KeyChar)

        ' Enter and Escape are caught here by character code 13 and 27.
        If Key = 13 Then                        ' Enter
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        ElseIf Key = 27 Then                    ' Escape
            ' text_in is cleared so a caller reading it after Escape gets an empty string.
            text_in = ""
            Me.Close()
        End If
    End Sub

    Private Sub txInput_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txInput.KeyUp
        Select Case e.KeyCode

            Case System.Windows.Forms.Keys.F2
                ' The clipboard paste happens only when the box already holds text. An empty box
                ' ignores F2.
                If Not String.IsNullOrEmpty(txInput.Text) Then
                    If Clipboard.ContainsText Then
                        txInput.Text = Clipboard.GetText(TextDataFormat.Text)
                    End If
                End If

        End Select
    End Sub

    Private Sub txInput_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txInput.TextChanged
        ' Keeps text_in current, so it holds the final text when Enter closes the form.
        text_in = txInput.Text
    End Sub

    Private Sub frmInput_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        txInput.Focus()
    End Sub

    Private Sub frmInput_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        SaveFormSetting(Me, False)
    End Sub

    Private Sub frmInput_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        RestoreFormSetting(Me, False)
    End Sub

End Class
