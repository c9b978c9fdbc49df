' Holds one account record, reads it from a data reader, writes its identifying fields back to the
' schet table, and prints FastReport statements for it. FromFields fills the public fields that
' ToDB, Delete and every print method later read, so it must run first. Each print method loads a
' template through clsReport, fills named parameters from these fields and from platd rows or
' prepared VLS/MOBR lists, and then either shows the report or asks whether to call
' CreateRqOborot. A method returns GB_SE_SAVE only when the user accepts that prompt. When
' OperDate holds the 1/1/1000 value, the period comes from cFILTER instead.
Imports System.Data.Common

Public Class clsSchet
    ''' <summary>
    ''' Wrap width passed to GetLongStr for payment purposes and correspondent names in PrintLS.
    ''' </summary>
    Const LongStringWidth As Integer = 86
    ''' <summary>
    ''' Never assigned in this class, so AttribText index 1 always shows its initial 0.
    ''' </summary>
    Private IDSchet As Integer = 0
    Public NNSCH As String = ""
    Public NSCH As String = ""
    Public IDSCH As Integer = 0
    Public SchetType As String = ""
    Public DateOpen As Date
    Public DateClose As Date
    Public SchetName As String = ""
    ''' <summary>
    ''' Closing balance for OperDate. The print methods derive the incoming balance as OutOst +
    ''' Debet - Credt and take the ПАССИВ/АКТИВ label from its sign.
    ''' </summary>
    Public OutOst As Decimal = 0
    Public OutOstV As Decimal = 0
    ''' <summary>
    ''' Debit and credit turnovers (Debet, Credt) for OperDate. PrintLS and PrintLS3 compare them
    ''' with the sums of the loaded documents to detect missing data.
    ''' </summary>
    Public Debet As Decimal = 0
    Public Credt As Decimal = 0
    Public LastDate As Date
    ''' <summary>
    ''' Printed as the ДПД date in the statement headers.
    ''' </summary>
    Public LastDatePrev As Date
    Public LastDateV As Date
    Public LastDatePrevV As Date
    Public DateUpdate As Date
    Public ValCode As String = ""
    Public OperDate As Date
    ''' <summary>
    ''' Multi-line text from the "ls" column. PrintDocFR skips its first two lines and prints the
    ''' rest.
    ''' </summary>
    Public LS As String = ""
    Public IDcln As Integer = 0
    ''' <summary>
    ''' Fills the fields from the current reader row, reading columns by name except the first,
    ''' which is read by position. ValCode and IDSCH are not set here. On any exception it reports
    ''' the error and returns False, and fields assigned before the failure keep their new values.
    ''' </summary>
    Public Function FromFields(ByRef fld As DbDataReader) As Boolean
        Try
            ' TryParse leaves IDcln at 0 when column 0 is not a valid integer.
            Integer.TryParse(fld.Item(0), IDcln)
            LastDatePrev = db.getFldDate(fld("lastdato"))
            LastDatePrevV = db.getFldDate(fld("lastdatov"))
            DateClose = db.getFldDate(fld("schdclose"))
            DateOpen = db.getFldDate(fld("schdopen"))
            LastDate = db.getFldDate(fld("lastdat"))
            LastDateV = db.getFldDate(fld("lastdatv"))
            DateUpdate = db.getFldDate(fld("updated"))
            OperDate = db.getFldDate(fld("operdate"))
            ' Prefixing "" makes the result a String even when the column holds DBNull.
            NSCH = "" + fld("NSCH").ToString
            NNSCH = "" + fld("schNNSCH").ToString
            SchetType = "" + fld("schtype").ToString
            ' The longer of schtype and schnote wins. For example, schtype "ABC" and schnote "ABC
            ' DEF" give SchetType "ABC DEF", which matches ToDB storing the full text in schnote
            ' and a 20-character cut in schtype.
            Dim ss As String = "" & fld("schnote").ToString
            If ss.Length > SchetType.Length Then SchetType = ss
            SchetName = "" + fld("schname").ToString
            OutOst = db.getFldDec(fld("outost"))
            OutOstV = db.getFldDec(fld("outostv"))
            Debet = db.getFldDec(fld("debet"))
            Credt = db.getFldDec(fld("credit"))
            LS = "" + fld("ls").ToString
            Return True
        Catch ex As Exception
            MSGError(Reflection.MethodBase.GetCurrentMethod.ToString & " - " & ex.Message)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Saves the account keyed by NSCH: it inserts when no schet row has that nsch and updates
    ''' otherwise. Balances, turnovers and dates other than open/close are not written, and
    ''' schupdated is set to today.
    ''' </summary>
    Public Function ToDB() As Boolean
        Dim vv As Dictionary(Of String, Object) = New Dictionary(Of String, Object)
        Dim cnt As Integer = 0
        Dim dbr As DbDataReader
        Dim qq As String
        ' Quotes are doubled so the number can sit inside the SQL literal; O'X becomes O''X. The
        ' same condition is reused for the update.
        Dim _w As String = " where nsch='" & Replace(NSCH, "'", "''") & "'"

        ' cnt stays 0 if the reader has no rows or the value does not parse, which leads to an
        ' insert.
        qq = "select COUNT(*) from schet " & _w
        dbr = db.dbSelect(qq)
        If dbr.HasRows = True Then
            dbr.Read()
            Integer.TryParse(dbr.Item(0), cnt)
        End If

        vv.Add("idcln", IDcln)
        vv.Add("nsch", NSCH)
        vv.Add("schdopen", DateOpen)
        vv.Add("schdclose", DateClose)
        vv.Add("schnnsch", NNSCH)
        vv.Add("schname", SchetName)
        ' schtype receives at most 20 characters of the trimmed type text, while schnote keeps it
        ' whole; FromFields later restores the longer one.
        vv.Add("schtype", Left(Trim(SchetType), 20))
        vv.Add("schupdated", Today)
        vv.Add("schnote", SchetType)
        If cnt = 0 Then
            Return db.dbAddNew("schet", vv)
        Else
            Return db.dbUpdate("schet", vv, _w)
        End If
    End Function
    ''' <summary>
    ''' Matches the highest index AttribText handles, so callers can loop from 1 to this value.
    ''' </summary>
    Public Function AttribCount() As Integer
        Return 17
    End Function
    ''' <summary>
    ''' Returns display text for attribute indices 1 to 17. Dates go through ShowDate and amounts
    ''' through ShowCurrency with width 0. Any other index yields "". Index 13 adds the long-time
    ''' form of DateUpdate after its date.
    ''' </summary>
    Public Function AttribText(ByVal Index As Short) As String
        AttribText = ""
        Select Case Index
            Case 1
                AttribText = IDSchet.ToString
            Case 2
                AttribText = NNSCH
            Case 3
                AttribText = NSCH
            Case 4
                AttribText = SchetType
            Case 5
                AttribText = ShowDate(DateOpen)
            Case 6
                AttribText = ShowDate(DateClose)
            Case 7
                AttribText = SchetName
            Case 8
                AttribText = ShowCurrency(OutOst, 0)
            Case 9
                AttribText = ShowCurrency(OutOstV, 0)
            Case 10
                AttribText = ShowDate(LastDate)
            Case 11
                AttribText = ShowDate(LastDateV)
            Case 12
                AttribText = ValCode
            Case 13
                AttribText = ShowDate(DateUpdate) + " " + Format(DateUpdate, "long time")
            Case 14
                AttribText = ShowCurrency(Debet, 0)
            Case 15
                AttribText = ShowCurrency(Credt, 0)
            Case 16
                AttribText = ShowDate(OperDate)
            Case 17
                AttribText = ShowDate(LastDatePrev)
        End Select
    End Function
    ''' <summary>
    ''' Deletes the oborot rows of this account for OperDate and returns dbExec's result. The schet
    ''' row itself is untouched.
    ''' </summary>
    Public Function Delete() As Boolean
        Dim qq As String
        ' The date condition comes from DatesSQLWhere with OperDate and the 1/1/1000 value, the
        ' same call PrintLS uses for platd.
        qq = "nschob='" & Replace(NSCH, "'", "''") & "' and " & DatesSQLWhere(OperDate, #1/1/1000#, "operdate")
        qq = "delete from oborot where " & qq
        Return db.dbExec(qq)
    End Function

    ''' <summary>
    ''' Prints the short statement from pschet.frx using only the stored balances and the LS text,
    ''' without reading documents. A missing-data prompt replaces printing only when IsOneTab is set
    ''' and SchetType contains РАСЧ; otherwise the report is shown with the print dialog.
    ''' </summary>
    Public Function PrintDocFR() As G_STATUS_EDIT
        Dim IsOneTab As Boolean = False
        Dim ss As String = ""
        Dim DateBegin, DateEnd As Date
        Dim myReport As clsReport
        Dim repFRX As FastReport.Report
        Dim pos As Integer
        Dim outost, lsRest, strMsg As String
        Dim sumIN As Decimal
        Dim status As G_STATUS_EDIT = G_STATUS_EDIT.GB_SE_CANCEL
        Try
            myReport = New clsReport()
            ' This early return happens before repFRX is assigned, so Finally has nothing to
            ' dispose.
            If myReport.LoadReportsLIB() = False Then
                MSGError("Проблемы с библиотекой отчетов " & vbNewLine & myReport.GetError() & vbNewLine & "Печать невозможна", "ПЕЧАТ")
                myReport = Nothing : Return G_STATUS_EDIT.GB_SE_CANCEL
            End If

            repFRX = myReport.getFRX("pschet.frx")
            If Not repFRX Is Nothing Then
                repFRX.SetParameterValue("H1", ClientUS.ClientName & vbNewLine)
                ' With no operation date, only the request period is worked out from cFILTER: a
                ' single day when ComOneDay is set or the range is one day. IsOneTab then leads to
                ' the prompt instead of a printed statement.
                If OperDate = #1/1/1000# Then
                    If opt.ComOneDay = True Or (cFILTER.fDateBegin = cFILTER.fDateEnd) Then
                        ss = DateFormat(cFILTER.fDateBegin)
                        DateBegin = cFILTER.fDateBegin
                        DateEnd = DateBegin
                    Else
                        ss = "интервал [" & DateFormat(cFILTER.fDateBegin) & "-" & DateFormat(cFILTER.fDateEnd) & "]"
                        DateBegin = cFILTER.fDateBegin
                        DateEnd = cFILTER.fDateEnd
                    End If
                    IsOneTab = True
                Else
                    ' The cut-off is 09:45 on the day after OperDate; for OperDate the 10th it is
                    ' the 11th at 09:45. A DateUpdate after that selects the "Выписка за" heading,
                    ' otherwise the "Справка о состоянии" heading.
                    Dim ss1 As Date = OperDate.AddDays(1).AddHours(9).AddMinutes(45)
                    If ss1 < DateUpdate Then
                        outost = "Выписка за " + DateFormat(OperDate) + "  выдана " + Format(DateUpdate, "dd MMMM yyyy HH:mm")
                    Else
                        outost = "Справка о состоянии " + L_SH + "а на " + Format(DateUpdate, "dd MMMM yyyy HH:mm")
                    End If
                    repFRX.SetParameterValue("H2", outost & vbNewLine)
                    repFRX.SetParameterValue("H3", "Банк """ + L_BNAME + """ (АО) Лицевой " + L_SH + " " + NNSCH + "  " + DateFormat(OperDate) + _
                                             "   " + DateFormat(LastDatePrev) + vbNewLine)

                    ' Incoming balance reconstructed from the closing balance: OutOst 1000, Debet
                    ' 200, Credt 50 give 1150 and the ПАССИВ label. Zero or negative values get
                    ' АКТИВ.
                    sumIN = Me.OutOst + Debet - Credt
                    outost = "Входящий остаток " & IIf(sumIN > 0, "ПАССИВ", "АКТИВ ") & "  " & ShowCurrency(sumIN, Len("### ### ### ##0.00")).Replace(",", ".")
                    repFRX.SetParameterValue("LS1", outost & vbNewLine)

                    ' Drops up to two leading lines of LS. "A" & vbNewLine & "B" & vbNewLine & "C"
                    ' leaves "C", a single break leaves the second line, and text without a break
                    ' is kept whole.
                    pos = InStr(LS, vbNewLine)
                    If pos > 0 Then
                        lsRest = Mid(LS, pos + Len(vbNewLine))
                        pos = InStr(lsRest, vbNewLine)
                        If pos > 0 Then
                            lsRest = Mid(lsRest, pos + Len(vbNewLine))
                        End If
                    Else
                        lsRest = LS
                    End If
                    ' An empty remainder with non-zero turnover sets up a one-day request for
                    ' OperDate, and the H2 heading is replaced by the "Справка о состоянии" text.
                    If Len(lsRest) = 0 Then
                        If (Debet + Credt) > 0 Then
                            IsOneTab = True
                            ss = DateFormat(OperDate)
                            DateBegin = OperDate
                            DateEnd = OperDate
                        End If
                        outost = "Справка о состоянии " + L_SH + "а на " + Format(DateUpdate, "dd MMMM yyyy HH:mm")
                        repFRX.SetParameterValue("H2", outost & vbNewLine)
                    End If

                    repFRX.SetParameterValue("LS", lsRest & vbNewLine)

                    outost = "Всего обороты" + Space(12) + ShowCurrency(Debet, Len("### ### ### ##0.00")).Replace(",", ".") + "  " + ShowCurrency(Credt, Len("### ### ### ##0.00")).Replace(",", ".")
                    repFRX.SetParameterValue("LSO", outost & vbNewLine)

                    outost = "Исходящий остаток " & IIf(Me.OutOst > 0, "ПАССИВ", "АКТИВ ") & " " & ShowCurrency(Me.OutOst, Len("### ### ### ##0.00")).Replace(",", ".")
                    repFRX.SetParameterValue("LS2", outost & vbNewLine)
                End If
                ' For non-РАСЧ types the report is printed even when IsOneTab is set.
                If IsOneTab = True And InStr(1, UCase(SchetType), "РАСЧ") > 0 Then
                    strMsg = "Внимание!" + vbNewLine + "Отсутствует необходимая информация за " + ss + vbNewLine + "Сформировать " + L_ZPR + "ы сейчас ?"
                    If DialogResult.Yes = MessageBox.Show(strMsg, L_ZPR & " выписки", MessageBoxButtons.YesNo, MessageBoxIcon.Question) Then
                        CreateRqOborot(DateBegin, DateEnd, NNSCH)
                        status = G_STATUS_EDIT.GB_SE_SAVE
                    End If
                Else
                    repFRX.PrintSettings.ShowDialog = True
                    repFRX.Show(True)
                End If
            Else
                MSGError(myReport.GetError(), "ПЕЧАТ")
            End If
        Catch ex As Exception
            MSGError(Reflection.MethodBase.GetCurrentMethod.ToString & " - " & ex.Message & vbNewLine + L_ERR + " печати выписки за " + DateFormat(OperDate), "")
        Finally
            ' Finally runs on every path, including the early returns inside Try, so the report
            ' object is disposed whenever it was created.
            If Not repFRX Is Nothing Then repFRX.Dispose()
            repFRX = Nothing
            myReport = Nothing
        End Try
        Return status
    End Function
    ''' <summary>
    ''' Extended statement from pschet.frx: lists the platd documents of OperDate for this account,
    ''' each with correspondent, tax fields and purpose. It checks their debit and credit totals
    ''' against Debet and Credt. A mismatch, like a missing OperDate, leads to the CreateRqOborot
    ''' prompt instead of printing, for any account type.
    ''' </summary>
    Public Function PrintLS() As G_STATUS_EDIT
        Dim IsOneTab As Boolean = False
        Dim ss As String = ""
        Dim DateBegin, DateEnd As Date
        Dim myReport As clsReport
        Dim repFRX As FastReport.Report
        Dim outost As String
        Dim sumIN As Decimal
        Dim outRec As clsPlatd
        Dim arStr As String
        Dim rs As DbDataReader
        Dim cntDebet, cntCredit As Integer
        Dim sumDebet, sumCredit As Decimal
        Dim status As G_STATUS_EDIT = G_STATUS_EDIT.GB_SE_CANCEL
        Try
            myReport = New clsReport()
            If myReport.LoadReportsLIB() = False Then
                MSGError("Проблемы с библиотекой отчетов " & vbNewLine & myReport.GetError() & vbNewLine & "Печать невозможна", "ПЕЧАТ")
                myReport = Nothing : Return G_STATUS_EDIT.GB_SE_CANCEL
            End If

            repFRX = myReport.getFRX("pschet.frx")
            If Not repFRX Is Nothing Then
                repFRX.SetParameterValue("H1", ClientUS.ClientName & vbNewLine)
                If OperDate = #1/1/1000# Then
                    If opt.ComOneDay = True Or (cFILTER.fDateBegin = cFILTER.fDateEnd) Then
                        ss = DateFormat(cFILTER.fDateBegin)
                        DateBegin = cFILTER.fDateBegin
                        DateEnd = DateBegin
                    Else
                        ss = "интервал [" & DateFormat(cFILTER.fDateBegin) & "-" & DateFormat(cFILTER.fDateEnd) & "]"
                        DateBegin = cFILTER.fDateBegin
                        DateEnd = cFILTER.fDateEnd
                    End If
                    IsOneTab = True
                Else
                    Dim ss1 As Date = OperDate.AddDays(1).AddHours(9).AddMinutes(45)
                    If ss1 < DateUpdate Then
                        outost = "Выписка за " + DateFormat(OperDate) + "  выдана " + DateUpdate.ToLongDateString
                    Else
                        outost = "Справка о состоянии " + L_SH + "а на " + DateUpdate.ToLongDateString

                    End If
                    repFRX.SetParameterValue("H3", "Банк """ + L_BNAME + """ (АО) Лицевой " + L_SH + " " + NNSCH + "  " + DateFormat(OperDate) + _
                                              "   " + DateFormat(LastDatePrev) + vbNewLine)

                    sumIN = Me.OutOst + Debet - Credt
                    outost = "Входящий остаток " & IIf(sumIN > 0, "ПАССИВ", "АКТИВ ") & "  " & ShowCurrency(sumIN, Len("### ### ### ##0.00")).Replace(",", ".")
                    repFRX.SetParameterValue("LS1", outost & vbNewLine)

                    ' A document belongs to the account when NNSCH is its payer account (RSCHA) or
                    ' payee account (RSCHB), with the matching BIC equal to the fixed literal.
                    Dim w As String = " where " + DatesSQLWhere(OperDate, #1/1/1000#, "operdate")
                    w = w & " and (RSCHA='" & Replace(NNSCH, "'", "''") & "' and bicA='045773756' or RSCHB='" & Replace(NNSCH, "'", "''") & "' and bicB='045773756')"
                    ' docstat is compared against the text literals '12' and '15', with the lower
                    ' bound included and the upper excluded. Rows come sorted by amount, then
                    ' number.
                    Dim q As String = "select * from platd " & w & " and docstat>='" & 12 & "' and docstat<'" & 15 & "' order by splat, nplat"
                    rs = db.dbSelect(q)
                    Dim outRecStr As String = ""
                    outRec = New clsPlatd()
                    ' One clsPlatd instance is refilled for every row.
                    While rs.Read
                        outRec.FromFields(rs)
                        outRecStr = outRecStr & TDocStr(outRec.TDOC) & " № " & outRec.NPLAT & "  " & outRec.DPLAT & "  " & ShowCurrency(outRec.SPLAT, 15).Replace(",", ".") & vbNewLine
                        ' A document counts as a debit when side a is this account at the fixed
                        ' BIC, and the payee is then printed; any other row is a credit, and the
                        ' payer is printed.
                        If outRec.a.RSCH = NNSCH And outRec.a.Bank.BIC = "045773756" Then
                            ' списание со счета 
                            sumDebet += outRec.SPLAT
                            cntDebet += 1
                            outRecStr = outRecStr & GetCorrInfo(outRec.b, "Получатель: ")
                        Else
                            sumCredit += outRec.SPLAT
                            cntCredit += 1
                            outRecStr = outRecStr & GetCorrInfo(outRec.a, "Плательщик: ")
                        End If
                        If outRec.nalog.IsEmptyF101 = False Then
                            outRecStr = outRecStr & " | " & outRec.nalog.ToStr(" | ") & vbNewLine
                        End If
                        ' The purpose is wrapped to LongStringWidth. The result is either printed
                        ' whole or, for "ОБ" documents, cut down to the third part as described
                        ' below.
                        outost = GetLongStr(outRec.Nazn, LongStringWidth)
                        If outRec.TDOC = "ОБ" Then
                            ' For "ОБ" documents only the third ¦-separated part of the wrapped
                            ' purpose is printed. With fewer than three non-empty parts the whole
                            ' wrapped purpose is.
                            arStr = outost.Split("¦", 3, StringSplitOptions.RemoveEmptyEntries).ElementAtOrDefault(2)
                            If Len(arStr) = 0 Then arStr = outost
                        Else
                            arStr = outost
                        End If
                        outRecStr = outRecStr & arStr & vbNewLine
                    End While
                    outRec = Nothing
                    rs.Close()
                    outRecStr = outRecStr & " Всего " + L_DOC + "ов " & cntDebet + cntCredit & ": из них списано " & cntDebet & ", поступило " & cntCredit & vbNewLine

                    ' Any difference between the stored turnovers and the document sums, for
                    ' example Debet 500 against documents totalling 450, schedules a one-day
                    ' request for OperDate instead of printing.
                    If Debet <> sumDebet Or Credt <> sumCredit Then
                        ss = DateFormat(OperDate)
                        DateBegin = OperDate
                        DateEnd = OperDate
                        IsOneTab = True
                    Else
                        outost = "Расширенная выписка"
                    End If
                    repFRX.SetParameterValue("H2", outost + " на " + DateUpdate.ToLongDateString + vbNewLine)

                    repFRX.SetParameterValue("LS", outRecStr & vbNewLine)

                    outost = "Всего обороты" + Space(12) + ShowCurrency(Debet, Len("### ### ### ##0.00")).Replace(",", ".") + "  " + ShowCurrency(Credt, Len("### ### ### ##0.00")).Replace(",", ".")
                    repFRX.SetParameterValue("LSO", outost & vbNewLine)

                    outost = "Исходящий остаток " & IIf(Me.OutOst > 0, "ПАССИВ", "АКТИВ ") & " " & ShowCurrency(Me.OutOst, Len("### ### ### ##0.00")).Replace(",", ".")
                    repFRX.SetParameterValue("LS2", outost & vbNewLine)

                End If
                ' The prompt appears regardless of SchetType here, unlike PrintDocFR.
                If IsOneTab = True Then
                    Dim strMsg As String = "Внимание!" + vbNewLine + "Отсутствует необходимая информация за " + ss + vbNewLine + "Сформировать " + L_ZPR + "ы сейчас ?"
                    If DialogResult.Yes = MessageBox.Show(strMsg, "" & L_ZPR + " выписки", MessageBoxButtons.YesNo, MessageBoxIcon.Question) Then
                        CreateRqOborot(DateBegin, DateEnd, NNSCH)
                        status = G_STATUS_EDIT.GB_SE_SAVE
                    End If
                Else
                    repFRX.PrintSettings.ShowDialog = True
                    repFRX.Show(True)
                End If
            Else
                MSGError(myReport.GetError(), "ПЕЧАТЬ")
            End If
        Catch ex As Exception
            MSGError(Reflection.MethodBase.GetCurrentMethod.ToString & " - " & ex.Message & vbNewLine & "Ошибка печати выписки за " + DateFormat(OperDate), "")
        Finally
            If Not repFRX Is Nothing Then repFRX.Dispose()
            repFRX = Nothing
            myReport = Nothing
        End Try
        Return status
    End Function

    ''' <summary>
    ''' True when SchetType contains РАСЧ or ДЕПОЗ (after UCase) or when NNSCH starts with 30109 or
    ''' 40821.
    ''' </summary>
    Public Function isPP() As Boolean
        If InStr(1, UCase(SchetType), "РАСЧ") > 0 Or InStr(1, UCase(SchetType), "ДЕПОЗ") > 0 Or Left(NNSCH, 5) = "30109" Or Left(NNSCH, 5) = "40821" Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' True only for account numbers whose first three characters are 474, 452 or 909.
    ''' </summary>
    Public Function isBanksShet() As Boolean
        If Left(NNSCH, 3) = "474" Or Left(NNSCH, 3) = "452" Or Left(NNSCH, 3) = "909" Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Any DateClose year strictly between 1991 and 2091 counts as closed. An unset Date (year 1)
    ''' or a year such as 2099 reads as open.
    ''' </summary>
    Public Function isClosed() As Boolean
        isClosed = DateClose.Year > 1991 And DateClose.Year < 2091
    End Function

    ''' <summary>
    ''' Tabular statement from pschet3.frx: platd rows for OperDate are wrapped as VTAB items and
    ''' bound to the MasterData1 band under the name "TAB". The queries run before the template is
    ''' loaded, so a bad template is reported only after the data is read.
    ''' </summary>
    Public Function PrintLS3() As G_STATUS_EDIT
        Dim IsOneTab As Boolean = False
        Dim ss As String = ""
        Dim DateBegin, DateEnd As Date
        Dim myReport As clsReport
        Dim repFRX As FastReport.Report
        Dim outost As String
        Dim sumIN As Decimal
        Dim outRec As clsPlatd
        Dim rs As DbDataReader
        Dim cntDebet, cntCredit As Integer
        Dim sumDebet, sumCredit As Decimal
        Dim vtabr As List(Of VTAB) = Nothing
        Dim VTABstr As VTAB
        Dim ERRMSG As String = "Нарушена структура в отчете"
        Dim status As G_STATUS_EDIT = G_STATUS_EDIT.GB_SE_CANCEL

        Try
            myReport = New clsReport
            outRec = New clsPlatd
            vtabr = New List(Of VTAB)
            ' Uses DateSQL on OperDate and the same docstat range as PrintLS.
            Dim w As String = "where (" & DateSQL(OperDate, "operdate") & ") and (docstat>='" & 12 & "' and docstat<'" & 15 & "')"
            Dim wr As String = "(RSCHA='" & Replace(NNSCH, "'", "''") & "' and bicA='045773756')"
            Dim ws As String = "(RSCHB='" & Replace(NNSCH, "'", "''") & "' and bicB='045773756')"
            Dim q As String = "select * from platd "
            Dim qend As String = " order by splat"
            ' The payee-side query runs first, so credit rows precede debit rows in the table.
            ' Within each group rows are ordered by amount.
            rs = db.dbSelect(q & w & " and " & ws & qend)
            While rs.Read
                outRec.FromFields(rs)
                VTABstr = New VTAB(outRec, NNSCH)
                sumCredit += outRec.SPLAT
                cntCredit += 1
                vtabr.Add(VTABstr)
            End While
            rs.Close()
            ' The payer-side rows are counted as debits. A document where both sides are this
            ' account would be added twice.
            rs = db.dbSelect(q & w & " and " & wr & qend)
            While rs.Read
                outRec.FromFields(rs)
                VTABstr = New VTAB(outRec, NNSCH)
                sumDebet += outRec.SPLAT
                cntDebet += 1
                vtabr.Add(VTABstr)
            End While
            rs.Close()
            outRec = Nothing
            repFRX = myReport.getFRX("pschet3.frx")
            ' A missing template returns GB_SE_CANCEL; Finally still runs.
            If repFRX Is Nothing Then MSGError(ERRMSG) : Return G_STATUS_EDIT.GB_SE_CANCEL
            repFRX.SetParameterValue("H1", ClientUS.ClientName & vbNewLine)
            If OperDate = #1/1/1000# Then
                If opt.ComOneDay = True Or (cFILTER.fDateBegin = cFILTER.fDateEnd) Then
                    ss = DateFormat(cFILTER.fDateBegin)
                    DateBegin = cFILTER.fDateBegin
                    DateEnd = DateBegin
                Else
                    ss = "интервал [" & DateFormat(cFILTER.fDateBegin) & "-" & DateFormat(cFILTER.fDateEnd) & "]"
                    DateBegin = cFILTER.fDateBegin
                    DateEnd = cFILTER.fDateEnd
                End If
                IsOneTab = True
            Else
                ' Same incoming balance as in the other print methods; OutOst 1000, Debet 200,
                ' Credt 50 give 1150.
                sumIN = Me.OutOst + Debet - Credt
                outost = "Входящий остаток " & IIf(sumIN > 0, "ПАССИВ: ", "АКТИВ: ")
                repFRX.SetParameterValue("LS1", outost)
                ' The amount goes into the ПАССИВ column (ISUMP) when positive and into the АКТИВ
                ' column (ISUMA) otherwise, and the other column gets a single space. Outgoing
                ' amounts follow the same rule.
                If sumIN > 0 Then
                    repFRX.SetParameterValue("ISUMP", ShowCurrency(sumIN, Len("### ### ### ##0.00")).Replace(",", "."))
                    repFRX.SetParameterValue("ISUMA", " ")
                Else
                    repFRX.SetParameterValue("ISUMA", ShowCurrency(sumIN, Len("### ### ### ##0.00")).Replace(",", "."))
                    repFRX.SetParameterValue("ISUMP", " ")
                End If
                outost = "Выписка по " + L_SH + "у   " + NNSCH + "  за  " + DateFormat(OperDate) + ",    ДПД:  " + DateFormat(LastDatePrev)
                If isClosed() Then
                    outost = outost + "      (" + L_SH + " закрыт " + DateFormat(DateClose) + ")"
                End If
                ' A mismatch between stored turnovers and the summed documents leads to the
                ' request prompt instead of the table.
                If Debet <> sumDebet Or Credt <> sumCredit Then
                    ss = DateFormat(OperDate)
                    DateBegin = OperDate
                    DateEnd = OperDate
                    IsOneTab = True ' не совпадают суммы по оборотам и по графе 
                End If
                repFRX.SetParameterValue("H2", outost)
                repFRX.SetParameterValue("OBD", ShowCurrency(Debet, Len("### ### ### ##0.00")).Replace(",", "."))
                repFRX.SetParameterValue("OBK", ShowCurrency(Credt, Len("### ### ### ##0.00")).Replace(",", "."))

                outost = "Исходящий остаток " & IIf(Me.OutOst > 0, "ПАССИВ: ", "АКТИВ: ")
                repFRX.SetParameterValue("LS2", outost)
                If Me.OutOst > 0 Then
                    repFRX.SetParameterValue("OSUMP", ShowCurrency(Me.OutOst, Len("### ### ### ##0.00")).Replace(",", "."))
                    repFRX.SetParameterValue("OSUMA", " ")
                Else
                    repFRX.SetParameterValue("OSUMA", ShowCurrency(Me.OutOst, Len("### ### ### ##0.00")).Replace(",", "."))
                    repFRX.SetParameterValue("OSUMP", " ")
                End If
                outost = "Всего " + L_DOC + "ов - " & cntDebet + cntCredit & ": из них списано - " & cntDebet & ", поступило - " & cntCredit
                repFRX.SetParameterValue("CNT", outost)

            End If
            If IsOneTab = True Then
                Dim strMsg As String = "Внимание!" + vbNewLine + "Отсутствует необходимая информация за " + ss + vbNewLine + "Сформировать " + L_ZPR + "ы сейчас ?"
                If DialogResult.Yes = MessageBox.Show(strMsg, "" & L_ZPR + " выписки", MessageBoxButtons.YesNo, MessageBoxIcon.Question) Then
                    CreateRqOborot(DateBegin, DateEnd, NNSCH)
                    status = G_STATUS_EDIT.GB_SE_SAVE
                End If
            Else
                ' для списка документов
                Dim band As FastReport.DataBand = repFRX.FindObject("MasterData1")
                If band Is Nothing Then MSGError(ERRMSG) : Return G_STATUS_EDIT.GB_SE_CANCEL

                ' The band is bound to the data source registered under "TAB", so the name used in
                ' RegisterData and GetDataSource must match.
                repFRX.RegisterData(vtabr, "TAB")
                band.DataSource = repFRX.GetDataSource("TAB")

                repFRX.PrintSettings.ShowDialog = True
                repFRX.Show(True)
            End If
        Catch ex As Exception
            MSGError(ex.Message & vbNewLine + " печать выписки за " + DateFormat(OperDate))
        Finally
            If Not repFRX Is Nothing Then repFRX.Dispose()
            repFRX = Nothing
            myReport = Nothing
        End Try
        Return status
    End Function

    ''' <summary>
    ''' Same pschet3.frx layout, but every amount and date comes preformatted from the VLS argument.
    ''' The ПАССИВ/АКТИВ column is chosen by its I_ACTIV and O_ACTIV flags rather than by sign.
    ''' There is no missing-data check, and the method always returns GB_SE_CANCEL.
    ''' </summary>
    Public Function PrintLS3(ByVal v As VLS) As G_STATUS_EDIT
        Dim myReport As clsReport
        Dim repFRX As FastReport.Report
        Dim vtabr As List(Of VTAB)
        Dim outost As String
        Dim ERRMSG As String = "Нарушена структура в отчете"
        Dim status As G_STATUS_EDIT = G_STATUS_EDIT.GB_SE_CANCEL

        Try
            myReport = New clsReport
            vtabr = v.VTABS
            repFRX = myReport.getFRX("pschet3.frx")
            If repFRX Is Nothing Then MSGError(ERRMSG) : Return G_STATUS_EDIT.GB_SE_CANCEL
            repFRX.SetParameterValue("H1", ClientUS.ClientName)
            ' I_ACTIV False means ПАССИВ, so the incoming amount goes to ISUMP.
            outost = "Входящий остаток " & IIf(Not v.I_ACTIV, "ПАССИВ: ", "АКТИВ: ")
            repFRX.SetParameterValue("LS1", outost)
            If v.I_ACTIV = False Then
                repFRX.SetParameterValue("ISUMP", v.LS_IN)
                repFRX.SetParameterValue("ISUMA", " ")
            Else
                repFRX.SetParameterValue("ISUMA", v.LS_IN)
                repFRX.SetParameterValue("ISUMP", " ")
            End If
            outost = "Выписка по " + L_SH + "у   " + NNSCH + "  за  " + v.LS_DATA + ",    ДПД:  " + DateFormat(LastDatePrev)
            If isClosed() Then
                outost = outost + "      (" + L_SH + " закрыт " + DateFormat(DateClose) + ")"
            End If
            repFRX.SetParameterValue("H2", outost)
            repFRX.SetParameterValue("OBD", v.LS_OBD)
            repFRX.SetParameterValue("OBK", v.LS_OBK)
            outost = "Исходящий остаток " & IIf(Not v.O_ACTIV, "ПАССИВ: ", "АКТИВ: ")
            repFRX.SetParameterValue("LS2", outost)
            If v.O_ACTIV = False Then
                repFRX.SetParameterValue("OSUMP", v.LS_OUT)
                repFRX.SetParameterValue("OSUMA", " ")
            Else
                repFRX.SetParameterValue("OSUMA", v.LS_OUT)
                repFRX.SetParameterValue("OSUMP", " ")
            End If
            outost = "Всего " + L_DOC + "ов - " & v.getCntDebet + v.getCntCredit & ": из них списано - " & v.getCntDebet & ", поступило - " & v.getCntCredit
            repFRX.SetParameterValue("CNT", outost)
            Dim band As FastReport.DataBand = repFRX.FindObject("MasterData1")
            If band Is Nothing Then MSGError(ERRMSG) : Return G_STATUS_EDIT.GB_SE_CANCEL

            repFRX.RegisterData(vtabr, "TAB")
            band.DataSource = repFRX.GetDataSource("TAB")

            repFRX.PrintSettings.ShowDialog = True
            repFRX.Show(True)
        Catch ex As Exception
            MSGError(ex.Message & vbNewLine + " печать выписки за " + DateFormat(OperDate))
        Finally
            If Not repFRX Is Nothing Then repFRX.Dispose()
            repFRX = Nothing
            myReport = Nothing
        End Try
        Return status
    End Function
    ''' <summary>
    ''' Period statement from pschet4_0.frx built from a list of VLS items. Turnovers and document
    ''' counts are summed over the list, and the incoming balance comes from the first item. The
    ''' list is bound as a master band (Data1) with each item's VTABS as a detail band (Data2). An
    ''' empty list exits Try without printing, and the method always returns GB_SE_CANCEL.
    ''' </summary>
    Public Function PrintLS4(ByVal vlist As List(Of VLS)) As G_STATUS_EDIT
        Dim IsOneTab As Boolean = False
        Dim ss As String = ""
        Dim myReport As clsReport
        Dim repFRX As FastReport.Report
        Dim ERRMSG As String = "Нарушена структура в отчете"
        Dim status As G_STATUS_EDIT = G_STATUS_EDIT.GB_SE_CANCEL

        Try
            Dim outost As String = ""
            Dim s_shIN As String = ""
            Dim s_shInDate As String = ""
            Dim sumObd, sumObk As Decimal
            Dim beCntDebet, beCntCredit As Integer
            beCntDebet = 0
            beCntCredit = 0
            sumObd = 0
            sumObk = 0
            ' обойдем и посчитаем счета, обороты и проч.
            If vlist.Count < 1 Then Exit Try
            ' The outgoing amount and its date are taken from the last item with at least one
            ' debit or credit document, because later items overwrite earlier ones. With no such
            ' item both stay empty.
            For i As Integer = 0 To vlist.Count - 1
                sumObd = sumObd + vlist(i).getDebet
                beCntDebet = beCntDebet + vlist(i).getCntDebet
                beCntCredit = beCntCredit + vlist(i).getCntCredit
                sumObk = sumObk + vlist(i).getCredit
                If vlist(i).getCntDebet > 0 Or vlist(i).getCntCredit > 0 Then
                    s_shIN = vlist(i).LS_OUT
                    s_shInDate = vlist(i).LS_DATA
                End If
            Next

            myReport = New clsReport

            repFRX = myReport.getFRX("pschet4_0.frx")
            If repFRX Is Nothing Then MSGError(ERRMSG) : Return G_STATUS_EDIT.GB_SE_CANCEL

            repFRX.SetParameterValue("H1", ClientUS.ClientName)

            ss = "период с " + DateFormat(cFILTER.fDateBegin) + " по " + DateFormat(cFILTER.fDateEnd)
            outost = "Выписка по " + L_SH + "у   " + NNSCH + "  за  " + ss + ",    ДПД:  "
            ' A last date before 2000 or after 2050 in the first item is printed as "неизвестна"
            ' instead of LS_LASTDATA.
            Dim is1999 = vlist(0).getLastDate.Year < 2000
            outost = outost & IIf(is1999 Or vlist(0).getLastDate.Year > 2050, "неизвестна", vlist(0).LS_LASTDATA)
            If isClosed() Then
                outost = outost + "      (" + L_SH + " закрыт " + DateFormat(DateClose) + ")"
            End If
            repFRX.SetParameterValue("H_SH", outost)

            ' The incoming side and amount are those of the first item only.
            outost = "Входящий остаток " & IIf(Not vlist(0).I_ACTIV, "ПАССИВ: ", "АКТИВ: ")
            repFRX.SetParameterValue("SH_IN", outost)
            If vlist(0).I_ACTIV = False Then
                repFRX.SetParameterValue("ISUMP", vlist(0).LS_IN)
                repFRX.SetParameterValue("ISUMA", " ")
            Else
                repFRX.SetParameterValue("ISUMA", vlist(0).LS_IN)
                repFRX.SetParameterValue("ISUMP", " ")
            End If

            repFRX.SetParameterValue("OBD", ShowCurrency(sumObd, Len("### ### ### ##0.00")).Replace(",", "."))
            repFRX.SetParameterValue("OBK", ShowCurrency(sumObk, Len("### ### ### ##0.00")).Replace(",", "."))

            ' The ПАССИВ/АКТИВ label and column follow the sign of this account's OutOst, while
            ' the amount is the preformatted text chosen in the loop.
            outost = "Исходящий остаток " & IIf(Me.OutOst > 0, "ПАССИВ", "АКТИВ") & " на "
            outost = outost & s_shInDate & ":"
            repFRX.SetParameterValue("LS2", outost)
            If Me.OutOst > 0 Then
                repFRX.SetParameterValue("OSUMP", s_shIN)
                repFRX.SetParameterValue("OSUMA", " ")
            Else
                repFRX.SetParameterValue("OSUMA", s_shIN)
                repFRX.SetParameterValue("OSUMP", " ")
            End If

            outost = "Итого обороты за " + ss
            repFRX.SetParameterValue("ITOG", outost)

            outost = "Всего " + L_DOC + "ов за " & ss & "   -   " & beCntDebet + beCntCredit & ":  из них списано - " & beCntDebet & ", поступило - " & beCntCredit
            repFRX.SetParameterValue("CNT", outost)


            Dim band1 As FastReport.DataBand = repFRX.FindObject("Data1")
            Dim band2 As FastReport.DataBand = repFRX.FindObject("Data2")
            If band1 Is Nothing Or band2 Is Nothing Then MSGError(ERRMSG) : Return G_STATUS_EDIT.GB_SE_CANCEL

            ' Registering the list as "VLS" also exposes its VTABS property as "VLS.VTABS", which
            ' feeds the nested detail band.
            repFRX.RegisterData(vlist, "VLS")
            band1.DataSource = repFRX.GetDataSource("VLS")
            band2.DataSource = repFRX.GetDataSource("VLS.VTABS")

            repFRX.PrintSettings.ShowDialog = True
            repFRX.Show(True)

        Catch ex As Exception
            MSGError(ex.Message & vbNewLine + " печать выписки за " + DateFormat(OperDate))
        Finally
            If Not repFRX Is Nothing Then repFRX.Dispose()
            repFRX = Nothing
            myReport = Nothing
        End Try
        Return status
    End Function

    ''' <summary>
    ''' Turnover summary from pschet4_2.frx over a list of MOBR items. Each item's figures are
    ''' obtained through getMe and added up, and getOpDays is summed into a bank-day count. The list
    ''' is bound as master (Data1) with each item's OBRS as detail (Data2). An empty list exits
    ''' without printing, and the method always returns GB_SE_CANCEL.
    ''' </summary>
    Public Function PrintLS5(ByVal vlist As List(Of MOBR)) As G_STATUS_EDIT
        Dim IsOneTab As Boolean = False
        Dim myReport As clsReport
        Dim repFRX As FastReport.Report
        Dim ERRMSG As String = "Нарушена структура в отчете"
        Dim status As G_STATUS_EDIT = G_STATUS_EDIT.GB_SE_CANCEL

        Try
            Dim outost As String = ""
            Dim outMsg As String = ""
            Dim s_shInDate As String = ""
            Dim TotalDebitOb, TotalCreditOb, TotalDebitOst, TotalCreditOst, SumDebet, SumCredit As Decimal
            Dim OborotDebet, OborotCredit, RestDebet, RestCredit, DayDebet, DayCredit As Decimal
            Dim BankDays As Integer = 0
            Dim OpDate As Date
            TotalDebitOb = 0
            TotalCreditOb = 0
            SumDebet = 0
            SumCredit = 0
            TotalDebitOst = 0
            TotalCreditOst = 0
            ' обойдем и посчитаем счета, обороты и проч.
            If vlist.Count < 1 Then Exit Try
            ' The variables passed to getMe are reused for every item, and their values after each
            ' call are added to the running totals.
            For i As Integer = 0 To vlist.Count - 1
                vlist(i).getMe(OpDate, RestDebet, RestCredit, OborotDebet, OborotCredit, DayDebet, DayCredit)
                TotalDebitOb = TotalDebitOb + OborotDebet
                TotalCreditOb = TotalCreditOb + OborotCredit
                SumDebet = SumDebet + DayDebet
                SumCredit = SumCredit + DayCredit
                TotalDebitOst = TotalDebitOst + RestDebet
                TotalCreditOst = TotalCreditOst + RestCredit
                ' BankDays is the sum of getOpDays over all items; items reporting 3 and 5 days
                ' give "Итого за 8 банковских дней:".
                BankDays = BankDays + vlist(i).getOpDays()
            Next

            myReport = New clsReport

            repFRX = myReport.getFRX("pschet4_2.frx")
            If repFRX Is Nothing Then MSGError(ERRMSG) : Return G_STATUS_EDIT.GB_SE_CANCEL

            repFRX.SetParameterValue("H1", ClientUS.ClientName)

            outost = "период с " + DateFormat(cFILTER.fDateBegin) + " по " + DateFormat(cFILTER.fDateEnd)
            outMsg = "Справка по " + L_SH + "у   " + NNSCH + "  за  " + outost
            If isClosed() Then
                outMsg = outMsg + "      (" + L_SH + " закрыт " + DateFormat(DateClose) + ")"
            End If
            repFRX.SetParameterValue("H_SH", outMsg)


            repFRX.SetParameterValue("OBD", ShowCurrency(TotalDebitOb, Len("### ### ### ##0.00")).Replace(",", "."))
            repFRX.SetParameterValue("OBK", ShowCurrency(TotalCreditOb, Len("### ### ### ##0.00")).Replace(",", "."))

            ' Only the turnover totals and the day count reach the report parameters; the per-row
            ' data comes from the bound list.
            outMsg = "Итого за " + BankDays.ToString + " банковских дней:"
            repFRX.SetParameterValue("ITOG", outMsg)


            Dim band1 As FastReport.DataBand = repFRX.FindObject("Data1")
            Dim band2 As FastReport.DataBand = repFRX.FindObject("Data2")
            If band1 Is Nothing Or band2 Is Nothing Then MSGError(ERRMSG) : Return G_STATUS_EDIT.GB_SE_CANCEL

            ' The name "MOBR" must match the data sources requested for both bands, including the
            ' nested "MOBR.OBRS".
            repFRX.RegisterData(vlist, "MOBR")
            band1.DataSource = repFRX.GetDataSource("MOBR")
            band2.DataSource = repFRX.GetDataSource("MOBR.OBRS")

            repFRX.PrintSettings.ShowDialog = True
            repFRX.Show(True)

        Catch ex As Exception
            MSGError(ex.Message & vbNewLine + " печать выписки за " + DateFormat(OperDate))
        Finally
            If Not repFRX Is Nothing Then repFRX.Dispose()
            repFRX = Nothing
            myReport = Nothing
        End Try
        Return status
    End Function

    ''' <summary>
    ''' Builds the correspondent block for PrintLS: the dbcr prefix, account and INN/KPP line, the
    ''' name wrapped to LongStringWidth, and the BIC and bank name ending with a line break.
    ''' </summary>
    Private Function GetCorrInfo(ByVal corr As clsCorr, ByVal dbcr As String) As String
        Dim s As String
        Dim s2 As String
        With corr
            ' KPP is shown only when longer than one character: INN "123" and KPP "45" give "/КПП
            ' 123/45", and an empty KPP gives " 123".
            If Len(.KPP) > 1 Then
                s2 = "/КПП " & .INN & "/" & .KPP
            Else
                s2 = " " & .INN
            End If
            s = dbcr & "Р/С " & .RSCH & "   ИНН" & s2 & vbNewLine & GetLongStr(.Name, LongStringWidth) & "БИК " & .Bank.BIC & "  " & .Bank.Name & vbNewLine
        End With
        Return s
    End Function
    ''' <summary>
    ''' Wraps text by asking GetMemo for successive pieces of width MW, starting at index 1 and
    ''' stopping at the first empty piece. Each piece ends with vbNewLine, so a non-empty result
    ''' always ends with a line break, and an empty first piece returns "".
    ''' </summary>
    Private Function GetLongStr(ByVal LS As String, ByVal MW As Short) As String
        Dim s As String = ""
        Dim s1 As String
        Dim st As Short
        s1 = GetMemo(LS, MW, 1)
        st = 2
        ' The loop depends on GetMemo eventually returning an empty piece for a high enough index.
        While Len(s1) > 0
            s = s & s1 & vbNewLine
            s1 = GetMemo(LS, MW, st)
            st = st + 1
        End While
        Return s
    End Function
End Class
