' Holds Russian word stems and a help text as module fields, plus string helpers: spelling a money
' amount in Russian words with rubles and kopecks, splitting and reading "NAME=value" parameters,
' zero-padded and fixed-width formatting, and recursive file search. NumStr cuts an amount into
' groups of three digits, and NumStr2 and NumStr1 spell each group. NumStr1 leaves the plural
' class of its last word in the field Skl, which NumStr reads to choose the ending of each group
' noun. ParseNext fills a 1-based array that FindStrParam scans with getStrParam. FindFiles checks
' the start folder and hands off to FindFilesDir, which recurses into one collection owned by the
' caller.
Option Explicit On
Option Strict On
Option Compare Binary

Module modString

#Region "CONST"
    ''' <summary>
    ''' Word stems, several cut off before their inflected ending; they are writable Public fields,
    ''' not constants, despite the region name.
    ''' </summary>
    Public L_SGN As String = "сигнатур"
    Public L_KEY As String = "ключ"
    Public L_ECP As String = "ЭП"
    Public L_PROV As String = "проверк"
    Public L_BANK As String = "Банк"
    Public L_BAZA As String = "Баз"

    Public L_REGISTR As String = "Регистрац"
    Public L_PODP As String = "подпис"
    Public L_OWN As String = "Владелец"
    Public L_DTA As String = "дат"
    Public L_DTCREA As String = "создани"

    Public L_DOC As String = "документ"
    Public L_PLAT As String = "платеж"
    Public L_CLIENT As String = "клиент"
    Public L_KART As String = "карточк"

    Public L_FLSH As String = "носител"
    Public L_ERR As String = "Ошибка"
    Public L_DOP As String = "дополнительн"
    Public L_PARAM As String = "Параметр"

    Public L_FAM As String = "Фамили"
    Public L_NAME As String = "Имя"
    Public L_PAPA As String = "Отчеств"
    Public L_LIST As String = "спис"
    Public L_ID As String = "Идентификатор"
    Public L_MSG As String = "сообщен"

    Public L_SH As String = "счет"
    ''' <summary>
    ''' Built from L_SH when the module initializes. Fields initialize top to bottom, so L_SH must
    ''' stay above this line, or this would be just "Ра".
    ''' </summary>
    Public L_RSH As String = "Ра" & L_SH
    Public L_ZPR As String = "Запрос"
    Public L_PRL As String = "парол"
    Public L_NAMEA As String = "плательщик"
    Public L_NAMEB As String = "получател"

    Public L_BNAME As String = "Пермь"
    Public L_PNAME As String = "BCLIENT"
    Public L_FLASH As String = "съемн"
    Public L_DISK As String = "диск"

    ''' <summary>
    ''' Concatenated once from the PARAM_* names, so the parameter list and the sample command line
    ''' always use the same names as those fields.
    ''' </summary>
    Public T_HELP As String = "Программа может работать в интерактивном или автоматическом режиме," & vbCrLf &
        "для запуска в автоматическом режиме программы, необходимы параметры." & vbCrLf & vbCrLf &
        "Параметры запуска программы:" & vbCrLf &
        PARAM_COD_CLIENT & " - код клиента (последние значащие цифры расчетного счета)" & vbCrLf &
        PARAM_PSW_CLIENT & " - пароль для входа в программу" & vbCrLf &
        PARAM_NAME_FILE_EXPORT & " - название файла для экспорта " & vbCrLf &
        PARAM_PERIOD & " - количество дней, за которые запрашиваются данные" & vbCrLf & vbCrLf &
        "Пример запуска программы:" & vbCrLf &
        "BCLIENT /" & PARAM_COD_CLIENT & "=1234 /" & PARAM_PSW_CLIENT & "=abcd /" & PARAM_PERIOD & "=2 /" & PARAM_NAME_FILE_EXPORT & "=""export_1234.txt""" & vbCrLf & vbCrLf & vbCrLf &
        "Справочная информация в разработке..."

#End Region

#Region "N2S"
    ''' <summary>
    ''' Plural class of the last word NumStr1 produced: 0 after one, 1 after two to four, 2
    ''' otherwise. NumStr reads it right after each NumStr2 call, before the next call overwrites
    ''' it.
    ''' </summary>
    Private Skl As Byte
    ''' <summary>
    ''' Example: 1234567.89 gives "Один миллион двести тридцать четыре тысячи пятьсот шестьдесят
    ''' семь рублей 89 копеек." With rub False, only the words for the whole part are returned.
    ''' </summary>
    Public Function NumStr(ByVal n As Decimal, Optional ByVal rub As Boolean = True) As String
        '------------------------------------------------------------------------------
        'Вход:  N - число;  RUB - True - валюта рубли
        'Выход: прописью
        '-------------------------------------------------------------------------------

        Dim sFract As String
        Dim Resf As String
        Dim TrueF As Integer
        Dim Knp As Integer

        Dim Res As String = ""
        ' The sign is spelled once up front, and the rest works on the absolute value.
        If (n < 0) Then
            n = n * -1
            Res = "минус"
        End If

        ' Convert.ToInt32 rounds a Decimal half to even, so 0.125 gives 12 kopecks and 0.135 gives
        ' 14.
        TrueF = Convert.ToInt32((n - Fix(n)) * 100)
        Knp = CInt(Val(Microsoft.VisualBasic.Right(Format(TrueF, ""), 1)))

        n = Fix(n)

        Dim intInfo As Integer, nIntOstat As Integer

        ' The last two digits pick the ruble ending: 1234567 gives intInfo 67 and nIntOstat 7,
        ' hence "рублей".
        intInfo = CInt(Val(Microsoft.VisualBasic.Right(Format(n, ""), 2)))
        nIntOstat = CInt(Val(Microsoft.VisualBasic.Right(CStr(intInfo), 1)))

        ' 11 to 14 always take "рублей" whatever their last digit, so 11 is "рублей" while 21 is
        ' "рубль".
        If intInfo > 10 And intInfo < 15 Then
            Resf = " рублей"
        Else
            If nIntOstat = 1 Then
                Resf = " рубль"
            ElseIf nIntOstat > 1 And nIntOstat < 5 Then
                Resf = " рубля"
            Else
                Resf = " рублей"
            End If
        End If
        ' Same rule for kopecks, applied to TrueF and its last digit Knp.
        If TrueF > 10 And TrueF < 15 Then
            sFract = " копеек."
        Else
            If Knp = 1 Then
                sFract = " копейка."
            ElseIf Knp > 1 And Knp < 5 Then
                sFract = " копейки."
            Else
                sFract = " копеек."
            End If
        End If

        ' Trillions go through Double arithmetic, and the remainder is then handed to the billion
        ' step.
        If Convert.ToDouble(n) >= 1000000000000.0# Then
            Res = AddStr(Res, NumStr2(CDec(Int(Convert.ToDouble(n) / 1000000000000.0#)), True))
            ' Skl here comes from the last NumStr1 call inside the NumStr2 call just above, so 2
            ' trillion gives "триллиона".
            Select Case Skl
                Case 0
                    Res = AddStr(Res, "триллион")
                Case 1
                    Res = AddStr(Res, "триллиона")
                Case 2
                    Res = AddStr(Res, "триллионов")
            End Select
            n = CDec(Convert.ToDouble(n) - (Int(Convert.ToDouble(n) / 1000000000000.0#) * 1000000000000.0#))
        End If

        If (n >= 1000000000) Then
            Res = AddStr(Res, NumStr2(Int(n / 1000000000), True))
            Select Case Skl
                Case 0
                    Res = AddStr(Res, "миллиард")
                Case 1
                    Res = AddStr(Res, "миллиарда")
                Case 2
                    Res = AddStr(Res, "миллиардов")
            End Select
            n = n - (Int(n / 1000000000) * 1000000000)
        End If

        If (n >= 1000000) Then
            ' n is already whole, so the Int64 integer division just takes the millions group.
            Res = AddStr(Res, NumStr2(Convert.ToInt64(n) \ 1000000, True))
            Select Case Skl
                Case 0
                    Res = AddStr(Res, "миллион")
                Case 1
                    Res = AddStr(Res, "миллиона")
                Case 2
                    Res = AddStr(Res, "миллионов")
            End Select
            n = n Mod 1000000
        End If

        If (n >= 1000) Then
            ' Thousands are spelled with feminine forms, giving "одна тысяча" and "две тысячи"
            ' rather than "один" and "два".
            Res = AddStr(Res, NumStr2(Convert.ToInt64(n) \ 1000, False))
            Select Case Skl
                Case 0
                    Res = AddStr(Res, "тысяча")
                Case 1
                    Res = AddStr(Res, "тысячи")
                Case 2
                    Res = AddStr(Res, "тысяч")
            End Select
            n = n Mod 1000
        End If

        ' The last group (1 to 999) uses masculine forms, to agree with "рубль".
        If (n > 0) Then
            Res = AddStr(Res, NumStr2(n, True))
        End If

        ' A zero whole part leaves Res empty, or just "минус" for something like -0.5, which
        ' becomes "минус ноль".
        If Res = "" Then
            Res = "ноль"
        ElseIf Res = "минус" Then
            Res = Res & " " & "ноль"
        End If

        ' Uppercases only the first character and keeps the rest as built.
        NumStr = StrConv(Microsoft.VisualBasic.Mid(Res, 1, 1), vbUpperCase) & Microsoft.VisualBasic.Mid(Res, 2, Len(Res) - 1)

        If rub Then
            ' " 00" pads kopecks to two digits after a space, so 5 kopecks gives " 05".
            NumStr = NumStr & Resf & Format(TrueF, " 00") & sFract
        End If

    End Function

    ''' <summary>
    ''' Spells 0 to 999: hundreds first, then tens only when 20 or more, so 11 to 19 reach NumStr1
    ''' whole. For 234, the calls are 200, 30 and 4. For 20, the last call is NumStr1(0), which
    ''' returns "" and sets Skl to 2, giving "двадцать тысяч".
    ''' </summary>
    Private Function NumStr2(ByVal n As Decimal, ByVal male As Boolean) As String
        Dim Ss As String = ""
        If (n >= 100) Then
            Ss = NumStr1((Convert.ToInt64(n) \ 100) * 100, male)
            n = n Mod 100
        End If
        If (n >= 20) Then
            Ss = AddStr(Ss, NumStr1((Convert.ToInt64(n) \ 10) * 10, male))
            n = n Mod 10
        End If
        NumStr2 = AddStr(Ss, NumStr1(n, male))
    End Function

    ''' <summary>
    ''' Returns one word for an exact hundred, a ten, a teen or a unit, and "" for 0 or any other
    ''' value. It sets Skl as a side effect.
    ''' </summary>
    Private Function NumStr1(ByVal n As Decimal, ByVal male As Boolean) As String

        NumStr1 = ""

        ' The default class 2 covers every word except one to four, including the teens and the
        ' empty result for 0.
        Skl = 2
        Select Case n
            Case 100 : Return "сто"
            Case 200 : Return "двести"
            Case 300 : Return "триста"
            Case 400 : Return "четыреста"
            Case 500 : Return "пятьсот"
            Case 600 : Return "шестьсот"
            Case 700 : Return "семьсот"
            Case 800 : Return "восемьсот"
            Case 900 : Return "девятьсот"
            Case 11 : Return "одиннадцать"
            Case 12 : Return "двенадцать"
            Case 13 : Return "тринадцать"
            Case 14 : Return "четырнадцать"
            Case 15 : Return "пятнадцать"
            Case 16 : Return "шестнадцать"
            Case 17 : Return "семнадцать"
            Case 18 : Return "восемнадцать"
            Case 19 : Return "девятнадцать"
            Case 20 : Return "двадцать"
            Case 30 : Return "тридцать"
            Case 40 : Return "сорок"
            Case 50 : Return "пятьдесят"
            Case 60 : Return "шестьдесят"
            Case 70 : Return "семьдесят"
            Case 80 : Return "восемьдесят"
            Case 90 : Return "девяносто"
            Case 1
                Skl = 0
                If male Then
                    Return "один"
                Else
                    Return "одна"
                End If
            Case 2
                Skl = 1
                If male Then
                    Return "два"
                Else
                    Return "две"
                End If
            Case 3
                Skl = 1
                Return "три"
            Case 4
                Skl = 1
                Return "четыре"
            Case 5 : Return "пять"
            Case 6 : Return "шесть"
            Case 7 : Return "семь"
            Case 8 : Return "восемь"
            Case 9 : Return "девять"
            Case 10 : Return "десять"
        End Select
    End Function

    ''' <summary>
    ''' Joins with a single space and skips an empty side, so empty group results add no stray
    ''' spaces.
    ''' </summary>
    Private Function AddStr(ByVal S1 As String, ByVal S2 As String) As String
        If Len(S1) = 0 Then
            Return S2
        ElseIf Len(S2) = 0 Then
            Return S1
        Else
            Return S1 + " " + S2
        End If
    End Function
#End Region

    ''' <summary>
    ''' Collects the trailing run of characters that IsNumeric accepts, scanning from the end. For
    ''' "ACC001234" it returns "001234", keeping leading zeros; with no trailing digit, or for "",
    ''' it returns "0".
    ''' </summary>
    Public Function GetRightNumericID(ByVal str As String) As String
        Dim sChar As String
        Dim sResult As String = ""
        Dim i As Integer

        GetRightNumericID = "0"
        For i = str.Length - 1 To 0 Step -1
            sChar = str.Substring(i, 1)
            If Not IsNumeric(sChar) Then
                Exit For
            End If
            sResult = sChar & sResult
        Next
        If sResult.Length > 0 Then
            GetRightNumericID = sResult
        End If
    End Function

    ''' <summary>
    ''' Returns the zero-based nItem-th non-empty piece, or "" if there is none. For "a;;b;c" with
    ''' ";" and item 1, the pieces compact to a, b, c and the result is "b".
    ''' </summary>
    Public Function SubStr(ByRef stext As String, ByVal delimiter As String, ByVal nItem As Integer) As String
        Dim nCount As Integer = -1
        Dim arItems() As String
        Dim sResult As String = ""
        Dim i As Integer

        ' Empty text, an empty delimiter or a negative index return "" without splitting.
        If Not (stext.Length < 1 Or delimiter.Length < 1 Or nItem < 0) Then
            arItems = Split(stext, delimiter)
            For i = 0 To arItems.Length - 1
                If arItems(i) <> "" Then
                    nCount = nCount + 1
                    ' Non-empty pieces are moved down in place, so nCount ends as the index of the
                    ' last one kept.
                    arItems(nCount) = arItems(i)
                End If
            Next
            If nCount >= nItem Then
                sResult = arItems(nItem)
            End If
        End If
        Return sResult
    End Function

    ''' <summary>
    ''' Fills sParamUser from index 1 (index 0 is left unused) and returns the piece count. For
    ''' "/A=1 /B=2" with "/", it yields "", "A=1 ", "B=2" and returns 3. Pieces keep their spaces; a
    ''' leading or doubled separator yields an empty slot.
    ''' </summary>
    Public Function ParseNext(ByRef sParamUser() As String, ByVal stext As String, ByVal sbreak As String) As Integer
        Dim nCount As Integer
        Dim nLenBreak As Integer
        Dim nPos As Integer
        Dim nStart As Integer
        Dim sItem As String

        If Len(stext) > 0 Then
            nLenBreak = Len(sbreak)
            nPos = 1
            nStart = 1
            nCount = 0
            ' The text length is an upper bound on the number of pieces; the array is trimmed at
            ' the end.
            ReDim sParamUser(Len(stext))
            While nPos > 0
                ' When the separator sits exactly at nStart, the branch below takes the rest of
                ' the text. That piece starts with the separator, so it is stored as empty and the
                ' scan goes on after it.
                nPos = InStr(nStart, stext, sbreak)
                If nPos > nStart Then
                    sItem = Mid(stext, nStart, nPos - nStart)
                Else
                    sItem = Mid(stext, nStart)
                    ParseNext = nCount
                End If
                nCount = nCount + 1
                If StrComp(Left(sItem, nLenBreak), sbreak) <> 0 Then
                    sParamUser(nCount) = sItem
                Else
                    sParamUser(nCount) = ""
                End If
                nStart = nPos + nLenBreak
            End While
            ' Trims to exactly nCount pieces; index 0 stays empty.
            ReDim Preserve sParamUser(nCount)
        End If
        ParseNext = nCount
    End Function

    ''' <summary>
    ''' Scans indexes 1 to nstrok, matching ParseNext's layout, and returns the first non-empty
    ''' match. A parameter given with an empty value counts as not found.
    ''' </summary>
    Public Function FindStrParam(ByRef ar_str() As String, ByRef sName As String, ByRef nstrok As Integer, Optional ByVal isNoPair As Boolean = False) As String
        Dim sResult As String = ""
        Dim i As Integer
        Dim sValue As String

        For i = 1 To nstrok
            sValue = getStrParam(sName, ar_str(i), isNoPair)
            If Len(sValue) > 0 Then
                sResult = sValue
                Exit For
            End If
        Next
        Return sResult
    End Function

    ''' <summary>
    ''' Compares the trimmed, uppercased text before the first "=" with the uppercased sName, using
    ''' a binary comparison. It returns the trimmed text after "=": "psw = abcd" with name "psw"
    ''' gives "abcd". With isNoPair, the whole trimmed text must equal the name.
    ''' </summary>
    Public Function getStrParam(ByRef sName As String, ByRef sText As String, Optional ByVal isNoPair As Boolean = False) As String
        Dim nPos As Integer
        Dim sKey As String = ""

        getStrParam = ""
        nPos = InStr(1, sText, "=")
        If isNoPair Then
            sKey = UCase(Trim(sText))
        ElseIf nPos > 0 Then
            sKey = UCase(Trim(Left(sText, nPos - 1)))
        End If
        If Len(sKey) > 0 AndAlso StrComp(UCase(sName), sKey) = 0 Then
            ' In isNoPair mode, sName itself is returned as a non-empty marker that the flag is
            ' present.
            getStrParam = CStr(IIf(isNoPair, sName, Trim(Mid(sText, nPos + 1))))
        End If
    End Function

    ''' <summary>
    ''' First character uppercased, the rest lowercased, both with the current culture: "иВАНОВ"
    ''' becomes "Иванов".
    ''' </summary>
    Public Function Uword(ByVal stxt As String) As String
        If String.IsNullOrEmpty(stxt) Then
            Uword = ""
        Else
            Uword = stxt.Substring(0, 1).ToUpper() & stxt.Substring(1).ToLower()
        End If
    End Function

    ''' <summary>
    ''' Left-pads with zeros and keeps the last five characters: 42 gives "00042", and 123456 gives
    ''' "23456".
    ''' </summary>
    Public Function getStrCount5(ByVal v As Integer) As String
        Return Right("00000" & Trim(v.ToString()), 5)
    End Function

    ''' <summary>
    ''' Pads with iwide spaces, then cuts to iwide characters. Left mode keeps the start: ("ab", 5)
    ''' gives "ab   ". Right mode keeps the end: ("ab", 5, False) gives "   ab", and longer text
    ''' loses its left part. A negative width throws inside Try, so stext comes back unchanged.
    ''' </summary>
    Public Function getFixStr(ByVal stext As String, ByVal iwide As Integer, Optional ByVal isLeft As Boolean = True) As String
        Dim sb As New System.Text.StringBuilder()

        getFixStr = stext
        Try
            sb.Append(" "c, iwide)
            If Not isLeft Then
                sb.Append(stext)
                getFixStr = sb.ToString().Substring(sb.Length - iwide)
            Else
                sb.Insert(0, stext)
                getFixStr = sb.ToString().Substring(0, iwide)
            End If
        Catch ex As Exception
        End Try
    End Function

    Public Sub FindFiles(ByVal sPath As String, ByVal sFileName As String, _
                         ByVal mDstCollection As Collections.ObjectModel.Collection(Of String))

        ' Ограничим тип файлов с помощью "*.txt" или "InstallationLog.txt"         
        Try
            'Datei als ReadOnlyCollection erstellen
            If IO.Directory.Exists(sPath) Then
                ' Each folder is searched on its own, so an unreadable subfolder only drops its own results.
                FindFilesDir(sPath, sFileName, mDstCollection)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Depth-first: the matching files of a folder are appended before those of its subfolders.
    ''' Anything appended before an exception stays in mDstCollection. Duplicates are not filtered.
    ''' </summary>
    Public Sub FindFilesDir(ByVal sPath As String, ByVal sFileName As String,
                         ByVal mDstCollection As Collections.ObjectModel.Collection(Of String))

        Dim fileCollection As Collections.ObjectModel.ReadOnlyCollection(Of String)
        Dim strSubDirName As String
        ' Ограничим тип файлов с помощью "*.txt" или "InstallationLog.txt"         
        Try
            'Datei als ReadOnlyCollection erstellen, только в указанной
            If IO.Directory.Exists(sPath) Then
                ' sFileName is a wildcard pattern, applied to this folder only; recursion covers
                ' the subfolders.
                fileCollection = My.Computer.FileSystem.GetFiles(sPath,
                Microsoft.VisualBasic.FileIO.SearchOption.SearchTopLevelOnly, sFileName)
                AddStrings(fileCollection, mDstCollection)

                ' поиск в подкаталогах
                For Each strSubDirName In My.Computer.FileSystem.GetDirectories(sPath)
                    FindFilesDir(strSubDirName, sFileName, mDstCollection)
                Next
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Appends in the source's enumeration order, leaving existing items in place.
    ''' </summary>
    Public Sub AddStrings(ByVal mSrcCollection As Collections.ObjectModel.ReadOnlyCollection(Of String),
                          ByVal mDstCollection As Collections.ObjectModel.Collection(Of String))
        Dim strItem As String
        For Each strItem In mSrcCollection
            mDstCollection.Add(strItem)
        Next
    End Sub

End Module
