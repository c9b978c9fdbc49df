' Runs one TCP session in which this client exchanges files with a server through short typed
' telegrams. It uploads the non-empty files it finds in the OUT folder, then lets the server push
' files into IN.TMP, and moves each one to IN once its length matches the announced size.
' StartSeans connects, starts an asynchronous receive and sends HELLO; the socket callbacks only
' set the flags bReceive, bSend and bClose. A 2 ms timer calls Work, which turns the next flag
' into a state code and passes it to the dispatcher Seans, and Seans hands it by phase to
' IsPhHello, IsPhSend, IsPhReady or IsPhReceive. Each handler sends the next telegram, rearms the
' timeout and returns an event code, which goes into mevent, and EventStarter raises the matching
' public event.
Imports System.IO
Imports System.Text
Imports System.Net
Imports System.Net.Sockets

Public Class clsClntPlus

    ''' <summary>
    ''' Holds the session's socket and receive buffer; StartSeans puts a new socket in it on each
    ''' connect, and ReceiveCallback gets it back as the asynchronous state.
    ''' </summary>
    Private so As StateObject = New StateObject()

    ''' <summary>
    ''' Describes the one file in transit, whether it is being sent or received; the single instance
    ''' fu is reused for every file, so each phase resets the fields it relies on. cur_poz and
    ''' last_poz are 1-based: position 1 is the first byte of the file.
    ''' </summary>
    Private Class FileUnit
        Public flOpen As Boolean    'файл наоткрыт
        Public flMove As Boolean    'выполнена проерка на существование файла
        Public flDuble As Boolean
        Public Numfile As Integer
        Public name As String       'имя файла
        Public exclude As String    'имя не передаваемого файла
        Public cur_poz As Integer   'текущая позиция чтения
        Public last_poz As Integer  'последняя позиция чтения
        Public cnFineSend As Integer    'кол-во успешных посылок
        Public cnAllSend As Integer     'кол-во посылок
        Public numOpenRetry As Integer
        Public numReadRetry As Integer
        Public numSendRetry As Integer
        Public numReadReceive As Integer
        Public numStartData As Integer
        Public buf_len As Integer   'размер буфера для чтения
        Public cntBlocks As Integer
        Public bcc As Integer
        Public filebuff As Byte()
        Public size As Long
        Public currSize As Long     'текущий размер сохраняемого файла
        Public idxFileBuff As Integer
        Public cntReceive As Integer    'кол-во принятых фрагментов
        Public cntSave As Integer
        Public spath As String
        Public cntErrBloks As Integer
        Public bufread() As Byte
        Public feof As Boolean
        Public fi As FileInfo
        Public fs As System.IO.FileStream = Nothing
        Public br As System.IO.BinaryReader = Nothing
        Public bw As System.IO.BinaryWriter = Nothing
    End Class

    ''' <summary>
    ''' The last decoded incoming telegram: its type byte, its client number, its unmasked text and
    ''' the check byte computed over it.
    ''' </summary>
    Private Class Tlg
        Public typ As Byte
        Public num_client As Integer
        Public s_tlg As String
        Public bcc As Byte
    End Class

    ''' <summary>
    ''' buffer(BUFFER_SIZE) gives an upper bound of 1024, so the array holds 1025 bytes, while each
    ''' receive asks for at most 1024 of them.
    ''' </summary>
    Public Class StateObject

        ' Client socket.
        Public workSocket As Socket = Nothing

        ' Size of receive buffer.
        Public Const BUFFER_SIZE As Integer = 1024

        ' Receive buffer.
        Public buffer(BUFFER_SIZE) As Byte

        ' Received data string.
        Public sb As New StringBuilder

    End Class

    ''' <summary>
    ''' Ticks every 2 ms once StartTime has run; countTime holds the ticks left in the current
    ''' timeout.
    ''' </summary>
    Private WithEvents evTimer As New System.Timers.Timer
    Dim sError As String = ""
    Dim coderror As Int32 = 0
    ''' <summary>
    ''' Event code for EventStarter: 2 connect, 4 close, 5 file sent, 7 or 16 file received, 9
    ''' error, and 10 to 13 for errors opening, reading, writing or deleting a file; any other value
    ''' raises nothing.
    ''' </summary>
    Dim mevent As Int32  'событие для формирования события !
    ''' <summary>
    ''' Session phase dispatched by Seans: 0 means the session has ended, and the other values are
    ''' PHASE_HELLO, PHASE_READY, PHASE_SEND, PHASE_RECEIVE and PHASE_BYE.
    ''' </summary>
    Dim phase As Int32
    ''' <summary>
    ''' Upload sub-state: 6 looks for a file, 4 means STARTDATA was sent and READYRECEIVE is
    ''' awaited, 3 means a middle block was sent, and 5 means the closing E block was sent.
    ''' </summary>
    Dim phase_Sender As Int32
    ''' <summary>
    ''' 4 while the first block of a download is still awaited, 7 once blocks are arriving.
    ''' </summary>
    Dim phaseReceive As Int32
    Dim ievent As Int32
    ''' <summary>
    ''' State from CheckStatSocket: 1 telegram received, 2 send completed, 3 socket closed, 4 error
    ''' flag, 0 nothing new; Work sets 5 for a timeout.
    ''' </summary>
    Dim curState As Int32
    ''' <summary>
    ''' Ticks left before the current timeout; it is set by StartTime and counted down by
    ''' evTimer_Elapsed.
    ''' </summary>
    Dim countTime As Int32
    ''' <summary>
    ''' Flags set by the socket callbacks and consumed one per tick by CheckStatSocket. bClose
    ''' starts True, so the client counts as closed until StartSeans clears it.
    ''' </summary>
    Dim bReceive As Boolean = False
    Dim bSend As Boolean = False
    Dim bClose As Boolean = True
    Dim bError As Boolean = False
    Dim bStartSend As Boolean = False

    Public Event IsConnect(ip As String, port As Int32)
    Public Event isClose(flOK As Boolean, cntSend As Int32, cntReceive As Int32)
    Public Event IsFileSend(name As String, size As Int32)
    Public Event IsFileSendProgress(name As String, cursize As Int32, size As Int32)
    Public Event IsFileReceive(name As String, size As Int32)
    Public Event IsFileReceiveProgress(name As String, cursize As Int32, size As Int32)

    Public Event IsErrorOpenFile(name As String, coderror As Int32, strerror As String)
    Public Event IsErrorReadFile(name As String, coderror As Int32, strerror As String)
    Public Event IsErrorWriteFile(name As String, coderror As Int32, strerror As String)
    Public Event IsErrorDeleteFile(name As String, coderror As Int32, strerror As String)
    Public Event IsError(coderror As Int32, strerror As String)

    ''' <summary>
    ''' The file unit shared by every phase handler for the file currently being sent or received.
    ''' </summary>
    Dim fu As New FileUnit
    Dim strPathClient As String
    ''' <summary>
    ''' Received data is appended to a file of the same name here, and the file is moved to
    ''' strPathInput only when it is complete.
    ''' </summary>
    Dim strPathTempInput As String
    Dim strPathInput As String
    Dim strPathOutput As String
    Dim ServerIP As String
    Dim ServerPort As Int32
    Dim ipeServer As IPEndPoint
    Dim sProgVersion As String
    Dim sModuleVersion As String
    Dim cntSendFile As Int32 = 0
    Dim cntReceiveFile As Int32 = 0


    Dim str_out As String = ""
    ''' <summary>
    ''' The last packed telegram; SendToLine hands the whole array to BeginSend.
    ''' </summary>
    Dim buf_output() As Byte
    Dim buf_input() As Byte
    Dim cnt_input As Int32 = 0   ' bytes of a telegram gathered in buf_input so far
    Dim TlgInput As New Tlg
    ''' <summary>
    ''' Type of the last received telegram, or TYP_ERR when it failed to decode.
    ''' </summary>
    Dim id_typ As Byte
    Dim ID_Client As Int32
    Dim Len_Data As Int32
    ''' <summary>
    ''' Write-behind buffer for received blocks; GetStartPosFile sizes it for each file and
    ''' SaveBlockData flushes it to IN.TMP.
    ''' </summary>
    Dim buf_save() As Byte
    Private m_fDebug As Boolean = True


    ''' <summary>
    ''' Client number taken from the last telegram; IsID_OK compares it with ID_Client.
    ''' </summary>
    Dim ID_Telegramm As Int32
    Dim SckErrCode As SocketError = Nothing


    ''' <summary>
    ''' Set by StopTimer so that the tick handler does not re-enable the timer after the Work call
    ''' that is under way.
    ''' </summary>
    Private isTimerStop As Boolean = True

    ''' <summary>
    ''' Stores the server address and builds the three working folders by appending IN, IN.TMP and
    ''' OUT straight to spath, so spath must already end with a separator (chkPath can add one). A
    ''' missing folder raises IsError but the method still returns True. Because bClose is True
    ''' outside a session, each such error is also followed by isClose. An unparsable IP, or any
    ''' other exception, makes it return False.
    ''' </summary>
    Public Function SetParam(ByVal ip As String, port As Int32, NumClient As Int32, ByVal spath As String, Optional sversion As String = "") As Boolean
        Dim bret As Boolean
        Dim strError As String = "Отсутствует каталог - "

        bret = False
        sError = ""
        Try
            ipeServer = New IPEndPoint(IPAddress.Parse(ip), port)
            ServerIP = ip
            ServerPort = port
            ID_Client = NumClient
            strPathClient = spath
            strPathInput = strPathClient + "IN" + Path.DirectorySeparatorChar
            strPathTempInput = strPathClient + "IN.TMP" + Path.DirectorySeparatorChar
            strPathOutput = strPathClient + "OUT" + Path.DirectorySeparatorChar
            If sversion.Length > 0 Then
                ' A version longer than 30 characters is cut: 45 characters keep the first 30.
                sProgVersion = sversion.Substring(0, IIf(sversion.Length > 30, 30, sversion.Length))
            Else
                sProgVersion = New StringBuilder(" ", 30).ToString
            End If

            coderror = 10000
            ' Each missing folder is reported separately through mevent 9, with the folder path in
            ' the message.
            If Not Directory.Exists(strPathInput) Then
                sError = strError + strPathInput
                mevent = 9
                EventStarter()
            End If
            If Not Directory.Exists(strPathTempInput) Then
                sError = strError + strPathTempInput
                mevent = 9
                EventStarter()
            End If
            If Not Directory.Exists(strPathOutput) Then
                sError = strError + strPathOutput
                mevent = 9
                EventStarter()
            End If
            coderror = 0
            Return True
        Catch ex As Exception
            DebugLog("[SetParam]: " + ex.Message)
            sError = ex.Message
            coderror = 1
            mevent = 9
            EventStarter()
        End Try
        Return bret
    End Function

    ''' <summary>
    ''' Reports whether a session is open: bClose is cleared by StartSeans and set by CloseSeans, or
    ''' by ReceiveCallback when the server closes the connection.
    ''' </summary>
    Public Function Connect() As Boolean
        Return Not bClose
    End Function

    ''' <summary>
    ''' Stops the timer and closes any earlier socket, then connects synchronously and starts the
    ''' receive loop. Seans(True) sets PHASE_HELLO with a 5 second timeout and returns 2, which
    ''' EventStarter raises as IsConnect before HELLO goes out. Only SocketException is caught here;
    ''' the result is True once the connect has succeeded.
    ''' </summary>
    Public Function StartSeans() As Boolean
        Dim bret As Boolean = False

        Try
            ' Without SetParam there is no server to connect to: IsError is raised with code 10001
            ' and False is returned.
            If ServerIP.Length < 1 Or ServerPort < 1 Then
                sError = "Не проинициализирован !"
                coderror = 10001
                mevent = 9
                EventStarter()
                Exit Function
            End If
            StopTimer()
            CloseSeans()
            bClose = False
            ' Reset so that part of a telegram left over from an earlier session is not joined to
            ' the new data.
            cnt_input = 0
            so.workSocket = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
            so.workSocket.Connect(ipeServer)
            bret = True
            ' Begin receiving the data from the server using the
            ' ReceiveCallback
            so.workSocket.BeginReceive(so.buffer, 0, StateObject.BUFFER_SIZE, 0, _
                                       AddressOf ReceiveCallback, so)

            mevent = Seans(True)
            EventStarter()
            SendHELLO()
            bClose = False
        Catch ex As SocketException
            DebugLog("[STartSeans]: " + ex.Message)
            bret = False
            sError = ex.Message
            coderror = ex.ErrorCode
            mevent = 9
            EventStarter()
        End Try
        Return bret
    End Function

    Private Sub ConnectCallback(ByVal ar As IAsyncResult)
        ' Retrieve the socket from the state object.
        Dim client As Socket = ar.AsyncState
        ' Complete the connection.
        client.EndConnect(ar)

        ReDim buf_input(5130)
        mevent = Seans(True)
        EventStarter()
        SendHELLO()
        bClose = False
    End Sub

    ''' <summary>
    ''' Completes an asynchronous send and sets bSend, which the next tick reports as state 2; the
    ''' phase handlers use that state to restart timeouts and to count sends.
    ''' </summary>
    Private Sub SendCallback(ByVal ar As IAsyncResult)
        Try
            ' Retrieve the socket from the state object.
            Dim client As Socket = ar.AsyncState

            ' Complete sending the data to the remote device.
            Dim bytesSent As Int32 = client.EndSend(ar)

            DebugLog("[SendCallback]: send_bytes=" + CStr(bytesSent) + ", Connected=" + so.workSocket.Connected.ToString() + ", sock_handle=" + so.workSocket.Handle.ToString())
            bSend = True
        Catch ex As Exception
            DebugLog("[SendCallback]: " + ex.Message)
        End Try
    End Sub


    Private Sub ReceiveCallback(ByVal ar As IAsyncResult)
        Try
            ' Retrieve the state object and the handler socket
            ' from the asynchronous state object.
            Dim state As StateObject = ar.AsyncState
            Dim handler As Socket = state.workSocket

            ' Read data from the client socket. 
            Dim bytesRead As Int32 = handler.EndReceive(ar)
            DebugLog("[ReceiveCallback]: input_bytes=" + CStr(bytesRead) + ", Connected=" + state.workSocket.Connected.ToString() + ", sock_handle=" + state.workSocket.Handle.ToString())

            ' Zero bytes means the server closed the connection: bClose is set, the receive is not
            ' issued again, and the next tick reports state 3.
            If bytesRead > 0 Then
                ' Cкопируем данные в получ.буфер
                ' A telegram may come in parts. They are gathered until the length in its header
                ' says it is whole: 9 header bytes, the text, the check byte and one byte more.
                If cnt_input = 0 Then ReDim buf_input(state.buffer.Length)
                ' buf_input is allocated only when a telegram starts, as 1025 bytes
                ' (state.buffer.Length), and each later part is copied behind the bytes already
                ' gathered.
                Array.Copy(state.buffer, 0, buf_input, cnt_input, bytesRead)
                cnt_input += bytesRead
                ' The length field at offset 5 is read only once 9 bytes are present. For example,
                ' a reply carrying 20 text characters is whole at 31 bytes. cnt_input is reset
                ' before decoding so that the next read starts a new telegram, and bReceive makes
                ' the next tick report state 1.
                If cnt_input >= 9 AndAlso cnt_input >= 11 + BitConverter.ToInt32(buf_input, 5) Then
                    cnt_input = 0
                    GetInputData()

                    bReceive = True
                End If
                ' Get the rest of the data.
                handler.BeginReceive(state.buffer, 0, StateObject.BUFFER_SIZE, 0, _
                             AddressOf ReceiveCallback, state)
            Else
                bClose = True
            End If
        Catch ex As Exception
            DebugLog("[ReceiveCallback]: " + ex.Message)
        End Try

    End Sub 'ReceiveCallback

    ''' <summary>
    ''' Ends the session as if the socket had closed. State 3 makes Seans save a download in
    ''' progress and call Terminator, whose 4 raises isClose; if phase is already 0, nothing is
    ''' raised.
    ''' </summary>
    Public Sub StopSeans()
        curState = 3
        mevent = Seans(False)
        EventStarter()
    End Sub

    ''' <summary>
    ''' Called on each timer tick. On timeout a closed socket stays 3 and any other state becomes 5.
    ''' A nonzero state goes to Seans and its returned code is raised; state 0 means nothing
    ''' happened, and the tick does nothing.
    ''' </summary>
    Private Sub Work(isTimeOut As Boolean)
        curState = CheckStatSocket()
        If isTimeOut Then
            curState = IIf(curState = 3, 3, 5)
        End If
        If curState Then
            mevent = Seans(False)
            EventStarter()
        End If
    End Sub


    'Таймер задания тайм-аута
    Private Sub StartTime(nsec As Single)
        Try
            ' A timeout of nsec seconds counted in 2 ms ticks, 500 per second nominally: 10 gives
            ' 5000 ticks and 0.1 gives 50. Each call replaces the remaining count, so every sent
            ' block or confirmation restarts the wait.
            countTime = 500 * nsec
            evTimer.Interval = 2
            evTimer.Enabled = True
            evTimer.Start()
            isTimerStop = False
        Catch ex As Exception
            DebugLog("[StartTime]: " + ex.Message)
        End Try
    End Sub

    Private Sub StopTimer()
        Try
            ' isTimerStop tells evTimer_Elapsed to leave the timer disabled after its current
            ' tick.
            evTimer.Stop()
            isTimerStop = True
        Catch ex As Exception
            DebugLog("[StopTimer]: " + ex.Message)
        End Try
    End Sub

    'изменяет строку ошибки
    Private Sub WriteError(ByVal s As String)
        ' Appends rather than replaces, so several messages from one step add up until
        ' EventStarter raises IsError and clears sError.
        sError = sError + s
        DebugLog("[WriteError]: sError=" + sError)
    End Sub

    'Обработка событий связанных с завершением передачи
    Private Sub EventStarter()
        ' Raises the public event for the code in mevent and keeps the per-session counts of sent
        ' and received files; isClose reports those counts and they are then zeroed.
        Dim strerror As String = ""

        Select Case mevent
            Case 2
                RaiseEvent IsConnect(ipeServer.Address.ToString, ipeServer.Port)
                cntSendFile = 0
                cntReceiveFile = 0
            Case 4
                RaiseEvent isClose(True, cntSendFile, cntReceiveFile)
                cntSendFile = 0
                cntReceiveFile = 0
            Case 5
                ' Reports fu's name and size, so it has to run before fu is filled for the next
                ' file.
                RaiseEvent IsFileSend(fu.name, fu.size)
                cntSendFile = cntSendFile + 1
            Case 7, 16
                RaiseEvent IsFileReceive(fu.name, fu.size)
                cntReceiveFile = cntReceiveFile + 1
            Case 9
                RaiseEvent IsError(coderror, sError)
                coderror = 0
                sError = ""
                ' When the socket is already closed, as it is after Terminator, the error is
                ' followed by isClose through a recursive call with code 4.
                If bClose = True Then
                    mevent = 4
                    EventStarter()
                End If
            Case 10
                RaiseEvent IsErrorOpenFile(fu.name, coderror, sError)
                coderror = 0
                sError = ""
            Case 11
                RaiseEvent IsErrorReadFile(fu.name, coderror, sError)
                coderror = 0
                sError = ""
            Case 12
                RaiseEvent IsErrorWriteFile(fu.name, coderror, sError)
                coderror = 0
                sError = ""
            Case 13
                RaiseEvent IsErrorDeleteFile(fu.name, coderror, sError)
                coderror = 0
                sError = ""
        End Select

    End Sub  'EventStarter

    'закрывает сокет
    Private Sub CloseSeans(Optional no_close As Boolean = False)
        ' Always marks the session closed; with no_close the socket is left untouched. Shutdown
        ' and Close run only on a connected socket, and a failure is kept in sError with code
        ' 20000 but is not raised here.
        bClose = True
        Try
            If Not so.workSocket Is Nothing Then
                If Not no_close Then
                    If so.workSocket.Connected Then
                        so.workSocket.Shutdown(SocketShutdown.Both)
                        so.workSocket.Close()
                    End If
                End If
            End If
        Catch ex As Exception
            sError = ex.Message
            coderror = 20000
            DebugLog("[CloseSeans]: " + ex.Message)
        End Try

    End Sub

    'Диспетчер - управляет передачей телеграмм !!!
    Private Function Seans(ByVal isStart As Boolean) As Int32

        ' Takes the state from Work and returns an event code for EventStarter: 2 on start, 4 when
        ' the session ends, 9 on errors, and otherwise whatever the phase handler returns.
        DebugLog("[Seans-IN]: isStart=" + isStart.ToString + ", phase=" + phase.ToString() + ", curState=" + curState.ToString() + ", idClient=" + ID_Client.ToString() + ", phase_Sender=" + phase_Sender.ToString())

        Seans = 0
        If isStart Then
            Seans = 2
            phase = PHASE_HELLO

            ' The server must answer HELLO within 5 seconds.
            StartTime(5)
        Else

            ' The socket is closed. A download first writes its buffered bytes to IN.TMP, then
            ' Terminator ends the session and its 4 raises isClose. If phase is already 0, the
            ' close was handled before and 0 is returned.
            If curState = 3 Then
                If (phase = PHASE_RECEIVE) Then
                    IsPhReceive()
                End If

                If phase = 0 Then Exit Function
                Seans = Terminator()

            Else

                Select Case phase
                    ' A state arriving after the session has ended terminates it again and returns
                    ' 9, and because bClose is set that also raises isClose.
                    Case 0  ' phase = 0 (Сеанс кончен)
                        Terminator()
                        Seans = 9

                    ' BYE was exchanged and its short wait is over: the session ends with 4, and
                    ' no_close means the socket is only marked closed here, not shut down.
                    Case PHASE_BYE
                        Seans = Terminator(True)

                    Case PHASE_HELLO
                        Seans = IsPhHello()

                    Case PHASE_READY
                        Seans = IsPhReady()

                    Case PHASE_SEND
                        Seans = IsPhSend()

                    Case PHASE_RECEIVE
                        Seans = IsPhReceive()

                End Select
                DebugLog("[Seans-OUT]: Seans=" + Seans.ToString() + ", idClient=" + ID_Client.ToString())
            End If
        End If

    End Function

    'Фаза ожидания подтверждения о наличии готовности Клиента к обмену
    Private Function IsPhHello() As Int32

        ' The reply to HELLO decides the session. READY starts the upload side with sub-state 6
        ' and an empty exclusion, BYE ends the session with the server's text as the error, and
        ' any other type is a protocol error. A send confirmation (state 2) just keeps waiting
        ' under the 5 second HELLO timeout.
        Select Case curState
            Case 1 'ЕСТЬ ОТВЕТ от Сервера (Серверу можно отправлять данные)
                If id_typ <> TYP_READY Then
                    If id_typ = TYP_BYE Then
                        WriteError(TlgInput.s_tlg)
                    Else
                        WriteError("Ошибка протокола обмена ")
                    End If

                    Terminator()
                    Return 9
                Else
                    phase = PHASE_SEND
                    phase_Sender = 6
                    fu.exclude = ""
                    Return IsPhSend()
                End If

            Case 5  ' Сервер не ответтил (КОНЕЦ)
                Terminator()
                WriteError("Вышло время ожидания данных! ")
                Return 9

            Case 2 ' Подтверждение посылки Серверу - продолжаем ожидать ответ 
        End Select

        Return 0
    End Function

    ''' <summary>
    ''' Runs the upload side. Sub-state 6 looks for the next file and either announces it with
    ''' STARTDATA or, when none is left, sends READY so the turn passes to the server. In the other
    ''' sub-states it reacts to the server: READYRECEIVE opens the file at the requested position,
    ''' OK moves to the next block or finishes the file, and a NAK resends the last block at half
    ''' size.
    ''' </summary>
    Private Function IsPhSend() As Int32
        Dim serr As String = ""

        IsPhSend = 0

        ' Sub-state 6 is entered with a short timer after a file is finished or skipped. When that
        ' timer runs out, Work passes state 5, which lands here whatever curState is, so the next
        ' file is looked for.
        If phase_Sender = 6 Then   'состояние ожидания - проверяем наличие отправляемых файлов
            If CheckMailToSend(fu, strPathOutput, fu.exclude, sError) Then
                phase_Sender = 4
                ' The counter starts at 3 and is decremented before it is checked, so at most two
                ' READYRECEIVE replies are acted on; the third ends the session.
                fu.numOpenRetry = 3
                StartTime(10)
                SendStartData()
                Exit Function
            End If

            'Отправляемых файлов нет
            StartTime(10)
            phase = PHASE_READY
            SendReady()

        Else  'Процесс передачи файла уже запущен

            Select Case curState
                Case 2  ' Подтверждение посылки Серверу

                    ' Counts completed sends since the file was opened; together with cnFineSend
                    ' it gives the success ratio that lets blocks grow back to 400 bytes.
                    fu.cnAllSend += 1

                    ' *** посылка прошла - продолжаем ждать ответа !

                    Select Case phase_Sender
                        ' Only block sends restart the 10 second wait; after STARTDATA, the timer
                        ' armed before it keeps running.
                        Case 3, 5
                            StartTime(10)
                    End Select

                Case 1

                    'проверяем номер Клиента в телеграмме
                    If IsID_OK() Then      'ID не совпадает
                        Terminator()
                        Return 9
                    End If

                    Select Case id_typ
                        Case TYP_READYRECEIVE
                            fu.numOpenRetry = fu.numOpenRetry - 1
                            If fu.numOpenRetry < 1 Then 'попытки открыть файл кончились
                                Terminator()
                                WriteError("Ошибка протокола обмена ")
                                Return 9
                            Else   'ещё есть попытки - пробуем
                                'проверим - нужна ли передача?
                                If Not SetStartPosFile() Then    'передачи нет !
                                    SendNAK()
                                    StartTime(10)
                                    phase_Sender = 4
                                    Exit Function
                                End If
                                If Not OpenSendFile(fu, serr) Then
                                    WriteError("Ошибка при отрытии файла " + fu.name + " для передачи: " + serr)
                                    ' 10 raises IsErrorOpenFile. The file is excluded, and after
                                    ' one second sub-state 6 looks for another file.
                                    IsPhSend = 10
                                    fu.exclude = fu.name
                                    phase_Sender = 6
                                    StartTime(1)
                                Else     'Файл открыли !
                                    ' Each file starts with 400-byte blocks and zeroed counters,
                                    ' whatever the previous file ended with.
                                    fu.buf_len = 400
                                    fu.cnFineSend = 0
                                    fu.cnAllSend = 0
                                    fu.numReadRetry = 4
                                    phase_Sender = 3  'начинаем чтение фрагмента
                                    IsPhSend = IsReadFile()
                                    Exit Function
                                End If
                            End If

                        Case TYP_OK
                            fu.cnFineSend = fu.cnFineSend + 1
                            ' For example, after a NAK halved the block to 200 bytes, 4 OK replies
                            ' out of 5 sends give 0.8, and blocks grow back to 400.
                            If fu.cnFineSend / fu.cnAllSend > 0.75 Then fu.buf_len = 400
                            Select Case phase_Sender
                                Case 5
                                    ' The closing E block was confirmed, so the file is deleted
                                    ' from OUT and 5 raises IsFileSend. If the delete fails,
                                    ' IsFileSend is raised here and 13 reports the delete error
                                    ' instead. Excluding the name keeps a file that could not be
                                    ' deleted from being offered again at once, and the 100 ms
                                    ' timer leads back to sub-state 6.
                                    IsPhSend = 5
                                    ' *** Все успешно передано удаляем файл *** 
                                    If Not TryKill(fu.spath + fu.name, serr) Then
                                        mevent = 5
                                        EventStarter()
                                        WriteError(serr)
                                        IsPhSend = 13
                                    End If
                                    fu.exclude = fu.name
                                    phase_Sender = 6
                                    StartTime(0.1)
                                Case 3
                                    ' A middle block was confirmed: read and send the next one.
                                    Return IsReadFile()
                                Case Else
                                    ' An OK while no block is outstanding moves the session to
                                    ' PHASE_BYE; 15 raises no event.
                                    phase = PHASE_BYE
                                    IsPhSend = 15
                                    Exit Function
                            End Select
                        Case TYP_ISERROR
                            Select Case phase_Sender
                                Case 3, 5
                                    ' A NAK rewinds to where the last block began and halves the
                                    ' block size. The Double result is rounded to even, so 400
                                    ' goes 200, 100, 50, 25, 12, 6, 3, 2, 1, 0. At 0,
                                    ' ReadNextFileBlock fails and the file is skipped with a read
                                    ' error.
                                    fu.cur_poz = fu.last_poz  'Загнием - последний фрагмент !
                                    fu.buf_len = fu.buf_len / 2
                                    Return IsReadFile()
                                Case Else
                                    phase = PHASE_BYE
                                    IsPhSend = 15
                            End Select
                            Exit Function
                        Case Else      'Ошибка протокола обмена
                            phase = PHASE_BYE
                            IsPhSend = 15
                            Exit Function
                    End Select

                ' No reply from the server to a STARTDATA or a block before the timeout ends the
                ' session.
                Case 5
                    Select Case phase_Sender
                        Case 3, 4, 5
                            Terminator()
                            WriteError("Вышло время ожидания данных! ")
                            IsPhSend = 9
                    End Select

                ' Any other state sends BYE and ends the session after a 1 second wait.
                Case Else
                    SendBye()
                    StartTime(1)
                    phase = PHASE_BYE
            End Select
        End If

    End Function

    'Проверки/Чтение блока данных 
    Private Function IsReadFile() As Int32
        ' Reads the next block at fu.cur_poz and sends it. More than 0 bytes goes out as a B block
        ' (sub-state 3); 0 means the end was reached, and the closing E block is sent (sub-state
        ' 5). -1 returns 11 for IsErrorReadFile, excludes the file and goes back to sub-state 6
        ' after a second. Example: a 1000-byte file at 400 bytes per block goes out as 400, 400
        ' and 200 bytes, then E.
        Dim serr As String = ""

        IsReadFile = 0
        Dim len_data As Int64 = ReadNextFileBlock(fu, serr)
        If len_data = -1 Then
            WriteError("Ошибка при передаче файла " + fu.name + " - " + serr)
            IsReadFile = 11
            fu.exclude = fu.name
            phase_Sender = 6
            StartTime(1)
        ElseIf len_data > 0 Then
            phase_Sender = 3
            SendBlockData(False)
            StartTime(10)
        Else
            phase_Sender = 5
            SendBlockData(True)
            StartTime(10)
        End If

    End Function

    'Фаза ожидания получения отправляемых данных от Клиента 
    Private Function IsPhReady() As Int32

        ' The turn is with the server. A STARTDATA announcement switches to PHASE_RECEIVE and is
        ' answered with READYRECEIVE, carrying the name and the position to start from. BYE is
        ' answered with BYE, and the session ends after a 1 second wait.
        IsPhReady = 0
        Select Case curState
            Case 2
                StartTime(10)
            Case 5
                IsPhReady = 9
                Terminator()
                WriteError("Вышло время ожидания данных! ")
            Case 1 'Прочли телеграмму !
                If IsID_OK() Then
                    IsPhReady = 9
                    Terminator()
                Else
                    Select Case id_typ 'Задача клиента

                        Case TYP_STARTDATA
                            Select Case GetStartPosFile()
                                Case -1
                                    ' The announcement was refused: a NAK asks again while
                                    ' numStartData stays above 0; otherwise the session ends with
                                    ' a protocol error.
                                    fu.numStartData = fu.numStartData - 1
                                    If fu.numStartData > 0 Then
                                        SendNAK()
                                        StartTime(10)
                                    Else
                                        IsPhReady = 9
                                        Terminator()
                                        WriteError("Ошибка протокола обмена , " + GetParamString())
                                    End If
                                    Exit Function
                                Case 0
                                    fu.flDuble = False
                                Case 1
                                    fu.flDuble = False
                                ' IN already holds this file at the announced size. flDuble makes
                                ' the blocks be acknowledged without being written, and 16 reports
                                ' the file at the end.
                                Case 2
                                    fu.flDuble = True
                            End Select
                            phase = PHASE_RECEIVE
                            phaseReceive = 4
                            ' Allows three NAK restarts before the first block arrives.
                            fu.numReadReceive = 3
                            SendReadyReceive()
                            StartTime(10)

                        Case TYP_BYE
                            SendBye()
                            StartTime(1)
                            phase = PHASE_BYE
                        Case Else
                            Terminator()
                            WriteError("Ошибка протокола обмена : id_typ=" + Str(id_typ) + ", " + GetParamString())
                            Return 9
                    End Select
                End If
        End Select

    End Function

    'Прием данных
    Private Function IsPhReceive() As Int32
        ' Handles the download side. Each B or E block is decoded, buffered and acknowledged with
        ' OK, or with NAK when decoding or writing fails. At the E block the file is moved to IN
        ' and 7 raises IsFileReceive (16 for a duplicate), and the session returns to PHASE_READY
        ' for the next announcement.
        Dim serr As String = ""
        Dim bret As Boolean

        IsPhReceive = 0

        ' Before the first block, each NAK from the server takes one of the three retries; once
        ' they are used up, the next call ends the session with a protocol error.
        If phaseReceive = 4 Then
            If fu.numReadReceive < 1 Then
                Terminator()
                WriteError("Ошибка протокола обмена ")
                Return 9
            End If
        End If

        Select Case curState
            Case 2
                Select Case phaseReceive
                    Case 7
                        StartTime(10)
                End Select
            Case 3
                fu.cntSave = 0  ' the last block is in buf_save already: only what it holds goes to IN.TMP
                SaveBlockData(True)
            Case 1 'Сеанс передан дальше !
                Select Case id_typ
                    Case TYP_BLOCK   'Принимаем блок данны
                        phaseReceive = 7
                        If GetBlockData() < 0 Then
                            bret = False
                        Else
                            bret = True
                            If SaveBlockData(False) = 0 Then
                                bret = True
                                If fu.feof = True Then
                                    ' *** КОНЕЦ ФАЙЛА ***
                                    If fu.flDuble Then
                                        bret = True
                                        IsPhReceive = 16
                                    Else
                                        ' MoveFile compares the IN.TMP length with the announced
                                        ' size; a failure gives 12 and a NAK.
                                        If MoveFile() = 0 Then
                                            bret = True
                                            ' *** Все успешно передано ***
                                            IsPhReceive = 7
                                        Else
                                            IsPhReceive = 12
                                            bret = False
                                        End If
                                    End If
                                    ' After the last block the server may announce another file,
                                    ' or say BYE.
                                    phase = PHASE_READY
                                End If
                            Else
                                IsPhReceive = 12
                                bret = False
                            End If
                        End If
                        If bret Then
                            SendOK()
                        Else
                            SendNAK()
                        End If
                        StartTime(10)
                    Case TYP_ISERROR
                        ' A NAK before any block has arrived starts over from byte 1: the partial
                        ' and complete copies are deleted, one retry is used, and READYRECEIVE is
                        ' sent again.
                        If phaseReceive = 4 Then
                            fu.cur_poz = 1
                            fu.numReadReceive = fu.numReadReceive - 1
                            TryKill(strPathTempInput + fu.name, serr)
                            TryKill(strPathInput + fu.name, serr)
                            SendReadyReceive()
                            StartTime(10)
                        End If
                    Case Else
                        phase = PHASE_BYE
                        IsPhReceive = 15
                        Exit Function
                End Select

            Case 5 'TIME_OVER
                Terminator()
                WriteError("Вышло время ожидания данных! ")
                IsPhReceive = 9

            Case Else
                SendBye()
                StartTime(1)
                phase = PHASE_BYE
        End Select

    End Function

    'прекращает взаимодействие 
    'закрывает файлы
    Private Function Terminator(Optional no_close As Boolean = False) As Int32
        ' Returns 4 for isClose, clears phase and phase_Sender, and closes the socket (with
        ' no_close it is only marked closed). It then stops the timer and closes a file that is
        ' still open. A close failure is logged, and the file handles are cleared in the Finally
        ' block either way.
        Terminator = 4
        phase = 0
        phase_Sender = 0
        CloseSeans(no_close)

        StopTimer()

        Try
            If fu.flOpen Then
                fu.flOpen = False
                fu.br.Close()
                fu.bw.Close()
                fu.fs.Close()
            End If
        Catch ex As Exception
            DebugLog("[Terminator]: " + ex.Message)
        Finally
            fu.br = Nothing
            fu.bw = Nothing
            fu.fs = Nothing
        End Try
    End Function

    'разбор принятой телеграммы
    Private Sub GetInputData()

        ' Decodes buf_input into TlgInput and copies the type and client number for the phase
        ' handlers; a failed checksum or decode sets TYP_ERR, which the phase handlers treat as an
        ' unexpected type.
        If UnPackBuf(buf_input) = True Then
            id_typ = TlgInput.typ   'тип телеграммы
            ID_Telegramm = TlgInput.num_client
            Len_Data = TlgInput.s_tlg.Length
        Else
            id_typ = TYP_ERR
        End If
        DebugLog("[GetInputData]: id_typ = " + id_typ.ToString() + ", num_client=" + ID_Telegramm.ToString() + ", data=((( " + Left(TlgInput.s_tlg, 25))

    End Sub

    'Подготавливает и отправляет телеграмму
    Private Sub StartSend(typ As Byte)
        ' Packs str_out with this client's own number and starts sending it.
        DebugLog("[StartSend]: typ=" + typ.ToString() + ", idClient=" + ID_Client.ToString() + ", data=((( " + Left(str_out, 20))
        PackBuf(typ, ID_Client, str_out)
        SendToLine()
    End Sub

    Private Sub SendToLine()

        ' A telegram goes out only on a connected socket; otherwise no send completes, and the
        ' phase waits until its timeout.
        If so.workSocket.Connected Then
            ' Begin sending the data to the remote device.
            so.workSocket.BeginSend(buf_output, 0, buf_output.Length, 0, _
                                         AddressOf SendCallback, so.workSocket)
        End If

    End Sub

    'упаковка телеграммы - кодирование
    Private Function PackBuf(ByVal typ As Byte, ByVal num_client As Int32, ByRef sin As String) As Byte
        ' Builds buf_output. Byte 0 is the type, bytes 1 to 4 the client number and bytes 5 to 8
        ' the text length, both in BitConverter's order. The masked text follows from byte 9 in
        ' code page 1251, and byte 9 + length holds the XOR of every earlier byte. ReDim makes the
        ' array one byte longer, so it ends in a zero byte and holds 11 + length bytes: an empty
        ' text gives 11 bytes with the check byte at index 9. The function returns the check byte.
        Dim i2 As Int32
        Dim s As String = Burn(sin, num_client)

        Dim ll As Int32 = Len(s)
        Dim le As Int32 = 9 + ll + 1
        ReDim buf_output(le)
        buf_output(0) = typ
        Dim bl() As Byte = BitConverter.GetBytes(num_client)
        bl.CopyTo(buf_output, 1)
        bl = BitConverter.GetBytes(ll)
        bl.CopyTo(buf_output, 5)
        ReDim bl(sin.Length)
        bl = System.Text.Encoding.GetEncoding(1251).GetBytes(s)
        bl.CopyTo(buf_output, 9)

        PackBuf = 0

        For i2 = 0 To le - 2
            PackBuf = PackBuf Xor buf_output(i2)
        Next i2
        buf_output(le - 1) = PackBuf
    End Function

    'Раскодирует телеграмму
    Private Function UnPackBuf(ByRef buf() As Byte) As Boolean
        ' Needs at least 11 bytes. The XOR runs over bytes 0 to 8 + length, so when the loop ends
        ' i is 9 + length, the index of the check byte, and the result says whether the two agree.
        ' The text is characters 10 to 9 + length of the whole buffer decoded in code page 1251
        ' (character 10 is byte 9), unmasked with the sender's client number.
        Dim Leng As Int32
        Dim i As Int32

        Try
            UnPackBuf = False
            If UBound(buf) < 10 Then Exit Function
            With TlgInput
                .typ = buf(0)
                .num_client = BitConverter.ToUInt32(buf, 1)
                Leng = BitConverter.ToUInt32(buf, 5)
                .bcc = 0
                For i = 0 To 9 + Leng + 1 - 2
                    .bcc = .bcc Xor buf(i)
                Next i
                UnPackBuf = (.bcc = buf(i))
                ' *** Получаем строку телеграммы *** 
                Dim s_tlg As String
                s_tlg = System.Text.Encoding.GetEncoding(1251).GetString(buf)
                .s_tlg = Burn(Mid(s_tlg, 10, Leng), .num_client)
            End With
        Catch ex As Exception
            WriteError("[UnPackBuf:] Неверный тип данных ")
            DebugLog("[UnPackBuf]: " + ex.Message)
            Exit Function
        End Try

    End Function

    'Кодирование строки
    Private Function Burn(ByRef sin As String, ByVal num As Int32) As String
        ' Each character code is XORed with getN(num + k), where k runs from 1 to 10 and then
        ' starts again. Applying Burn twice with the same num therefore gives back the text. With
        ' num 5, the first and the eleventh characters both use getN(6).
        Dim i As Int32
        Dim s As String = ""
        Dim [cChar] As Byte
        Dim cntN As Int32 = 0

        For i = 1 To Len(sin)
            cntN = cntN + 1
            If cntN > 10 Then
                cntN = 1
            End If
            [cChar] = Asc(Mid(sin, i, 1)) Xor getN(num + cntN)
            s = s + Chr([cChar])
        Next

        Return s

    End Function

    'Возвращает код кодировки для смещения
    Private Function getN(ByVal num As Int32) As Byte

        ' Folds the decimal digits of num: each digit's character code is XORed into mask, then 1
        ' is added while mask is below 254. Example: 6 gives 54 + 1 = 55; 12 gives 49 + 1 = 50,
        ' then 50 XOR 50 = 0, plus 1 = 1. A result of 0 is replaced by 77.
        Dim i As Int32
        Dim s As String = Trim(Str(num))
        Dim mask As Byte = 0

        For i = 1 To Len(s)
            mask = mask Xor Asc(Mid(s, i, 1))
            If mask < 254 Then mask = mask + 1
        Next i

        Return IIf(mask = 0, 77, mask)
    End Function

    'Формирует строку HELO
    Private Sub SendHELLO()
        ' The HELLO text is the module version, the program version and the OS version joined by
        ' "+". The four module version parts are joined without separators: 1, 2, 3 and 4 give
        ' 1234.
        sModuleVersion = My.Application.Info.Version.Major.ToString() + My.Application.Info.Version.Minor.ToString() +
            My.Application.Info.Version.Build.ToString() + My.Application.Info.Version.Revision.ToString()
        str_out = sModuleVersion + "+" + sProgVersion + "+" + GetOS()
        StartSend(TYP_HELLO)
    End Sub

    ''' <summary>
    ''' Returns one pending flag per call, in the order received, sent, start, closed, error, and
    ''' clears each one except bClose, which keeps reporting 3 until StartSeans clears it. With no
    ''' flag set it returns 0.
    ''' </summary>
    Private Function CheckStatSocket() As Int32
        If bReceive Then
            CheckStatSocket = 1
            bReceive = False
        ElseIf bSend Then
            CheckStatSocket = 2
            bSend = False
        ElseIf bStartSend Then
            CheckStatSocket = 0
            bStartSend = False
        ElseIf bClose Then
            CheckStatSocket = 3
        ElseIf bError Then
            CheckStatSocket = 4
            bError = False
        End If

    End Function

    Private Sub DebugLog(ByVal s As String)

        If Not m_fDebug Then Exit Sub
        Dim s1 As String = Now.ToLongTimeString + " - " + s

    End Sub

    'Проверяет наличие файлов в каталоге на отправку
    Private Function CheckMailToSend(ByRef fu As FileUnit, ByRef sPathOutput As String, ByRef sExclude As String,
                                     ByRef serr As String) As Boolean
        ' Takes the first top-level file in OUT, in GetFiles order, that is not empty and not
        ' named sExclude, and fills fu's name, folder and size from it. Returns False when no file
        ' qualifies or when listing fails, and appends the error message to serr.
        Dim filesname() As String
        Dim fpath As String
        Dim fb As Boolean = False
        Try
            filesname = Directory.GetFiles(sPathOutput, "*.*", SearchOption.TopDirectoryOnly)
            For Each fpath In filesname
                fu.name = Path.GetFileName(fpath)
                fu.spath = chkPath(sPathOutput)
                fu.size = FileLen(fpath)
                If fu.size = 0 Or StrComp(sExclude, fu.name) = 0 Then Continue For
                fb = True
                Exit For
            Next
        Catch ex As Exception
            serr = serr + ex.Message
            DebugLog("[CheckMailToSend]: " + ex.Message)
        End Try
        Return fb
    End Function

    'Формирует строку Ready
    Private Sub SendReady()
        str_out = ""
        StartSend(TYP_READY)
    End Sub

    'Формирует строку запроса готовности
    Private Sub SendReadyReceive()
        ' Tells the server the name and the 1-based position to send from, e.g. "a.txt+801" when
        ' 800 bytes are already in IN.TMP.
        str_out = fu.name + "+" + fu.cur_poz.ToString.Trim
        StartSend(TYP_READYRECEIVE)
    End Sub

    'Передает блок с данными
    Private Sub SendBlockData(flEnd As Boolean)
        ' B marks a middle block and E the last one. The text is type, count and the bytes read as
        ' code page 1251 characters, e.g. "B+400+" followed by 400 characters. After the final
        ' data block comes "E+0+" with one filler byte.
        If Not flEnd Then
            str_out = "B"
        Else
            str_out = "E"
        End If
        str_out = str_out + "+" + fu.buf_len.ToString.Trim + "+" + System.Text.Encoding.GetEncoding(1251).GetString(fu.bufread)
        StartSend(TYP_BLOCK)
    End Sub

    'Готовность процесса отправки
    Private Sub SendStartData()
        ' Announces the file as name and size, e.g. "a.txt+1000".
        str_out = fu.name + "+" + fu.size.ToString.Trim
        StartSend(TYP_STARTDATA)
    End Sub

    Private Sub SendBye()
        str_out = ""
        StartSend(TYP_BYE)
    End Sub

    Private Sub SendNAK()
        str_out = ""
        StartSend(TYP_ISERROR)
    End Sub

    Private Sub SendOK()
        str_out = ""
        StartSend(TYP_OK)
    End Sub

    'Проверяет номер Клиента в телеграмме
    Private Function IsID_OK() As Int32
        ' Returns 9 and sets phase to 0 when the number in the telegram differs from ID_Client,
        ' and returns 0 when they match; callers end the session on a nonzero result.
        IsID_OK = 0
        If ID_Client <> ID_Telegramm Then
            WriteError("Ошибка в номере Клиента! : " + Str(ID_Telegramm))
            phase = 0
            Return 9
        End If
    End Function


    'Проверяет необходимость передачи файла с сервера
    Private Function GetStartPosFile() As Int32

        ' Reads the server's STARTDATA text (name and size) and decides where the download starts,
        ' storing the name, the size and a sized buf_save. Returns -1 for a bad announcement, 0
        ' for a new file (start at 1), 1 to resume a partial file in IN.TMP after its last byte,
        ' and 2 when IN already holds a file of that size. Example: 800 bytes in IN.TMP give 1 and
        ' cur_poz 801.
        Dim spl(-1) As String
        Dim FileSize, nump, lens As Int32
        Dim fname As String
        Dim fpath As String
        Dim serr As String = ""
        ' *** Проверяем наличие файла на прием *** 

        GetStartPosFile = -1
        Try
            ' ParseNext stores the fields from index 1, so spl(1) is the name and spl(2) the size.
            nump = ParseNext(spl, TlgInput.s_tlg, "+")
            If nump < 2 Then
                Exit Function
            End If
            fname = Trim(Left(spl(1), 255))
            FileSize = Int32.Parse(spl(2))
            If Not IsPlainFileName(fname) Then
                Exit Function
            End If
            fu.name = fname
            lens = Len(spl(1))
            fu.cur_poz = 1
            ' A size of at least 1 and a name of 1 to 255 characters are required; otherwise the
            ' result stays -1.
            If Not ((FileSize < 1) Or (lens > 255) Or (lens < 1)) Then
                ' *** Проверяем наличие файла в выходном каталоге ***
                GetStartPosFile = 0
                fpath = ""
                ' The loop runs once and exists only so that Exit Do can skip the later checks;
                ' IN.TMP is checked before IN.
                Do
                    'проверяем наличие имени файла в Temp-каталоге
                    If File.Exists(strPathTempInput + fname) Then
                        fpath = strPathTempInput
                        GetStartPosFile = 1
                        Exit Do
                    End If
                    'проверяем наличие файла с таким имененм в готовом каталоге
                    If File.Exists(strPathInput + fname) Then
                        fpath = strPathInput
                        If FileLen(strPathInput + fname) = FileSize Then 'Файл уже наличиствует 
                            GetStartPosFile = 2
                            fu.cur_poz = FileSize
                        Else
                            ' A file of another size in IN is deleted, and the download starts
                            ' from scratch with result 0.
                            TryKill(strPathInput + fname, serr)
                        End If
                        Exit Do
                    End If
                    Exit Do
                Loop

                If GetStartPosFile = 1 Then
                    fu.cur_poz = FileLen(fpath + fname) + 1
                End If
                If fu.cur_poz = 0 Then
                    fu.cur_poz = 1
                End If
                fu.size = FileSize 'Сохраняем размер передаваемого файла
                fu.bufread = New Byte(1) {}
                ' buf_save holds 5131 bytes, since ReDim gives an upper bound of 5130, or the
                ' whole file when that is smaller; SaveBlockData flushes it when a block would
                ' fill it.
                If FileSize > 5130 Then
                    ReDim buf_save(5130)
                Else
                    ReDim buf_save(FileSize - 1)
                End If
                fu.idxFileBuff = 0

            End If
        Catch ex As Exception
            DebugLog("[GetStartPosFile]: " + ex.Message)
            GetStartPosFile = -1
        End Try
    End Function

    'Проверяет, что имя файла не содержит каталогов
    Private Function IsPlainFileName(ByVal fname As String) As Boolean
        ' Accepts only a bare name: empty text, "." and "..", and any character the platform
        ' forbids in file names (among them the separator '/') are refused, so the name joins
        ' IN.TMP and IN as one file name.
        If String.IsNullOrEmpty(fname) Then Return False
        If fname.IndexOfAny(Path.GetInvalidFileNameChars()) >= 0 Then Return False
        If fname = "." Or fname = ".." Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Clears the read-only attribute, then deletes fname; a file that does not exist counts as
    ''' success. On failure it returns False, puts a message in serr and Err.Number in coderror.
    ''' Every call also clears fu.flOpen.
    ''' </summary>
    Private Function TryKill(ByRef fname As String, ByRef serr As String) As Boolean
        TryKill = False
        Try
            fu.flOpen = False
            If File.Exists(fname) Then
                File.SetAttributes(fname, File.GetAttributes(fname) And Not FileAttributes.ReadOnly)
                File.Delete(fname)
            End If
            TryKill = True
        Catch ex As Exception
            DebugLog("[TryKill]: " + ex.Message)
            serr = "Ошибка при удалении файла " + fname + " - " + ex.Message
            coderror = Err.Number
        End Try
    End Function

    'Получает блок данных из потока в файловый буфер
    Private Function GetBlockData() As Int32

        ' Parses a block telegram (type, count, data) into fu.filebuff, setting fu.feof for an E
        ' block and fu.cntSave to the count. Returns the count, or -1 on any mismatch; a B block
        ' must carry at least one byte, while an E block may be empty.
        GetBlockData = -1
        Dim spl(-1) As String
        Try
            Dim cntp, nump, lens As Int32
            Dim typ_data As String
            Dim fdata As String
            nump = ParseNext(spl, TlgInput.s_tlg, "+")
            If (nump < 3) Then Exit Function

            typ_data = Trim(Mid(spl(1), 1, 1))
            cntp = Int32.Parse(spl(2))
            lens = Len(spl(1)) + Len(spl(2))
            ' The count may not exceed the characters that follow the type, the count and the two
            ' separators.
            If cntp > (Len(TlgInput.s_tlg) - lens) - 2 * Len("+") Then
                Exit Function
            End If

            ' Data containing '+' is split into extra fields, so in that case it is taken by
            ' position, right after the type, the count and both separators. Example: "B+5+a+b+c"
            ' gives five fields, and the five characters from position 5 are "a+b+c".
            If nump > 3 Or Len(spl(3)) < 1 Then
                fdata = Mid(TlgInput.s_tlg, lens + 2 * Len("+") + 1, cntp)
            Else
                fdata = Mid(spl(3), 1, cntp)
            End If

            If cntp <> Len(fdata) Then Exit Function

            fu.feof = IIf(typ_data = "E", True, False)
            If Not fu.feof Then

                If cntp < 1 Then Exit Function
            End If
            If cntp > 0 Then
                ReDim fu.filebuff(cntp - 1)
            Else
                ReDim fu.filebuff(0)
            End If

            ' The characters go back to bytes through code page 1251, the code page the sender
            ' used to turn its bytes into text.
            fu.filebuff = System.Text.Encoding.GetEncoding(1251).GetBytes(fdata)
            fu.cntSave = cntp
            Return cntp
        Catch ex As Exception
            DebugLog("[GetBlockData]: " + ex.Message)
        End Try

    End Function

    'Запись блока данных в файл
    Private Function SaveBlockData(ByVal isClose As Boolean) As Int32
        ' Collects received blocks in buf_save and appends them to the file in IN.TMP when the
        ' next block would fill the buffer, at the E block, or on close. The array is then cut or
        ' grown to exactly the bytes it holds, written in one call, and restored to its former
        ' size. Example: with 5131 bytes and 5000 held, a 400-byte block makes a 5400-byte array
        ' that is written out. Duplicates are skipped; a write failure returns 12 and puts the
        ' index back.
        Dim blen As Int32
        Dim i As Int32
        Dim fl_resize As Boolean
        Dim fname As String
        Dim sizeOld As Int32

        Try
            SaveBlockData = 0
            If fu.flDuble Then Exit Function
            fl_resize = False
            blen = UBound(buf_save)
            If blen < fu.cntSave + fu.idxFileBuff Or fu.feof Or isClose Then
                ReDim Preserve buf_save(fu.cntSave + fu.idxFileBuff - 1)
                fl_resize = True
            End If
            sizeOld = fu.idxFileBuff
            For i = 0 To fu.cntSave - 1
                buf_save(i + fu.idxFileBuff) = fu.filebuff(i)
            Next
            fu.idxFileBuff = fu.idxFileBuff + i
            If fl_resize Then
                ' Nothing is written when neither the buffer nor the new block holds any bytes.
                If fu.cntSave > 0 Or sizeOld > 0 Then
                    fname = strPathTempInput + fu.name
                    fu.fs = New System.IO.FileStream(fname, System.IO.FileMode.Append, System.IO.FileAccess.Write)
                    fu.bw = New BinaryWriter(fu.fs)
                    fu.flOpen = True
                    fu.bw.Write(buf_save)
                    fu.bw.Close()
                    fu.fs.Close()
                    fu.flOpen = False
                    DebugLog("[SaveBlockData]: buf_save(" + UBound(buf_save).ToString + "), idClient=" + ID_Client.ToString)
                End If
                ReDim buf_save(blen)
                fu.idxFileBuff = 0
            End If
        Catch ex As Exception
            DebugLog("[SaveBlockData]: " + ex.Message)
            If fu.flOpen Then
                fu.flOpen = False
                fu.bw.Close()
                fu.fs.Close()
            End If
            fu.idxFileBuff = sizeOld
            WriteError("Ошибка -" + Err.Description)
            Return 12
        End Try

    End Function

    'переименовывает файл
    Private Function MoveFile() As Int32
        ' Compares the length of the IN.TMP copy with the announced size; on a mismatch the copy
        ' is deleted and 12 is returned. Otherwise any file of that name in IN is deleted, the
        ' copy is moved there, and 0 is returned.
        Dim fname, fnametemp As String
        Dim serr As String = ""
        Try
            MoveFile = 0
            fname = strPathInput + fu.name
            fnametemp = strPathTempInput + fu.name
            Dim fl As Int64
            fl = FileLen(fnametemp)
            If fl <> fu.size Then
                WriteError("Ошибка - кол-во принятых данных (" + CStr(fl) + ") не совпало с заявленым (" + CStr(fu.size) + "! [" + fu.name + "]")
                TryKill(fnametemp, serr)
                Return 12
            End If
            If File.Exists(fname) Then TryKill(fname, serr)
            File.Move(fnametemp, fname)
        Catch ex As Exception
            DebugLog("[MoveFile]: " + ex.Message)
            WriteError("Ошибка -" + Err.Description)
            Return 12
        End Try

    End Function

    ' преобразует массив байт в строку чисел
    Private Function BinToStr(ByRef b() As Byte) As String
        ' Bytes below 33 appear as their decimal value followed by d, e.g. 10 as "10d"; others
        ' appear as their character, and the items are joined by ";".
        Dim i As Int64
        Dim l As Int64 = UBound(b)
        Dim sout As String = ""
        Dim so As String
        For i = 0 To l - 1
            If b(i) < 33 Then
                so = Str(b(i)) + "d"
            Else
                so = Chr(b(i))
            End If
            sout = sout + Trim(so) + ";"
        Next
        l = Len(sout) - 1
        BinToStr = Left(sout, l)
    End Function

    'проверяет необходимость передачи аффеса с сервера
    'выставляет курсор чтения на нужную позицию 
    Private Function SetStartPosFile() As Boolean
        ' Reads the server's READYRECEIVE reply (name and position). The name must equal fu.name
        ' exactly, and the position may not exceed the file size; 0 becomes 1. Example: 801 for a
        ' 1000-byte file makes the next read start at byte offset 800.
        Dim spl(-1) As String
        Dim fname As String
        Dim nump, cpoz As Int32

        SetStartPosFile = False
        Try
            nump = ParseNext(spl, TlgInput.s_tlg, "+")
            If nump < 2 Then
                Exit Function
            End If
            fname = spl(1).Trim
            cpoz = Int32.Parse(spl(2))
            If Not StrComp(fu.name, fname) = 0 Or cpoz > fu.size Then
                Exit Function
            End If

            fu.cur_poz = IIf(cpoz > 0, cpoz, 1)
            fu.bufread = New Byte(1) {}
            SetStartPosFile = True
            Exit Function
        Catch ex As Exception
            DebugLog("[SetStartPosFile]: " + ex.Message)
            Exit Function
        End Try
    End Function


    'Открывает файл на передачу
    Private Function OpenSendFile(ByRef fu As FileUnit, ByRef serr As String) As Boolean
        ' Opens fu's file, folder plus name, for reading and sets fs, br and flOpen. A missing
        ' file returns False with serr unchanged; a failure to open puts its message in serr.
        OpenSendFile = False
        With fu
            Try
                .fi = New FileInfo(.spath + .name)
                If Not .fi.Exists Then Exit Function
                .fs = New FileStream(.spath + .name, FileMode.Open, FileAccess.Read)
                .br = New BinaryReader(.fs)
                .flOpen = True
                OpenSendFile = True
            Catch ex As Exception
                DebugLog("[OpenSendFile]: " + ex.Message)
                serr = ex.Message
                .flOpen = False
            End Try
        End With
    End Function 'OpenSendFile

    ''' <summary>
    ''' Reads up to buf_len bytes from 1-based cur_poz into bufread and advances cur_poz, keeping
    ''' the start in last_poz so that a NAK can resend the block. Returns the byte count, 0 at the
    ''' end of the file, or -1 with serr for a zero block size, an empty file, a bad position or a
    ''' read failure.
    ''' </summary>
    Private Function ReadNextFileBlock(fu As FileUnit, ByRef serr As String) As Int64
        ReadNextFileBlock = -1
        With fu
            Try
                If .buf_len < 1 Then
                    serr = "Плохой канал связи"
                    Exit Function
                End If
                If .size < 1 Then
                    serr = "Файл нулевой длины"
                    Exit Function
                End If
                If .cur_poz < 1 Then
                    serr = "Неверная позиция для чтения"
                    Exit Function
                End If
                ' The bytes left: a size of 1000 with cur_poz 801 leaves 200, so the last block
                ' shrinks to 200 bytes.
                Dim dlta As Int64 = .size - .cur_poz + 1

                'если позиция чтения на конце - посылаем завершающий фрагмент
                If dlta = 0 Then
                    ReDim .bufread(0)
                    .bufread(0) = 20
                    .buf_len = 0
                End If
                'Достигли конца файла
                If .cur_poz > .fs.Length Or dlta < 1 Then
                    ReadNextFileBlock = 0
                    .flOpen = False
                    .br.Close()
                    .fs.Close()
                    Exit Function
                End If

                'Если осталось меньше размера фрагмента - уменьшаем размер прочитаного блока
                If dlta <= .buf_len Then
                    ' buf_len stays at this smaller size, and only a good OK ratio raises it back
                    ' to 400.
                    .buf_len = dlta
                End If
                'Не конец файла - читаем блок
                ReDim .bufread(.buf_len - 1)
                .last_poz = .cur_poz
                .fs.Position = .cur_poz - 1
                .bufread = .br.ReadBytes(.bufread.Length)
                .cur_poz = .cur_poz + .buf_len  ' смещаем курсор на длину прочтёного фрагмента
                ReadNextFileBlock = .buf_len    'возвращаем кол-во прочтёного !
            Catch ex As Exception
                DebugLog("[ReadNextFileBlock]: " + ex.Message)
                If .flOpen Then
                    fu.flOpen = False
                    .br.Close()
                    .fs.Close()
                End If
                serr = ex.Message
            End Try
        End With
    End Function 'ReadNextFileBlock

    'Возвращает ОС клиента
    Private Function GetOS() As String
        ' Gives the OS version as Major_Minor_Build.
        Dim version As System.Version = Environment.OSVersion.Version
        Return version.Major.ToString.Trim + "_" + version.Minor.ToString.Trim + "_" + version.Build.ToString.Trim
    End Function

    Private Function getCStr(ByRef s As String) As String
        ' Returns the text before the first NUL character, or the whole text when it has none.
        On Error Resume Next
        Dim p As Int32
        p = InStr(1, s, Chr(0))
        If p > 0 Then
            getCStr = Left(s, p - 1)
        Else
            getCStr = s
        End If
    End Function

    ''' <summary>
    ''' Splits stext at sbreak into sParamUser(1) onward, leaving index 0 unused, and returns the
    ''' number of fields. An empty field between two separators is stored as "", and a trailing
    ''' separator gives a last empty field. Example: "a.txt+1000" gives 2 fields; empty text gives 0
    ''' and leaves the array as it was.
    ''' </summary>
    Public Function ParseNext(ByRef sParamUser() As String, ByVal stext As String, ByVal sbreak As String) As Int32
        Dim j, len_text, len_break As Int32
        Dim pos, pos_s As Int32
        Dim s As String

        ParseNext = 0
        len_text = Len(stext)
        If len_text <= 0 Then Exit Function
        len_break = Len(sbreak)
        pos = 1
        pos_s = 1
        ReDim sParamUser(len_text)
        While pos > 0
            pos = InStr(pos_s, stext, sbreak)
            ' pos equal to pos_s means an empty field: the rest of the text is taken, then blanked
            ' below because it starts with the separator.
            If pos > pos_s Then
                s = Mid(stext, pos_s, pos - pos_s)
            Else
                s = Mid(stext, pos_s)
                j = ParseNext
            End If
            ParseNext = ParseNext + 1
            If StrComp(Left(s, len_break), sbreak) <> 0 Then
                sParamUser(ParseNext) = s
            Else
                sParamUser(ParseNext) = ""
            End If
            pos_s = pos + len_break
        End While
        ReDim Preserve sParamUser(ParseNext)
    End Function

    ''' <summary>
    ''' Adds the directory separator when spath does not end with one; an empty string stays empty.
    ''' </summary>
    Public Function chkPath(ByVal spath As String) As String
        chkPath = spath
        If spath.Length Then
            If Not Right(spath, 1) = Path.DirectorySeparatorChar Then
                chkPath = spath + Path.DirectorySeparatorChar
            End If
        End If
    End Function

    'Возвращает строку параметров для протоколирования каталогов
    Private Function GetParamString() As String
        Return ""
    End Function

    ''' <summary>
    ''' Runs on a thread-pool thread every 2 ms. Disabling the timer first stops further ticks, and
    ''' the lock makes a tick already under way, or one that StartTime schedules during Work, wait,
    ''' so a slow Work call never overlaps the next tick. It is enabled again at the end unless
    ''' StopTimer ran in the meantime.
    ''' </summary>
    Private Sub evTimer_Elapsed(sender As Object, e As System.Timers.ElapsedEventArgs) Handles evTimer.Elapsed
        SyncLock Me
            evTimer.Enabled = False
            countTime = countTime - 1
            ' Only the tick that reaches exactly 0 reports the timeout; later ticks go negative
            ' without calling Work until StartTime sets a new count.
            If countTime < 1 Then
                ' Code 5 marks a timeout in coderror, so an error raised after it carries that
                ' code.
                coderror = 5
                If countTime = 0 Then
                    Work(True)
                End If
            Else
                DebugLog("[evTimer_Elapsed]: countTime=" + countTime.ToString())
                Work(False)
            End If
            If Not isTimerStop Then evTimer.Enabled = True Else DebugLog("[evTimer_Elapsed]: Таймер задавлен !")
        End SyncLock
    End Sub
End Class
