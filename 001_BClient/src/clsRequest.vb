' Prints message text through FastReport report templates and defines request objects that turn
' bank-client requests and replies into text and back. Each request class writes and reads one
' text layout: '}' separates sections and '|' separates fields. Section 0 holds the request
' parameters, section 1 a result summary, and each later section one record. The dialog members
' AttribCount, AttribLabel, AttribText, TextAttrib and IsAttribOK expose fields by a 1-based index
' that matches their Choose order. Truncate overrides rewrite a message's text before it goes to
' the accounting subsystem, and clsReport keeps errors in a buffer that Print reads back through
' GetError.
Imports System.IO
''' <summary>
''' Loads .frx templates from the FR folder under the work path and shows or prints them. Failures
''' are recorded in m_err instead of being thrown to the caller.
''' </summary>
Public Class clsReport
    Private Const C_ID As String = "BP"
    Private Const C_EXT As String = "tmp"
    Private fcode_name As String
    Private fr_count As Integer


    ''' <summary>
    ''' Error buffer. SaveErr appends a line to it, and GetError returns the buffer and empties it.
    ''' </summary>
    Private m_err As String
    Private colReports As Collection
    Private stempdir As String

    'Для прочих модулей
    Public Function GetError() As String
        ' Returns the text and then clears it, so each message is reported once; a second call
        ' returns "" until SaveErr runs again.
        GetError = m_err
        m_err = ""
    End Function

    Public Function LoadReportsLIB() As Boolean
        LoadReportsLIB = True
    End Function

    Public Function GetFR(fr_name As String) As String
        ' The name is joined as given, so "pmessage.frx" becomes UnchkPath(pathWork) followed by
        ' "\FR\pmessage.frx".
        GetFR = UnchkPath(pathWork) & "\FR\" & fr_name
    End Function

    Public Function getFRX(fr_name As String) As FastReport.Report
        Dim rpt As FastReport.Report

        Dim i As Integer
        Dim sht As String

        Try
            rpt = New FastReport.Report
            ' The return value is set before loading; the missing-file branch and the Catch both
            ' reset it to Nothing, so callers get either a loaded report or Nothing.
            getFRX = rpt

            fr_name = GetFR(fr_name)

            If File.Exists(fr_name) Then
                Dim _reportSettings As FastReport.EnvironmentSettings = New FastReport.EnvironmentSettings()
                _reportSettings.PreviewSettings.Buttons = FastReport.PreviewButtons.Close Or
                                       FastReport.PreviewButtons.Save Or
                                       FastReport.PreviewButtons.Navigator Or
                                       FastReport.PreviewButtons.Zoom Or
                                       FastReport.PreviewButtons.PageSetup Or
                                       FastReport.PreviewButtons.Print
                _reportSettings.PreviewSettings.ShowInTaskbar = True
                rpt.Load(fr_name)
            Else
                ' A missing template is not an exception: the message is buffered and Nothing is
                ' returned, and Print then shows it through GetError.
                SaveErr("Отсутствует файл отчета " & fr_name & vbCrLf & "Печать невозможна")
                getFRX = Nothing
                Exit Function
            End If
        Catch ex As Exception
            SaveErr(L_ERR & " - " & ex.Message)
            getFRX = Nothing
        End Try
    End Function

    Dim _assembly As System.Reflection.Assembly
    Dim stream_rus As Stream
    ''' <summary>
    ''' Built once per instance and passed to the template as parameter H1.
    ''' </summary>
    Dim m_title As String = "Банк """ & L_BNAME & """ (АО)   Банк-Клиент  версия " & Application.ProductVersion
    Dim m_client As String = ""

    ''' <summary>
    ''' Reads the client name and loads the Russian report locale from the embedded resource. Any
    ''' failure is only buffered, and that text is returned together with the next getFRX error by
    ''' GetError. If ClientName throws, m_client stays "" and the locale is not loaded.
    ''' </summary>
    Public Sub New()

        Try
            m_client = ClientUS.ClientName
            _assembly = Reflection.Assembly.GetExecutingAssembly()
            stream_rus = _assembly.GetManifestResourceStream("BClient.Russian.frl")
            FastReport.Utils.Res.LoadLocale(stream_rus)
        Catch ex As Exception
            SaveErr("Не найдена локаль-RUS")
        End Try

    End Sub

    ''' <summary>
    ''' Fills H1–H3 and LN from the title, client name, status and text. With isGroup the report is
    ''' prepared and sent to the printer without a dialog, for batch printing. Otherwise a modal
    ''' preview opens with the print dialog enabled.
    ''' </summary>
    Public Sub Print(ByRef stext As String, Optional status As String = "", Optional isGroup As Boolean = False)
        Dim rpt As FastReport.Report

        Dim fr_name = "pmessage.frx"

        Try
            rpt = getFRX(fr_name)
            If Not rpt Is Nothing Then
                rpt.SetParameterValue("H1", m_title)
                rpt.SetParameterValue("H2", m_client)
                rpt.SetParameterValue("H3", status)

                rpt.SetParameterValue("LN", stext)

                If isGroup Then
                    rpt.PrintSettings.ShowDialog = False
                    rpt.Prepare()
                    rpt.Print()
                Else
                    rpt.PrintSettings.ShowDialog = True
                    rpt.Show(True)
                End If
            Else
                ' The buffer may also hold the constructor's locale error, because errors
                ' accumulate until read.
                MSGError(GetError(), "ПЕЧАТ", False)
            End If
        Catch ex As Exception
            MSGError(L_ERR & " печати: " & ex.Message, "ПЕЧАТ", False)
        Finally
            ' Runs after the modal preview closes or printing ends, so the report is disposed on
            ' every path that created it.
            If Not rpt Is Nothing Then rpt.Dispose()
            rpt = Nothing
        End Try

    End Sub


    ''' <summary>
    ''' No separator is inserted, so stempdir must already end with one; "a" becomes stempdir &amp;
    ''' "a.tmp".
    ''' </summary>
    Private Function getFullName(fName As String) As String
        getFullName = stempdir & fName & "." & C_EXT
    End Function
    ''' <summary>
    ''' Appends rather than replaces, so several errors before one GetError call come back together,
    ''' one per line.
    ''' </summary>
    Private Sub SaveErr(smsg As String)
        m_err = m_err & smsg & vbCrLf
    End Sub
End Class
''' <summary>
''' Base request holding a period; both ends default to today. The Truncate default returns True and
''' leaves the message unchanged.
''' </summary>
Public Class clsRequest
    Private mDateBegin As Date = Date.Today
    Private mDateEnd As Date = Date.Today
    Public Property DateBegin As Date
        Get
            DateBegin = mDateBegin
        End Get
        Set(reqD As Date)
            mDateBegin = reqD
        End Set
    End Property
    Public Property DateEnd As Date
        Get
            DateEnd = mDateEnd
        End Get
        Set(reqD As Date)
            mDateEnd = reqD
        End Set
    End Property

    ''' <summary>
    ''' Stores both dates as given, with no order check; the ToMessage methods of the course and
    ''' statement requests swap a reversed period.
    ''' </summary>
    Public Sub SetPeriod(dt0 As Date, dt1 As Date)
        mDateBegin = dt0
        mDateEnd = dt1
    End Sub
    ' Обрезает в сообщении структуры, которые не должна узнавать подсистема УЧЕТА
    Public Overridable Function Truncate(ByRef msg As clsMessage) As Boolean
        Truncate = True
    End Function
End Class

Public Class clsRequestBank
    Inherits clsRequest
    Public BIC As String = ""
    Public Name As String = ""
    Public KSCH As String = ""
    Public City As String = ""
    Public banks As colBank = New colBank
    Public result As String = ""
    ''' <summary>
    ''' Header section: "BIC|Name|KSCH|City". Record sections put KSCH before Name:
    ''' "BIC|KSCH|Name|City". For "1|A|2|B}hdr}3|4|C|D}", the criteria become 1, A, 2, B and result
    ''' becomes "hdr". One bank with BIC 3, KSCH 4, Name C and City D is added. The trailing '}'
    ''' leaves an empty last section, which the length check skips.
    ''' </summary>
    Public Function FromMessage(ByRef MsgBuffer As String) As colBank
        Try
            Dim reqlines() = MsgBuffer.Split("}")
            Dim line As String
            Dim vbanks() As String
            Dim i As Int16
            Dim bnk As clsBank

            ' Text with no '}' leaves every field unchanged and returns the current collection. A
            ' header with fewer than four fields throws, and the Catch returns Nothing.
            If reqlines.Length > 1 Then
                line = reqlines(0)
                vbanks = line.Split("|")
                BIC = vbanks(0).Trim
                Name = vbanks(1).Trim
                KSCH = vbanks(2).Trim
                City = vbanks(3).Trim

                result = reqlines(1)
                ' banks is not reset, so a second call adds its records to those of earlier calls.
                For i = 2 To reqlines.Length - 1
                    bnk = New clsBank
                    line = reqlines(i)
                    If Len(line) > 0 Then
                        With bnk
                            vbanks = line.Split("|")
                            ' Records with fewer than four fields are dropped without notice, and
                            ' fields past the fourth are ignored.
                            If vbanks.Length > 3 Then
                                .BIC = vbanks(0).Trim
                                .KSCH = vbanks(1).Trim
                                .Name = vbanks(2).Trim
                                .City = vbanks(3).Trim
                                If .isFill(True) Then
                                    banks.Add(bnk)
                                    ' With "*" as the BIC criterion, records still go into banks
                                    ' but not into result, so result keeps only its header.
                                    If BIC <> "*" Then
                                        result = result & vbCrLf & line
                                    End If
                                Else
                                    ' A record that fails isFill(True) is written only to the
                                    ' hiddenTx debug text, and goes to neither banks nor result.
                                    hiddenTx = hiddenTx & getDBGline("[clsRequestBank.FromMessage()]: NOT Bank.isFill(" &
                                                     "БИК" & "=" & .BIC &
                                                 "; " & "KSCH" & "=" & .KSCH &
                                                 "; " & "Name" & "=" & .Name &
                                                 "; " & "City" & "=" & .City &
                                                 ")")
                                End If
                            End If
                        End With
                    End If
                Next
            End If
            FromMessage = banks
        Catch ex As Exception
            ' Records added before the failure stay in banks, even though Nothing is returned.
            MSGError(System.Reflection.MethodInfo.GetCurrentMethod.ToString() & " - " & ex.Message, "", True)
            FromMessage = Nothing
        End Try

    End Function
    ' Формируем запрос на поиск БИК
    Public Sub ToMessage(ByRef msg As clsMessage)
        msg.MessageType = "Б"
        ' Writes the criteria in the same order FromMessage reads the header, so reading this text
        ' back restores the criteria and the result.
        msg.Text = BIC & "|" & Name & "|" & KSCH & "|" & City & "}" & result

    End Sub
    Public Function AttribCount() As Integer
        AttribCount = 5
    End Function
    Public Function AttribLabel(Index As Integer) As String
        ' Choose is 1-based and returns Nothing for an index outside 1–5.
        AttribLabel = Choose(Index, "БИК", "Наименование", "Корреспондентский счет", "Город", "Результат")
    End Function
    Public Function AttribText(Index As Integer) As String
        AttribText = Choose(Index, BIC, Name, KSCH, City, result)
    End Function
    ''' <summary>
    ''' BIC (1) and KSCH (3) must pass Decimal.TryParse unless blank. An invalid value leaves the
    ''' field unchanged and returns False, while blank text is stored. Any index outside 1–5 returns
    ''' False.
    ''' </summary>
    Public Function TextAttrib(Index As Integer, txt As String) As Boolean
        Dim isOK As Boolean = True
        Dim i As Decimal
        Select Case Index
            Case 1
                If txt.Trim.Length > 0 Then isOK = Decimal.TryParse(txt, i)
                If isOK Then BIC = txt
            Case 2
                Name = txt
            Case 3
                If txt.Trim.Length > 0 Then isOK = Decimal.TryParse(txt, i)
                If isOK Then KSCH = txt
            Case 4
                City = txt
            Case 5
                result = txt
            Case Else
                isOK = False
        End Select
        TextAttrib = isOK
    End Function
    ''' <summary>
    ''' Only when opt.ComUpdateBank is set, writes each bank that passes isFill(True) via
    ''' ToDB(False) and counts those with a positive return. Finally sets the count even after an
    ''' exception, so the caller gets the number written before the failure; a Nothing collection
    ''' gives 0.
    ''' </summary>
    Public Function Update(ByRef bnks As colBank) As Int16
        Dim n As Int16 = 0
        Dim v
        Dim b As clsBank
        Try
            If bnks Is Nothing Then Exit Try
            v = bnks.GetEnumerator
            If opt.ComUpdateBank Then
                Dim t As IDictionaryEnumerator = bnks.GetEnumerator()
                While t.MoveNext
                    v = t.Current
                    b = v.value
                    If Not b.isFill(True) Then Continue While
                    If b.ToDB(False) > 0 Then
                        n += 1
                    End If
                End While
            End If
            BankUS.GetFromDB("045773756", "BIC")
        Catch ex As Exception
            MSGError(System.Reflection.MethodBase.GetCurrentMethod.ToString() & " - " & ex.Message, "", True)
        Finally
            Update = n
        End Try
    End Function
    ' Обрезает в сообщении структуры, которые не должна узнавать подсистема УЧЕТА
    ' Если что-то урезали, возвращаем True, иначе - False
    Public Overloads Overrides Function Truncate(ByRef msg As clsMessage) As Boolean
        Dim nFirstPos As Integer
        Truncate = False
        If opt.ComUpdateBank Then
            nFirstPos = InStr(msg.Text, "}")
            If nFirstPos > 0 Then
                nFirstPos = InStr(nFirstPos + 1, msg.Text, "}")
                If nFirstPos > 1 And nFirstPos < Len(msg.Text) Then
                    msg.Text = Left(msg.Text, nFirstPos - 1) & ", помещены в справочник " & L_BANK.ToLower & "ов." & Mid(msg.Text, nFirstPos)
                    Truncate = True
                End If
            End If
        End If
    End Function
    Public Function txtHelp() As String
        txtHelp = "Заполните известные Вам реквизиты поиска " & L_BANK.ToLower & "а." & vbCrLf &
"Обычно ищут по подстроке в названии и/или адресе " & L_BANK.ToLower & "а."
    End Function
    ''' <summary>
    ''' Only BIC and KSCH are checked, and blank text passes. Unlike TextAttrib, nothing is stored.
    ''' </summary>
    Public Function IsAttribOK(Index As Integer, txt As String, ByRef err As String) As Boolean
        IsAttribOK = True
        err = ""
        If txt.Trim.Length > 0 Then
            Select Case Index
                Case 1, 3
                    Dim nVal As Decimal
                    IsAttribOK = Decimal.TryParse(txt, nVal)
                    err = IIf(IsAttribOK, "", "Неверный номер !")
            End Select
        End If
    End Function
End Class
''' <summary>
''' Exchange-rate request for a period. The reply's summary text is kept in result.
''' </summary>
Public Class clsRequestCourse
    Inherits clsRequest
    Public result As String = ""
    ''' <summary>
    ''' Needs at least three sections. The header "begin|end" goes through Text2Date, and result
    ''' joins sections 1 and 2 with "}" and a line break. For "d0|d1}hdr}body}", result is "hdr}"
    ''' CRLF "body", and later sections are ignored. There is no Try, so a header without '|' throws
    ''' to the caller. Me is returned in every case.
    ''' </summary>
    Public Function FromMessage(ByRef MsgBuffer As String) As clsRequestCourse
        FromMessage = Me
        Dim reqlines() = MsgBuffer.Split("}")
        Dim line As String
        Dim vattr() As String

        If reqlines.Length > 2 Then
            line = reqlines(0)
            vattr = line.Split("|")
            DateBegin = Text2Date(vattr(0))
            DateEnd = Text2Date(vattr(1))
            result = reqlines(1) & "}" & vbCrLf & reqlines(2)
        End If

    End Function
    Public Sub ToMessage(ByRef msg As clsMessage)
        Dim xDate As Date
        msg.MessageType = "К"
        If DateBegin > DateEnd Then
            ' The swap changes the object itself, so begin 10th and end 5th become 5th to 10th
            ' here and in later reads.
            xDate = DateBegin : DateBegin = DateEnd : DateEnd = xDate
        End If
        msg.Text = Date2Text(DateBegin) & "|" & Date2Text(DateEnd) & "}" & result
    End Sub
    Public Function AttribCount() As Integer
        AttribCount = 3
    End Function
    Public Function AttribLabel(Index As Integer) As String
        AttribLabel = Choose(Index, "Начальная дата", "Конечная дата", "Результат")
    End Function
    Public Function AttribText(Index As Integer) As String
        ' The dates are passed as objects and turned into text by implicit conversion in the
        ' current culture.
        AttribText = Choose(Index, DateBegin, DateEnd, result)
    End Function
    ''' <summary>
    ''' TryParse writes back through the property, so a failed parse sets the date to Date.MinValue
    ''' and returns False. Indexes outside 1–3 return True and change nothing.
    ''' </summary>
    Public Function TextAttrib(Index As Integer, txt As String) As Boolean
        Dim isOK As Boolean = True
        Select Case Index
            Case 1
                isOK = Date.TryParse(txt, DateBegin)
            Case 2
                isOK = Date.TryParse(txt, DateEnd)
            Case 3
                result = txt
        End Select
        TextAttrib = isOK
    End Function
    Public Sub Update(ByRef RequestCourse As clsRequestCourse)

    End Sub
    Public Function txtHelp() As String
        txtHelp = "Укажите даты начала и конца периода, за который Вам нужны курсы валют." & vbCrLf & vbCrLf &
                "Период не должен быть более 10 дней."
    End Function
    Public Function IsAttribOK(Index As Integer, txt As String, ByRef err As String) As Boolean
        Select Case Index
            Case 1
                ' Validating also stores the date when it parses. The range
                ' check below compares it with whatever DateEnd already holds.
                Dim dtBegin As Date
                IsAttribOK = Date.TryParse(txt, dtBegin)
                If IsAttribOK Then DateBegin = dtBegin
                err = IIf(IsAttribOK, "", "Неверная дата !")
            Case 2
                Dim dtEnd As Date
                IsAttribOK = Date.TryParse(txt, dtEnd)
                If IsAttribOK Then DateEnd = dtEnd
                err = IIf(IsAttribOK, "", "Неверная дата !")
            Case Else
                IsAttribOK = True
                err = ""
        End Select
        ' Only date indexes are range-checked. If DateEnd is today and tomorrow is entered as the
        ' begin date, it is stored first and this check then returns False with a range error, so
        ' the rejected date remains in DateBegin.
        If Index < 3 And IsAttribOK Then
            If DateEnd < DateBegin Then
                IsAttribOK = False
                err = "Неверный диапазон дат !"
            End If
        End If
    End Function
End Class
''' <summary>
''' Account statement request: a period plus the account list SchetList. The reply is parsed into a
''' colOborot of daily turnover records.
''' </summary>
Public Class clsRequestOborot
    Inherits clsRequest
    Public SchetList As String
    Public Oborot As colOborot = New colOborot
    Public result As String = ""
    ''' <summary>
    ''' Returns Object. The header "begin|end|list" runs through TextAttrib, so each Date from
    ''' Text2Date becomes text and is parsed again by Date.TryParse. Each record section needs nine
    ''' fields: OperDate|NSCH|InOst|Debet|Credt|OutOst|LastDate|LastDatePrev|LastDatePrevV. Fewer
    ''' fields throw, and the Catch returns Nothing.
    ''' </summary>
    Public Function FromMessage(ByRef MsgBuffer As String)
        FromMessage = Nothing
        Try

            Dim reqlines() = MsgBuffer.Split("}")
            Dim line As String
            Dim oborotItem As clsOborot
            Dim DocLines As String
            Dim DocNomer As String
            Dim i As Integer
            Dim lOborot() As String
            Dim lSchet As String
            Dim ls As String

            If reqlines.Length >= 2 Then
                line = reqlines(0)
                lOborot = line.Split("|")
                TextAttrib(1, Text2Date(lOborot(0)))
                TextAttrib(2, Text2Date(lOborot(1)))
                TextAttrib(3, lOborot(2))

                result = reqlines(1)
                ls = result
                ' Unlike the bank request, the collection is replaced on each call.
                Oborot = New colOborot
                For i = 2 To reqlines.Length - 1
                    DocLines = reqlines(i)
                    If DocLines.Trim().Length > 0 Then
                        oborotItem = New clsOborot
                        With oborotItem
                            lOborot = DocLines.Split("|")
                            .OperDate = Text2Date(lOborot(0))
                            .NSCH = lOborot(1)
                            .InOst = Text2Currency(lOborot(2))
                            .Debet = Text2Currency(lOborot(3))
                            .Credt = Text2Currency(lOborot(4))
                            .OutOst = Text2Currency(lOborot(5))
                            .LastDate = Text2Date(lOborot(6))
                            .LastDatePrev = Text2Date(lOborot(7))
                            .LastDatePrevV = Text2Date(lOborot(8))
                            ' The result header is attached only when SchetList is exactly 20
                            ' characters and the period is one day, the "one account, one day"
                            ' case in txtHelp.
                            If Len(SchetList) = 20 And DateBegin = DateEnd Then
                                .LS = ls
                            End If
                            ' The account is looked up through GetNNSCH first and GetNNSCHDB
                            ' second. A record whose account resolves to "" is left out of both
                            ' result and Oborot.
                            lSchet = ClientUS.GetNNSCH(.NSCH)
                            If Len(lSchet) = 0 Then
                                lSchet = ClientUS.GetNNSCHDB(.NSCH)
                            End If
                            If Len(lSchet) > 0 Then
                                result = result & vbCrLf & lSchet & " " & .OperDate & ShowCurrency(.InOst, 0) & ShowCurrency(.Debet, 0) & ShowCurrency(.Credt, 0) & ShowCurrency(.OutOst, 0) & .LastDate
                                Oborot.Add(oborotItem)
                            End If
                        End With
                    End If
                Next
            End If
            ' An empty reply and a failed parse both return Nothing.
            If Oborot.Count > 0 Then FromMessage = Oborot Else FromMessage = Nothing
            oborotItem = Nothing
        Catch ex As Exception
            MSGError(System.Reflection.MethodBase.GetCurrentMethod.ToString() & " - " & ex.Message, "", True)
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Writes records in the same nine-field order FromMessage reads, each one ending in '}'. On an
    ''' exception the return value stays False.
    ''' </summary>
    Public Function ToMessage(ByRef msg As clsMessage) As Boolean
        Dim ob As clsOborot
        Dim oborots As String = ""
        Dim v
        Dim xDate As Date

        Try
            With msg
                .MessageType = "В"

                If DateBegin > DateEnd Then
                    xDate = DateBegin : DateBegin = DateEnd : DateEnd = xDate
                End If
                If Not Oborot Is Nothing Then
                    v = Oborot.GetEnumerator
                    Dim t As IDictionaryEnumerator = Oborot.GetEnumerator()
                    While t.MoveNext
                        v = t.Current
                        ob = v.value
                        With ob
                            oborots = oborots & Date2Text(.OperDate) & "|" & .NSCH & "|" & Currency2Text(.InOst) & "|" & Currency2Text(.Debet) & "|" &
                                      Currency2Text(.Credt) & "|" & Currency2Text(.OutOst) & "|" & Date2Text(.LastDate) & "|" & Date2Text(.LastDatePrev) & "|" & Date2Text(.LastDatePrevV) &
                                      "}"
                        End With
                    End While
                End If
                ' With an empty result and one record, the text is "begin|end|list}" & L_ZPR & " "
                ' & period & "}rec}".
                If Len(result) > 0 Then
                    .Text = Date2Text(DateBegin) & "|" & Date2Text(DateEnd) & "|" & SchetList & "}" & result & "}" & oborots
                Else
                    .Text = Date2Text(DateBegin) & "|" & Date2Text(DateEnd) & "|" & SchetList & "}" & L_ZPR & " " & DatePeriod(DateBegin, DateEnd) & "}" & oborots
                End If
            End With
            ToMessage = True
        Catch ex As Exception
            MSGError(System.Reflection.MethodBase.GetCurrentMethod.ToString() & " - " & ex.Message, "", True)
            Exit Function
        End Try
    End Function
    Public Function AttribCount() As Integer
        AttribCount = 4
    End Function
    Public Function AttribLabel(Index As Integer) As String
        AttribLabel = Choose(Index, "Начальная дата", "Конечная дата", "Список " & L_SH & "ов", "Результат")
    End Function
    Public Function AttribText(Index As Integer) As String
        AttribText = Choose(Index, DateBegin, DateEnd, SchetList, result)
    End Function
    ''' <summary>
    ''' As in the course request, a failed date parse leaves Date.MinValue in the property. Index 3
    ''' stores SchetList without any check.
    ''' </summary>
    Public Function TextAttrib(Index As Integer, txt As String) As Boolean
        Dim isOK As Boolean = True
        Select Case Index
            Case 1
                isOK = Date.TryParse(txt, DateBegin)
            Case 2
                isOK = Date.TryParse(txt, DateEnd)
            Case 3
                SchetList = txt
            Case 4
                result = txt
        End Select
        TextAttrib = isOK
    End Function
    ''' <summary>
    ''' Writes each record with ToDB and reports progress before incrementing i, so for n=4 the
    ''' reports are 0, 25, 50 and 75 percent. An empty collection skips the loop, so there is no
    ''' division by zero. The parameter hides the Oborot field.
    ''' </summary>
    Public Sub Update(ByRef Oborot As colOborot, Optional sFileName As String = "")
        Dim oborot1 As clsOborot
        Dim v
        Dim i As Integer
        Dim n As Integer
        If Oborot Is Nothing Then
            Exit Sub
        End If
        v = Oborot.GetEnumerator
        n = Oborot.Count
        i = 0
        Dim t As IDictionaryEnumerator = Oborot.GetEnumerator()
        While t.MoveNext
            v = t.Current
            oborot1 = v.value
            oborot1.ToDB()
            ShowInMessagesFilesPercentDone(sFileName, CInt(100 * i / n), i.ToString & " дней из " & n.ToString)
            i += 1
        End While
    End Sub
    ' Обрезает в сообщении структуры, которые не должна узнавать подсистема УЧЕТА
    Public Overloads Overrides Function Truncate(ByRef msg As clsMessage) As Boolean
        Dim nFirstPos As Integer
        Truncate = True
        nFirstPos = InStr(msg.Text, "}")
        If nFirstPos > 0 Then
            nFirstPos = InStr(nFirstPos + 1, msg.Text, "}")
            If nFirstPos > 1 Then
                msg.Text = Left(msg.Text, nFirstPos - 1)
            End If
        End If
    End Function
    Public Function txtHelp() As String
        txtHelp = "Укажите даты начала и конца периода, за который Вам нужны выписки." & vbCrLf &
                "Если список " & L_SH & "ов пустой - получите выписку по ВСЕМ " & L_SH & "ам." & vbCrLf &
                "Период не должен быть более 10 дней." & vbCrLf &
                "При " & L_ZPR & "е выписки по ОДНОМУ " & L_SH & "у за ОДИН день получите полную выписку" & vbCrLf &
                "(аналог бумажной), иначе - краткую (только обороты, остаток, дата последнего движения)."
    End Function
    ''' <summary>
    ''' Parses straight into the properties, so an invalid date leaves Date.MinValue stored. The
    ''' range check is then skipped because IsAttribOK is already False.
    ''' </summary>
    Public Function IsAttribOK(Index As Integer, txt As String, ByRef err As String) As Boolean
        Select Case Index
            Case 1
                IsAttribOK = Date.TryParse(txt, DateBegin)
                err = IIf(IsAttribOK, "", "Неверная дата !")
            Case 2
                IsAttribOK = Date.TryParse(txt, DateEnd)
                err = IIf(IsAttribOK, "", "Неверная дата !")
            Case Else
                IsAttribOK = True
                err = ""
        End Select
        If Index < 3 And IsAttribOK Then
            If DateEnd < DateBegin Then
                IsAttribOK = False
                err = "Неверный диапазон дат !"
            End If
        End If
    End Function
End Class
