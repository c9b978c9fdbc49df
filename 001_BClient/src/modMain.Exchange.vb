' Builds and sends outgoing client messages, adds and removes clients in the local database, and
' wraps common file, list and input dialogs. It also drives the background exchange session.
' StartSeans writes the job parameters, launches the poster process and starts timer 1. TimeDog
' then runs on each tick and polls the job status until KillTimer stops it. The flags
' isStartExchange and bFlagTimeDog and the counters cnt_timer and cnt_seans are module state
' shared by StartSeans, TimeDog, StartTimer and KillTimer. CompactBD closes and replaces the
' shared db connection, so other code must not hold it during compaction.
Imports System.Reflection.MethodBase
Imports FastReport
Imports BClient.modGlobal
Imports BClient.modDebug


Partial Module modMain

#Region "--- Public Declarations ---"













#End Region

    ''' <summary>
    ''' Queues a free-text message to the server with high or low status. Returns True only when
    ''' writing the message to a file produced a non-empty file name.
    ''' </summary>
    Public Function SendTextMessage(ByRef stext As String, Optional ByVal isHighStatus As Boolean = False) As Boolean
        SendTextMessage = False

        ' Text that is empty or only whitespace is rejected before any message object is created,
        ' and the function returns False.
        If stext.Trim.Length = 0 Then Exit Function

        Dim mess As New clsMessage
        Dim req As New clsRequestText
        With req
            .Status = IIf(isHighStatus, GB_MESSAGE_STATUS.GB_MESSAGE_STATUS_HIGH, GB_MESSAGE_STATUS.GB_MESSAGE_STATUS_LOW)
            .Text = stext
            .ToMessage(mess, "")
        End With


        With mess
            .InOut = MESSAGE_INOUT.MESSAGE_OUT
            .TimeLine = Now

            .ToDB(ClientUS.idClient)
            .ToFile(ClientUS.idClient, "", "")
            .ToDB(ClientUS.idClient)

            ' The result looks only at FileName after ToFile; it does not check whether the
            ' database writes succeeded.
            SendTextMessage = (.FileName.Trim.Length > 0)
        End With


        req = Nothing
        mess = Nothing


    End Function


    ''' <summary>
    ''' Queues a bank lookup request by BIC. When isStrong is True, the bank must first pass
    ''' isFill(False), otherwise nothing is sent.
    ''' </summary>
    Public Function SendFindBankMessage(ByRef cbank As clsBank, Optional ByVal isStrong As Boolean = False) As Boolean
        SendFindBankMessage = False

        If cbank Is Nothing Then Exit Function

        If isStrong AndAlso Not cbank.isFill(False) Then Exit Function


        Dim mess As New clsMessage
        Dim req As New clsRequestBank
        With req
            .BIC = cbank.BIC
            .ToMessage(mess)
        End With


        With mess
            .InOut = MESSAGE_INOUT.MESSAGE_OUT
            .TimeLine = Now

            .ToDB(ClientUS.idClient)
            .ToFile(ClientUS.idClient, "", "")
            .ToDB(ClientUS.idClient)

            ' Success needs a non-empty file name and that file actually present in the OUT
            ' subfolder of pathData. A name recorded for a file that was not written still yields
            ' False.
            SendFindBankMessage = (.FileName.Trim.Length > 0) And IO.File.Exists(UnchkPath(pathData) & "\OUT\" & .FileName)
        End With


        req = Nothing
        mess = Nothing



    End Function


    ''' <summary>
    ''' Removes a client other than the one currently logged in, together with all of that client's
    ''' rows. The user must confirm by entering that client's code and password and then answering
    ''' Yes.
    ''' </summary>
    Public Function DelClientFromBase() As Boolean
        Dim cc As New clsClient
        Dim ok As Boolean = True
        Dim where_str As String
        Dim a_table() As String
        Dim i As Int16
        DelClientFromBase = False

        ' With fewer than two clients nothing is deleted, so the base can never be emptied of its
        ' last client.
        If ClientCount < 2 Then Exit Function


        If Not cc.GetFromDB(GetClientPassword("Введите код и " & L_PRL & "ь " & L_CLIENT & "а, которого Вы удаляете", "")) Then Exit Function

        ' The logged-in client cannot delete itself; the user is told to log in as another client
        ' first.
        If cc.idClient = ClientUS.idClient Then
            MessageBox.Show("Войдите в программу под другим " & L_CLIENT & "ом", "Информация", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Function
        End If

        With cc
            If MessageBox.Show("Вы удаляете " & L_CLIENT & "а " & .ClientName & vbCrLf & _
                       "Договор " & .Dogovor & vbCrLf & "ИНН " & .INN & vbCrLf & "Код " & .ClientCodePred & _
                       vbCrLf & vbCrLf & "Также будут удалены все " & L_DOC & "ы, " & L_SH & "а, " & L_MSG & "ия данного " & L_CLIENT & "а." & _
                       vbCrLf & vbCrLf & "Вы действительно хотите удалить его из Вашей " & L_BAZA & "ы данных?", _
                       "Удалить " & L_CLIENT & "а из " & L_BAZA & "ы данных", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then Exit Function

            where_str = " where idcln = " & .idClient.ToString
            ' All seven tables are filtered by the same idcln condition. The client row is removed
            ' near the end of the list, after its dependent documents, accounts and turnovers.
            a_table = New String() {"message", "platd", "oborot", "schet", "usersign", "client", "events"}


            ' Uses And rather than AndAlso, so every delete still runs after an earlier one fails.
            ' For example, if the "platd" delete fails, the remaining five tables are still
            ' cleared and the function returns False.
            For i = 0 To a_table.Length - 1
                ok = ok And db.dbExec("delete from " & a_table(i) & where_str)
            Next

            If ok Then

                ' A notice of the deletion is sent to the server only when the current client's
                ' keys are initialised.
                If Keys.KeysClientInited(ClientUS.idClient, 0) Then SendTextMessage(ClientUS.ClientName + vbCrLf + "Из БД удален " & L_CLIENT & " ID=" & cc.idClient)

                MessageBox.Show(Uword(L_CLIENT) & " " & .ClientName & " из " & L_BAZA & "ы удален успешно !", Uword(L_MSG) & "ие", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                MessageBox.Show("При удалении " & L_CLIENT & "а " & .ClientName & " из " & L_BAZA & "ы" + vbCrLf + "возникли ошибки", Uword(L_MSG) & "ие", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End With

        cc = Nothing

        DelClientFromBase = ok

    End Function


    ''' <summary>
    ''' Imports a single client from another copy of the database found in a folder the user picks.
    ''' Returns the new idcln, or -1 on cancel, on any refusal or on any exception.
    ''' </summary>
    Public Function AddClientToBase() As Integer
        Dim fname As String = ""
        Dim cbase As String = ""
        Dim idClnNew As Integer = 0

        Dim db_new As BClient.clsAccess = Nothing
        Dim dr_new As System.Data.Common.DbDataReader = Nothing

        AddClientToBase = -1

        Dim cnt As Integer
        fname = GetFolderAPI("Выберите каталог на диске, на котором находятся " & L_KEY & "и и БД нового " & L_CLIENT & "а:", last_path)

        If fname.Length = 0 Then Exit Function
        last_path = fname

        ' The database file name of the current base is reused, so the chosen folder must contain
        ' a file with that same name.
        cbase = fname & db.dbName

        Try

            If Not IO.File.Exists(cbase) Then
                MessageBox.Show("Каталог " & fname & vbCrLf & "не содержит " & L_BAZA & "ы данных  " & db.dbName, "Новый " & L_CLIENT & "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Function
            End If

            db_new = New clsAccess
            If Not db_new.Connect(cbase) Then
                MessageBox.Show(L_ERR & " при открытии БД нового " & L_CLIENT & "а" + vbCrLf + cbase, L_ERR, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Function
            End If

            cnt = 0

            dr_new = db_new.dbSelect("select count(*) from client", True)
            If Not dr_new Is Nothing AndAlso dr_new.HasRows Then
                dr_new.Read()
                Short.TryParse(dr_new(0), cnt)
            End If

            ' A source base with more than one client is refused. With zero clients idClnNew stays
            ' 0 for the checks that follow.
            If cnt > 1 Then
                MessageBox.Show("" & L_BAZA & "а данных содержит более одного " & L_CLIENT & "а (" & cnt.ToString() & ")!", L_ERR, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Function
            End If

            dr_new = db_new.dbSelect("select idcln from client", True)
            If Not dr_new Is Nothing Then
                If dr_new.HasRows Then
                    dr_new.Read()
                    Short.TryParse(dr_new(0), idClnNew)
                End If
                dr_new.Close()
            End If

            ' Rejects the import if that idcln already exists locally, so client ids are never
            ' duplicated.
            dr_new = db.dbSelect("select * from client where idcln=" & idClnNew.ToString, True)
            If Not dr_new Is Nothing AndAlso dr_new.HasRows Then
                Dim sCln As String
                dr_new.Read()
                sCln = dr_new.Item("clnname")
                MessageBox.Show("В Вашей " & L_BAZA & "е данных" & vbCrLf & db.dbName & vbCrLf & "уже есть " & L_CLIENT & " " & sCln, L_ERR, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                dr_new.Close()
                Exit Function
            End If

            If Not db.AppendNew(db_new, "client") Then
                MessageBox.Show(L_ERR & " при добавлении в БД: " & cbase & ", таблицы-[client]", L_ERR, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Function
            End If

            ' If copying the accounts fails, the client row appended just before is deleted again,
            ' so the base is not left holding a client without its accounts.
            If Not db.AppendNew(db_new, "schet") Then
                Dim cdel As String = "delete from client where idcln = " & idClnNew
                db.dbExec(cdel)
                MessageBox.Show(L_ERR & " при добавлении в БД: " & cbase & ", таблицы-[schet]")
                Exit Function
            End If

            MessageBox.Show("Новый " & L_CLIENT & " добавлен успешно !", Uword(L_MSG) & "ие", MessageBoxButtons.OK, MessageBoxIcon.Information)

            If Keys.KeysClientInited(ClientUS.idClient, 0) Then SendTextMessage(ClientUS.ClientName + vbCrLf + "В БД добавлен новый " & L_CLIENT & " ID=" & idClnNew.ToString)

            AddClientToBase = idClnNew


        Catch ex As Exception
            ' Any exception leaves the return value at -1; no message is shown.
            Exit Try
        Finally
            ' Runs on every exit path, including the early Exit Function calls, so the source
            ' database is always closed.
            If Not db_new Is Nothing Then
                If db_new.IsConnected Then db_new.Close()
                db_new = Nothing
            End If

        End Try

    End Function

    ''' <summary>
    ''' Shows the bank list modally for the given client and returns whatever the form reports as
    ''' selected once it closes.
    ''' </summary>
    Public Function ShowListBanks(Optional ByVal idclient As Integer = 0) As clsBank
        fbanks = New frmBank
        fbanks.FillData(idclient)
        fbanks.ShowDialog()
        Dim cret As clsBank = fbanks.GetSelected

        fbanks = Nothing

        ShowListBanks = cret

    End Function

    ''' <summary>
    ''' Shows the correspondent list modally. In read-only mode it always returns Nothing; only in
    ''' edit mode is the selected item returned.
    ''' </summary>
    Public Function ShowListClients(Optional ByVal ReadOnlyMode As Boolean = True) As clsCorr
        Dim fclients As New frmCorr
        ShowListClients = Nothing
        fclients.FillList("")
        fclients.SetReadOnlyMode(ReadOnlyMode)
        fclients.ShowDialog()
        If Not ReadOnlyMode Then
            ShowListClients = fclients.GetSelected
        End If
        fclients = Nothing

    End Function


    ''' <summary>
    ''' Shows an open-file dialog and returns the chosen path, or an empty string on cancel. Falls
    ''' back to pathWork when no start folder is given.
    ''' </summary>
    Public Function DialogOpenFile(Optional ByVal spath As String = "", Optional ByVal fname As String = "", Optional ByRef title As String = "", Optional ByVal filter As String = " (*.*)|*.*", Optional ByVal idx_filter As Integer = 1) As String
        Dim open_ As New OpenFileDialog
        DialogOpenFile = ""

        With open_
            .Multiselect = False
            .Title = title
            If spath.Trim().Length > 0 Then
                .InitialDirectory = spath
            Else
                .InitialDirectory = pathWork
            End If

            .Filter = filter
            .DefaultExt = "txt"
            .FileName = fname
            .FilterIndex = idx_filter
            ' With CheckFileExists off, a file name that does not exist is also accepted and
            ' returned.
            .CheckFileExists = False
            If .ShowDialog() <> Windows.Forms.DialogResult.OK Then Exit Function

            DialogOpenFile = .FileName

        End With


    End Function

    ''' <summary>
    ''' Save-file counterpart of DialogOpenFile with the same defaults. Returns an empty string on
    ''' cancel.
    ''' </summary>
    Public Function DialogSaveFile(Optional ByVal spath As String = "", Optional ByVal fname As String = "", Optional ByRef title As String = "", Optional ByVal filter As String = " (*.*)|*.*", Optional ByVal idx_filter As Integer = 1) As String
        Dim open_ As New SaveFileDialog
        DialogSaveFile = ""

        With open_
            .Title = title
            If spath.Trim().Length > 0 Then
                .InitialDirectory = spath
            Else
                .InitialDirectory = pathWork
            End If

            .Filter = filter
            .DefaultExt = "txt"
            .FileName = fname
            .FilterIndex = idx_filter
            .CheckFileExists = False
            If .ShowDialog() <> Windows.Forms.DialogResult.OK Then Exit Function

            DialogSaveFile = .FileName

        End With


    End Function


    ''' <summary>
    ''' Moves the single selection one item forward or back in a ListView. Returns False when there
    ''' is no selection, when the move would pass either end, or when an error is raised.
    ''' </summary>
    Public Function goToNextLvItem(ByVal lview As ListView, ByVal isForward As Boolean) As Boolean
        Dim i As Integer
        Dim ibf As Integer
        goToNextLvItem = False

        Try

            ' With nothing selected, SelectedIndices(0) throws; the empty Catch turns that into a
            ' False result.
            i = lview.SelectedIndices(0)

            ibf = i + IIf(isForward, 1, -1) 'шаг вперед

            ' Keeps the target in range 0..Count-1. For example, with 5 items and item 4 selected,
            ' moving forward gives ibf = 5, and 6 > 5, so the selection is left as it is.
            If (ibf < 0) Or ((ibf + 1) > lview.Items.Count) Then Exit Function


            lview.Items(i).Selected = False
            lview.Items(i).Focused = False

            lview.Items(ibf).Selected = True
            lview.Items(ibf).Focused = True

            lview.EnsureVisible(ibf)
            goToNextLvItem = True
            Application.DoEvents()

        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Prompts for one line of text in a modal form. An optional title, initial text and length
    ''' limit are applied only when they are non-empty or positive. Returns an empty string unless
    ''' the user confirms with OK.
    ''' </summary>
    Public Function InputText(ByVal msg As String, Optional ByVal title As String = "", Optional ByVal stext As String = "", Optional ByVal maxLen As Integer = 0) As String
        Dim fin As New BClient.frmInput

        If title.Length > 0 Then fin.Text = title
        If stext.Length > 0 Then fin.txInput.Text = stext
        If maxLen > 0 Then fin.txInput.MaxLength = maxLen

        fin.lbMessage.Text = msg
        If fin.ShowDialog() = Windows.Forms.DialogResult.OK Then
            InputText = fin.text_in
        Else
            InputText = ""
        End If

        fin = Nothing
    End Function

    ''' <summary>
    ''' Starts one exchange session unless one is already running. It writes the job parameters for
    ''' the poster process and launches that process without waiting. If the launch works, it starts
    ''' the polling timer that calls TimeDog.
    ''' </summary>
    Public Sub StartSeans()

        If isStartExchange Then Exit Sub

        cJob = New clsJob
        cJob.IPAddress = opt.IPAddress
        cJob.IPCount = opt.IPCount
        cJob.IPPort = opt.IPPort
        cJob.IPTimeOut = opt.IPTimeOut
        cJob.idClient = opt.idClient
        If opt.SaveXY Then
            cJob.ScrX = opt.ScrX
            cJob.ScrY = opt.ScrY
        Else
            cJob.ScrX = 0
            cJob.ScrY = 0
        End If

        ' PostMin overrides any saved window position with -1. TimeDog later clamps negative
        ' values to 0 before saving them back.
        If opt.PostMin Then
            cJob.ScrX = -1
            cJob.ScrY = -1
        End If

        ' Old parameter files are removed before saving new ones. A failed save is logged and
        ' stops the start before any process is launched.
        cJob.KillParams(pathData)

        If Not cJob.SaveJob(pathData) Then
            LogEvent("ОШИБКА", cJob.getLastError())
            Exit Sub
        End If
        Dim cparams As String
        cparams = " /" & PARAM_VERSION & "=" & IfrmStart.SetCaption(True)

        cJob.pID = CreateProcessNoWait(pathWork & NAME_POSTER, cparams, pathData)

        ' A process id of 0 means the launch failed. In that case the timer is not started and
        ' isStartExchange stays False.
        If cJob.pID = 0 Then
            Exit Sub
        End If

        StartTimer()

        If isDebugMode Then hiddenTx &= Date.Now.ToLongTimeString & "> %StartTimer(job.ID=" & cJob.pID & ")%" & vbCrLf

        ' cnt_seans is the number of timeout periods TimeDog will wait. For example, IPCount = 3
        ' gives 8, so the timer stops after the 9th timeout period while the status is still 1.
        cnt_timer = 0
        cnt_seans = opt.IPCount + 5

    End Sub

    ''' <summary>
    ''' Timer handler for an exchange session. It reads the poster job status and acts on it: it
    ''' waits after success, checks incoming messages on each timeout, or finishes the session when
    ''' a result batch is ready.
    ''' </summary>
    Public Sub TimeDog()
        Dim istatus As Int16
        Dim cres As String

        SyncLock mLockObj

            ' SyncLock does not block the same thread from re-entering. The Application.DoEvents
            ' calls below can let another timer tick run this method again on the same thread, and
            ' this flag makes such nested calls return at once.
            If Not bFlagTimeDog Then bFlagTimeDog = True Else Exit Sub

            istatus = cJob.GetStatus(pathData)

            cnt_timer += 1 'увеличиваем счетчик таймера

            If isDebugMode Then hiddenTx &= getDBGline("%istatus%=" & CStr(istatus) & "%cnt_timer%=" & CStr(cnt_timer) & ", %cnt_seans%=" & CStr(cnt_seans))

            Select Case istatus
                ' The timer ticks about once a second, so after success it keeps polling for
                ' roughly 11 ticks before stopping.
                Case 0 '#POSTER.EXE завершил работу удачно (получен результат)
                    If cnt_timer > 10 Then KillTimer() 'опрашиваем 10 сек. до удаления файла-результата

                Case 1 'еще в процессе обмена с сервером
                    ' Every IPTimeOut ticks while the exchange is still running, incoming messages
                    ' are checked and one session attempt is used up. When cnt_seans goes below
                    ' zero, polling stops.
                    If cnt_timer >= opt.IPTimeOut Then ' секунд таймаут, проверка наличия сообщений
                        If INMessage() Then
                            If isDebugMode Then hiddenTx &= getDBGline("%INMessage()")
                            IfrmStart.RefreshFltr()
                            If isDebugMode Then hiddenTx &= getDBGline("%RefreshFltr()")
                        End If
                        cnt_timer = 0
                        cnt_seans -= 1
                        If cnt_seans < 0 Then
                            KillTimer()
                            If isDebugMode Then hiddenTx &= getDBGline("%KillTimer()")
                        End If
                    End If

                Case 2 'новая пачка на запись в БД
                    ' The timer is stopped before the slow work below, so no further tick starts
                    ' while the result is processed.
                    KillTimer()
                    If isDebugMode Then hiddenTx &= getDBGline("%KillTimer()")
                    cres = cJob.ReadResult(pathData)
                    If cres.Length > 0 Then
                        WritePostLog(cres, cJob.getCBREAK)
                    Else
                        LogEvent("ОШИБКА", cJob.getLastError())
                    End If

                    ' Saves the window position reported by the poster only when position saving
                    ' is on and the position has changed. Negative values such as the PostMin -1
                    ' are stored as 0.
                    If opt.SaveXY AndAlso (Not (opt.ScrX = cJob.ScrX) Or Not (opt.ScrY = cJob.ScrY)) Then
                        opt.ScrX = CInt(IIf(cJob.ScrX >= 0, cJob.ScrX, 0))
                        opt.ScrY = CInt(IIf(cJob.ScrY >= 0, cJob.ScrY, 0))
                        opt.ForceSave()
                    End If
                    If isDebugMode Then hiddenTx &= getDBGline("%INMessage(^)")
                    Application.DoEvents()
                    If INMessage() Then
                        Application.DoEvents()
                        IfrmStart.RefreshFltr()
                        If isDebugMode Then hiddenTx &= getDBGline("%RefreshFltr()")
                    Else
                        Application.DoEvents()

                    End If
                    IfrmStart.RefreshList(-1, True)
                    If isDebugMode Then hiddenTx &= getDBGline("%IsEndDataExchange(^)")

                    IsEndDataExchange()
                    Application.DoEvents()
            End Select

            bFlagTimeDog = False

        End SyncLock

    End Sub


    ''' <summary>
    ''' Splits a poster result by the given separator and records each non-blank part as an exchange
    ''' event.
    ''' </summary>
    Public Sub WritePostLog(ByVal stext As String, ByVal cbreak As String)
        Dim itemps As Integer
        Dim arr() As String
        Dim i As Integer
        Dim citem As Object
        If stext.Length < 1 Then Exit Sub

        ReDim arr(-1)

        itemps = ParseNext(arr, stext, cbreak)

        If itemps > 0 Then
            ' Starts at index 1, so arr(0) from ParseNext is never logged. Parts that are empty
            ' after trimming are skipped.
            For i = 1 To arr.Length - 1
                citem = arr(i).Trim
                If citem.Length > 0 Then
                    GenerateEvent("ОБМЕН", citem)
                End If
            Next
        End If

    End Sub


    ''' <summary>
    ''' Enables one of the start form's timers by number, with intervals in milliseconds. Timer 1
    ''' also marks an exchange as running, and timer 3 also sets the key label colour.
    ''' </summary>
    Public Sub StartTimer(Optional ByVal itimer As Integer = 1)

        With IfrmStart
            Select Case itimer
                Case 1
                    .time_post.Interval = 1000
                    .time_post.Enabled = True
                    isStartExchange = True
                Case 2
                    .time_update.Interval = 1000
                    .time_update.Enabled = True
                Case 3
                    .time_k.Interval = 2000
                    .time_k.Enabled = True
                    .SetLbKeyColor(True)
            End Select

        End With
    End Sub

    ''' <summary>
    ''' Reverses StartTimer for the same number. Stopping timer 1 clears isStartExchange, so
    ''' StartSeans can start a new session.
    ''' </summary>
    Public Sub KillTimer(Optional ByVal itimer As Integer = 1)

        With IfrmStart
            Select Case itimer
                Case 1
                    .time_post.Enabled = False
                    isStartExchange = False
                Case 2
                    .time_update.Enabled = False
                Case 3
                    .time_k.Enabled = False
                    .SetLbKeyColor(False)

            End Select

        End With
    End Sub

    ''' <summary>
    ''' Compacts the database file through the JRO COM engine into a temporary file with a trailing
    ''' "~". It then moves the old file into the BACKUP folder and puts the compacted file in its
    ''' place. Returns True only if every step worked and the reconnect succeeds.
    ''' </summary>
    Public Function CompactBD(Optional ByVal isErrShow As Boolean = False) As Boolean
        Dim sFromDir As String
        Dim sToDir As String

        Dim bdName As String = db.dbName()
        Dim bdatName As String = bdName & "~"
        Dim bdBackName As String = db.GetCopyName

        Dim sdir As String = UnchkPath(pathData) & "\BACKUP\"

        Dim ok As Boolean = True

        Try

            Dim CP As String = ""

            If USE_ACE_ELSE_JET Then
                CP = "Provider=Microsoft Office 12.0 Access Database Engine OLE DB Provider;Data Source="
            Else
                CP = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source="
            End If

            Dim cmdJETcompact As Object = CreateObject("JRO.JetEngine")

            Dim oParams() As Object = New Object() {CP & pathData & bdName, CP & pathData & bdatName & ";Jet OLEDB:Engine Type=4"}

            ' The connection is closed and released, and a garbage collection is forced, so the
            ' file is no longer held open when the COM engine reads it.
            db.Close()

            db = Nothing

            GC.Collect()

            Application.DoEvents()

            ' CompactDatabase will not write over an existing target, so any leftover temporary
            ' file is deleted first.
            If System.IO.File.Exists(pathData & bdatName) Then System.IO.File.Delete(pathData & bdatName)

            cmdJETcompact.GetType.InvokeMember("CompactDatabase", System.Reflection.BindingFlags.InvokeMethod, Nothing, cmdJETcompact, oParams)
            If Runtime.InteropServices.Marshal.IsComObject(cmdJETcompact) Then Runtime.InteropServices.Marshal.ReleaseComObject(cmdJETcompact)

            ' Only one backup is kept; an earlier backup with the same copy name is replaced.
            If System.IO.File.Exists(sdir & bdBackName) Then System.IO.File.Delete(sdir & bdBackName)

            System.IO.File.Move(pathData & bdName, sdir & bdBackName)
            System.IO.File.Move(pathData & bdatName, pathData & bdName)

        Catch ex As Exception
            ok = False
            If isErrShow Then MessageBox.Show(GetCurrentMethod.ToString & ex.Message, L_ERR & " сжатия " & L_BAZA & "ы", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Try
        Finally
            ' Reconnects whether or not compaction worked. If an error came before the file moves,
            ' the original file is still in place and is reopened.
            db = New clsAccess()
            CompactBD = ok And db.Connect(pathData & bdName)
        End Try

    End Function


End Module

'''''''''''''''''''''''''''''''''''' КОНЕЦ
