Imports System.IO
Imports System.Data.Common

Partial Public Class frmOptions

    ''' <summary>
    ''' The kinds of requests deleted after txtMessageDeleDays days; with no days none is.
    ''' </summary>
    Public Sub SetDelDays() Handles txtMessageDeleDays.TextChanged
        msgDel = New CheckBox() {chkMessageDelete1, chkMessageDelete2, chkMessageDelete3, chkMessageDelete4}
        For Each c As CheckBox In msgDel
            c.Enabled = Val(txtMessageDeleDays.Text) > 0
        Next
    End Sub

    ''' <summary>
    ''' The folder of the client's (or the signers') keys: the registry's, else the options', else sDefault.
    ''' </summary>
    Private Function KeyPath(ByVal isKeyDoc As Boolean, ByVal sDefault As String) As String
        KeyPath = GetPathKey(isKeyDoc)
        If KeyPath.Length = 0 Then KeyPath = IIf(isKeyDoc, opt.sKeyPathDoc, opt.sKeyPath)
        If KeyPath.Length = 0 Then KeyPath = sDefault
    End Function

    ''' <summary>
    ''' New keys of the client (or of the signer selected in lvSign) made by PROG_KEY_GENERATE from the key
    ''' media into the data folder; ShowKeys then puts them into a box on the key media.
    ''' </summary>
    Private Sub BuildKeys(ByVal isSignKeys As Boolean)
        Dim sOwner As String, sErr As String = "", sKind As String = "K", sPri As String = "PRIVAT_K."
        If isSignKeys Then
            If lvSign.SelectedItems.Count < 1 Then Exit Sub
            Dim idSign As Integer = 0
            Integer.TryParse(lvSign.SelectedItems(0).SubItems(2).Text, idSign)
            If idSign < 1 Then Exit Sub
            sOwner = lvSign.SelectedItems(0).Text
            sKind = "S" & Format(idSign, "000") : sPri = Strings.Left(sPri, 3) & "_" & sKind & "."
        Else
            sOwner = CheckTrueSymbols(InputText("Введите " + L_FAM + "ю " + L_NAME + " " + L_PAPA & "о владельца " & L_KEY & "а " & L_ECP & " " & L_CLIENT & "а" & vbNewLine & "(не более " & CStr(MAX_FIO) & " символов)", "Создание " & L_KEY & "ей " & L_ECP, "", MAX_FIO).Trim, sErr, False)
        End If
        If sOwner.Length = 0 Then Exit Sub

        Dim pathKR As String = KeyPath(isSignKeys, "")
        If pathKR.Length = 0 Then pathKR = GetFolderAPI("Выберите диск/каталог для хранения " & L_KEY & "ей", pathKR)
        If pathKR.Length = 0 Then Exit Sub
        If isSignKeys Then opt.sKeyPathDoc = pathKR Else opt.sKeyPath = pathKR
        SetPathKey(pathKR, isSignKeys)

        ' The generator is looked for on the key media, as the list of loaded libraries looks for it.
        Dim sGen As String = pathKR & PROG_KEY_GENERATE
        If Not File.Exists(sGen) Then sGen = GetFolderAPI("Выберите диск/каталог программы ГЕНЕРАЦИИ " & L_KEY.ToUpper & "ЕЙ", pathKR) & PROG_KEY_GENERATE
        If Not File.Exists(sGen) Then
            MessageBox.Show("Внимание! Не найдена программа выработки " & L_KEY & "ей" & vbNewLine & sGen, TITLE_SIGN, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        WaitForProcessToEnd(sGen, ClientUS.idClient & " """ & sOwner & """ " & sKind & " """ & UnchkPath(pathData) & """", pathData, True)
        If Not File.Exists(pathData & sPri & ClientUS.idClient) Then
            MSGError(L_ERR & " выработки " & L_KEY & "ей " & L_ECP & ": " & sGen, "", True)
            Exit Sub
        End If
        ShowKeys(True)
    End Sub

    ''' <summary>
    ''' Lists the boxes of new client keys (FILE_BOX_KEY + signature + "." + client id) found in sKeyPath.
    ''' </summary>
    Private Sub fillBoxes(ByVal sKeyPath As String)
        listBoxKeys.Tag = sKeyPath
        ListBoxes(listBoxKeys, sKeyPath, FILE_BOX_KEY)
        ShowBoxPanel(listBoxKeys.Items.Count > 0)
    End Sub

    ''' <summary>
    ''' Lists the boxes of the signers' new keys, kept where ShowKeys puts them: the signers' key folder, else sPath.
    ''' </summary>
    Private Sub findDocBoxes(ByVal sPath As String)
        ListBoxes(listBoxKeysDoc, KeyPath(True, sPath), FILE_BOX_SKEY)
        ShowDocBoxPanel(listBoxKeysDoc.Items.Count > 0)
    End Sub

    ''' <summary>
    ''' Fills lb with the signatures of the boxes (sPrefix + signature + "." + client id) in sPath.
    ''' </summary>
    Private Sub ListBoxes(ByVal lb As ListBox, ByVal sPath As String, ByVal sPrefix As String)
        lb.Items.Clear()
        If sPath.Length = 0 OrElse Not Directory.Exists(sPath) Then Exit Sub
        For Each s As String In Directory.GetFiles(sPath, sPrefix & "*." & ClientUS.idClient)
            lb.Items.Add(SignConvert(Path.GetFileNameWithoutExtension(s).Substring(sPrefix.Length)))
        Next
    End Sub

    ''' <summary>
    ''' Takes the keys of the box with signature sKey (in sPath; a signer's where findDocBoxes found it) onto the
    ''' key media, the keys there going to its OLD folder.
    ''' </summary>
    Private Sub MoveKeysDocFromBox(ByVal sKey As String, ByVal isDoc As Boolean, ByVal sPath As String)
        Dim sErr As String = ""
        Dim sBox As String = IIf(isDoc, KeyPath(True, sPath) & FILE_BOX_SKEY, sPath & FILE_BOX_KEY) & sKey & "." & ClientUS.idClient
        Dim pathKR As String = KeyPath(isDoc, "")
        If pathKR.Length = 0 Then pathKR = GetFolderAPI("Выберите диск/каталог для хранения " & L_KEY & "ей", pathKR)
        If pathKR.Length = 0 Then Exit Sub
        If LoadKeyFromBox(sBox, pathKR, sErr) Then
            Kill(sBox)
            If isDoc Then opt.sKeyPathDoc = pathKR Else opt.sKeyPath = pathKR
            SetPathKey(pathKR, isDoc)
            Keys.RemoveALL()
            MessageBox.Show("Новые " & L_KEY & "и " & L_ECP & " перенесены в " & vbNewLine & pathKR, TITLE_SIGN, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            MSGError(L_ERR & " при переносе " & L_KEY & "ей " & L_ECP & vbNewLine & sBox & vbNewLine & sErr, "", True)
        End If
        ShowKeys(False)
    End Sub

    ''' <summary>
    ''' The client's signers (usersign): owner, the date of the key registered at the bank, number, key id.
    ''' </summary>
    Private Sub FillListSign()
        Dim ck As clsKey, sFIO As String
        lvSign.Items.Clear()
        Dim rs As DbDataReader = db.dbSelect("select * from usersign order by id_sign", True)
        While rs.Read
            If rs("idcln") <> ClientUS.idClient Then Continue While
            ck = New clsKey
            ck.OwnerPUBLIC_KEY = "" & rs("sign_owner")
            sFIO = ck.OwnerGetFIO()
            If sFIO.Length = 0 Then sFIO = ck.OwnerPUBLIC_KEY
            lvSign.Items.Add(New ListViewItem(New String() {sFIO, IIf(("" & rs("sign_pub")).Length > 0, OwnerGetKEYDate(ck.OwnerPUBLIC_KEY), "нет"), _
                                                            Format(rs("id_sign"), "000"), "" & rs("sign_keyid")}))
        End While
        rs.Close()
        EnableSignKeys()
    End Sub
End Class
