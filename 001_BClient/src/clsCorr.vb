''' <summary>
''' Holds one correspondent record (name, INN, KPP, account, alias) with its clsBank, and moves it
''' between memory and the corresp table through the shared db helper. ToDB writes the record. It
''' saves the bank through Bank.ToDB first when a new row or a changed bank needs it, then rereads
''' the row to set IDCorr. GetFromDB and FindInDB query by one search key, and GetFromDB fills the
''' object through FromFields, which loads the bank before the row's own columns. Two shared methods
''' count or delete correspondents for a comma-separated bank ID list that ToIdList parses. Most
''' instance methods catch exceptions, show them in a message box and return False.
''' </summary>
Public Class clsCorr
    Private m_last_error As String = ""
    Public IDCorr As Integer
    Public Name As String = ""
    ''' <summary>
    ''' Column widths: ToDB cuts values with Left to these before writing, so a 25-character RSCH is
    ''' stored as its first 20 characters.
    ''' </summary>
    Private lnName As Integer = 160
    Public INN As String = ""
    Private lnINN As Integer = 12
    Public RSCH As String = ""
    Private lnRSCH As Integer = 20
    Public Bank As New clsBank
    Public KPP As String = ""
    Private lnKPP As Integer = 9
    Public _alias As String = ""
    Private lnalias As Integer = 10

    ''' <summary>
    ''' Name, INN and RSCH must be non-empty and Bank.isFill(False) must be true; KPP is also
    ''' required unless isMeImport is True. And does not short-circuit, so Bank.isFill is called
    ''' every time.
    ''' </summary>
    Public Function isFill(Optional ByVal isMeImport As Boolean = False) As Boolean
        isFill = Name.Length > 0 And INN.Length > 0 And RSCH.Length > 0 And Bank.isFill(False)
        If Not isMeImport Then isFill = isFill And KPP.Length > 0
    End Function

    ''' <summary>
    ''' Stricter check, chosen by passing any string whose value is not read: KPP is always
    ''' required, the bank is checked with Bank.isFill(True), and a bank that is not federal must
    ''' also have a non-empty KSCH.
    ''' </summary>
    Public Function isFill(ByVal param As String) As Boolean
        isFill = Name.Length > 0 And INN.Length > 0 And RSCH.Length > 0 And KPP.Length > 0 And Bank.isFill(True) And _
                    IIf(Not Bank.isFederal, Bank.KSCH.Length > 0, True)
    End Function

    Public Function ToDB(Optional ByVal noSearch As Boolean = False) As Boolean
        Dim sets As New Dictionary(Of String, Object)
        Dim updateWhere As String = ""
        Dim isSaved As Boolean = False
        ToDB = False
        Try
            '******************************** не открываем никому доступ в себя
            If (INN = ClientUS.INN Or Len(ClientUS.GetNSCH(RSCH)) > 0) And Bank.BIC = "045773756" Then Exit Function
            Dim ch As Short
            ' Only accounts whose first digit is 3 or 4 are written; a non-digit or empty RSCH
            ' leaves ch at 0, so "40702..." passes and "20202..." returns False.
            Short.TryParse(Left(RSCH, 1), ch)
            If ch < 3 Or ch > 4 Then Exit Function
            ' noSearch inserts at once with the current Bank.IDBank and the alias, without looking
            ' for an existing row or saving the bank, and returns the insert result without
            ' reading IDCorr back.
            If noSearch Then

                sets.Add("bankid", Bank.IDBank)
                sets.Add("corrsch", Left(RSCH, lnRSCH))
                sets.Add("corrinn", Left(INN, lnINN))
                sets.Add("corrkpp", Left(KPP, lnKPP))
                sets.Add("corrname", Left(Name, lnName))
                sets.Add("corralias", _alias)
                isSaved = db.dbAddNew("corresp", sets, True)
            Else
                Dim cur As System.Data.Common.DbDataReader
                ' Matches on the truncated INN and account with quotes doubled; the same clause
                ' rereads the row further down.
                updateWhere = "where corrinn='" & Replace(Left(INN, lnINN), "'", "''") & "' and corrsch= '" & Replace(Left(RSCH, lnRSCH), "'", "''") & "'"
                cur = db.dbSelect("select * from corresp " & updateWhere, True)
                ' New correspondent: the bank is saved first and the row is inserted only if
                ' Bank.ToDB returns a positive ID; the alias is not written on this path.
                If Not cur.HasRows Then
                    Dim bkid = Bank.ToDB(False)
                    If bkid > 0 Then
                        sets.Add("bankid", bkid)
                        sets.Add("corrsch", Left(RSCH, lnRSCH))
                        sets.Add("corrinn", Left(INN, lnINN))
                        sets.Add("corrkpp", Left(KPP, lnKPP))
                        sets.Add("corrname", Left(Name, lnName))
                        isSaved = db.dbAddNew("corresp", sets, True)
                    End If
                Else
                    cur.Read()
                    ' Existing row: only its bankid is updated, and only when Bank.ChkBank rejects
                    ' the stored ID; otherwise isSaved stays False and ToDB returns False without
                    ' loading IDCorr.
                    If Not Bank.ChkBank(cur("bankid").ToString, "") Then
                        Bank.IDBank = Bank.ToDB(False)
                        sets.Add("bankid", Bank.IDBank)
                        isSaved = db.dbUpdate("corresp", sets, updateWhere)
                    End If
                End If
                cur.Close()
            End If
            If noSearch Then
                ToDB = isSaved
                Exit Function
            End If
            Dim curBnk As System.Data.Common.DbDataReader = Nothing
            If isSaved Then
                ' Rereads the saved row to get the database-assigned corrid; ToDB is True only
                ' when it parses to a positive number.
                curBnk = db.dbSelect("select * from corresp " & updateWhere, True)
                If curBnk.HasRows Then
                    curBnk.Read()
                    Integer.TryParse(curBnk("corrid"), Me.IDCorr)
                    ToDB = IIf(Me.IDCorr > 0, True, False)
                End If
                If Not curBnk.IsClosed Then curBnk.Close()
            End If
            curBnk = Nothing
        Catch ex As Exception
            m_last_error = System.Reflection.MethodInfo.GetCurrentMethod.ToString() & " - " & ex.Message
            MessageBox.Show(m_last_error, L_ERR, MessageBoxButtons.OK, MessageBoxIcon.Error)
            ToDB = False
        End Try
    End Function

    Public Function GetFromDB(ByVal id As String, Optional ByVal what As G_corr_find = G_corr_find.GB_Corr_id) As Boolean
        Try
            GetFromDB = False
            Dim _where As String = "select * from corresp where "
            Select Case UCase(what)
                Case G_corr_find.GB_Corr_id
                    ' id is parsed as Long with the invariant culture, so non-numeric text throws
                    ' and ends in the Catch.
                    _where = _where & " corrid=" & Long.Parse(id, Globalization.CultureInfo.InvariantCulture).ToString(Globalization.CultureInfo.InvariantCulture)
                Case G_corr_find.GB_Corr_inn
                    _where = _where & " corrinn='" & Replace(id, "'", "''") & "'"
                Case G_corr_find.GB_Corr_sch
                    _where = _where & " corrsch='" & Replace(id, "'", "''") & "'"
                Case G_corr_find.GB_Corr_name
                    _where = _where & " corrname='" & Replace(id, "'", "''") & "'"
                Case G_corr_find.GB_Corr_alias
                    _where = _where & " corralias='" & Replace(id, "'", "''") & "'"
            End Select
            Dim r = db.dbSelect(_where, True)
            ' Only the first matching row is loaded; no match sets IDCorr to 0 yet still returns
            ' True, so callers tell found from not found by IDCorr.
            If r.HasRows Then
                r.Read()
                FromFields(r, True)
            Else
                IDCorr = 0
            End If
            r.Close()
            r = Nothing
            GetFromDB = True
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod.ToString() & " - " & ex.Message, L_ERR, MessageBoxButtons.OK, MessageBoxIcon.Error)
            GetFromDB = False
        End Try
    End Function

    Public Function FromFields(ByRef Fields As System.Data.Common.DbDataReader, Optional ByVal isShowErr As Boolean = True) As Boolean
        ' And does not short-circuit: the row's columns are read even if the bank fails to load,
        ' and the result is True only when both succeed.
        FromFields = Bank.GetFromDB(Fields("bankid"), "id") And FromFieldsWithoutBank(Fields, isShowErr)
    End Function

    Public Function FromFieldsWithoutBank(ByRef Fields As System.Data.Common.DbDataReader, Optional ByVal isShowErr As Boolean = True) As Boolean
        Try
            Integer.TryParse(Fields("corrid"), IDCorr)
            ' The "" & prefix turns each column value into a String, so a NULL column gives an
            ' empty string.
            Name = "" & Trim(Fields("corrname"))
            INN = "" & Fields("corrinn")
            KPP = "" & Fields("corrkpp")
            RSCH = "" & Fields("corrsch")
            _alias = "" & Fields("corralias")
            ' Only the bank ID is copied here; the rest of Bank is left as it was, which is why
            ' FromFields loads it separately.
            Integer.TryParse(Fields("bankid"), Bank.IDBank)
            FromFieldsWithoutBank = True
        Catch ex As Exception
            m_last_error = System.Reflection.MethodInfo.GetCurrentMethod.ToString() & " - " & ex.Message
            If isShowErr Then MessageBox.Show(m_last_error, L_ERR, MessageBoxButtons.OK, MessageBoxIcon.Error)
            FromFieldsWithoutBank = False
        End Try
    End Function

    ''' <summary>
    ''' Fills aresult with values of the searched column: INN and account match by prefix, name by
    ''' substring; any other key returns False with 21 empty slots.
    ''' </summary>
    Public Function FindInDB(ByVal id As String, ByVal what As G_corr_find, ByRef aresult() As String) As Boolean
        Dim _where As String = "select * from corresp where "
        Dim s2search = ""
        Try
            FindInDB = False
            ' Room for at most 21 matches; the loop below stops once the array is full.
            ReDim aresult(20)
            If UCase(what) = G_corr_find.GB_Corr_inn Then
                _where = _where & " corrinn like '" & Replace(id, "'", "''") & "%'"
                s2search = "corrinn"
            ElseIf UCase(what) = G_corr_find.GB_Corr_sch Then
                _where = _where & " corrsch like '" & Replace(id, "'", "''") & "%'"
                s2search = "corrsch"
            ElseIf UCase(what) = G_corr_find.GB_Corr_name Then
                _where = _where & " corrname like '%" & Replace(id, "'", "''") & "%'"
                s2search = "corrname"
            End If
            If s2search.Length = 0 Then Exit Function
            Dim cur As System.Data.Common.DbDataReader
            Dim r As Short = 0
            cur = db.dbSelect(_where, True)
            If cur.HasRows Then
                While cur.Read()
                    aresult(r) = Trim(cur(s2search))
                    r += 1
                    If r > aresult.Length - 1 Then Exit While
                End While
                ' Keeps just the r matches (a list box takes no empty element). With no rows the 21
                ' empty slots remain.
                ReDim Preserve aresult(r - 1)
            Else
                IDCorr = 0
            End If
            cur.Close()
            cur = Nothing
            FindInDB = r > 0
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod.ToString() & " - " & ex.Message, L_ERR, MessageBoxButtons.OK, MessageBoxIcon.Error)
            FindInDB = False
        End Try
    End Function

    ''' <summary>
    ''' Copies every field and puts the bank data into this object's own Bank through FromBank;
    ''' Nothing leaves the object unchanged.
    ''' </summary>
    Public Sub FromCorr(ByVal corrFrom As clsCorr)
        If corrFrom Is Nothing Then Exit Sub
        With corrFrom
            IDCorr = .IDCorr
            INN = .INN
            KPP = .KPP
            Name = .Name
            RSCH = .RSCH
            _alias = ._alias
            Bank.FromBank(.Bank)
        End With
    End Sub

    Public Function getBank() As clsBank
        Return Me.Bank
    End Function

    ''' <summary>
    ''' Подсчитывает количество корреспондентов для переданных банков
    ''' </summary>
    ''' <param name="sBankIDs">Список ID банков, разделенных запятыми</param>
    ''' <returns>количество корреспондентов</returns>
    Public Shared Function GetCorrsCountByBankList(ByVal sBankIDs As String) As Integer
        GetCorrsCountByBankList = 0
        If sBankIDs.Trim = "" Then Return GetCorrsCountByBankList

        ' A malformed ID list makes ToIdList throw, and with no Catch here the exception reaches
        ' the caller.
        Dim _sql As String = "SELECT count(1) as cnt FROM corresp WHERE bankid IN (" & ToIdList(sBankIDs) & ")"
        Dim cur As System.Data.Common.DbDataReader = db.dbSelect(_sql, False)
        If cur.Read Then
            GetCorrsCountByBankList = cur.Item("cnt")
        End If
        cur.Close()
    End Function

    ''' <summary>
    ''' Удаление корреспондентов для переданных ID банков
    ''' </summary>
    ''' <param name="sBankIDs">Строка ID банков, разделенных запятыми</param>
    Public Shared Sub DelCorrsByBankList(ByVal sBankIDs As String)
        If sBankIDs.Trim = "" Then Exit Sub
        Dim _sql As String = "DELETE FROM corresp WHERE bankid IN (" & ToIdList(sBankIDs) & ")"

        db.dbExec(_sql)
    End Sub

    ''' <summary>
    ''' Each comma-separated part is parsed as Long and rejoined, so "12, 7" becomes "12,7" because
    ''' surrounding spaces are allowed, while an empty or non-numeric part throws FormatException.
    ''' </summary>
    Private Shared Function ToIdList(ByVal sIDs As String) As String
        Dim ids As New List(Of String)
        For Each part As String In sIDs.Split(","c)
            ids.Add(Long.Parse(part, Globalization.CultureInfo.InvariantCulture).ToString(Globalization.CultureInfo.InvariantCulture))
        Next
        Return String.Join(",", ids)
    End Function
End Class
