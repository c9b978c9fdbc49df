' Loads account rows for the current client from SCHET joined with OBOROT into the keyed
' collection inherited from clsO, and can fill a ListView at the same time. The Preview methods
' turn a selected clsSchet into printed statements. build_1 reads the platd payments for one
' account and date and checks their totals against the stored turnover. When that check fails, the
' caller offers to create requests through CreateRqOborot. colTypeRequest is a separate dictionary
' of clsTypeRequest rows read from the common table.
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Runtime.InteropServices.Marshal
Partial Public Class colSchet
    Inherits clsO

    ''' <summary>
    ''' Account filter for the first GetFromDB. When empty, the client's idClient is used. When
    ''' equal to L_ALL_RSCHET, the ids from ClientUS.GetRSCH_ID_ALL are used. Any other value is
    ''' matched as one NSCH, with single quotes doubled.
    ''' </summary>
    Public sNSCH As String
    ''' <summary>
    ''' Returns True whenever no exception occurs, even when no rows are found. Errors are shown in
    ''' a message box and False is returned.
    ''' </summary>
    Public Function GetFromDB(Optional ByRef lview As ListView = Nothing, Optional ByVal ListFields As Object = Nothing) As Boolean
        GetFromDB = False
        Dim rs As Common.DbDataReader
        Try
            Cursor.Current = Cursors.WaitCursor
            ' BeginUpdate is balanced by EndUpdate in both the success path and the Catch block,
            ' so the list is not left frozen.
            If Not lview Is Nothing Then lview.BeginUpdate()
            Application.DoEvents
            Dim sSql As String
            Dim nSchet As clsSchet
            ' Both dates equal to #1/1/1000# select accounts only, with constant zero columns
            ' standing in for the turnover fields of the join.
            If DateBegin = #1/1/1000# And DateEnd = #1/1/1000# Then 'пустая выборка
                sSql = "select schet.*, 0 as outost, 0 as outostv, 0 as debet, 0 as credit,0 as lastdat, 0 as lastdatv, 0 as lastdato, 0 as lastdatov, 0 as updated, 0 as operdate, ' ' as ls from SCHET where idcln=" & ClientUS.idClient
            Else 'нормальный запрос
                ' The clauses appended next begin with "and" and have no leading space, so they
                ' depend on how the text returned by DatesSQLWhere ends.
                sSql = DatesSQLWhere(DateBegin, DateEnd, "operdate")
                If Len(sNSCH) > 0 Then
                    If sNSCH = L_ALL_RSCHET Then
                        sSql = sSql & "and NSCH in (" & ClientUS.GetRSCH_ID_ALL() & ")"
                    Else
                        sSql = sSql & "and NSCH='" & Replace(sNSCH, "'", "''") & "'"
                    End If
                Else
                    sSql = sSql & "and SCHET.IDCLN=" & ClientUS.idClient
                End If
                sSql = "select * from SCHET inner join OBOROT on SCHET.NSCH = OBOROT.NSCHOB where" & sSql
                sSql = sSql & " order by schnnsch, operdate"
            End If
            rs = db.dbSelect(sSql, True)
            ' When the dated join finds nothing, the same account filter is rerun against SCHET
            ' alone with zero turnover columns. The list then still shows the accounts.
            If Not rs.HasRows Then 'пустая выборка по оборотам, поэтому дадим проводки по счетам за период
                sSql = "select schet.*, 0 as outost, 0 as outostv, 0 as debet, 0 as credit,0 as lastdat, 0 as lastdatv, 0 as lastdato, 0 as lastdatov, 0 as updated, 0 as operdate, ' ' as ls from SCHET where "
                If Len(sNSCH) > 0 Then
                    If sNSCH = L_ALL_RSCHET Then
                        sSql = sSql & " NSCH in (" & ClientUS.GetRSCH_ID_ALL() & ")"
                    Else
                        sSql = sSql & " NSCH='" & Replace(sNSCH, "'", "''") & "'"
                    End If
                Else
                    sSql = sSql & " SCHET.IDCLN=" & ClientUS.idClient
                End If
                ' The first reader is closed before the variable is reused for the second query.
                rs.Close()
                rs = db.dbSelect(sSql, True)
            End If
            Dim arrLvwItem As New ArrayList
            If rs.HasRows Then
                ' The collection is cleared only when rows came back, so an empty result leaves
                ' the previous contents in place.
                Clear()
                Dim isError As Boolean = False
                Dim lvItem As ListViewItem
                While rs.Read()
                    nSchet = New clsSchet
                    If nSchet.FromFields(rs) Then
                        ' Добавляем объект, если отсутствует
                        Dim skey As String = "k" & nSchet.NSCH & nSchet.OperDate.ToString
                        ' A ListView row is built only when Add_new succeeds.
                        isError = Not Add_new(skey, nSchet, False)
                        If Not lview Is Nothing And Not isError Then
                            ' The Tag keeps the dictionary key, so a list row can be traced back
                            ' to its entry.
                            lvItem =  New ListViewItem("") With {.Tag = skey}
                            SetListItem(nSchet, lvItem, lview)
                            SetColorSch(lvItem, nSchet)
                            arrLvwItem.Add(lvItem)
                        End If
                    End If
                End While
            End If
            rs.Close()
            nSchet = Nothing
            GetFromDB = True
            If Not lview Is Nothing Then
                ' All rows are added in one AddRange while updates are suspended, rather than one
                ' at a time.
                lview.Items.AddRange(arrLvwItem.ToArray(GetType(ListViewItem)))
                arrLvwItem.Clear()
                lview.EndUpdate()
            End If
        Catch ex As Exception
            If Not lview Is Nothing Then lview.EndUpdate()
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod.ToString & " - " & ex.Message, L_ERR, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Function
    ''' <summary>
    ''' Fills the caller's list for one account over DateBegin..DateEnd and does not touch this
    ''' collection. There is no fallback query. It returns True only when rows exist. Preview4 and
    ''' Preview5 call it on a temporary colSchet.
    ''' </summary>
    Public Function GetFromDB(ByRef slist As List(Of clsSchet), ByVal shetA As String) As Boolean
        GetFromDB = False
        Dim rs As Common.DbDataReader
        Try
            Cursor.Current = Cursors.WaitCursor
            Application.DoEvents
            Dim sSql As String
            Dim nSchet As clsSchet
            sSql = DatesSQLWhere(DateBegin, DateEnd, "operdate")
            sSql = sSql & "and NSCH='" & Replace(shetA, "'", "''") & "'"
            sSql = "select * from SCHET inner join OBOROT on SCHET.NSCH = OBOROT.NSCHOB where" & sSql
            sSql = sSql & " order by schnnsch, operdate"
            rs = db.dbSelect(sSql, True)
            If rs.HasRows Then
                While rs.Read()
                    nSchet = New clsSchet
                    If nSchet.FromFields(rs) Then
                        slist.Add(nSchet)
                    End If
                End While
                nSchet = Nothing
                GetFromDB = True
            End If
            rs.Close()
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod.ToString & " - " & ex.Message, L_ERR, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Function
    ''' <summary>
    ''' Linear scan that returns the first entry whose NSCH matches, or Nothing. Entries are keyed
    ''' per date, so several may share an NSCH, and which one comes first depends on enumeration
    ''' order.
    ''' </summary>
    Public Function getSCHET(ByVal sNSCH As String) As clsSchet
        Dim objSchet As Object = Dictionary.GetEnumerator
        Dim Schetok As clsSchet = Nothing
        Dim clsSchet As clsSchet
        For Each objSchet In Dictionary
            clsSchet = objSchet.value
            If clsSchet.NSCH = sNSCH Then
                Schetok = clsSchet
                Exit For
            End If
        Next
        getSCHET = Schetok
    End Function

    Public Function Add(ByVal NNSCH As String, ByVal NSCH As String, ByVal ValCode As String, ByVal Name As String _
    , ByVal DateClose As Date, ByVal DateOpen As Date, ByVal SchetType As String) As clsSchet
        Dim tmpSchet As New clsSchet
        With tmpSchet
            .NSCH = NSCH
            .NNSCH = NNSCH
            .ValCode = ValCode
            .SchetName = Name
            .DateClose = DateClose
            .DateOpen = DateOpen
            .SchetType = SchetType
        End With
        ' This key is "k" plus NSCH with no date part, unlike the keys built in GetFromDB. Nothing
        ' is returned when Add_new fails.
        If MyBase.Add_new("k" & NSCH, tmpSchet) Then
            Add = tmpSchet
        Else
            Add = Nothing
        End If
    End Function
    Public Function Add(ByVal cshet As clsSchet) As Boolean
        Add = MyBase.Add_new("k" & cshet.NSCH, cshet)
    End Function
#Region "стандартные операции"
    ''' <summary>
    ''' Always returns cancel; no account is created here.
    ''' </summary>
    Public Function Create(ByVal frmO As Form, ByRef schet As clsSchet, Optional ByRef ListView As Object = Nothing) As G_STATUS_EDIT
        Create = G_STATUS_EDIT.GB_SE_CANCEL
    End Function
    ''' <summary>
    ''' Editing opens the statement preview of Preview2.
    ''' </summary>
    Public Function Edit(ByVal frmO As Form, ByRef schet As clsSchet, Optional ByRef ListView As Object = Nothing) As G_STATUS_EDIT
        Edit = Preview2(schet)
    End Function
    ''' <summary>
    ''' o is reached late-bound through With. The call requires a real operation date and the user's
    ''' confirmation. On delete it calls the object's Delete, removes the entry by its
    ''' date-qualified key, and removes the selected row. It returns save only in that case.
    ''' </summary>
    Public Function Delete(Optional ByRef o As Object = Nothing, Optional ByRef ListView As ListView = Nothing) As G_STATUS_EDIT
        Delete = G_STATUS_EDIT.GB_SE_CANCEL
        If o Is Nothing Then Exit Function
        o = CType(o, clsSchet)
        Dim iAns As Boolean
        With o
            ' Only years 1992 to 2090 pass. The #1/1/1000# zero rows from the account-only queries
            ' have year 1000, so they can never be deleted.
            iAns = (.OperDate.Year > 1991 And .OperDate.Year < 2091)
            If iAns Then iAns = (DialogResult.Yes = MessageBox.Show("Обороты по счету " & .NNSCH & " за " & ShowDate(.OperDate) & vbCrLf & "Удалить?", "Предупреждение", MessageBoxButtons.YesNo, MessageBoxIcon.Question))
            If iAns Then
                .Delete()
                Me.Remove("k" & .NSCH & .OperDate.ToString)
                ' There must be a selected row here, because SelectedItems(0) throws on an empty
                ' selection.
                If Not ListView Is Nothing Then ListView.Items.Remove(ListView.SelectedItems(0))
                Delete = G_STATUS_EDIT.GB_SE_SAVE
            End If

        End With

    End Function
#End Region

    Public Function Preview(ByVal tmpSch As clsSchet) As G_STATUS_EDIT
        If Not tmpSch Is Nothing Then
            Preview = tmpSch.PrintDocFR()
        End If
    End Function
    Public Function Preview1(ByVal tmpSch As clsSchet) As G_STATUS_EDIT
        If Not tmpSch Is Nothing Then
            Preview1 = tmpSch.PrintLS()
        End If
    End Function
    ''' <summary>
    ''' Builds one day's statement with no placeholder line for empty days. When the check in
    ''' build_1 fails, it offers to request the missing data.
    ''' </summary>
    Public Function Preview2(ByVal tmpSch As clsSchet) As G_STATUS_EDIT
        If Not tmpSch Is Nothing Then
            Dim curVls As VLS = build_1(tmpSch.OperDate, tmpSch, False)
            If curVls.IsReady Then
                Preview2 = tmpSch.PrintLS3(curVls)
            Else
                Dim dts, dte As Date
                Dim tmpDate As Date = curVls.getDate
                ' A date before 2000 means no usable date came back, so the global filter range is
                ' requested instead. Otherwise that single day is requested, with start equal to
                ' end.
                If tmpDate.Year < 2000 Then
                    dts = cFILTER.fDateBegin : dte = cFILTER.fDateEnd
                Else
                    dts = curVls.getDate
                    dte = dts
                End If
                ' Save is returned only after the request is created; if the user declines, the
                ' result is never assigned.
                If DialogResult.Yes = MessageBox.Show("Внимание!" & vbCrLf & "Отсутствует необходимая информация за " & dts & vbCrLf & "Сформировать " & L_ZPR & "ы сейчас ?", L_ZPR & " выписки", MessageBoxButtons.YesNo, MessageBoxIcon.Question) Then
                    CreateRqOborot(dts, dte, tmpSch.NNSCH, False)
                    Preview2 = G_STATUS_EDIT.GB_SE_SAVE
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Sums Debet and Credt over every entry. For example, two entries with debits 10 and 5 give a
    ''' debit total of 15.
    ''' </summary>
    Public Function StatusLine() As String

        Dim tmpSch As clsSchet
        Dim sout As Decimal
        Dim sdebet As Decimal
        Dim psl As String = "Нет оборотов " & DatePeriod(DateBegin, DateEnd)

        If Me.Dictionary.Count > 0 Then
            psl = "Показано счетов " & Me.Dictionary.Count
            Dim kv As Object = Me.GetEnumerator
            For Each kv In Me.Dictionary
                tmpSch = CType(kv.value, clsSchet)
                sdebet = sdebet + tmpSch.Debet
                sout = sout + tmpSch.Credt
            Next kv
            psl = psl & ", обороты: дебет" & ShowCurrency(sdebet) & ", кредит" & ShowCurrency(sout)
        End If
        StatusLine = psl
    End Function

    Public Function Preview4(ByVal tmpSch As clsSchet) As G_STATUS_EDIT
        Preview4 = G_STATUS_EDIT.GB_SE_CANCEL
        ' The single-day path is used when the ComOneDay option is set or the filter covers one
        ' day. Otherwise a statement is built for every stored turnover day of the account.
        If opt.ComOneDay = True Or cFILTER.fDateBegin = cFILTER.fDateEnd Then
            Preview4 = Preview2(tmpSch)
        Else
            Dim ndateB As Date = cFILTER.fDateBegin, ndateE As Date = cFILTER.fDateEnd
            Dim i As Integer
            Dim tmpcolSch As New colSchet
            Dim tmpList As New List(Of clsSchet)
            Dim vlsList As New List(Of VLS)
            Dim isError As Boolean = False
            tmpcolSch.DateBegin = ndateB
            tmpcolSch.DateEnd = ndateE
            If tmpcolSch.GetFromDB(tmpList, tmpSch.NSCH) Then
                ' The answer becomes isAddNull, so days without payments get a placeholder line.
                Dim isAnswerEmpty As Boolean = (DialogResult.Yes = MessageBox.Show("Печатать выписки с нулевыми оборотами ?", "Печать выписки за период", MessageBoxButtons.YesNo, MessageBoxIcon.Question))
                For i = 0 To tmpList.Count - 1
                    Dim curVls As VLS = build_1(tmpList(i).OperDate, tmpList(i), isAnswerEmpty)
                    If curVls.IsReady Then
                        vlsList.Add(curVls)
                    Else
                        isError = True
                    End If
                Next i
                'проверяем есть ли ошибки
                If isError Then
                    If DialogResult.Yes = MessageBox.Show("Внимание!" & vbCrLf & "Отсутствует необходимая информация" & vbCrLf & "Сформировать " & L_ZPR & "ы сейчас ?", L_ZPR & " выписки", MessageBoxButtons.YesNo, MessageBoxIcon.Question) Then
                        CreateRqOborot(ndateB, ndateE, tmpSch.NNSCH, False)
                        ' Exit Function skips printing only when the user agreed to the request.
                        Preview4 = G_STATUS_EDIT.GB_SE_SAVE
                        Exit Function
                    End If
                End If
                ' When some days failed and the user declined, the days that passed are still
                ' printed.
                Preview4 = tmpSch.PrintLS4(vlsList)
            End If
        End If
    End Function
    ''' <summary>
    ''' Same flow as Preview4, but each ready day is reduced to an OBR row and grouped into MOBR
    ''' lists for PrintLS5.
    ''' </summary>
    Public Function Preview5(ByVal tmpSch As clsSchet) As G_STATUS_EDIT
        Preview5 = G_STATUS_EDIT.GB_SE_CANCEL
        If opt.ComOneDay = True Or cFILTER.fDateBegin = cFILTER.fDateEnd Then
            Preview5 = Preview(tmpSch)
        Else
            Dim ndateB As Date = cFILTER.fDateBegin, ndateE As Date = cFILTER.fDateEnd
            Dim i As Integer
            Dim tmpcolSch As New colSchet
            Dim tmpList As New List(Of clsSchet)
            Dim vlsList As New List(Of VLS)
            Dim isError As Boolean = False
            tmpcolSch.DateBegin = ndateB
            tmpcolSch.DateEnd = ndateE
            If tmpcolSch.GetFromDB(tmpList, tmpSch.NSCH) Then
                Dim isInclude As Boolean
                Dim isAnswerEmpty As Boolean = True 'показываем входящий остаток при каждой ежедневной выписке когда распечатываем за период
                Dim vSH As New List(Of MOBR)
                For i = 0 To tmpList.Count - 1
                    Dim curVls As VLS = build_1(tmpList(i).OperDate, tmpList(i), isAnswerEmpty)
                    If curVls.IsReady Then
                        Dim new1 As New OBR
                        Dim newM As New MOBR
                        new1.Add(curVls.getDate, curVls.getIn, curVls.getOut, curVls.getDebet, curVls.getCredit, 0, 0)
                        newM.Add(new1)
                        ' The day's row is offered to each existing group in turn, and the first
                        ' MOBR.Add that returns True keeps it. If no group accepts it, a new group
                        ' holding only that row is added.
                        If vSH.Count > 0 Then
                            For j As Integer = 0 To vSH.Count - 1
                                isInclude = vSH(j).Add(new1)
                                If isInclude Then Exit For
                            Next
                            If Not isInclude Then
                                vSH.Add(newM)
                            End If
                        Else
                            vSH.Add(newM)
                        End If
                    Else
                        isError = True
                    End If
                Next i
                'проверяем есть ли ошибки
                If isError Then
                    If DialogResult.Yes = MessageBox.Show("Внимание!" & vbCrLf & "Отсутствует необходимая информация" & vbCrLf & "Сформировать " & L_ZPR & "ы сейчас ?", L_ZPR & " выписки", MessageBoxButtons.YesNo, MessageBoxIcon.Question) Then
                        CreateRqOborot(ndateB, ndateE, tmpSch.NNSCH, False)
                        Preview5 = G_STATUS_EDIT.GB_SE_SAVE
                        Exit Function
                    End If
                End If
                Preview5 = tmpSch.PrintLS5(vSH)
            End If
        End If
    End Function
    ''' <summary>
    ''' Shows the stored LS text, or a placeholder when it is blank, and always returns cancel.
    ''' </summary>
    Public Function PreviewShort(ByVal tmpSch As clsSchet) As G_STATUS_EDIT
        PreviewShort = G_STATUS_EDIT.GB_SE_CANCEL
        If tmpSch.LS.Trim = "" Then
            ShowText("Данные не получены", "Краткая выписка", True, "Печать", "Отмена")
        Else
            ShowText(tmpSch.LS, "Краткая выписка", True, "Печать", "Отмена")
        End If
    End Function
    ''' <summary>
    ''' Not ready when dt is before 2000, when the payment totals differ from the stored turnover,
    ''' when the operation date is the #1/1/1000# placeholder, or on any exception.
    ''' </summary>
    Private Function build_1(ByVal dt As Date, ByVal sh As clsSchet, Optional ByVal isAddNull As Boolean = True) As VLS
        Dim sumDebet As Decimal = 0
        Dim sumCredit As Decimal = 0
        Dim cntDebet As Integer = 0
        Dim cntCredit As Integer = 0
        Dim tabList As List(Of VTAB) = Nothing
        Dim res As New VLS
        Dim platd As clsPlatd
        Dim outSum As Decimal
        Dim isOutNeg, isInNeg As Boolean
        Dim rs As Common.DbDataReader
        Dim sWhere, sSelect, sOrder, sCredit, sDebet As String
        Try
            If dt.Year < 2000 Then
                res.IsReady = False
            Else
                platd = New clsPlatd
                tabList = New List(Of VTAB)
                ' docstat is compared as text, so "12", "13" and "14" pass while "15" and "1" do
                ' not. "120" also passes, because it sorts between "12" and "15".
                sWhere = "where (" & DateSQL(dt, "operdate", False) & ") and (docstat>='" & CStr(12) & "' and docstat<'" & CStr(15) & "')"
                ' Payments where the account is side A count as debit, and payments where it is
                ' side B count as credit, each tied to the fixed bank code shown.
                sDebet = "(RSCHA='" & Replace(sh.NNSCH, "'", "''") & "' and bicA='045773756')"
                sCredit = "(RSCHB='" & Replace(sh.NNSCH, "'", "''") & "' and bicB='045773756')"
                sSelect = "select * from platd "
                sOrder = " order by splat"
                ' Credit rows are read first, so tabList holds all credit items before the debit
                ' items.
                rs = db.dbSelect(sSelect & sWhere & " and " & sCredit & sOrder, True)
                While rs.Read()
                    With platd
                        ' The single platd object is refilled for each row and handed to a new
                        ' VTAB every time.
                        .FromFields(rs)
                        Dim itemCredit As New VTAB(platd, sh.NNSCH)
                        sumCredit = sumCredit + .SPLAT
                        cntCredit = cntCredit + 1
                        tabList.Add(itemCredit)
                    End With
                End While
                rs.Close()
                rs = db.dbSelect(sSelect & sWhere & " and " & sDebet & sOrder, True)
                While rs.Read()
                    With platd
                        .FromFields(rs)
                        Dim itemDebet As New VTAB(platd, sh.NNSCH)
                        sumDebet = sumDebet + .SPLAT
                        cntDebet = cntDebet + 1
                        tabList.Add(itemDebet)
                    End With
                End While
                rs.Close()
                platd = Nothing
                ' A VTAB built with Nothing stands in as a line for a day with no payments, when
                ' the caller asks for one.
                If isAddNull AndAlso cntCredit + cntDebet = 0 Then
                    Dim itemEmpty As New VTAB(Nothing, sh.NNSCH)
                    tabList.Add(itemEmpty)
                End If
                ' The outgoing balance is the stored OutOst plus debit minus credit, and OutOst is
                ' also passed as the incoming balance. For example, 100 + 30 − 50 = 80, so
                ' isOutNeg is False. A result of exactly zero counts as negative.
                outSum = sh.OutOst + sh.Debet - sh.Credt
                isOutNeg = (outSum <= 0)
                isInNeg = (sh.OutOst <= 0)
                ' The reconciliation check: the summed platd amounts must equal the stored
                ' turnover exactly.
                If sh.Debet <> sumDebet Or sh.Credt <> sumCredit Or sh.OperDate = #1/1/1000# Then
                    res.IsReady = False
                Else
                    res.IsReady = True
                    res.LS_LASTDATA = CStr(sh.LastDatePrev)
                    res.Add(dt, tabList, outSum, sh.OutOst, sh.Debet, sh.Credt, cntCredit, cntDebet, isOutNeg, isInNeg)
                End If
            End If
        Catch ex As Exception
            res.IsReady = False
        Finally
            ' rs stays Nothing on the pre-2000 path, hence the Nothing test before closing.
            If Not rs Is Nothing AndAlso Not rs.IsClosed Then rs.Close()
        End Try
        build_1 = res
    End Function
End Class
#Region "Справочник типов заявок"
''' <summary>
''' Dictionary of clsTypeRequest, filled from the common table by message direction.
''' </summary>
Public Class colTypeRequest
    Inherits DictionaryBase
    ''' <summary>
    ''' The dictionary and combo are cleared only when rows are returned. Rows with an empty key are
    ''' skipped. Combo items follow comorder. A repeated key makes the underlying Hashtable throw,
    ''' and nothing here catches it.
    ''' </summary>
    Public Sub GetFromDB(ByVal InOut As MESSAGE_INOUT, Optional ByRef cmb As ComboBox = Nothing)
        Dim sSql As String = "select comname, comcode, comattr from common where comtype='" & IIf(InOut = MESSAGE_INOUT.MESAGE_IN, "ТСВХ", "ТСИС") & "'" & " order by comorder"
        Dim rs As Common.DbDataReader = db.dbSelect(sSql, True)
        If rs.HasRows Then
            Dictionary.Clear()
            If Not cmb Is Nothing Then cmb.Items.Clear()
            While rs.Read
                Dim itm As New clsTypeRequest
                itm.FromFields(rs)
                If itm.key.Length > 0 Then
                    Dictionary.Add(itm.key, itm)
                    If Not cmb Is Nothing Then cmb.Items.Add(itm.Name)
                End If
            End While
        End If
        rs.Close()
    End Sub
    ''' <summary>
    ''' The key is the first two characters of Code; a shorter Code is used whole. A key already
    ''' present throws.
    ''' </summary>
    Public Function Add(ByVal Name As String, ByVal Code As String) As clsTypeRequest
        Dim itm As New clsTypeRequest
        itm.Name = Name : itm.Code = Code
        Dictionary.Add(Left(Code, 2), itm)
        Add = itm : itm = Nothing
    End Function
    Default Public Property Item(ByVal key As String) As clsTypeRequest
        Get
            ' Reading a missing key returns Nothing rather than throwing.
            Item = Dictionary.Item(key)
        End Get
        Set(ByVal Value As clsTypeRequest)
            Dictionary.Item(key) = Value
        End Set
    End Property
    ''' <summary>
    ''' Linear search by Name that returns the first match, or Nothing.
    ''' </summary>
    Public Function Item4Name(ByVal Name As String) As clsTypeRequest
        Dim obj As Object = Nothing, ok As Object = Nothing
        For Each obj In Dictionary.Values
            If CType(obj, clsTypeRequest).Name = Name Then
                ok = obj
                Exit For
            End If
        Next
        Item4Name = ok
    End Function
End Class
#End Region
