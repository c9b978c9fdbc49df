' Drives the key pages of the options form: it shows the client's exchange key and document
' signing keys, and moves private key files found in the data folder into containers on the key
' path. ShowKeys is the main refresh. It fills the labels and warning buttons, calls SaveKeyToBox
' for each stray private key file, then passes to fillBoxes, findDocBoxes and the Enable* helpers
' to set the remaining controls. ShowSignature reads a key file and either reports its signature
' or stores it on the key. getCurSignKey loads the key selected in lvSign from the usersign table.
Imports System.Data.Common
Imports System.IO

Partial Public Class frmOptions
    Inherits System.Windows.Forms.Form

#Region "Отображение/Контейнеры ключа и подписей"
    ''' <summary>
    ''' Works in two passes that share sKeyPath, sign and cKey: first the exchange key path from
    ''' GetPathKey(False), then the document signing path from GetPathKey(True). flagWarningShow
    ''' only decides whether message boxes appear; the moves and control updates happen either way.
    ''' Any exception is caught and shown with the method name.
    ''' </summary>
    Private Sub ShowKeys(Optional ByVal flagWarningShow As Boolean = False)
        Dim sKeyPath As String = "", sign As String = "", strError As String = ""
        Dim isErr As Boolean = True
        Dim cKey As New clsKey

        Try
            Dim s As String, dbPath As String, dbPathBrother As String

            If Keys IsNot Nothing Then
                sKeyPath = GetPathKey(False)
                ' An empty result from GetPathKey falls back to the path saved in the options.
                If sKeyPath.Length = 0 Then sKeyPath = opt.sKeyPath

                ' Only the key at index 0 for this client is shown. If no key is inited, cKey
                ' stays a fresh clsKey and the Else branch clears the labels.
                If Keys.KeysClientInited(ClientUS.idClient, 0) Then cKey = Keys.Item(ClientUS.idClient, 0)

                If cKey.KeysInited Then
                    With cKey
                        lblKey.Text = .GetFIOandDate(True)
                        lblKeyB.Text = .GetFIOandDate(False)
                    End With

                    lblKeyPath.Text = sKeyPath
                    isErr = Not IsDiskOK(sKeyPath)
                    btnWarnPath.Visible = isErr
                    lblKeyPath.ForeColor = IIf(isErr, Color.Magenta, Color.DodgerBlue)
                    cmdKeySign.Visible = True
                    cmdKeySignB.Visible = True
                Else
                    s = ""
                    lblKey.Text = s
                    lblKeyB.Text = s
                    lblKeyPath.Text = sKeyPath
                    btnWarnPath.Visible = False
                    cmdKeySign.Visible = False
                    cmdKeySignB.Visible = False
                End If
            End If

            dbPath = pathData & "PUBLIC_K." & ClientUS.idClient
            dbPathBrother = pathData & "PRIVAT_K." & ClientUS.idClient
            ' A PRIVAT_K file in the data folder is a private key lying outside a container; the
            ' matching PUBLIC_K file is moved with it.
            If File.Exists(dbPathBrother) Then
                If ReadKey(KEY_TYPE.K_PRIVATE, ClientUS.idClient, dbPathBrother, cKey) Then
                    sign = Trim(GetKeySign(cKey.PRIVATE_KEY, False))
                Else
                    sign = ""
                End If
                ' SaveKeyToBox runs only when both the key path and the signature are non-empty.
                ' The container name is the key path, FILE_BOX_KEY, the signature, a dot and the
                ' client id. A failed read, an empty path or a failed save all lead to the
                ' warning.
                If Not (sKeyPath.Length > 0 And sign.Length > 0 AndAlso SaveKeyToBox(dbPathBrother, dbPath, sKeyPath & FILE_BOX_KEY & sign & "." & ClientUS.idClient, strError)) Then
                    If flagWarningShow Then
                        MessageBox.Show("В каталоге программы находится " & L_KEY & " " & L_ECP & " " & Uword(L_CLIENT) & "а " & vbCrLf & dbPathBrother & vbCrLf & OwnerGetFIO(cKey.OwnerPRIVATE_KEY) & ". " & _
                                        "Дата создания: " & cKey.KeyDate(True) & vbCrLf & vbCrLf & _
                                        "Это небезопасно, т.к. данный каталог доступен многим." & vbCrLf & _
                                        "Необходимо перенести файлы " & L_KEY & "ей на " & L_KEY & "евой " & L_FLSH & "ь," & vbCrLf & "его копию и удалить из данного каталога." & _
                                        vbCrLf & vbCrLf & "Для этого нажмите кнопку ""Перенести новые " & L_KEY & "и""" & vbCrLf & "На вкладке ""Безопасность"", которая откроется далее." & vbCrLf & vbCrLf, _
                                        "Внимание - предупреждение системы безопасности!", _
                                        MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End If
                End If
                ' The Security tab opens whenever the private key file exists, even after a
                ' successful move.
                Me.TabOptions.SelectedIndex = 4 'все ключи - на вкладку безопасность!!!
            End If

            fillBoxes(sKeyPath)

            cmdNewKeyB.Visible = File.Exists(pathData & "\MAIL\PUBLIC_B." & ClientUS.idClient)

            EnableKeyMove()

            sKeyPath = GetPathKey(True)
            If sKeyPath.Length = 0 Then sKeyPath = opt.sKeyPathDoc

            ' When MAX_SIGN_DOC is zero or less, the label is blank, no disk check is made and no
            ' warning is added.
            lbSignPath.Text = IIf(ClientUS.MAX_SIGN_DOC > 0, sKeyPath, "")
            isErr = IIf(ClientUS.MAX_SIGN_DOC > 0, Not IsDiskOK(sKeyPath), False)
            If sKeyPath.Length > 0 Then
                Me.btnWarnPathSign.Visible = isErr
            Else
                Me.btnWarnPathSign.Visible = False
            End If
            lbSignPath.ForeColor = IIf(isErr, Color.Magenta, Color.DodgerBlue)
            If isErr Then AddWarning(WARN_PATH_SKEYS)
            If lvSign.Items.Count > 0 Then
                ' Without a document key path, containers are written into the data folder itself.
                If sKeyPath.Length = 0 Then sKeyPath = pathData
                ' The pattern is "PRI_S*" followed by the client id, so it matches document
                ' private keys and not the PRIVAT_K file handled above.
                Dim ss() As String = Directory.GetFiles(pathData, Strings.Left("PRIVAT_K.", 3) & _
                                                        "_S*" & ClientUS.idClient, SearchOption.TopDirectoryOnly)
                For Each dbPathBrother In ss
                    dbPathBrother = System.IO.Path.GetFileName(dbPathBrother)
                    ' The public file name swaps the first three letters, so PRI_S1.57 becomes
                    ' PUB_S1.57.
                    dbPath = "PUB" & Mid(dbPathBrother, 4)
                    ' A file whose key cannot be read is skipped without a message.
                    If ReadKey(KEY_TYPE.K_PRIVATE, ClientUS.idClient, pathData & dbPathBrother, cKey) Then
                        sign = Trim(GetKeySign(cKey.PRIVATE_KEY, False))
                        If SaveKeyToBox(pathData & dbPathBrother, pathData & dbPath, sKeyPath & FILE_BOX_SKEY & sign & "." & ClientUS.idClient, strError) = False Then
                            If flagWarningShow Then
                                MessageBox.Show(L_ERR & " при перемещении " & L_KEY & "ей " & L_ECP & " " & L_DOC & "ов в контейнер" & vbCrLf & strError, "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            End If
                            ' The first failed move stops the loop, and later files stay where
                            ' they are.
                            Exit For
                        End If
                    End If
                Next
                Me.cmdSIGNupdateBD.Enabled = (File.Exists(pathData & "\MAIL\SERTBOOK." & ClientUS.idClient))
                findDocBoxes(pathData)
            Else
                Me.ShowDocBoxPanel(False)
                Me.cmdSIGNupdateBD.Enabled = False
            End If
            ' This runs after both branches, so the button's final state depends only on whether
            ' the SERTBOOK file exists.
            Me.cmdSIGNupdateBD.Enabled = (File.Exists(pathData & "\MAIL\SERTBOOK." & ClientUS.idClient))
            EnableSignKeys()
            EnableSignMove()
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.ToString & " - " & ex.Message, L_ERR, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


    ''' <summary>
    ''' Returns the key read from the file with its signature, or Nothing when the file is missing
    ''' or gives no signature. Title selects the mode: a title longer than one character shows the
    ''' result or the error in a message box. An empty or one-character title stays silent and
    ''' stores the signature on the key with SetSignature.
    ''' </summary>
    Private Function ShowSignature(ByVal FKeyName As String, ByVal Title As String, Optional ByVal isKeyDoc As Boolean = False) As clsKey
        Dim cKey As New clsKey
        Dim sign As String
        Dim ret As clsKey = Nothing
        Dim sKeyPath As String

        ' A path counts as full when it holds a separator (at the start too, as a rooted Unix path
        ' does). Otherwise the name is joined to the key folder.
        If FKeyName.IndexOf(Path.DirectorySeparatorChar) >= 0 Then
            sKeyPath = FKeyName
        Else
            sKeyPath = KeyPath(isKeyDoc, "")
            ' Changes the process-wide current directory, so a relative path from KeyPath is
            ' checked against pathWork.
            Directory.SetCurrentDirectory(pathWork)
            sKeyPath &= FKeyName
        End If

        If File.Exists(sKeyPath) Then
            ' The third argument is True for any non-empty Title, even a single character that
            ' shows no message.
            sign = GetKeySignFromFile(sKeyPath, cKey, (Title.Length > 0))
            If sign.Length > 0 Then
                If Title.Length > 1 Then
                    MessageBox.Show("Считан из:" & vbCrLf & sKeyPath & vbCrLf & vbCrLf & _
                                    L_OWN & ":" & vbCrLf & cKey.OwnerGetFIO(False) & vbCrLf & vbCrLf & _
                                    Uword(L_SGN) & "а:" & vbCrLf & _
                                    sign.ToUpper, Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    cKey.SetSignature(sign)
                End If
                ret = cKey
            Else
                If Title.Length > 1 Then MSGError(Title & vbCrLf & L_ERR & " чтения " & L_KEY & "а из: " & vbCrLf & sKeyPath, "", True)
            End If
        Else
            If Title.Length > 1 Then MSGError(Title & vbCrLf & "Не найден " & L_KEY & ": " & vbCrLf & sKeyPath, "", True)
        End If

        Return ret
    End Function

#End Region


    ''' <summary>
    ''' When inactive, the list and the move button take the frame's background so they look greyed
    ''' out. A single list entry is selected in advance.
    ''' </summary>
    Private Sub ShowBoxPanel(ByVal isActive As Boolean)
        Me.frKeysWarning.Enabled = isActive
        Me.listBoxKeys.BackColor = IIf(isActive, Color.White, Me.frKeysWarning.BackColor)
        Me.cmdKeyMove.BackColor = IIf(isActive, Color.LightPink, Me.frKeysWarning.BackColor)
        If isActive Then
            If Me.listBoxKeys.Items.Count = 1 Then Me.listBoxKeys.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' Works like ShowBoxPanel for the document keys, but selects no entry in advance.
    ''' </summary>
    Private Sub ShowDocBoxPanel(ByVal isActive As Boolean)
        Me.frSignWarning.Enabled = isActive
        Me.listBoxKeysDoc.BackColor = IIf(isActive, Color.White, Me.frSignWarning.BackColor)
        Me.cmdSignMove.BackColor = IIf(isActive, Color.LightPink, Me.frSignWarning.BackColor)
    End Sub

    Private Sub ViewDateFiltr()
        ' A one-day filter needs no start date, so the start-date controls are disabled.
        Me.cmbFilterDateBegin.Enabled = Not Me.chkOneDay.Checked
        Me.txtFilterDateBegin.Enabled = Me.cmbFilterDateBegin.Enabled
    End Sub

    ''' <summary>
    ''' Returns True only when a usersign record with an owner is found. ckey is replaced by a new
    ''' clsKey before any check, so a failed call leaves the caller with an empty key.
    ''' </summary>
    Private Function getCurSignKey(ByRef ckey As clsKey) As Boolean
        getCurSignKey = False
        ckey = New clsKey
        Dim idSign As Integer = 0, idKey As String = ""
        If Me.lvSign.SelectedItems.Count < 1 Then Exit Function
        Dim it As ListViewItem = Me.lvSign.SelectedItems(0)
        ' The third column holds id_sign; text that is not a number parses to 0 and ends the call.
        Integer.TryParse(it.SubItems(2).Text, idSign)
        If idSign < 1 Then Exit Function
        Dim rd As DbDataReader
        Dim sPUB As String = ""
        Dim sOwner As String = ""
        Dim strWhere As String = " where id_sign = " & idSign.ToString & " and idcln=" & ClientUS.idClient.ToString
        ' The query is limited to the current client, so a sign id that belongs to another client
        ' returns no row.
        rd = db.dbSelect("select * from usersign" & strWhere, True)
        If rd.HasRows Then
            rd.Read()
            If Not IsDBNull(rd.Item("sign_pub")) Then sPUB = fromAString(rd.Item("sign_pub"))
            If Not IsDBNull(rd.Item("sign_owner")) Then sOwner = rd.Item("sign_owner")
            If Not IsDBNull(rd.Item("sign_keyid")) Then idKey = rd.Item("sign_keyid")
        End If
        ' No row, or a null or empty owner, returns False.
        If sOwner.Length < 1 Then Exit Function
        With ckey
            .PUBLIC_KEY = sPUB
            ' The owner is set only together with a public key, so a record without sign_pub gives
            ' an empty owner.
            .OwnerPUBLIC_KEY = IIf(sPUB.Length > 0, sOwner, "")
            .idKey = idKey
            .idClient = ClientUS.idClient
            .idSign = idSign
        End With
        Return True
    End Function


End Class
