' Converts payment orders between clsPlatd objects and the line-based key=value text of the
' 1CClientBankExchange format. ImportDocs reads a file, splits it at each СекцияДокумент= marker,
' checks the header block with GetHeader, and turns each section into a clsPlatd with getRecord,
' collecting a report of missing fields in m_StrError. Doc2Str1C does the reverse for a single
' document. Set1CHeader, SetSchetBlock and Set1CFooter produce the surrounding file parts, which
' callers are expected to join in that order. The private constants are key fragments shared by
' both directions, so changing one changes both reading and writing.
Imports System.Text

Public Class clsPlatd1C
    ''' <summary>
    ''' Key fragments of the exchange format; full keys are built by joining them, e.g. C_PAYER
    ''' &amp; C_RSCH &amp; C_ACCOUNT gives ПлательщикРасчСчет. C_DATE holds only "Дат", so the full
    ''' "Дата" keys appear as literals elsewhere.
    ''' </summary>
    Const C_HEAD As String = "1CClientBankExchange"
    Const C_VERSION As String = "ВерсияФормата=1.02"
    Const C_TYPE_CODE As String = "Кодировка=Windows"
    Const C_SENDER As String = "Отправитель"
    Const C_RECEIVER As String = "Получатель"
    Const C_DATE As String = "Дат"
    Const C_CREATE As String = "Создания"
    Const C_TIME As String = "Время"
    Const C_BEGIN As String = "Начала"
    Const C_END As String = "Конца"
    Const C_RSCH As String = "Расч"
    Const C_ACCOUNT As String = "Счет"
    Const C_DOC As String = "Документ"
    Const C_SECT As String = "Секция"
    Const C_NUM As String = "Номер"
    Const C_SUM As String = "Сумма"
    Const C_PAYER As String = "Плательщик"
    Const C_INN As String = "ИНН"
    Const C_KPP As String = "КПП"
    Const C_BANK As String = "Банк"
    Const C_BIK As String = "БИК"
    Const C_KOR As String = "Кор"
    Const C_VID As String = "Вид"
    Const C_SROK As String = "Срок"
    Const C_PLAT As String = "Платежа"
    Const C_OPLATA As String = "Оплаты"
    Const C_QUEUE As String = "Очередность"
    Const C_F101 As String = "СтатусСоставителя"
    Const C_POK As String = "Показатель"
    Const C_KBK As String = "КБК"
    Const C_OKATO As String = "ОКАТО"
    Const C_OSN As String = "Основания"
    Const C_PERIOD As String = "Периода"
    Const C_TIP As String = "Типа"
    Const C_NAZN As String = "Назначение"
    Const C_ENDDOC As String = "Конец"
    Const C_FILE As String = "Файла"

    Const C_TYP_DOC As String = "Платежное поручение"
    Const C_ME As String = "Клиентская система Образец"
    Const C_1C As String = "Бухгалтерский учет"

    Const C_ERR As String = "Ошибка в поле "

    Const C_SPISAN As String = "Списано"
    Const C_POSTUP As String = "Поступило"
    Const C_BEGIN2 As String = "Начальный"
    Const C_END2 As String = "Конечный"

    Const C_OST As String = "Остаток"
    Const C_ITOG As String = "Всего"
    Const C_KOD As String = "Код"
    ''' <summary>
    ''' The first three fixed lines of the file, ending with an open "Отправитель=" whose value and
    ''' the Получатель line come from m_headExport or m_headImport.
    ''' </summary>
    Dim m_header As String = C_HEAD & vbCrLf & _
                             C_VERSION & vbCrLf & _
                             C_TYPE_CODE & vbCrLf & _
                             C_SENDER & "="

    Private m_header2 As String
    Private m_foot As String = C_ENDDOC & C_FILE & vbCrLf
    Private m_headExport As String = C_ME & vbCrLf & _
                               C_RECEIVER & "=" & C_1C & vbCrLf

    Private m_headImport As String = C_1C & vbCrLf & _
                               C_RECEIVER & "=" & C_ME & vbCrLf
    'Конструктор
    Sub New()
        ' The creation date and time are captured once here, so every header this instance builds
        ' carries the same timestamp. Both use the current culture's short date and long time
        ' formats.
        m_header2 = "Дата" & C_CREATE & "=" & Date.Now.ToShortDateString & vbCrLf & _
                    C_TIME & C_CREATE & "=" & Date.Now.ToLongTimeString & vbCrLf
    End Sub

    Dim m_collDoc As New Collection
    Private m_ImportName As String = "1c_to_kl.txt"

    Private m_StrError As String = ""
    ''' <summary>
    ''' Joins a multi-line value into one line, trying CRLF first and then LF+CR. Each piece is
    ''' followed by a space, so "a" CRLF "b" becomes "a b " with a trailing space. When neither
    ''' separator splits the text, s comes back unchanged. The ar buffer is overwritten.
    ''' </summary>
    Private Function CutCRLF(ByRef ar() As String, ByRef s As String) As String
        Dim n As Integer = ParseNext(ar, s, vbCrLf)
        If n = 0 Then n = ParseNext(ar, s, vbLf & vbCr)
        If n Then
            Dim r As String = ""
            For i As Integer = 1 To n
                r = r & ar(i) & " "
            Next
            Return r
        Else
            Return s
        End If
    End Function
    'Возвращает количество строк
    Private Function CutNStr(ByRef ar() As String, ByRef s As String, ByVal MaxChars As Integer) As Long
        ' Splits s into lines of roughly MaxChars for numbered output fields, filling ar from
        ' index 1. Without spaces it cuts fixed slices: 100 characters with MaxChars 50 gives n =
        ' 100/50+1 = 3, so slices 1 and 2 are full and slice 3 is empty. With spaces, whole words
        ' are added until the line reaches MaxChars, so a line can run past the limit. For
        ' example, with MaxChars 10, "aaaa bbbb cccc" gives "aaaa bbbb " and "cccc " and returns
        ' 2. If the text ends exactly at a flush, the last returned line is empty.
        Dim t() As String = {}
        Dim n As Integer = ParseNext(t, s, " ")
        If n = 0 Then
            n = Val(Len(s) / MaxChars + 1)
            ReDim ar(n)
            For i As Integer = 1 To n
                ar(i) = Mid(s, (i - 1) * MaxChars + 1, MaxChars)
            Next
            Return n
        Else
            ReDim ar(n)
            Dim cur As String = ""
            Dim k As Integer = 1
            For i As Integer = 1 To n
                cur = cur & t(i) & " "
                If Len(cur) >= MaxChars Then
                    ar(k) = cur
                    k += 1
                    cur = ""
                End If
            Next
            ar(k) = cur
            Return k
        End If
    End Function
    ''' <summary>
    ''' ImportDocs treats an empty result as a file with nothing to import.
    ''' </summary>
    Private Function File2Str(ByVal sFileName As String) As String
        Return modMain.ReadStrFile(sFileName, m_StrError)
    End Function
    ''' <summary>
    ''' Header values set by GetHeader from the part of the import file before the first document
    ''' section.
    ''' </summary>
    Private m_dateBegin As String
    Private m_dateEnd As String
    Private m_RSCH As String
    ''' <summary>
    ''' Returns True only when the C_HEAD marker is found in the header lines and РасчСчет has a
    ''' non-empty value. The two dates are stored as read, whatever their format.
    ''' </summary>
    Private Function GetHeader(ByRef ar_str() As String) As Boolean
        GetHeader = False
        Dim k As Integer = UBound(ar_str)
        If Len(FindStrParam(ar_str, C_HEAD, k, True)) = 0 Then Exit Function
        m_dateBegin = FindStrParam(ar_str, "ДатаНачала", k, False)
        If Not IsDate(m_dateBegin) Then GetHeader = False
        m_dateEnd = FindStrParam(ar_str, "ДатаКонца", k, False)
        If Not IsDate(m_dateEnd) Then GetHeader = False
        m_RSCH = FindStrParam(ar_str, "РасчСчет", k, False)
        If Len(m_RSCH) > 0 Then GetHeader = True
    End Function
    ''' <summary>
    ''' Fills a new clsPlatd from one document section's lines and collects a " - field" line in
    ''' sErrorDoc for each missing or invalid required field. num counts the 16 required fields:
    ''' number, date, sum, both accounts, both INNs, both names, both bank names, both BICs, payer
    ''' correspondent account, priority and purpose. Each field can add at most one, so reaching 16
    ''' means every field passed. Because cplatd is replaced by a new object here, every document
    ''' added by ImportDocs is a separate instance.
    ''' </summary>
    Private Function getRecord(ByRef ar_str() As String, ByRef cplatd As clsPlatd, ByRef sErrorDoc As String) As Boolean
        getRecord = False

        Dim k As Integer = UBound(ar_str)
        cplatd = New clsPlatd
        Dim num As Integer = 0
        sErrorDoc = ""
        cplatd.NPLAT = FindStrParam(ar_str, C_NUM, k, False)
        If Len(cplatd.NPLAT) > 0 Then
            num += 1
        Else
            sErrorDoc &= " - Номер" & vbCrLf
        End If
        Dim s As String = FindStrParam(ar_str, "Дата", k, False)
        If Len(s) > 0 And IsDate(s) Then
            cplatd.DPLAT = ShowDate(CDate(s))
            num += 1
        Else
            sErrorDoc &= " - Дата" & vbCrLf
        End If

        s = FindStrParam(ar_str, C_SUM, k, False)
        ' Removes group separators other than ',' and '.', and spaces, and maps both ',' and '.' to
        ' the current decimal separator. "1 234,50" and "1234.50" both parse as 1234.50 in either culture.
        Dim grpSep As String = Application.CurrentCulture.NumberFormat.NumberGroupSeparator
        If grpSep = "," Or grpSep = "." Then grpSep = " "
        Dim money As String = s.Trim.Replace(grpSep, "") _
                                  .Replace(" ", "").Replace(",", Application.CurrentCulture.NumberFormat.NumberDecimalSeparator).Replace(".", Application.CurrentCulture.NumberFormat.NumberDecimalSeparator)
        s = money
        Dim isParsed As Boolean = Decimal.TryParse(s, cplatd.SPLAT)
        ' TryParse leaves zero when the text does not parse, so an unreadable sum is reported the
        ' same way as a zero or negative one.
        If cplatd.SPLAT > 0 Then
            num += 1
        Else
            sErrorDoc &= " - Сумма" & vbCrLf
        End If
        ' The account is read under the РасчСчет key first, then under the plain Счет key.
        ' Doc2Str1C writes both keys, so either form is accepted.
        cplatd.a.RSCH = FindStrParam(ar_str, "ПлательщикРасчСчет", k, False)
        If Len(cplatd.a.RSCH) > 0 Then
            num += 1
        Else
            cplatd.a.RSCH = FindStrParam(ar_str, "ПлательщикСчет", k, False)
            If Len(cplatd.a.RSCH) > 0 Then
                num += 1
            Else
                sErrorDoc &= " - ПлательщикСчет" & vbCrLf
            End If
        End If
        cplatd.a.INN = FindStrParam(ar_str, "ПлательщикИНН", k, False)
        If Len(cplatd.a.INN) > 0 Then
            num += 1
            ' An INN of 10 characters or fewer is accepted without a check. A longer value is cut
            ' at the first "/" or "\" (for example "1234567890/123456789" becomes "1234567890"),
            ' limited to 12 characters, and then checked with bInnChk. A failed check takes back
            ' the point already counted.
            If Len(cplatd.a.INN) > 10 Then
                s = getLeftParam(cplatd.a.INN)
                If Len(s) Then cplatd.a.INN = s
                cplatd.a.INN = Left(cplatd.a.INN, 12)
                If Not bInnChk(cplatd.a.INN) Then
                    num -= 1
                    sErrorDoc &= " - ПлательщикИНН" & vbCrLf
                End If
            End If
        Else
            sErrorDoc &= " - ПлательщикИНН" & vbCrLf
        End If
        cplatd.a.KPP = FindStrParam(ar_str, "ПлательщикКПП", k, False)
        ' A КПП longer than 9 characters is shortened to its first 9, and a missing КПП is not
        ' reported.
        If Len(cplatd.a.KPP) > 9 Then
            cplatd.a.KPP = Left(cplatd.a.KPP, 9)
        End If
        cplatd.a.Name = FindStrParam(ar_str, "Плательщик1", k, False)
        If Len(cplatd.a.Name) > 0 Then
            num += 1
        Else
            sErrorDoc &= " - Плательщик1" & vbCrLf
        End If
        cplatd.a.Bank.Name = FindStrParam(ar_str, "ПлательщикБанк1", k, False)
        If Len(cplatd.a.Bank.Name) > 0 Then
            num += 1
        Else
            sErrorDoc &= " - ПлательщикБанк1" & vbCrLf
        End If
        cplatd.a.Bank.City = FindStrParam(ar_str, "ПлательщикБанк2", k, False)
        cplatd.a.Bank.BIC = FindStrParam(ar_str, "ПлательщикБИК", k, False)
        If Len(cplatd.a.Bank.BIC) > 0 Then
            num += 1
        Else
            sErrorDoc &= " - ПлательщикБИК" & vbCrLf
        End If

        cplatd.a.Bank.KSCH = FindStrParam(ar_str, "ПлательщикКорСчет", k, False)
        If Len(cplatd.a.Bank.KSCH) > 0 Then
            num += 1
        Else
            sErrorDoc &= " - ПлательщикКорСчет" & vbCrLf
        End If

        cplatd.b.RSCH = FindStrParam(ar_str, "ПолучательРасчСчет", k, False)
        If Len(cplatd.b.RSCH) > 0 Then
            num += 1
        Else
            cplatd.b.RSCH = FindStrParam(ar_str, "ПолучательСчет", k, False)
            If Len(cplatd.b.RSCH) > 0 Then
                num += 1
            Else
                sErrorDoc &= " - ПолучательСчет" & vbCrLf
            End If
        End If
        cplatd.b.INN = FindStrParam(ar_str, "ПолучательИНН", k, False)
        If Len(cplatd.b.INN) > 0 Then
            num += 1
            If Len(cplatd.b.INN) > 10 Then
                s = getLeftParam(cplatd.b.INN)
                If Len(s) Then cplatd.b.INN = s
                cplatd.b.INN = Left(cplatd.b.INN, 12)
                If Not bInnChk(cplatd.b.INN) Then
                    num -= 1
                    sErrorDoc &= " - ПолучательИНН" & vbCrLf
                End If
            End If
        Else
            sErrorDoc &= " - ПолучательИНН" & vbCrLf
        End If
        cplatd.b.KPP = FindStrParam(ar_str, "ПолучательКПП", k, False)
        If Len(cplatd.b.KPP) > 9 Then
            cplatd.b.KPP = Left(cplatd.b.KPP, 9)
        End If
        ' The Получатель value is written by Doc2Str1C as "ИНН <inn> <name>", so getReceiverString
        ' strips that prefix to get back the name alone.
        cplatd.b.Name = getReceiverString(FindStrParam(ar_str, C_RECEIVER, k, False))
        If Len(cplatd.b.Name) > 0 Then
            num += 1
        Else
            sErrorDoc &= " - Получатель1" & vbCrLf
        End If
        cplatd.b.Bank.Name = FindStrParam(ar_str, "ПолучательБанк1", k, False)
        If Len(cplatd.b.Bank.Name) > 0 Then
            num += 1
        Else
            sErrorDoc &= " - ПолучательБанк1" & vbCrLf
        End If

        cplatd.b.Bank.City = FindStrParam(ar_str, "ПолучательБанк2", k, False)
        cplatd.b.Bank.BIC = FindStrParam(ar_str, "ПолучательБИК", k, False)
        If Len(cplatd.b.Bank.BIC) > 0 Then
            num += 1
        Else
            sErrorDoc &= " - ПолучательБИК" & vbCrLf
        End If
        cplatd.b.Bank.KSCH = FindStrParam(ar_str, "ПолучательКорСчет", k, False)

        cplatd.Pochta = FindStrParam(ar_str, C_VID & C_PLAT, k, False)
        ' When the document has no ВидПлатежа, the value from opt.DocVidPlat is used.
        If Len(cplatd.Pochta) = 0 Then cplatd.Pochta = opt.DocVidPlat
        s = FindStrParam(ar_str, C_SROK & C_PLAT, k, False)
        If Len(s) > 0 And IsDate(s) Then cplatd.DpolT = ShowDate(CDate(s))
        ' A missing or non-numeric priority parses as 0, and 0 counts as a missing field.
        Short.TryParse(FindStrParam(ar_str, C_QUEUE, k, False), cplatd.Priority)
        If cplatd.Priority Then
            num += 1
        Else
            sErrorDoc &= " - Очередность" & vbCrLf
        End If

        cplatd.nalog.F101 = FindStrParam(ar_str, C_F101, k, False)
        cplatd.nalog.F104 = FindStrParam(ar_str, C_POK & C_KBK, k, False)
        cplatd.nalog.F105 = FindStrParam(ar_str, C_OKATO, k, False)
        cplatd.nalog.F106 = FindStrParam(ar_str, C_POK & C_OSN, k, False)
        cplatd.nalog.F107 = FindStrParam(ar_str, C_POK & C_PERIOD, k, False)
        cplatd.nalog.F108 = FindStrParam(ar_str, C_POK & "Номера", k, False)
        cplatd.nalog.F109 = FindStrParam(ar_str, C_POK & "Даты", k, False)
        cplatd.nalog.F110 = FindStrParam(ar_str, C_POK & C_TIP, k, False)

        cplatd.nalog.F110 = ""
        cplatd.nalog.F22 = FindStrParam(ar_str, C_KOD, k, False)

        ' Reads НазначениеПлатежа1, 2 and so on up to 20, stopping at the first missing number.
        ' The parts are joined with single spaces, and the unnumbered НазначениеПлатежа key is not
        ' read.
        Dim i As Integer = 1
        Do
            s = FindStrParam(ar_str, C_NAZN & C_PLAT & Trim(Str(i)), k, False)
            If Len(s) > 0 Then
                cplatd.Nazn = cplatd.Nazn.Trim & " " & s
            Else
                Exit Do
            End If
            i += 1
        Loop While (i <= 20)
        cplatd.Nazn = cplatd.Nazn.Trim

        If Len(cplatd.Nazn) > 0 Then
            num += 1
        Else
            sErrorDoc &= " - НазначениеПлатежа" & vbCrLf
        End If

        ' The debit date is kept only when it is a valid date. Otherwise Spis_Plat keeps its
        ' default value.
        s = FindStrParam(ar_str, "Дата" & C_SPISAN, k, False)
        If Len(s) > 0 And IsDate(s) Then
            cplatd.Spis_Plat = (ShowDate(CDate(s)))
        End If

        If num >= 16 Then getRecord = True

        ' ar_str(1) is the text that came right after "СекцияДокумент=", which is the document
        ' type. StrComp returns a nonzero value when the type differs from C_TYP_DOC (case
        ' ignored), and such a section is rejected even if all 16 fields are present.
        If StrComp(UCase(ar_str(1)), UCase(C_TYP_DOC)) Then
            sErrorDoc &= "Документ не является ПЛАТЕЖНЫМ ПОРУЧЕНИЕМ" & vbCrLf
            getRecord = False
        End If
    End Function

    ''' <summary>
    ''' Returns the text before the first "/", or if there is none, before the first "\". The result
    ''' is empty when there is no separator or the separator is the first character.
    ''' </summary>
    Private Function getLeftParam(ByRef sparam As String) As String
        Dim s As String = ""
        Dim m As Integer
        m = InStr(1, sparam, "/")
        If m > 1 Then
            s = Left(sparam, m - 1)
        Else
            m = InStr(1, sparam, "\")
            If m > 1 Then s = Left(sparam, m - 1)
        End If
        Return s
    End Function
    ''' <summary>
    ''' Splits the value on spaces and skips a leading "ИНН" token. It then skips the next token
    ''' when that token starts with a digit, "/" or "\", and joins the remaining tokens. For
    ''' example, "ИНН 1234567890 Name Two" gives "Name Two". Empty or unsplittable input is returned
    ''' as it is.
    ''' </summary>
    Private Function getReceiverString(ByVal sfull As String) As String
        Dim ReceiverString As String = sfull
        If Len(sfull) = 0 Then Return ReceiverString
        Dim ar() As String = {}
        Dim n As Integer = ParseNext(ar, sfull, " ")
        If n = 0 Then Return ReceiverString

        Dim i As Integer = 1
        If StrComp(UCase(Trim(ar(i))), UCase(C_INN)) = 0 Then
            i += 1
        End If
        For j As Integer = 1 To Len(ar(i))
            ' When j is 1 the test checks whether the first character is a digit or slash. If the
            ' first character is not in that set, no longer prefix can match either.
            If InStr(1, "0123456789/\", Mid(ar(i), 1, j)) > 0 Then
                i += 1 : Exit For
            End If
        Next
        Dim ss As String = ""
        For j As Integer = i To n
            ss &= ar(j) & " "
        Next
        ReceiverString = Trim(ss)
        Return ReceiverString
    End Function
    ''' <summary>
    ''' Writes one document section from СекцияДокумент to КонецДокумента, with the line keys
    ''' getRecord reads back. Multi-line names, bank names and purpose text are flattened with
    ''' CutCRLF.
    ''' </summary>
    Function Doc2Str1C(ByVal cplatd As clsPlatd) As String
        Dim t() As String = {}
        Dim s As String = ""
        Dim ClientRSCH As String = ClientUS.GetRSCH_CSV_ALL(True)
        Const crlf As String = vbCrLf
        With cplatd
            ' IsActive is true when the payer account is found inside the client's account list
            ' from GetRSCH_CSV_ALL. It decides whether DPLAT or OperDate is written, and which of
            ' the two posting dates is filled further down.
            Dim IsActive As Boolean = InStr(1, ClientRSCH, .a.RSCH) > 1
            s = C_SECT & C_DOC & "=" & TDocStr(.TDOC) & crlf
            s = s & C_NUM & "=" & .NPLAT & crlf
            If IsActive Then
                s = s & "Дата=" & .DPLAT.ToShortDateString & crlf
            Else
                s = s & "Дата=" & .OperDate.ToShortDateString & crlf
            End If
            ' The decimal separator is forced to a dot, so 1234,50 in a comma culture is written
            ' as "1234.50". getRecord accepts either separator when reading.
            s = s & C_SUM & "=" & .SPLAT.ToString.Replace(",", ".") & crlf

            s = s & C_PAYER & C_ACCOUNT & "=" & .a.RSCH & crlf
            s = s & C_PAYER & C_KPP & "=" & .a.KPP & crlf
            s = s & C_PAYER & C_INN & "=" & .a.INN & crlf
            ' The payer name is written twice: as Плательщик with an "ИНН <inn>" prefix, and as
            ' Плательщик1 with the name alone.
            s &= C_PAYER & "=" & C_INN & " " & .a.INN & " " & CutCRLF(t, .a.Name) & crlf
            s = s & C_PAYER & "1" & "=" & CutCRLF(t, .a.Name) & crlf

            s = s & C_PAYER & C_RSCH & C_ACCOUNT & "=" & .a.RSCH & crlf
            s = s & C_PAYER & C_BANK & "1=" & CutCRLF(t, .a.Bank.Name) & crlf
            s = s & C_PAYER & C_BANK & "2=" & CutCRLF(t, .a.Bank.City) & crlf
            s = s & C_PAYER & C_BIK & "=" & .a.Bank.BIC & crlf
            s = s & C_PAYER & C_KOR & C_ACCOUNT & "=" & .a.Bank.KSCH & crlf

            s = s & C_RECEIVER & C_ACCOUNT & "=" & .b.RSCH & crlf
            s = s & C_RECEIVER & C_KPP & "=" & .b.KPP & crlf
            s = s & C_RECEIVER & C_INN & "=" & .b.INN & crlf
            s &= C_RECEIVER & "=" & C_INN & " " & .b.INN & " " & CutCRLF(t, .b.Name) & crlf
            s = s & C_RECEIVER & "1" & "=" & CutCRLF(t, .b.Name) & crlf

            s = s & C_RECEIVER & C_RSCH & C_ACCOUNT & "=" & .b.RSCH & crlf
            s = s & C_RECEIVER & C_BANK & "1=" & CutCRLF(t, .b.Bank.Name) & crlf
            s = s & C_RECEIVER & C_BANK & "2=" & CutCRLF(t, .b.Bank.City) & crlf
            s = s & C_RECEIVER & C_BIK & "=" & .b.Bank.BIC & crlf
            s = s & C_RECEIVER & C_KOR & C_ACCOUNT & "=" & .b.Bank.KSCH & crlf

            s = s & C_VID & C_PLAT & "=" & .Pochta & crlf
            s = s & C_VID & C_OPLATA & "=" & GetFullStr(.TDOC, "VIDOP") & crlf
            ' A payment term with a year before 2000 is treated as unset and the line is left out.
            If Year(.DpolT) >= 2000 Then s = s & C_SROK & C_PLAT & "=" & .DpolT.ToShortDateString & crlf
            s = s & C_QUEUE & "=" & Trim(Str(.Priority)) & crlf
            ' The tax fields are written only when the originator status is non-empty and its
            ' numeric value is above zero.
            If Not Len(.nalog.F101) = 0 And Val(.nalog.F101) > 0 Then
                s = s & C_F101 & "=" & .nalog.F101 & crlf
                s = s & C_POK & C_KBK & "=" & .nalog.F104 & crlf
                s = s & C_OKATO & "=" & .nalog.F105 & crlf
                s = s & C_POK & C_OSN & "=" & .nalog.F106 & crlf
                s = s & C_POK & C_PERIOD & "=" & .nalog.F107 & crlf
                s = s & C_POK & "Номера" & "=" & .nalog.F108 & crlf
                s = s & C_POK & "Даты" & "=" & .nalog.F109 & crlf
                s = s & C_POK & C_TIP & "=" & .nalog.F110 & crlf
            End If

            s = s & C_KOD & "=" & .nalog.F22 & crlf

            ' The purpose goes out once in full as НазначениеПлатежа. It is then also split into
            ' lines of about 50 characters, written as НазначениеПлатежа1, 2 and so on, which are
            ' the keys getRecord reads.
            Dim ss As String = CutCRLF(t, .Nazn)
            s = s & C_NAZN & C_PLAT & "=" & ss & crlf
            Dim nn As Integer = CutNStr(t, ss, 50)

            For i As Integer = 1 To nn
                ' Stops at the first blank piece, including the empty trailing slice CutNStr can
                ' return.
                If Len(Trim(t(i))) = 0 Then Exit For
                s = s & C_NAZN & C_PLAT & Trim(Str(i)) & "=" & t(i) & crlf
            Next
            ' Posting dates are written only for documents whose status has reached GB_D_RECEIVED.
            ' The side matching IsActive gets its date, and the other side gets an empty key. New
            ' Date(1000, 1, 1) is treated as "no date".
            If .Docstat >= G_STATUS_DOC.GB_D_RECEIVED Then
                Dim rsch As String = ClientUS.GetRSCH()
                If IsActive Then
                    s = s & "Дата" & C_POSTUP & "=" & crlf
                    If .Spis_Plat <> New Date(1000, 1, 1) Then
                        s = s & "Дата" & C_SPISAN & "=" & .Spis_Plat.ToShortDateString & crlf
                    End If
                Else
                    s = s & "Дата" & C_SPISAN & "=" & crlf
                    If .Post_Plat <> New Date(1000, 1, 1) Then
                        s = s & "Дата" & C_POSTUP & "=" & .Post_Plat.ToShortDateString & crlf
                    End If
                End If
            End If
            s = s & C_ENDDOC & C_DOC & vbCrLf
        End With

        Doc2Str1C = s
    End Function
    Function GetError() As String
        Return m_StrError
    End Function
    ''' <summary>
    ''' Imports the payment orders from sFName into colDocs. Each accepted document gets TDOC " П".
    ''' The result is the number of document sections found, including rejected ones, or 0 when the
    ''' file is empty or its header fails. The missing-field report is left in m_StrError, which
    ''' GetError exposes; it stays empty when every document was accepted.
    ''' </summary>
    Function ImportDocs(ByRef colDocs As colPlatd, ByVal sFName As String) As Integer
        Dim ar() As String = {}
        Dim j As Integer
        Dim cplat As New clsPlatd
        Dim sCurDoc As String = ""
        Dim IsErrDoc As Boolean = False
        Dim sber As New System.Text.StringBuilder
        ' Append returns the same builder, so fil holds the row of 70 asterisks used to frame the
        ' report title.
        Dim fil As StringBuilder = sber.Append("*"c, 70)
        m_StrError = ""
        Dim s As String = vbCrLf & fil.ToString & vbCrLf & _
                          " *****  Список недостающих полей в документах  *****" & vbCrLf & _
                          fil.ToString & vbCrLf

        m_ImportName = sFName
        Dim ss As String = File2Str(sFName)
        If Len(ss) > 0 Then
            ' ar(1) is the header part before the first document marker, and ar(2) to ar(m) are
            ' the documents. A count below 2 means no document section was found.
            Dim m As Integer = ParseNext(ar, ss, C_SECT & C_DOC & "=")
            If m < 2 Then
                s &= "Отсутствует секция документов в файле импорта из 1С"
                m_StrError = s
            Else
                Dim t2() As String = {}
                If ParseNext(t2, ar(1), vbCrLf) < 2 Then
                    s &= "Отсутствует заголовок файла импорта из 1С"
                    m_StrError = s
                Else
                    If Not GetHeader(t2) Then
                        s &= "Ошибки при чтении заголовка файла импорта из 1С"
                        m_StrError = s
                    Else
                        For i As Integer = 2 To m
                            ' Sections that do not split into lines are skipped silently and are
                            ' not counted as errors.
                            If ParseNext(t2, ar(i), vbCrLf) > 0 Then
                                If getRecord(t2, cplat, sCurDoc) Then
                                    cplat.TDOC = " П"
                                    colDocs.Add(cplat, 1, -1)
                                Else
                                    IsErrDoc = True
                                    ' Documents are numbered from 1 in the report. Number and sum
                                    ' come from whatever getRecord managed to read.
                                    s &= "Документ [" & CStr(i - 1) & "]:    №" & cplat.NPLAT & _
                                    ",  Сумма: " & ShowCurrency(cplat.SPLAT, 15) & vbCrLf
                                    s &= sCurDoc & vbCrLf
                                End If
                            End If
                        Next
                        If IsErrDoc Then m_StrError = s
                        j = m - 1
                    End If
                End If
            End If
        End If
        Return j
    End Function
    ''' <summary>
    ''' Builds the file header: the fixed lines, the sender and receiver names, the creation
    ''' timestamp from the constructor, the period dates in the current short date format, and the
    ''' account. isViewPD adds the Документ=Платежное поручение line.
    ''' </summary>
    Public Function Set1CHeader(ByVal rsch As String, ByVal Date1 As Date, ByVal Date2 As Date,
                                Optional ByVal isViewPD As Boolean = True) As String
        Dim s As String = m_header & m_headExport & m_header2
        s = s & "Дата" & C_BEGIN & "=" & Date1.ToShortDateString & vbCrLf
        s = s & "Дата" & C_END & "=" & Date2.ToShortDateString & vbCrLf
        s = s & C_RSCH & C_ACCOUNT & "=" & rsch & vbCrLf
        If isViewPD Then s &= C_DOC & "=" & C_TYP_DOC & vbCrLf


        Return s
    End Function
    Public Function Set1CFooter() As String
        Return m_foot

    End Function
    ''' <summary>
    ''' Builds one РасчСчет section for a single day, so the start and end dates are both dt.
    ''' sumDebet goes to ВсегоСписано and sumCredt to ВсегоПоступило, with dot decimal separators.
    ''' The returned text ends after КонецРасчСчет without a line break.
    ''' </summary>
    Public Function SetSchetBlock(ByVal dt As Date, ByRef rsch As String,
                                  ByRef InOst As Decimal,
                                  ByRef sumDebet As Decimal,
                                  ByRef sumCredt As Decimal,
                                  ByRef OutOst As Decimal) As String
        Const crlf As String = vbCrLf

        Dim s As String = C_SECT & C_RSCH & C_ACCOUNT & crlf
        s = s & "Дата" & C_BEGIN & "=" & dt.ToShortDateString & crlf
        s = s & "Дата" & C_END & "=" & dt.ToShortDateString & crlf
        s = s & C_RSCH & C_ACCOUNT & "=" & rsch & crlf

        s = s & C_BEGIN2 & C_OST & "=" & InOst.ToString.Replace(",", ".") & crlf
        s = s & C_ITOG & C_POSTUP & "=" & sumCredt.ToString.Replace(",", ".") & crlf
        s = s & C_ITOG & C_SPISAN & "=" & sumDebet.ToString.Replace(",", ".") & crlf
        s = s & C_END2 & C_OST & "=" & OutOst.ToString.Replace(",", ".") & crlf

        Return s & C_ENDDOC & C_RSCH & C_ACCOUNT

    End Function
    Function getFormatHead() As String
        Return C_HEAD.ToUpper
    End Function
End Class
