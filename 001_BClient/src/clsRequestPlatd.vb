''' <summary>
''' Carries a request for documents over a date range and an account list, and converts between
''' reply text and clsPlatd objects. Messages are split on "}". The first segment holds begin date,
''' end date and SchetList joined by "|", the second a summary, and each later segment one document
''' of at least 43 "|" fields. FromMessage fills the inherited dates, SchetList, result and the
''' Platd collection, which ToMessage and Update then read. Platd is never cleared here, so
''' documents from repeated parses accumulate.
''' </summary>
Public Class clsRequestPlatd
    Inherits clsRequest

    Public SchetList As String = ""
    Public Platd As New colPlatd
    Public result As String = ""
    Public Function FromMessage(ByRef MsgBuffer As String, Optional to_save As Boolean = False) As colPlatd
        Try
            ' If the buffer contains no "}", the read of str(1) below throws and the method
            ' returns Nothing.
            Dim str() As String = MsgBuffer.Split("}")
            result = str(0)
            If Len(result) > 0 Then
                Dim param() As String = result.Split("|")
                ' A header with fewer than three fields leaves the dates and SchetList unchanged,
                ' while documents are still read.
                If param.Length > 2 Then
                    DateBegin = Text2Date(param(0))
                    DateEnd = Text2Date(param(1))
                    SchetList = param(2)
                    If SyncDocs(DateBegin, DateEnd, SchetList) Then

                    End If
                End If
            End If

            result = str(1)
            Dim Msg As String
            Dim p() As String
            Dim PD As clsPlatd
            ' The loop starts at the summary segment, which is skipped like any segment with fewer
            ' than 43 fields.
            For i As Int16 = 1 To str.Length - 1
                Msg = str(i)
                p = Msg.Split("|")
                If p.Length > 42 Then
                    PD = New clsPlatd
                    With PD
                        .NPLAT = p(0)                               '1
                        .DPLAT = Text2Date(p(1))                    '2
                        .SPLAT = Text2Currency(p(2))                '3
                        .SPLATV = Text2Currency(p(3))               '4
                        .TDOC = p(4)                                '5
                        .tPlat = p(5)                               '6
                        .Priority = Int16.Parse(p(6))               '7
                        .DpolT = Text2Date(p(7))                    '8
                        .Nazn = p(8)                                '9
                        ' Because "}" separates records, a "}" inside the text travels as Chr(135)
                        ' and is restored here.
                        .Nazn = .Nazn.Replace(Chr(135), "}")
                        .Docstat = p(9)                             '10
                        .Ucoddoc = p(10)                            '11
                        .Pochta = p(11)                             '12
                        .Splatm = p(12)                             '13
                        .Ost = Text2Currency(p(13))                 '14
                        ' GetCorrAB reads the whole record text from field 14 for a and from field
                        ' 20 for b.
                        GetCorrAB(.a, Msg, 14, "|")
                        GetCorrAB(.b, Msg, 20, "|")
                        .Errors = p(26)
                        .IDPlatd = Int32.Parse(p(27))               '28
                        .Ispolnit = p(28)
                        .OperDate = Text2Date(p(29))
                        .Sign = p(30)
                        ' Sign carries both separators encoded: Chr(31) becomes "|" again and
                        ' Chr(135) becomes "}".
                        .Sign = .Sign.Replace(Chr(31), "|")
                        .Sign = .Sign.Replace(Chr(135), "}")
                        .a.KPP = Left(p(31), 9)
                        .b.KPP = Left(p(32), 9)
                        If Len(.a.KPP) = 0 Then .a.KPP = "0"
                        If Len(.b.KPP) = 0 Then .b.KPP = "0"
                        .nalog.FromStr(Msg, "|", 33)
                        .Post_Plat = Text2Date(p(41))
                        .Spis_Plat = Text2Date(p(42))
                        ' Fields 43 and 44 are optional. A blank F22 becomes "0" when the F101
                        ' part of nalog is not empty.
                        If p.Length > 43 Then
                            .nalog.F22 = p(43)
                            If Not .nalog.IsEmptyF101 AndAlso .nalog.F22.Trim.Length = 0 Then
                                .nalog.F22 = "0"
                            End If
                        End If
                        If p.Length > 44 Then
                            .HASH = p(44)
                        End If
                    End With
                    ' Documents already added stay in Platd even if a later record throws and
                    ' Nothing is returned.
                    Platd.Add(PD, 0, -1)
                    If to_save Then
                        PD.ToDB(False, "", True)
                    End If
                End If
            Next
            str = New String(0) {}
            PD = Nothing
            Return Platd
        Catch ex As Exception
            MSGError(Reflection.MethodBase.GetCurrentMethod().ToString & " - " & ex.Message, "", True)
            Return Nothing
        End Try
    End Function

    Public Function ToMessage(ByRef msg As clsMessage, Optional DocsFromClient As Boolean = False) As Boolean
        Dim CntDoc As Int16 = 0
        Dim Nazn As String
        Dim SumDoc As Decimal = 0
        Dim sign = True
        Try
            msg.MessageType = "Д"
            Dim s As Date
            ' Reversed dates are swapped in the inherited fields themselves, so afterwards
            ' DateBegin is never later than DateEnd.
            If DateBegin > DateEnd Then
                s = DateBegin
                DateBegin = DateEnd
                DateEnd = s
            End If
            result = ""
            msg.Text = Date2Text(DateBegin) & "|" & Date2Text(DateEnd) & "|" & SchetList & "|}"
            If Not Platd Is Nothing And Platd.Count > 0 Then

                Dim klp
                Dim [Enum] As IDictionaryEnumerator
                Dim pp As clsPlatd
                klp = Platd.GetEnumerator
                Dim doc As clsPlatd
                [Enum] = Platd.GetEnumerator
                Do While [Enum].MoveNext
                    klp = [Enum].Current
                    pp = klp.value
                    doc = pp
                    CntDoc += 1
                    SumDoc += pp.SPLAT
                    Nazn = doc.Nazn.Replace("}", Chr(135))
                    result += pp.ToMessage()
                    doc = Nothing
                Loop
                ' DocsFromClient changes only the summary wording; in either case the summary ends
                ' with "}", so the document texts follow as separate segments.
                If DocsFromClient Then
                    With msg
                        .Text = msg.Text & _
                      L_DOC.ToUpper & "Ы В БАНК: " & CntDoc & " на сумму " & SumDoc & "}" & _
                        result
                    End With
                Else
                    With msg
                        .Text = msg.Text & L_DOC.ToUpper & "Ы " & DatePeriod(DateBegin, DateEnd) & ": " & CntDoc & " на сумму " & SumDoc & "}" & _
                        result
                    End With
                End If
            Else
                With msg
                    .Text = msg.Text & EMPTY_REQUEST_PLATD & DatePeriod(DateBegin, DateEnd) & "}"
                End With
            End If
        Catch ex As Exception
            MSGError(Reflection.MethodBase.GetCurrentMethod().ToString & " - " & ex.Message, "", True)
            sign = False
        End Try
        ' False comes back only after a caught exception, and msg.Text may then hold a partly
        ' built message.
        Return sign
    End Function

    Public Function AttribCount() As Integer
        Return 4
    End Function

    Public Function AttribLabel(Index As Integer) As String
        ' Choose is 1-based: indexes 1 to 4 map to labels, and any other index yields Nothing.
        Dim result = Choose(Index, "Начальная дата", "Конечная дата", "Список " + L_SH + "ов", "Результат")
        Return result
    End Function

    Public Function AttribText(Index As Integer) As String

        Dim result = Choose(Index, DateBegin, DateEnd, SchetList, Me.result)
        Return result
    End Function

    Public Function TextAttrib(Index As Integer, txt As String) As Boolean
        Dim result = True
        Select Case Index
            Case 1
                ' On a failed parse, TryParse still overwrites DateBegin with Date.MinValue.
                result = Date.TryParse(txt, DateBegin)
            Case 2
                result = Date.TryParse(txt, DateEnd)
            Case 3
                SchetList = txt
            Case 4
                Me.result = txt
        End Select
        Return result
    End Function

    Public Function Update(ByRef docs As colPlatd, Optional ByVal sFileName As String = "") As Int16
        Dim Msg = ""
        Dim CntUpdatedDoc As Int16 = 0
        Try
            Dim klp As Object = Nothing
            If Not docs Is Nothing Then
                Dim CntDocs = docs.Count
                Dim CntReadedDocs = 0
                Dim [Enum] As IDictionaryEnumerator
                Dim pp As clsPlatd
                [Enum] = docs.GetEnumerator
                Do While [Enum].MoveNext
                    klp = [Enum].Current
                    pp = klp.value
                    ' Only a ToDB result of exactly 1 counts as saved. Any other result adds a
                    ' line with the document number to the error text, which is shown once after
                    ' the loop.
                    If pp.ToDB(False, "", False) <> 1 Then Msg += Uword(L_DOC) & " №" & pp.NPLAT & " не был сохранен в " & L_BAZA & "е данных" & vbCrLf Else CntUpdatedDoc += 1
                    ' The percentage is taken before the counter grows, so 4 documents show 0, 25,
                    ' 50 and 75. An empty collection never enters the loop, so there is no
                    ' division by zero.
                    ShowInMessagesFilesPercentDone(sFileName, 100 * CntReadedDocs / CntDocs, (CntReadedDocs).ToString & " док. из " & CntDocs.ToString)
                    CntReadedDocs += 1
                Loop
            End If
            If Msg <> "" Then MSGError(Msg, "", True)
            Return CntUpdatedDoc
        Catch ex As Exception
            ' After an error the function ends without Return and gives 0.
            MSGError(Reflection.MethodBase.GetCurrentMethod().ToString & " - " & ex.Message, "", True)
        End Try
    End Function

    Public Overrides Function Truncate(ByRef msg As clsMessage) As Boolean
        ' Keeps the header and summary: for "H}S}D}" the second "}" is at position 4, which is
        ' below the length of 6, so the text becomes "H}S". If that "}" is the last character, the
        ' text stays as is.
        Dim i As Integer = InStr(msg.Text, "}")
        If i > 0 Then
            i = InStr(i + 1, msg.Text, "}")
            If i > 1 And i < Len(msg.Text) Then msg.Text = Left(msg.Text, i - 1)
        End If
    End Function

    Public Function txtHelp() As String
        Dim str = "Укажите даты начала и конца периода, за который Вам нужны " & L_DOC & "ы." & vbCrLf & "Если список " & L_SH & "ов пустой - получите " & L_DOC & "ы по ВСЕМ " & L_SH & "ам." & vbCrLf & "Период не должен быть более 10 дней."
        Return str
    End Function

    Public Function IsAttribOK(ByVal Index As Integer, txt As String, ByRef err As String) As Boolean
        Dim result = False
        Select Case Index
            Case 1
                ' Checking a date also stores it, so a valid date immediately becomes DateBegin or
                ' DateEnd.
                result = Date.TryParse(txt, DateBegin)
                err = IIf(result, "", "Неверная дата !")
            Case 2
                result = Date.TryParse(txt, DateEnd)
                err = IIf(result, "", "Неверная дата !")
            Case Else
                result = True
                err = ""
        End Select
        ' The range check uses whatever the other date currently holds, so it can fail until both
        ' dates are entered.
        If Index < 3 And result Then
            If DateEnd < DateBegin Then
                result = False
                err = "Неверный диапазон дат !"
            End If
        End If
        Return result
    End Function

End Class
