' Keeps one clsFunction entry per client list (accounts, payment documents, messages, events),
' stored under keys of the form "k" plus the enum's number, and tracks which list is selected now
' and which was selected before. FunctionSelect switches the shared ListView to a list: it copies
' the global filter into that list's object, rebuilds headers, toolbars and popup captions only
' when the list changes, then reloads the rows. ExecuteCommand runs a menu command against the
' selected entry's FuncObject; the statement-request commands build request objects and send one
' message per date chunk through CreateRequest. SetArrayPopupMenus must run before
' ChangePopupMenu, because SetMenuItemText finds menu items by Tag in the menus it builds, and any
' error there, such as a missing menu, is swallowed.
Option Strict Off
Option Explicit On
''' <summary>
''' DictionaryBase-backed collection; every lookup rebuilds the "k" &amp; key string that Add
''' stored, so Selected, PrevSelected and key parameters all share the ClientCommonFunctions
''' numbering.
''' </summary>
Public Class colFunction
    Inherits DictionaryBase

    ''' <summary>
    ''' Caption fragments that ChangePopupMenu and SetArrayPopupMenus join into menu text; LOC_VP is
    ''' sometimes cut by one character with Substring before a case ending is appended.
    ''' </summary>
    Private LOC_COLUMNS As String = "Колонки"
    Private LOC_PRINT As String = "Печать"
    Private LOC_DELETE As String = "Удалить"
    Private LOC_EXCEL As String = "Сохранить список как.."

    Private LOC_CREATE As String = "Создать"
    Private LOC_DOC As String = "документ"
    Private LOC_VP As String = "выписка"
    Private LOC_MSG As String = "сообщени"
    Private LOC_COPY As String = " копию "
    Private LOC_RQ As String = "Запрос "
    Private LOC_OBR As String = "Обороты "
    Private LOC_TAB As String = "Табличная "

    ''' <summary>
    ''' Builds a clsFunction from the arguments, with CommandIndex filling both CmdIndex and No, and
    ''' registers it under "k" &amp; key. Adding the same key twice throws from the underlying
    ''' dictionary, so each ClientCommonFunctions value can be registered only once.
    ''' </summary>
    Public Function Add(ByVal Caption As String, ByVal ToolTipText As String, _
                            ByVal key As ClientCommonFunctions, ByVal CommandIndex As Short, ByVal whelpid As Short) As clsFunction


        Dim objNewMember As New clsFunction
        With objNewMember
            .whelpid = whelpid
            .Caption = Caption
            .CmdIndex = CommandIndex
            .No = CommandIndex
            .ToolTipText = ToolTipText
            .key = key
        End With
        Call Dictionary.Add("k" & key, objNewMember)
        Add = objNewMember
        objNewMember = Nothing
    End Function
    Public Property SelectedItem() As clsFunction
        Get
            ' Selected starts at -1, so Nothing is returned until FunctionSelect has chosen a
            ' list; funCount is the exclusive upper bound.
            If Selected > -1 And Selected < ClientCommonFunctions.funCount Then
                Return Dictionary("k" & Selected)
            Else
                Return Nothing
            End If

        End Get
        Set(ByVal Value As clsFunction)

        End Set
    End Property

    Public Property PrevSelectedItem() As clsFunction
        Get
            ' Same range test as SelectedItem, applied to the list that was active before the last
            ' switch in FunctionSelect.
            If PrevSelected > -1 And PrevSelected < ClientCommonFunctions.funCount Then
                Return Dictionary("k" & PrevSelected)
            Else
                Return Nothing
            End If

        End Get
        Set(ByVal Value As clsFunction)

        End Set
    End Property
    ''' <summary>
    ''' Returns -1 until the first FunctionSelect call.
    ''' </summary>
    Public ReadOnly Property SelectedNo() As ClientCommonFunctions
        Get
            Return Selected
        End Get
    End Property
    ''' <summary>
    ''' The underlying dictionary is a Hashtable, so an unknown key returns Nothing rather than
    ''' throwing; callers then fail on the first member access.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal IndexKey As ClientCommonFunctions) As clsFunction

        Get
            Item = Dictionary("k" & IndexKey)
        End Get
    End Property
    ''' <summary>
    ''' The key goes to the dictionary exactly as given, with no "k" prefix added; any exception is
    ''' shown in an error box and not rethrown.
    ''' </summary>
    Public Sub Remove(ByVal vntIndexKey As Object)
        Try
            Call Dictionary.Remove(vntIndexKey)
        Catch ex As Exception
            MessageBox.Show("[colFunction.Remove] Неверный ключ - " & vntIndexKey.ToString, L_ERR, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Index of the active list, -1 meaning none; only FunctionSelect changes it, and
    ''' ExecuteCommand and ChangePopupMenu read it.
    ''' </summary>
    Private Selected As ClientCommonFunctions = -1
    ''' <summary>
    ''' The list that was active before the last switch; FunctionSelect uses it to restore that
    ''' list's toolbar.
    ''' </summary>
    Private PrevSelected As ClientCommonFunctions = -1
    ''' <summary>
    ''' Returns the status-bar text produced by the list's SetStatusBar, or "" on error. bNewClient
    ''' forces the header, toolbar and menu rebuild even when key is already selected.
    ''' </summary>
    Public Function FunctionSelect(ByVal key As ClientCommonFunctions, ByRef ListView As ListView, Optional ByVal bNewClient As Boolean = False) As String
        Dim fun As clsFunction
        Try

            ' If key is not registered, fun is Nothing and the first .FuncObject access throws,
            ' which the Catch reports.
            fun = Item(key)
            'время простоя после нажатии на кнопку
            ListView.BeginUpdate()
            ' Pending window messages are pumped while drawing is suspended, before the old rows
            ' are cleared.
            Call Application.DoEvents()
            ListView.Items.Clear()

            With fun
                ' The filter dates are pushed on every call, so reselecting the same list still
                ' reloads with the current filter.
                .FuncObject.DateBegin = cFILTER.fDateBegin
                .FuncObject.DateEnd = cFILTER.fDateEnd

                ' Only lists whose enum value is at or below funSchet receive the filter's account
                ' number.
                If .key <= ClientCommonFunctions.funSchet Then .FuncObject.sNSCH = cFILTER.fNSCH
                'проверяем что отработали в конкретном месте и в конкретном состоянии/режиме
                If Selected <> .key Or bNewClient Then

                    'выделяем ToolBar каждого объекта при переходе на него
                    PrevSelected = Selected

                    ' The previous list's toolbar is called with True and the new one with False;
                    ' on the first call PrevSelected is -1.
                    Call SetToolBar(PrevSelected, True)
                    Selected = .key
                    ' Headers are rebuilt only on a real switch, so reloading the same list keeps
                    ' the user's column layout.
                    Call fun.SetHeaders(ListView.Columns)
                    Call SetToolBar(Selected, False)
                    ' The rows were cleared above, so the selection is empty here and True is
                    ' passed; menus are refreshed again only by other callers of ChangePopupMenu.
                    Call ChangePopupMenu(cFILTER, (ListView.SelectedItems.Count < 2))
                End If
                ' The list object fills the ListView itself from the database, using the entry's
                ' field list for the columns.
                Call .FuncObject.GetFromDB(ListView, fun.ListFields)

                If ListView.Items.Count > 0 Then
                    ' The first row is highlighted and SelectedIndex becomes 1; ExecuteCommand
                    ' later reads this value as indexCURRENT when printing with no selected
                    ' object.
                    ListView.Items.Item(0).Selected = True

                    .SelectedIndex = 1
                Else
                    ' -1 marks an empty list; CMD_PRINT exits early on a negative index.
                    .SelectedIndex = -1
                End If
                FunctionSelect = .SetStatusBar


            End With
            ' Focus is only requested while the control is shown.
            If ListView.Visible Then ListView.Focus()



            ' Exit Function skips the Catch, but Finally still runs, so EndUpdate balances
            ' BeginUpdate on the success path and on the error path.
            Exit Function
        Catch ex As Exception
            ' Any failure yields an empty status text and is reported through MSGError.
            FunctionSelect = ""
            Call MSGError("[FunctionSelect]: " + ex.ToString, "", True)
        Finally
            Call ListView.EndUpdate()
        End Try

    End Function

    ''' <summary>
    ''' Returns the edit status, which stays GB_SE_CANCEL unless a branch sets it; the value is
    ''' assigned in Finally, so early exits and exceptions also return it.
    ''' </summary>
    Public Function ExecuteCommand(ByVal CommandNo As Long, ByRef ListView As ListView) As G_STATUS_EDIT
        Dim fun As clsFunction
        Dim FuncObject As Object
        Dim isMultiDoc As Boolean
        Dim isExecuteAnyCommand As Boolean = False
        Dim indexCURRENT As Integer
        Dim Status As G_STATUS_EDIT = G_STATUS_EDIT.GB_SE_CANCEL
        ' The wait cursor is restored to the default in Finally on every path.
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Try
            With Me
                isMultiDoc = False
                If ListView.SelectedItems.Count > 1 Then
                    isMultiDoc = True
                    ' With several rows selected, only delete, print, import, export, prepare and
                    ' sign continue; any other command returns GB_SE_CANCEL.
                    If CommandNo <> CMD_DELETE And CommandNo <> CMD_PRINT And CommandNo <> CMD_IMPORT And CommandNo <> CMD_EXPORT And CommandNo <> CMD_IMPORT_TO_SIGN And CommandNo <> CMD_EXPORT_TO_SIGN And CommandNo <> CMD_PREPARE And CommandNo <> CMD_SIGN Then Exit Function
                End If
                ' The entry is read through the global CFunctions, not Me; with no list selected
                ' fun is Nothing and the next line throws into the Catch.
                fun = CFunctions.SelectedItem
                FuncObject = fun.FuncObject
                'индекс выделенного объекта
                indexCURRENT = fun.SelectedIndex

                Select Case CommandNo
                    Case CMD_CREATE '"Create"
                        ' Create receives no source object, unlike CMD_CLONE, which passes the
                        ' selected one as a template.
                        Status = FuncObject.Create(fun.FuncForm, Nothing, ListView)
                    ' Date choice matches the captions set in ChangePopupMenu: the interval uses
                    ' the whole filter range, DATE_START only the filter's end day, DATE_STOP only
                    ' its begin day. Example: filter 01.03–05.03 and DATE_START gives 05.03 to
                    ' 05.03.
                    Case CMD_RQ_DOCS_INTERVAL, CMD_RQ_DOCS_DATE_START, CMD_RQ_DOCS_DATE_STOP 'если новый сформированный документ

                        Dim dateFrom As DateTime
                        Dim dateTo As DateTime


                        If CommandNo = CMD_RQ_DOCS_INTERVAL Then
                            'за все даты
                            dateFrom = cFILTER.fDateBegin
                            dateTo = cFILTER.fDateEnd
                        Else
                            dateFrom = IIf(CommandNo = CMD_RQ_DOCS_DATE_START, cFILTER.fDateEnd, cFILTER.fDateBegin)
                            dateTo = dateFrom
                        End If


                        ' A fresh request object replaces the list's own object, so the document
                        ' list itself is not changed by these commands.
                        FuncObject = New clsRequestPlatd

                        Dim schetListResult As String = ""
                        ' An empty filter account leaves SchetList unset and schetListResult "",
                        ' which is then also used for the turnover request.
                        If Len(cFILTER.fNSCH) > 0 Then

                            If cFILTER.fNSCH = L_ALL_RSCHET Then
                                FuncObject.SchetList = ClientUS.GetRSCH_CSV_ALL(False)
                                schetListResult = FuncObject.SchetList

                            Else
                                FuncObject.SchetList = ClientUS.GetNNSCH(cFILTER.fNSCH)
                                schetListResult = FuncObject.SchetList


                            End If



                        End If

                        ' One request is sent per clsO chunk returned by getListDates, each with
                        ' its own DateBegin and DateEnd.
                        Dim lDates As List(Of clsO) = getListDates(dateFrom, dateTo)


                        'запрашиваем выписки
                        Dim ID As Integer
                        ' Sending stops at the first chunk that does not save, and Status keeps
                        ' that chunk's result.
                        For ID = 0 To lDates.Count - 1
                            Dim curDate As clsO = lDates.Item(ID)
                            Status = CreateRequest(FuncObject, curDate.DateBegin, curDate.DateEnd)
                            If Status <> G_STATUS_EDIT.GB_SE_SAVE Then
                                Exit For
                            End If
                        Next

                        ' The turnover pass runs even if the statement pass stopped early, and it
                        ' overwrites Status, so the returned value reflects only this second pass.
                        If opt.ComDocAndSchet Then
                            'запрашиваем обороты только если надо
                            FuncObject = Nothing
                            FuncObject = New clsRequestOborot
                            FuncObject.SchetList = schetListResult
                            For ID = 0 To lDates.Count - 1
                                Dim curDate As clsO = lDates.Item(ID)
                                Status = CreateRequest(FuncObject, curDate.DateBegin, curDate.DateEnd)
                                If Status <> G_STATUS_EDIT.GB_SE_SAVE Then
                                    Exit For
                                End If
                            Next

                        End If
                        ' Set regardless of Status; the final block still requires Status to
                        ' differ from GB_SE_CANCEL before doing anything.
                        isExecuteAnyCommand = True

                    Case CMD_CLONE
                        Status = FuncObject.Create(fun.FuncForm, fun.SelectedObject, ListView)

                    ' CMD_RQ_DOCS requests documents with clsRequestPlatd; the other three request
                    ' turnovers with clsRequestOborot.
                    Case CMD_RQ_SHET_INTERVAL, CMD_RQ_SHET_DATE_STOP, CMD_RQ_SHET_DATE_START, CMD_RQ_DOCS 'если выделен запрос на выписку
                        'если тип документа - запрос выписки

                        '*****************************************
                        If CommandNo = CMD_RQ_DOCS Then
                            FuncObject = New clsRequestPlatd
                        Else
                            FuncObject = New clsRequestOborot
                        End If

                        ' A selected object gives its own account only when it is a clsSchet, and
                        ' any other selected type leaves SchetList unset; with no selection the
                        ' filter account is used when present.
                        If Not (fun.SelectedObject Is Nothing) Then
                            If TypeOf fun.SelectedObject Is clsSchet Then
                                FuncObject.SchetList = fun.SelectedObject.NNSCH
                            End If

                        ElseIf Len(cFILTER.fNSCH) > 0 Then
                            FuncObject.SchetList = ClientUS.GetNNSCH(cFILTER.fNSCH)
                        End If


                        Dim dateFrom As DateTime
                        Dim dateTo As DateTime

                        ' DATE_START and RQ_DOCS read OperDate from the selected object, so they
                        ' throw into the Catch when nothing is selected; ChangePopupMenu disables
                        ' both in that case.
                        Select Case CommandNo
                            Case CMD_RQ_SHET_INTERVAL
                                dateFrom = cFILTER.fDateBegin
                                dateTo = cFILTER.fDateEnd
                            Case CMD_RQ_SHET_DATE_STOP
                                dateFrom = cFILTER.fDateEnd
                                dateTo = dateFrom
                            Case CMD_RQ_SHET_DATE_START, CMD_RQ_DOCS
                                dateFrom = fun.SelectedObject.OperDate
                                ' An OperDate of exactly 1/1/1000 is replaced by the filter's end
                                ' date.
                                If dateFrom = #1/1/1000# Then
                                    dateFrom = cFILTER.fDateEnd
                                End If
                                dateTo = dateFrom
                        End Select
                        Dim lDates As List(Of clsO) = modMain.getListDates(dateFrom, dateTo)
                        Dim ID As Integer

                        'запрашиваем выписки

                        For ID = 0 To lDates.Count - 1
                            Dim curDate As clsO = lDates.Item(ID)
                            Status = CreateRequest(FuncObject, curDate.DateBegin, curDate.DateEnd)
                            If Status <> G_STATUS_EDIT.GB_SE_SAVE Then
                                Exit For
                            End If
                        Next


                        ' The turnover follow-up applies only to CMD_RQ_DOCS and takes the account
                        ' straight from the selected object, without the clsSchet check used
                        ' above.
                        If CommandNo = CMD_RQ_DOCS And opt.ComDocAndSchet Then
                            'запрашиваем обороты только если надо
                            FuncObject = Nothing
                            FuncObject = New clsRequestOborot
                            FuncObject.SchetList = fun.SelectedObject.NNSCH
                            For ID = 0 To lDates.Count - 1
                                Dim curDate As clsO = lDates.Item(ID)
                                Status = CreateRequest(FuncObject, curDate.DateBegin, curDate.DateEnd)
                                If Status <> G_STATUS_EDIT.GB_SE_SAVE Then
                                    Exit For
                                End If
                            Next

                        End If
                        isExecuteAnyCommand = True
                        '*****************************************

                    Case CMD_EDIT 'если просмотр/изменение
                        ' The edit form is opened on the selected object through the list object.
                        Status = FuncObject.Edit(fun.FuncForm, fun.SelectedObject, ListView)
                        ' Only a saved edit in the account list triggers the post-command block at
                        ' the end.
                        isExecuteAnyCommand = (Selected = ClientCommonFunctions.funSchet) And Status = G_STATUS_EDIT.GB_SE_SAVE

                    Case CMD_DELETE  'удаление
                        ' Delete and DeleteOld leave isExecuteAnyCommand False, so they never
                        ' start a session.
                        Status = FuncObject.Delete(fun.SelectedObject, ListView)

                    Case CMD_DELETE_OLD       'удаление старых документов(или выписок, или сообщений)
                        Status = FuncObject.DeleteOld(fun.SelectedObject, ListView)

                    Case CMD_PRINT
                        '<80>печать акта сверки для выписки
                        If Not fun.SelectedObject Is Nothing Then
                            ' A selected object is previewed directly; the branches below apply
                            ' only when there is none.
                            Status = FuncObject.Preview(fun.SelectedObject)
                        Else
                            If FuncObject Is Nothing Then
                                Exit Function
                            End If

                            'если отмечено несколько выписок подряд для печати
                            If isMultiDoc Then
                                'распечатываем их ВСЕХ
                                Status = FuncObject.Preview(fun.SelectedObject)
                            Else
                                ' A negative index, set by FunctionSelect for an empty list, means
                                ' there is nothing to print.
                                If indexCURRENT < 0 Then
                                    Exit Function
                                End If
                                If FuncObject.Item.Count < 1 Then
                                    Exit Function
                                End If
                                ' An index past the end is clamped to Count: with indexCURRENT 7
                                ' and five items, item 5 is printed.
                                If indexCURRENT > FuncObject.Item.Count Then indexCURRENT = FuncObject.Item.Count


                                'надо передать номер НАЖАТОЙ ячейки
                                Status = FuncObject.Preview(FuncObject.Item(indexCURRENT))
                            End If
                        End If

                        isExecuteAnyCommand = True

                    Case CMD_PRINT_LS   '<80>печать акта сверки для выписки
                        If Not fun.SelectedObject Is Nothing Then
                            ' Preview1, Preview2, PreviewShort, Preview4 and Preview5 each need a
                            ' selected object; with none, Status stays GB_SE_CANCEL and the final
                            ' block is skipped even though the flag is set.
                            Status = FuncObject.Preview1(fun.SelectedObject)
                        End If
                        isExecuteAnyCommand = True

                    Case CMD_PRINT_TAB_LS ' <80>печать портфеля документов акта сверки для выписки
                        If Not fun.SelectedObject Is Nothing Then
                            Status = FuncObject.Preview2(fun.SelectedObject)
                        End If
                        isExecuteAnyCommand = True


                    Case CMD_PRINT_SHORT_LS        '<80>эх. печать акта сверки для выписки в краткой форме
                        If Not fun.SelectedObject Is Nothing Then
                            Status = FuncObject.PreviewShort(fun.SelectedObject)
                        End If
                        isExecuteAnyCommand = True


                    Case CMD_PRINT_TAB_LS_PERIOD        '<80>эх. печать акта сверки для выписки в таблице
                        If Not fun.SelectedObject Is Nothing Then
                            Status = FuncObject.Preview4(fun.SelectedObject)
                        End If
                        isExecuteAnyCommand = True


                    Case CMD_PRINT_OBR_PERIOD        '<80>эх. печать акта сверки для выписки в таблице
                        If Not fun.SelectedObject Is Nothing Then
                            Status = FuncObject.Preview5(fun.SelectedObject)

                        End If
                        isExecuteAnyCommand = True

                    Case CMD_IMPORT       'совсем не формируется (JUST READ FROM FILE !!!)
                        ' File import is accepted only for the payment-document list, tested by
                        ' the runtime type of its object; other lists get an information box.
                        If TypeOf FuncObject Is colPlatd Then
                            Status = FuncObject.Import(ListView)
                            indexCURRENT = 1
                        Else
                            MessageBox.Show("Эта функция работает только со списком " + L_DOC + "ов", "Информация", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        End If

                    Case CMD_EXPORT
                        If TypeOf FuncObject Is colPlatd Then
                            Dim listNPLAT As New List(Of String)
                            ' Plain export takes the Tag of every row shown, whatever is selected,
                            ' and leaves Status as GB_SE_CANCEL.
                            For Each lvItem As ListViewItem In ListView.Items
                                listNPLAT.Add(CStr(lvItem.Tag))
                            Next
                            FuncObject.Export(listNPLAT)
                        Else
                            MessageBox.Show("Эта функция работает только со списком " + L_DOC + "ов", "Информация", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        End If


                    Case CMD_IMPORT_TO_SIGN

                        If TypeOf FuncObject Is colPlatd Then
                            Status = FuncObject.Import(ListView, True)
                            indexCURRENT = 1
                        Else
                            MessageBox.Show("Эта функция работает только со списком " + L_DOC + "ов", "Информация", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        End If


                    Case CMD_EXPORT_TO_SIGN
                        If TypeOf FuncObject Is colPlatd Then
                            Dim listNPLAT As New List(Of String)
                            ' Export for signing takes the selected rows' Tags, or every row's Tag
                            ' when nothing is selected, and passes True as the second argument.
                            If ListView.SelectedItems.Count > 0 Then
                                For Each lvItem As ListViewItem In ListView.SelectedItems
                                    listNPLAT.Add(CStr(lvItem.Tag))
                                Next
                            Else
                                For Each lvItem As ListViewItem In ListView.Items
                                    listNPLAT.Add(CStr(lvItem.Tag))
                                Next
                            End If
                            FuncObject.Export(listNPLAT, True)
                        Else
                            MessageBox.Show("Эта функция работает только со списком " + L_DOC + "ов", "Информация", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        End If


                    Case CMD_PREPARE
                        If TypeOf FuncObject Is colPlatd Then
                            Dim bNotSelectedWarning As Boolean
                            ' PrepareSend is late-bound on the Object; when bNotSelectedWarning
                            ' comes back True, the box names the GB_D_SIGN status as the one
                            ' missing from the list.
                            Status = FuncObject.PrepareSend(ClientUS, ListView, bNotSelectedWarning)
                            If bNotSelectedWarning Then
                                Call MessageBox.Show("В списке отсутствуют " + L_DOC + "ы со статусом - """ + GetFullStr(G_STATUS_DOC.GB_D_SIGN, "Docstat") + """", "Информация", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            End If
                        End If
                    Case CMD_SIGN

                        If TypeOf FuncObject Is colPlatd Then
                            Dim bNotSelectedWarning As Boolean
                            ' Here the object is cast to colPlatd, so SignList is early-bound; the
                            ' warning box names the GB_D_SAVE status.
                            With CType(FuncObject, colPlatd)

                                Status = .SignList(ClientUS, ListView, bNotSelectedWarning)
                                If bNotSelectedWarning Then
                                    Call MessageBox.Show("В списке отсутствуют " + L_DOC + "ы со статусом - """ + GetFullStr(G_STATUS_DOC.GB_D_SAVE, "Docstat") + """", "Информация", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                End If
                            End With
                        End If
                    Case CMD_CREA_MSG_ABORT_DOC
                        If Not (fun.SelectedObject Is Nothing) Then

                            ' CType throws if the selected object is not a clsPlatd; the exception
                            ' is caught and reported.
                            With CType(fun.SelectedObject, clsPlatd)

                                If .IsMeDoc() Then 'только для моего документа
                                    If MessageBox.Show("Создать " + L_MSG + "ие об отзыве " + L_DOC + "а №" + .NPLAT + " на сумму " + ShowCurrency(.SPLAT, 0) + vbCrLf & vbCrLf & _
                                            "Внимание !" & vbCrLf & _
                                            "в случае отзыва - ОБЯЗАТЕЛЬНО ПОЗВОНИТЕ" & vbCrLf & _
                                              "Вашему Операционисту " + L_BANK + "а" + vbCrLf & _
                                              "в течении 5-10 минут...", "Подтвердите", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then

                                        ' The document is changed only after the user confirms and
                                        ' SendTextMessage succeeds: an error note with the current
                                        ' time is set, the status becomes GB_D_CANCEL, and the
                                        ' record is written back.
                                        If SendTextMessage(" [!!!] Просим не проводить/отозвать " + L_DOC + " №" + .NPLAT + " на сумму " + ShowCurrency(.SPLAT, 0), False) Then
                                            .Errors = Now() & " - Послано " + L_MSG + "ие об отзыве " + L_DOC & "а"

                                            .Docstat = G_STATUS_DOC.GB_D_CANCEL
                                            Call .ToDB(False, "", True)

                                            isExecuteAnyCommand = True

                                            Status = G_STATUS_EDIT.GB_SE_SAVE

                                        End If

                                    End If
                                End If

                            End With
                        End If
                    Case Else
                        ' Any command number without a branch only shows a message, and the status
                        ' stays cancelled.
                        MsgBox("команда " & CommandNo & " - не обрабатывается" + vbCrLf + " ...пока")

                End Select
            End With

            If Status <> G_STATUS_EDIT.GB_SE_CANCEL Then
                If isExecuteAnyCommand Then

                    ' Example: a statement request that saved starts a session only if
                    ' opt.StartNowForNewMessage is set, while a sent recall message always starts
                    ' one.
                    If opt.StartNowForNewMessage Or (CommandNo = CMD_CREA_MSG_ABORT_DOC) Then
                        Call StartSeans()
                    End If


                    Call Application.DoEvents()
                End If
            End If

            Exit Function
        Catch ex As Exception
            ' The message names the running method and gives only ex.Message, not the stack trace.
            Call MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.ToString & " - " & ex.Message, L_ERR, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            FuncObject = Nothing
            fun = Nothing
            ExecuteCommand = Status
            System.Windows.Forms.Cursor.Current = Cursors.Default
        End Try
        Exit Function

    End Function
    ''' <summary>
    ''' Updates captions and enabled state of the active list's popup items, which are found by
    ''' command number; an empty text keeps the current caption. Lists not handled below, such as
    ''' funEvent, are left unchanged. isNoGroup means fewer than two rows are selected.
    ''' </summary>
    Public Sub ChangePopupMenu(ByVal FILTER As clsFilter, ByVal isNoGroup As Boolean)
        Select Case Selected
            Case ClientCommonFunctions.funplatd
                Dim sPopUpDocs As String = LOC_RQ + LOC_DOC + "ов"
                Dim sPopUpVP As String = LOC_VP.Substring(0, LOC_VP.Length - 1)
                Dim sPopUpRQVP As String = LOC_RQ + LOC_VP.Substring(0, LOC_VP.Length - 1)

                Dim sPopUpDocsVP As String = sPopUpDocs & IIf(opt.ComDocAndSchet, " и " & sPopUpVP & "и", "") & " за "
                ' The interval item is enabled only for a multi-day filter; for a single day,
                ' DATE_START covers the same request.
                Call SetMenuItemText(Selected, CMD_RQ_DOCS_INTERVAL, sPopUpDocs & " с " & ShowDate(FILTER.fDateBegin) & " по " & ShowDate(FILTER.fDateEnd), (FILTER.fDateBegin <> FILTER.fDateEnd))
                ' DATE_START is labelled with the filter's end date and DATE_STOP with its begin
                ' date, matching the dates ExecuteCommand uses for them.
                Call SetMenuItemText(Selected, CMD_RQ_DOCS_DATE_START, sPopUpDocsVP & ShowDate(FILTER.fDateEnd), True)

                Call SetMenuItemText(Selected, CMD_RQ_DOCS_DATE_STOP, sPopUpDocsVP & ShowDate(FILTER.fDateBegin), (FILTER.fDateBegin <> FILTER.fDateEnd))

                Call SetMenuItemText(Selected, CMD_CREATE, "", True)
                Call SetMenuItemText(Selected, CMD_CLONE, "", isNoGroup)
                Call SetMenuItemText(Selected, CMD_EDIT, "", isNoGroup)

                Dim dt As Object
                Dim isEnable As Boolean
                ' The recall item is off for multi-row selections and for documents outside the
                ' four listed statuses.
                If isNoGroup Then
                    dt = Me.Item(Selected).SelectedObject
                    isEnable = False
                    If Not (dt Is Nothing) Then
                        Select Case dt.Docstat
                            Case G_STATUS_DOC.GB_D_NO_ERR, G_STATUS_DOC.GB_D_RECEIVED, G_STATUS_DOC.GB_D_RECEIVEDT, G_STATUS_DOC.GB_D_KART
                                ' DateDiff counts calendar days, so only a document whose OperDate
                                ' is today enables the recall; one dated yesterday gives 1 and
                                ' disables it.
                                isEnable = IIf(DateDiff("d", Now(), dt.OperDate) = 0, True, False)
                        End Select
                    End If
                Else
                    isEnable = False
                End If
                Call SetMenuItemText(Selected, CMD_CREA_MSG_ABORT_DOC, "", isEnable)


            Case ClientCommonFunctions.funSchet
                Dim sPopUpDocs As String = LOC_RQ + LOC_DOC + "ов"
                Dim sPopUpVP As String = LOC_VP.Substring(0, LOC_VP.Length - 1)
                Dim sPopUpRQVP As String = LOC_RQ + LOC_VP.Substring(0, LOC_VP.Length - 1)
                ' For a single-day filter, the period print items are disabled and get single-day
                ' captions; a range enables them.
                If FILTER.fDateBegin = FILTER.fDateEnd Then
                    Call SetMenuItemText(Selected, CMD_RQ_SHET_INTERVAL, sPopUpRQVP & "и за " & ShowDate(FILTER.fDateBegin), True)
                    Call SetMenuItemText(Selected, CMD_PRINT_TAB_LS_PERIOD, LOC_TAB + LOC_VP + " за " & ShowDate(FILTER.fDateBegin), False)
                    Call SetMenuItemText(Selected, CMD_PRINT_OBR_PERIOD, LOC_OBR + "за " & ShowDate(FILTER.fDateBegin), False)
                Else
                    Call SetMenuItemText(Selected, CMD_RQ_SHET_INTERVAL, sPopUpRQVP & "и с " & ShowDate(FILTER.fDateBegin) & " по " & ShowDate(FILTER.fDateEnd), True)
                    Call SetMenuItemText(Selected, CMD_PRINT_TAB_LS_PERIOD, LOC_TAB + LOC_VP + " с " & ShowDate(FILTER.fDateBegin) & " по " & ShowDate(FILTER.fDateEnd), True)
                    Call SetMenuItemText(Selected, CMD_PRINT_OBR_PERIOD, LOC_OBR + "с " & ShowDate(FILTER.fDateBegin) & " по " & ShowDate(FILTER.fDateEnd), True)
                End If

                Dim dt As Object = Me.Item(Selected).SelectedObject
                Dim dDate As DateTime
                If Not (dt Is Nothing) Then
                    Call SetMenuItemText(Selected, CMD_RQ_SHET_DATE_STOP, LOC_RQ + "полной " + sPopUpVP + "и за " & ShowDate(FILTER.fDateEnd), True)
                    ' A year before 1994 on the selected object falls back to the filter's end
                    ' date for the captions below.
                    dDate = dt.OperDate
                    If dDate.Year < 1994 Then
                        dDate = FILTER.fDateEnd
                    End If

                    ' Disabled when the object's date equals the filter's end, since DATE_STOP
                    ' already requests that day; the comparison includes the time part.
                    Call SetMenuItemText(Selected, CMD_RQ_SHET_DATE_START, LOC_RQ + "полной " + sPopUpVP + "и за " & ShowDate(dDate), dDate <> FILTER.fDateEnd)

                    Dim sPopUpDocsVP As String = sPopUpDocs & IIf(opt.ComDocAndSchet, " и " & sPopUpVP & "и", "") & " счета за "

                    ' Document requests are allowed only for dates up to today.
                    Call SetMenuItemText(Selected, CMD_RQ_DOCS, sPopUpDocsVP & ShowDate(dDate), dDate <= DateTime.Today)
                Else
                    ' Without a selected account, the full-statement request stays enabled only
                    ' when the filter names an account, which ExecuteCommand then uses.
                    If Len(FILTER.fNSCH) > 0 Then
                        Call SetMenuItemText(Selected, CMD_RQ_SHET_DATE_STOP, LOC_RQ + "полной " + sPopUpVP + "и за " & ShowDate(FILTER.fDateEnd), True)
                    Else
                        Call SetMenuItemText(Selected, CMD_RQ_SHET_DATE_STOP, "", False)
                    End If
                    Call SetMenuItemText(Selected, CMD_RQ_SHET_DATE_START, "", False)
                    Call SetMenuItemText(Selected, CMD_RQ_DOCS, "", False)


                End If
                dt = Nothing

            Case ClientCommonFunctions.funMess
                ' For messages, create, copy and view are enabled only when at most one row is
                ' selected.
                Call SetMenuItemText(Selected, CMD_CREATE, "", isNoGroup)
                Call SetMenuItemText(Selected, CMD_CLONE, "", isNoGroup)

                Call SetMenuItemText(Selected, CMD_EDIT, "", isNoGroup)

        End Select


    End Sub
    ''' <summary>
    ''' Sends one outgoing request message for a single date span and returns GB_SE_SAVE only after
    ''' both the database and file steps succeed.
    ''' </summary>
    Public Function CreateRequest(ByVal obj As Object, ByVal DateBegin As DateTime, ByVal DateEnd As DateTime, Optional ByVal IDcln As Integer = 0) As G_STATUS_EDIT

        Dim Message As New clsMessage

        CreateRequest = G_STATUS_EDIT.GB_SE_CANCEL


        With Message
            .InOut = MESSAGE_INOUT.MESSAGE_OUT
            ' The request object receives the chunk's dates before it writes its contents into the
            ' message.
            obj.DateBegin = DateBegin
            obj.DateEnd = DateEnd
            Call obj.ToMessage(Message)

            ' IDcln 0 means the current client.
            If IDcln = 0 Then IDcln = ClientUS.idClient  'для всех клиентов
            ' Order matters: the message is stored first; if writing the file fails, that stored
            ' record is deleted, and if it succeeds the message is stored again. A failed first
            ' store sends nothing and returns GB_SE_CANCEL.
            If .ToDB(IDcln) Then

                If .ToFile(IDcln, "", "") Then
                    Call .ToDB(IDcln)
                    CreateRequest = G_STATUS_EDIT.GB_SE_SAVE
                Else
                    Call .Delete()
                End If
            End If
        End With

        Message = Nothing
    End Function
    ''' <summary>
    ''' Each call creates new ContextMenuStrip objects, replacing any earlier menus and their items;
    ''' ChangePopupMenu later finds these items by the command numbers given here.
    ''' </summary>
    Public Sub SetArrayPopupMenus()
        With Item(ClientCommonFunctions.funSchet)
            .PopupMenu = New ContextMenuStrip
            .AddPopUpItem(LOC_PRINT, CMD_PRINT)
            .AddPopUpItem("Расширенная " & LOC_VP, CMD_PRINT_LS)
            .AddPopUpItem("Табличная " & LOC_VP, CMD_PRINT_TAB_LS)
            ' These captions are completed with the filter period by ChangePopupMenu.
            .AddPopUpItem("Табличная ", CMD_PRINT_TAB_LS_PERIOD)
            .AddPopUpItem("Обороты ", CMD_PRINT_OBR_PERIOD)
            .AddPopUpItem("Краткая " & LOC_VP, CMD_PRINT_SHORT_LS)

            .AddPopUpItem("-", 0)

            ' These captions are placeholders; ChangePopupMenu replaces them with request text
            ' that includes the dates.
            .AddPopUpItem("+", CMD_RQ_SHET_INTERVAL)
            .AddPopUpItem("сначала", CMD_RQ_SHET_DATE_STOP)
            .AddPopUpItem("выберите", CMD_RQ_SHET_DATE_START)
            .AddPopUpItem("счет", CMD_RQ_DOCS)

            .AddPopUpItem("-", 0)


            .AddPopUpItem(LOC_DELETE, CMD_DELETE)
            .AddPopUpItem("-", 0)
            .AddPopUpItem(LOC_EXCEL, CMD_TO_EXCEL)
            .AddPopUpItem("-", 0)
            .AddPopUpItem(LOC_COLUMNS, CMD_COLUMNS)

        End With

        With Item(ClientCommonFunctions.funEvent)
            .PopupMenu = New ContextMenuStrip

            .AddPopUpItem(LOC_EXCEL, CMD_TO_EXCEL)
            .AddPopUpItem("-", 0)
            .AddPopUpItem(LOC_COLUMNS, CMD_COLUMNS)
        End With

        With Item(ClientCommonFunctions.funplatd)
            .PopupMenu = New ContextMenuStrip

            .AddPopUpItem(LOC_CREATE + " новый " + LOC_DOC, CMD_CREATE)
            .AddPopUpItem(LOC_CREATE + LOC_COPY + LOC_DOC + "а", CMD_CLONE)
            .AddPopUpItem("Изменить " + LOC_DOC, CMD_EDIT)
            .AddPopUpItem(LOC_DELETE, CMD_DELETE)

            .AddPopUpItem("-", 0)


            .AddPopUpItem("Подготовить отправку " & LOC_DOC & "ов", CMD_PREPARE)
            .AddPopUpItem("Подписать документы", CMD_SIGN)
            .AddPopUpItem("-", 0)

            ' The three request items start as "+" and receive their dated captions from
            ' ChangePopupMenu.
            .AddPopUpItem("+", CMD_RQ_DOCS_INTERVAL)
            .AddPopUpItem("+", CMD_RQ_DOCS_DATE_START)
            .AddPopUpItem("+", CMD_RQ_DOCS_DATE_STOP)

            .AddPopUpItem("-", 0)


            .AddPopUpItem("Передать " + LOC_MSG + "е об отзыве " + LOC_DOC + "а", CMD_CREA_MSG_ABORT_DOC)
            .AddPopUpItem("-", 0)
            .AddPopUpItem(LOC_PRINT, CMD_PRINT)

            .AddPopUpItem("-", 0)
            .AddPopUpItem(LOC_EXCEL, CMD_TO_EXCEL)
            .AddPopUpItem("-", 0)
            .AddPopUpItem(LOC_COLUMNS, CMD_COLUMNS)

            ' The signing transfer items exist only when ClientUS.MAX_SIGN_DOC is positive;
            ' otherwise those command numbers are absent from the menu.
            If ClientUS.MAX_SIGN_DOC > 0 Then
                .AddPopUpItem("-", 0)
                .AddPopUpItem("Передать на подпись...", CMD_EXPORT_TO_SIGN)
                .AddPopUpItem("Принять на подпись...", CMD_IMPORT_TO_SIGN)

            End If

        End With

        With Item(ClientCommonFunctions.funMess)
            .PopupMenu = New ContextMenuStrip

            .AddPopUpItem(LOC_CREATE + " " + LOC_MSG + "е", CMD_CREATE)
            .AddPopUpItem(LOC_CREATE + LOC_COPY + LOC_MSG + "я", CMD_CLONE)
            .AddPopUpItem("Просмотр " + LOC_MSG + "я", CMD_EDIT)
            .AddPopUpItem(LOC_DELETE, CMD_DELETE)

            .AddPopUpItem("-", 0)

            .AddPopUpItem(LOC_PRINT, CMD_PRINT)

            .AddPopUpItem("-", 0)
            .AddPopUpItem(LOC_EXCEL, CMD_TO_EXCEL)
            .AddPopUpItem("-", 0)
            .AddPopUpItem(LOC_COLUMNS, CMD_COLUMNS)
        End With

    End Sub
    ''' <summary>
    ''' Scans the list's popup items for the one whose Tag text equals key, then sets Enabled and,
    ''' if stext is not empty, Text. Returns True only when an item was found; any exception, such
    ''' as a list with no menu yet, is swallowed and False is returned.
    ''' </summary>
    Private Function SetMenuItemText(ByVal fun As Short, ByVal key As Short, ByVal stext As String, Optional ByVal isEnable As Boolean = True) As Boolean
        SetMenuItemText = False
        Dim menuItem As ToolStripItem = Nothing
        Try


            With Item(fun)

                Dim I As Integer
                For I = 0 To .PopupMenu.Items.Count - 1
                    menuItem = .PopupMenu.Items(I)


                    If (Not menuItem.Tag Is Nothing) Then
                        If menuItem.Tag.ToString.Trim = key.ToString.Trim Then Exit For
                    End If
                    ' Cleared on each miss so that menuItem stays Nothing when no Tag matches.
                    menuItem = Nothing
                Next
            End With

            If Not menuItem Is Nothing Then
                If stext.Length > 0 Then
                    menuItem.Text = stext
                End If
                ' Enabled is applied even when the caption is kept.
                menuItem.Enabled = isEnable
                SetMenuItemText = True

            End If
        Catch ex As Exception

        End Try
    End Function
End Class
