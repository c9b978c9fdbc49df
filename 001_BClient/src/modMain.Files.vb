' Helpers for one client session: changing the password through input dialogs, saving and loading
' files with error dialogs, processing incoming files, creating the data subfolders and
' normalising trailing path separators. INMessage is the main path. It lists the files in
' pathData\IN and classifies each one by its name prefix. Message files are read through
' clsMessage, turned into a request object by CreateMessageObject, stored and applied. Each file
' is then moved to MAIL or BAD, or deleted. Shared state includes isWorkedInMessage, which blocks
' re-entry, ClientUS.idClient, which is swapped for the duration of a foreign owner's update, and
' listTempFiles, which CleaTempFiles empties from disk. chkBoxes must have created the IN, MAIL
' and BAD folders beforehand, because INMessage moves files into them without creating them.
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports System.Security
Imports System.Data.Common
Imports Microsoft.Win32


Partial Module modMain









    ''' <summary>
    ''' Asks for the old password and compares it with ClientUS.ClientCodePred. It then asks twice
    ''' for the new one, up to 20 characters, with both entries trimmed. An empty entry or a
    ''' mismatch only shows a message. Only a matching pair goes to ClientUS.Proc, after passing
    ''' through Mixer with the company name and C_PASW_LENGHT. The success message appears only when
    ''' Proc returns True.
    ''' </summary>
    Public Sub ChangeP()
        Dim ps1 As String
        Dim msg2 As String

        msg2 = "Введите новый " & L_PRL & "ь (не более 20 символов)"

        ' The expected old value is also passed to GetClientPassword as its second argument. The
        ' new-password dialogs open only when the returned text equals ClientCodePred.
        If (ClientUS.ClientCodePred = _
            GetClientPassword("Введите старый " & L_PRL & "ь " & ClientUS.ClientName, CStr(ClientUS.ClientCodePred))) Then

            Dim ps As String = Trim(InputText(msg2, "Смена " & L_PRL & "я", "", 20))

            If Len(ps) = 0 Then
                MessageBox.Show(Uword(L_PRL) + "ь НЕ ЗАДАН", Uword(L_MSG) + "ие", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
            Else
                ps1 = Trim(InputText(msg2 & " еще раз", "Смена " & L_PRL & "я", "", 20))

                ' StrComp returns 0 only for equal strings. Any difference between the two entries
                ' keeps the old password.
                If StrComp(ps, ps1) = 0 Then
                    If ClientUS.Proc(Mixer(myFInfo.CompanyName, ps1, C_PASW_LENGHT)) Then
                        MessageBox.Show("Для " & L_CLIENT & "а:" & vbCrLf & ClientUS.ClientName & vbCrLf & "установлен НОВЫЙ " & L_PRL & "ь", "Информация", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
                    End If
                Else
                    MessageBox.Show(L_ERR & " при вводе " & L_PRL & "я" & vbCrLf & "Оставлен старый " & L_PRL & "ь", "Предупреждение", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning)
                End If


            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the per-user local application data folder, not the system temp folder.
    ''' </summary>
    Public Function GetUserTempPath() As String
        Dim path As String
        path = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
        Return path
    End Function

    ''' <summary>
    ''' Turns each double quote into a space, so the length stays the same: a"b becomes a b.
    ''' </summary>
    Public Function GetdbTextContent(ByVal param As String) As String

        Return param.Replace("""", " ")
    End Function


    ''' <summary>
    ''' Tries to delete each path in listTempFiles. A failure on one file is swallowed so the rest
    ''' are still attempted. The list itself is not cleared here, and an empty list does nothing.
    ''' </summary>
    Public Sub CleaTempFiles()
        Dim key As String
        For i As Integer = 1 To listTempFiles.Count()
            key = listTempFiles(i - 1)
            Try
                File.Delete(key)
            Catch ex As Exception

            End Try
        Next
    End Sub

    ''' <summary>
    ''' Cuts wStr into pieces of at most wlen characters and returns only piece number wnom, so
    ''' earlier pieces are cut and discarded along the way. Once the text runs out, every later
    ''' piece is an empty string.
    ''' </summary>
    Public Function GetMemo(ByVal wStr As String, ByVal wlen As Short, ByVal wnom As Short) As String
        'wStr-Строка,подлежащая печати
        'wLen-макс.длина строки
        'wNom-Номер порции
        Dim Str2 As String, i As Integer, iEnter As Integer
        Str2 = ""
        For m As Integer = 1 To wnom
            If Len(wStr) <= wlen Then
                Str2 = wStr
                wStr = ""
            Else
                iEnter = Nothing
                ' Scans backwards from position wlen for a space. iEnter counts how far back the
                ' space lies. For "hello world foo" with wlen 8, positions 8 and 7 are letters and
                ' position 6 is a space, so iEnter = 2.
                For i = 0 To wlen - 1
                    If Mid$(wStr, wlen - i, 1) = " " Then
                        iEnter = i
                        Exit For
                    End If
                Next
                ' The piece breaks at the space only when the space lies in the back half of the
                ' window. Otherwise it is a hard cut at wlen. In the example, 2 < 4, so the piece
                ' is "hello " and the remainder is Right(15 - 8 + 2) = "world foo".
                If iEnter > 0 And iEnter < wlen \ 2 Then
                    Str2 = Left$(wStr, wlen - iEnter)
                    wStr = Right$(wStr, Len(wStr) - wlen + iEnter)
                Else
                    Str2 = Left$(wStr, wlen)
                    wStr = Right$(wStr, Len(wStr) - wlen)
                End If
            End If
        Next m
        GetMemo = Str2
    End Function

    ''' <summary>
    ''' With no ListView passed, returns the selection of IfrmStart.lv.
    ''' </summary>
    Function GetMultiSelectKeys(Optional ByRef ListView As ListView = Nothing) As System.Windows.Forms.ListView.SelectedListViewItemCollection
        If ListView Is Nothing Then
            GetMultiSelectKeys = IfrmStart.lv.SelectedItems
        Else
            GetMultiSelectKeys = ListView.SelectedItems
        End If
    End Function

    ''' <summary>
    ''' Maps a one-letter message type code to a new request object. Any other code returns Nothing,
    ''' and INMessage then handles the file as unrecognised, leaving it to be archived.
    ''' </summary>
    Public Function CreateMessageObject(ByVal MessageType As String) As clsRequest


        Select Case MessageType
            Case "Т"

                Return New clsRequestText

            Case "Б"
                Return New clsRequestBank

            Case "Д"
                Return New clsRequestPlatd

            Case "С"
                Return New clsRequestSchet

            Case "В"
                Return New clsRequestOborot

            Case "К"
                Return New clsRequestCourse
            Case Else
                Return Nothing

        End Select

    End Function


    '23.09.2011 - Новое
    Public Function SaveBinToFile(ByRef buff() As Byte, ByVal fname As String, _
                                  ByVal fmode As System.IO.FileMode, ByVal faccess As System.IO.FileAccess) As Boolean
        ' fError stays True until both the FileStream and the BinaryWriter exist. Finally closes
        ' them only in that case, so a failure to open the file does not call Close on Nothing.
        ' The result is True only after the write and flush succeed. Errors are shown in a dialog
        ' that names this method.
        Dim fs As System.IO.FileStream = Nothing
        Dim bw As System.IO.BinaryWriter = Nothing
        Dim fError As Boolean
        Dim ReturnValue As Boolean

        fError = True
        ReturnValue = False
        Try
            fs = New System.IO.FileStream(fname, fmode, faccess)
            bw = New System.IO.BinaryWriter(fs)
            fError = False

            ' Write with a Byte array writes the raw bytes with no length prefix, so the file
            ' holds exactly the buffer.
            bw.Write(buff)
            fs.Flush()

            ReturnValue = True

        Catch ex As Exception

            ' -- Error --
            MessageBox.Show(Reflection.MethodBase.GetCurrentMethod.ToString & " - " & ex.Message, _
                            L_ERR, MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            If fError = False Then
                bw.Close()
                fs.Close()
            End If

            fs = Nothing
            bw = Nothing
        End Try

        Return ReturnValue
    End Function

    '23.09.2011 - Новое
    ' stext - Текст файла
    ' fname - Полное имя файла
    Public Function SaveTextToFile(ByRef stext As String, ByVal fname As String) As Boolean
        Dim sw As StreamWriter = Nothing
        Dim fError As Boolean
        Dim ReturnValue As Boolean

        fError = True
        ReturnValue = False
        ' Empty text returns False without opening the file, so an existing file is left
        ' untouched. Otherwise the file is overwritten (append False) using code page 1251.
        If stext.Length = 0 Then
            Exit Function
        End If

        Try
            sw = New StreamWriter(fname, False, Encoding.GetEncoding(1251))
            fError = False

            sw.Write(stext)
            sw.Flush()

            ReturnValue = True

        Catch ex As Exception

            ' -- Error --
            MessageBox.Show(Reflection.MethodBase.GetCurrentMethod.ToString & " - " & ex.Message, _
                            L_ERR, MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            ' sw exists only once fError is False, so only then is it closed.
            If fError = False Then sw.Close()

            sw = Nothing
        End Try

        Return ReturnValue
    End Function


    Public Function LoadBinFile(ByRef sFilename As String, ByRef arrImage() As Byte, _
                                Optional ByRef sError As String = "") As Boolean
        Dim strm As FileStream = Nothing
        Dim strmRead As BinaryReader = Nothing
        Dim fi As FileInfo
        Dim fError As Boolean
        Dim ReturnValue As Boolean

        fError = True
        ReturnValue = False

        ' An empty name or a missing file leaves through Exit Try with a False result and no
        ' message. With the default empty sError, an exception shows a dialog. A caller that
        ' passes a non-empty sError gets the exception text back in it instead.
        Try
            If sFilename.Length = 0 Then Exit Try
            fi = New FileInfo(sFilename)
            If fi.Exists = False Then Exit Try

            strm = New FileStream(sFilename, FileMode.Open, FileAccess.Read)
            strmRead = New BinaryReader(strm)

            ReDim arrImage(fi.Length + 1)

            ' fError is False only while the streams are open. It is set back to True after the
            ' explicit Close calls, so Finally closes the streams only when an exception came
            ' mid-read.
            fError = False
            ' ReadBytes returns a new array that replaces the one from ReDim. Its length is the
            ' number of bytes actually read.
            arrImage = strmRead.ReadBytes(fi.Length)

            strmRead.Close()
            strm.Close()
            fError = True
            ReturnValue = True

        Catch ex As Exception

            If sError.Length = 0 Then
                MessageBox.Show(Reflection.MethodBase.GetCurrentMethod.ToString & " - " & ex.Message, _
                                L_ERR, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                sError = ex.Message
            End If

        Finally
            If fError = False Then
                strmRead.Close()
                strm.Close()
            End If

            fi = Nothing
            strm = Nothing
            strmRead = Nothing
        End Try
        Return ReturnValue
    End Function



    'Поиск входящих сообщений
    Public Function INMessage() As Boolean

        Dim cntMsg As Integer
        Dim files() As String
        Dim f As String
        Dim fname As String = "*"
        Dim cnt As Integer
        Dim kObj As New clsKey
        Dim lstOwnerIds As New List(Of Integer)
        Dim lOwnerId As Integer
        Dim isAlreadyOwnerId As Boolean
        Dim updatedOK As Boolean = False

        ' Returns False at once if a run is already in progress. The loop calls DoEvents, which
        ' lets UI events start INMessage again. Finally clears the flag even after an exception.
        If isWorkedInMessage Then Exit Function

        isWorkedInMessage = True
        Cursor.Current = Cursors.WaitCursor

        Dim isRead As Boolean
        Dim iActon As G_STATUS_EDIT
        Dim msg As clsMessage
        Dim e As Object

        Try
            ' Reads only the top level of IN. A name with no positive numeric ID skips
            ' classification and goes to MAIL.
            files = System.IO.Directory.GetFiles(pathData + "\IN\", "*.*", System.IO.SearchOption.TopDirectoryOnly)

            If files.Length > 0 Then ShowInMessagesFiles()

            cnt = 0
            For Each f In files

                fname = System.IO.Path.GetFileName(f)
                ShowInMessagesFilesPercentDone(fname, 0, "Подготовка...")

                Application.DoEvents()

                'Определим код клиента
                Integer.TryParse(GetRightNumericID(fname), lOwnerId)

                'Проверяем - от кого файл       
                Dim iMoveDir As Integer = 1 'Файл разобран
                If lOwnerId > 0 Then

                    ' Обрабатываем этот счет только один раз!
                    isAlreadyOwnerId = False
                    ' lstOwnerIds collects owners whose key reading the user cancelled. Later
                    ' files of the same owner hit Continue For. They are neither processed nor
                    ' moved, do not count toward the limit, and stay in IN for the next run.
                    For i As Integer = 0 To lstOwnerIds.Count - 1 Step 1
                        If lstOwnerIds(i) = lOwnerId Then
                            isAlreadyOwnerId = True
                            Exit For
                        End If
                    Next
                    If isAlreadyOwnerId Then Continue For

                    'Читаем ключ
                    'Если ключ передан из Банка
                    'После загрузки ключа - файл удаляется !!!
                    'Этим и определяется - задан ключ или нет

                    Dim sKey As String

                    iActon = G_STATUS_EDIT.GB_SE_SAVE
                    Dim isBankKeyLoaded As Boolean = False
                    Dim isBaza = False
                    ' A name starting with PUBLIC_B. is read as a bank key through
                    ' GetKeySignFromFile into kObj. Only when a signature string comes back is the
                    ' notice queued and the event raised. The file keeps move code 1.
                    If StrComp(Left(UCase(fname), Len("PUBLIC_B.")), "PUBLIC_B.", CompareMethod.Text) = 0 Then
                        sKey = GetKeySignFromFile(f, kObj, True)
                        If sKey.Length > 0 Then
                            isBankKeyLoaded = True

                            Dim MsgSave As String = "Получен новый " & L_KEY & " " & L_PROV & "и " & L_ECP & " " & L_BANK & "а:" & (vbCrLf & vbCrLf) & kObj.OwnerGetFIO(False) & (vbCrLf) & _
                                                    L_SGN & "а " & L_KEY & "а:" & vbCrLf & sKey & vbCrLf & _
                                                    "Файл [" & fname & "] сохранен в " & pathData & "\MAIL\" & (vbCrLf + vbCrLf) & _
                                                    "Для работы с новым " & L_KEY & "ом перенесите его на Ваш " & L_KEY & "евой " & L_FLSH & "ь," & vbCrLf & _
                                                    "для этого на вкладке Сервис->" & L_PARAM & "ы->Безопасность" & vbCrLf & _
                                                    "нажмите зеленую кнопку ""Взять " & L_KEY & " " & L_BANK & "а""."
                            AddToQue(MsgSave)
                            GenerateEvent("ВХ", "Открытый " & L_KEY & " " & L_BANK & "а [" & fname & "] принят")
                        End If

                    ElseIf StrComp(Left(UCase(fname), Len("SERTBOOK.")), "SERTBOOK.", CompareMethod.Text) = 0 Then
                        Dim MsgSave As String = "Получена новая " & L_BAZA & "а " & L_REGISTR & "ии" & vbCrLf & _
                                                "Файл [" & fname & "] сохранен в " & pathData & "\MAIL\" & (vbCrLf + vbCrLf) & _
                                                "Для работы с новой " & L_BAZA & "ой " & L_REGISTR & _
                                                "ии на вкладке Сервис->" & L_PARAM & "ы->" & Uword(L_PODP) & "и" & vbCrLf & _
                                                "нажмите кнопку ""Обновить " & L_BAZA & "у " & L_REGISTR & "ии"""
                        AddToQue(MsgSave)
                        GenerateEvent("ВХ", L_BAZA & "а " & L_REGISTR & "ии [" & fname & "] принята")
                        isBaza = True
                        Integer.TryParse(GetRightNumericID(fname), lOwnerId)
                    Else

                        'Сообщение текстовое (\IN\nnSSSSSSSS)
                        msg = New clsMessage

                        'Читаем сообщение
                        isRead = msg.FromFile(lOwnerId, fname, "", False)

                        ' A failed read sends the file to BAD. A user cancel of the key read also
                        ' adds the owner to the skip list. Any other failure is reported as a
                        ' wrong signature.
                        If isRead = False Then
                            iMoveDir = 2

                            If Keys.Item(lOwnerId, 0).ReadResult = G_KEYS_READ_RESULT.G_KEYS_READ_USER_CANCEL Then

                                LogEvent("ЭЦП", Uword(L_KEY) & "и " & L_ECP & " №" & lOwnerId & " не считаны.")

                                MessageBox.Show("Вы отменили чтение " & L_KEY & "ей " & L_ECP & "!" & vbCrLf & _
                                                Uword(L_KEY) & "и " & L_CLIENT & "а № " & lOwnerId & " не считаны." & vbCrLf & _
                                                Uword(L_MSG) & "ие " & fname & " - не обработано." & vbCrLf, Uword(L_MSG) + "ие", MessageBoxButtons.OK, MessageBoxIcon.Error)

                                If Not ClientUS.idClient = lOwnerId And Len(GetClientName(lOwnerId)) > 0 Then
                                End If

                                lstOwnerIds.Add(lOwnerId)
                            Else
                                MessageBox.Show(L_ERR & " при " & L_PROV & "е " & L_ECP & vbCrLf &
                                    Uword(L_MSG) & "ие не обработано." & vbCrLf &
                                    "Файл с неверной " & L_ECP & " - " & fname & vbCrLf & vbCrLf &
                                    "Сообщите в " & L_BANK & "!", Uword(L_MSG) & "ие", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            End If
                        End If
                        'Обрабатваем сам объект сообщения
                        If Len(msg.Text) > 0 Then
                            ' Marks the message as incoming. The status is the reply label when
                            ' IDMessage is positive, and the from-bank label otherwise.
                            msg.InOut = MESSAGE_INOUT.MESAGE_IN
                            msg.Status = IIf(msg.IDMessage > 0, "ответ", "из " & L_BANK & "а")
                            ' Обновляем экран в случае если пришло сообщение 
                            Application.DoEvents()
                            msg.MessageObject = CreateMessageObject(msg.MessageType)
                            Application.DoEvents()
                            If Not msg.MessageObject Is Nothing Then

                                ' A recognised request is deleted after processing (code 3) rather
                                ' than archived, and it counts toward the total reported at the
                                ' end.
                                iActon = G_STATUS_EDIT.GB_SE_CANCEL
                                iMoveDir = 3

                                cntMsg += 1
                                Application.DoEvents()

                                ' The parsed result e is kept and passed later to Update. Truncate
                                ' receives the whole message.
                                e = msg.MessageObject.FromMessage(msg.Text)
                                msg.MessageObject.Truncate(msg)

                                Application.DoEvents()
                                Dim mt As String
                                mt = msg.GetTypeMessage()
                                ' For another owner's file, ClientUS.idClient is switched to that
                                ' owner during ToDB and Update. Finally restores it, so an
                                ' exception cannot leave the session on the wrong client. Type "С"
                                ' is not stored through ToDB on either branch.
                                If Not (lOwnerId = ClientUS.idClient) Then

                                    Dim IdCln As Integer
                                    IdCln = ClientUS.idClient
                                    ClientUS.idClient = lOwnerId
                                    Try
                                        If mt <> "С" Then
                                            msg.ToDB(lOwnerId)
                                        End If
                                        msg.MessageObject.Update(e)
                                        Application.DoEvents()
                                    Finally
                                        ClientUS.idClient = IdCln
                                    End Try
                                Else
                                    Dim id1 As Integer = 0
                                    If mt <> "С" Then
                                        msg.ToDB(lOwnerId)
                                    End If
                                    ' Only the clsRequestOborot and clsRequestPlatd objects also
                                    ' receive the file name.
                                    If TypeOf msg.MessageObject Is clsRequestOborot Or TypeOf msg.MessageObject Is clsRequestPlatd Then
                                        id1 = msg.MessageObject.Update(e, fname)
                                    Else
                                        id1 = msg.MessageObject.Update(e)
                                    End If
                                    Application.DoEvents()

                                    ' A positive result for type "С" on the current client
                                    ' triggers ClientUS.Refresh. Its result is what the function
                                    ' returns.
                                    If id1 > 0 Then
                                        If mt = "С" Then

                                            updatedOK = ClientUS.Refresh
                                            Application.DoEvents()

                                        End If
                                    End If
                                End If

                            End If
                        End If
                    End If

                End If

                ' Code 1 moves the file to MAIL and code 2 moves it to BAD. In both cases an
                ' existing file of the same name is deleted first, since File.Move fails if the
                ' target exists. Code 3 deletes the file.
                Dim oldPath As String = pathData & "\IN\" & fname
                Dim newPath As String
                Dim emess As String

                emess = "Файл " & fname & " перемещен в каталог "
                Select Case iMoveDir
                    Case 1
                        newPath = pathData + "\MAIL\" + fname
                        If IO.File.Exists(newPath) Then Kill(newPath)
                        IO.File.Move(oldPath, newPath)

                        LogEvent("ВХ", emess & "\MAIL\")
                    Case 2
                        newPath = pathData + "\BAD\" + fname
                        If IO.File.Exists(newPath) Then Kill(newPath)
                        IO.File.Move(oldPath, newPath)

                        LogEvent("ОШИБКА", emess & "\BAD\")
                    Case 3
                        If IO.File.Exists(oldPath) Then Kill(oldPath)
                        LogEvent("ВХ", "Файл " & fname & " обработан")
                End Select


                cnt += 1
                ' cnt counts only files that reached the move step. The loop stops after the
                ' 101st, and the rest wait for the next call.
                If cnt > 100 Then Exit For

                Application.DoEvents()

            Next

            If cntMsg > 0 Then
                GenerateEvent("ВХ", "Обработано входящих " & L_MSG & "ий -" & cntMsg)
            End If
        Catch ex As Exception
            ' Any exception ends the whole loop and leaves the remaining files in IN. The event
            ' names the file being handled at that moment.
            GenerateEvent("ВХ", "Файл-сообщ. [" & fname & "] не обработан !" & vbCrLf & ex.Message)
            MSGError(Reflection.MethodBase.GetCurrentMethod.ToString & " - " & ex.Message, "", True)
        Finally
            msg = Nothing
            e = Nothing
            Cursor.Current = Cursors.Default
            isWorkedInMessage = False
        End Try

        ' Stays False unless a "С" update for the current client was followed by a successful
        ' ClientUS.Refresh.
        Return updatedOK
    End Function

    Public Function GetClientName(ByVal id As Integer) As String

        Dim ret As String = ""

        ' IDs below 1 return an empty string without a query. id is an Integer, so only its digits
        ' enter the SQL text. A missing row also yields an empty string.
        If id < 1 Then Return ret

        Dim dbr As DbDataReader = Nothing
        Try
            dbr = db.dbSelect("select clnname from client where idcln = " & id.ToString(), True)
            If dbr.HasRows Then
                dbr.Read()
                ret = dbr("clnname").ToString
                ' When a row was read, the reader is closed and cleared here, so Finally does not
                ' close it a second time.
                dbr.Close()
                dbr = Nothing
            End If
        Catch ex As Exception
            MSGError(Reflection.MethodBase.GetCurrentMethod.ToString & " - " & ex.Message, "", True)
        Finally
            If dbr IsNot Nothing Then dbr.Close()
        End Try


        Return ret

    End Function

    '16.02.2011 - Новое: проверка наличия подкаталогов по умолчанию (для всех клиентов приложения)
    Public Function chkBoxes() As Boolean
        Dim pd As String
        Dim ReturnValue As Boolean

        ' The trailing separator is removed so that pd & "\IN\" does not double it. Folders are
        ' created in order. The first failure shows the error and returns False, and the folders
        ' after it are not attempted.
        pd = UnchkPath(pathData)
        ReturnValue = False

        Try
            If Not System.IO.Directory.Exists(pathData) Then System.IO.Directory.CreateDirectory(pathData)
            If Not System.IO.Directory.Exists(pd & "\IN\") Then System.IO.Directory.CreateDirectory(pd & "\IN\")
            If Not System.IO.Directory.Exists(pd & "\IN.TMP\") Then System.IO.Directory.CreateDirectory(pd & "\IN.TMP\")
            If Not System.IO.Directory.Exists(pd & "\OUT\") Then System.IO.Directory.CreateDirectory(pd & "\OUT\")

            If Not System.IO.Directory.Exists(pd & "\MAIL\") Then System.IO.Directory.CreateDirectory(pd & "\MAIL\")
            If Not System.IO.Directory.Exists(pd & "\BAD\") Then System.IO.Directory.CreateDirectory(pd & "\BAD\")
            If Not System.IO.Directory.Exists(pd & "\BACKUP\") Then System.IO.Directory.CreateDirectory(pd & "\BACKUP\")
            If Not System.IO.Directory.Exists(pd & "\FR\") Then System.IO.Directory.CreateDirectory(pd & "\FR\")
            If Not System.IO.Directory.Exists(pd & "\DEMO\") Then System.IO.Directory.CreateDirectory(pd & "\DEMO\")
            ReturnValue = True

        Catch ex As Exception

            MessageBox.Show(ex.Message, L_ERR, MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

        Return ReturnValue
    End Function

    '16.02.2011 - Новое
    Public Function chkPath(ByVal spath As String) As String
        Dim c As Char
        Dim s As String
        Dim ReturnValue As String

        ' Adds one separator if the path does not already end with one, so "C:\data" becomes
        ' "C:\data\". An empty path is returned unchanged.
        s = spath
        ReturnValue = s
        If spath.Length = 0 Then
            Return ReturnValue
        Else

            c = System.IO.Path.DirectorySeparatorChar
            If Microsoft.VisualBasic.Right(spath, 1) <> c Then ReturnValue = spath & c
        End If
        Return ReturnValue
    End Function

    '16.02.2011 - Новое
    Public Function UnchkPath(ByVal spath As String) As String
        Dim c As Char
        Dim s As String
        Dim ReturnValue As String

        ' Removes exactly one trailing separator, so "C:\data\\" becomes "C:\data\". An empty path
        ' is returned unchanged.
        s = spath
        ReturnValue = s
        If spath.Length = 0 Then
            Return ReturnValue
        Else

            c = System.IO.Path.DirectorySeparatorChar
            If Microsoft.VisualBasic.Right(spath, 1) = c Then ReturnValue = Microsoft.VisualBasic.Left(spath, spath.Length - 1)
        End If
        Return ReturnValue
    End Function

End Module
