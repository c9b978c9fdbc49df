' Prints key registration cards for the current client and handles the buttons for key paths, key
' moves and the list of people allowed to sign documents. PrintCard works out the key file names
' and the folder, reads the key's hex signature, and passes it to funcPrintKey, which fills a
' report template and shows it. The signer list lives in the usersign table: it can be edited one
' row at a time or replaced as a whole from a SERTBOOK file. The handlers share ClientUS, opt,
' Keys, pathData and the Tag values on the controls. After each change to the table, FillListSign
' refreshes lvSign.
#Region "Imports"

Imports System
Imports System.Security.Cryptography
Imports System.IO
Imports System.Net.Sockets
Imports System.Collections.Generic
Imports System.Data.Common
Imports BClient.BitConverter
Imports BClient.modData

#End Region

Partial Public Class frmOptions
    Inherits System.Windows.Forms.Form

#Region "Print"


    ''' <summary>
    ''' Fills the sert2.frx template when isSertifDocs is set (document-signing keys, with the extra
    ''' Id parameter) and sert.frx otherwise, then shows it with the print dialog enabled. Returns
    ''' True only after Show is reached. If the report library fails to load or the template comes
    ''' back as Nothing, it returns False without a message. Any exception is reported through
    ''' MSGError and also returns False.
    ''' </summary>
    Private Function funcPrintKey(ByRef mNameClient As String, ByRef mSign As String, mPubKeySize As String, mPrvKeySize As String, ByRef mOwner As String, ByRef ckey As clsKey, Optional isSertifDocs As Boolean = False, Optional id As String = "") As Boolean
        Dim obj As clsReport
        Dim objRep As FastReport.Report
        Dim mCreateKeyDate As String, mMaxKeyDate As String, mStartKeyDate As String, mOwnerFull As String
        funcPrintKey = False

        Try
            obj = New clsReport               'объект нового отчета
            If Not obj.LoadReportsLIB() Then Exit Function

            ' KeyDate(False) supplies the creation day. KeyDate(True) supplies the time of day,
            ' which is appended to that day to form the start stamp.
            mCreateKeyDate = ckey.KeyDate(False).ToShortDateString()
            mMaxKeyDate = ckey.KeyDateEnd(False).ToShortDateString & " г."
            mStartKeyDate = mCreateKeyDate & " г., " & ckey.KeyDate(True).ToLongTimeString()

            mOwnerFull = ckey.GetFIOandDate(False)
            If (isSertifDocs) Then
                objRep = obj.getFRX("sert2.frx")
            Else
                objRep = obj.getFRX("sert.frx")
            End If

            ' Every parameter name must match a parameter defined in the .frx template. Hex is
            ' printed upper-case whatever case GetKeySignFromFile returned.
            If Not objRep Is Nothing Then
                With objRep
                    .SetParameterValue("NumClient", ClientUS.idClient)
                    .SetParameterValue("NameClient", mNameClient)
                    .SetParameterValue("SchetClient", ClientUS.ClientCodePred & ":")
                    .SetParameterValue("Owner", mOwner)
                    .SetParameterValue("OwnerFull", mOwnerFull)
                    .SetParameterValue("NumDogovor", ClientUS.Dogovor & " г.")
                    .SetParameterValue("PubKeySize", mPubKeySize)
                    .SetParameterValue("PrvKeySize", mPrvKeySize)
                    .SetParameterValue("CreateKeyDate", mCreateKeyDate)
                    .SetParameterValue("Hex", mSign.ToUpper)
                    .SetParameterValue("MaxKeyDate", mMaxKeyDate)
                    .SetParameterValue("KeyStartTime", mStartKeyDate)
                    If (isSertifDocs) Then
                        .SetParameterValue("Id", id)
                    End If
                    .PrintSettings.ShowDialog = True
                    .Show(True)
                    funcPrintKey = True
                End With
            End If
        Catch ex As Exception
            MSGError(ex.Message, "ПЕЧАТ", True)
        Finally
            ' The Finally block disposes the report even when Show or a parameter call throws.
            ' objRep is Nothing when getFRX was never reached.
            If Not objRep Is Nothing Then objRep.Dispose()
            objRep = Nothing
            obj = Nothing
        End Try
    End Function

    ''' <summary>
    ''' печать регистрационной карточки id клиента
    ''' </summary>
    Private Function PrintCard(Optional isKeyDoc As Boolean = False) As Boolean
        ' With isKeyDoc set, the card describes the selected signer's document key. Otherwise it
        ' describes the client's own key from modMain.Keys. If the key signature cannot be read or
        ' printing fails, a prepared text card is opened instead.
        Dim ck As clsKey = New clsKey
        Dim mPrvPath As String, mPubPath As String, mPubKey As String, mPrvKey As String
        Dim mPubKeySize As String, mPrvKeySize As String, mSign As String, mOwner As String
        Dim mNameClient = ClientUS.ClientName.Replace("""", "")
        Dim varName As String
        Dim bOK As Boolean, keyPath As String, dopWhere As String

        PrintCard = False

        Try

            If (isKeyDoc) Then
                If Not (getCurSignKey(ck)) Then Exit Function
                ' For example, idSign 7 and client 1234 give dopWhere "_S007.1234". Taking the
                ' first three letters of each prefix then gives "PUB_S007.1234" and
                ' "PRI_S007.1234".
                dopWhere = "_S" & Format(ck.idSign, "000") & "." & ClientUS.idClient
                mPubKey = Strings.Left("PUBLIC_K.", 3) + dopWhere
                mPrvKey = Strings.Left("PRIVAT_K.", 3) + dopWhere
            Else
                ' Without a loaded key collection there is nothing to print, so the function
                ' returns False.
                If (Keys Is Nothing) Then Exit Function
                ck = modMain.Keys.Item(ClientUS.idClient, 0)
                mPubKey = "PUBLIC_K." & ClientUS.idClient
                mPrvKey = "PRIVAT_K." & ClientUS.idClient
            End If

            keyPath = GetPathKey(isKeyDoc)
            ' An empty path from GetPathKey falls back to the configured folder for that kind of
            ' key.
            If keyPath.Length = 0 Then keyPath = IIf(isKeyDoc, opt.sKeyPathDoc, opt.sKeyPath)

            mPubPath = keyPath & mPubKey
            mPrvPath = keyPath & mPrvKey
            ' An empty result means no signature could be read from the public key file, and the
            ' report is skipped.
            mSign = GetKeySignFromFile(mPubPath, ck, True)

            mOwner = ck.OwnerGetFIO(Not isKeyDoc)

            bOK = mSign.Length > 0
            If bOK Then
                ' FileLen gives the byte lengths of the public and private key files; these are
                ' passed into the String size parameters. idSign formatted as "000" becomes the Id
                ' shown on the document-key card.
                bOK = funcPrintKey(mNameClient, mSign, FileLen(mPubPath), FileLen(mPrvPath), mOwner, ck, isKeyDoc, Format(ck.idSign, "000"))
            End If
            If Not bOK Then
                ' For example, "PUBLIC_K.1234" gives "PUBLIC_K.1234.txt" and "PUB_S007.1234" gives
                ' "PUB_S007.1234.txt". If that file is missing from pathData, the function returns
                ' False.
                varName = Path.GetFileNameWithoutExtension(mPubKey) & "." & ClientUS.idClient & ".txt"
                If (Not File.Exists(pathData & varName)) Then Exit Function
                StartItask(pathData & varName) 'запустить программу , заданную в реестре
            End If

            PrintCard = True

        Catch ex As Exception
            MessageBox.Show("Печать " & L_REGISTR.ToLower & "ионной карточки- " & ex.Message, L_ERR, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Function

#End Region

#Region "FormLoad"

    ''' <summary>
    ''' The Tag "R" marks that keys are loaded, so the next click of cmdKeyPath clears them rather
    ''' than reading them. cmdKeyPath_Click tests this tag.
    ''' </summary>
    Private Sub setPathTag(ByVal isClear As Boolean)
        If (isClear) Then
            cmdKeyPath.Text = "Очистить " & L_KEY & "и " & L_ECP
            cmdKeyPath.Tag = "R"
        Else
            cmdKeyPath.Text = "Читать " & L_KEY & "и"
            cmdKeyPath.Tag = ""
        End If
    End Sub

#End Region

#Region "Права доступа"

    ''' <summary>
    ''' Returns whether a signer row is selected, so callers can enable the buttons and test the
    ''' selection in one step.
    ''' </summary>
    Private Function EnableSignKeys() As Boolean
        Dim enb As Boolean = lvSign.SelectedItems.Count > 0
        EnableSignKeys = enb
        cmdSIGNnewKey.Enabled = enb
        cmdSIGNdel.Enabled = enb
        cmdSIGNShow.Enabled = enb
        btnKeySignPrint.Enabled = enb
    End Function

    Private Sub EnableSignMove()
        cmdSignMove.Enabled = listBoxKeysDoc.SelectedIndex >= 0
    End Sub

    Private Sub EnableKeyMove()
        cmdKeyMove.Enabled = listBoxKeys.SelectedIndex >= 0
    End Sub

#End Region

#Region "События кнопок"

    ''' <summary>
    ''' Setting isModify before Close lets the code that opened the form know the options were
    ''' accepted.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click, common.Click
        isModify = True
        Close()
    End Sub

#Region "D2D"

    Private Sub cmdSignMove_Click(sender As Object, e As EventArgs) Handles cmdSignMove.Click
        Try
            ' The list text is passed through SignRecover before the move. Document keys go to
            ' pathData, while client keys (cmdKeyMove below) go to the folder held in
            ' listBoxKeys.Tag.
            If (listBoxKeysDoc.SelectedIndex < 0) Then Exit Sub
            Dim str As String = SignRecover(listBoxKeysDoc.SelectedItem.ToString())
            MoveKeysDocFromBox(str, True, pathData)
        Catch ex As Exception
            MessageBox.Show("Ошибка при переносе ключей:" & vbCrLf & ex.ToString(), "Ошибка", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub cmdSignPath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub cmdKeyPath_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdKeyPath.Click
        Dim ckey As clsKey

        ' The "R" branch forgets the key path, drops the client's entry (index 0) from Keys, and
        ' switches the button back to reading.
        If (cmdKeyPath.Tag = "R") Then
            SetPathKey("", False)
            opt.sKeyPath = ""
            setPathTag(False)
            If (Keys.KeysClientInited(ClientUS.idClient, 0)) Then
                Keys.Remove(ClientUS.idClient, 0)
            End If
            lblKeyPath.Text = ""
        Else
            ' An empty sKeyPath makes InitKeysClient search the current directory. If no keys are
            ' found, the label shows whatever path it left in opt.sKeyPath.
            opt.sKeyPath = "" 'ИЩЕМ В ТЕКУЩЕМ КАТАЛОГЕ
            ckey = InitKeysClient(ClientUS.idClient, True)
            If ckey.KeysInited Then
                setPathTag(True)
            Else
                lblKeyPath.Text = opt.sKeyPath
            End If
        End If
        ShowKeys(False)

    End Sub

    Private Sub cmdKeyMove_Click(sender As Object, e As System.EventArgs) Handles cmdKeyMove.Click
        Try
            If (listBoxKeys.SelectedIndex < 0) Then Exit Sub
            Dim str As String = SignRecover(listBoxKeys.SelectedItem.ToString())
            MoveKeysDocFromBox(str, False, listBoxKeys.Tag.ToString())
        Catch ex As Exception
            MessageBox.Show("Ошибка при переносе ключей:" & vbCrLf & ex.ToString(), "Ошибка", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub cmdKeySign_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKeySign.Click
        ShowSignature("PUBLIC_K." & ClientUS.idClient, Uword(L_KEY) + " " + L_PROV + "и " + L_ECP + " " + L_CLIENT + "а", False)
    End Sub

    ''' <summary>
    ''' The selected row is drawn dark blue on yellow while the dialog is open, and its colours are
    ''' restored afterwards. The details box appears only when the key's signature text is
    ''' non-empty.
    ''' </summary>
    Private Sub cmdSIGNShow_Click(sender As System.Object, e As System.EventArgs) Handles cmdSIGNShow.Click
        Dim keyClient As clsKey
        Dim Lvcolor As Color, txtColor As Color
        Dim id As Integer = 0

        If lvSign.SelectedItems.Count < 1 Then Exit Sub

        Dim lvItem As ListViewItem = lvSign.SelectedItems.Item(0)
        Lvcolor = lvItem.BackColor : txtColor = lvItem.ForeColor
        lvItem.BackColor = Color.DarkBlue : lvItem.ForeColor = Color.Yellow

        keyClient = New clsKey

        If (getCurSignKey(keyClient)) Then
            Dim mPUBLIC_KEY_SignName As String = GetKeySign(keyClient.PUBLIC_KEY, True)
            id = keyClient.idSign
            If mPUBLIC_KEY_SignName.Length > 0 Then
                ' The working directory is reset to pathWork before the message box is shown.
                Directory.SetCurrentDirectory(pathWork)
                MessageBox.Show(Uword(L_CLIENT) & ": " + vbNewLine + ClientUS.ClientName + vbNewLine _
                                & vbNewLine + L_OWN + " " + L_ECP + " " + L_DOC & "ов:" + vbNewLine _
                                & keyClient.OwnerGetFIO(False) _
                                & vbNewLine & vbNewLine _
                                & Uword(L_KEY) & "и созданы: " + OwnerGetKEYDate(keyClient.OwnerPUBLIC_KEY) _
                                & vbNewLine & vbNewLine + Uword(L_SGN) & "а " + L_KEY + "а " + L_PROV + "и " + L_DOP + "ой " + L_ECP + ":" _
                                & vbNewLine & mPUBLIC_KEY_SignName.ToUpper(), _
                       Uword(L_PARAM) + "ы " + L_KEY + "а " + L_ECP + " для " + L_PODP + "и " + L_PLAT + "ных " + L_DOC & "ов", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End If
        lvItem.BackColor = Lvcolor : lvItem.ForeColor = txtColor

    End Sub

#End Region

    Private Sub TabOptions_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabOptions.SelectedIndexChanged
        If (TabOptions.SelectedTab.Name = "secur") Then
            ' Keys are loaded lazily, the first time the security tab is opened, and checked with
            ' chkKeysDates. Later visits skip this while the client's keys remain in Keys.
            If Not (Keys.KeysClientInited(ClientUS.idClient, 0)) Then
                Dim ckey As clsKey = InitKeysClient(ClientUS.idClient, True)
                ShowKeys(False)
                chkKeysDates(ckey, True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Indexes 0 to 2 fill a preset address with port 21198 and lock both fields. Any other choice,
    ''' including no selection (-1), unlocks them for manual entry.
    ''' </summary>
    Private Sub cmbServers_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbServers.SelectedValueChanged
        Dim b As Boolean = False
        Select Case cmbServers.SelectedIndex
            Case 0
                txtIPAddress.Text = "203.0.113.10" : txtIPPort.Text = 21198
            Case 1
                txtIPAddress.Text = "203.0.113.11" : txtIPPort.Text = 21198
            Case 2
                txtIPAddress.Text = "203.0.113.12" : txtIPPort.Text = 21198
            Case Else
                b = True
        End Select
        txtIPAddress.Enabled = b : txtIPPort.Enabled = b
    End Sub

    Private Sub chkOneDay_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkOneDay.CheckedChanged
        ViewDateFiltr()
    End Sub

    Private Sub cmbFilterDateBegin_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbFilterDateBegin.SelectedIndexChanged
        ' The first three choices need no day count. From the fourth on, the count box is enabled
        ' and defaults to 1 when empty.
        If cmbFilterDateBegin.SelectedIndex < 3 Then
            txtFilterDateBegin.Enabled = False
        Else
            With txtFilterDateBegin
                If Len(.Text) = 0 Then .Text = 1
                .Enabled = True
            End With
        End If
    End Sub

    Private Sub frmOptions_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ViewDateFiltr()
    End Sub

#End Region

#Region "D2D"
    ''' <summary>
    ''' Replaces the client's signer keys with the contents of SERTBOOK.&lt;idClient&gt; from a
    ''' folder the user picks. The header lines give the client id, the book date, the date shown in
    ''' the prompt and the required number of signatures; the fifth part holds the signer blocks.
    ''' </summary>
    Private Sub cmdSIGNupdateBD_Click(sender As Object, e As EventArgs) Handles cmdSIGNupdateBD.Click
        Dim pathDataBack As String = "", fileSertBook As String
        Dim sSert As String, LT() As String, idFileClient As Integer, mSertBookDate As String
        Dim nMaxSign As Integer, LSert() As String, nBlocks As Integer, ix As Integer, bOK As Boolean, Lsign() As clsKey
        Dim drCheck As DbDataReader, idSign As Integer, sign_owner As String, sign_keyid As String, sSertPubKey As String

        ' The folder dialog starts in the MAIL subfolder of pathData. Cancelling returns an empty
        ' string and ends the import.
        fileSertBook = UnchkPath(pathData) & "\MAIL\"
        fileSertBook = GetFolderAPI("Выберите каталог, где расположена " & _
                    SERT_BOOK_HEADER & " " & L_CLIENT & "а " & ClientUS.idClient & vbNewLine & ClientUS.ClientName, fileSertBook)
        If (fileSertBook.Length = 0) Then Exit Sub

        fileSertBook = fileSertBook & "SERTBOOK." & ClientUS.idClient
        If Not File.Exists(fileSertBook) Then
            MSGError("Не найдена " & SERT_BOOK_HEADER & " " & L_CLIENT & "а" & vbNewLine & ClientUS.ClientName & vbNewLine & vbNewLine & fileSertBook, "", True)
            Exit Sub
        End If

        sSert = ReadStrFile(fileSertBook, pathDataBack)

        ReDim LT(-1)
        ' Fewer than five parts means the header is incomplete, and nothing is changed.
        If (ParseNext(LT, sSert, vbCrLf) < 5) Then
            MSGError(SERT_BOOK_HEADER & " SERTBOOK." & ClientUS.idClient & " не распознана", "СЕРТФ", False) : Exit Sub
        End If

        ' A book for another client is rejected. An unparsable id stays 0 and also fails this
        ' check, since it cannot equal a real client number.
        idFileClient = 0 : Integer.TryParse(LT(1), idFileClient)
        If (ClientUS.idClient <> idFileClient) Then
            MSGError(SERT_BOOK_HEADER & vbNewLine & fileSertBook & vbNewLine & "предназначена для другого " & L_CLIENT & "а!", "", True)
            Exit Sub
        End If

        mSertBookDate = LT(2) : sSert = LT(3) : nMaxSign = 0
        Integer.TryParse(LT(4), nMaxSign)

        If DialogResult.No = MessageBox.Show(SERT_BOOK_HEADER & " от " & sSert & vbNewLine & vbNewLine & "Обновить ?", "Внимание", MessageBoxButtons.YesNo, MessageBoxIcon.Question) Then Exit Sub
        ' A required count below 1 means the book removes all document signers. No blocks are
        ' parsed, and only the key clearing below runs.
        If nMaxSign < 1 Then LogEvent("СЕРТФ", L_PODP + "и " + L_DOC + "ов удалены из " + L_BAZA + "ы")


        'Читаем из файла
        LSert = New String() {} : Lsign = New clsKey() {} : nBlocks = 0
        If nMaxSign > 0 Then
            nBlocks = ParseNext(LSert, LT(5), SERT_BOOK_SECTION)
            If nBlocks < 1 Then MSGError(SERT_BOOK_HEADER + " не содержит " + L_PODP + "ей", "СЕРТФ", False) : Exit Sub
        End If


        ' Lsign is filled from index 1, and nBlocks is reused as the count of accepted signers. A
        ' block is skipped if it has fewer than five fields, a zero or unparsable id, or an empty
        ' key field.
        ReDim Lsign(nBlocks) : nBlocks = 0
        If (nMaxSign > 0) Then
            For ix = 1 To LSert.Length - 1
                LT = New String() {}
                If (ParseNext(LT, LSert(ix), SERT_BOOK_SUB_SECTION) < 5) Then Continue For

                idSign = 0 : Integer.TryParse(LT(2), idSign)
                sSertPubKey = LT(3) : sign_owner = LT(4) : sign_keyid = LT(5)
                If idSign <> 0 And sSertPubKey <> "" Then
                    nBlocks += 1 : Lsign(nBlocks) = New clsKey
                    Lsign(nBlocks).idSign = idSign
                    Lsign(nBlocks).idKey = sSertPubKey
                    Lsign(nBlocks).OwnerPUBLIC_KEY = sign_owner
                    Lsign(nBlocks).PUBLIC_KEY = sign_keyid
                End If
            Next
        End If

        Cursor.Current = Cursors.WaitCursor

        ' The required count is stored only if the book supplies at least that many signers. For
        ' example, a requirement of 2 with 3 valid blocks is saved, while a requirement of 2 with
        ' 1 block leaves the old value and triggers the warning below.
        If (nBlocks >= nMaxSign) Then
            db.dbExec("update client set max_sign_doc=" & nMaxSign & " where idcln=" & ClientUS.idClient)
            ClientUS.MAX_SIGN_DOC = nMaxSign
        End If

        ' Clearing sign_pub and sign_keyid for all of the client's rows first means any signer
        ' absent from the book keeps its row but loses its key data.
        db.dbExec("update usersign set sign_pub= '', sign_keyid='' where idcln=" & ClientUS.idClient)
        bOK = True
        ' Each signer is inserted when no row exists for its id_sign and updated otherwise.
        ' Because And does not short-circuit, every row is still attempted after a failure, but
        ' bOK stays False.
        If nMaxSign > 0 Then
            For ix = 1 To nBlocks
                If Not (Lsign(ix) Is Nothing) Then
                    Dim where As String = " where id_sign = " & Lsign(ix).idSign.ToString() & " and idcln=" & ClientUS.idClient.ToString()
                    Dim dicValues As Dictionary(Of String, Object) = New Dictionary(Of String, Object)
                    drCheck = db.dbSelect("select * from usersign" & where, True)
                    dicValues.Add("sign_keyid", Lsign(ix).idKey)
                    dicValues.Add("sign_owner", Lsign(ix).OwnerPUBLIC_KEY)
                    dicValues.Add("sign_pub", toAString(Lsign(ix).PUBLIC_KEY))
                    If Not drCheck.HasRows Then
                        dicValues.Add("idcln", ClientUS.idClient)
                        dicValues.Add("id_sign", Lsign(ix).idSign)
                        bOK = bOK And db.dbAddNew("usersign", dicValues, True)
                    Else
                        bOK = bOK And db.dbUpdate("usersign", dicValues, where)
                    End If
                    drCheck.Close()
                End If
            Next
        End If
        ' The list is refreshed before the result message, so the user sees the new state even
        ' when some writes failed.
        FillListSign()
        If (bOK) Then
            If (nMaxSign > nBlocks) Then
                MessageBox.Show(SERT_BOOK_HEADER & " не содержит необходимого количества " & L_ECP & L_DOC.Substring(0, 3) & vbNewLine & "Свяжитесь с " & L_BANK & "ом !", TITLE_SIGN, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Else
                MessageBox.Show(SERT_BOOK_HEADER & vbNewLine & fileSertBook & vbNewLine & " обновлена." & vbNewLine & "Всего " & L_PODP & "ей " & L_DOC & "ов - " & nBlocks.ToString() & vbNewLine & _
                               "Количество " & L_PODP & "ей, необходимых для " & L_PODP & "ания " & L_DOC & "а - " & nMaxSign.ToString(), TITLE_SIGN, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
            GenerateEvent("СЕРТФ", "Обновлена " & SERT_BOOK_HEADER & " " + fileSertBook)
        End If
        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Adds a signer by name. A name already present in the list column is not duplicated; it is
    ''' reported with its id instead. A new name gets the next number after the client's current
    ''' maximum id_sign, and is stored with key id 0 and an empty public key.
    ''' </summary>
    Private Sub cmdSIGNAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSIGNAdd.Click
        Dim addText As String, id As Integer, sign_owner As String, itemOwner As String
        Dim drCheck As DbDataReader
        Dim mKeyID As String = ""
        Dim sOwner As String = L_FAM + "я " + L_NAME + " " + L_PAPA & "о"
        Dim lvItem As ListViewItem
        Dim bOK As Boolean

        sOwner = InputText("Введите " + L_FAM + "ю " + L_NAME + " " + L_PAPA & "о лица, имеющего право " & L_PODP + "и " + L_PLAT & "ного " & L_DOC + "а, передаваемого в " + L_BANK & vbNewLine + "(не более " + CStr(MAX_FIO) + " символов)", "Добавление в " + L_LIST + "ок", "", 0)
        ' CheckTrueSymbols filters the entered text. An empty result, from cancelling or from no
        ' accepted characters, ends the handler.
        addText = CheckTrueSymbols(sOwner.Trim(), mKeyID, False)
        sign_owner = ""
        If Len(addText) > 0 Then

            ' The stored name is cut to at most 39 characters before the confirm dialog and the
            ' duplicate check, so the comparison uses the shortened text.
            addText = Strings.Left(addText, 39)

            If vbYes = MessageBox.Show("Добавить [" & addText & "]" & vbNewLine & "в " + L_LIST + "ок лиц, имеющих право " & L_PODP + "и " & L_DOC + "ов?", TITLE_SIGN, MessageBoxButtons.YesNo, MessageBoxIcon.Question) Then
                ' The match is exact and case-sensitive against each row's text. id is read from
                ' the third column of each row checked.
                For i As Integer = 0 To lvSign.Items.Count - 1
                    lvItem = lvSign.Items(i)
                    itemOwner = lvItem.Text : Integer.TryParse(lvItem.SubItems(2).Text, id)
                    If addText = itemOwner Then sign_owner = itemOwner : Exit For
                Next
                If (Len(sign_owner) > 0) Then
                    If id <> 0 Then MessageBox.Show("В " + L_BAZA + "е данных уже есть" & vbNewLine & "[" & addText & "]" & vbNewLine & L_ID & ": " & Format(id, "000"), TITLE_SIGN, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Else
                    ' When the query returns no rows, numbering starts at 1.
                    drCheck = db.dbSelect("select max(id_sign) from usersign where idcln= " & ClientUS.idClient, True)
                    If drCheck.HasRows = False Then
                        id = 1
                    Else
                        drCheck.Read()
                        Integer.TryParse(drCheck.Item(0).ToString(), id) : id = id + 1
                    End If

                    Dim where As String = " where id_sign = -1 and idcln=" & ClientUS.idClient.ToString()

                    Dim dicValues As Dictionary(Of String, Object) = New Dictionary(Of String, Object)
                    dicValues.Add("idcln", ClientUS.idClient)
                    dicValues.Add("id_sign", id)
                    dicValues.Add("sign_owner", addText)
                    dicValues.Add("sign_keyid", 0)
                    dicValues.Add("sign_pub", "")
                    bOK = db.dbAddNew("usersign", dicValues, True)
                    drCheck.Close()
                    If (bOK) Then GenerateEvent("ЭПДОК", "Добавлен в " + L_LIST + "ок " + addText)
                    FillListSign()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Deletes the selected signer's usersign row. A signer whose idKey is set gets a second
    ''' confirmation showing its registration date. The row's colours are restored on every path
    ''' after the highlight.
    ''' </summary>
    Private Sub cmdSIGNdel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSIGNdel.Click
        Dim Lvcolor As Color, TxtColor As Color
        Dim keyClient As clsKey
        Dim mDeletekey As String = ""
        Dim idSign As Integer = 0
        Dim bOK As Boolean = False

        If lvSign.SelectedItems.Count < 1 Then Exit Sub
        Dim lvItem As ListViewItem = lvSign.SelectedItems.Item(0)
        Lvcolor = lvItem.BackColor : TxtColor = lvItem.ForeColor

        keyClient = New clsKey

        If Not (getCurSignKey(keyClient)) Then
            MSGError("Невозможно удалить " + L_PODP + "ь с номером - " + keyClient.idSign.ToString(), "", True)
            Exit Sub
        End If

        ' The dialog shows the owner's name from the key when one is recorded, and otherwise the
        ' list text.
        If keyClient.OwnerPUBLIC_KEY.Length > 0 Then
            mDeletekey = keyClient.OwnerGetFIO(False)
        Else
            mDeletekey = lvSign.SelectedItems(0).Text
        End If

        lvItem.BackColor = Color.DarkBlue : lvItem.ForeColor = Color.Yellow

        If vbYes = MessageBox.Show(ClientUS.ClientName & vbNewLine + "Удалить [" & mDeletekey & "]" & vbNewLine + "из " + L_LIST + "ка лиц, имеющих право " & L_PODP + "и " & L_DOC + "ов?", "Подтвердите", MessageBoxButtons.YesNo, MessageBoxIcon.Question) Then
            If keyClient.idKey.Length > 0 Then
                If vbYes = MessageBox.Show("Данная " & L_ECP + " зарегистрирована в " & L_BANK + "е " & OwnerGetKEYDate(keyClient.OwnerPUBLIC_KEY) & vbNewLine + "Вы уверены ?", "Подтвердите удаление", MessageBoxButtons.YesNo, MessageBoxIcon.Question) Then
                    bOK = True
                End If
            Else
                bOK = True
            End If

            If (bOK) Then
                ' The row to delete is picked by both id_sign and idcln, so other clients' signers
                ' with the same number are untouched.
                Dim where As String = " where id_sign = " & keyClient.idSign.ToString() & " and idcln=" & ClientUS.idClient.ToString()
                If db.dbExec("delete from usersign" & where) Then
                    FillListSign() : GenerateEvent("ЭПДОК", "Удален из " + L_LIST + "ка " + mDeletekey) : EnableSignKeys()
                End If
            End If
        End If
        lvItem.BackColor = Lvcolor : lvItem.ForeColor = TxtColor
    End Sub

    ''' <summary>
    ''' Builds a new document key for the selected signer, with the row highlighted while BuildKeys
    ''' runs. cmdKeyGenerate instead builds the client key (False).
    ''' </summary>
    Private Sub cmdSIGNnewKey_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSIGNnewKey.Click
        If lvSign.SelectedItems.Count < 1 Then Exit Sub
        Dim Lvcolor As Color, txtColor As Color
        Dim lvItem As ListViewItem = lvSign.SelectedItems.Item(0)
        Lvcolor = lvItem.BackColor : txtColor = lvItem.ForeColor
        lvItem.BackColor = Color.DarkBlue : lvItem.ForeColor = Color.Yellow
        BuildKeys(True)
        lvItem.BackColor = Lvcolor : lvItem.ForeColor = txtColor
    End Sub

    Private Sub cmdKeyGenerate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdKeyGenerate.Click
        BuildKeys(False)
    End Sub

    Private Sub lvSign_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvSign.SelectedIndexChanged
        Try
            ' The button states follow the selection on every change.
            If (EnableSignKeys()) Then
                Dim kId As Integer = 0
                Dim item As ListViewItem = lvSign.SelectedItems(0)
                Integer.TryParse(item.SubItems(2).Text, kId)
                If (kId < 1) Then Exit Sub
            End If
        Catch ex As Exception

        End Try
    End Sub

#End Region

End Class
