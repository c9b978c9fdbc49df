' Startup helpers for the main module. They import settings from a keyed text file into the
' options object and back up this client's event records into a separate temporary database. They
' also read command-line switches, split long text into compressed chunks and rebuild it, write
' debug packs, reload bank and correspondent directories from a delimited file, track security
' warnings, and find, restore and open the client database. Opening the database runs TryEnter,
' then SelectBase, then OpenBase, falling back to RestoreBase and a second OpenBase. All of these
' share module-level state such as db, opt, ClientUS, pathData, ib_warn, spathRestore and
' isBaseRestore, and write to the BACKUP and OUT subfolders of the data path.
Imports System.Windows.Forms
Imports m = BClient.modString
Imports System.IO
Imports System.Data
Imports System.Data.Common
Imports System.Data.OleDb


Partial Module modMain


    ''' <summary>
    ''' Reads the file, splits it into lines and looks up each known parameter name. Each value
    ''' found is written into opt and saved at once, so one bad entry does not lose the others. The
    ''' result is only whether the source file could then be moved into BACKUP; an empty or one-line
    ''' file returns False and changes nothing.
    ''' </summary>
    Public Function ImportINI(sFileName As String) As Boolean
        Dim ss, p() As String
        ImportINI = False
        Dim sParams As String = ""
        Dim i As Int32
        ' The position of each name in this array is the case number used in both Select blocks
        ' below, so inserting or reordering a name shifts every later case.
        Dim prms() As String = {"Фильтр счетов", "Дата начала периода", "Запрашивать выписки и документы" _
                                , "Периодичность копирования БД", "Номер документа", "РАЗДЕЛИТЕЛЬ ПОЛЕЙ", "ПУТЬ ИМПОРТА", "ИМЯ ФАЙЛА ДЛЯ ИМПОРТА" _
                                , "ПУТЬ ЭКСПОРТА", "ИМЯ ФАЙЛА ДЛЯ ЭКСПОРТА", "Удалять файл ИМПОРТА", "Формат обмена документами 1C", "Изменять статус успешно импортированных документов" _
                                , "Счет плательщика", "Выдавать окно PreView при печати документа", "IP адрес банка", "Номер порта", "Количество попыток" _
                                , "Интервал", "Удалять запросы через", "Стартовать сеанс для нового сообщения", "Хранить дней", "Диапазон дат в 1 день"}
        Dim sTrue As String = "ДА"
        ss = ReadStrFile(sFileName, sParams)

        If ss.Length < 1 Then Exit Function
        ReDim p(-1)
        ' ParseNext fills p with the lines split on CRLF; fewer than two lines is not treated as a
        ' settings file.
        If ParseNext(p, ss, vbCrLf) < 2 Then
            Exit Function
        End If
        Dim sTmp As String
        For i = 0 To prms.Length - 1
            sTmp = prms(i)
            Select Case i
                ' These keys are per client: the client id is appended to the name, so for client
                ' 7 entry 4 is looked up as the name followed by "7".
                Case 0, 4, 6, 7, 8, 9, 10, 11, 12, 13, 20
                    sTmp += ClientUS.idClient.ToString
            End Select

            ss = FindStrParam(p, sTmp, p.Length - 1)
            ' A key that is missing or has an empty value leaves the matching option as it was.
            If ss.Length > 0 Then
                Select Case i
                    Case 0
                        opt.ComFilterSchet = ss
                        opt.ForceSave()
                    Case 1
                        ' A non-numeric value stores 0 here, because TryParse writes zero into its
                        ' target when parsing fails; the same holds for every numeric case below.
                        Int16.TryParse(ss, opt.ComFilterDateBeginMinus)
                        opt.ForceSave()
                    Case 2
                        ' Yes/no options become True only when the value matches sTrue ignoring
                        ' case; any other text sets them False.
                        opt.ComDocAndSchet = (ss.ToUpper = sTrue)
                        opt.ForceSave()
                    Case 3
                        Int16.TryParse(ss, opt.ComDayCopyBD)
                        opt.ForceSave()
                    Case 4
                        Int16.TryParse(ss, opt.Doc_Number)
                        opt.ForceSave()
                    Case 5
                        ' Only the first character chooses the separator: ";" gives 0, a tab gives
                        ' 1 and anything else gives 2. The value is non-empty here, so Substring
                        ' cannot fail.
                        Select Case ss.Substring(0, 1)
                            Case ";"
                                opt.DocRazd = 0
                            Case vbTab
                                opt.DocRazd = 1
                            Case Else
                                opt.DocRazd = 2
                        End Select
                        opt.ForceSave()
                    Case 6
                        opt.DocIPath = ss
                        opt.ForceSave()
                    Case 7
                        opt.DocIFile = ss
                        opt.ForceSave()
                    Case 8
                        opt.DocEPath = ss
                        opt.ForceSave()
                    Case 9
                        opt.DocEFile = ss
                        opt.ForceSave()
                    Case 10
                        opt.DocIMPDeleteFile = (ss.ToUpper = sTrue)
                        opt.ForceSave()
                    Case 11
                        Int16.TryParse(ss, opt.DocIMPEXPFormat)
                        ' The stored format is the file value plus one, so 0 in the file is stored
                        ' as 1, and an unparsable value also ends up as 1.
                        opt.DocIMPEXPFormat += 1S

                        opt.ForceSave()
                    Case 12
                        opt.DocIMPSignDoc = (ss.ToUpper = sTrue)
                        opt.ForceSave()
                    Case 13
                        opt.DocSchetA = ss
                        opt.ForceSave()
                    Case 14
                        opt.IsPrintPreview = (ss.ToUpper = sTrue)
                        opt.ForceSave()
                    Case 15
                        opt.IPAddress = ss
                        opt.ForceSave()
                    Case 16
                        Int32.TryParse(ss, opt.IPPort)
                        opt.ForceSave()
                    Case 17
                        Int16.TryParse(ss, opt.IPCount)
                        opt.ForceSave()
                    Case 18
                        Int16.TryParse(ss, opt.IPTimeOut)
                        opt.ForceSave()
                    Case 19
                        Int16.TryParse(ss, opt.MessageDeleteDays)
                        opt.ForceSave()
                    Case 20
                        opt.StartNowForNewMessage = (ss.ToUpper = sTrue)
                        opt.ForceSave()
                    Case 21
                        Int16.TryParse(ss, opt.ProtocolDaysSave)
                        opt.ForceSave()
                    Case 22
                        opt.ComOneDay = (ss.ToUpper = sTrue)
                        opt.ForceSave()
                End Select
            End If
        Next

        ' Overwrite is allowed, so an older file with the same name in BACKUP is replaced. All
        ' options are already saved even when this move fails.
        ImportINI = MoveFile(sFileName, UnchkPath(pathData) & "\BACKUP\" & Path.GetFileName(sFileName), True)
    End Function

    ''' <summary>
    ''' Copies this client's rows of the events table, narrowed by an optional extra condition, into
    ''' a freshly created database in BACKUP. The new file name is returned through dbtempName. The
    ''' result is True only when at least one row was copied, but the file is created even when
    ''' there are no rows.
    ''' </summary>
    Public Function BackupEvents(ByRef dbtempName As String, Optional ByVal filter As String = "") As Boolean
        Dim dbt As clsAccess = Nothing
        Dim ds As DbDataReader = Nothing
        Const sTableName = "events"
        BackupEvents = False

        Cursor.Current = Cursors.WaitCursor
        Try

            Dim sPath As String = UnchkPath(pathData) & "\BACKUP\"
            ' For example, client 12 gets "events_12_<unix time>.<ext>", with the extension taken
            ' from the main database.
            dbtempName = (sPath & sTableName & "_" & ClientUS.idClient.ToString & "_" & getUnixTime(0).ToString & "." & db.getExt)
            Dim tableEvents() As String = {"idevent", "idcln", "eventdtime", "eventtype", "event"}
            Dim m As Dictionary(Of String, Object)


            Dim ev As clsEvent


            ' Each setup step that fails leaves the function returning False; Finally still closes
            ' whatever was opened.
            If Not db.CreateTempBase(dbtempName) Then Exit Function
            dbt = New clsAccess
            If Not dbt.Connect(dbtempName) Then Exit Function
            If Not dbt.CreateTable(sTableName, tableEvents) Then Exit Function

            Dim sWhere = " where idcln=" & ClientUS.idClient.ToString
            If filter.Length > 0 Then
                ' filter is inserted into the SQL as written, as one more AND condition, so the
                ' caller must pass a valid WHERE fragment.
                sWhere += " AND " & filter
            End If
            ds = db.dbSelect("select * from " & sTableName & sWhere, True)
            If ds.HasRows Then

                While ds.Read
                    ev = New clsEvent
                    ev.FromFields(ds)
                    m = New Dictionary(Of String, Object)
                    ' Every value is stored as text, and the two free-text columns go through
                    ' GetdbTextContent before insertion.
                    m.Add("idevent", ev.IDevent.ToString)
                    m.Add("idcln", ClientUS.idClient.ToString)
                    m.Add("eventdtime", ev.EventTime.ToString)
                    m.Add("eventtype", GetdbTextContent(ev.EventType))
                    m.Add("event", GetdbTextContent(ev.EventText))
                    dbt.dbAddNew(sTableName, m, True)
                End While
                BackupEvents = True
            End If

        Catch ex As Exception
            ' Errors are only shown to the user; the result stays False unless the copy loop had
            ' already finished.
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.ToString & " - " & ex.Message, L_ERR, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' The reader and the temporary connection are released and the cursor is restored
            ' whatever the outcome.
            If ds IsNot Nothing AndAlso Not ds.IsClosed Then ds.Close()
            If dbt IsNot Nothing AndAlso dbt.IsConnected Then dbt.Close()
            Cursor.Current = Cursors.Default
        End Try
    End Function

    ''' <summary>
    ''' Queues the message in CQues and then tells the start form that a new message is waiting.
    ''' </summary>
    Public Sub AddToQue(ByVal smsg As String)
        CQues.Push(smsg)
        IfrmStart.isNewMsg()
    End Sub
    ''' <summary>
    ''' Scans the command-line arguments for "/name=value" or "-name=value", matching the name
    ''' without regard to case. The index of the matched name in stmp chooses which module variable
    ''' receives the value.
    ''' </summary>
    Public Sub GetParams()
        Dim stmp() As String = {PARAM_COD_CLIENT.ToLower, PARAM_NAME_FILE_EXPORT.ToLower, PARAM_PSW_CLIENT.ToLower, PARAM_FNAME_CLIENT, _
                                PARAM_DEBUG_CLIENT.ToLower, PARAM_PERIOD.ToLower}
        Dim i As Short
        Dim sParam As String
        Dim ss As String, sv As String
        Try
            For Each ss In My.Application.CommandLineArgs()
                For i = 0 To stmp.Length - 1
                    sv = ""
                    sParam = "/" & stmp(i) & "="
                    If ss.ToLower.StartsWith(sParam) Then
                        sv = ss.Remove(0, sParam.Length)
                    Else
                        sParam = "-" & stmp(i) & "="
                        If ss.ToLower.StartsWith(sParam) Then
                            sv = ss.Remove(0, sParam.Length)
                        End If
                    End If
                    ' An empty value is ignored, so even the debug switch needs some text after
                    ' "=" to take effect; its content is not checked.
                    If Not String.IsNullOrEmpty(sv) Then
                        Select Case i
                            Case 0
                                ' A non-numeric client number or period leaves the variable at 0
                                ' through TryParse.
                                Int32.TryParse(sv, autoNumClient)
                            Case 1
                                autoNameExportFile = sv
                            Case 2
                                psw = sv
                            Case 3
                                ' Only the bare file name without folder or extension is kept.
                                myFname = Path.GetFileNameWithoutExtension(sv)
                            Case 4
                                isDebugMode = True
                            Case 5
                                Int32.TryParse(sv, iAutoModePeriod)
                        End Select
                    End If
                Next
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Splits the text into i pieces of j characters, with i as small as possible while keeping j
    ''' under 20000, and compresses each piece at level 6. The output is a header of a piece count
    ''' and one compressed length per piece, five characters each (the width GetMultiText reads),
    ''' followed by all compressed data. If any piece fails to compress, an empty string is
    ''' returned.
    ''' </summary>
    Public Function SetMultiText(ByRef stext As String) As String
        Const arrLen As Integer = 2
        Dim ss(arrLen), sc, id As String
        Dim iLen, pos As Integer
        Dim i, j, iZipLen, zOst As Integer
        SetMultiText = ""
        iLen = Len(stext)
        sc = ""
        id = ""

        ' For a 50000-character text, i = 1 and 2 give j of 50000 and 25000; i = 3 gives j = 16666
        ' and stops the loop. Any text under 20000 characters stays one piece.
        For i = 1 To iLen
            j = iLen \ i
            If j < 20000 Then Exit For
        Next
        ' Continuing the example, 50000 - 3*16666 = 2 leftover characters, so a fourth piece is
        ' added and i becomes 4. For 45000 characters there is no remainder and the text stays in
        ' 3 pieces of 15000.
        If iLen - (j * i) > 0 Then
            zOst = iLen - (j * i)
            i += 1
        Else
            zOst = 0
        End If

        id = getStrCount5(i)
        For pos = 1 To i
            If pos < i Then
                ' Pieces before the last take exactly j characters; the last piece takes
                ' everything left.
                ss(0) = Mid(stext, (pos - 1) * j + 1, j)
            Else
                ss(0) = Mid(stext, (pos - 1) * j + 1)
                j = zOst
            End If
            iZipLen = j
            If Compress2(ss(0), ss(1), 6, iZipLen) Then
                ' Each compressed length is added to the header in piece order, and GetMultiText
                ' relies on that order to slice the data.
                id &= getStrCount5(CType(Len(ss(1)), Integer))
                sc &= ss(1)
            Else
                Exit Function
            End If
        Next
        SetMultiText = id & sc
    End Function
    ''' <summary>
    ''' Rebuilds text packed by SetMultiText. It reads the five-character piece count, then each
    ''' five-character length, and decompresses consecutive slices of the data section. Any
    ''' decompression failure returns an empty string.
    ''' </summary>
    Public Function GetMultiText(ByRef stext As String) As String
        Const arrLen As Integer = 2
        Dim stmp As Integer
        Dim sdes As String
        Dim ss(arrLen), sc As String
        Dim iCntMsg, i, j As Integer
        GetMultiText = ""
        sc = ""
        int32.TryParse(Mid(stext, 1, 5), iCntMsg)
        ' The data section begins after the header, so with 3 pieces it starts at character 5 +
        ' 3*5 + 1 = 21.
        sdes = Mid(stext, 6 + (iCntMsg * 5))
        j = 1
        For i = 1 To iCntMsg
            ' Piece i's length field starts at 5*i + 1, so piece 1 is read from characters 6 to
            ' 10. A non-numeric field makes CInt raise an exception.
            stmp = CInt(Mid(stext, 5 * i + 1, 5))
            ss(0) = Mid(sdes, j, stmp)
            ' j moves past each slice so the next piece starts right after it.
            j += stmp
            If Decompress2(ss(0), ss(1), stmp) Then
                sc &= Left(ss(1), stmp)
            Else
                Exit Function
            End If
        Next
        GetMultiText = sc
    End Function
    ''' <summary>
    ''' Only in debug mode, and only once hiddenTx holds at least 20 characters, it packs the hidden
    ''' text and encodes it in code page 1251. It then writes it as a new file in OUT named from the
    ''' time value and client id. The result is whether that write succeeded.
    ''' </summary>
    Public Function SendDebug() As Boolean
        Dim sPack, sMsg As String
        Dim rawbuf() As Byte
        SendDebug = False
        If Not isDebugMode Then Exit Function
        If hiddenTx.Length < 20 Then Exit Function
        sPack = PackDebug(hiddenTx)
        sMsg = getUnixTime(Date.Today.Year).ToString & "." & ClientUS.idClient.ToString & ".dat"
        ReDim rawbuf(sPack.Length)
        Text.Encoding.GetEncoding(1251).GetBytes(sPack, 0, sPack.Length, rawbuf, 0)
        ' CreateNew makes the write fail if a file with that name already exists.
        SendDebug = SaveBinToFile(rawbuf, UnchkPath(pathData) & "\OUT\" & sMsg, FileMode.CreateNew, FileAccess.Write)
        ' The buffer is cleared whether or not the save succeeded.
        hiddenTx = ""
    End Function
    ''' <summary>
    ''' Prefixes the text with the current time and ends it with CRLF, giving one ready-to-append
    ''' log line.
    ''' </summary>
    Public Function getDBGline(ByRef stext As String) As String
        getDBGline = Date.Now.ToLongTimeString & "> " & stext & vbCrLf
    End Function

    ''' <summary>
    ''' Loads "&lt;name&gt;.TXT" as pipe-separated lines and turns every row that passes isFill into
    ''' a correspondent and its bank. The bank table is then replaced, except rows with the single
    ''' BIC kept in the delete, and the correspondent table is rewritten. The result is True only if
    ''' at least one correspondent was saved.
    ''' </summary>
    Public Function LoadAgents(sFileName As String) As Boolean
        Const EXTFILE As String = ".TXT"
        Dim sbin As String
        Dim DivWord As String = "|"
        Dim ss As String = ""
        Dim sNewArr(), sPar() As String
        Dim cnt As Integer = 0
        Dim colb As New colBank
        Dim colc As New List(Of clsCorr)

        ReDim sNewArr(-1), sPar(-1)
        sbin = ReadStrFile(sFileName & EXTFILE, ss)
        If String.IsNullOrEmpty(sbin) Then Exit Function
        If ParseNext(sNewArr, sbin, vbCrLf) < 1 Then Exit Function

        Dim ko, i As Integer
        Dim corr As clsCorr
        Dim ok As Boolean
        Dim b As clsBank
        Try
            ' Starts at index 1, so the first line of the file is never read as data.
            For i = 1 To (sNewArr.Length - 1)
                ' Rows with fewer than 8 fields are skipped; field 0 is never used, and fields 8
                ' and 9 are optional.
                If ParseNext(sPar, sNewArr(i), DivWord) < 8 Then GoTo contloop
                corr = New clsCorr
                ok = True
                corr.Bank.BIC = sPar(1)    'Весь БИК
                corr.Bank.KSCH = sPar(2)
                corr.Bank.Name = sPar(3)
                corr.Bank.City = sPar(4).ToUpper 'Делаем Город большими буквами
                corr.RSCH = sPar(5)
                corr.Name = sPar(6)
                corr.INN = sPar(7)
                If sPar.Length > 8 Then corr.KPP = sPar(8)
                If sPar.Length > 9 Then corr._alias = sPar(9)

                ' Rows that fail isFill are dropped together with their bank, so only banks of
                ' accepted rows are loaded.
                ok = ok And corr.isFill("")
                If ok Then
                    Dim b1 As clsBank = corr.getBank
                    colb.Add(b1.getKey, b1)
                    colc.Add(corr)
                End If

contloop:
            Next i

            ' With no accepted rows the function returns before deleting anything from the
            ' database.
            If colb.Count = 0 Then Exit Function
            If Not db.dbExec("delete from bank where bankbic not in ('045773756')") Then Exit Function

            Dim vl As Object = colb.GetEnumerator
            For Each vl In colb
                b = vl.value
                ' After each bank is saved, every correspondent with the same bank key takes the
                ' bank's data through FromBank. That way the correspondents written below carry
                ' the bank as it was stored.
                b.ToDB(Not b.isMyBank)
                For ko = 0 To colc.Count - 1
                    If b.chkKey(colc.Item(ko).getBank.getKey) Then colc.Item(ko).getBank.FromBank(b)
                Next
            Next
            ' The bank table has already been replaced by this point, so a failure here leaves new
            ' banks with the old correspondents.
            If Not db.dbExec("delete from corresp") Then Exit Function
            For ko = 0 To colc.Count - 1
                ' cnt counts only the correspondents whose ToDB reported success.
                cnt += IIf(colc(ko).ToDB(True), 1, 0)
            Next
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.ToString & " - " & ex.Message, L_ERR, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Set in Finally, so even after an exception the result shows whether any
            ' correspondent was saved before it.
            LoadAgents = cnt > 0
        End Try
    End Function

#Region " --- Warnings --- "
    ''' <summary>
    ''' Sets warning flag id; an id at or past the end of ib_warn is ignored.
    ''' </summary>
    Public Function AddWarning(id As Integer) As Boolean
        If id >= ib_warn.Length Then Exit Function
        ib_warn(id) = True
    End Function
    ''' <summary>
    ''' Clears warning flag id; an id at or past the end of ib_warn is ignored.
    ''' </summary>
    Public Function DelWarning(id As Integer) As Boolean
        If id >= ib_warn.Length Then Exit Function
        ib_warn(id) = False
    End Function

    ''' <summary>
    ''' ORs all flags together, so the result is True when any warning is set and False for an empty
    ''' array.
    ''' </summary>
    Public Function ChkWarning() As Boolean
        Dim i As Object = False
        Dim id As Integer
        For id = 0 To ib_warn.Length - 1
            i = i Or ib_warn(id)
        Next
        Return CType(i, Boolean)
    End Function
    ''' <summary>
    ''' Resets every warning flag.
    ''' </summary>
    Public Function CleaWarning() As Boolean
        Dim id As Integer
        For id = 0 To ib_warn.Length - 1
            ib_warn(id) = False
        Next
    End Function
    ''' <summary>
    ''' Gathers the message text ib_warn_msg holds for each set flag into one warning dialog. It
    ''' returns True when something was shown.
    ''' </summary>
    Public Function ShowWarning() As Boolean
        Const [sTop] As String = "Обращаем внимание:" & vbCrLf & vbCrLf & vbCrLf
        Dim sWrn As String = [sTop]
        Dim id As Integer
        ShowWarning = False
        For id = 0 To UBound(ib_warn, 1) - 1
            If ib_warn(id) Then
                ShowWarning = True
                sWrn &= " -  " & ib_warn_msg(id) & vbCrLf & vbCrLf
            End If
        Next
        If ShowWarning Then
            MessageBox.Show(sWrn, "Внимание!   Предупреждение о безопасности", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            ' Flags are cleared after display, so each warning is shown once until it is set
            ' again.
            CleaWarning()
        End If
    End Function
#End Region


    ''' <summary>
    ''' Typed string form of IIf that returns a String instead of Object; both arguments are
    ''' evaluated before the call.
    ''' </summary>
    Public Function IIfS(Expression As Boolean, sTruePart As String, sFalsePart As String) As String
        If Expression Then
            IIfS = sTruePart
        Else
            IIfS = sFalsePart
        End If
    End Function

    ''' <summary>
    ''' When the option is on, it opens the incoming-files form if it is not open yet, or otherwise
    ''' reloads the list in the open form.
    ''' </summary>
    Public Sub ShowInMessagesFiles()
        If Not opt.ShowFormInMessage Then Exit Sub

        Dim frmInFiles As frmInMessageFiles = CType(Application.OpenForms("frmInMessageFiles"), frmInMessageFiles)
        If IsNothing(frmInFiles) Then
            frmInFiles = New frmInMessageFiles
            frmInFiles.Show()
        Else
            frmInFiles.ReloadFiles()
        End If
    End Sub

    ''' <summary>
    ''' Passes progress for one file to the incoming-files form; unlike ShowInMessagesFiles it never
    ''' opens the form, so progress is dropped while the form is closed.
    ''' </summary>
    Public Sub ShowInMessagesFilesPercentDone(sFileName As String, iPercentDone As Integer, sDescription As String)
        If Not opt.ShowFormInMessage Then Exit Sub

        Dim frmInFiles As frmInMessageFiles = CType(Application.OpenForms("frmInMessageFiles"), frmInMessageFiles)
        If IsNothing(frmInFiles) Then Exit Sub

        frmInFiles.FilePercentDone(sFileName, iPercentDone, sDescription)
    End Sub

    ''' <summary>
    ''' Entry succeeds only if a database could be opened, its tables pass CheckTables and it holds
    ''' at least one client. ClientCount is updated only when the tables pass.
    ''' </summary>
    Private Function TryEnter(cntEntry As Short) As Boolean
        Dim isOk As Boolean
        TryEnter = False
        If Not SelectBase(cntEntry) Then Exit Function
        isOk = db.CheckTables()
        If isOk Then
            ClientCount = ClientUS.getClientCount()
        Else
            MessageBox.Show(db.GetError, L_ERR, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        TryEnter = isOk And ClientCount > 0
    End Function

    ''' <summary>
    ''' Any open connection is closed first. A normal open is tried only on the first entry
    ''' (cntEntry = 0); later entries go straight to restore.
    ''' </summary>
    Private Function SelectBase(cntEntry As Short) As Boolean
        Dim iRes As Integer = 0
        SelectBase = False
        If db IsNot Nothing AndAlso db.IsConnected Then
            db.Close()
        End If
        If cntEntry = 0 Then
            iRes = OpenBase(False)
        End If
        If iRes <> 1 Then
            ' OpenBase returns 1 when open, 0 when the file exists but will not connect, and -1
            ' when it is missing or was not found. On the first entry a 0 lets RestoreBase set the
            ' damaged file aside. On later entries iRes stays 0, which calls RestoreBase(False).
            Select Case iRes
                Case 0
                    iRes = RestoreBase(cntEntry = 0)
                Case -1
                    iRes = RestoreBase(False)
            End Select
            If iRes <> 1 Then Exit Function
            ' After a successful restore the database is opened again, and anything below 1 is
            ' failure.
            If OpenBase(True) < 1 Then Exit Function
        End If
        If db Is Nothing Then Exit Function
        If Not db.IsConnected Then Exit Function
        SelectBase = True
    End Function

    ''' <summary>
    ''' Returns 1 when a database file was copied into the data folder, 0 when the chosen folder has
    ''' none or an error occurs, and -1 when the user cancels folder selection. spathRestore records
    ''' where the copy came from.
    ''' </summary>
    Private Function RestoreBase(Optional isBaseOverLoad As Boolean = False) As Integer
        Dim sBaseName As String
        Dim dbr As New clsAccess
        sBaseName = "Client." & dbr.getExt
        dbr.SetBDName(sBaseName)
        Dim sFolderTitle, sMsg, sPath As String
        Dim sCopy As String = CStr(getUnixTime(0)) & "." & dbr.getExt
        sPath = ""
        sMsg = "" & L_BAZA & "а данных испорчена или отсутствует"
        sFolderTitle = "Выберите каталог с " & L_BAZA & "ой данных"
        RestoreBase = -1
        Try
            ' pathData is joined directly to the file name here, so it must already end with a
            ' separator. The damaged file is renamed with a time-based name instead of being
            ' deleted.
            If isBaseOverLoad AndAlso File.Exists(pathData & sBaseName) Then
                File.Move(pathData & sBaseName, pathData & sCopy)
            End If
            ' sCopy is reused: from here on it holds the backup copy name given by GetCopyName.
            sCopy = dbr.GetCopyName
            If File.Exists(UnchkPath(pathData) & "\BACKUP\" & sCopy) Then
                ' Answering No to using the backup falls back to asking the user for a folder.
                If DialogResult.No = MessageBox.Show("Внимание!" & vbCrLf & "Есть копия " & L_BAZA & "ы данных от " & CStr(FileDateTime(UnchkPath(pathData) & "\BACKUP\" & sCopy)) & vbCrLf & "Восстановить " & L_BAZA & "у данных из копии?", _
                                                     "Восстановить " & L_BAZA & "у данных из копии?", MessageBoxButtons.YesNo, MessageBoxIcon.Question) Then
                    sPath = GetFolderAPI(sFolderTitle, "")
                    If sPath.Length = 0 Then Exit Function
                    sCopy = sPath & sBaseName
                    spathRestore = sPath
                Else
                    sCopy = UnchkPath(pathData) & "\BACKUP\" & sCopy
                    spathRestore = pathData
                End If
            Else
                sPath = GetFolderAPI(sFolderTitle, "")
                If sPath.Length = 0 Then Exit Function
                sCopy = sPath & sBaseName
                spathRestore = sPath
            End If
            If Not File.Exists(sCopy) Then
                sMsg = "В выбранном каталоге отсутствует " & L_BAZA & "а данных"
                RestoreBase = 0
            Else
                ' Overwrites any database file in the data folder and sets isBaseRestore so other
                ' code can tell that this run started from a restored copy.
                File.Copy(sCopy, pathData & sBaseName, True)
                sMsg = "" & L_BAZA & "а данных восстановлена из копии за " & CStr(FileDateTime(pathData & sBaseName))
                RestoreBase = 1
                isBaseRestore = True
            End If
            ' Shown for both found and not-found outcomes, but not after a cancel.
            MessageBox.Show(sMsg, Uword(L_MSG) & "ие", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, L_ERR, MessageBoxButtons.OK, MessageBoxIcon.Error)
            RestoreBase = 0
        End Try
    End Function

    ''' <summary>
    ''' Always replaces db with a new clsAccess. An existing file is connected and gives 1 or 0. A
    ''' missing file can be searched for, and the search returns 1 only when exactly one file is
    ''' found, the user agrees to copy it and the connection succeeds.
    ''' </summary>
    Private Function OpenBase(Optional isForceOpen As Boolean = False) As Integer
        db = New clsAccess
        Dim sBaseName As String = "Client." & db.getExt
        If Not File.Exists(pathData & sBaseName) Then
            If MessageBox.Show("" & L_BAZA & "а данных отсутствует." & vbCrLf & "Произвести поиск?", Uword(L_MSG) & "ие", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
                Dim files As New System.Collections.ObjectModel.Collection(Of String)
                ' The search widens in steps: first application subfolders under the standard user
                ' and program folders.
                FindFiles(Environ("APPDATA") & "\DorveLix", sBaseName, files)
                FindFiles(Environ("APPDATA") & "\DorveLix.Net", sBaseName, files)
                FindFiles(Environ("PROGRAMFILES") & "\DorveLix", sBaseName, files)
                FindFiles(Environ("PROGRAMFILES") & "\DorveLix.Net", sBaseName, files)
                FindFiles(Environ("PROGRAMFILES(X86)") & "\DorveLix", sBaseName, files)
                FindFiles(Environ("PROGRAMFILES(X86)") & "\DorveLix.Net", sBaseName, files)
                FindFiles(Environ("LOCALAPPDATA") & "\DorveLix", sBaseName, files)
                FindFiles(Environ("LOCALAPPDATA") & "\DorveLix.Net", sBaseName, files)
                If files.Count = 0 Then
                    ' Then the roots of removable, optical and RAM drives, but only if nothing was
                    ' found so far.
                    For Each drv As DriveInfo In My.Computer.FileSystem.Drives
                        Select Case drv.DriveType
                            Case DriveType.Removable, DriveType.CDRom, DriveType.Ram
                                FindFiles(drv.RootDirectory.Name, sBaseName, files)
                        End Select
                    Next
                End If
                If files.Count = 0 Then
                    ' Last, FindFilesDir over the standard folders themselves, again only while
                    ' nothing is found.
                    FindFilesDir(Environ("APPDATA"), sBaseName, files)
                    FindFilesDir(Environ("PROGRAMFILES"), sBaseName, files)
                    FindFilesDir(Environ("PROGRAMFILES(X86)"), sBaseName, files)
                    FindFilesDir(Environ("LOCALAPPDATA"), sBaseName, files)
                End If
                If files.Count = 1 Then
                    If MessageBox.Show("Найден файл базы данных:" & vbCrLf & files(0) & vbCrLf & vbCrLf & "Скопировать для использования?", "Поиск", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
                        File.Copy(files(0), pathData & sBaseName, True)
                        OpenBase = IIf(db.Connect(pathData & sBaseName), 1, 0)
                        Exit Function
                    End If
                ElseIf files.Count > 1 Then
                    Dim sMsg As String = "Найдено несколько файлов БД:" & vbCrLf
                    For Each sFile As String In files
                        sMsg = sMsg & vbCrLf & sFile
                    Next
                    sMsg &= vbCrLf & vbCrLf & "Пожалуйста, скопируете один из них в рабочий каталог и перезапустите программу:"
                    sMsg = sMsg & vbCrLf & pathData
                    MessageBox.Show(sMsg, "Файл БД", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Try
                        ' The list is also written to a temporary file and opened in Notepad so
                        ' the user can copy a path; any failure here is ignored.
                        Dim sTmpFile As String = My.Computer.FileSystem.GetTempFileName
                        My.Computer.FileSystem.WriteAllText(sTmpFile, sMsg, False)
                        Process.Start("notepad", sTmpFile)
                    Catch ex As Exception
                    End Try
                End If
            End If
            ' Reached when the search is declined, finds nothing, finds several files or the copy
            ' is refused; SelectBase treats -1 as missing and moves on to RestoreBase(False).
            OpenBase = -1
        Else
            OpenBase = IIf(db.Connect(pathData & sBaseName), 1, 0)
        End If
    End Function

End Module
