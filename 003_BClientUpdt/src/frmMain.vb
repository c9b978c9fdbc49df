Imports System.Xml
Imports System.Net
Imports System.IO

Public Class frmMain
    Private mHttp As HttpWebRequest

    ''' <summary>
    ''' Base URL from which both Info.xml and every listed file are fetched. The address box, the
    ''' SourceAddr property and StartUpdate all rewrite it, so a file download always uses the most
    ''' recently set value.
    ''' </summary>
    Dim addr_info As String = "http://updates.example/bankclient/UPDATE/"
    Dim F_INFO_XML As String = "Info.xml"
    ''' <summary>
    ''' Divisor used by getSizeBuf to size the download buffer from the expected file size.
    ''' </summary>
    Dim ibif_div As Integer = 10


    Public Property SourceAddr As String
        Get
            Return addr_info
        End Get
        Set(ByVal value As String)
            addr_info = value
        End Set
    End Property

    ''' <summary>
    ''' Returns Nothing when the proxy address is empty, the port is not positive, or construction
    ''' throws. Assigning Nothing to HttpWebRequest.Proxy makes the request go direct. Credentials
    ''' are attached only when both user name and password are non-empty.
    ''' </summary>
    Function getProxy() As WebProxy
        Dim oProxy As WebProxy = Nothing
        Try
            If Not String.IsNullOrEmpty(ADDR_PROXY) And PORT_PROXY > 0 Then
                oProxy = New WebProxy(ADDR_PROXY, PORT_PROXY)
                If Not String.IsNullOrEmpty(USER_PROXY) And Not String.IsNullOrEmpty(PSW_Proxy) Then
                    oProxy.Credentials = New System.Net.NetworkCredential(USER_PROXY, PSW_Proxy)
                End If
            End If
            Return oProxy
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the whole response body decoded as UTF-8. On any failure it reports through
    ''' ViewError and returns an empty string, which StartUpdate treats as a signal to stop quietly.
    ''' </summary>
    Private Function ReadInfo(ByVal surl As String) As String
        Dim ss As String = ""
        Try
            mHttp = DirectCast(WebRequest.Create(surl), HttpWebRequest)
            mHttp.Proxy = getProxy()
            Using oResponse As HttpWebResponse = DirectCast(mHttp.GetResponse(), HttpWebResponse)
                Dim stm As Stream = oResponse.GetResponseStream()
                Using stmR As New StreamReader(stm, System.Text.Encoding.UTF8)

                    ss = stmR.ReadToEnd()
                End Using
            End Using
        Catch ex As Exception
            ViewError(ex, "")
        End Try
        Return ss
    End Function


    ''' <summary>
    ''' Downloads addr_info &amp; cuinfo.Name into spath &amp; cuinfo.Name. It returns True only
    ''' when the number of bytes written equals cuinfo.Size. Exceptions are reported and leave the
    ''' result False.
    ''' </summary>
    Private Function IReadFile(ByVal cuinfo As UInfo, ByVal spath As String) As Boolean
        Dim inext As Integer = 0, icount As Integer = 0
        Dim icountAll As Integer = 0
        IReadFile = False
        Try
            ShowP(icount)
            mHttp = DirectCast(WebRequest.Create(addr_info & cuinfo.Name), HttpWebRequest)
            mHttp.Proxy = getProxy()

            ' With automatic decompression the counted bytes are decompressed bytes, so
            ' cuinfo.Size must describe the unpacked file for the size check to pass.
            mHttp.AutomaticDecompression = DecompressionMethods.GZip Or DecompressionMethods.Deflate


            Using oResponse As HttpWebResponse = DirectCast(mHttp.GetResponse(), HttpWebResponse)
                Dim stm As Stream = oResponse.GetResponseStream()
                ' The VB bound is the last index, so the buffer length is size\10 + 2; for
                ' example, Size 1000 gives bound 101 and a 102-byte buffer. The progress counter
                ' advances once per read, not per byte.
                Dim tmpbuff As Byte() = New Byte(getSizeBuf(cuinfo.Size)) {}
                ' FileMode.Create overwrites any earlier partial or stale copy in the target
                ' folder.
                Using fs As New FileStream(spath & cuinfo.Name, FileMode.Create)
                    inext = stm.Read(tmpbuff, 0, tmpbuff.Length)
                    While inext > 0
                        fs.Write(tmpbuff, 0, inext)
                        icountAll += inext
                        icount += 1
                        ShowP(icount)

                        inext = stm.Read(tmpbuff, 0, tmpbuff.Length)
                    End While
                End Using
            End Using
            ShowP(icount)
            IReadFile = (icountAll = cuinfo.Size)
        Catch ex As Exception
            ViewError(ex, "")
        End Try
    End Function

    ''' <summary>
    ''' Shows or hides the progress frame and always resets the bar, so each run starts from zero.
    ''' </summary>
    Private Sub isLeds(ByVal isShow As Boolean)
        frLeds.Visible = isShow
        ProgressBar1.Value = 0
    End Sub
    Private Sub ViewMsg(ByVal stext As String)
        lbMsg.Text = stext
    End Sub

    ''' <summary>
    ''' Scans only the top level of spath for files matching CLIENT_EXE*.exe. GetVersionString
    ''' returns a version string and fills ssf by reference. The first file whose ssf equals
    ''' CLIENT_EXE ignoring case and whose version is non-empty gives True. When nothing matches,
    ''' sversion still holds the last value read.
    ''' </summary>
    Private Function FindClientExe(ByVal spath As String, ByRef sversion As String) As Boolean
        Dim ssf As String = "", fy As String
        Dim fls As String() = System.IO.Directory.GetFiles(spath, CLIENT_EXE & "*.exe", IO.SearchOption.TopDirectoryOnly)
        FindClientExe = False
        For Each fy In fls
            sversion = GetVersionString(fy, ssf)
            If String.Compare(ssf, CLIENT_EXE, True) = 0 Then
                If sversion.Length > 0 Then
                    FindClientExe = True
                    Exit For
                End If
            End If
        Next

    End Function
    ''' <summary>
    ''' Reads Info.xml, checks that the client executable exists, and then handles each listed file.
    ''' A file is skipped when its CRC already matches in the destination or the mailbox. Otherwise
    ''' it is downloaded into the mailbox, CRC-checked, and moved to its destination. Finally a
    ''' summary is logged and shown.
    ''' </summary>
    Public Sub StartUpdate(Optional ByVal surl As String = "")
        Dim strres As String = ""
        Dim IsCopy As Boolean
        Dim uiList As New List(Of UInfo)
        ' Mailbox folder used as the staging area: every download lands here before any move.
        Dim pathGarbaj As String = pathData & GB_MAIL_BOX    'mail box directory

        Dim icount As Integer     'received files
        Dim icountupd As Integer  'update files
        Dim ierr As Integer, iwarn As Integer
        Dim sUpdVers As String = ""
        Dim sSCRC As String = ""
        cLOG.SetPrefix("ClientUpdate", False)
        cLOG.StartLog(prog_vers, pathData)

        If String.IsNullOrEmpty(surl) Then surl = addr_info
        If surl.Length = 0 OrElse surl.IndexOf("/"c, surl.Length - 1) < 0 Then surl = surl & "/"
        addr_info = surl 'файлы берутся с того же адреса, что и Info.xml

        cLOG.WriteLog("Прием обновлений с сайта  " & UCase(surl))
        ViewMsg("Установление соединения...")
        Dim sresult As String = ReadInfo(surl & F_INFO_XML)
        If String.IsNullOrEmpty(sresult) Then
            ViewMsg("")
            Exit Sub
        End If

        If Not GetParamFromINFO_XML(sresult, uiList) Then
            strres = "Ошибка: Неверные параметры файла обновления "
            ViewError(Nothing, strres & F_INFO_XML)
            ViewMsg("")
            Exit Sub
        End If
        ' Without a recognisable client executable in pathWork the run is abandoned before any
        ' download.
        If Not FindClientExe(pathWork, sUpdVers) Then
            strres = "Обновление программы Банк-Клиент НЕВОЗМОЖНО," & vbCrLf & _
                     "Пожалуйста переустановите программу с дистрибутива"
            ViewError(Nothing, strres)
            ViewMsg("")
            Exit Sub
        End If

        cLOG.WriteLog("Обновления за " & UpdateDate.ToShortDateString())
        icount = 0 : ierr = 0 : iwarn = 0

        isLeds(True)
        For Each ui As UInfo In uiList
            If Not String.IsNullOrEmpty(ui.Path) Then ui.Path = chkPath(ui.Path) Else ui.Path = ""
            IsCopy = True
            If Not Directory.Exists(pathData & ui.Path) Then ui.Path = ""
            'проверка есть ли файл в папке
            With ui.Path
                Dim pathcp As String = CStr(IIf(.Trim().Length = 0, pathData, pathData & ui.Path))

                ' The mailbox is checked as well as the destination, so a file that was received
                ' but not moved is not fetched again.
                If IO.File.Exists(pathcp & ui.Name) Then
                    If CheckCRC(pathcp & ui.Name, ui.CRC) Then IsCopy = False 'файл уже получен
                End If

                If IsCopy Then
                    If IO.File.Exists(pathGarbaj & ui.Name) Then
                        If CheckCRC(pathGarbaj & ui.Name, ui.CRC) Then IsCopy = False 'файл уже получен в mail box
                    End If
                End If

                If IsCopy Then

                    'если нет в garbaj - принимаем заново

                    strres = "Принимаем файл: " & ui.Name & ", (" & ui.Size.ToString & " байт)..."
                    cLOG.WriteLog(Date.Now.ToLongTimeString & " - " & strres)
                    ViewMsg(strres)
                    'прием файла
                    If Not IReadFile(ui, pathGarbaj) Then
                        strres = "Ошибка при приеме " & ui.Name
                        ViewError(Nothing, strres)
                        iwarn += 1 : Continue For
                    Else
                        icount += 1

                        cLOG.WriteLog(Date.Now.ToLongTimeString & " - Закончен прием")
                        ViewMsg("Проверка контрольной суммы...")
                        'проверка контрольной суммы
                        If CheckCRC(pathGarbaj & ui.Name, ui.CRC) Then
                            'move to real data
                            IsCopy = True
                            cLOG.WriteLog(Date.Now.ToLongTimeString & " - CRC = OK !")
                            ' Executables are never moved. They stay in the mailbox and are logged
                            ' as saved rather than updated.
                            If IO.Path.GetExtension(ui.Name).ToLower = ".exe" Then IsCopy = False
                            If IsCopy Then
                                ' When the file's own folder is the mailbox, no move is needed and
                                ' IsCopy stays True, so it is counted as updated.
                                If String.Compare(ui.Path, GB_MAIL_BOX, True) <> 0 Then
                                    IsCopy = MoveFile(pathGarbaj & ui.Name, pathcp & ui.Name, True)
                                End If
                            End If
                            If IsCopy Then
                                icountupd += 1 : strres = "обновлен"
                            Else
                                strres = "сохранен"
                            End If
                            strres = Date.Now.ToLongTimeString & " - модуль " & ui.Name & " был " & strres
                            cLOG.WriteLog(strres)
                        Else    'ошибка в контрольной сумме удалим файл
                            ' A file with a bad CRC is kept only in debug mode. icount was already
                            ' incremented, so it still counts as received.
                            If Not FL_DEBUG Then IO.File.Delete(pathGarbaj & ui.Name)
                            cLOG.WriteLog("Ошибка в CRC - " & ui.Name & vbCrLf)
                            ierr += 1
                        End If
                    End If  'проверка CRC

                End If

            End With
        Next
        ViewMsg("")
        ' "Not required" depends only on icount, so it appears only when no file was downloaded at
        ' all.
        strres = "Обновление " & IIf(icount > 0, "закончено", "не требуется") & " !"
        cLOG.WriteLog(Date.Now.ToLongTimeString & " - " & strres)

        Dim serr As String = ""
        If (ierr <> 0) Or (iwarn <> 0) Then
            serr = "Ошибок: " & CStr(ierr + iwarn) & vbCrLf & vbCrLf & "Смотри протокол обновления !"
        End If

        If icount > 0 Then
            strres = vbCrLf & strres & vbCrLf & "Всего обновлений: " & CStr(icount) & vbCrLf & _
                     "Принято: " & CStr(icount) & vbCrLf & _
                     "Обновлено: " & CStr(icountupd) & vbCrLf & serr
        Else
            ' When nothing was received but errors occurred, the error text replaces the
            ' up-to-date message.
            strres = IIf(serr.Length > 0, serr, "У Вас установлена последняя версия программы" & vbCrLf & strres)
        End If
        ' 1000 is clamped by ShowP, so the bar ends at 1000 or at its Maximum if that is smaller.
        ShowP(1000)
        MessageBox.Show(strres, "Информация", MessageBoxButtons.OK, MessageBoxIcon.Information)

    End Sub

    Private Function getSizeBuf(ByVal isize As Integer) As Integer
        Return CInt(isize \ ibif_div) + 1
    End Function
    ''' <summary>
    ''' Values outside the bar's range set it to Maximum instead of throwing. DoEvents repaints the
    ''' form because the download blocks the UI thread.
    ''' </summary>
    Private Sub ShowP(ByVal val As Integer)
        With ProgressBar1
            If (.Maximum >= val And .Minimum <= val) Then
                .Value = val
            Else : .Value = .Maximum
            End If
        End With
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Builds "Major.Minor.Build.Revision" from the assembly version, puts it in the window title
    ''' and returns it for the log.
    ''' </summary>
    Private Function SetCaption() As String
        Dim strres As String = My.Application.Info.Version.Major.ToString & "." & _
           My.Application.Info.Version.Minor.ToString & "." & _
           My.Application.Info.Version.Build.ToString & "." & _
           My.Application.Info.Version.Revision.ToString
        Me.Text = "Обновление ПО ОАО АКБ ""Пример"" (" & strres & ")"
        Return strres
    End Function


    ''' <summary>
    ''' Every edit of the address box immediately changes the download base.
    ''' </summary>
    Private Sub txAddr_TextChanged(sender As Object, e As EventArgs) Handles txAddr.TextChanged
        addr_info = txAddr.Text
    End Sub

    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        prog_vers = SetCaption()
        txAddr.Text = addr_info
        ViewMsg("")
        isLeds(False)
        ' Without manual mode, the start button is disabled and the address box is read-only.
        btnStart.Enabled = isRunManual
        txAddr.ReadOnly = Not isRunManual
    End Sub

    Private Sub btnStart_Click(sender As Object, e As EventArgs) Handles btnStart.Click
        btnStart.Enabled = False
        ' Lets the disabled button repaint before the blocking update call.
        Application.DoEvents()
        StartUpdate("")
        isLeds(False)

        btnStart.Enabled = True
    End Sub


End Class
