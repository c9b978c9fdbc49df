' Keeps the client's payment documents in a collection keyed "k" plus the document id, loads them
' from the platd table, and mirrors them in an optional ListView whose item Tags hold the same
' keys, so Me(tag) maps a row back to its document. It drives the create, edit and delete dialogs.
' It packs signed documents into an outgoing bank message and signs selected saved documents. It
' imports and exports delimited text, 1C exchange files and encrypted to-sign files. PrepareSend
' and SignList build fresh instances, set DocStatus and dates, call GetFromDB, then prune by the
' BIC literal and the client's accounts. ClientUS, opt and cFILTER are shared state read
' throughout.
Imports FastReport
Imports System.IO
Imports System.Text
Imports System.Management
Imports System.Collections.Specialized
Imports System.Reflection

Public Class colPlatd
    Inherits clsO
    ''' <summary>
    ''' True only while Create or Edit has a document dialog open; Preview passes it to PrintDocFR
    ''' so printing can tell it was started from inside that dialog.
    ''' </summary>
    Private isEditDoc As Boolean = False
    ''' <summary>
    ''' Account filter for GetFromDB: empty means all accounts from GetAllSCH, L_ALL_RSCHET means
    ''' the list from GetRSCH_CSV_ALL, anything else is resolved through GetNNSCH.
    ''' </summary>
    Public sNSCH As String
    ''' <summary>
    ''' Status filter applied row by row in GetFromDB; GB_D_null keeps every status, any other value
    ''' keeps only rows whose docstat equals it.
    ''' </summary>
    Public DocStatus As G_STATUS_DOC = G_STATUS_DOC.GB_D_null

    ''' <summary>
    ''' Обновляет список платежных документов/ в БД (переопр)
    ''' </summary>
    ''' <param name="lview">ListView</param>
    ''' <param name="ListFields">Поля из таблицы БД</param>
    ''' <param name="SortOrder">Сортировка</param>
    Public Sub GetFromDB(Optional ByRef lview As ListView = Nothing, Optional ByVal ListFields As Object = Nothing, Optional ByVal SortOrder As String = "?")
        Dim sWhere As String
        Dim sOrder As String
        Dim lvI As ListViewItem
        Dim rsCLN As Common.DbDataReader = Nothing
        Dim PD As clsPlatd
        Dim flAdd As Boolean
        Try
            ' The wait cursor and BeginUpdate come before the query, so the Catch and Finally
            ' blocks must undo them on every path.
            Cursor.Current = Cursors.WaitCursor
            If lview IsNot Nothing Then lview.BeginUpdate()
            Application.DoEvents()
            ' With more than one client, no idcln condition is added, so documents of all clients
            ' in the date range are selected.
            If ClientCount > 1 Then
                sWhere = " where " & DatesSQLWhere(DateBegin, DateEnd, "operdate")
            Else
                sWhere = " where idcln=" & CStr(ClientUS.idClient) & " and" & DatesSQLWhere(DateBegin, DateEnd, "operdate")
            End If
            If (Len(sNSCH) > 0) Then
                Dim nnsch As String
                If sNSCH = L_ALL_RSCHET Then
                    ' Keeps documents in which any of the client's accounts appears on the payer
                    ' or payee side together with the BIC literal on that same side.
                    sWhere = sWhere & "and (RSCHA in (" & ClientUS.GetRSCH_CSV_ALL(True) & ") and bicA='045773756'" & " or " & "RSCHB  in (" & ClientUS.GetRSCH_CSV_ALL(True) & ") and bicB='045773756')" 'BIC банка
                Else
                    nnsch = ClientUS.GetNNSCH(sNSCH)
                    ' If the account cannot be resolved, no account condition is added and only
                    ' the date condition applies.
                    If Len(nnsch) > 0 Then
                        sWhere = sWhere & " and (RSCHA='" & nnsch & "' and bicA='045773756'" & " or " & "RSCHB='" & nnsch & "' and bicB='045773756')" 'BIC банка
                    End If
                End If
            Else
                Dim RSCHArr() As String = {}
                ' The string GetAllSCH returns is replaced at once by getSqlText, which builds the
                ' IN list from the array it filled.
                Dim sRsch As String = ClientUS.GetAllSCH(RSCHArr, False)
                sRsch = getSqlText(RSCHArr)
                sWhere &= "and (RSCHA in (" & sRsch & ") and bicA='045773756'" & " or " & "RSCHB  in (" & sRsch & ") and bicB='045773756')" 'BIC банка
            End If

            If SortOrder = "?" Then
                sOrder = "operdate,iddoc"
            Else
                sOrder = SortOrder
            End If
            With cFILTER
                ' An active filter replaces the whole WHERE clause built above, so the account
                ' conditions are dropped and dates apply only when fDateFilter is set.
                If .isFilterSet Then
                    sWhere = " where idcln=" & CStr(ClientUS.idClient)
                    If .fString.Trim.Length > 0 Then
                        ' Single quotes are doubled so the user's text stays inside the SQL string
                        ' literal of the LIKE pattern.
                        sWhere &= " and NAZN like '%" & .fString.Replace("'", "''") & "%'"
                    End If
                    If .fStringName.Trim.Length > 0 Then
                        ' Xor is true only when exactly one side is ticked; with both or neither
                        ' ticked, the name is matched against payer and payee together.
                        If .fStringNameA Xor .fStringNameB Then
                            If .fStringNameA Then
                                sWhere &= " and (NAMEA like '%" & .fStringName.Replace("'", "''") & "%')"
                            Else
                                sWhere &= " and (NAMEB like '%" & .fStringName.Replace("'", "''") & "%')"
                            End If
                        Else
                            sWhere &= " and (NAMEA like '%" & .fStringName.Replace("'", "''") & "%' or " & "NAMEB like '%" & .fStringName.Replace("'", "''") & "%')"
                        End If
                    End If
                    If .fDateFilter Then
                        sWhere = sWhere & " And " & DatesSQLWhere(DateBegin, DateEnd, "operdate")
                    End If
                    ' A filtered list is always ordered newest first, then by amount, whatever
                    ' SortOrder was passed.
                    sOrder = "operdate DESC, SPLAT"
                End If

            End With
            rsCLN = db.dbSelect("select * from platd " & sWhere & " order by " & sOrder, True)
            ' The collection is emptied before reading, so after this call it holds only the rows
            ' that pass the status and internal-client checks.
            Clear()
            Dim lvis As New ArrayList
            While rsCLN.Read
                flAdd = True
                ' Overwrites the True set just above. For example, with DocStatus GB_D_SIGN a row
                ' whose docstat is GB_D_SAVE is skipped.
                flAdd = DocStatus = G_STATUS_DOC.GB_D_null Or DocStatus = rsCLN.Item("docstat")
                If flAdd Then
                    PD = New clsPlatd
                    PD.FromFields(rsCLN)
                    ' Rows rejected by checkInternalClients are left out of both the collection
                    ' and the list.
                    If checkInternalClients(PD) Then
                        Add_new("k" & PD.IDPlatd, PD, True)
                        If lview IsNot Nothing Then
                            ' Items are collected in lvis and added in one AddRange call, to avoid
                            ' redrawing the control for each row.
                            lvI = New ListViewItem("+")
                            ' The Tag equals the collection key, which Edit, Delete, SignList and
                            ' Preview rely on to find the document.
                            lvI.Tag = "k" & PD.IDPlatd
                            SetListItem(PD, lvI, lview)
                            SetColorDoc(lvI, PD.Docstat, getDocTypeID(PD.TDOC), G_STATUS_EDIT.GB_SE_CANCEL)
                            lvis.Add(lvI)
                        End If
                    End If
                End If
            End While

            rsCLN.Close()
            If lview IsNot Nothing Then
                lview.Items.AddRange(lvis.ToArray(GetType(ListViewItem)))
                lvis.Clear()
                lview.EndUpdate()
            End If
        Catch ex As Exception
            ' EndUpdate must balance BeginUpdate even on failure, or the control would stay
            ' frozen.
            If lview IsNot Nothing Then lview.EndUpdate()
            MessageBox.Show(MethodBase.GetCurrentMethod().ToString + " - " + ex.Message, L_ERR, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Closes the reader only if the normal path did not already close it.
            If rsCLN IsNot Nothing AndAlso Not rsCLN.IsClosed Then rsCLN.Close()
            Cursor.Current = Cursors.Default
        End Try
    End Sub


    ''' <summary>
    ''' Создает/обновляет документ ПП 
    ''' </summary>
    ''' <param name="f">Форма анкеты</param>
    ''' <param name="analog">Исходный документ для копирования</param>
    ''' <param name="lview">Список документов</param>
    Public Function Create(ByVal f As Form, Optional ByVal analog As clsPlatd = Nothing, Optional ByRef lview As ListView = Nothing) As G_STATUS_EDIT
        ' f must be a frmPlatDoc; any other form makes this cast throw.
        Dim CurForm As frmPlatDoc = CType(f, frmPlatDoc)
        Dim flExistingDoc, flAdd As Boolean
        flExistingDoc = False
        flAdd = False
        Dim lvItem As ListViewItem
        Dim PD As New clsPlatd
        If Not analog Is Nothing Then
            With analog
                ' Only an analog of type "П" sets flAdd. For other types the copy below is still
                ' prepared, but no dialog opens and the copy's GB_SE_CANCEL is returned.
                Select Case Trim(.TDOC)
                    Case "П"
                        flAdd = True
                        flExistingDoc = True
                End Select
                CurForm.Text = "Создать похожий " & L_DOC
                With PD
                    ' The copy takes the analog's fields. Its identity, dates, signatures and
                    ' executor are then reset so it saves as a new unsigned document dated today.
                    .From(analog, True)
                    .Ucoddoc = ""
                    .IDPlatd = 0
                    .tPlat = ""
                    .DPlat = Date.Today
                    .DpolT = Date.Today
                    .OperDate = Date.Today
                    .nalog.F110 = ""
                    .Spis_Plat = #1/1/1000#
                    .Post_Plat = #1/1/1000#
                    .Ispolnit = ""
                    .Sign = ""
                    .SatusEdit = G_STATUS_EDIT.GB_SE_CANCEL
                    ' The side carrying the BIC literal gets the current bank object; if neither
                    ' side has it, the payer side is given that bank.
                    If .a.Bank.BIC = "045773756" Then
                        .a.Bank = BankUS
                    ElseIf .b.Bank.BIC = "045773756" Then
                        .b.Bank = BankUS
                    Else
                        .a.Bank = BankUS
                    End If

                    ' When the payer INN is the client's own but the name differs (trimmed,
                    ' case-insensitive) and editing requisites is disabled, the client's
                    ' registered name is restored.
                    If .a.INN = ClientUS.INN AndAlso StrComp(UCase(Trim(.a.Name)), UCase(Trim(ClientUS.ClientName))) <> 0 AndAlso opt.DocEnableEditRekv = False Then
                        .a.Name = ClientUS.ClientName
                    End If
                End With
            End With
        Else
            CurForm.Text = "Создать " & L_DOC
            flAdd = True
        End If
        If flAdd Then
            ' The dialog opens only if SetParam accepts the document; the form sets PD.SatusEdit,
            ' which is read afterwards.
            If CurForm.SetParam(PD, True) Then
                isEditDoc = True
                CurForm.ShowDialog()
                isEditDoc = False
                If PD.SatusEdit = G_STATUS_EDIT.GB_SE_SAVE Then
                    ' The shared document-number counter advances only for saved documents of type
                    ' "П".
                    If PD.TDOC.Trim = "П" Then opt.DocNumberNext()
                    ' Uses the id assigned on save as the key, matching the keys GetFromDB builds.
                    Add_new("k" & PD.IDPlatd, PD, True)
                    If lview IsNot Nothing Then
                        lvItem = lview.Items.Add("", "k" & PD.IDPlatd)
                        lvItem.Tag = "k" & PD.IDPlatd
                        SetListItem(PD, lvItem, lview)
                        SetColorDoc(lvItem, PD.Docstat, getDocTypeID(PD.TDOC), G_STATUS_EDIT.GB_SE_CANCEL)
                    End If
                    GenerateEvent("нов.Д", "Создан " & L_DOC & "  №" & PD.NPLAT & " на сумму " & PD.AttribText(3))
                End If
            End If
        End If
        ' Returns the status the dialog left on PD, or GB_SE_CANCEL when no dialog was shown for
        ' an analog.
        Create = PD.SatusEdit
        PD = Nothing
    End Function

    ''' <summary>
    ''' Opens a document in the edit dialog with previous and next navigation. If the user closes
    ''' without saving and asks to move, it selects the neighbouring row and calls itself for that
    ''' document.
    ''' </summary>
    Public Function Edit(ByVal f As Form, ByRef tmpPld As clsPlatd, Optional ByRef lview As ListView = Nothing) As G_STATUS_EDIT
        Dim CurForm As frmPlatDoc = CType(f, frmPlatDoc)
        Try
            Dim liv As Integer
            Dim lvI As ListViewItem
            Dim flNextExist, flPrevExist As Boolean
            flNextExist = False
            flPrevExist = False
            Dim tmpPD As clsPlatd = Nothing
            Dim isExist As Boolean
            If tmpPld IsNot Nothing Then
                If lview IsNot Nothing Then
                    ' liv is the 1-based position of the selected row. Example: of 5 rows, row
                    ' index 0 gives liv=1 (next only), index 4 gives liv=5 (previous only), and
                    ' any other row gives both.
                    liv = lview.SelectedIndices(0) + 1
                    If lview.Items.Count > 1 Then
                        If liv = 1 Then
                            flNextExist = True
                        ElseIf liv = lview.Items.Count Then
                            flPrevExist = True
                        Else
                            flPrevExist = True
                            flNextExist = True
                        End If
                    End If
                End If
                ' A document failing chkDocActual is not opened, and GB_SE_SAVE is returned at
                ' once.
                If Not chkDocActual(tmpPld, False, False) Then
                    Return G_STATUS_EDIT.GB_SE_SAVE
                End If

                With CurForm
                    .Text = Uword(L_PLAT) & "ный " & L_DOC
                    ' Preset to cancel so that closing the dialog without saving leaves
                    ' GB_SE_CANCEL.
                    tmpPld.SatusEdit = G_STATUS_EDIT.GB_SE_CANCEL
                    If .SetParam(tmpPld, False) Then
                        .SetNavigator(flPrevExist, flNextExist)
                        isEditDoc = True
                        .ShowDialog()
                        isEditDoc = False
                        ' After the dialog, the flags are replaced by what the form reports: which
                        ' navigation button, if any, the user pressed.
                        flPrevExist = .IsPrevNavigator()
                        flNextExist = .IsNextNavigator()
                    End If
                End With
                If tmpPld.SatusEdit = G_STATUS_EDIT.GB_SE_SAVE Then
                    If lview IsNot Nothing Then
                        ' A saved document's row is redrawn in place; the selection is assumed to
                        ' still be the row that was opened.
                        lvI = lview.SelectedItems(0)
                        SetListItem(tmpPld, lvI, lview)
                        SetColorDoc(lvI, tmpPld.Docstat, getDocTypeID(tmpPld.TDOC), G_STATUS_EDIT.GB_SE_CANCEL)
                    End If
                ElseIf lview IsNot Nothing Then
                    If flPrevExist Then
                        isExist = goToNextLvItem(lview, False)
                    ElseIf flNextExist Then
                        isExist = goToNextLvItem(lview, True)
                    End If
                    If isExist Then
                        lvI = lview.FocusedItem
                        ' The newly focused row's Tag is the collection key of the next document
                        ' to open.
                        tmpPD = CType(Me(lvI.Tag), clsPlatd)
                        Edit = Edit(CurForm, tmpPD, lview)
                    End If
                End If
                ' The function returns the status of the document this call opened.
                Edit = tmpPld.SatusEdit
            End If
        Catch ex As Exception
            ' Any exception, such as no selected row, is reported as a cancel.
            Edit = G_STATUS_EDIT.GB_SE_CANCEL
        End Try
    End Function

    ''' <summary>
    ''' Deletes one document after confirmation, or every selected row as a group. Group members are
    ''' deleted through recursive calls with isGroup=True, which skips prompts and list refreshes.
    ''' </summary>
    Public Function Delete(Optional ByRef Pl As clsPlatd = Nothing, Optional ByRef ListView As ListView = Nothing, Optional isGroup As Boolean = False) As G_STATUS_EDIT
        Delete = G_STATUS_EDIT.GB_SE_CANCEL 'По-умолчанию возвращается значение 0 (отмена), 1 - changed
        Dim flDelete As Boolean
        Dim ArrCell As ListView.SelectedListViewItemCollection
        Dim tmpPD As clsPlatd
        Dim sMessage As String
        Dim i As Integer

        If ListView IsNot Nothing Then
            If ListView.SelectedItems.Count > 1 Then
                ArrCell = ListView.SelectedItems
                ' A multi-row selection is treated as a group only on the outer call; recursive
                ' calls pass isGroup=True and fall through to the single-document path.
                If ArrCell.Count > 1 And Not isGroup Then
                    Select Case MsgBox("Удалить группу из " & CStr(ArrCell.Count) & " " & L_DOC & "ов ?", MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo, "Предупреждение")
                        Case MsgBoxResult.No
                            Exit Function
                        Case Else
                            For i = 0 To ArrCell.Count - 1
                                tmpPD = CType(Me(ArrCell.Item(i).Tag), clsPlatd)
                                ' No ListView is passed here, so each deletion leaves the list
                                ' alone; the list is reloaded once after the loop.
                                Delete(tmpPD, , True)
                            Next i
                            Delete = G_STATUS_EDIT.GB_SE_SAVE
                            ' The group result is GB_SE_SAVE even if some individual deletions
                            ' failed.
                            ListView.Items.Clear()
                            GetFromDB(ListView, , "?")
                            Exit Function
                    End Select
                End If
            End If
        End If


        Dim PD As clsPlatd = Pl
        If Pl Is Nothing Then GoTo finb

        flDelete = False
        If Not isGroup Then
            sMessage = "" & L_DOC & "  №" & PD.NPLAT & vbCrLf & " от " & PD.DPLAT.ToShortDateString & vbCrLf & " на сумму " & PD.AttribText(3) & vbCrLf & "статус:  " & PD.AttribText(10)
            ' A document already sent gets a stronger warning advising a status query first;
            ' declining leaves flDelete False and nothing is deleted.
            If PD.Docstat = G_STATUS_DOC.GB_D_SENT Then
                If DialogResult.Yes = MessageBox.Show(sMessage & vbCrLf & vbCrLf & UWord(L_DOC) & " был " & L_PODP & "ан и отослан в " & L_BANK & ". Результат отбработки Вами не принят." & vbCrLf & "Рекомендуем сделать " & L_ZPR & " " & L_DOC & "ов за " & PD.AttribText(34) & " и получить ответ." & vbCrLf & vbCrLf & "Будете удалять " & L_DOC & " сейчас?", "Предупреждение", MessageBoxButtons.YesNo, MessageBoxIcon.Question) Then
                    flDelete = True
                End If
            Else
                ' A document carrying signatures lists the signers and needs an extra
                ' confirmation.
                If PD.GetSignCount > 0 Then
                    If DialogResult.Yes = MessageBox.Show(sMessage & vbCrLf & UWord(L_DOC) & " " & L_PODP & "ан: " & PD.GetAllSignFIO() & vbCrLf & vbCrLf & "Вы действительно хотите удалить " & L_DOC & ", содержащий " & L_PODP & "и ?", "Внимание! Удаляете " & L_PODP & "анный " & L_DOC & "!", MessageBoxButtons.YesNo, MessageBoxIcon.Question) Then
                        flDelete = True
                    End If
                Else
                    flDelete = True
                End If
            End If
            If flDelete Then
                ' Every single-document path ends with a final "Delete?" prompt, so a signed or
                ' sent document needs two Yes answers.
                If DialogResult.No = MessageBox.Show(sMessage & vbCrLf & vbCrLf & "Удалить?", "Предупреждение", MessageBoxButtons.YesNo, MessageBoxIcon.Question) Then
                    flDelete = False
                End If
            End If
        Else
            flDelete = True
        End If
        If flDelete Then
            ' The collection entry is removed only when PD.Delete reports success; otherwise the
            ' result is set back to cancel.
            If PD.Delete Then
                Remove("k" & PD.IDPlatd)
                Delete = G_STATUS_EDIT.GB_SE_SAVE
                ' For a signed, unsent document deleted alone, an extra event records the signers
                ' before the general deletion event.
                If Not isGroup And PD.Docstat <> G_STATUS_DOC.GB_D_SENT And PD.GetSignCount > 0 Then GenerateEvent("удл.Д", "Удален " & L_DOC & "  №" & PD.NPLAT & " от " & PD.DPLAT & " на сумму " & PD.AttribText(3) & " " & L_PODP & "и: " & PD.GetAllSignFIO())
                GenerateEvent("удл.Д", "Удален " & L_DOC & "  №" & PD.NPLAT & " от " & PD.DPLAT.ToLongDateString & " на сумму " & PD.AttribText(3))

                ' Group members skip the reload; the group caller reloads once.
                If ListView IsNot Nothing And Not isGroup Then
                    ListView.Items.Clear()
                    GetFromDB(ListView, , "?")
                End If
            Else
                Delete = G_STATUS_EDIT.GB_SE_CANCEL 'По-умолчанию возвращается значение 0 (отмена), 1 - changed
            End If
        End If

finb:
        PD = Nothing
    End Function

    ''' <summary>
    ''' Gathers signed documents in the filter's date range, keeps those paid from the client's
    ''' accounts at the BIC literal, shows them for confirmation, then packs them into one outgoing
    ''' message, writes it to the database and to a file, and marks each document as sent.
    ''' </summary>
    Public Function PrepareSend(ByVal Client As clsClient, ByRef lv As ListView, ByRef isNotDocs As Boolean) As G_STATUS_EDIT
        Dim req As New clsRequestPlatd
        Dim Messg As String 'Список докментов
        Dim sumZ, sumTZ As Decimal
        sumTZ = 0
        sumZ = 0
        PrepareSend = G_STATUS_EDIT.GB_SE_CANCEL
        Dim sbLine As New StringBuilder(String.Empty)
        Dim sLine As String = sbLine.Append("-"c, 160).ToString()
        Dim sc As New StringCollection
        Dim y As Object
        Dim PD As clsPlatd

        With req
            .DateBegin = cFILTER.fDateBegin
            .DateEnd = cFILTER.fDateEnd
            .Platd.DocStatus = G_STATUS_DOC.GB_D_SIGN
            .Platd.DateBegin = .DateBegin
            .Platd.DateEnd = .DateEnd
            ' Loads through GetFromDB on a separate collection, so this instance's contents are
            ' not changed.
            .Platd.GetFromDB(, , "nplat")
            y = .Platd.Dictionary.GetEnumerator
            For Each y In .Platd.Dictionary
                PD = CType(y.value, clsPlatd)
                ' The empty Then branch keeps matching documents; every other key is collected for
                ' removal.
                If PD.a.Bank.BIC = "045773756" And Len(Client.GetNSCH(PD.a.RSCH)) > 0 Then
                Else
                    sc.Add("k" & PD.IDPlatd)
                End If
            Next
            ' Removal happens after the loop, because changing the dictionary while For Each
            ' enumerates it would break the enumeration.
            For Each v As String In sc
                .Platd.Remove(v)
            Next
            isNotDocs = True
            If .Platd.Count > 0 Then
                isNotDocs = False
                Messg = "  " & InfoDocTXT(Nothing, "B") & vbCrLf & sLine & vbCrLf & vbCrLf
                Dim nd As Short
                nd = 0
                y = .Platd.Dictionary.GetEnumerator
                ' Listed by date, then by number; a blank line is added after every tenth document
                ' to ease reading.
                For Each PD In .Platd.GetSortedByDPlatNPlatDocs
                    nd += 1
                    Messg &= nd & ". " & InfoDocTXT(PD, "B") & vbCrLf
                    If (nd Mod 10) = 0 Then
                        Messg &= vbCrLf
                    End If
                    sumTZ += PD.SPLAT
                Next
                Messg = Messg & vbCrLf & sLine & vbCrLf & "Для отправки в " & L_BANK & " готово:  док-тов " & req.Platd.Count & ", на сумму " & ShowCurrency(sumTZ, 0) & vbCrLf & "По кнопке <Подготовить> эти " & L_DOC & "ы будут упакованы в " & L_MSG & "ие и " & L_PODP & "аны " & L_ECP & "."

                ' Nothing is written unless the user presses the prepare button.
                If ShowText(Messg, "Список " & L_DOC & "ов, подготовленных для отправки в " & L_BANK, True, "Подготовить", "Отмена") Then
                    Dim PemMsg As New clsMessage
                    req.ToMessage(PemMsg, True)
                    With PemMsg
                        .InOut = MESSAGE_INOUT.MESSAGE_OUT
                        .Status = "Новое"
                        .TimeLine = Now()
                        ' The message is stored first so it exists in the database before the file
                        ' is produced; if the file step reports an error, the stored message is
                        ' deleted again.
                        If .ToDB(0) Then
                            .ToFile(Client.idClient, "", "")
                            If .ResultError = 0 Then ' подготовили

                                y = req.Platd.Dictionary.GetEnumerator
                                sumTZ = 0
                                Messg = ""
                                For Each y In req.Platd.Dictionary
                                    PD = CType(y.value, clsPlatd)
                                    PD.Docstat = G_STATUS_DOC.GB_D_SENT
                                    ' sumZ totals every document and sumTZ only those whose save
                                    ' returned 1. Example: amounts 100, 200 and 300 with the
                                    ' second save failing give 600 against 400, and the second
                                    ' number is logged.
                                    If PD.ToDB(False, "", True) = 1 Then
                                        sumTZ = sumTZ + PD.SPLAT
                                    Else
                                        Messg = Messg & PD.NPLAT & ", "
                                    End If
                                    sumZ += PD.SPLAT
                                Next
                                If Not sumZ = sumTZ Then
                                    Messg = L_ERR & " при обновлении " & L_DOC & "ов  №№" & Messg & " в " & L_BAZA & "е данных"
                                    GenerateEvent(">БАНК", Messg)
                                End If

                                ' The message is saved again after the documents are marked; only
                                ' this second save makes the result GB_SE_SAVE.
                                If .ToDB(0) Then
                                    Messg = "В " & L_BANK & " подготовлено для отправки док-тов: " & req.Platd.Count & ", на сумму " & ShowCurrency(sumTZ, 0)
                                    PrepareSend = G_STATUS_EDIT.GB_SE_SAVE
                                End If
                            Else
                                .Delete()
                                Messg = L_ERR & " подготовки " & req.Platd.Count & " док-тов в " & L_BANK & " (" & .ResultError & ")"
                            End If
                        Else
                            Messg = "Сбой во время записи " & L_MSG & "ия в " & L_BAZA & "у данных (" & .ResultError & ")"
                        End If
                        ' One event is logged for whichever outcome set Messg: success, file error
                        ' or database failure.
                        GenerateEvent(">БАНК", Messg)
                    End With
                End If
            End If
        End With
    End Function

    ''' <summary>
    ''' Signs the selected list rows that are saved "П" documents paid from the client's accounts at
    ''' the BIC literal. One key is chosen for the whole batch, and it must not already have signed
    ''' any of the documents.
    ''' </summary>
    Public Function SignList(ByVal Client As clsClient, ByRef lv As ListView, ByRef isNotDocs As Boolean) As G_STATUS_EDIT
        Dim Not_Signed As New colPlatd

        Dim Signed As New colPlatd
        Dim sumZ, sumTZ As Decimal
        sumTZ = 0
        sumZ = 0
        Dim y As Object
        Dim PD As clsPlatd
        Dim dateBegin As Date = cFILTER.fDateBegin
        Dim dateEnd As Date = cFILTER.fDateEnd
        Not_Signed.DocStatus = G_STATUS_DOC.GB_D_SAVE
        Not_Signed.DateBegin = dateBegin
        Not_Signed.DateEnd = dateEnd
        ' Candidates come from a fresh collection of saved (GB_D_SAVE) documents in the filter
        ' dates, so unsaved or other-status rows are never signed.
        Not_Signed.GetFromDB(, , "nplat")
        Dim sc_remove As New StringCollection
        y = Not_Signed.Dictionary.GetEnumerator
        For Each y In Not_Signed.Dictionary
            PD = CType(y.value, clsPlatd)
            If PD.a.Bank.BIC = "045773756" And Len(Client.GetNSCH(PD.a.RSCH)) > 0 And PD.TDOC.Trim = "П" Then
            Else
                sc_remove.Add("k" & PD.IDPlatd)
            End If
        Next
        For Each v As String In sc_remove
            Not_Signed.Remove(v)
        Next
        ' Only rows that are both selected and still candidates move to Signed; selecting nothing
        ' gives a cancel below.
        For Each lvi As ListViewItem In lv.SelectedItems
            Dim s As String = lvi.Tag
            If Not_Signed.Dictionary.Contains(s) Then
                Dim PD2 As clsPlatd = CType(Not_Signed.Dictionary(s), clsPlatd)
                Signed.Add_new("k" & PD2.IDPlatd, PD2, True)
            End If
        Next

        Dim myKeys As clsKeysCollection = clsKeysCollection.GetKeys
        Dim flKeysMIXXED As Boolean = False
        ' Holds the first document's signature count; flKeysMIXXED is set if any later document
        ' has a different count.
        Dim signcount As Object = -1
        For Each y In Signed.Dictionary
            PD = CType(y.value, clsPlatd)
            If signcount = -1 Then
                signcount = PD.GetSignCount
            Else
                If signcount <> PD.GetSignCount Then
                    flKeysMIXXED = True
                End If
            End If
            ' Each document's existing signers are removed from the available keys, so myKeys ends
            ' as the keys that have signed none of the batch.
            myKeys = clsKeysCollection.GetMinus(myKeys, clsKeysCollection.GetKey4DelSign(PD.Sign))
        Next

        If Signed.Count = 0 Then
            SignList = G_STATUS_EDIT.GB_SE_CANCEL 'По-умолчанию возвращается значение 0 (отмена), 1 - changed
        ElseIf Not flKeysMIXXED AndAlso signcount = ClientUS.MAX_SIGN_DOC Then
            GoTo lecdoc
        ElseIf myKeys.Count > 0 Then
' From here on Not_Signed refers to the selected batch, not the loaded candidates.
lecdoc:     Not_Signed = Signed
            isNotDocs = True
            Dim sbLine As StringBuilder = New StringBuilder(String.Empty)
            Dim sLine As String = sbLine.Append("-"c, 160).ToString()
            If Not_Signed.Count > 0 Then
                isNotDocs = False
                Dim Messg As String = "  " & InfoDocTXT(Nothing, "B") & vbCrLf & sLine & vbCrLf & vbCrLf
                Dim nd As Short
                nd = 0
                For Each PD In Not_Signed.GetSortedByDPlatNPlatDocs
                    nd += 1
                    Messg &= nd & ". " & InfoDocTXT(PD, "B") & vbCrLf
                    If (nd Mod 10) = 0 Then
                        Messg &= vbCrLf
                    End If
                    sumTZ += PD.SPLAT
                Next
                Messg = Messg & vbCrLf & sLine & vbCrLf & _
                "Для подписывания готово:  док-тов " & Not_Signed.Count & ", на сумму " & ShowCurrency(sumTZ, 0) & vbCrLf & _
                "По кнопке <Подписать> эти " & L_DOC & "ы будут подписаны."
                If ShowText(Messg, "Список " & L_DOC & "ов, подготовленных для подписывания", True, "Подписать", "Отмена") Then
                    sumTZ = 0
                    Messg = ""
                    Dim resKey As clsKey = Nothing
                    For Each PD In Not_Signed.Dictionary.Values
                        If PD.Docstat = G_STATUS_DOC.GB_D_SAVE Then
                            ' The key is asked for once, at the first document that needs it, and
                            ' reused for the rest; cancelling the key form returns GB_SE_CANCEL.
                            If signcount < ClientUS.MAX_SIGN_DOC Then
                                If IsNothing(resKey) Then
                                    Dim frmSignX As New frmSign
                                    frmSignX.GetKeyCollection(myKeys)
                                    resKey = frmSignX.SelectedKey
                                    If IsNothing(resKey) Then
                                        Return G_STATUS_EDIT.GB_SE_CANCEL
                                    End If
                                End If
                            End If
                            ' Only documents signed and saved add to sumTZ; numbers of those that
                            ' fail to save are gathered into Messg.
                            If clsPlatd.DoSign(PD, resKey, Nothing) Then
                                If PD.ToDB(False, "", True) = 1 Then
                                    sumTZ = sumTZ + PD.SPLAT
                                Else
                                    Messg = Messg & PD.NPLAT & ", "
                                End If
                            End If
                        End If
                        ' sumZ also counts documents skipped by the status check or not signed, so
                        ' such documents also make the two sums differ and trigger the error
                        ' event.
                        sumZ += PD.SPLAT
                    Next
                    If Not sumZ = sumTZ Then
                        Messg = L_ERR & " при обновлении " & L_DOC & "ов  №№" & Messg & " в " & L_BAZA & "е данных"
                        GenerateEvent(">БАНК", Messg)
                    End If
                End If
            End If
            ' GB_SE_SAVE is returned whenever this branch runs, including when the user cancels
            ' the listing.
            Return G_STATUS_EDIT.GB_SE_SAVE
        Else
            ' Reached when the batch has mixed signature counts or no key is left that has not
            ' already signed.
            MessageBox.Show("Список содержит документы с различными ЭПДоп." & vbCrLf & "Работа со списком невозможна." & vbCrLf & "Попробуйте подписать документы по одному.", "Подписать", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return G_STATUS_EDIT.GB_SE_CANCEL
        End If
    End Function


    ''' <summary>
    ''' Serialises every document in the collection into msg.Text as pipe-separated fields, one
    ''' record per document ended by "}", and marks each one sent in the database on the way.
    ''' </summary>
    Public Sub ToMessage(ByRef msg As clsMessage)
        Dim tmpmss As String = ""
        msg.MessageType = "Д"
        Dim nd As Integer = 0
        Dim sm As Decimal = 0
        Dim PD As clsPlatd
        For Each stItem As DictionaryEntry In Dictionary
            PD = CType(stItem.Value, clsPlatd)
            With PD
                nd += 1
                sm = sm + PD.SPLAT
                ' The status change is saved here, before the message itself is stored; the ToDB
                ' result is not checked.
                PD.Docstat = G_STATUS_DOC.GB_D_SENT
                PD.ToDB(False, "", True)
                ' This field order, then payer, payee, errors, id and operation date, is the
                ' record layout.
                tmpmss = tmpmss & .NPLAT & "|" & .DPLAT.ToShortDateString & "|" & .SPLAT.ToString & "|" & .SPLATV.ToString & "|" & .TDOC & "|" & .tPlat & "|" & .Priority.ToString & "|" & .DpolT.ToShortDateString & "|" & .Nazn & "|" & .Docstat.ToString & "|" & .Ucoddoc & "|" & .Pochta & "|" & .Splatm & "|" & .Ost.ToString & "|"
                With PD.a
                    tmpmss = tmpmss & .INN & "|" & .RSCH & "|" & .Name & "|" & .Bank.BIC & "|" & .Bank.KSCH & "|" & .Bank.Name & "|"
                End With
                With PD.b
                    tmpmss = tmpmss & .INN & "|" & .RSCH & "|" & .Name & "|" & .Bank.BIC & "|" & .Bank.KSCH & "|" & .Bank.Name & "|"
                End With
                tmpmss = tmpmss & .Errors & "|" & .IDPlatd & "|" & .OperDate.ToShortDateString & "}"
            End With
        Next
        ' The summary is padded with 50 spaces and cut by Left to exactly 50 characters before
        ' "}", so the records always start at character 52.
        msg.Text = Left(UWord(L_DOC) & "ов:" & nd.ToString.Trim & " на сумму:" & sm.ToString.Trim & New System.Text.StringBuilder(" ", 50).ToString, 50) & "}" & tmpmss
    End Sub

    ''' <summary>
    ''' Adds a document under a key picked by num_field: 0 uses the id (random when still 0), 1 the
    ''' trimmed number, 2 the amount, and 3 ckey when positive (random otherwise). Any other value
    ''' gives the key "k-".
    ''' </summary>
    Public Function Add(ByVal pld As clsPlatd, Optional ByVal num_field As Short = 0, Optional ByVal ckey As Integer = -1) As Boolean
        Dim key As String = "-"
        Select Case num_field
            Case 0
                If pld.IDPlatd = 0 Then key = getRndKey() Else key = pld.IDPlatd.ToString
            Case 1
                key = pld.NPLAT.Trim
            Case 2
                key = pld.SPLAT.ToString
            Case 3
                key = IIf(ckey > 0, ckey.ToString, getRndKey())
        End Select
        ' getRndKey already starts with "k", so random keys end up beginning with "kk".
        key = "k" & key
        Add = MyBase.Add_new(key, pld, True)
    End Function

    ''' <summary>
    ''' Prints every row returned by GetMultiSelectKeys, passing group mode when more than one is
    ''' selected and the dialog flag isEditDoc; the result stays GB_SE_CANCEL.
    ''' </summary>
    Public Function Preview(tmpPld As clsPlatd, Optional isGroup As Boolean = False) As G_STATUS_EDIT
        Dim selItems As ListView.SelectedListViewItemCollection = GetMultiSelectKeys(Nothing)
        Preview = G_STATUS_EDIT.GB_SE_CANCEL 'По-умолчанию возвращается значение 0 (отмена), 1 - changed
        isGroup = selItems.Count > 1
        For i As Integer = 0 To selItems.Count - 1
            Dim PD As clsPlatd
            ' Rows whose Tag is not in the collection give Nothing and are skipped.
            PD = CType(Me(selItems(i).Tag), clsPlatd)
            If Not PD Is Nothing Then
                PD.PrintDocFR(isGroup, isEditDoc)
            End If
        Next
    End Function


    ''' <summary>
    ''' Lets the user pick a file and imports documents from it: a decrypted to-sign file, delimited
    ''' text, or a 1C exchange file, chosen by bImportToSign and opt.DocIMPEXPFormat. The report is
    ''' then shown, and GB_SE_SAVE is returned when at least one document was added.
    ''' </summary>
    Public Function Import(ByRef lv As ListView, Optional bImportToSign As Boolean = False) As G_STATUS_EDIT
        Dim pth As String, fl As String
        Dim fl1 As String

        pth = chkPath(opt.DocIPath)
        fl = opt.DocIFile
        Dim i As Integer = 0
        Dim myBank As clsBank
        Dim res As Integer
        Dim filetext As String = ""

        res = 0
        i = 0
        Import = G_STATUS_EDIT.GB_SE_CANCEL 'По-умолчанию возвращается значение 0 (отмена), 1 - changed
        If bImportToSign Then
            pth = opt.DocSendDocsToSignPath
            ' The default to-sign name carries today's month and day. Example: on 5 March it is
            ' "НаПодпись0305.000".
            fl = "НаПодпись" & Today.ToString("MMdd") & ".000"
            fl1 = DialogOpenFile(pth, fl, "Выберите файл с " & L_DOC & "ами, которые будут добавлены", "Файлы обмена документами на подпись(*.000)|*.000|Текстовые файлы с разделителем(*.txt)|*.txt", 1)
        Else
            pth = chkPath(opt.DocIPath)
            fl = opt.DocIFile
            ' Format 2 without a configured file name defaults to the 1C exchange name.
            If opt.DocIMPEXPFormat = 2 AndAlso fl.Length = 0 Then 'программа обмена с 1С
                fl = "1c_to_kl.txt"
            End If
            Dim sfl As String = ""
            If opt.DocIMPEXPFormat = 1 Then
                sfl = "Текстовые файлы с разделителем(*.txt)|*.txt"
            ElseIf opt.DocIMPEXPFormat = 2 Then
                sfl = "Файлы обмена 1C:Бухгалтерия (*.txt)|*.txt"
            End If
            fl1 = DialogOpenFile(pth, fl, "Выберите файл с " & L_DOC & "ами, которые будут добавлены", sfl, 1)
        End If
        If fl1.Length > 0 Then
            Cursor.Current = Cursors.WaitCursor
            fl = fl1
            If bImportToSign Then
                ' The chosen folder, and for normal import the file name, are saved to the options
                ' before importing, so the next dialog starts there.
                opt.DocSendDocsToSignPath = Path.GetDirectoryName(fl1)
            Else
                opt.DocIPath = Path.GetDirectoryName(fl1)
                opt.DocIFile = Path.GetFileName(fl1)
            End If
            opt.ForceSave()
            myBank = New clsBank
            ' The bank record for the BIC literal is loaded once and handed to every CheckImport
            ' call.
            myBank.GetFromDB("045773756", "bic")

            filetext = ""
            If bImportToSign Then
                res = ImportFromTXT(fl, filetext, i, myBank, True)
                ' An empty report in to-sign mode means the file could not be read or decrypted,
                ' so the method returns without showing a report.
                If filetext = "" Then
                    Cursor.Current = Cursors.Default
                    Return G_STATUS_EDIT.GB_SE_CANCEL
                End If
            Else
                If opt.DocIMPEXPFormat = 1 Then 'Формат ввода
                    res = ImportFromTXT(fl, filetext, i, myBank, False)
                Else
                    res = ImportFrom1C(fl, filetext, i, myBank)
                End If
            End If
            ' res is the number of documents added; -1 from an early failure also leaves the
            ' result at cancel.
            If res > 0 Then GenerateEvent("ИМПРТ", "Загружено " & Str(res) & " " & L_DOC & "ов") : Import = G_STATUS_EDIT.GB_SE_SAVE
            Cursor.Current = Cursors.Default
            ShowText(filetext, "Импорт " & L_PLAT & "ных " & L_DOC & "ов", False, "Печать", "ОК")
            myBank = Nothing
        End If
    End Function

    ''' <summary>
    ''' Writes the collection to a file or e-mail as delimited text, a 1C exchange file, or an
    ''' encrypted to-sign package. mSortedItemTags, when given, sets which documents go out and in
    ''' what order.
    ''' </summary>
    Public Function Export(Optional ByVal mSortedItemTags As List(Of String) = Nothing, Optional bExportToSign As Boolean = False) As Boolean
        Dim sPathFl As String
        Dim sFile As String
        Dim sOutTextAll As String = ""
        Dim sInfo As String = ""
        Dim sPeriod As String = ""
        Dim ks2 As Integer
        Dim Ch0 As Object
        Dim PD As clsPlatd
        Dim sb As StringBuilder
        Dim nServer As String = ""
        sPathFl = chkPath(opt.DocEPath)
        sFile = opt.DocEFile
        ks2 = 0
        Export = False
        ' An empty collection ends at once, with no dialog or file.
        If Count = 0 Then 'И список - Пуст..
            GoTo ende
        End If
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        ' In automatic mode there are no dialogs; the file name comes from autoNameExportFile or
        ' the options, and the date range is set to now.
        If Not flagModeIsAuto Then
            If bExportToSign Then
                sFile = "НаПодпись" & Today.ToString("MMdd") & ".000"
            Else
                If opt.DocIMPEXPFormat = 2 AndAlso sFile.Length = 0 Then
                    sFile = "kl_to_1c.txt"
                End If
            End If

            If bExportToSign Then
                If Not opt.DocSendDocsToSignByEMail Then
                    ' Without e-mail, a configured and existing to-sign folder is used directly;
                    ' otherwise the user is asked for a file and the folder is remembered.
                    If opt.DocSendDocsToSignPath = "" OrElse Not IO.Directory.Exists(opt.DocSendDocsToSignPath) Then
                        nServer = DialogSaveFile(sPathFl, sFile, "Выберите файл, куда будут записаны " & L_DOC & "ы из списка", "Файлы обмена документами на подпись(*.000)|*.000|Текстовые файлы с разделителем(*.txt)|*.txt", 1)
                        If nServer.Trim.Length = 0 Then GoTo ende
                        opt.DocSendDocsToSignPath = Path.GetDirectoryName(nServer)
                        opt.ForceSave()
                        sFile = nServer
                    Else
                        sFile = Path.Combine(opt.DocSendDocsToSignPath, sFile)
                    End If
                Else
                    ' For e-mail, the name is combined with the to-sign folder only when that
                    ' folder exists; it is the file used if sending fails.
                    If opt.DocSendDocsToSignPath <> "" AndAlso IO.Directory.Exists(opt.DocSendDocsToSignPath) Then
                        sFile = Path.Combine(opt.DocSendDocsToSignPath, sFile)
                    End If
                End If
            Else
                Dim filtr As String = ""
                If opt.DocIMPEXPFormat = 1 Then
                    filtr = "Текстовые файлы с разделителем(*.txt)|*.txt"
                ElseIf opt.DocIMPEXPFormat = 2 Then
                    filtr = "Файлы обмена 1C:Бухгалтерия (*.txt)|*.txt"
                End If
                nServer = DialogSaveFile(sPathFl, sFile, "Выберите файл, куда будут записаны " & L_DOC & "ы из списка", filtr, 1)
                If nServer.Trim.Length = 0 Then GoTo ende
                opt.DocEPath = Path.GetDirectoryName(nServer)
                opt.DocEFile = Path.GetFileName(nServer)
                opt.ForceSave()
                sFile = nServer
            End If
        Else
            DateBegin = Date.Now
            DateEnd = DateBegin
            If autoNameExportFile.Trim.Length > 0 Then
                ' A name containing a directory separator is taken as a full path; a bare name is
                ' placed in the export folder.
                If autoNameExportFile.Contains(System.IO.Path.DirectorySeparatorChar) Then
                    sFile = autoNameExportFile.Trim
                Else
                    sFile = sPathFl & autoNameExportFile.Trim
                End If
            Else
                sFile = sPathFl & opt.DocEFile
            End If


        End If

        sInfo = ""
        Ch0 = Dictionary.GetEnumerator

        If bExportToSign Then ' Новое требование
            For Each d_id As String In mSortedItemTags
                PD = CType(Me(d_id), clsPlatd)
                ' Only saved documents go to signing; the number is counted in ks2, and if none
                ' qualify the user is warned and nothing is written.
                If PD.Docstat = G_STATUS_DOC.GB_D_SAVE Then
                    ks2 += 1
                    sOutTextAll = sOutTextAll & PD.Export(opt.DocRazd, True)
                    sInfo = sInfo & InfoDocTXT(PD) & vbCrLf
                End If
            Next
            If ks2 = 0 Then
                sOutTextAll = ""
                MessageBox.Show("Ни одного документа не было передано." & vbCrLf & "На подпись можно передавать только документы в состоянии ""Сохранён"".", "Выгрузка", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                GoTo ende
            End If

        Else
            If opt.DocIMPEXPFormat = 1 Then
                For Each Ch0 In Dictionary
                    PD = CType(Ch0.Value, clsPlatd)
                    ks2 += 1
                    sOutTextAll = sOutTextAll & PD.Export(opt.DocRazd, False)
                    sInfo = sInfo & InfoDocTXT(PD) & vbCrLf
                Next
            Else
                Dim tmpStr As String = "", strOst As String = ""
                Dim clPD1C As New clsPlatd1C

                ' A single-day range (always the case in automatic mode) adds balance blocks per
                ' account.
                Dim forOutSchet As Boolean = (DateBegin = DateEnd)
                Dim cSch() As String = {}
                If cFILTER.fNSCH.Trim.Length > 0 Then
                    ' The all-accounts choices export every client account; a specific choice
                    ' resolves just the one account into cSch(0).
                    If cFILTER.fNSCH = L_ALL_SCHET Or cFILTER.fNSCH = L_ALL_RSCHET Then
                        ClientUS.GetRSCHList(cSch, False)
                    Else
                        ReDim cSch(1)
                        cSch(0) = ClientUS.GetNNSCH(cFILTER.fNSCH)
                    End If
                Else
                    ClientUS.GetRSCHList(cSch, False)
                End If

                Dim writtenDocs As New List(Of String)
                ' The header uses the first account and the period; the last argument is the
                ' opposite of forOutSchet.
                sOutTextAll = clPD1C.Set1CHeader(cSch(0), DateBegin, DateEnd, Not forOutSchet)
                For n_sch As Integer = 0 To cSch.Length - 1
                    Dim InOst, sumDebet, sumCredt, OutOst As Decimal
                    strOst = ""
                    ' A balance block is built only when getDetailParamRSchet confirms the
                    ' statement turnovers equal the documents' sums and the figures are not all
                    ' zero.
                    If forOutSchet AndAlso getDetailParamRSchet(DateBegin, cSch(n_sch), InOst, sumDebet, sumCredt, OutOst) Then
                        If InOst + sumDebet + sumCredt + OutOst <> 0 Then
                            strOst = clPD1C.SetSchetBlock(DateBegin, cSch(n_sch), InOst, sumDebet, sumCredt, OutOst) & vbCrLf
                        End If
                    End If
                    tmpStr = ""
                    If Not IsNothing(mSortedItemTags) Then
                        For Each itemTag As String In mSortedItemTags
                            PD = CType(Me(itemTag), clsPlatd)
                            If PD.a.RSCH = cSch(n_sch) Or PD.b.RSCH = cSch(n_sch) Then
                                ' The hash of number, date, amount and payer account lets a
                                ' document that touches two exported accounts, one on each side,
                                ' be written only once.
                                Dim hashCode As String = ((PD.NPLAT & PD.OperDate.ToShortDateString & PD.SPLAT.ToString & PD.a.RSCH).GetHashCode).ToString
                                If Not writtenDocs.Contains(hashCode) Then
                                    writtenDocs.Add(hashCode)
                                    ks2 += 1
                                    tmpStr = tmpStr & clPD1C.Doc2Str1C(PD)
                                    sInfo = sInfo & InfoDocTXT(PD) & vbCrLf
                                End If
                            End If
                        Next
                    Else
                        For Each Ch0 In Dictionary
                            PD = CType(Ch0.Value, clsPlatd)
                            If PD.a.RSCH = cSch(n_sch) Or PD.b.RSCH = cSch(n_sch) Then
                                Dim hashCode As String = ((PD.NPLAT & PD.OperDate.ToShortDateString & PD.SPLAT.ToString & PD.a.RSCH).GetHashCode).ToString
                                If Not writtenDocs.Contains(hashCode) Then
                                    writtenDocs.Add(hashCode)
                                    ks2 += 1
                                    tmpStr = tmpStr & clPD1C.Doc2Str1C(PD)
                                    sInfo = sInfo & InfoDocTXT(PD) & vbCrLf
                                End If
                            End If
                        Next
                    End If

                    ' The balance block is written only for an account that also has documents in
                    ' this export.
                    If forOutSchet And strOst.Length > 0 And tmpStr.Length > 0 Then sOutTextAll &= strOst
                    sOutTextAll &= tmpStr
                Next
                sOutTextAll &= clPD1C.Set1CFooter()
                If cFILTER.fNSCH.Trim.Length > 0 Then
                    sPeriod = "по " & L_RSH & "ному " & Uword(L_SH) & "у: " & cSch(0)
                Else
                    sPeriod = "по всем " & L_RSH & "ным " & Uword(L_SH) & "ам"
                End If
            End If

        End If

        If bExportToSign AndAlso ks2 > 0 Then

            Dim strToX As String = ""
            ' To-sign content is encrypted before output; if encryption fails, nothing is written.
            If clsDocsToSign.CrStr_EPClient(sOutTextAll, strToX) Then
                sOutTextAll = strToX
            Else
                sOutTextAll = ""
                GoTo ende
            End If
        End If
        If bExportToSign AndAlso opt.DocSendDocsToSignByEMail Then
            ' If sending the mail fails, the user may save the package to a file; declining or
            ' cancelling ends without the report.
            If Not clsMailer.Send(opt.DocSendDocsToSignEMail, "Документы Банк-Клиент на подпись " & Now.ToString("dd.MM.yyyy HH:mm"), sOutTextAll, sFile) Then
                If MessageBox.Show("Ошибки формирования письма." & vbCrLf & "Сохранить в виде файла?", "Сохранить", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes Then
                    Dim sd As New SaveFileDialog
                    sd.FileName = sFile
                    sd.Title = "Сохранить файл"
                    sd.Filter = "Файлы обмена документами на подпись(*.000)|*.000|Текстовые файлы с разделителем(*.txt)|*.txt"
                    If opt.DocSendDocsToSignPath <> "" Then
                        sd.InitialDirectory = opt.DocSendDocsToSignPath
                    End If
                    If sd.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        sFile = sd.FileName
                        opt.DocSendDocsToSignPath = System.IO.Path.GetDirectoryName(sFile)
                        opt.ForceSave()
                        SaveTextToFile(sOutTextAll, sFile)
                        MessageBox.Show("Файл сохранён", "Сохранение", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Else
                        Cursor.Current = Cursors.Default
                        GoTo ende
                    End If
                Else
                    Cursor.Current = Cursors.Default
                    GoTo ende
                End If
            End If
        Else
            ' Every path that does not send mail writes the text to sFile.
            SaveTextToFile(sOutTextAll, sFile)
        End If

        sb = New StringBuilder(String.Empty)
        Dim sLine As String = sb.Append("-"c, 82).ToString()
        ' The report lists the target file, the accounts covered (only for 1C), each exported
        ' document and the ks2 count.
        sInfo = "Экспорт " & L_DOC & "ов в файл: " & sFile & vbCrLf & vbCrLf & sPeriod & vbCrLf & vbCrLf & sLine & vbCrLf & InfoDocTXT(Nothing) & vbCrLf & sLine & vbCrLf & sInfo & vbCrLf & "Записано (+) " & L_DOC & "ов: " & ks2 & "."

        If Not flagModeIsAuto Then
            ShowText(sInfo, "Экспорт " & L_PLAT & "ных " & L_DOC & "ов", False, "", "OK")
        End If
        Cursor.Current = Cursors.Default
ende:
    End Function

    ''' <summary>
    ''' Builds the status-bar text: the total document count plus debit and credit totals of
    ''' documents whose status is beyond GB_D_SENT in enum order, with a filter or empty-period
    ''' notice.
    ''' </summary>
    Public Function StatusLine() As String
        Dim nd As Integer
        Dim nd_sp As Integer
        Dim PD As clsPlatd
        Dim outText As String = ""
        Dim ChO As Object
        Dim sumspisan As Decimal
        Dim sumvxod As Decimal
        sumspisan = 0
        sumvxod = 0
        nd_sp = 0
        nd = 0
        Try
            If Count > 0 Then
                ChO = Dictionary.GetEnumerator
                With Me
                    For Each ChO In Dictionary
                        PD = CType(ChO.Value, clsPlatd)
                        With PD
                            ' Documents at or below GB_D_SENT are left out of both sums but still
                            ' count in the total Count.
                            If .Docstat > G_STATUS_DOC.GB_D_SENT Then
                                If .IsDebet Then ' "спис":
                                    nd_sp += 1
                                    sumspisan = sumspisan + .SPLAT
                                Else '"пост":
                                    nd += 1
                                    sumvxod = sumvxod + .SPLAT
                                End If
                            End If
                        End With
                    Next
                    outText &= Uword(L_DOC) & "ов: " & CStr(Count)
                    If nd_sp > 0 Then
                        outText &= "   списано на сумму" & ShowCurrency(sumspisan, 0) & " (" & CStr(nd_sp) & ")"
                    End If
                    If nd > 0 Then
                        outText &= "   поступило на сумму" & "" & ShowCurrency(sumvxod, 0) & " (" & CStr(nd) & ")"
                    End If
                End With
            End If
            ' With no document past GB_D_SENT, the text is replaced by a no-documents notice even
            ' when unsent documents are loaded.
            If (nd_sp + nd) = 0 Then
                If cFILTER.isFilterSet Then
                    outText = " ФИЛЬТР! По заданным условиям фильтра " & L_DOC & "ов не найдено"
                Else
                    outText = "Нет " & L_DOC & "ов " & DatePeriod(DateBegin, DateEnd)
                End If
            ElseIf cFILTER.isFilterSet Then
                outText = " ФИЛЬТР! " & outText
            End If
            StatusLine = outText
        Catch ex As Exception
            ' Any failure while building the text gives an empty status line.
            StatusLine = ""
        End Try
    End Function

    ''' <summary>
    ''' Returns the documents in a new list sorted by DPlatNPlatComparer, leaving the dictionary
    ''' order untouched.
    ''' </summary>
    Public Function GetSortedByDPlatNPlatDocs() As System.Collections.ArrayList
        Dim al As New System.Collections.ArrayList
        For Each o As clsPlatd In Dictionary.Values
            al.Add(o)
        Next

        al.Sort(New DPlatNPlatComparer)
        GetSortedByDPlatNPlatDocs = al
    End Function
    ''' <summary>
    ''' Orders by payment date, then by number compared as text. Example: on the same date "10"
    ''' comes before "9", because '1' is lower than '9'.
    ''' </summary>
    Private Class DPlatNPlatComparer
        Implements System.Collections.IComparer

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
            Dim tempX As clsPlatd = CType(x, clsPlatd)
            Dim tempY As clsPlatd = CType(y, clsPlatd)

            Dim div As Integer = DateTime.Compare(tempX.DPLAT, tempY.DPLAT)
            If div <> 0 Then
                Return div
            Else
                Return String.Compare(tempX.NPLAT, tempY.NPLAT)
            End If

        End Function
    End Class

    ''' <summary>
    ''' Returns the highest numeric "П" document number issued from the client's accounts whose
    ''' numbers fall in the string range between the two literals below, or 0 when there are none or
    ''' the value is not numeric.
    ''' </summary>
    Public Shared Function GetMaxNPlat() As Integer
        Dim sMaxNPlat, sNSCHS As String, iSchet As DictionaryEntry, mySch As clsSchet
        Dim maxNpl As Integer
        sMaxNPlat = "" : sNSCHS = ""

        For Each iSchet In ClientUS.Schets
            mySch = CType(iSchet.Value, clsSchet)
            ' Both comparisons are on strings, character by character, not on numbers.
            If mySch.NNSCH >= "40502" And mySch.NNSCH <= "408" Then
                If sNSCHS = "" Then
                    sNSCHS = "'" & mySch.NNSCH & "'"
                Else
                    sNSCHS = sNSCHS & ", '" & mySch.NNSCH & "'"
                End If
            End If
        Next

        If sNSCHS = "" Then Return 0
        ' Numbers are left-padded to six characters so the string MAX matches numeric order.
        ' Example: "99" and "100" become "000099" and "000100", so 100 wins; unpadded, "99" would
        ' win. Longer numbers keep only their last six characters.
        Dim rs As System.Data.Common.DbDataReader = db.dbSelect("SELECT max(Right('000000' + nplat, 6)) as maxnplat FROM platd WHERE ltrim(rtrim(tdoc))= 'П' AND rscha IN (" & sNSCHS & ")", True)
        Using rs
            If rs.Read AndAlso Not rs.IsDBNull(0) Then
                sMaxNPlat = rs("maxnplat")
            End If
        End Using

        If Integer.TryParse(sMaxNPlat, maxNpl) Then
            Return maxNpl
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Загрузка платежных поручений в формате ТХТ
    ''' </summary>
    ''' <param name="sFName"></param>
    ''' <param name="sResult"></param>
    ''' <param name="iAll"></param>
    ''' <returns></returns>
    Private Function ImportFromTXT(ByVal sFName As String, ByRef sResult As String, ByRef iAll As Integer, ByRef myBank As clsBank, Optional bImportToSign As Boolean = False) As Integer
        ' Parses a delimited text file line by line into documents, checks each one under the
        ' client owning its payer account, and saves it. It returns the number added, or -1 on
        ' early failure, and fills sResult with the per-line report.
        Dim iAdd, iNotUpd, iUpd, nSign, nSave, nAdd As Integer
        Dim sSeparator As String
        Dim s As String, s2 As String, s3 As String, sNotClN As String = ""

        Dim flNotClient, flDocImp As Boolean
        Dim sResDoc As D_Err_level
        Dim oldClient As String = ""
        iAdd = 0
        iUpd = 0
        iNotUpd = 0
        sSeparator = opt.getRazd(-1)
        If bImportToSign Then
            ' To-sign files always use "|" as the separator, whatever the options say.
            sSeparator = "|"
        End If
        s3 = " "
        s = ""
        s2 = ""
        sNotClN = ""
        flNotClient = False
        flDocImp = False
        nSign = 0
        nSave = 0
        nAdd = -1
        sResult = ""
        ImportFromTXT = -1

        Dim ss As String = ReadStrFile(sFName, s)
        Dim x As Object
        If bImportToSign Then
            Dim sres As String = ""
            Dim barr() As Byte = {}
            barr = New Byte(0) {}
            Dim es1 As String = ""
            ' A to-sign file is read as bytes and decrypted. The text read by ReadStrFile is
            ' replaced by the decrypted text, and a decryption failure returns -1.
            If Not LoadBinFile(sFName, barr, es1) Then
                MessageBox.Show("Ошибка загрузки!", "Ошибка!")
            End If

            If clsDocsToSign.DecrData_EPClient(barr, sres) Then
                ss = sres
            Else
                MessageBox.Show("Ошибка расшифровки файла с документами на подпись!" & vbCrLf & sFName, "Ошибка расшифровки", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                ss = ""
                GoTo finb
            End If
        End If

        If ss.Trim.Length = 0 Then GoTo finb


        Dim aLines() As String = {}
        ' Fewer than one line leaves the result -1.
        If ParseNext(aLines, ss, vbCrLf) < 1 Then GoTo finb

        x = New clsPlatd1C
        ' A file whose first line starts with the 1C header is rejected, because the options name
        ' the wrong format.
        If aLines(1).ToUpper.StartsWith(CType(x, clsPlatd1C).getFormatHead()) Then
            MessageBox.Show("Данные записаны в формате 1С" & vbCrLf & "в параметрах задайте правильный формат..", "Предупреждение", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            GoTo finb
        End If

        ' Lines are taken from index 1, the same index as the first-line format check above; blank
        ' lines are skipped without a report entry.
        For idx As Integer = 1 To aLines.Length - 1
            s2 = aLines(idx)
            Dim PD As New clsPlatd
            If s2.Trim.Length = 0 Then
                Continue For
            End If
            ' A line that fails parsing is reported with its index and the error text placed in s;
            ' it is not counted in iAll.
            If PD.FromStrok(s2, sSeparator, s, bImportToSign) Then 'Документ - Плат/поручение
                iAll = iAll + 1
                With PD
                    ' The owner is looked up by payer account and BIC; a result of 0 or less marks
                    ' the payer account as not the client's.
                    nAdd = ClientUS.GetClientID4RSCH(.a.RSCH, .a.Bank.BIC)
                    If nAdd > 0 Then
                        flNotClient = False
                        sNotClN = ""
                        flDocImp = False
                        oldClient = IIf(nAdd <> ClientUS.idClient, GetClientName(nAdd), ClientUS.ClientName)
                        ' Auto-signing is blocked when the document belongs to another client or
                        ' the client uses signatures (MAX_SIGN_DOC > 0).
                        If nAdd <> ClientUS.idClient Then flDocImp = True
                        If ClientUS.MAX_SIGN_DOC > 0 Then
                            flDocImp = True
                        End If
                        Dim cl As Integer = ClientUS.idClient
                        ' ClientUS.idClient is switched to the owner for the check and save and
                        ' restored afterwards, so it must be put back before the next line.
                        ClientUS.idClient = nAdd

                        ' StrComp returns non-zero when the names differ, which VB treats as True.
                        If StrComp(oldClient, PD.a.Name) Then
                            If Not opt.DocEnableEditRekv Then
                                PD.a.Name = oldClient
                            End If
                        End If

                        sResDoc = .CheckImport(sNotClN, myBank)
                        ' A clean document with auto-sign enabled is stored directly with status
                        ' GB_D_SIGN.
                        If sResDoc = D_Err_level.D_Err_none And opt.DocIMPSignDoc And Not flDocImp Then .Docstat = G_STATUS_DOC.GB_D_SIGN
                        If sResDoc <> D_Err_level.D_Err_critical Then
                            ' ToDB puts its outcome marker in s3: "+" added, "=" replaced, "~" not
                            ' replaced. A critical error sets it to empty, so the document counts
                            ' as rejected.
                            .ToDB(True, s3, True)
                        Else
                            s3 = ""
                        End If
                        ClientUS.idClient = cl
                        sResult = sResult & s3
                        If s3 = "+" Then
                            iAdd = iAdd + 1
                            If sResDoc = D_Err_level.D_Err_none And opt.DocIMPSignDoc And Not flDocImp Then
                                nSign += 1
                            Else
                                nSave += 1
                            End If
                        ElseIf s3 = "=" Then
                            iUpd = iUpd + 1
                        ElseIf s3 = "~" Then
                            iNotUpd = iNotUpd + 1
                        End If
                    Else
                        flNotClient = True
                        sResult = sResult & "  "
                    End If
                    sResult = sResult & InfoDocTXT(PD, "b", True) & IIf(flNotClient, "  -  " & UCase("неверный " & L_RSH & "ный " & L_SH & " плательщика"), "")
                    If Len(sNotClN) <> 0 Then sResult = sResult & "   ! - " & sNotClN
                    sResult = sResult & vbCrLf
                End With
            Else
                sResult = sResult & L_ERR & " в строке " & idx.ToString & "- " & s & vbCrLf
            End If
        Next

        ' The summary is wrapped around the line list; the return value counts only added
        ' documents.
        sResult = InfoImport("Банка " & L_BNAME, sResult, sFName, s, iAll, iAdd, iUpd, iNotUpd, nSign, nSave)
        ImportFromTXT = iAdd
finb:
    End Function

    ''' <summary>
    ''' Imports a 1C exchange file through clsPlatd1C. It keeps the same owner lookup, client
    ''' switch, check, save and counting as ImportFromTXT, but signs through SignEPClient before
    ''' setting GB_D_SIGN.
    ''' </summary>
    Private Function ImportFrom1C(ByVal sFName As String, ByRef sResult As String, ByRef iAll As Integer, ByRef myBank As clsBank) As Integer
        Dim sErr As String = ""
        Dim iAdd, iNotUpd, iUpd, nSign, nSave, nAdd As Integer
        Dim x2 As clsPlatd1C
        Dim s2 As String, sNotClN As String = ""
        Dim clPlats As New colPlatd

        Dim flNotClient, flDocImp As Boolean
        Dim sResDoc As D_Err_level
        iAdd = 0
        iUpd = 0
        iNotUpd = 0
        s2 = " "
        sNotClN = ""
        flNotClient = False
        flDocImp = False
        nSign = 0
        nSave = 0
        nAdd = -1
        sResult = ""

        Dim oldClient As String = ""
        x2 = New clsPlatd1C
        ' iAll is the total reported by the 1C parser, and parse errors come from GetError for the
        ' report.
        iAll = x2.ImportDocs(clPlats, sFName)
        sErr = x2.GetError

        If clPlats.Count > 0 Then
            ' The array has Count+1 slots because VB takes the upper bound; the extra slot stays
            ' Nothing after CopyTo and is skipped in the loop.
            Dim keys(clPlats.Count) As String
            clPlats.Dictionary.Keys.CopyTo(keys, 0)
            ' Sorting the keys processes the documents in key order rather than in dictionary
            ' order.
            Array.Sort(keys)

            For idx As Integer = 0 To keys.Length - 1
                If keys(idx) Is Nothing Then Continue For

                Dim myDoc As clsPlatd = CType(clPlats.Item(keys(idx)), clsPlatd)
                With myDoc
                    nAdd = ClientUS.GetClientID4RSCH(.a.RSCH, .a.Bank.BIC)
                    If nAdd > 0 Then
                        flNotClient = False
                        sNotClN = ""
                        flDocImp = False
                        oldClient = IIf(nAdd <> ClientUS.idClient, GetClientName(nAdd), ClientUS.ClientName)
                        If nAdd <> ClientUS.idClient Then flDocImp = True
                        If ClientUS.MAX_SIGN_DOC > 0 Then
                            flDocImp = True
                        End If
                        Dim cl As Integer = ClientUS.idClient
                        ClientUS.idClient = nAdd

                        If StrComp(oldClient, myDoc.a.Name) Then
                            If Not opt.DocEnableEditRekv Then
                                myDoc.a.Name = oldClient
                            End If
                        End If

                        sResDoc = .CheckImport(sNotClN, myBank)
                        If sResDoc = D_Err_level.D_Err_none And opt.DocIMPSignDoc And Not flDocImp Then
                            ' The status becomes GB_D_SIGN only if SignEPClient succeeds;
                            ' otherwise the document is saved unsigned.
                            If clsPlatd.SignEPClient(myDoc) Then
                                .Docstat = G_STATUS_DOC.GB_D_SIGN
                            End If
                        End If
                        If sResDoc <> D_Err_level.D_Err_critical Then
                            .ToDB(True, s2, True)
                        Else
                            s2 = ""
                        End If
                        ClientUS.idClient = cl
                        sResult = sResult & s2
                        If s2 = "+" Then
                            iAdd = iAdd + 1
                            If Not flDocImp And sResDoc = D_Err_level.D_Err_none And opt.DocIMPSignDoc Then
                                nSign += 1
                            Else
                                nSave += 1
                            End If
                        ElseIf s2 = "=" Then
                            iUpd = iUpd + 1
                        ElseIf s2 = "~" Then
                            iNotUpd = iNotUpd + 1
                        End If
                    Else
                        flNotClient = True
                        sResult = sResult & "  "
                    End If
                    sResult = sResult & InfoDocTXT(myDoc, "b", False) & IIf(flNotClient, "  -  " & UCase("неверные реквизиты плательщика"), "")
                    If Len(sNotClN) <> 0 Then sResult = sResult & "   ! - " & sNotClN
                    sResult = sResult & vbCrLf
                End With
            Next
        End If

        sResult = InfoImport("1С", sResult, sFName, sErr, iAll, iAdd, iUpd, iNotUpd, nSign, nSave)
        ImportFrom1C = iAdd
        x2 = Nothing
    End Function


    ''' <summary>
    ''' Returns a fixed-width report line for a document, or the matching column header when PD is
    ''' Nothing. "A" shows the payer side; any other value shows the payee side with the date.
    ''' </summary>
    Private Function InfoDocTXT(Optional ByVal PD As Object = Nothing, Optional ByVal AB As String = "A", Optional ByVal flImport As Boolean = False) As String
        Dim nPD As clsPlatd
        If Not PD Is Nothing Then
            nPD = CType(PD, clsPlatd)
            If AB.ToUpper = "A" Then
                InfoDocTXT = nPD.a.RSCH & vbTab & "№ " & nPD.NPLAT & vbTab & ShowCurrency(nPD.SPLAT, 15) & vbTab & nPD.a.Name
                ' The widths 25, 9 and 22 match the "A" header below, so columns line up in the
                ' monospace report.
                InfoDocTXT = getFixStr(nPD.a.RSCH, 25, True) & "№" & getFixStr(nPD.NPLAT, 9, True) & getFixStr(ShowCurrency(nPD.SPLAT, 15), 22, True) & nPD.a.Name
            Else
                InfoDocTXT = nPD.b.RSCH & "  " & "№ " & nPD.NPLAT & vbTab & nPD.DPLAT & vbTab & ShowCurrency(nPD.SPLAT, 15) & vbTab & nPD.b.Name
                ' The widths 25, 15, 11 and 22 match the payee header built when PD is Nothing.
                InfoDocTXT = getFixStr(nPD.b.RSCH, 25, True) & getFixStr("№" & nPD.NPLAT, 15, True) & getFixStr("" & nPD.DPLAT, 11, True) & getFixStr(ShowCurrency(nPD.SPLAT, 15), 22, True) & nPD.b.Name
            End If
            nPD = Nothing
        ElseIf AB.ToUpper = "A" Then
            InfoDocTXT = "   Р/С плательщика" & vbTab & "Номер" & vbTab & "     Сумма" & vbTab & vbTab & "Наименование плательщика"
            InfoDocTXT = getFixStr("   Р/С плательщика", 25, True) & getFixStr("Номер", 9, True) & getFixStr("        Сумма", 22, True) & "Наименование получателя"
        Else
            InfoDocTXT = "   Р/С получателя" & vbTab & vbTab & "Номер" & vbTab & "Дата" & vbTab & vbTab & "     Сумма" & vbTab & vbTab & "Наименование получателя:"
            InfoDocTXT = getFixStr("    Р/С получателя", 25, True) & getFixStr(" Номер", 15, True) & getFixStr("   Дата", 11, True) & getFixStr("       Сумма", 22, True) & " Наименование получателя"
        End If
    End Function
    ''' <summary>
    ''' Builds the import report: source and format, the document list between separator lines, then
    ''' the counts of total, added, replaced, not replaced and rejected documents, plus parse
    ''' errors.
    ''' </summary>
    Private Function InfoImport(ByVal sFormat As String, ByVal sListDocs As String, ByVal sName As String, ByVal sErr As String, ByVal iAll As Integer, ByVal iAdd As Integer, ByVal iUpd As Integer, ByVal iNotUpd As Integer, ByVal nSign As Integer, ByVal nSave As Integer) As String
        Dim sb As New StringBuilder(String.Empty)
        Dim sLine As String = sb.Append("-"c, 105).ToString()
        Dim sAll, sRes As String
        sRes = ""
        If iAdd > 0 Then
            ' Adds the signed and saved split of the added documents in parentheses, signed first,
            ' a comma only when both are present.
            If nSign > 0 Then sRes = nSign & "-" & L_PODP & "ано"
            If nSave > 0 Then
                sRes = sRes & IIf(nSign > 0, ",  ", "") & nSave & "-сохранено"
            End If
            sRes = vbTab & "( " & sRes & " )"
        End If
        ' Rejected documents are what remains. Example: 10 total, 6 added, 2 replaced and 1 not
        ' replaced leaves 1 rejected, and the line appears only when above 0.
        sAll = "Импорт " & L_DOC & "ов из файла формата  " & Chr(34) & sFormat & Chr(34) & ": <<" & sName & ">>" & vbCrLf & sLine & vbCrLf & InfoDocTXT(, "b", True) & vbCrLf & sLine & vbCrLf & sListDocs & vbCrLf & sLine & vbCrLf & _
        getFixStr("Всего " & L_DOC & "ов: ", 25, True) & iAll & vbCrLf & _
        getFixStr("из них добавлено (+): ", 25, True) & iAdd & sRes & IIf(iUpd > 0, vbCrLf & getFixStr("заменено (=): ", 25, True) & iUpd, "") & IIf(iNotUpd > 0, vbCrLf & getFixStr("не заменено (~): ", 25, True) & iNotUpd, "") & IIf(iAll - iAdd - iUpd - iNotUpd > 0, vbCrLf & getFixStr("отвергнуто ( ): ", 25, True) & iAll - iAdd - iUpd - iNotUpd, "")

        If Len(sErr) > 0 Then sAll = sAll & vbCrLf & vbCrLf & sErr
        If opt.DocIMPDeleteFile Then
            ' The source file is deleted after import when the option is set; the report says so.
            Kill(sName)
            sAll = sAll & vbCrLf & "Файл удален."
        End If
        InfoImport = sAll
    End Function

    ''' <summary>
    ''' Fills the opening balance, closing balance and turnovers of one account for a single day. It
    ''' returns True only when the documents in this collection add up exactly to the statement's
    ''' debit and credit.
    ''' </summary>
    Private Function getDetailParamRSchet(ByVal dt As Date, ByRef RSCH As String, ByRef InOst As Decimal, ByRef sumDebet As Decimal, ByRef sumCredt As Decimal, ByRef OutOst As Decimal) As Boolean
        Dim sch As New colSchet
        Dim PD As clsPlatd

        getDetailParamRSchet = False

        sch.sNSCH = ClientUS.GetNSCH(RSCH)
        sch.DateBegin = dt
        sch.DateEnd = dt
        sch.GetFromDB()
        ' Without a statement record for that day, the function returns False and the outputs are
        ' left unchanged.
        If sch.Count < 1 Then
            Exit Function
        End If

        Dim mySchet As clsSchet = sch.getSCHET(sch.sNSCH)
        If mySchet Is Nothing Then
            Exit Function
        ElseIf mySchet.isClosed Then
            ' Closed accounts, and statements whose update date is earlier than year 1992, give no
            ' balance block.
            Exit Function
        ElseIf mySchet.DateUpdate.Year < 1992 Then
            Exit Function
        Else
            With (mySchet)
                ' The opening balance is worked back from the closing one. Example: closing 1000,
                ' debit 300, credit 500 gives an opening balance of 800.
                InOst = .OutOst + .Debet - .Credt
                OutOst = .OutOst
            End With
        End If
        sumDebet = 0
        sumCredt = 0
        Dim cDebet As Integer = 0, kCredt As Integer = 0
        Dim x As Object
        x = Dictionary.GetEnumerator
        For Each x In Dictionary
            PD = CType(x.Value, clsPlatd)
            With PD
                If .a.RSCH = RSCH Or .b.RSCH = RSCH Then
                    ' A document counts as debit when the account is the payer at the BIC literal;
                    ' any other document touching the account counts as credit.
                    If .a.RSCH = RSCH And .a.Bank.BIC = "045773756" Then
                        sumDebet = sumDebet + .SPLAT
                        cDebet += 1
                    Else
                        sumCredt = sumCredt + .SPLAT
                        kCredt += 1
                    End If
                End If
            End With
        Next
        ' Decimal equality is exact, so any missing or extra document makes the check fail.
        If mySchet.Debet = sumDebet And mySchet.Credt = sumCredt Then
            getDetailParamRSchet = True
        End If
    End Function

    ''' <summary>
    ''' Decides whether a loaded row is shown. It returns True if the option to view non-received
    ''' documents is on, or if the payer account is one of the client's accounts. Otherwise it
    ''' returns True only when the status is at least GB_D_RECEIVED.
    ''' </summary>
    Private Function checkInternalClients(ByRef pdoc As clsPlatd) As Boolean
        Dim strnsch As String
        checkInternalClients = True
        If opt.IsViewNoRecievedDocs Then Exit Function
        Dim ix As Object
        ix = ClientUS.Schets.GetEnumerator
        For Each ix In ClientUS.Schets
            Dim sc As clsSchet = CType(ix.Value, clsSchet)
            If sc IsNot Nothing Then
                strnsch = sc.NNSCH
                ' StrComp with the default binary comparison needs an exact match of the payer
                ' account.
                If StrComp(strnsch, pdoc.a.RSCH) = 0 Then
                    Exit Function
                End If
            End If
        Next
        ' Incoming documents from other payers are hidden until they reach the received status in
        ' enum order.
        If pdoc.Docstat < G_STATUS_DOC.GB_D_RECEIVED Then
            checkInternalClients = False
        End If
    End Function

    ''' <summary>
    ''' Makes a key from "k", the time, the milliseconds, a random number and the count plus one. It
    ''' tries up to 1001 times to find one not yet in the dictionary, and returns the last candidate
    ''' even if every attempt was taken.
    ''' </summary>
    Private Function getRndKey() As String
        Dim s As String = "0"
        Dim i As Short = 0
        Do
            Dim rnd As New Random
            s = "k" & System.DateTime.Now.ToLongTimeString & System.DateTime.Now.Millisecond.ToString & rnd.Next.ToString & (Dictionary.Count + 1).ToString
            If Not Dictionary.Contains(s) Then
                Exit Do
            End If
            i += 1
        Loop While i <= 1000
        getRndKey = s
    End Function

End Class
