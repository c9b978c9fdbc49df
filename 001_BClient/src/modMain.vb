' Main starts the client: it resolves paths, checks prerequisites and pending updates, logs a
' client in, loads options, tidies the database, registers the four function views and runs the
' start form. Auto mode is chosen when a client number and password are both present, and in that
' mode the interactive housekeeping and dialogs are skipped. The module-level fields hold the
' shared session state (current client, bank, options, filter, keys, database) that the rest of
' the program reads and that RefreshClient rebuilds on relogin. IsEndDataExchange ends an exchange
' session, either finishing an automatic run or offering an update, and the remaining helpers
' format values, build SQL date fragments through db and copy or move the database file.
Imports System.IO

Imports BClient.modString
Partial Module modMain

    Public USE_ACE_ELSE_JET As Boolean = False
    Public EMPTY_REQUEST_PLATD As String = L_ZPR + " "

    Public L_ALL_SCHET As String = "Все " + L_SH + "а"
    Public L_ALL_RSCHET As String = "Все" + L_RSH + "ные " + L_SH + "а"

    Public C_PASW_IS_MIXED As Int16 = 3
    Public C_PASW_LENGHT As Int32 = 18
    Public С_FOLDER_OLD_KEYS As String = "OLD"

    Public Const TIME_START_POST As Integer = 10 'время перед включением автопилота
    Public Const ITIMER_POST As Integer = 1 '1- таймер ладиться с сервером
    Public Const ITIMER_UPDATE As Integer = 2  '2 Таймер для проверки status.ini переноса информации на сервере (настройки клиента)
    Public Const ITIMER_KEYS As Integer = 3 '3 - таймер проверок ключей (если < 10 дней)
    ''' <summary>
    ''' Also appears as the day count in the first warning text of ib_warn_msg.
    ''' </summary>
    Public Const MAX_DATE_DIFF_KEYS As Long = 62 '=2 месяцам для разницы дат ЭЦП
    Private Const WARN_LIST_SIZE As Integer = 10 '10 типов ошибок

    ''' <summary>
    ''' These indexes select the matching entries of ib_warn and ib_warn_msg; only entries 0 to 2
    ''' have message text, and the other slots are empty strings.
    ''' </summary>
    Public Const WARN_DIFF_DATE_KEYS As Integer = 0
    Public Const WARN_PATH_KEYS As Integer = 1
    Public Const WARN_PATH_SKEYS As Integer = 2
    Private last_path As String = ""
    Private id_updater As Integer = 0

    ''' <summary>
    ''' Main overwrites this with opt.isAutoUpdate, and IsEndDataExchange clears it before checking,
    ''' so the update check runs at most once per session.
    ''' </summary>
    Private isChkUpdate As Boolean = True 'перед самым выходом из программы Проверку обновления одели - done!

    Private PARAM_AUTO As String = "/A" 'автоматическая загрузка файлов (ЛОКАЛЬНАЯ сеть - штатный режим)
    Private PARAM_PROXY_USER As String = "U"
    Private PARAM_PROXY_PSW As String = "W"
    Private PARAM_PROXY_ADDR As String = "X"
    Private PARAM_PROXY_PORT As String = "R"
    Private PARAM_VERSION As String = "V" 'параметр запуска программы для проверки VBase и соответствия

    Private spathRestore As String = ""

    Private fbanks As frmBank = Nothing
    Dim ib_warn(WARN_LIST_SIZE) As Boolean
    Dim ib_warn_msg() As String = New String(WARN_LIST_SIZE - 1) {"Даты создания " + L_KEY + "ей " + L_ECP + " для " + L_PODP + "и " + L_MSG + "ий, " +
                                                                  " различаются более чем на " & MAX_DATE_DIFF_KEYS & " дня",
                                                                  L_KEY + "и " + L_ECP + " для " + L_PODP + "и " + L_MSG + "ий, должны находится на " + L_FLASH + "ом " + L_DISK + "е",
                                                                  L_KEY + "и " + L_ECP + " для " + L_PODP + "и " + L_DOC + "ов, должны находится на " + L_FLASH + "ом " + L_DISK + "е",
                                                                  "", "", "", "", "", "", ""}

    Public db As clsAccess 'DBase
    Public CFunctions As New colFunction   'список функций плюс Форм? 
    Public ClientUS As New clsClient 'Текущий(!) клиент
    Public ClientCount As Short = 0
    Public BankUS As New clsBank
    Public Keys As colKey = Nothing
    Public CQues As New colQue
    Public GB_TYPE_Request As New colTypeRequest
    Public opt As New clsOptions
    Public cFILTER As New clsFilter   'фильтр для показа и работы с клиентом

    Public G_Selected As Boolean = False
    Public G_Str_Selected As String = ""
    Public G_ID_Selected As String = CStr(-1)

    Public pathWork As String = "", pathData As String = "", myFname As String = ""
    Public IfrmStart As frmStart
    Public cJob As clsJob 'одна задача в экспорт данных
    'рассылки
    Public AUTO_PILOT_LAST_TIME As DateTime = #1/1/1000#
    Public BANK_LAST_TIME As DateTime = #1/1/1000#
    '
    Public flagModeIsAuto As Boolean = False
    '
    Public autoNumClient As Integer = -1
    Public autoNameExportFile As String = ""

    ''' <summary>
    ''' Main switches to auto mode only when this is non-empty and autoNumClient is positive.
    ''' </summary>
    Private psw As String = ""
    '
    Public isStartExchange As Boolean = False
    Public cnt_timer As Integer = 0
    Public cnt_seans As Integer = 0
    Public cntEvents As Integer = 0
    Public isWorkedInMessage As Boolean = False
    Public listTempFiles As New List(Of String)
    '
    Public SendRQ As New clsO
    Public isBaseRestore As Boolean = False
    Public myFInfo As FileVersionInfo
    '
    Public sMac As String
    Public hshComp As String
    Public hiddenTx As String = "// "

    Public isDebugMode As Boolean = False '"DEBUG" - via command line
    Public iAutoModePeriod As Integer = 1

    Private mLockObj As New Object

    Private bFlagTimeDog As Boolean = False

    Sub Main()
        Dim myMsgLastUnload As String = "Дальнейшая работа программы невозможна!"
        DefPathData()
        ' DefPathData must run first because the check and the directory change below rely on the
        ' paths it sets.
        If Not chkBoxes() Then
            MessageBox.Show(myMsgLastUnload, Uword(L_MSG) + "ие", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        ' Makes relative file names resolve against the work folder for the rest of the run.
        Directory.SetCurrentDirectory(pathWork)
        Dim isLoggedIn As Boolean
        GetParams()
        'проверяем обновление(если было)
        If isUpdate(False) Then
            CreateProcessNoWait(pathWork & My.Application.Info.AssemblyName & ".exe", "", "")
            Exit Sub
        End If
        'если были определены параметры для автоматического входа, то сначала проверяем, что эти настройки подходят для входа

        If autoNumClient > 0 And psw.Length > 0 Then
            flagModeIsAuto = True
#If Not DEBUG Then
        isDebugMode = False
#End If
        End If

        Zlib_Initialize()
        ' At most two login attempts. When TryEnter(i) fails, the second index is tried. The first
        ' success ends the loop. If both fail, isLoggedIn stays False and the program ends.
        For i As Int16 = 0 To 1
            If Not TryEnter(i) Then Continue For
            If flagModeIsAuto Then
                ' Auto mode passes the id from GetClientPasswordAuto straight to GetFromDB, while
                ' the interactive path loads the client only when the dialog returns a positive
                ' id.
                isLoggedIn = ClientUS.GetFromDB(GetClientPasswordAuto(autoNumClient, psw))
            Else
                Dim iIDCld As Integer
                iIDCld = GetClientPassword("", "")
                If iIDCld > 0 Then isLoggedIn = ClientUS.GetFromDB(iIDCld)
            End If
            ' Reached after any successful TryEnter, so a failed password step does not fall back
            ' to the other index.
            Exit For
        Next
        If Not isLoggedIn Then
            ' In auto mode a failed login ends the program silently, without a dialog.
            If Not flagModeIsAuto Then MessageBox.Show("Данные не загружены, " + CRLF + myMsgLastUnload,
                                        Uword(L_MSG) + "ие", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        'ТОЛЬКО 1 раз   

        BankUS.GetFromDB("045773756", "BIC")
        ' The bank has just been loaded by a fixed code on its BIC field; if its name contains the
        ' marker text it is renamed and saved, and any error here is ignored so startup continues.
        Try
            If BankUS.Name.Contains("АКБ") Then
                BankUS.Name = "БАНК ОБРАЗЕЦ (АО)"
                BankUS.ToDB(False)
            End If

        Catch ex As Exception

        End Try

        If Not opt.LoadOptions() Then opt.ForceSave() 'чтобы хоть какое-то но работало в режиме АВТО и поставили любые обменные "ЭТАЛОННЫЕ" значения...

        ' Housekeeping (log trimming, message deletion, backups) runs only in interactive mode.
        If Not flagModeIsAuto Then DBStart()

        ' Checked after DBStart because CopyBD closes and reconnects the database during a backup.
        If Not db.IsConnected Then
            MessageBox.Show("Аварийное завершение программы!", Uword(L_MSG) + "ие", MessageBoxButtons.OK, MessageBoxIcon.Stop)
            Exit Sub
        End If

        sMac = fromWMI()

        ' Combines the MAC string, user name and computer name into one 32-bit hash, then stores
        ' it in hex as hshComp.
        Dim sNum As Int32 = (sMac + Environment.GetEnvironmentVariable("USERname") + Environment.GetEnvironmentVariable("COMPUTERNAME")).GetHashCode
        hshComp = Hex(sNum.ToString)

        Dim cEv As String = "СТАРТ"
        Dim cNote As String = "запуск версии " + Application.ProductVersion + ", " + Environment.GetEnvironmentVariable("USERname") + "@" + Environment.GetEnvironmentVariable("COMPUTERNAME") + "-" + sMac
        GenerateEvent(cEv, cNote)

        GB_TYPE_Request.GetFromDB(MESSAGE_INOUT.mGB_OUT, Nothing)

        cFILTER.FilterInitDates()
        '
        With CFunctions
            ' The fourth argument numbers the functions 0 to 3, and the loop below reads them back
            ' by those numbers; only payment documents and messages get a form here.
            .Add(Uword(L_DOC) + "ы", Uword(L_PLAT) + "ные " + L_DOC + "ы", ClientCommonFunctions.funplatd, 0, 13)
            .Add(Uword(L_SH) + "а", "Информация о " + L_SH + "ах", ClientCommonFunctions.funSchet, 1, 17)
            .Add(Uword(L_MSG) + "ия", L_ZPR + "ы, " + L_MSG + "ия", ClientCommonFunctions.funMess, 2, 18)
            .Add("События", "Протоколы событий", ClientCommonFunctions.funEvent, 3, 19)
            With .Item(ClientCommonFunctions.funplatd)
                .FuncObject = New colPlatd
                ' Payment documents and accounts both start filtered by the account saved in the
                ' options.
                .FuncObject.sNSCH = opt.ComFilterSchet
                .FuncForm = New frmPlatDoc
            End With
            With .Item(ClientCommonFunctions.funSchet)
                .FuncObject = New colSchet
                .FuncObject.sNSCH = opt.ComFilterSchet
            End With
            .Item(ClientCommonFunctions.funMess).FuncObject = New colMessage
            .Item(ClientCommonFunctions.funMess).FuncForm = New frmMessage
            .Item(ClientCommonFunctions.funEvent).FuncObject = New colEvent
            .SetArrayPopupMenus()
        End With
        IfrmStart = New frmStart
        '
        Dim ind As Int16
        For ind = 0 To 3
            Dim cFunc As clsFunction = CFunctions.Item(ind)
            If flagModeIsAuto Then
                ' Auto mode looks back iAutoModePeriod days: with the default 1 and today the
                ' 10th, DateBegin is the 9th; interactive mode uses the filter's start date
                ' instead.
                cFunc.FuncObject.DateBegin = Date.Today.AddDays(-iAutoModePeriod)
            Else
                cFunc.FuncObject.DateBegin = cFILTER.fDateBegin
            End If
            cFunc.ListFields = New colListField
            cFunc.setfView(IfrmStart)
            If isBaseRestore Then
                ' After a restore, column widths are recalculated from the list view width instead
                ' of being read from the database.
                cFunc.ListFields.ResizeWidth_1(ind, IfrmStart.lv.Width)
            Else
                cFunc.ListFields.GetFromDB(ind)
            End If
        Next
        '
        If isBaseRestore Then
            ' Settings saved with the backup are imported from the restore folder.
            ImportINI(spathRestore & "Client.INI")
        End If

        ' Must follow the creation of IfrmStart because RefreshClient calls IfrmStart.isStart.
        RefreshClient()
        '
        isChkUpdate = opt.isAutoUpdate

        db.ReCreateInxOnSPlatd()

        ' Blocks until the start form closes; when it returns, Main ends.
        Application.Run(IfrmStart)

    End Sub

    ''' <summary>
    ''' Collects the event codes whose protocol option is switched off, plus the client-login code
    ''' in every case, and hands them to the event collection's SetFilter; any error leaves the
    ''' filter unchanged.
    ''' </summary>
    Public Sub SetFilterEvents()
        Dim sLstFilterEv As New List(Of String)
        Try
            If Not opt.ProtocolStart Then
                sLstFilterEv.Add("СТАРТ")
                sLstFilterEv.Add("СТОП")
            End If
            If Not opt.ProtocolConnect Then sLstFilterEv.Add("ОБМЕН")
            If Not opt.ProtocolRecSendFiles Then sLstFilterEv.Add("ВХ")
            If Not opt.ProtocolINNMessage Then sLstFilterEv.Add("СТАТ")
            sLstFilterEv.Add("КЛИЕН")

            Dim str(sLstFilterEv.Count) As String
            sLstFilterEv.CopyTo(str)
            DirectCast(CFunctions(ClientCommonFunctions.funEvent).FuncObject, colEvent).SetFilter(str)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds per-session state: a fresh key collection, a login event, reset filter and form,
    ''' and a new request object. On relogin the old options are closed with isExit and reloaded
    ''' first, so SetFilterEvents reads the new protocol settings.
    ''' </summary>
    Public Sub RefreshClient(Optional ByVal isRelogin As Boolean = False)
        Keys = New colKey

        GenerateEvent("КЛИЕН", "Вход: код клиента=" + ClientUS.ClientCodePred.ToString + ", id=" + ClientUS.idClient.ToString)
        If isRelogin Then
            opt.isExit()
            opt = New clsOptions
            opt.LoadOptions()
        End If
        '
        cFILTER.ResetFilter()
        '
        IfrmStart.isStart(isRelogin)
        SetFilterEvents()
        SendRQ = New clsO
    End Sub

    ''' <summary>
    ''' Clears the exchange flag first. In auto mode the export runs and the start form is closed,
    ''' which ends Application.Run and so the program.
    ''' </summary>
    Public Sub IsEndDataExchange()
        '
        isStartExchange = False
        '
        If flagModeIsAuto Then
            IfrmStart.StartExportFunc()
            IfrmStart.Close()
            Exit Sub
        End If
        '
        If Not ((CQues.Count > 0) And opt.MessageConfirm) AndAlso isChkUpdate Then
            isChkUpdate = False
            If Not ClientUS.ChkDtUpd() Then
                MessageBox.Show("Старт программы обновления.", "Внимание !", MessageBoxButtons.OK, MessageBoxIcon.Information)
                StartUpdater()
            End If
        End If
        '
        If Not fbanks Is Nothing Then fbanks.f_update()
    End Sub


    Public Function ClearMemoryKeys() As Boolean
        Keys.RemoveALL()
    End Function

    ''' <summary>
    ''' Startup housekeeping for the current client; any exception skips the remaining steps
    ''' silently.
    ''' </summary>
    Public Sub DBStart()
        Try
            With opt

                Dim sExprDt As String = "", sWhere As String
                ' Events older than ProtocolDaysSave days are deleted only after BackupEvents
                ' reports success: with 30 days the cutoff is today minus 30.
                If .ProtocolDaysSave > 0 Then
                    sExprDt = ""
                    sWhere = "eventdtime<" + DateTimeSQL(Today.AddDays(-.ProtocolDaysSave))
                    If BackupEvents(sExprDt, sWhere) Then
                        sExprDt = "delete from events where  idcln=" + ClientUS.idClient.ToString + " AND " + sWhere
                        db.dbExec(sExprDt)
                    Else
                        If File.Exists(sExprDt) Then File.Delete(sExprDt)
                    End If
                End If
                If .MessageDeleteDays > 0 Then

                    ' The statement ends with an opening quote, so each call below appends one
                    ' message-type letter and the closing quote; only outgoing messages of this
                    ' client older than the cutoff are deleted.
                    sExprDt = "delete from message where dattime < " + DateTimeSQL(Today.AddDays(-.MessageDeleteDays)) +
                        " and idcln = " + CStr(ClientUS.idClient) + " and inout = " + CStr(MESSAGE_INOUT.mGB_OUT) + " and mestype = '"


                    If .MessageDeletePlatd Then db.dbExec(sExprDt + "Д'")  'платежку

                    If .MessageDeleteSchet Then db.dbExec(sExprDt + "В'") 'счет

                    If .MessageDeleteBanks Then db.dbExec(sExprDt + "Б'")   'бик
                    If .MessageDeleteCurs Then db.dbExec(sExprDt + "К'")   'курсы

                End If

                ' A new backup is made when no file named by GetCopyName exists yet, or when that
                ' file is more than ComDayCopyBD days old: with 7 days, an 8-day-old copy triggers
                ' a fresh one.
                If .ComDayCopyBD > 0 Then
                    Dim fDst As String = UnchkPath(pathData) + "\BACKUP\"
                    Dim fNam As String = db.GetCopyName()
                    Dim isFl As Boolean = Not File.Exists(fDst + fNam)
                    If Not isFl Then
                        isFl = DateDiff("d", FileDateTime(fDst + fNam), Now) > .ComDayCopyBD
                    End If
                    If isFl Then CopyBD("", False)
                End If
            End With
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The database is closed before copying so the file can be read, and Finally reconnects it
    ''' even when the copy throws. Success is judged by the copy existing afterwards, and an
    ''' existing copy of the same name is overwritten.
    ''' </summary>
    Public Function CopyBD(Optional ByVal copyName As String = "", Optional ByVal isShow As Boolean = False) As Boolean
        Dim frFull As String = pathData + db.dbName, isOk As Boolean = False
        Try
            If (copyName.Trim.Length = 0) Then copyName = db.GetCopyName

            db.Close()
            Dim frTo As String = UnchkPath(pathData) + "\BACKUP\"
            Try
                File.Copy(frFull, frTo + copyName, True)
            Finally
                db.Connect(frFull)
            End Try
            If File.Exists(frTo + copyName) Then
                GenerateEvent("копБД", "создана копия " + L_BAZA + "ы данных " + copyName)
                isOk = True
                If isShow Then MessageBox.Show("Копия " + L_BAZA + "ы данных создана!", Uword(L_MSG) + "ие", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            If isShow Then MessageBox.Show(ex.Message, L_ERR + " сжатия " + L_BAZA + "ы",
                                         MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return isOk
    End Function

    ''' <summary>
    ''' Asks for a folder and a confirmation, closes the database, drops the db reference and runs
    ''' GC.Collect and DoEvents before the move. db stays Nothing afterwards, so the program must
    ''' end after a move, as the confirmation text warns.
    ''' </summary>
    Public Function MoveBD() As Boolean
        Dim frFull As String
        Dim frTo As String
        Dim isOk As Boolean = False
        Try
            frFull = pathData + db.dbName
            frTo = GetFolderAPI("Введите каталог назначения", "")
            If Not String.IsNullOrEmpty(frTo) Then
                If MessageBox.Show("Внимание !" + CRLF + L_BAZA + "а данных будет перемещена в выбранный каталог - " & frTo + CRLF +
                                    "Программа после этого будет завершена." + CRLF + CRLF + "Выполнить?", "Подтверждение", MessageBoxButtons.YesNo,
                                    MessageBoxIcon.Question) = DialogResult.Yes Then
                    frTo = frTo & db.dbName
                    If db.Close() Then
                        db = Nothing
                        GC.Collect()
                        Application.DoEvents()
                        isOk = MoveFile(frFull, frTo, True)
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().ToString & " - " & ex.Message, L_ERR,
                                         MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return isOk
    End Function

    ''' <summary>
    ''' For payment documents the flag is inverted (True disables import, export, prepare and
    ''' filter), while for the other functions True enables the listed controls; controls not listed
    ''' are left as they are.
    ''' </summary>
    Public Sub SetToolBar(ByVal fNo As ClientCommonFunctions, ByVal flag As Boolean)
        With IfrmStart
            Select Case fNo
                Case ClientCommonFunctions.funEvent
                    .btnCreate.Enabled = flag
                    .btnPrint.Enabled = flag
                    .cmbSchet.Enabled = flag
                Case ClientCommonFunctions.funMess
                    .cmbSchet.Enabled = flag
                Case ClientCommonFunctions.funSchet
                    .btnCreate.Enabled = flag
                    .btnDelete.Enabled = flag
                Case ClientCommonFunctions.funplatd
                    .btnImport.Enabled = Not flag
                    .btnExport.Enabled = Not flag
                    .btnPrepare.Enabled = Not flag
                    .btnFilter.Enabled = Not flag

            End Select
        End With
    End Sub

    Public Function DateFormat(ByVal dt As DateTime) As String
        Return ShowDate(dt)
    End Function

    ''' <summary>
    ''' Any year before 2000, including the 1/1/1000 "never" value, shows as a single space.
    ''' </summary>
    Public Function ShowDate(ByVal dt As DateTime) As String
        If dt.Year < 2000 Then
            ShowDate = " "
        Else
            ShowDate = Format(dt, opt.ComDateFormat)
        End If
    End Function
    Public Function ShowCurrency(ByVal cu As Decimal, Optional ByVal WidthInChar As Int16 = 0) As String
        Dim iDif As Integer

        ' The group format is applied and any comma is then turned into a dot, so a culture with a
        ' comma decimal separator still prints a dot.
        ShowCurrency = Format(cu, "### ### ### ##0.00").Replace(",", ".")
        If WidthInChar > 0 Then
            iDif = Len(ShowCurrency)
            ' Pads on the left only: width 15 with a 12-character result prepends 3 spaces, and a
            ' wider result is left as is.
            If WidthInChar > iDif Then ShowCurrency = Space(WidthInChar - iDif) & ShowCurrency
        End If

    End Function

    Public Function DatePeriod(ByVal DateBegin As DateTime, ByVal DateEnd As DateTime) As String
        ' Equal dates give "за" with one date, otherwise "с ... по ..." with both.
        If DateBegin = DateEnd Then
            DatePeriod = "за " & DateFormat(DateBegin)
        Else
            DatePeriod = "с " & DateFormat(DateBegin) & " по " & DateFormat(DateEnd)
        End If
    End Function

    ''' <summary>
    ''' These wrappers delegate to db, so they need an assigned database object; the SQL form comes
    ''' from clsAccess.
    ''' </summary>
    Public Function DateSQL(ByVal dt As DateTime, Optional ByVal sparam As String = "operdate", Optional ByVal withTime As Boolean = False) As String
        DateSQL = db.Date_SQL(dt, sparam, withTime)
    End Function

    Public Function DateTimeSQL(ByVal dt As DateTime, Optional ByVal isSave As Boolean = False) As String
        DateTimeSQL = db.DateTime_SQL(dt, isSave)
    End Function

    Function DatesSQLWhere(ByVal DateBegin As DateTime, Optional ByVal DateEnd As DateTime = #1/1/1000#, Optional ByVal sparam As String = "operdate") As String
        ' The default DateEnd is the 1/1/1000 "never" value, which DatesSQL_Where receives
        ' unchanged; the result is padded with spaces for direct concatenation.
        DatesSQLWhere = " " & db.DatesSQL_Where(DateBegin, DateEnd, sparam) & " "
    End Function


    ''' <summary>
    ''' The mode is matched case-insensitively. DOCSTAT turns a document status into display text,
    ''' and VIDOP turns the document type into a two-digit operation code, with "09" for any other
    ''' type. An unknown mode or status returns an empty string.
    ''' </summary>
    Public Function GetFullStr(ByRef mTD As Object, ByRef what As String) As String
        GetFullStr = ""

        Select Case UCase(what)
            Case "DOCSTAT"
                Select Case mTD
                    Case G_STATUS_DOC.GB_D_SAVE : GetFullStr = LCase("Сохранен")
                    Case G_STATUS_DOC.GB_D_ERR : GetFullStr = L_ERR.Substring(0, 5).ToUpper + "И"
                    Case G_STATUS_DOC.GB_D_NO_ERR : GetFullStr = "Принят"
                    Case G_STATUS_DOC.GB_D_SIGN : GetFullStr = Uword(L_PODP) + "ан"
                    Case G_STATUS_DOC.GB_D_SENT : GetFullStr = "В почте"
                    Case G_STATUS_DOC.GB_D_KART : GetFullStr = "В картотеке"
                    Case G_STATUS_DOC.GB_D_RECEIVED : GetFullStr = UCase("Проведен")
                    Case G_STATUS_DOC.GB_D_RECEIVEDT : GetFullStr = "Проведен транзит"
                    Case G_STATUS_DOC.GB_D_RECEIVEDTY : GetFullStr = "Проведен транзит1"
                    Case G_STATUS_DOC.GB_D_CANCEL : GetFullStr = "В отзыве" 'в процессе отзыва
                End Select
            Case "VIDOP"
                Select Case getDocTypeID(mTD) 'VIDOP
                    Case DOCS_TYPES.DOC_PP : GetFullStr = "01" '-платежное поручение
                    Case DOCS_TYPES.DOC_T : GetFullStr = "02" '-требование
                    Case DOCS_TYPES.DOC_DC : GetFullStr = "03" '-договор комиссии
                    Case DOCS_TYPES.DOC_OB : GetFullStr = "04" '-объявление на взнос наличными
                    Case DOCS_TYPES.DOC_PT : GetFullStr = "05" '-платежное требование
                    Case DOCS_TYPES.DOC_IP : GetFullStr = "06" '-инкассовое поручение
                    Case DOCS_TYPES.DOC_RC : GetFullStr = "07" '-расчетный чек
                    Case DOCS_TYPES.DOC_PO : GetFullStr = "16" '-поручение по валютообменной операции
                    Case DOCS_TYPES.DOC_BO : GetFullStr = "17"
                    Case Else : GetFullStr = "09" '-иные
                End Select
        End Select
    End Function

    ''' <summary>
    ''' Builds the allowed set from digits, Latin letters, character codes 192 to 255 in the ANSI
    ''' code page and fixed punctuation, with extra symbols when withDopSymb is True. It returns the
    ''' input with every other character removed.
    ''' </summary>
    Public Function CheckTrueSymbols(ByRef sin As String, ByRef sErr As String, Optional ByVal withDopSymb As Boolean = True) As String
        Dim i As Int32

        Dim sAllSymb As String = ""
        '0..9
        For i = 48 To 57 : sAllSymb = sAllSymb & Chr(i) : Next
        'A..Z
        For i = 65 To 90 : sAllSymb = sAllSymb & Chr(i) : Next
        'a..z
        For i = 97 To 122 : sAllSymb = sAllSymb & Chr(i) : Next
        'а..я
        For i = 192 To 255 : sAllSymb = sAllSymb & Chr(i) : Next
        sAllSymb = sAllSymb & " ,.;№Ёё-"
        If withDopSymb Then sAllSymb = sAllSymb & "()_=:%/!+#@'*&${" & Chr(34) & "}[]"
        Dim sa As String, sret As String
        sErr = ""
        sret = ""
        For i = 1 To Len(sin)
            sa = Mid(sin, i, 1)
            Dim iac As Int16 = Asc(sa)
            ' Control characters below code 32 are always rejected. Each rejection adds its
            ' 1-based position and code to sErr: for "A" + tab + "B" the result is "AB" and sErr
            ' reports position 2 with code 9.
            If iac < 32 Or InStr(1, sAllSymb, sa) < 1 Then
                sErr = sErr & " в позиции #" & i & " символ " & sa & " (код=" & iac & ")" & vbCrLf
            Else
                sret = sret + sa
            End If
        Next
        CheckTrueSymbols = sret
    End Function

End Module
