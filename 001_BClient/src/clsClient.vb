Imports System.Data.Common


Public Class clsClient
    Public idClient As Integer
    Public ClientStatus As String
    Public ClientBic As String
    Public ClientKPRED As Integer
    Public ClientCodePred As Integer
    Public Dogovor As String
    Public ClientCRC As Integer
    Public Schets As New colSchet
    Public ClientName As String
    ''' <summary>
    ''' Maximum characters written to clnname: SaveNameClient cuts ClientName to this length with
    ''' Left$ before updating.
    ''' </summary>
    Private lnName As Integer = 160
    Public INN As String
    ''' <summary>
    ''' Maximum characters written to clninn by SaveRecv; lnKPP and lnOKATO below do the same for
    ''' clnkpp and clnokato.
    ''' </summary>
    Private lnINN As Integer = 12
    Public KPP As String
    Private lnKPP As Integer = 9
    Public OKATO As String
    Private lnOKATO As Integer = 11 'длина ОКАТО
    Public ClientMainID As Integer
    Public _MAX_SIGN_DOC As Integer

    ''' <summary>
    ''' Filled from the clnalias column in FromFields and read by _alias, which falls back to the
    ''' name when it is empty.
    ''' </summary>
    Private mAlias As String
    Private mValid As Boolean
    Private mValidDoc As Boolean
    ''' <summary>
    ''' Table name shared by every client query and update in this class; the schet table is named
    ''' directly in its own queries.
    ''' </summary>
    Private mTabName As String = "client"

    ''' <summary>
    ''' Wraps the public field _MAX_SIGN_DOC, so writing either the field or the property changes
    ''' the same value; FromFields fills it from max_sign_doc.
    ''' </summary>
    Public Property MAX_SIGN_DOC() As Integer
        Get
            Return _MAX_SIGN_DOC
        End Get
        Set(ByVal value As Integer)
            _MAX_SIGN_DOC = value
        End Set
    End Property

    ''' <summary>
    ''' Loads the client whose clncodpred equals ClientCode, then reloads its accounts. It returns
    ''' True only when a row is found, FromFields accepts it and the account load succeeds. A code
    ''' of zero or less returns False before any state changes.
    ''' </summary>
    Public Function GetFromDB(ByVal ClientCode As Integer) As Boolean

        Try

            GetFromDB = False
            If ClientCode <= 0 Then Exit Function
            ' Cleared first so a failed lookup leaves no earlier client id behind; Schets,
            ' however, is only replaced when a row is found and parsed.
            idClient = 0
            Dim R As DbDataReader
            Dim sql As String
            ' The query adds the constant columns clnalias, cln_valid and cln_valid_doc, which
            ' FromFields reads into mAlias, mValid and mValidDoc.
            sql = "select *, ' ' as clnalias, 1 as cln_valid, 1 as cln_valid_doc from " & mTabName & " where clncodpred = '" & ClientCode & "'"
            R = db.dbSelect(sql, True)
            If R.HasRows Then
                R.Read()
                If FromFields(R) Then
                    ' A fresh collection is created, so accounts from a previously loaded client
                    ' are dropped before the reload.
                    Schets = New colSchet
                    With Schets
                        .DateBegin = #1/1/1000#
                        .DateEnd = #1/1/1000#
                        ' The result of the whole call comes from the account load, so a client
                        ' that loads but whose accounts fail still yields False.
                        GetFromDB = .GetFromDB()
                    End With

                End If

            End If
            R.Close()
            Exit Function
        Catch ex As Exception
            ' On any exception the message is shown and the function returns its default False.
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod.ToString & " - " & ex.Message, L_ERR, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    Public Function Refresh() As Boolean
        ' Reloads by ClientCodePred as last set by FromFields; before any load it is 0, and
        ' GetFromDB then returns False at once.
        Refresh = GetFromDB(ClientCodePred)
    End Function

    ''' <summary>
    ''' Возвращает номер СЧЕТА по номеру СЧЕТА
    ''' </summary>
    ''' <param name="NSCH">Номер СЧЕТА</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetNNSCH(ByVal NSCH As String) As String

        GetNNSCH = ""
        Dim o
        Dim S As clsSchet
        o = Me.Schets.GetEnumerator()
        For Each o In Me.Schets
            S = o.value
            If S.NSCH = NSCH Then
                GetNNSCH = S.NNSCH
                Exit For
            End If
        Next

    End Function

    ''' <summary>
    ''' Возвращает номер СЧЕТА по номеру СЧЕТА
    ''' </summary>
    ''' <param name="NNSCH">Номер наш СЧЕТ</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetNSCH(ByVal NNSCH As String) As String

        Dim o
        Dim S As clsSchet
        GetNSCH = ""
        o = Me.Schets.GetEnumerator()
        For Each o In Me.Schets
            S = o.value
            If S.NNSCH = NNSCH Then
                GetNSCH = S.NSCH
                Exit For
            End If
        Next

    End Function

    ''' <summary>
    ''' Возвращает номер СЧЕТА по номеру СЧЕТА с проверкой в базе
    ''' </summary>
    ''' <param name="NSCH">Номер</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetNNSCHDB(ByVal NSCH As String) As String
        Dim R As DbDataReader
        Dim sql As String
        GetNNSCHDB = ""
        Try
            ' Single quotes in NSCH are doubled so the value stays inside the SQL string literal.
            sql = "select SCHNNSCH from schet where NSCH='" & Replace(NSCH, "'", "''") & "'"
            R = db.dbSelect(sql, True)
            If R.HasRows Then
                R.Read()
                sql = R(0).ToString
                GetNNSCHDB = sql
            End If
            R.Close()

        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod.ToString & " - " & ex.Message, L_ERR, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Function

    ''' <summary>
    ''' Изменяет пароль
    ''' </summary>
    ''' <param name="NewPassword">Новый пароль</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Proc(ByVal NewPassword As String) As Boolean
        Dim sWhere As String
        Dim F As Dictionary(Of String, Object)
        sWhere = " where idcln = " & idClient
        F = New Dictionary(Of String, Object)
        F.Add("clnpassword", NewPassword)
        Proc = db.dbUpdate(mTabName, F, sWhere)
    End Function

    ''' <summary>
    ''' Returns the stored alias when it has any characters; otherwise returns the first 15
    ''' characters of ClientName.
    ''' </summary>
    Public Function _alias() As String

        If Len(mAlias) = 0 Then
            _alias = Left(ClientName, 15)
        Else
            _alias = mAlias
        End If
    End Function

    Public ReadOnly Property IsValid() As Boolean
        Get
            IsValid = mValid
        End Get

    End Property

    Public ReadOnly Property IsValidDoc() As Boolean
        Get
            IsValidDoc = mValidDoc
        End Get
    End Property

    ''' <summary>
    ''' Сохраняет информацие о получателе информации
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SaveRecv() As Boolean
        Dim fld As DbDataReader
        Dim vF As Dictionary(Of String, Object)
        Dim sWhere As String

        sWhere = " where idcln = " & idClient
        fld = db.dbSelect("select clninn, clnkpp, clnokato from " & mTabName & sWhere, True)
        SaveRecv = False
        If fld.HasRows Then
            vF = New Dictionary(Of String, Object)

            ' A blank INN is left out of the update, so the stored value is kept; the same holds
            ' for OKATO below.
            If INN.Trim.Length > 0 Then
                vF.Add("clninn", Left(INN, lnINN))
            End If

            ' Unlike INN and OKATO, a blank KPP is written as a single space, so clearing KPP does
            ' overwrite the stored value.
            If KPP.Trim.Length > 0 Then
                vF.Add("clnkpp", Left(KPP, lnKPP))
            Else : vF.Add("clnkpp", " ")
            End If

            If OKATO.Trim.Length > 0 Then
                vF.Add("clnokato", Left(OKATO, lnOKATO))
            End If

            SaveRecv = db.dbUpdate(mTabName, vF, sWhere)
        End If

        fld.Close()

    End Function

    ''' <summary>
    ''' Возвращает ID Филиала
    ''' </summary>
    ''' <returns>Для независимых возвращает строку IDCLN, для Филиалов вернет строку IDCLN (IDCLNMAIN))</returns>
    Public Function getFullID() As String
        ' Builds the id as text, e.g. idClient 12 with ClientMainID 5 gives "12 (5)", while
        ' ClientMainID 0 gives just "12".
        getFullID = idClient
        If ClientMainID > 0 Then getFullID &= " (" & ClientMainID & ")"
    End Function

    ''' <summary>
    ''' Возвращает РСЧЕТ 40-30-810
    ''' </summary>
    ''' <returns>Номер счета</returns>
    ''' <remarks>Если НЗВ филиал, то пусто</remarks>
    Public Function GetRSCH() As String
        Dim S As clsSchet
        Dim o

        o = Schets.GetEnumerator()
        GetRSCH = ""
        For Each o In Me.Schets
            S = o.value
            ' The test takes the first two characters of NNSCH as "40" or "30" and characters 6 to
            ' 8 as "810"; for example "40702810..." passes because its characters 6 to 8 are
            ' "810".
            If (Left(S.NNSCH, 2) = "40" Or Left(S.NNSCH, 2) = "30") And Mid(S.NNSCH, 6, 3) = "810" Then
                GetRSCH = S.NNSCH
                Exit For
            End If
        Next
    End Function

    ''' <summary>
    ''' Возвращает все счета с признаком ППП
    ''' </summary>
    ''' <param name="slist">Массив счетов</param>
    ''' <param name="isAdd474"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetSCH_PP(ByRef slist As String(), Optional ByVal isAdd474 As Boolean = False) As Integer
        Dim S As clsSchet
        Dim o

        Dim iX As Integer = 0
        Dim isAdd As Boolean = True
        o = Me.Schets.GetEnumerator()
        ' The array is sized Count+1 and trimmed to iX items afterwards. When nothing matches it
        ' is not trimmed and keeps empty slots, so callers should use the returned count, not
        ' slist.Length.
        ReDim slist(Schets.Count)
        For Each o In Schets
            S = o.value
            isAdd = Not S.isClosed()
            ' Поручения
            If isAdd474 Then
                If Not S.isPP() Then isAdd = isAdd And S.isBanksShet()
            Else
                isAdd = isAdd And S.isPP()
            End If

            If isAdd Then
                slist(iX) = S.NNSCH
                iX += 1
            End If


        Next
        If iX > 0 Then ReDim Preserve slist(iX - 1)

        Return iX
    End Function

    ''' <summary>
    ''' Возвращает список счетов
    ''' </summary>
    ''' <param name="slist">Возвращаемый список счетов</param>
    ''' <param name="isOnlyOpen">Если True, то только открытые счета</param>
    ''' <returns>Количество найденных счетов</returns>
    ''' <remarks></remarks>
    Public Function GetAllSCH(ByRef slist As String(), Optional ByVal isOnlyOpen As Boolean = False) As Integer
        Dim S As clsSchet
        Dim o

        Dim iX As Integer = 0
        Dim isAdd As Boolean
        o = Me.Schets.GetEnumerator()
        ReDim slist(Schets.Count)
        For Each o In Schets
            S = o.value
            If isOnlyOpen Then
                isAdd = IIf(S.isClosed(), False, True)
            Else
                isAdd = True
            End If
            If isAdd Then
                slist(iX) = S.NNSCH
                iX += 1
            End If


        Next

        If iX > 0 Then ReDim Preserve slist(iX - 1)
        Return iX

    End Function
    ''' <summary>
    ''' Возвращает массив РСЧЕТ 40-30-810
    ''' </summary>
    ''' <param name="slist">Массив счетов</param>
    ''' <param name="isOnlyOpen">true - только открытые счета</param>
    ''' <returns></returns>
    Public Function GetRSCHList(ByRef slist As String(), ByVal isOnlyOpen As Boolean) As Integer
        Dim S As clsSchet
        Dim o
        Dim iX As Integer = 0
        o = Me.Schets.GetEnumerator()
        ReDim slist(Me.Schets.Count)
        For Each o In Me.Schets
            S = o.value
            If (Left(S.NNSCH, 2) = "40" Or Left(S.NNSCH, 2) = "30") And Mid(S.NNSCH, 6, 3) = "810" Then
                If (Not isOnlyOpen) Or (Not S.isClosed) Then
                    slist(iX) = S.NNSCH
                    iX += 1
                End If
            End If
        Next
        If iX > 0 Then
            ReDim Preserve slist(iX - 1)
        End If
        Return iX
    End Function

    ''' <summary>
    ''' Возвращает ID всех РСЧЕТ для удаленных
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetRSCH_ID_ALL() As String
        Dim S As clsSchet
        Dim o
        Dim tmp As String

        GetRSCH_ID_ALL = ""
        o = Schets.GetEnumerator()
        For Each o In Me.Schets
            S = o.value
            If (Left(S.NNSCH, 2) = "40" Or Left(S.NNSCH, 2) = "30") And Mid(S.NNSCH, 6, 3) = "810" Then
                GetRSCH_ID_ALL &= "'" & S.NSCH & "',"
            End If
        Next
        If Len(GetRSCH_ID_ALL) > 0 Then
            ' Removes the trailing comma left by the loop; skipped when nothing was appended.
            tmp = Left(GetRSCH_ID_ALL, Len(GetRSCH_ID_ALL) - 1)
            GetRSCH_ID_ALL = tmp
        End If

    End Function
    ''' <summary>
    ''' Возвращает список CSV всех РСЧЕТ для удаленных
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetRSCH_CSV_ALL(Optional ByVal isSql As Boolean = True) As String
        Dim S As clsSchet
        Dim o
        Dim tmp As String

        GetRSCH_CSV_ALL = ""
        o = Schets.GetEnumerator()
        For Each o In Me.Schets
            S = o.value
            If (Left(S.NNSCH, 2) = "40" Or Left(S.NNSCH, 2) = "30") And Mid(S.NNSCH, 6, 3) = "810" Then
                GetRSCH_CSV_ALL &= IIf(isSql, "'", "") & S.NNSCH & IIf(isSql, "'", "") & IIf(isSql, ",", ";")
            End If
        Next
        If Len(GetRSCH_CSV_ALL) > 0 Then
            tmp = Left(GetRSCH_CSV_ALL, Len(GetRSCH_CSV_ALL) - 1)
            GetRSCH_CSV_ALL = tmp
        End If

    End Function


    ''' <summary>
    ''' Записывает наименование в базу
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SaveNameClient() As Boolean
        Dim fld As DbDataReader
        Dim F As Dictionary(Of String, Object)
        SaveNameClient = False
        Dim sWhere As String
        If String.IsNullOrEmpty(ClientName) Then Exit Function

        sWhere = " where idcln = " & idClient
        Try
            fld = db.dbSelect("select count(*) from " & mTabName & sWhere, True)
            If fld.HasRows Then
                fld.Read()
                ' The reader is closed here because Exit Function skips the Close below.
                If Integer.Parse(fld(0).ToString, Globalization.NumberStyles.Integer) <> 1 Then fld.Close() : Exit Function
                F = New Dictionary(Of String, Object)
                F.Add("clnname", Left$(Me.ClientName, lnName))

                SaveNameClient = db.dbUpdate(mTabName, F, sWhere)
            End If
            fld.Close()
            ' The event is raised only after a successful update.
            If SaveNameClient Then GenerateEvent("н.НЗВ", "Обновлено наименование " & Uword(L_CLIENT) & "а")
        Catch ex As Exception
            MSGError(System.Reflection.MethodInfo.GetCurrentMethod.ToString & " - " & ex.Message, "", True)
        End Try
    End Function

    ''' <summary>
    ''' Возвращает количество компаний, включая тестируемую
    ''' </summary>
    ''' <returns></returns>
    Public Function getClientCount() As Short
        getClientCount = 0
        Try
            Dim fld As DbDataReader
            fld = db.dbSelect("select count(*) from " & mTabName, True)
            If fld.HasRows Then
                fld.Read()
                Short.TryParse(fld(0), getClientCount)
            End If
            fld.Close()
        Catch ex As Exception
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Возвращает ID клинета филиала по ID счета
    ''' </summary>
    ''' <param name="RSCH">РCЧЕТ</param>
    ''' <param name="BIC">БИК</param>
    ''' <returns>-1 если ID не найден или счет не в нашем банке, иначе код клиента</returns>
    Public Function GetClientID4RSCH(ByVal RSCH As String, ByVal BIC As String) As Integer
        Dim fld As DbDataReader
        GetClientID4RSCH = -1
        If BIC <> "045773756" Then Exit Function

        fld = db.dbSelect("select idcln from schet where schnnsch='" & Replace(RSCH, "'", "''") & "'", True)
        If fld.HasRows Then
            fld.Read()
            Integer.TryParse(fld.Item("idcln"), GetClientID4RSCH)

        End If
        fld.Close()
    End Function

    ''' <summary>
    ''' Возвращает массив ID клиентов
    ''' </summary>
    ''' <param name="idlist"></param>
    ''' <returns></returns>
    Public Function GetAllID(ByRef idlist As List(Of Integer)) As Boolean
        Try
            GetAllID = False
            Dim fld As DbDataReader
            Dim ID As Integer
            fld = db.dbSelect("select idcln from " & mTabName, True)
            idlist = New List(Of Integer)

            If fld.HasRows Then
                While fld.Read()
                    ID = 0
                    Integer.TryParse(fld.Item("idcln"), ID)
                    ' Ids that parse to 0 or less are skipped, so the list only ever holds
                    ' positive values.
                    If ID > 0 Then idlist.Add(ID)
                End While
            End If
            fld.Close()
            GetAllID = (idlist.Count > 0)
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod.ToString & " - " & ex.Message, L_ERR, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Function

    ''' <summary>
    ''' Нахождение счета в списке счетов компаниии
    ''' </summary>
    ''' <param name="sch">Проверяемый номер счета</param>
    ''' <returns></returns>
    ''' <remarks>True - счет найден, False - счет не найден</remarks>
    Public Function FindRSCH(ByRef sch As String) As Boolean

        Dim arrayList As String() = {}
        FindRSCH = False
        If GetRSCHList(arrayList, True) < 1 Then Exit Function

        For i As Integer = 0 To arrayList.Length - 1
            If StrComp(arrayList(i), sch, vbTextCompare) = 0 Then
                FindRSCH = True
                Exit For
            End If
        Next

    End Function

    ''' <summary>
    ''' Возвращает True, если клиент - индивидуальный предприниматель
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsIP() As Boolean
        IsIP = False

        Dim ar() As String = {}
        Dim n As Integer = GetSCH_PP(ar)

        For i As Integer = 0 To n - 1
            If ar(i).StartsWith("40802") Then IsIP = True

        Next

    End Function

    ''' <summary>
    ''' Меняет строку банковского счета на счет+(ИП)
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function AddrPlat() As String
        Dim t As String

        AddrPlat = ClientName
        If Not IsIP() Then Exit Function

        Dim ip As String = " //" & opt.DocAddr & "//"
        Dim ar() As String = {}
        Dim c As Integer = ParseNext(ar, ClientName, " ")
        If c < 4 Then
            AddrPlat = ClientName & ip
            Exit Function
        End If

        ' An empty last piece, such as one left by a trailing space, is skipped so the three
        ' pieces kept are non-empty.
        If ar(c).Length = 0 Then c -= 1

        t = ""
        ' Walks backwards from c and prepends each piece, so the output keeps the original order
        ' ar(c-2) ar(c-1) ar(c), each followed by a space.
        For i As Integer = c To c - 2 Step -1
            t = ar(i) & " " & t
        Next
        AddrPlat = t & "(ИП)" & ip

    End Function

    ''' <summary>
    ''' Сохраняет дату и время последнего обновления
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SaveDtUpd() As Boolean
        SaveDtUpd = False
        Dim F As Dictionary(Of String, Object)
        Dim sWhere As String

        sWhere = " where idcln = " & Me.idClient
        Try
            F = New Dictionary(Of String, Object)
            Dim DT As Date = Date.Now
            ClientCRC = DT.Year * 10000 + DT.Month * 100 + DT.Day
            F.Add("clncrc", ClientCRC)
            SaveDtUpd = db.dbUpdate(mTabName, F, sWhere)
        Catch ex As Exception
            MSGError(System.Reflection.MethodInfo.GetCurrentMethod.ToString & " - " & ex.Message, "", True)
        End Try

    End Function

    ''' <summary>
    ''' Возвращает признак отправки сведений о компании
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ChkDtUpd() As Boolean

        ChkDtUpd = False
        Try
            Dim DayC As Integer
            Dim MC As Integer   'Месяц последнего обновления
            Dim CurrCRC As Integer
            Dim CRC As Integer = 0  'Текущая корректировка
            Dim [CDate] As Date
            Dim DT As DateTime

            Dim fld As DbDataReader
            ' Scans clncrc of all clients, not only this one, and only raises ClientCRC, so the
            ' newest stamp across the table is what gets checked.
            fld = db.dbSelect("select clncrc from " & mTabName, True)
            While fld.Read
                Integer.TryParse(fld.Item("clncrc").ToString, CRC)
                If CRC > ClientCRC Then ClientCRC = CRC
            End While

            fld.Close()
            DT = Date.Now
            'пока не включаем
            If DT.Year = 2015 And DT.Month < 5 Then
                ChkDtUpd = True
                Exit Function
            End If
            ' Values below 100 count as no stamp at all and give False.
            If ClientCRC < 100 Then Exit Function

            ' Splits yyyymmdd back into parts; for a stamp yyyy0315, CurrCRC is yyyy, MC is 3 and
            ' DayC is 15.
            CurrCRC = ClientCRC \ 10000
            MC = (ClientCRC - (CurrCRC * 10000)) \ 100
            DayC = ClientCRC - ((CurrCRC * 10000) + (MC * 100))

            [CDate] = DateSerial(CurrCRC, MC, DayC)

            If DateDiff(DateInterval.Day, [CDate], DT) < 32 Then ChkDtUpd = True
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod.ToString & " - " & ex.Message, L_ERR, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Function
        End Try

    End Function


    ''' <summary>
    ''' Copies one reader row into the fields and returns True only when both idClient and
    ''' ClientCodePred come out positive. Numeric columns that fail TryParse become 0, which makes
    ''' the row rejected when it is idcln or clncodpred.
    ''' </summary>
    Private Function FromFields(ByRef Fields As DbDataReader) As Boolean

        Try

            Integer.TryParse(Fields("idcln"), idClient)
            ClientBic = "" & Fields("clnbic")
            Integer.TryParse(Fields("clncodpred"), ClientCodePred)
            Integer.TryParse(Fields("clnkpred"), ClientKPRED)
            ClientName = "" & Fields("clnname")
            ClientStatus = "" & Fields("clnstatus")
            Dogovor = "" & Fields("clndogovor")
            INN = "" & Fields("clninn")
            KPP = "" & Fields("clnkpp").ToString.Trim
            Integer.TryParse(Fields("max_sign_doc").ToString(), MAX_SIGN_DOC)
            Integer.TryParse(Fields("clnmainid").ToString, ClientMainID)
            Integer.TryParse(Fields("clncrc").ToString, ClientCRC)
            OKATO = "" & Fields("clnokato")
            mAlias = "" & Fields("clnalias")
            ' Or-ing with False converts the column value to Boolean, so the value 1 supplied by
            ' GetFromDB's query gives True.
            mValid = False Or Fields("cln_valid")
            mValidDoc = False Or Fields("cln_valid_doc")
            If idClient > 0 And ClientCodePred > 0 Then
                FromFields = True
            Else : FromFields = False

            End If

            Exit Function
        Catch ex As Exception
            ' Any failure while reading a column shows the message and rejects the row; fields set
            ' before the failing column keep their new values.
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod.ToString & " - " & ex.Message, L_ERR, MessageBoxButtons.OK, MessageBoxIcon.Error)
            FromFields = False
            Exit Function
        End Try


    End Function

End Class
