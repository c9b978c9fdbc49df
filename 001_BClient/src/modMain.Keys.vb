' Shared client helpers that mix two passwords into one string, convert dates to and from a custom
' seconds count, colour list rows, and split a date range into request periods. They also pack a
' private/public key file pair into one compressed box file and unpack it again, read and write
' key folder paths in the registry, start external processes and run the exit sequence. The key
' box written by SaveKeyToBox is read back by LoadKeyFromBox. Both use the layout of a 3-character
' serial, the private part, a C_PASW_IS_MIXED separator character, then the public part. Text is
' turned into bytes with code page 1251 throughout.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Text

Partial Module modMain

	''' <summary>
	''' Combines two strings byte by byte into one of nlen-1 characters, prefixed with
	''' Chr(C_PASW_IS_MIXED). It returns "" when either input is empty or nlen &lt; 2.
	''' </summary>
	Public Function Mixer(ByRef s_A As String, ByRef s_B As String, ByVal nlen As Integer) As String

		Dim ib() As Byte
		Dim nLoops As Integer
		Dim i, idx As Integer

		Dim wfile(), wfile1() As Byte
		Mixer = ""
		If Len(s_A) = 0 Or Len(s_B) = 0 Then Exit Function
		If nlen < 2 Then Exit Function
		' From here on nlen is the number of output bytes, one fewer than requested.
		nlen -= 1

		wfile = Encoding.GetEncoding(1251).GetBytes(s_A)

		' The loop count is enough for repeated copies of s_A to cover nlen bytes. With nlen=4 and
		' s_A="ab": 4\2+1=3 copies at offsets 0, 2 and 4 give "ababab".
		nLoops = nlen \ wfile.Length + 1

		ReDim wfile1(Math.Max(nlen, Math.Max(s_A.Length, s_B.Length)) * 2)
		ReDim ib(nlen)

		For i = 1 To nLoops
			' Each copy is at most nlen bytes long and starts where the previous copy ended, so a
			' short s_A is tiled and a long one is cut to nlen.
			Array.Copy(wfile, 0, wfile1, (i - 1) * IIf(wfile.Length > nlen, nlen, wfile.Length), IIf(wfile.Length > nlen, nlen, wfile.Length))
		Next
		For i = 1 To nlen
			' Masks byte i with 55+3*i, which is 58 for i=1 and 61 for i=2.
			idx = wfile1(i - 1) Xor (55 + 3 * i)
			ib(i - 1) = CByte(idx)
		Next
		wfile = Encoding.GetEncoding(1251).GetBytes(s_B)

		' s_B is tiled over the same buffer, overwriting s_A's bytes in the first nlen positions.
		nLoops = nlen \ Len(s_B) + 1
		For i = 1 To nLoops
			Array.Copy(wfile, 0, wfile1, (i - 1) * IIf(wfile.Length > nlen, nlen, wfile.Length), IIf(wfile.Length > nlen, nlen, wfile.Length))
		Next


		ReDim wfile(nlen)
		For i = 1 To nlen
			idx = wfile1(i - 1) Xor (55 + 3 * i)
			wfile(i - 1) = CByte(idx)
		Next
		ReDim wfile1(nlen)
		For i = 1 To nlen
			' Both inputs already carry the mask, so XOR-ing the mask a third time leaves A xor B
			' xor (55+3*i) for each position.
			idx = ib(i - 1) Xor wfile(i - 1) Xor (55 + 3 * i)
			' A zero result becomes 255, so no output character is zero.
			If idx = 0 Then idx = 255
			wfile1(i - 1) = CByte(idx)
		Next
		Mixer = Chr(C_PASW_IS_MIXED) & Encoding.GetEncoding(1251).GetString(wfile1, 0, nlen)


	End Function

	Public Sub SetTextBoxStyle(ByRef tb As TextBox, ByVal NewStyle As Integer)
		' ES_NUMBER as the window style gives it (user32 is not there under Mono): only digits are typed.
		If (NewStyle And ES_NUMBER) = 0 Then Exit Sub
		' Removing the handler before adding it keeps repeated calls from attaching NumberKeyPress
		' more than once.
		RemoveHandler tb.KeyPress, AddressOf NumberKeyPress
		AddHandler tb.KeyPress, AddressOf NumberKeyPress
	End Sub
	Private Sub NumberKeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
		' Control characters such as Backspace still pass, so the user can edit the box.
		If Not Char.IsDigit(e.KeyChar) AndAlso Not Char.IsControl(e.KeyChar) Then e.Handled = True
	End Sub

	''' <summary>
	''' Adds the current time of day, as seconds, to the date-only count from the overload below.
	''' </summary>
	Public Function getUnixTime(Optional ByVal year As Integer = 0) As Long
		getUnixTime = getUnixTime(Date.Now, year) + Date.Now.Hour * 3600 + Date.Now.Minute * 60 + Date.Now.Second
	End Function
	''' <summary>
	''' Counts seconds from 1 January of the base year as fixed multipliers for whole years, months
	''' and days. The base year is the year argument when it is above 0, else 1970. The time of day
	''' of dt is ignored.
	''' </summary>
	Public Function getUnixTime(ByVal dt As DateTime, Optional ByVal year As Integer = 0) As Long
		Dim lvY, lvM, lvD As Long
		' считаем от 1 января 1970 года
		getUnixTime = 0
		lvD = dt.Day - 1
		lvM = dt.Month - 1
		lvY = dt.Year
		lvY -= IIf(year > 0, year, 1970)
		lvY = lvY * 31556926
		lvM = lvM * 2629743
		lvD = lvD * 86400

		getUnixTime = lvY + lvM + lvD
	End Function
	''' <summary>
	''' Reverses getUnixTime. Integer division by the same year and month multipliers, then by
	''' 86400, gives the year, month and day. The date is rebuilt with DateSerial, and the leftover
	''' seconds are added as the time of day.
	''' </summary>
	Public Function getFromUnixTime(ByVal lval As Long, Optional ByVal year As Integer = 0) As DateTime
		Dim lvY, lvM, lvD As Long
		Dim dtResult As DateTime
		Dim ost, lv As Long
		lvY = lval \ 31556926
        'ост.
		lv = lval - (lvY * 31556926)
		lvM = lv \ 2629743
        'ост.
		ost = lvM * 2629743
		lv = lv - ost
		lvD = lv \ 86400
		lvY += IIf(year > 0, year, 1970)
		dtResult = DateSerial(lvY, lvM + 1, lvD + 1)
        ' Recomputes the count for the rebuilt date so that lv holds only the seconds left after
        ' whole days.
        lv = lval - getUnixTime(dtResult, year)
		Dim HH As Integer = lv \ 3600
		Dim lv2 As Integer = lv - (HH * 3600)
		Dim mm As Integer = (lv2 \ 60)
		Dim ss As Integer = lv2 - (mm * 60)
		dtResult = dtResult.AddSeconds(lv)
		getFromUnixTime = dtResult
	End Function

    ''' <summary>
    ''' Sets a list row's text colour. Message documents are coloured by edit state, where Save is
    ''' blue and anything else black. Other documents are coloured by status. A status with no case
    ''' leaves col at its default Color value. The function always returns True.
    ''' </summary>
    Public Function SetColorDoc(ByVal li As ListViewItem, ByVal docStatus As G_STATUS_DOC, ByVal docType As DOCS_TYPES, Optional ByVal docEdit As G_STATUS_EDIT = G_STATUS_EDIT.GB_SE_CANCEL) As Boolean
        Dim col As System.Drawing.Color
        Select Case docType
            Case DOCS_TYPES.DOC_MSG
                Select Case docEdit

                    Case G_STATUS_EDIT.GB_SE_SAVE
                        col = System.Drawing.Color.Blue
                    Case Else
                        col = System.Drawing.Color.Black
                End Select

            Case Else
                Select Case docStatus
                    Case G_STATUS_DOC.GB_D_SAVE
                        col = System.Drawing.Color.Green
                    Case G_STATUS_DOC.GB_D_ERR
                        col = System.Drawing.Color.Red
                    Case G_STATUS_DOC.GB_D_CANCEL
                        col = System.Drawing.Color.DarkRed
                    Case G_STATUS_DOC.GB_D_NO_ERR

                        col = System.Drawing.Color.Blue

                    Case G_STATUS_DOC.GB_D_SIGN
                        col = System.Drawing.Color.Magenta
                    Case G_STATUS_DOC.GB_D_SENT
                        col = System.Drawing.Color.DarkOrange

                    Case G_STATUS_DOC.GB_D_RECEIVED, G_STATUS_DOC.GB_D_RECEIVEDT, G_STATUS_DOC.GB_D_RECEIVEDTY
                        col = System.Drawing.Color.Black

                    Case G_STATUS_DOC.GB_D_KART
                        col = System.Drawing.Color.Black
                    Case Else

                End Select

        End Select
        li.ForeColor = col
        SetColorDoc = True
    End Function
    ''' <summary>
    ''' Accounts with isPP are black, or dark grey when closed. Other accounts are blue, or dark
    ''' green when closed. The function always returns True.
    ''' </summary>
    Public Function SetColorSch(ByVal li As ListViewItem, ByRef cs As clsSchet) As Boolean
        Dim col As System.Drawing.Color
        If cs.isPP Then
            col = System.Drawing.Color.Black
            If cs.isClosed Then
                col = System.Drawing.Color.DarkGray
            End If
        Else
            col = System.Drawing.Color.Blue
            If cs.isClosed Then
                col = System.Drawing.Color.DarkGreen
            End If
        End If
        li.ForeColor = col
        SetColorSch = True
    End Function


	''' <summary>
	''' Shows the text in a modal frmMsgBox and returns the form's ReturnCode after it closes. The
	''' title and text are cut to 64000 characters, and the print button is shown only when
	''' PrintingEnable is set.
	''' </summary>
	Public Function ShowText(ByVal stext As String, ByVal sTitle As String, ByVal PrintingEnable As Boolean, Optional ByVal sButtonName As String = "Печать", Optional ByVal sButtonExitName As String = "Отмена") As Boolean
		Dim msfrm As frmMsgBox
		msfrm = New frmMsgBox

		With msfrm
			.Text = Left(sTitle, 64000)
			.Showtext = Left(stext, 64000)
			.cmdPrint.Text = sButtonName
			.cmdPrint.Visible = PrintingEnable
			.cmdExit.Text = sButtonExitName
            msfrm.ShowDialog()
            ShowText = .ReturnCode
        End With
		msfrm = Nothing
	End Function

    Public Sub CheckMailBox(ByRef StatusBar As StatusStrip)
        Dim files() As String
        Dim cnt As Integer

        ' Counts every file directly inside pathData\IN\; subfolders are not searched.
        files = IO.Directory.GetFiles(pathData & "\IN\", "*.*", IO.SearchOption.TopDirectoryOnly)
        cnt = files.Length
		With StatusBar.Items("IN_MSG")

			' With no files, the status item's text and tooltip are cleared instead of showing
			' "0".
			If cnt = 0 Then
				.Text = ""
				.ToolTipText = ""
			Else
                .Text = CStr(cnt) & " вх."
                .ToolTipText = "Внимание! Не обработаны " & L_MSG & "ия из " & L_BANK & "а."
			End If
		End With

        files = IO.Directory.GetFiles(pathData & "\OUT\", "*.*", IO.SearchOption.TopDirectoryOnly)
        cnt = files.Length
        With StatusBar.Items("OUT_MSG")

            If cnt = 0 Then
                .Text = ""
                .ToolTipText = ""
            Else
                .Text = CStr(cnt) & " исх."
                .ToolTipText = "Внимание! Есть " & L_MSG & "ия для отправки в " & L_BANK & "."
            End If
        End With
    End Sub

	''' <summary>
	''' Builds and saves turnover and payment-document requests for a date range. It returns False
	''' as soon as any period fails to save.
	''' </summary>
	Public Function CreateRqOborot(ByVal dtStart As Date, ByVal dtStop As Date, Optional ByVal sschet As String = "", Optional ByVal isAutoPilot As Boolean = False) As Boolean

		Dim rqob As clsRequestOborot
		Dim rqplatd As clsRequestPlatd
        Dim dt As Date
        Dim duration As Integer
		Dim MAX_COUNT_DAY_PERIOD As Integer = 32
		Dim flagBigPeriod As Boolean

		rqob = New clsRequestOborot
		rqplatd = New clsRequestPlatd

		CreateRqOborot = False
		Dim isSaved As Boolean = True
		' An explicit account wins. Without one, the filter's account is used, or every account
		' when the filter holds L_ALL_RSCHET. With neither, the request account lists keep their
		' initial values.
		If Len(sschet) > 0 Then
			' редактируем один счет
			rqob.SchetList = sschet.Trim
			rqplatd.SchetList = rqob.SchetList
		Else
			If Len(cFILTER.fNSCH) > 0 Then
				If cFILTER.fNSCH = L_ALL_RSCHET Then
					rqob.SchetList = ClientUS.GetRSCH_CSV_ALL(False)
				Else
					rqob.SchetList = ClientUS.GetNNSCH(cFILTER.fNSCH)
				End If
				rqplatd.SchetList = rqob.SchetList
			End If
		End If

        dt = Date.Today
        ' The end date is capped at today, and reversed bounds are swapped so that dtStart is
        ' never later than dtStop.
        If dtStop > dt Then dtStop = dt

        ' Сделаем первой датой - начальной
        If dtStart > dtStop Then
			dt = dtStart
			dtStart = dtStop
			dtStop = dt
		End If

		' количество дней в запросе
        duration = DateDiff("d", dtStart, dtStop, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)

		' Set when the range crosses a year boundary, which forces splitting even for short
		' ranges.
		flagBigPeriod = dtStop.Year > dtStart.Year

		' Long ranges are cut into periods of 33 days, inclusive. For days 1 to 70 of one year,
		' the periods are 1–33, 34–66 and 67–70.
		If duration > MAX_COUNT_DAY_PERIOD Or flagBigPeriod Then
			dt = dtStart.AddDays(-1)

			Do
				dtStart = dt.AddDays(1)
				dt = dtStart.AddDays(MAX_COUNT_DAY_PERIOD)
				' Only the first period that crosses a year end is cut at the last day of the
				' start year, because the flag is then cleared.
				If flagBigPeriod And dt.Year > dtStart.Year Then
					dt = DateSerial(dtStart.Year, 12, 31)
					flagBigPeriod = False
                End If

				If dt > dtStop Then dt = dtStop

				' Periods saved before a failure remain saved; the loop stops at the first False.
				If Not SaveRQ(isAutoPilot, rqob, rqplatd, dtStart, dt) Then

					isSaved = False
					Exit Do

				End If

			Loop While dt < dtStop

		Else

			isSaved = SaveRQ(isAutoPilot, rqob, rqplatd, dtStart, dtStop)
		End If


		' Refreshes the inbox and outbox counters on the start form's status bar.
		CheckMailBox(IfrmStart.StBar)
		CreateRqOborot = isSaved

		rqplatd = Nothing
		rqob = Nothing

	End Function

	''' <summary>
	''' Applies the same capping, swapping and 33-day/year-end splitting as CreateRqOborot, but
	''' returns the periods as clsO items instead of saving requests. It returns Nothing if anything
	''' throws.
	''' </summary>
	Public Function getListDates(ByVal dtStart As Date, ByVal dtStop As Date) As List(Of clsO)
		Dim dt As Date
		Dim duration As Integer
		Dim MAX_COUNT_DAY_PERIOD As Integer = 32
		Dim flagBigPeriod As Boolean
		Dim co As clsO
        Dim listO As List(Of clsO)
        Try
            listO = New List(Of clsO)

            dt = Date.Today
            If dtStop > dt Then dtStop = dt

            ' Сделаем первой датой - начальной
            If dtStart > dtStop Then
                dt = dtStart
                dtStart = dtStop
                dtStop = dt
            End If

            ' количество дней в запросе
            duration = DateDiff("d", dtStart, dtStop, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)

            flagBigPeriod = dtStop.Year > dtStart.Year

            ' This instance is used only by the single-period branch; the loop creates a new clsO
            ' for each period.
            co = New clsO ' даже если один проход. Или когда меньше года

            If duration > MAX_COUNT_DAY_PERIOD Or flagBigPeriod Then
                dt = dtStart.AddDays(-1)

                Do
                    dtStart = dt.AddDays(1)
                    dt = dtStart.AddDays(MAX_COUNT_DAY_PERIOD)
                    If flagBigPeriod And dt.Year > dtStart.Year Then
                        dt = DateSerial(dtStart.Year, 12, 31)
                        flagBigPeriod = False
                    End If
                    If dt > dtStop Then dt = dtStop
                    co = New clsO
                    co.DateBegin = dtStart
                    co.DateEnd = dt
                    listO.Add(co)
                Loop While dt < dtStop


            Else
                co.DateBegin = dtStart
                co.DateEnd = dtStop
                listO.Add(co)
            End If
            Return listO

        Catch ex As Exception
            Return Nothing
        End Try

	End Function

    ''' <summary>
    ''' Read-only boxes keep their colour. Editable ones turn light yellow on focus and white
    ''' otherwise.
    ''' </summary>
    Public Sub textBackColor(ByVal ctrl As TextBox, ByVal isFocus As Boolean)
        If ctrl.ReadOnly Then
            Exit Sub
        Else
            ctrl.BackColor = IIf(isFocus, System.Drawing.Color.LightYellow, System.Drawing.Color.White)
        End If
    End Sub

	Public Function ReadStrFile(ByRef fName As String, ByRef sErr As String) As String
		Dim asw() As Byte
		ReDim asw(-1)
		ReadStrFile = ""
		' Returns "" when the file cannot be loaded. The bytes are decoded as code page 1251. The
		' blank-padded copy keeps LoadBinFile quiet and leaves the caller's sErr as it was.
		If LoadBinFile(fName, asw, sErr & " ") Then ReadStrFile = Encoding.GetEncoding(1251).GetString(asw)
	End Function

	''' <summary>
	''' Packs the private and public key files into one compressed box file and deletes both
	''' originals, but only after the box has been saved.
	''' </summary>
	Public Function SaveKeyToBox(ByRef fprivate As String, ByRef fpublic As String, ByRef boxName As String, ByRef sError As String) As Boolean
		Dim toSave, sData As String
		Dim iresult As Integer, inumidx As Integer
        Dim sNew, sChek, sNameFile As String
        Dim sErrPriv As String = " "
        Dim sErrPub As String = " "
		toSave = ""
        SaveKeyToBox = False
		If Not File.Exists(fprivate) Or Not File.Exists(fpublic) Then Exit Function

		sNameFile = Path.GetFileName(fprivate)
		' The 3 characters after the first "_S" in the private file name become the serial. A name
		' without "_S" after its first character gives "000".
		inumidx = InStr(1, sNameFile, "_S", CompareMethod.Binary)
        sNew = CStr(IIf(inumidx > 1, Mid(sNameFile, inumidx + 2, 3), "000"))
		' sNameFile is reused to hold the private file's content.
		sNameFile = ReadStrFile(fprivate, sErrPriv)
        sChek = ReadStrFile(fpublic, sErrPub)
        iresult = Len(sNameFile) + Len(sChek)
        ' ключи не прочитались - разбираться будем потом
        If Len(sNameFile) > 0 And Len(sChek) > 0 And sErrPriv.Trim.Length = 0 And sErrPub.Trim.Length = 0 Then
            ' Layout: serial (3 chars), private content, separator character, public content.
            ' LoadKeyFromBox splits on the first separator.
            sData = sNew & sNameFile & Chr(C_PASW_IS_MIXED) & sChek
            If Compress2(sData, toSave, 6, iresult + 1) Then
                If SaveTextToFile(toSave, boxName) Then
                    Kill(fprivate)
                    Kill(fpublic)
                    SaveKeyToBox = True
                End If
            End If

        Else
            ' On a read failure both error texts are returned, one per line.
            sError = sErrPriv & vbNewLine & sErrPub
        End If
    End Function
    ''' <summary>
    ''' Unpacks a box made by SaveKeyToBox into spath. It returns True only when the key belongs to
    ''' ClientUS.idClient and both files are written.
    ''' </summary>
    Public Function LoadKeyFromBox(ByRef boxName As String, ByRef spath As String, ByRef sError As String, Optional ByVal flagMove As Boolean = True) As Boolean
		Dim cKEy As clsKey
		Dim toLoad, dataLoad As String
		Dim iresult As Long, inumidx As Integer
		Dim psk, puk, sPubName As String
		Dim sNew, sChek As String
		LoadKeyFromBox = False
        sChek = " "
		dataLoad = ""


		cKEy = New clsKey
		LoadKeyFromBox = False

        If Not File.Exists(boxName) Then
            sError = "Не найден файл с новыми " & L_KEY & "ами"
        Else

            toLoad = ReadStrFile(boxName, sChek)

            If Len(toLoad) > 0 And sChek.Trim.Length = 0 Then

                iresult = Len(toLoad)
                If Decompress2(toLoad, dataLoad, iresult) Then
                    inumidx = InStr(1, dataLoad, Chr(C_PASW_IS_MIXED), CompareMethod.Binary)
					' A separator before position 2, or none at all (InStr returns 0), is treated
					' as a bad format.
					If inumidx < 2 Then
						sError = "неверный формат файла"
					Else
						sNew = Left$(dataLoad, 3)
                        ' The private part starts at character 4, after the 3-character serial,
                        ' and ends just before the separator.
                        sChek = Mid(dataLoad, 4, inumidx - 4)
                        psk = Mid(dataLoad, inumidx + 1)
                        cKEy.OwnerPRIVATE_KEY = sChek
                        ' The private part is loaded into clsKey, and the client id it reports
                        ' must match the current client before anything on disk is touched.
                        If cKEy.OwnerGetKEYIdCln(True) = ClientUS.idClient Then
                            ' A positive serial gives names like "PRI_S012.<id>" and
                            ' "PUB_S012.<id>". A serial of "000" or a non-numeric one gives
                            ' "PRIVAT_K.<id>" and "PUBLIC_K.<id>". Here puk is the private file
                            ' name and psk holds the public content.
                            Integer.TryParse(sNew, inumidx)
                            If inumidx > 0 Then
                                puk = Left$("PRIVAT_K.", 3) & "_S" & sNew & "." & ClientUS.idClient
                                sPubName = Left$("PUBLIC_K.", 3) & "_S" & sNew & "." & ClientUS.idClient
                            Else
                                puk = "PRIVAT_K" & "." & ClientUS.idClient
                                sPubName = "PUBLIC_K" & "." & ClientUS.idClient
                            End If
                            If flagMove AndAlso Not Directory.Exists(spath & С_FOLDER_OLD_KEYS) Then Directory.CreateDirectory(spath & С_FOLDER_OLD_KEYS)
                            ' Existing key files are moved into the old-keys folder, overwriting
                            ' copies already there, when flagMove is set and the folder exists;
                            ' otherwise they are deleted.
                            If IO.File.Exists(spath & puk) Then
                                If flagMove And Directory.Exists(spath & С_FOLDER_OLD_KEYS) Then
                                    MoveFile(spath & puk, spath & С_FOLDER_OLD_KEYS & "\" & puk, True)
                                Else
                                    Kill(spath & puk)
                                End If
                            End If
                            If IO.File.Exists(spath & sPubName) Then
                                If flagMove And Directory.Exists(spath & С_FOLDER_OLD_KEYS) Then
                                    MoveFile(spath & sPubName, spath & С_FOLDER_OLD_KEYS & "\" & sPubName, True)
                                Else
                                    Kill(spath & sPubName)
                                End If
                            End If

                            LoadKeyFromBox = SaveTextToFile(sChek, spath & puk)
                            ' The And keeps False if either of the two writes failed.
                            LoadKeyFromBox = LoadKeyFromBox And SaveTextToFile(psk, spath & sPubName)

                            sError = ""
                        Else
                            sError = "" & L_KEY & " не принадлежит " & L_CLIENT & "у"

                        End If

                    End If
                Else
                    sError = "файла не распаковался"
                End If
            Else
                ' When the box could not be read, the reader's error text is returned as the
                ' error.
                sError = sChek
            End If
        End If

	End Function

	''' <summary>
	''' Copies sFrom to sTo, first clearing read-only on an existing target and deleting it. When
	''' flagKill is set, the source is deleted after the copy.
	''' </summary>
	Public Function MoveFile(ByVal sFrom As String, ByVal sTo As String, Optional ByVal flagKill As Boolean = False) As Boolean
		MoveFile = False
		Try

			If File.Exists(sFrom) Then
				If File.Exists(sTo) Then
					File.SetAttributes(sTo, File.GetAttributes(sTo) And Not FileAttributes.ReadOnly)
					File.Delete(sTo)
				End If
				File.Copy(sFrom, sTo)
				If flagKill Then File.Delete(sFrom)

			End If

			' The result is whether the target exists. It can be True even when sFrom was missing,
			' if sTo was already there.
			MoveFile = File.Exists(sTo)
		Catch ex As Exception
			' Errors are shown in a message box with the method name, and the result stays False.
			MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod.ToString & " - " + ex.Message, L_ERR, MessageBoxButtons.OK, MessageBoxIcon.Error)
		End Try
	End Function

	''' <summary>
	''' Reads a key folder from an application subkey under HKCU\Software. isKeyDoc selects which of
	''' the two values is read. It returns "" when the subkey or value is missing, and otherwise
	''' passes the path through chkPath.
	''' </summary>
	Public Function GetPathKey(Optional ByVal isKeyDoc As Boolean = False) As String
		Dim pathKey As String
		Dim md As Microsoft.Win32.RegistryKey
		pathKey = ""
		GetPathKey = ""

		md = My.Computer.Registry.CurrentUser.OpenSubKey("Software")

		Dim mdApp As Microsoft.Win32.RegistryKey = md.OpenSubKey("AKB Perm", False)
		If mdApp IsNot Nothing Then
			' The Software key is closed once the subkey is open, and md then refers to the
			' subkey, which is closed below.
			md.Close()
			md = mdApp

			If isKeyDoc Then
				pathKey = CStr(md.GetValue("Path to keys doc", ""))
			Else
				pathKey = CStr(md.GetValue("Path to keys", ""))
			End If

		End If
		md.Close()
		If pathKey.Length > 0 Then GetPathKey = chkPath(pathKey)

	End Function

	''' <summary>
	''' Writes the path into the same registry value GetPathKey reads. Nothing is written when the
	''' subkey is missing. The return value is always "".
	''' </summary>
	Public Function SetPathKey(ByVal spath As String, Optional ByVal isKeyDoc As Boolean = False) As String
		Dim pathKey As String
		Dim md As Microsoft.Win32.RegistryKey
		pathKey = ""

		md = My.Computer.Registry.CurrentUser.OpenSubKey("Software")

		Dim mdApp As Microsoft.Win32.RegistryKey = md.OpenSubKey("AKB Perm", True)
		If mdApp IsNot Nothing Then
			md.Close()
			md = mdApp

            If isKeyDoc Then
                md.SetValue("Path to keys doc", spath)
            Else
                md.SetValue("Path to keys", spath)
            End If


		End If
		md.Close()

		SetPathKey = ""

	End Function

	''' <summary>
	''' Encodes text as code page 1251 bytes plus one zero byte at the end, then as Base64. Empty or
	''' null input gives "".
	''' </summary>
	Public Function toAString(ByVal src As String) As String
		Dim a() As Byte
		Dim iL As Integer
		toAString = ""

		If String.IsNullOrEmpty(src) Then Exit Function

		ReDim a(-1)
		iL = src.Length
		ReDim a(iL) ' +1 символ \0

		' The char count is used as the byte count, which holds because code page 1251 uses one
		' byte per character.
		Encoding.GetEncoding(1251).GetBytes(src, 0, iL, a, 0)
		toAString = Convert.ToBase64String(a)

	End Function
	''' <summary>
	''' Reverses toAString, so the zero byte added there comes back as a trailing character. Invalid
	''' Base64 is swallowed, giving "".
	''' </summary>
	Public Function fromAString(ByVal src As String) As String
		Dim a() As Byte

		fromAString = ""

		Try

			If String.IsNullOrEmpty(src) Then Exit Function

			ReDim a(-1)

			fromAString = Encoding.GetEncoding(1251).GetString(Convert.FromBase64String(src))



		Catch ex As Exception

		End Try
	End Function
    ''' <summary>
    ''' Starts a program, blocks until it exits, and returns its process Id, or 0 if it could not be
    ''' started.
    ''' </summary>
    Public Function WaitForProcessToEnd(ByVal Exe As String, Optional ByVal Arguments As String = "", Optional ByVal WorkingDirectory As String = "", Optional ByVal isSilent As Boolean = False) As Integer
        Dim myProcess As Process
        myProcess = New Process
        myProcess.StartInfo.FileName = Exe
        myProcess.StartInfo.Arguments = Arguments
        myProcess.StartInfo.CreateNoWindow = True
        If isSilent Then
            myProcess.StartInfo.RedirectStandardInput = True
            myProcess.StartInfo.RedirectStandardError = True
            myProcess.StartInfo.RedirectStandardOutput = True
            ' don't wrap the new process with the cmd /c shell
            myProcess.StartInfo.UseShellExecute = False
        End If
        If WorkingDirectory <> "" Then myProcess.StartInfo.WorkingDirectory = WorkingDirectory
        Try

            Cursor.Current = Cursors.WaitCursor
            myProcess.Start()
            Cursor.Current = Cursors.Default
            If isSilent Then
                ' The asynchronous reads drain the redirected output and error streams while
                ' WaitForExit blocks.
                myProcess.BeginOutputReadLine()
                myProcess.BeginErrorReadLine()
            End If
            myProcess.WaitForExit()
            WaitForProcessToEnd = myProcess.Id

        Catch ex As Exception
            Cursor.Current = Cursors.Default
            MessageBox.Show("При запуске приложения:" & vbCrLf & ex.Message, L_ERR, MessageBoxButtons.OK, MessageBoxIcon.Error)
            WaitForProcessToEnd = 0


        End Try
        myProcess.Dispose()
        myProcess = Nothing
    End Function
    ''' <summary>
    ''' Starts a program without waiting and returns its Id, or 0 on failure. In auto mode the shell
    ''' is not used and no error box is shown.
    ''' </summary>
    Public Function CreateProcessNoWait(ByVal Exe As String, Optional ByVal Arguments As String = "", Optional ByVal WorkingDirectory As String = "") As Integer
        Dim myProcess As Process
        myProcess = New Process

        myProcess.StartInfo.FileName = Exe
        myProcess.StartInfo.Arguments = Arguments

        If WorkingDirectory <> "" Then myProcess.StartInfo.WorkingDirectory = WorkingDirectory
        Try

            Cursor.Current = Cursors.WaitCursor
            myProcess.StartInfo.UseShellExecute = Not flagModeIsAuto
            myProcess.Start()
            Cursor.Current = Cursors.Default
            CreateProcessNoWait = myProcess.Id

        Catch ex As Exception
            If Not flagModeIsAuto Then MessageBox.Show("При запуске приложения:" & vbCrLf & ex.Message, L_ERR, MessageBoxButtons.OK, MessageBoxIcon.Error)
            CreateProcessNoWait = 0

            Cursor.Current = Cursors.Default
        End Try

        myProcess = Nothing

    End Function

    ''' <summary>
    ''' When ChekExit allows it, the shutdown steps run in order: options, form settings, a stop
    ''' event naming user, machine and sMac, temp files, the database connection, old backups. Any
    ''' exception still returns True so the exit goes ahead.
    ''' </summary>
    Public Function IsExit() As Boolean
        Dim result As Boolean
        Try
            result = ChekExit()
            If result Then
                opt.isExit()
                SaveFormSetting(IfrmStart, False)
                GenerateEvent("СТОП", "завершение работы " & My.Application.Info.AssemblyName & ", " & Environment.GetEnvironmentVariable("USERname") & "@" & Environment.GetEnvironmentVariable("COMPUTERNAME") & "-" & sMac)

                CleaTempFiles()
                If db.IsConnected Then db.Close()
                ClearOldBackups()
            End If
            IsExit = result
        Catch ex As Exception
            IsExit = True

        End Try
    End Function
    ''' <summary>
    ''' As written this returns True in both auto and interactive modes.
    ''' </summary>
    Public Function ChekExit() As Boolean
        Dim cnt As Short
        cnt = 0
        ChekExit = True
        If flagModeIsAuto Then
            ChekExit = True
            Exit Function
        End If
    End Function
End Module
