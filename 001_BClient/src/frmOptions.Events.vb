' Event handlers for the options form. Some handlers only enable or disable controls to follow a
' checkbox or radio button. Others save and restore the form's settings when it closes and loads.
' The rest manage keys: they print key cards, move a new public key file from the MAIL folder
' under the data path into key storage, and clear the signature key path. After each key change,
' the handlers reload or clear `Keys` and call `ShowKeys` so the lists on screen match the keys
' now loaded.
Imports System.Xml.Serialization
Imports System.IO
Imports System.Data.OleDb

Imports System.Security.Cryptography

Partial Public Class frmOptions
    Inherits System.Windows.Forms.Form

    Private Sub listBoxKeysDoc_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles listBoxKeysDoc.SelectedIndexChanged
        EnableSignMove()
    End Sub

    Private Sub listBoxKeys_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles listBoxKeys.SelectedIndexChanged
        EnableKeyMove()
    End Sub

    Private Sub cmdChangePassword_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdChangePassword.Click
        ChangeP()
    End Sub

    ''' <summary>
    ''' Both radio buttons share this handler, so switching in either direction recalculates the
    ''' state. `ComboRazd` is usable only while `optDocFormatPerm` is checked.
    ''' </summary>
    Private Sub optDocFormatPerm_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optDocFormatPerm.CheckedChanged, optDocFormat1C.CheckedChanged
        ComboRazd.Enabled = optDocFormatPerm.Checked

    End Sub

    Private Sub frmOptions_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        SaveFormSetting(Me, True)
    End Sub

    Private Sub frmOptions_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Saved settings are restored first. Then the signature list is filled, and only after
        ' that are the keys loaded and shown.
        RestoreFormSetting(Me, True)
        FillListSign()
        ShowKeys(True)
    End Sub

    Private Sub cmdKeySignB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKeySignB.Click
        ShowSignature("PUBLIC_B." & ClientUS.idClient, Uword(L_KEY) & " " & L_PROV & "и " & L_ECP & " " & L_CLIENT & "а", False)
    End Sub

    Private Sub btnKeyPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnKeyPrint.Click
        Me.PrintCard(False)
    End Sub

    ' Печать сертификата Ключа ЭП Клиента не установленного на оналйн чтение
    Private Sub btnKeySignPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnKeySignPrint.Click

        ' Printing needs a selected row. Only the first selected item is used.
        If lvSign.SelectedItems.Count < 1 Then Exit Sub

        Dim itm As ListViewItem = lvSign.SelectedItems.Item(0)
        If itm Is Nothing Then Exit Sub

        Dim I As Integer = 0
        ' The third column holds the key number. If the text is not numeric, `TryParse` leaves `I`
        ' at 0, so blank text, non-numeric text and values below 1 all exit here. For example, "3"
        ' leads to `InitSignClient(idClient, 3)`.
        Int32.TryParse(itm.SubItems(2).Text, I) : If I < 1 Then Exit Sub

        ' The row is highlighted in dark blue and yellow while the key is loaded and printed. Its
        ' original colours come back afterwards whether or not `InitSignClient` succeeds.
        Dim BackColor As Color = itm.BackColor
        Dim ForeColor As Color = itm.ForeColor
        itm.BackColor = Color.DarkBlue
        itm.ForeColor = Color.Yellow

        If InitSignClient(ClientUS.idClient, I) Then
            Me.PrintCard(True)
            ' The key lists are refreshed after printing because `InitSignClient` changed which
            ' key is loaded.
            ShowKeys(False)
        End If

        itm.BackColor = BackColor
        itm.ForeColor = ForeColor
    End Sub

    Private Sub chkProxy_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkProxy.CheckStateChanged

        Me.txtProxyIP.Enabled = Me.chkProxy.Checked
        Me.txtProxyPort.Enabled = Me.chkProxy.Checked
        Me.txtProxyLogin.Enabled = Me.chkProxy.Checked
        Me.txtProxyPsw.Enabled = Me.chkProxy.Checked
    End Sub

    Private Sub lblKey_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblKey.TextChanged
        ' Text made only of whitespace counts as empty. It clears the path tag and disables the
        ' print button.
        Dim bVal As Boolean = Me.lblKey.Text.Trim.Length > 0
        If bVal Then
            setPathTag(True)
        Else
            setPathTag(False)
        End If

        btnKeyPrint.Enabled = bVal
    End Sub

    Private Sub cmdNewKeyB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNewKeyB.Click

        Try
            ' Получаем новый Ключ из каталога MAIL

            Dim keyB As clsKey
            Dim ShortFile As String = "PUBLIC_B." & ClientUS.idClient
            Dim FileSource As String = UnchkPath(pathData) & "\MAIL\" & ShortFile

            ' If no new key file has arrived in MAIL, the handler does nothing and shows no
            ' message.
            If Not System.IO.File.Exists(FileSource) Then Exit Sub

            ' The file is shown so its signature can be read from the returned key and displayed
            ' for the user to compare.
            keyB = ShowSignature(FileSource, "", False)

            If MessageBox.Show("Имеется новый " & L_KEY & " " & L_ECP & " " & L_BANK & "а" & vbCrLf & _
                               Uword(L_SGN) & "а " & L_KEY & "а:  " & vbCrLf & _
                               SignConvert(keyB.HexSignature) _
                               & vbCrLf & vbCrLf & _
                               "Пожалуйста сравните с " & Uword(L_SGN) & "й в " & L_REGISTR & "ионной " & L_KART & "е" & vbCrLf & vbCrLf & _
                               "Заменить " & L_KEY & " " & L_ECP & " " & L_BANK & "а на " & L_KEY & "евом " & L_FLSH & "е ?", _
                               "Перенос " & L_KEY & "а " & L_ECP & " на " & L_KEY & "евой " & L_FLSH & "ь", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then Exit Sub

            ' The target folder comes from the first non-empty source: the stored key path, then
            ' `opt.sKeyPath`, then a folder picker. If all three are empty, the move is cancelled.
            Dim pathKR As String = GetPathKey(False)
            If pathKR.Length = 0 Then pathKR = opt.sKeyPath

            If pathKR.Length = 0 Then pathKR = GetFolderAPI("Выберите диск/каталог для хранения " & L_KEY & "ей", pathKR)
            If pathKR.Length = 0 Then Exit Sub
            pathKR = chkPath(pathKR)

            MoveFile(FileSource, pathKR & ShortFile, False)

            ' The cached keys are dropped and reloaded from disk so that the moved file becomes
            ' the active bank key.
            Keys.RemoveALL()
            InitKeysClient(ClientUS.idClient, True)
            ShowKeys(False)

        Catch ex As Exception
            ' Any failure during the move or reload is reported here, and the key list is not
            ' refreshed.
            MessageBox.Show(ex.Message, "Перенос " & L_KEY & "а " & L_ECP & " на " & L_KEY & "евой " & L_FLSH & "ь", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Private Sub btnSignPathReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSignPathReset.Click
        ' Resetting clears the stored path, its label and the keys in memory. It also hides the
        ' warning button.
        Call SetPathKey("", True)

        lbSignPath.Text = ""
        Keys.RemoveALL()

        btnWarnPathSign.Visible = False
    End Sub

    ''' <summary>
    ''' Both warning buttons show the same requirement that key media be removable.
    ''' </summary>
    Private Sub btnWarnPath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnWarnPath.Click, btnWarnPathSign.Click

        MessageBox.Show("ОБЯЗАТЕЛЬНОЕ ТРЕБОВАНИЕ БЕЗОПАСНОСТИ:" & vbCrLf & vbCrLf & _
                        "Ключевой носитель должен быть СЪЕМНЫМ !!!" & vbCrLf & vbCrLf & _
                        "Используйте для хранения флэш-диск", _
                        "ВНИМАНИЕ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Sub

    Private Sub chkDocSendDocsToSignByEMail_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDocSendDocsToSignByEMail.CheckedChanged
        Me.txtDocSendDocsToSignEMail.Enabled = chkDocSendDocsToSignByEMail.Checked
    End Sub

End Class
