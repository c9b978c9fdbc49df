Imports System.Net
Imports System.IO

Public Class frmMain
    ''' <summary>
    ''' Holds the job parameters: server addresses, port, attempt count, timeout and window
    ''' position. It is read from and saved under pathData, and it collects the result lines that
    ''' each step logs through setResult.
    ''' </summary>
    Private cParams As New clsJob

    Private iclient As Integer = 0
    Private iport As Integer = 888

    Private iretryPost As Integer = 3
    Private idelay As Integer = 10

    ''' <summary>
    ''' The session engine. Its events, handled below, feed the counters and flags that TimeDog
    ''' polls on every timer tick.
    ''' </summary>
    WithEvents cPoster As New clsClntPlus
    Private pathWork As String = ""

    Private pathData As String = ""
    Private versBClient As String = ""

    Private StorePath As String = "DorveLix.Net"
    Private PARAM_VERSION As String = "V"
    Private q_message As String = ""
    ''' <summary>
    ''' Session state read by TimeDog: 0 means start the next attempt or finish, 1 means open a
    ''' session, 2 means a session is running and is being watched.
    ''' </summary>
    Private StatSeans As Integer = 0
    Private FlgIsClose As Boolean = True

    Private flgIsFileSend As Boolean = False
    Private flgIsFileReceive As Boolean = False
    Private flgIsConnect As Boolean = False
    Private FlgSeansIsActive As Boolean = False
    Private io_last_error As Integer = 0

    Private iFCountI As Integer = 0

    Private iFCountO As Integer = 0
    Private iFCountErr As Integer = 0
    Private iIPCount As Integer = 0
    ''' <summary>
    ''' Countdown in timer ticks (seconds once the interval is 1000 ms). Each sent or received file
    ''' resets it to cParams.IPTimeOut, so it measures idle time.
    ''' </summary>
    Private iTimeOutSec As Integer = 0
    Private time_start_Seans As DateTime

    ''' <summary>
    ''' Hard deadline set 100 seconds after a session starts; case 2 of TimeDog abandons the session
    ''' once it passes.
    ''' </summary>
    Private time_out_Seans As DateTime
    Private LastIP As String = ""
    Private LastPort As Integer = 0
    Private LastFileSend As String

    Private allFCountI As Integer = 0
    Private allFCountO As Integer = 0
    Private allFCountErr As Integer = 0

    ''' <summary>
    ''' Counts switches to another server address; TimeDog stops retrying once it exceeds 3.
    ''' </summary>
    Private cntIPExchange As Int16 = 0
    Private isParamOK As Boolean = False
    Private isUpdateClose As Boolean = False
    Private myFInfo As FileVersionInfo
    ''' <summary>
    ''' Markers that isNewVersion requires in an update file's version info before it is accepted as
    ''' a newer build of this program.
    ''' </summary>
    Private L_BNAME As String = "Пермь"
    Private L_PNAME As String = "ClientPlus"

    ''' <summary>
    ''' Returns False (the function's default) when the poster rejects the parameters, and otherwise
    ''' whatever cPoster.StartSeans reports.
    ''' </summary>
    Private Function StartSeans() As Boolean
        Dim flgStart As Boolean = False
        ' Passing True only stops a live poster; it leaves the form's flags and counters
        ' untouched, because the new attempt still needs them.
        KillSeans(True)
        If Not cPoster.SetParam(LastIP, LastPort, cParams.idClient, pathData, versBClient) Then
            Exit Function
        End If
        ViewStatus("Подключаемся к серверу...")
        flgStart = cPoster.StartSeans

        ' Lets queued messages, including events raised by the poster during start-up, be
        ' processed before the result is returned.
        Application.DoEvents()
        Return flgStart
    End Function

    ''' <summary>
    ''' Runs the session state machine on each timer tick. While the countdown is positive and
    ''' attempts remain, it only shows the countdown; otherwise it acts on StatSeans.
    ''' </summary>
    Private Sub TimeDog()
        iTimeOutSec -= 1

        ' When iIPCount has reached cParams.IPCount, this test fails on every tick, so the state
        ' machine runs each tick without waiting out the countdown.
        If iTimeOutSec > 0 And iIPCount < cParams.IPCount Then
            lbPausa.Text = iTimeOutSec.ToString
        Else

            lbPausa.Text = ""

            Select Case StatSeans
                Case 1
                    ' Resets the per-attempt flags before connecting, so case 2 sees only activity
                    ' from this session.
                    iTimeOutSec = cParams.IPTimeOut
                    flgIsFileSend = False
                    flgIsFileReceive = False

                    flgIsConnect = False


                    ' StartTimer began with 100 ms so the first tick came at once; from here on
                    ' the ticks are one second apart, matching the countdown.
                    IPTimer.Interval = 1000
                    If StartSeans() Then
                        StatSeans = 2
                        ' On success the machine moves to state 2 with a fresh 100-second
                        ' deadline. On failure KillSeans resets StatSeans to 0, so the next tick
                        ' goes to case 0.
                        time_out_Seans = Date.Now.AddSeconds(100)
                        FlgIsClose = False
                    Else
                        KillSeans()
                    End If


                Case 2

                    ' A timed-out or missing poster pushes iIPCount past the limit, so case 0 on
                    ' the next tick closes the job.
                    If cPoster Is Nothing Or Date.Now > time_out_Seans Then
                        StatSeans = 0
                        iIPCount = cParams.IPCount + 1
                        Exit Select
                    End If

                    ' Reached only when the countdown has expired. If both a send and a receive
                    ' happened in this interval, the session is still productive and the flags are
                    ' simply cleared.
                    If Not flgIsFileSend Or Not flgIsFileReceive Then
                        ' An error ends all retries. Without errors, the attempt counter rises
                        ' (capped at IPCount) and the countdown restarts, while the session stays
                        ' in state 2 until the poster raises isClose.
                        If iFCountErr <> 0 Then
                            StatSeans = 0
                            iIPCount = cParams.IPCount + 1
                        Else
                            If iIPCount < cParams.IPCount Then
                                iIPCount += 1
                            End If
                            iTimeOutSec = cParams.IPTimeOut
                        End If
                    Else
                        flgIsFileSend = False
                        flgIsFileReceive = False
                        iTimeOutSec = cParams.IPTimeOut
                        Exit Select
                    End If
                ' Reached after isClose, after a failed start, or after case 2 gives up. It
                ' increments the attempt counter first, so a value already set to IPCount+1 always
                ' closes the job here.
                Case 0
                    iIPCount += 1

                    If iIPCount > cParams.IPCount Or cntIPExchange > 3 Then
                        KillTimer()
                        JobClose()
                        Exit Sub
                    ElseIf iFCountErr > 0 Then
                        Dim flag As Boolean = False
                        ' Rotates through the three configured addresses: 1 goes to 2, 2 goes to
                        ' 3, and 3 wraps to 1. If LastIP matches none of them, the address is kept
                        ' and no switch is counted.
                        For j As Int16 = 1 To 3
                            If LastIP = cParams.getIPadr(j) Then
                                If j > 2 Then
                                    LastIP = cParams.getIPadr(1)
                                Else
                                    LastIP = cParams.getIPadr(j + 1)
                                End If
                                flag = True
                                Exit For
                            End If
                        Next
                        If flag Then
                            cParams.setResult("Переход на другой IP-адрес: " & LastIP & ":" & LastPort.ToString)
                            ' A new address gets a fresh attempt count, and each switch counts
                            ' toward the limit of three.
                            iIPCount = 1
                            cntIPExchange += 1
                        End If
                        ' Uses the default flgNext=True, so only the per-session error count is
                        ' cleared and the totals shown by IPInfo keep accumulating.
                        GoExchange()

                    Else
                        GoExchange()
                    End If

            End Select
        End If
        ' Refreshes the counters on screen after every tick, including ticks that only counted
        ' down.
        IPInfo()
    End Sub

    Private Function JobClose() As Boolean
        KillSeans()
        Me.Close()
    End Function

    ''' <summary>
    ''' Starts a new exchange cycle when the machine is idle (StatSeans 0). With flgNext=False it is
    ''' a fresh start that zeroes every counter, and the call is ignored if a session is already
    ''' active.
    ''' </summary>
    Public Sub GoExchange(Optional ByVal flgNext As Boolean = True)
        If FlgSeansIsActive And Not flgNext Then Exit Sub

        FlgSeansIsActive = True
        If StatSeans = 0 Then
            If Not flgNext Then
                iIPCount = 1
                iFCountI = 0
                iFCountO = 0

                allFCountI = 0
                allFCountO = 0
                allFCountErr = 0

            End If
            ' Clears the error count so case 0 of TimeDog does not switch address again because of
            ' an earlier failure.
            iFCountErr = 0
            time_out_Seans = Date.Now.AddSeconds(100)
            StatSeans = 1

            StartTimer()

        End If
    End Sub

    Private Sub IPInfo()
        lbSend.Text = allFCountO.ToString
        lbRecieve.Text = allFCountI.ToString
        lbErrors.Text = allFCountErr.ToString

        ' Shows the attempt number against the limit, for example "2/3".
        lbSeans.Text = iIPCount.ToString & "/" & cParams.IPCount
        lbIP.Text = LastIP
        lbPort.Text = LastPort.ToString
    End Sub

    ''' <summary>
    ''' Reads the message from q_message, which ViewStatus sets just before invoking this method.
    ''' </summary>
    Private Sub WriteStatus()
        txProtocol.Text &= "[" & Date.Now.ToLongTimeString & "]: " & q_message & vbCrLf
    End Sub

    Private Sub ViewStatus(ByVal msg As String)
        Dim cWrite As New MethodInvoker(AddressOf WriteStatus)
        q_message = msg
        ' Control.Invoke runs WriteStatus on the UI thread and blocks until it finishes, so the
        ' log can be written from poster events on any thread.
        Invoke(cWrite)

    End Sub

    ''' <summary>
    ''' Appends a separator only when one is missing: "C:\App" becomes "C:\App\". An empty string is
    ''' returned unchanged.
    ''' </summary>
    Function chkPath(ByVal spath As String) As String

        chkPath = spath
        If spath.Length = 0 Then Exit Function
        If Not spath.EndsWith(Path.DirectorySeparatorChar) Then
            chkPath = spath & Path.DirectorySeparatorChar
        End If

    End Function

    ''' <summary>
    ''' Returning to state 0 lets the next TimeDog tick decide between another attempt and closing.
    ''' The poster's own send and receive counts replace the ones counted from events.
    ''' </summary>
    Private Sub cPoster_isClose(ByVal flOK As Boolean, ByVal cntSend As Integer, ByVal cntReceive As Integer) Handles cPoster.isClose
        FlgIsClose = True
        StatSeans = 0
        iFCountI = cntReceive
        iFCountO = cntSend
        ViewStatus("Сеанс завершен")

    End Sub

    ''' <summary>
    ''' Sets the connect flag and logs the address the poster actually reached.
    ''' </summary>
    Private Sub cPoster_IsConnect(ByVal ip As String, ByVal port As Integer) Handles cPoster.IsConnect
        flgIsConnect = True
        cParams.setResult("Соединение с банком " & ip & ":" & port.ToString)
        ViewStatus("Соединение с сервером установлено")

    End Sub

    ''' <summary>
    ''' iFCountErr is per session and drives the error branches of TimeDog; allFCountErr is the
    ''' total shown on the form.
    ''' </summary>
    Private Sub cPoster_IsError(ByVal coderror As Integer, ByVal strerror As String) Handles cPoster.IsError
        Dim msg = "Ошибка (" & coderror.ToString & ")- " & strerror
        io_last_error = coderror
        cParams.setResult(msg)
        iFCountErr += 1
        allFCountErr += 1
        ViewStatus(msg)


    End Sub

    Private Sub cPoster_IsErrorDeleteFile(ByVal name As String, ByVal coderror As Integer, ByVal strerror As String) Handles cPoster.IsErrorDeleteFile
        ViewStatus("Ошибка удаления файла - " & name & ", " & strerror)
    End Sub

    Private Sub cPoster_IsErrorOpenFile(ByVal name As String, ByVal coderror As Integer, ByVal strerror As String) Handles cPoster.IsErrorOpenFile
        ViewStatus("Ошибка открытия файла - " & name & ", " & strerror)
    End Sub

    Private Sub cPoster_IsErrorReadFile(ByVal name As String, ByVal coderror As Integer, ByVal strerror As String) Handles cPoster.IsErrorReadFile
        ViewStatus("Ошибка чтения файла - " & name & ", " & strerror)
    End Sub

    Private Sub cPoster_IsErrorWriteFile(ByVal name As String, ByVal coderror As Integer, ByVal strerror As String) Handles cPoster.IsErrorWriteFile
        ViewStatus("Ошибка записи файла - " & name & ", " & strerror)
    End Sub

    ''' <summary>
    ''' Restarting the countdown on each file keeps an active session from being treated as idle,
    ''' and the receive flag feeds case 2 of TimeDog.
    ''' </summary>
    Private Sub cPoster_IsFileReceive(ByVal name As String, ByVal size As Integer) Handles cPoster.IsFileReceive
        Dim msg = "Принят файл - " & name & ", " & size.ToString & " байт"
        cParams.setResult(msg)
        iTimeOutSec = cParams.IPTimeOut
        iFCountI += 1
        allFCountI += 1
        flgIsFileReceive = True
        ViewStatus(msg)
    End Sub

    Private Sub cPoster_IsFileReceiveProgress(ByVal name As String, ByVal cursize As Integer, ByVal size As Integer) Handles cPoster.IsFileReceiveProgress
        Dim msg = "Принимаем файл - " & name & ", " & cursize.ToString & " из " & size.ToString & " байт"
        ViewStatus(msg)
    End Sub

    ''' <summary>
    ''' Mirrors the receive handler for outgoing files and records the last file name sent.
    ''' </summary>
    Private Sub cPoster_IsFileSend(ByVal name As String, ByVal size As Integer) Handles cPoster.IsFileSend
        cParams.setResult("Передан файл " & name & " (" & size.ToString & " байт)")
        iTimeOutSec = cParams.IPTimeOut
        iFCountO += 1
        allFCountO += 1
        LastFileSend = name
        flgIsFileSend = True
        ViewStatus("Передан файл - " & name & ", " & size.ToString & " байт")
    End Sub

    Private Sub cPoster_IsFileSendProgress(ByVal name As String, ByVal cursize As Integer, ByVal size As Integer) Handles cPoster.IsFileSendProgress
        Dim msg = "Передаем файл - " & name & ", " & cursize.ToString & " из " & size.ToString & " байт"
        ViewStatus(msg)

    End Sub

    Private Sub IPTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IPTimer.Tick
        TimeDog()

    End Sub

    ''' <summary>
    ''' With onlyPoster False, it also resets the session flags and writes a summary. If files
    ''' moved, the summary gives the counts, for example "принято - 2 передано - 1". If nothing
    ''' moved, it logs "нет сообщений" only when parameters were valid and fewer than 3 address
    ''' switches occurred.
    ''' </summary>
    Private Sub KillSeans(Optional ByVal onlyPoster As Boolean = False)
        Dim msg As String = ""
        If Not onlyPoster Then

            FlgSeansIsActive = False
            StatSeans = 0
            FlgIsClose = True
            flgIsConnect = False
            If iFCountI = 0 And iFCountO = 0 Then
                If cntIPExchange < 3 And isParamOK Then
                    msg = "нет сообщений"
                End If
            Else
                If iFCountI > 0 Then
                    msg = "принято - " & iFCountI & " "
                End If
                If iFCountO > 0 Then
                    msg &= "передано - " & iFCountO & " "
                End If

            End If
            If msg.Length > 0 Then
                cParams.setResult(msg)
            End If
        End If ' не удалять сеанс

        ' The poster is told to stop only while it reports a connection.
        If Not cPoster Is Nothing Then
            If cPoster.Connect Then
                cPoster.StopSeans()
                Application.DoEvents()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Zeroing the countdown and using a 100 ms interval makes the first tick run the state machine
    ''' almost at once.
    ''' </summary>
    Private Sub StartTimer()
        With IPTimer
            iTimeOutSec = 0
            .Interval = 100
            .Enabled = True
        End With
    End Sub

    Private Sub KillTimer()
        IPTimer.Enabled = False

    End Sub

    ''' <summary>
    ''' Parameters are saved on close unless the form closed to hand over to an updated executable.
    ''' </summary>
    Private Sub frmMain_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        If Not cParams Is Nothing Then
            If Not isUpdateClose Then
                cParams.KillParams(pathData)
                cParams.SaveJob(pathData)
            End If

        End If
    End Sub

    ''' <summary>
    ''' The order matters: command-line arguments first, then the data path, which KillParams,
    ''' isUpdate and ReadJob all depend on.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        findParams()
        ' Toggles the log panel once at start-up, so it opens in the opposite state from its
        ' design-time visibility.
        btnUp_Click(Nothing, Nothing)

        DefPathData()

        cParams.KillParams(pathData)

        SetCaption()

        'Проверка на очередное обновление
        If isUpdate() Then
            ' Marks the close as an update handover, then starts the executable under the
            ' program's own name, which isUpdate has just replaced with the new file.
            isUpdateClose = True
            CreateProcessNoWait(pathWork & My.Application.Info.AssemblyName & ".exe")
            Me.Close()
            Exit Sub
        ElseIf Not cParams.ReadJob(pathData) Then
            MessageBox.Show("Не заданы параметры для сеанса обмена данными", "Внимание", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' Starts the timer but forces state 0, so the first tick goes straight to case 0
            ' instead of opening a session.
            GoExchange()
            StatSeans = 0
        Else
            isParamOK = checkParams()
            If Not isParamOK Then
                GoExchange()
                StatSeans = 0

                ' Puts the attempt count past the limit, so the first tick closes the form without
                ' connecting.
                iIPCount = cParams.IPCount + 1
            Else
                cParams.SetActiveJob(pathData)

                LastIP = cParams.IPAddress.Trim
                LastPort = cParams.IPPort
                IPInfo()
                ' A valid configuration starts a fresh exchange with all counters reset, beginning
                ' from the configured address and port.
                GoExchange(False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True only if the address parses as an IP address and the port is positive. A parse
    ''' failure shows the exception message and returns False.
    ''' </summary>
    Private Function checkParams() As Boolean
        Dim flag As Boolean = False
        Try

            Dim ipF As IPAddress = IPAddress.Parse(cParams.IPAddress.Trim)
            flag = cParams.IPPort > 0
            ' Also restores the saved window position. All zeros means no position was saved, so
            ' the system default is used.
            If cParams.ScrX = 0 And cParams.ScrY = 0 Then
                StartPosition = Windows.Forms.FormStartPosition.WindowsDefaultLocation
            ElseIf cParams.ScrX < 0 And cParams.ScrY < 0 Then
                ' A minimized form reports a location of (-32000, -32000), and frmMain_Move stores
                ' that, so two negative values restore the window as minimized.
                Me.WindowState = FormWindowState.Minimized
                Me.Location = New Point(0, 0)
            Else
                Me.Location = New Point(cParams.ScrX, cParams.ScrY)
            End If
        Catch ex As Exception
            MessageBox.Show("Неверные параметры - " & ex.Message, "Ошибка", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return flag

    End Function

    Private Sub frmMain_Move(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Move
        cParams.ScrX = Me.Location.X
        cParams.ScrY = Me.Location.Y
    End Sub

    ''' <summary>
    ''' Shows or hides the log panel and resizes the form by the panel's height, so the other
    ''' controls keep their size.
    ''' </summary>
    Private Sub btnUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUp.Click
        If dboxLog.Visible Then
            dboxLog.Visible = False
            Me.Size = New Size(Me.Size.Width, Me.Size.Height - dboxLog.Size.Height)
            btnUp.Text = "v"
        Else
            dboxLog.Visible = True
            Me.Size = New Size(Me.Size.Width, Me.Size.Height + dboxLog.Size.Height)
            btnUp.Text = "^"
        End If
    End Sub

    Private Function SetCaption() As String
        Dim vers As String = My.Application.Info.Version.Major.ToString & "." & My.Application.Info.Version.Minor.ToString & "." & My.Application.Info.Version.Build.ToString & "." & My.Application.Info.Version.Revision.ToString

        With Me
            .Text = "Обмен данными с Банком" & " (" & vers & ")"
        End With
        Return vers
    End Function

    ''' <summary>
    ''' Looks for a "/V=" argument without regard to case, for example "/v=1.2" gives versBClient
    ''' "1.2". A two-character argument is compared on two characters and can never match, and any
    ''' exception is ignored.
    ''' </summary>
    Private Sub findParams()

        Try
            Dim param As String
            For Each param In My.Application.CommandLineArgs
                If param.Length > 1 Then
                    Dim ilen As Integer = IIf(param.Length > 2, 3, 2)
                    Dim key As String = param.Substring(0, ilen).ToUpper

                    If key = "/" & PARAM_VERSION & "=" Then
                        versBClient = param.Remove(0, ilen)
                    End If
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Starts the process and does not wait for it. It returns the new process Id, or 0 after
    ''' showing a message when the start fails.
    ''' </summary>
    Public Function CreateProcessNoWait(ByVal Exe As String, Optional ByVal Arguments As String = "", Optional ByVal WorkingDirectory As String = "") As Integer

        CreateProcessNoWait = 0
        Dim myProcess As New Process

        myProcess.StartInfo.FileName = Exe
        myProcess.StartInfo.Arguments = Arguments
        If WorkingDirectory <> "" Then
            myProcess.StartInfo.WorkingDirectory = WorkingDirectory
        End If

        Try
            Cursor.Current = Cursors.WaitCursor
            myProcess.Start()
            Cursor.Current = Cursors.Default
            CreateProcessNoWait = myProcess.Id
        Catch myException As Exception
            MessageBox.Show("При запуске приложения:" & vbCr & vbLf & myException.Message, _
                            "Ошибка", MessageBoxButtons.OK, MessageBoxIcon.Error)
            CreateProcessNoWait = 0
        End Try

        myProcess = Nothing
    End Function

    ''' <summary>
    ''' Applies a pending update. A newer executable found in pathData\MAIL replaces the one in
    ''' pathWork, and the replaced file is kept under the OLD_EXE suffix. With isReadOnly it only
    ''' reports whether such an update exists.
    ''' </summary>
    Function isUpdate(Optional ByVal isReadOnly As Boolean = False) As Boolean
        Dim newEXE As String = pathData & "MAIL\" & My.Application.Info.AssemblyName & "." & bDef.NEW_EXE
        Dim oldEXE As String = pathWork & My.Application.Info.AssemblyName & "." & bDef.OLD_EXE
        isUpdate = False
        Try
            If File.Exists(pathWork & My.Application.Info.AssemblyName & "." & bDef.NEW_EXE) Then
                myFInfo = FileVersionInfo.GetVersionInfo(pathWork & My.Application.Info.AssemblyName & "." & bDef.NEW_EXE)
            End If
            If File.Exists(oldEXE) Then
                Dim verOldEXE As String = getVersionEXE(oldEXE)
                If verOldEXE.Length = 0 Then
                    verOldEXE = bDef.OLD_EXE
                Else
                    verOldEXE = verOldEXE.Replace(".", "_")
                End If
                MoveFile(oldEXE, pathData & "BACKUP\" & My.Application.Info.AssemblyName & "." & verOldEXE, True)
            End If
            If Not File.Exists(newEXE) Then Exit Function
            If isNewVersion(newEXE) Then
                If isReadOnly Then
                    isUpdate = True
                    Exit Function
                End If
                ' The current executable is renamed aside first, so the new file can take its
                ' name. If that copy fails, the old file is copied back.
                File.Move(pathWork & My.Application.Info.AssemblyName & ".exe", oldEXE)
                If MoveFile(newEXE, pathWork & My.Application.Info.AssemblyName & ".exe", True) Then
                    isUpdate = True
                Else
                    MoveFile(oldEXE, pathWork & My.Application.Info.AssemblyName & ".exe")
                End If
            Else

            End If
        Catch ex As Exception
            ' Any failure is shown to the user and the result stays False unless it was already
            ' set.
            MessageBox.Show(ex.Message, "Ошибка", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Copy-then-delete with overwrite. A read-only target has that attribute cleared before
    ''' deletion. The result is whether the target exists afterwards, so it is True if sTo already
    ''' existed while sFrom is missing, and exceptions give False.
    ''' </summary>
    Function MoveFile(ByVal sFrom As String, ByVal sTo As String, Optional ByVal flagKill As Boolean = False) As Boolean
        MoveFile = False
        Try
            If File.Exists(sFrom) Then
                If File.Exists(sTo) Then
                    File.SetAttributes(sTo, File.GetAttributes(sTo) And Not FileAttributes.ReadOnly)
                    File.Delete(sTo)
                End If
                File.Copy(sFrom, sTo)
                If flagKill Then
                    File.Delete(sFrom)
                End If
            End If
            MoveFile = File.Exists(sTo)
        Catch ex As Exception
        End Try

    End Function

    Function isNewVersion(ByVal FileName As String) As Boolean
        isNewVersion = False
        Try
            Dim myFInfo As FileVersionInfo = FileVersionInfo.GetVersionInfo(FileName)
            If myFInfo.LegalCopyright.ToUpper.IndexOf(L_BNAME.ToUpper) >= 0 And _
            String.Compare(myFInfo.FileDescription.ToUpper, L_PNAME.ToUpper) = 0 Then
                Dim verEXE As Double = Double.Parse(myFInfo.ProductMajorPart.ToString("0000") & myFInfo.ProductMinorPart.ToString("0000") & _
                                                    myFInfo.ProductBuildPart.ToString("0000") & myFInfo.ProductPrivatePart.ToString("0000"))
                Dim verMy As Double = Double.Parse(My.Application.Info.Version.Major.ToString("0000") & My.Application.Info.Version.Minor.ToString("0000") & _
                                                   My.Application.Info.Version.Build.ToString("0000") & My.Application.Info.Version.Revision.ToString("0000"))

                isNewVersion = verEXE > verMy
            End If

        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Returns the product version only when the company and product names match this application;
    ''' otherwise, or on error, it returns an empty string.
    ''' </summary>
    Private Function getVersionEXE(ByVal FileName As String) As String
        getVersionEXE = ""
        Try
            Dim myFInfo As FileVersionInfo = FileVersionInfo.GetVersionInfo(FileName)
            If String.Compare(myFInfo.CompanyName, My.Application.Info.CompanyName) = 0 And _
               String.Compare(myFInfo.ProductName, My.Application.Info.ProductName) = 0 Then
                getVersionEXE = myFInfo.ProductVersion
            End If
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Returns text such as "6_1_7601 Service Pack 1". The flag is set for major versions above 5,
    ''' or for 5.x with x above 0 when the service pack number is above 2: "Service Pack 3" splits
    ''' into three words and its third word, 3, passes.
    ''' </summary>
    Private Function GetOS(ByRef xp3_w7_w8_ As Boolean) As String
        Dim osVersion As Version = System.Environment.OSVersion.Version
        'WinXp 5.1, WinVista 6.0, Win7 6.1, Win8 6.2
        xp3_w7_w8_ = False
        GetOS = osVersion.Major.ToString.Trim & "_" & _
                osVersion.Minor.ToString.Trim & "_" & _
                osVersion.Build.ToString.Trim & " " & _
                System.Environment.OSVersion.ServicePack
        If osVersion.Major > 5 Then
            xp3_w7_w8_ = True
        ElseIf osVersion.Minor > 0 Then
            Dim arsp() As String = System.Environment.OSVersion.ServicePack.Split(" ")
            If arsp.Length >= 3 Then
                Dim ServPack As Integer = 0
                Integer.TryParse(arsp(2), ServPack)
                xp3_w7_w8_ = ServPack > 2
            End If
        End If
    End Function

    ''' <summary>
    ''' The data path is the startup folder, unless that path contains the Program Files folder. In
    ''' that case data goes to ApplicationData\StorePath\ and the function returns True.
    ''' </summary>
    Private Function DefPathData() As Boolean
        Dim flagVista_W7_W8 As Boolean = False
        Dim osver As String = GetOS(flagVista_W7_W8)

        DefPathData = False
        ' chkPath guarantees a trailing separator, so later code can append file and folder names
        ' directly.
        pathWork = chkPath(Application.StartupPath)
        pathData = pathWork
        Dim ProgFile As String = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles)


        If Not pathWork.LastIndexOf(ProgFile) < 0 Then
            pathData = chkPath(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)) & chkPath(StorePath)
            DefPathData = True
        End If
    End Function
End Class
