' Helpers that convert between the program's fixed text formats and values, check identifiers,
' report errors and manage window state. Money travels as a whole count of hundredths, and dates
' travel as ddMMyyyy text. Document-type codes map to display names and to DOCS_TYPES values.
' GetCorrAB and PutCorrAB split and join delimited counterparty records. The ListView routines
' fill rows and tag columns from CFunctions.SelectedItem. RestoreFormSetting reads the registry
' keys that SaveFormSetting writes, and MSGError honours flagModeIsAuto and feeds the event
' counter cntEvents.
Option Explicit On
Imports BClient.DocClient
Imports System.Windows.Forms
Imports System.Drawing.Printing
Imports System.Data
Imports System.Data.OleDb
Imports Microsoft.Win32
Imports System.Xml.Serialization
Imports System.Management

Partial Module modMain


#Region "Variables"
#End Region


    ''' <summary>
    ''' Reads the leading digits as the whole part, skips exactly one separator character, then
    ''' reads digits after it into a string that starts with "0". A string of length 2 means one
    ''' fractional digit, divided by 10. Anything else is divided by 100: "12.5" gives st "05" and
    ''' 12.5, "12.50" gives st "050" and 12.5, and "12" gives st "0" and 12.
    ''' </summary>
    Public Function Str2Curr(ByVal str As String) As Decimal
        Dim i As Short
        Dim st As String = ""
        Dim s As Decimal

        i = 1
        str = Trim(str)
        ' And does not short-circuit, but Mid past the end returns "" and IsNumeric("") is False,
        ' so the loop stops without an exception.
        Do While i <= Len(str) And IsNumeric(Mid(str, i, 1))
            st = st & Mid(str, i, 1)
            i = i + 1
        Loop
        s = CDec("0" & st)
        i = i + 1
        st = "0"
        Do While i <= Len(str) And IsNumeric(Mid(str, i, 1))
            st = st & Mid(str, i, 1)
            i = i + 1
        Loop
        If Len(st) = 2 Then
            s = s + CDbl(st) / 10
        Else
            s = s + CDbl(st) / 100
        End If
        Str2Curr = s
    End Function


    ''' <summary>
    ''' Expects ddMMyyyy: the day is in characters 1-2, the month in 3-4 and the year in the last
    ''' four; it is the inverse of Date2Text. CInt throws on non-digit text and DateSerial rolls
    ''' over out-of-range parts.
    ''' </summary>
    Public Function Text2Date(ByVal sdat As String) As Date
        Dim dt As Date
        dt = DateSerial(CInt(Right(sdat, 4)), CInt(Mid(sdat, 3, 2)), CInt(Left(sdat, 2)))

        Text2Date = dt
    End Function


    ''' <summary>
    ''' Trimmed short codes map to full document names, some built from the prefixes Uword(L_PLAT),
    ''' L_RSH and L_BANK. Unknown codes give "". The case list must stay in step with getDocTypeID.
    ''' </summary>
    Public Function TDocStr(ByVal mTDoc As String) As String
        Select Case Trim(mTDoc)
            Case "П"
                TDocStr = "" & Uword(L_PLAT) & "ное поручение"
            Case "ТП"
                TDocStr = "Требование-поручение"
            Case "МО"
                TDocStr = "Мемориальный ордер"
            Case "ДЧ"
                TDocStr = "Денежный чек"
            Case "РО"
                TDocStr = "Расходный кассовый ордер"
            Case "ПО"
                TDocStr = "Приходный кассовый ордер"
            Case "ПЛ"
                TDocStr = "" & Uword(L_PLAT) & "ный ордер"
            Case "ОБ"
                TDocStr = "Объявление на взнос наличными"
            Case "И"
                TDocStr = "Извещение"
            Case "Т"
                TDocStr = "" & Uword(L_PLAT) & "ное требование"
            Case "Р"
                TDocStr = "Распоряжение"
            Case "ИП"
                TDocStr = "Инкассовое поручение"
            Case "РЧ"
                TDocStr = "" & L_RSH & "ный чек"
            Case "БО"
                TDocStr = L_BANK + "овский ордер"
            Case Else
                TDocStr = ""
        End Select
    End Function

    ''' <summary>
    ''' Uses the same code set as TDocStr; any code not listed, including "", falls to DOC_MSG.
    ''' </summary>
    Public Function getDocTypeID(ByVal mTDoc As String) As DOCS_TYPES
        Select Case Trim(mTDoc)
            Case "П"
                Return DOCS_TYPES.DOC_PP
            Case "ТП"
                Return DOCS_TYPES.DOC_PT
            Case "МО"
                Return DOCS_TYPES.DOC_MO
            Case "ДЧ"
                Return DOCS_TYPES.DOC_DC
            Case "РО"
                Return DOCS_TYPES.DOC_RO
            Case "ПО"
                Return DOCS_TYPES.DOC_KO
            Case "ПЛ"
                Return DOCS_TYPES.DOC_PO
            Case "ОБ"
                Return DOCS_TYPES.DOC_OB
            Case "И"
                Return DOCS_TYPES.DOC_IZ
            Case "Т"
                Return DOCS_TYPES.DOC_T
            Case "Р"
                Return DOCS_TYPES.DOC_R
            Case "ИП"
                Return DOCS_TYPES.DOC_IP
            Case "РЧ"
                Return DOCS_TYPES.DOC_RC
            Case "БО"
                Return DOCS_TYPES.DOC_BO
            Case Else
                Return DOCS_TYPES.DOC_MSG
        End Select
    End Function

#Region "Check"

    ''' <summary>
    ''' Accepts 10 to 12 characters after trimming, and a leading "F" is stripped first. With 12
    ''' left, the first check digit is ExInn of the first ten and the second is ExInn of those ten
    ''' plus the first, and both must match the last two. Any other length compares the last
    ''' character with ExInn of the rest.
    ''' </summary>
    Public Function bInnChk(ByVal sinn As String) As Boolean
        Dim mInnChk, mInnFix, mInnSumm As String
        Dim mLen As Integer
        bInnChk = False

        sinn = Trim(sinn)
        mLen = Len(sinn)
        If mLen >= 10 And mLen <= 12 Then
            If Left(sinn, 1) = "F" Then    'Если первый F-ка - убираем
                mLen = mLen - 1
                sinn = Right(sinn, mLen)
            End If
            If mLen = 12 Then 'проверка для физ. лица
                mInnChk = Right(sinn, 2)            'inn на проверку
                sinn = Left(sinn, mLen - 2)         'первые 10
                mInnFix = ExInn(sinn)               'контрольная сумма
                mInnSumm = ExInn(sinn & mInnFix)
                bInnChk = (mInnChk = (mInnFix & mInnSumm))

            Else  'Юридическое лицо
                mInnChk = Right(sinn, 1)        'последняя цифра
                sinn = Left(sinn, mLen - 1)     'первые 9
                bInnChk = (mInnChk = ExInn(sinn))
            End If
        Else
            bInnChk = False
        End If
    End Function


    ''' <summary>
    ''' Needs a 9-digit numeric BIC and a non-empty numeric account. Three digits from the BIC get
    ''' weights 7, 1 and 3: "0" plus BIC characters 5-6 when KSCH is empty, otherwise BIC characters
    ''' 7-9. Then each account digit except position 9 gets the repeating 7,1,3 weight. Position 9
    ''' must equal ((b Mod 10)*3) Mod 10; for b = 125 that is 5*3 = 15, so "5".
    ''' </summary>
    Public Function CheckRschKR(ByVal BIC As String, ByVal KSCH As String, ByVal sch As String) As Boolean
        Dim i, b, j, v As Integer
        Dim mKF As String

        CheckRschKR = False
        If Len(BIC) <> 9 Or Not IsNumeric(BIC) Or Len(sch) = 0 Or Not IsNumeric(sch) Then
            Exit Function
        End If

        If Len(KSCH) = 0 Then
            mKF = "0" & Mid(BIC, 5, 2)
        Else
            mKF = Mid(BIC, 7, 3)
        End If

        b = CInt(Mid(mKF, 1, 1)) * 7 'На вес 7 берем первую кр.цифру
        b = b + CInt(Mid(mKF, 2, 1)) * 1 'На вес 1 берем вторую кр.цифру
        b = b + CInt(Mid(mKF, 3, 1)) * 3 'На вес 3 берем третью кр.цифру

        v = Len(sch)
        ' The For bound is read once, so reusing v for the weight inside the loop does not change
        ' the number of passes.
        For i = 1 To v
            If i <> 9 Then
                j = GetDigit(Mid(sch, i, 1))
                ' Positions past 20 give Mid "" and Val 0, so any extra account digits carry no
                ' weight.
                v = CInt(Val(Mid("71371371371371371371", i, 1))) 'и на значение т.к. 7,1,3 -- это коэф-ты счета
                b = b + j * v
            End If
        Next i
        CheckRschKR = (Mid(sch, 9, 1) = Trim(Str((b Mod 10) * 3 Mod 10))) 'на 9-м месте нашей строки должн быть:
    End Function

#End Region


    ''' <summary>
    ''' Fields from indFrom are INN (up to 12, trimmed), account (up to 20), name, BIC (up to 9,
    ''' untrimmed), correspondent account, then "bank name,city". Too few fields throws inside the
    ''' Try and is swallowed, leaving whatever was already assigned.
    ''' </summary>
    Public Sub GetCorrAB(ByVal cor As clsCorr, strFrom As String, ByVal indFrom As Integer, ByVal delim As String)

        Try
            Dim sArr() As String
            sArr = strFrom.Split(delim)
            With cor
                .INN = "" & Trim(Left(sArr(indFrom), 12))
                .RSCH = "" & Trim(Left(sArr(indFrom + 1), 20))
                .Name = "" & sArr(indFrom + 2)
                With .Bank
                    .BIC = "" & Left(sArr(indFrom + 3), 9)
                    .KSCH = "" & Trim(Left(sArr(indFrom + 4), 20))
                    Dim s As String = "" & sArr(indFrom + 5)
                    ' Only the first comma separates name from city; any later parts are dropped.
                    sArr = s.Split(",")
                    .Name = sArr(0)
                    If sArr.Length > 1 Then .City = sArr(1)
                End With
            End With

        Catch ex As Exception
        End Try
    End Sub

#Region "User"

    ' Возвращает ФИО пользователя
    Public Function gUserFIO(ByVal sUserName As String) As String
        ' Three trailing spaces guarantee a separator on each of the three passes. "abc def ghi"
        ' gives "Abc D.G.". The first word keeps its trailing space because Mid takes myPos-1
        ' characters from position 2.
        Dim sFio As String = ""
        sUserName = sUserName & "   "

        Dim myPos As Int16
        Dim iCount As Int16 = 1 'индекс-счетчик
        Do
            myPos = InStr(1, sUserName, " ")
            If myPos > 0 Then
                If iCount = 1 Then
                    sFio = UCase(Left(sUserName, 1)) & LCase(Mid(sUserName, 2, myPos - 1))
                Else
                    sFio = sFio & UCase(Left(sUserName, 1)) & "."
                End If
                sUserName = Right(sUserName, Len(sUserName) - myPos)
            Else
                Exit Do
            End If
            iCount = iCount + 1
        Loop While (iCount <= 3)

        ' A single word makes passes 2 and 3 see only spaces, producing "Abc  . ."; removing the
        ' last four characters leaves "Abc ".
        If Right(sFio, 4) = " . ." Then sFio = Left(sFio, Len(sFio) - 4)
        gUserFIO = sFio
    End Function

#End Region

#Region "Events"

    ''' <summary>
    ''' The dialog is skipped in automatic mode so unattended runs never block. The event is still
    ''' logged unless NOLogEvent is set, and the title defaults to "ОШИБКА" in both places.
    ''' </summary>
    Public Sub MSGError(ByVal msgText As String, Optional ByVal msgType As String = "", Optional ByVal NOLogEvent As Boolean = False)
        If Not flagModeIsAuto Then
            MessageBox.Show(msgText, IIf(msgType.Length = 0, "ОШИБКА", msgType), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
        If Not NOLogEvent Then
            LogEvent(IIf(msgType.Length = 0, "ОШИБКА", msgType), msgText)
        End If

    End Sub


    Public Sub LogEvent(ByVal TypeEvent As String, ByVal TextEvent As String)
        GenerateEvent(TypeEvent, TextEvent)
    End Sub

    ''' <summary>
    ''' Once cntEvents passes 1000, no further events are created and 0 is returned. Otherwise the
    ''' counter rises only when Generate reports success, and the running count is returned.
    ''' </summary>
    Public Function GenerateEvent(ByVal EType As String, ByVal EText As String) As Integer
        Dim Event1 As New clsEvent
        GenerateEvent = 0
        If cntEvents > 1000 Then Exit Function
        If Event1.Generate(EType, EText) Then
            cntEvents = cntEvents + 1
        End If
        Event1 = Nothing
        GenerateEvent = cntEvents

    End Function

#End Region

#Region "Folders"


    Public Function GetFolderAPI(ByVal Title As String, ByVal StartFolder As String) As String
        Dim shellobj As New System.Windows.Forms.FolderBrowserDialog

        ' An empty StartFolder falls back to the MyComputer special folder.
        shellobj.SelectedPath = IIf(StartFolder.Length > 0, StartFolder, Environment.GetFolderPath(Environment.SpecialFolder.MyComputer))
        shellobj.Description = Title
        ' Cancel returns ""; a chosen path goes through chkPath.
        If DialogResult.OK = shellobj.ShowDialog Then
            Return chkPath(shellobj.SelectedPath)
        Else
            Return ""
        End If

    End Function
#End Region

#Region "Format"
    ''' <summary>
    ''' Overload chosen when indFrom is a Short. Unlike the Integer version it has no Try, so a
    ''' short record raises an exception to the caller.
    ''' </summary>
    Public Sub GetCorrAB(ByRef cor As clsCorr, ByRef strFrom As String, ByVal indFrom As Short, ByVal delim As String)
        Dim sArr() As String = strFrom.Split(delim)
        With cor
            .INN = Trim(Left(sArr(indFrom), 12))
            .RSCH = Trim(Left(sArr(indFrom + 1), 20))
            .Name = sArr(indFrom + 2)
            With .Bank
                .BIC = Left(sArr(indFrom + 3), 9)
                .KSCH = Trim(Left(sArr(indFrom + 4), 20))
                Dim s As String = sArr(indFrom + 5)
                sArr = s.Split(",")
                .Name = sArr(0)
                If sArr.Length > 1 Then .City = sArr(1)
            End With
        End With

    End Sub

    ''' <summary>
    ''' Numeric text counts hundredths: "12345" gives 123.45. Non-numeric text reaches End Function
    ''' and returns 0. A conversion error is shown but not logged, because NOLogEvent is True.
    ''' </summary>
    Public Function Text2Currency(ByVal tc As String) As Decimal
        Try
            If IsNumeric(tc) Then
                Return CDbl(tc) / 100
            End If
        Catch e As Exception
            MSGError(System.Reflection.MethodInfo.GetCurrentMethod.ToString & " - " & e.Message, , True)
        End Try
    End Function

    ''' <summary>
    ''' The value is converted to text with the current culture, and any comma is turned into a dot
    ''' for use in SQL: 12,5 becomes "12.5".
    ''' </summary>
    Public Function NumSQL(ByVal num) As String
        Dim sres As String = num
        sres = sres.Replace(",", ".")
        Return sres
    End Function
    Public Function Date2Text(ByVal dt As Date) As String
        Dim sres As String = Format(dt, "ddMMyyyy")
        Return sres
    End Function

    ''' <summary>
    ''' Inverse of Text2Currency: 123.45 becomes "12345". Decimal.Round uses banker's rounding, so
    ''' 0.125 gives 12.5, which rounds to 12.
    ''' </summary>
    Public Function Currency2Text(ByVal cur As Decimal) As String
        Dim s As String = Decimal.Round(cur * 100).ToString
        Return s
    End Function

    ''' <summary>
    ''' Writes six fields, each followed by delim, including a trailing one. The last field is
    ''' GetBankName rather than name and city, so it is read back through GetCorrAB's comma split.
    ''' </summary>
    Public Function PutCorrAB(ByVal cor As clsCorr, ByVal delim As String) As String
        With cor
            PutCorrAB = .INN & delim
            PutCorrAB = PutCorrAB & .RSCH & delim
            PutCorrAB = PutCorrAB & .Name & delim
            With .Bank
                PutCorrAB = PutCorrAB & .BIC & delim
                PutCorrAB = PutCorrAB & .KSCH & delim
                PutCorrAB = PutCorrAB & .GetBankName & delim
            End With
        End With
    End Function

#End Region


#Region "ListView"

    ''' <summary>
    ''' Walks the 1-based ListFields of CFunctions.SelectedItem and counts selected fields in j. The
    ''' first goes into ListItem.Text and later ones into a new subitem. SubItems(0) is the item
    ''' text itself, so after Add the new subitem sits at index j, matching column j. The headers
    ''' come from SetHeaders with the same SelectedItem, so the selection must not change between
    ''' the two calls.
    ''' </summary>
    Public Sub SetListItem(ByVal obj As Object, ByRef ListItem As ListViewItem, ByRef lview As ListView)

        'для каждого атрибута в ListField
        '   если Selected, то
        '      добавл. в ListItem в нужном порядке
        Dim ListF As colListField
        ListF = CFunctions.SelectedItem.ListFields
        Dim j As Integer = 0

        Try
            Dim i As Integer
            Dim ListField As clsListField

            For i = 1 To ListF.Count
                ListField = ListF.Item(i)
                If ListField.Selected Then
                    If j = 0 Then
                        ListItem.Text = obj.AttribText(ListField.AttribIndex)
                        If lview.Columns.Count > 0 Then
                            ' Each row re-tags its column, so the tag reflects the last row added.
                            SetTypeColumn(lview.Columns(j), ListItem.Text)
                        End If
                    Else
                        ListItem.SubItems.Add("")
                        ListItem.SubItems.Item(j).Text = obj.AttribText(ListField.AttribIndex)
                        If lview.Columns.Count > 0 Then
                            SetTypeColumn(lview.Columns(j), ListItem.SubItems.Item(j).Text)
                        End If
                    End If
                    j = j + 1
                End If
            Next

        Catch e As OverflowException
        Catch ex As Exception
            ' An OverflowException is ignored silently, while other errors show a message but are
            ' not logged.
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod.ToString & " - " & ex.ToString, L_ERR, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try


    End Sub

    ''' <summary>
    ''' Tag codes: 0 is text, 1 is integer, 2 is decimal and 3 is date. Text that parses as a date
    ''' but also passes isDecimal is tagged 2. Text whose Val is 0, including "0", stays 0.
    ''' </summary>
    Public Sub SetTypeColumn(ByRef col As ColumnHeader, ByRef stext As String)
        col.Tag = 0
        Try
            Dim Dt As Date
            If Date.TryParse(stext, Dt) Then
                If isDecimal(stext) Then col.Tag = 2 Else col.Tag = 3
            Else
                If Val(stext) <> 0 Then
                    If isDecimal(stext) Then
                        col.Tag = 2
                    Else
                        Dim I As Integer
                        ' Val returns a Double, which is turned back into text; values beyond the
                        ' Int32 range fail to parse and the tag stays 0.
                        If Integer.TryParse(Val(stext), I) Then col.Tag = 1
                    End If
                End If
            End If
        Catch e As OverflowException
            col.Tag = 0
        End Try
    End Sub


#End Region

    ''' <summary>
    ''' Both parameters are ignored; the headers come only from CFunctions.SelectedItem.
    ''' </summary>
    Public Sub SetHeaders(ByRef lv As ListView, ByRef ListFields As colListField)
        CFunctions.SelectedItem.SetHeaders(lv.Columns)
    End Sub


#Region "ControlForms"
    ''' <summary>
    ''' Set form position by registry
    ''' </summary>
    Public Sub RestoreFormSetting(ByVal frm As System.Windows.Forms.Form, Optional ByVal bOnlyTopLeft As Boolean = False)
        ' Object variables start as Nothing, so the Finally checks are valid even when an early
        ' Exit Sub leaves keys unopened.
        Dim regMainKey As RegistryKey, regFolderKey As RegistryKey, regSubKey As RegistryKey
        Dim regRootKey As RegistryKey = Nothing
        Dim wbuf As Int16
        Dim ScrSize As Rectangle = Screen.PrimaryScreen.WorkingArea

        Try
            With frm
                If opt.ComFormSetting Then
                    ' The path is HKCU\Software\DorveLix\Form Setting.Net\<form name>. A missing
                    ' level exits, and Finally still closes any opened keys.
                    regRootKey = My.Computer.Registry.CurrentUser.OpenSubKey("Software")
                    regFolderKey = regRootKey.OpenSubKey("DorveLix", True)
                    If regFolderKey Is Nothing Then
                        Exit Sub
                    End If
                    regMainKey = regFolderKey.OpenSubKey("Form Setting.Net", True)
                    If regMainKey Is Nothing Then
                        Exit Sub
                    End If
                    regSubKey = regMainKey.OpenSubKey(.Name, True)
                    If regSubKey Is Nothing Then
                        Exit Sub
                    End If

                    ' A missing or non-Int16 value makes TryParse set wbuf to 0, so a stored value
                    ' beyond ±32767 reads back as 0.
                    Int16.TryParse(regSubKey.GetValue("Left", "").ToString, wbuf)
                    If wbuf >= 0 Then .Left = wbuf
                    Int16.TryParse(regSubKey.GetValue("Width", "").ToString, wbuf)
                    If Not bOnlyTopLeft Then .Width = wbuf
                    Int16.TryParse(regSubKey.GetValue("Top", "").ToString, wbuf)
                    If wbuf > 0 Then .Top = wbuf
                    Int16.TryParse(regSubKey.GetValue("Height", "").ToString, wbuf)
                    If Not bOnlyTopLeft Then .Height = wbuf
                End If

                ' This clamping runs even when ComFormSetting is off.
                If ScrSize.Width < frm.Width Then frm.Width = ScrSize.Width - 10
                If ScrSize.Height < frm.Height Then frm.Height = ScrSize.Height - 10


                wbuf = ScrSize.Height
                ' The non-client height is Height minus ClientRectangle.Height. With a working
                ' area of 1000, a form height of 300, client height 270 and Top 800, the bottom
                ' 1100 exceeds 970, so Top becomes 700 - 30 = 670.
                If (.Top + .Height) > (wbuf - (.Height - .ClientRectangle.Height)) Then
                    If .MaximizeBox Or .MinimizeBox Then
                        If .Height >= wbuf Then .Height = wbuf - (.Height - .ClientRectangle.Height)
                    End If
                    .Top = (wbuf - .Height) - (.Height - .ClientRectangle.Height)
                    If .Top < 0 Then .Top = 0
                End If
                wbuf = ScrSize.Width
                ' A form that runs past the right edge moves to the left edge and, unless only the
                ' position is kept, takes the full width.
                If (.Left + .Width) > wbuf Then
                    .Left = 0
                    If Not bOnlyTopLeft Then .Width = wbuf
                End If

            End With

        Catch e As Exception
            MSGError(System.Reflection.MethodInfo.GetCurrentMethod.ToString & " - " & e.Message, , True)
        Finally
            If regSubKey IsNot Nothing Then regSubKey.Close()
            If regMainKey IsNot Nothing Then regMainKey.Close()
            If regFolderKey IsNot Nothing Then regFolderKey.Close()
            If regRootKey IsNot Nothing Then regRootKey.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Save form Position in the registry
    ''' </summary>
    Public Sub SaveFormSetting(ByVal frm As System.Windows.Forms.Form, Optional ByVal bOnlyTopLeft As Boolean = False)
        Dim regMainKey As RegistryKey, regRootKey As RegistryKey, regFolderKey As RegistryKey, _
                    regSubKey As RegistryKey

        ' Values are written as integers and read back through Int16.TryParse in
        ' RestoreFormSetting, so only positions and sizes within the Int16 range round-trip.
        Try
            If opt.ComFormSetting Then
                With frm
                    ' Software must be opened writable here, because missing levels are created
                    ' beneath it.
                    regRootKey = My.Computer.Registry.CurrentUser.OpenSubKey("Software", True)
                    regFolderKey = regRootKey.OpenSubKey("DorveLix", True)
                    If regFolderKey Is Nothing Then
                        regFolderKey = regRootKey.CreateSubKey("DorveLix")
                        If regFolderKey Is Nothing Then Exit Sub
                    End If
                    regMainKey = regFolderKey.OpenSubKey("Form Setting.Net", True)
                    If regMainKey Is Nothing Then
                        regMainKey = regFolderKey.CreateSubKey("Form Setting.Net", RegistryKeyPermissionCheck.ReadWriteSubTree)
                        If regMainKey Is Nothing Then Exit Sub
                    End If
                    regSubKey = regMainKey.OpenSubKey(.Name, True)
                    If regSubKey Is Nothing Then
                        regSubKey = regMainKey.CreateSubKey(.Name, RegistryKeyPermissionCheck.ReadWriteSubTree)
                        If regSubKey Is Nothing Then Exit Sub
                    End If
                    regSubKey.SetValue("Left", .Left)
                    If Not bOnlyTopLeft Then regSubKey.SetValue("Width", .Width)
                    regSubKey.SetValue("Top", .Top)
                    If Not bOnlyTopLeft Then regSubKey.SetValue("Height", .Height)
                End With

                regSubKey.Close()
                regMainKey.Close()

            End If
        Catch e As Exception
            MSGError(System.Reflection.MethodInfo.GetCurrentMethod.ToString & " - " & e.Message, , True)
        Finally
            If regSubKey IsNot Nothing Then regSubKey.Close()
            If regMainKey IsNot Nothing Then regMainKey.Close()
            If regFolderKey IsNot Nothing Then regFolderKey.Close()
            If regRootKey IsNot Nothing Then regRootKey.Close()
        End Try
    End Sub

#End Region

#Region "Password"
    ''' <summary>
    ''' The login form gets its title only when one is given. GetPassword receives the predefined
    ''' client code and a flag that is True when that code is empty, and its integer result is
    ''' returned as is.
    ''' </summary>
    Public Function GetClientPassword(Optional ByVal Title As String = "", Optional ByVal ClientCodPred As String = "") As Integer
        Dim frmLogin As New frmLogin

        If Len(Title) > 0 Then frmLogin.lbTitle.Text = Title
        GetClientPassword = frmLogin.GetPassword(ClientCodPred, ClientCodPred.Length = 0)

        frmLogin = Nothing
    End Function


    ''' <summary>
    ''' Passes both values by reference to GetPasswordA, so that call can change the caller's
    ''' variables.
    ''' </summary>
    Public Function GetClientPasswordAuto(ByRef ClientCodPred As Integer, ByRef psw As String) As Integer
        Dim frmLogin As New frmLogin

        GetClientPasswordAuto = frmLogin.GetPasswordA(ClientCodPred, psw)

        frmLogin = Nothing
    End Function
#End Region


End Module
