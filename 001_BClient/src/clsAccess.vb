' Wraps one OLE DB connection to an Access database file and supplies the SQL helpers the rest of
' the program uses: creating temp databases and tables, reading through data readers, and writing
' rows built from name-to-value dictionaries. Connect first runs the shared CheckAceDriver probe,
' which settles the global USE_ACE_ELSE_JET once per process, and later connection strings follow
' that choice. Inserts and updates go through buildCommand and setSQLValue, which turn a
' dictionary into SQL text with literal values. CheckTables, run on an open connection, walks
' m_tables by index and creates, seeds or rebuilds the columns, usersign, client, corresp and
' platd tables. Errors are kept in m_last_error, and several paths also append to the global
' hiddenTx.
Imports System.Data.OleDb
Imports System.IO

''' <summary>
''' CheckColumns, getCountRows and ReCreateInxOnSPlatd run their SQL through the global db rather
''' than Me, so they act on whichever instance that global holds.
''' </summary>
Public Class clsAccess
    Private m_dbName As String = ""
    ''' <summary>
    ''' Cached open flag: IsConnected, Connect_NoEx and Close refresh it from the real connection
    ''' state, but CheckTables reads it directly and sees only the last refreshed value.
    ''' </summary>
    Private m_isOpen As Boolean = False
    ''' <summary>
    ''' Directory of the database file. Only Connect_NoEx sets it, and GetSize joins it with
    ''' m_dbName.
    ''' </summary>
    Private m_path As String = ""
    Private connection As System.Data.OleDb.OleDbConnection = Nothing
    Private m_last_error As String = ""
    ''' <summary>
    ''' Holds the reader that CreNull opens on a query that should match no row; it is kept open for
    ''' the life of the instance.
    ''' </summary>
    Private null_reader As System.Data.Common.DbDataReader = Nothing
    ''' <summary>
    ''' Order matters: CheckTables switches on the indexes 1, 2, 4, 8 and 10, and chkTbClient,
    ''' chkTbCorr and chkPlatd pick their table as m_tables(1), (4) and (8), so inserting or
    ''' reordering names changes which check runs on which table.
    ''' </summary>
    Private m_tables() As String = {"bank", "client", "columns", "common", _
                                    "corresp", "events", "message", "oborot", _
                                    "platd", "schet", "usersign"}
    ''' <summary>
    ''' Order matters: AddTableCOLUMNS gives each position its SQL type, and AddContextCOLUMNS
    ''' switches on the same positions, so cmd must stay at 0, nam and fna at 1 and 2, and sel at 7.
    ''' </summary>
    Private m_ColumnNames() As String = {"cmd", "nam", "fna", "ind", "ali", "typ", "wid", "sel", "att"}
    ''' <summary>
    ''' Shared across all instances, so the provider probe in CheckAceDriver runs once per process
    ''' whatever database is opened later.
    ''' </summary>
    Shared bDriverInited As Boolean = False

    Public Sub New()
    End Sub
    ''' <summary>
    ''' Creates an empty database file through the ADOX catalog, using whichever provider
    ''' USE_ACE_ELSE_JET names. It does not call CheckAceDriver itself, so the flag holds whatever
    ''' an earlier Connect settled on, or the global's initial value. Returns True only when the
    ''' file exists after the call; a missing file shows a message and returns False.
    ''' </summary>
    Public Function CreateTempBase(ByVal dbName As String) As Boolean
        Dim sProvider As String = ""
        If USE_ACE_ELSE_JET Then
            sProvider = "Provider=Microsoft Office 12.0 Access Database Engine OLE DB Provider;Data Source=" + dbName + ";Jet OLEDB:Engine Type=4"
        Else
            sProvider = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + dbName + ";Jet OLEDB:Engine Type=4"
        End If
        ' The catalog is created and called late-bound, by ProgID and InvokeMember, so no
        ' compile-time reference to the ADOX library is needed.
        Dim o As Object = CreateObject("ADOX.Catalog")
        Dim params() As Object = New Object() {sProvider}
        Dim isok As Boolean = False
        Try
            o.GetType.InvokeMember("Create", System.Reflection.BindingFlags.InvokeMethod, Nothing, o, params)
            ' Create can return without an exception and still leave no file, so existence on disk
            ' is the test of success.
            If File.Exists(dbName) Then
                isok = True
            Else
                MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod.ToString & " - " & dbName, L_ERR & " создания " & L_BAZA & "ы", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
            ' Releases a COM catalog at once instead of waiting for finalization (the stand-in under
            ' Mono is no COM object, and ReleaseComObject would throw on it).
            If System.Runtime.InteropServices.Marshal.IsComObject(o) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(o)
            o = Nothing
            ' Forces collection after dropping the reference, so the catalog can let go of the new
            ' file before a caller opens it.
            GC.Collect()
            Return isok
        Catch ex As Exception
            m_last_error = System.Reflection.MethodInfo.GetCurrentMethod.ToString & " - " & ex.Message
            MessageBox.Show(m_last_error, L_ERR, MessageBoxButtons.OK, MessageBoxIcon.Error)
            o = Nothing
            ' The error also goes to the global hiddenTx log, beside m_last_error and the message
            ' box.
            hiddenTx &= "DB[CreateTempBase]=" & m_last_error & vbCrLf
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Builds CREATE TABLE with every field typed TEXT and runs it through dbExec. Returns False at
    ''' once for an empty name or an empty field array, and False when no connection is open.
    ''' </summary>
    Public Function CreateTable(ByVal TabName As String, ByRef arFields() As String) As Boolean
        Dim s As String = ""
        Dim i As Short

        If arFields.Length < 1 Or TabName.Length < 1 Then Return False
        s = "CREATE TABLE " & TabName & " ("
        For i = 0 To arFields.Length - 1
            ' Empty field names are skipped. The comma goes after every field except the one at
            ' the last index.
            If arFields(i).Length > 0 Then _
                s += arFields(i) & " TEXT" & IIf(i <> (arFields.Length - 1), ",", "")
        Next
        s += ")"
        Return dbExec(s)
    End Function
    ''' <summary>
    ''' Changes only the stored file name; m_path stays as the last Connect_NoEx left it, so GetSize
    ''' combines the new name with the old directory.
    ''' </summary>
    Public Sub SetBDName(ByVal baseName As String)
        m_dbName = System.IO.Path.GetFileName(baseName)
    End Sub
    ''' <summary>
    ''' Runs the query on the open connection and hands back its reader. The caller owns the reader
    ''' and must close it, as AppendNew, CheckColumns and getCountRows do; with an open reader the
    ''' connection cannot run another reader.
    ''' </summary>
    Public Function dbSelect(ByVal sqlText As String, Optional ByVal isShow As Boolean = True) As System.Data.Common.DbDataReader
        Dim reader As System.Data.Common.DbDataReader
        Using cmd As System.Data.Common.DbCommand = connection.CreateCommand
            cmd.CommandText = sqlText
            reader = cmd.ExecuteReader
            dbSelect = reader
        End Using
    End Function
    ''' <summary>
    ''' Returns False only when no connection is open. SQL errors are not caught here and reach the
    ''' caller as exceptions, so True means the statement ran.
    ''' </summary>
    Public Function dbExec(ByVal sqlText As String) As Boolean
        If Not IsConnected Then Return False
        Using cmd As System.Data.Common.DbCommand = connection.CreateCommand
            cmd.CommandText = sqlText
            cmd.ExecuteNonQuery()
        End Using
        Return True
    End Function
    ''' <summary>
    ''' Builds "UPDATE tab SET a=1,b='x' " followed by sWhere as given, so sWhere must carry its own
    ''' WHERE keyword; an empty sWhere updates every row. True means the statement ran, not that a
    ''' row matched.
    ''' </summary>
    Public Function dbUpdate(ByVal tabName As String, ByRef d As Dictionary(Of String, Object), ByVal sWhere As String) As Boolean
        Dim sqlText As String = ""
        If Not IsConnected Then Return False
        Using cmd As System.Data.Common.DbCommand = connection.CreateCommand
            If Not buildCommand(True, cmd, d, sqlText) Then Return False
            sqlText = "UPDATE " & tabName & " SET " & sqlText & " " & sWhere
            cmd.CommandText = sqlText
            cmd.ExecuteNonQuery()
        End Using
        Return True
    End Function
    ''' <summary>
    ''' Builds "INSERT INTO tab (a,b) VALUES (1,'x')" from the dictionary. False when not connected
    ''' or the dictionary is empty; SQL errors propagate as exceptions.
    ''' </summary>
    Public Function dbAddNew(ByVal tabName As String, ByRef d As Dictionary(Of String, Object), Optional ByVal isShow As Boolean = True) As Boolean
        Dim sqlText As String = ""
        If Not IsConnected Then Return False
        Using cmd As System.Data.Common.DbCommand = connection.CreateCommand
            If Not buildCommand(False, cmd, d, sqlText) Then Return False
            sqlText = "INSERT INTO " & tabName & sqlText
            cmd.CommandText = sqlText
            cmd.ExecuteNonQuery()
        End Using
        Return True
    End Function
    ''' <summary>
    ''' Opens the file without catching errors, so a failing provider throws; CheckAceDriver relies
    ''' on that to detect a missing ACE provider. File name and directory are stored before the open
    ''' is attempted, so they reflect the last try even when it fails.
    ''' </summary>
    Private Function Connect_NoEx(ByVal baseName As String) As Boolean
        m_dbName = System.IO.Path.GetFileName(baseName)
        m_path = System.IO.Path.GetDirectoryName(baseName)

        connection = New System.Data.OleDb.OleDbConnection
        Dim sProvider As String = ""
        If USE_ACE_ELSE_JET Then
            sProvider = "Provider=Microsoft Office 12.0 Access Database Engine OLE DB Provider; Data Source = " & baseName
        Else
            sProvider = "Provider=Microsoft.Jet.OLEDB.4.0; Data Source = " & baseName
        End If
        connection.ConnectionString = sProvider
        connection.Open()
        m_isOpen = (connection.State = ConnectionState.Open)
        If (m_isOpen) Then
            ' CreNull runs only after a successful open because it reads the schema and opens a
            ' reader.
            CreNull()
        End If
        Return m_isOpen
    End Function
    ''' <summary>
    ''' Decides the provider first, then opens. Any failure is turned into a message box,
    ''' m_last_error and a False result instead of an exception.
    ''' </summary>
    Public Function Connect(ByVal baseName As String) As Boolean
        CheckAceDriver(baseName)
        Try
            Return Connect_NoEx(baseName)
        Catch ex As Exception
            m_last_error = ("Нет подключения к базе данных " & baseName) + vbCrLf & ex.Message
            MessageBox.Show(m_last_error, L_ERR, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Returns True when the connection ended up closed. With no connection created, or when Close
    ''' throws, it falls through and returns the default False.
    ''' </summary>
    Public Function Close() As Boolean
        Try
            If Not connection Is Nothing Then
                connection.Close()
                m_isOpen = (connection.State = ConnectionState.Open)
                Return Not m_isOpen
            End If
        Catch ex As Exception
        End Try
    End Function
    Public Property dbName() As String
        Get
            Return m_dbName
        End Get
        Set(ByVal value As String)
            m_dbName = value
        End Set
    End Property
    ''' <summary>
    ''' Reads the live connection state on each call and refreshes m_isOpen as a side effect.
    ''' </summary>
    Public ReadOnly Property IsConnected() As Boolean
        Get
            If Not connection Is Nothing Then
                m_isOpen = (connection.State = ConnectionState.Open)
            Else
                m_isOpen = False
            End If
            Return m_isOpen
        End Get
    End Property
    Public ReadOnly Property GetError() As String
        Get
            Return m_last_error
        End Get
    End Property
    ''' <summary>
    ''' Returns the stored file name with its extension replaced by ".OLD" and no directory, e.g.
    ''' "bank.mdb" gives "bank.OLD". Gives "" when no name is set.
    ''' </summary>
    Public Function GetCopyName() As String
        GetCopyName = ""
        If m_dbName.Trim.Length = 0 Then
            Exit Function
        End If
        GetCopyName = System.IO.Path.GetFileNameWithoutExtension(m_dbName) & ".OLD"
    End Function
    ''' <summary>
    ''' File length in bytes of m_path joined with m_dbName through chkPath. Any error, such as a
    ''' missing file, gives 0.
    ''' </summary>
    Public Function GetSize() As Long
        Try
            Return FileSystem.FileLen((chkPath(m_path) & m_dbName))
        Catch ex As Exception
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Copies every row of TableName from dbFrom into the same-named table of this connection,
    ''' column by column under the source column names. The result is that of the last insert, so an
    ''' empty source table gives False and an earlier failed insert is hidden by a later success.
    ''' </summary>
    Public Function AppendNew(ByRef dbFrom As clsAccess, ByRef TableName As String) As Boolean
        Dim reader As System.Data.Common.DbDataReader = Nothing
        Dim i As Int32, sField As String = ""
        Dim dic As Dictionary(Of String, Object)
        Dim val As Object

        AppendNew = False
        Try
            reader = dbFrom.dbSelect("select * from " & TableName)
            If reader.HasRows Then
                While reader.Read()
                    dic = New Dictionary(Of String, Object)
                    For i = 0 To reader.FieldCount - 1
                        sField = reader.GetName(i)
                        val = reader.Item(i)
                        dic.Add(sField, val)
                    Next
                    ' The dictionary is rebuilt per row; buildCommand leaves DBNull values out of
                    ' the insert, so those columns take their defaults in the target.
                    AppendNew = dbAddNew(TableName, dic)
                End While
            End If
            reader.Close()
        Catch ex As Exception
            ' sField still holds the column being read when the error came, or the last one read,
            ' which places the failure in the message.
            m_last_error = System.Reflection.MethodInfo.GetCurrentMethod.ToString & vbCrLf & ex.Message & vbCrLf & "[" & TableName & "." & sField & "]"
            MessageBox.Show(m_last_error, L_ERR, MessageBoxButtons.OK, MessageBoxIcon.Error)
            If reader IsNot Nothing Then reader.Close()
        End Try
    End Function
    ''' <summary>
    ''' Rewrites the seed rows of the columns table in update mode: rows are matched on cmd, nam and
    ''' fna, and only ind, ali, typ, wid, sel and att are overwritten. True when at least one UPDATE
    ''' ran, whether or not it matched a row.
    ''' </summary>
    Public Function ResetTableCOLUMNS(ByRef serror As String) As Boolean
        Return AddContextCOLUMNS(m_ColumnNames, serror, True) > 0
    End Function
    ''' <summary>
    ''' Creates the columns table with the types below and then inserts the seed rows. True only
    ''' when the table was created and at least one seed row was inserted.
    ''' </summary>
    Public Function AddTableCOLUMNS(ByRef serror As String) As Boolean
        Dim n As Int32 = 0, s As String = ""

        s = "CREATE TABLE columns (" & _
            m_ColumnNames(0) & " INT," & _
            m_ColumnNames(1) & " TEXT," & _
            m_ColumnNames(2) & " TEXT," & _
            m_ColumnNames(3) & " INT," & _
            m_ColumnNames(4) & " INT," & _
            m_ColumnNames(5) & " INT," & _
            m_ColumnNames(6) & " INT," & _
            m_ColumnNames(7) & " BIT," & _
            m_ColumnNames(8) & " INT)"
        If dbExec(s) Then
            n = AddContextCOLUMNS(m_ColumnNames, serror)
        End If
        Return n > 0
    End Function
    ''' <summary>
    ''' Builds a full connection string for the named file with the provider chosen by
    ''' USE_ACE_ELSE_JET; the two branches differ only in the provider name.
    ''' </summary>
    Public Function getConnectString(ByVal DBname As String) As String
        Dim s As String = ""
        If USE_ACE_ELSE_JET Then
            s = "Provider=Microsoft Office 12.0 Access Database Engine OLE DB Provider;User ID=Admin;Data Source=" & DBname & _
                ";Mode=Share Deny None;Extended Properties=""""" & _
                ";Persist Security Info=False;Jet OLEDB:System database="""";Jet OLEDB:Registry Path="""";Jet OLEDB:Database Password="""";" & _
                "Jet OLEDB:Engine Type=5;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Global Bulk Transactions=1;" & _
                "Jet OLEDB:New Database Password="""";Jet OLEDB:Create System Database=False;Jet OLEDB:Encrypt Database=False;" & _
                "Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:SFP=False"
        Else
            s = "Provider=Microsoft.Jet.OLEDB.4.0;User ID=Admin;Data Source=" & DBname & _
                ";Mode=Share Deny None;Extended Properties=""""" & _
                ";Persist Security Info=False;Jet OLEDB:System database="""";Jet OLEDB:Registry Path="""";Jet OLEDB:Database Password="""";" & _
                "Jet OLEDB:Engine Type=5;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Global Bulk Transactions=1;" & _
                "Jet OLEDB:New Database Password="""";Jet OLEDB:Create System Database=False;Jet OLEDB:Encrypt Database=False;" & _
                "Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:SFP=False"
        End If
        Return s
    End Function
    ''' <summary>
    ''' Names a file from the current tick count, e.g. "tab_&lt;ticks&gt;.mdb", or without the
    ''' "tab_" prefix when isPrefix is False. Two calls within the same tick return the same name.
    ''' </summary>
    Public Function getTempName(Optional ByVal isPrefix As Boolean = True) As String
        Dim sName As String = Date.Now.Ticks.ToString & "." & getExt()
        If isPrefix Then sName = "tab_" & sName
        Return sName
    End Function
    Public Function getExt() As String
        Return "mdb"
    End Function
    ''' <summary>
    ''' Brings the schema up to date table by table. Returns False at once when the cached open flag
    ''' is False, otherwise the AND of every check and create that ran.
    ''' </summary>
    Public Function CheckTables() As Boolean
        Dim i As Int16, res As Boolean = False, serr As String = ""

        If Not m_isOpen Then Exit Function
        Dim res2 As Boolean = True
        Dim slist As New List(Of String)

        ' Table names come back lower-cased, which matches the lower-case entries of m_tables for
        ' the Contains test.
        getListTables(slist)
        For i = 0 To m_tables.Length - 1
            ' Only columns (2) and usersign (10) are created when absent; other missing tables are
            ' skipped without affecting the result.
            If slist.Contains(m_tables(i)) = False Then
                'append table
                Select Case i
                    Case 2
                        res2 = res2 And AddTableCOLUMNS(serr)
                    Case 10
                        res2 = res2 And AddTableUSIGN(serr)
                End Select
                Continue For
            End If
            ' Existing tables get content or structure checks: client (1), columns (2), corresp
            ' (4) and platd (8); the rest pass unchecked.
            Select Case i
                Case 1
                    res2 = res2 And chkTbClient()
                Case 2
                    res2 = res2 And CheckColumns(serr)
                Case 4
                    res2 = res2 And chkTbCorr()
                Case 8
                    res2 = res2 And chkPlatd()
            End Select
        Next
        res = res2
        Return res
    End Function
    ''' <summary>
    ''' Builds a WHERE fragment for a date field, with three cases. An end date with a year below
    ''' 1970 means no end, giving field=#begin#. Begin before end gives the half-open range
    ''' field&gt;=#begin# and field&lt;#end+1 day#, so every time on the end day is included. Begin
    ''' on or after end matches only the whole begin day through BETWEEN.
    ''' </summary>
    Public Function DatesSQL_Where(ByVal DateBegin As Date, ByVal DateEnd As Date, ByVal sparam As String) As String
        Dim s As String = ""

        If DateEnd.Year < 1970 Then
            s = Date_SQL(DateBegin, sparam, False)
        Else
            If DateBegin < DateEnd Then
                s = sparam & ">=" & Date_SQL(DateBegin, "", False) & " and " & sparam & "<" & Date_SQL(DateEnd.AddDays(1), "", False)
            Else
                s = Date_SQL(DateBegin, sparam, True)
            End If
        End If

        Return s
    End Function
    ''' <summary>
    ''' Returns the SQL date literal with a leading space. withTime gives a BETWEEN over 00:00:00 to
    ''' 23:59:59 of that day; otherwise field=#date#, or a bare #date# when sparam is empty.
    ''' </summary>
    Public Function Date_SQL(ByVal dt As Date, ByVal sparam As String, ByVal withTime As Boolean) As String
        ' The slashes are escaped so they stay literal month/day/year separators whatever the
        ' current culture's date separator is.
        Dim sdate As String = Format(dt, "MM\/dd\/yyyy"), s As String
        Dim ss As String = ""

        If withTime Then
            ss = sparam & " BETWEEN #" & sdate & " 00:00:00# AND #" & sdate & " 23:59:59#"
        Else
            ss = IIf(String.IsNullOrEmpty(sparam), "", sparam & "=") & "#" & sdate & "#"
        End If
        Return " " & ss
    End Function
    ''' <summary>
    ''' Formats a full #MM/dd/yyyy HH:mm:ss# literal. Any year below 1991 is written as 1991 while
    ''' month, day and time are kept. isSave does not affect the result.
    ''' </summary>
    Public Function DateTime_SQL(ByVal dt As Date, ByVal isSave As Boolean) As String
        Dim sf As String = "\#MM\/dd\/" & IIf(dt.Year < 1991, "1991", "yyyy") & " HH:mm:ss\#"
        Dim ss As String = Format(dt, sf)
        Return ss
    End Function
    ''' <summary>
    ''' True only when the value's text parses as a Boolean, such as "True" in any case; every other
    ''' value gives False.
    ''' </summary>
    Public Function getFldBoolean(ByVal o As Object) As Boolean
        Dim fld As Boolean = False
        Boolean.TryParse(o, fld)
        Return fld
    End Function
    Public Function getFldDate(ByVal o As Object) As Date
        Dim d As Date = #01/01/1991#
        Try
            Date.TryParse(o, d)
        Catch ex As Exception
        End Try
        Return d
    End Function
    ''' <summary>
    ''' Nothing and DBNull give 0, a Decimal is returned as is, and anything else goes through CDec,
    ''' with 0 when that conversion throws.
    ''' </summary>
    Public Function getFldDec(ByVal o As Object) As Decimal
        Dim fld As Decimal = 0
        If IsNothing(o) Then Return 0
        If IsDBNull(o) Then Return 0
        If TypeOf (o) Is System.Decimal Then
            fld = o
            Return fld
        End If
        Try
            fld = CDec(o)
        Catch ex As Exception
            Return 0
        End Try
        Return fld
    End Function
    ''' <summary>
    ''' SQL condition that keeps rows whose text field is non-empty; a NULL field makes LEN null, so
    ''' those rows do not match either.
    ''' </summary>
    Public Function getLengthText(ByVal sparam As String) As String
        Return "LEN(" & sparam & ")<>0"
    End Function
    ''' <summary>
    ''' Inserts or updates the built-in seed rows of the columns table and returns how many
    ''' statements succeeded. Each entry holds nine "^"-separated values in the order of snames and
    ''' is used only when ParseNext returns exactly that many; value j is read from snum(j + 1).
    ''' </summary>
    Private Function AddContextCOLUMNS(ByRef snames() As String, ByRef serror As String, Optional ByVal isUpdate As Boolean = False) As Int32
        Dim snum() As String = {}
        ' The first value groups entries by cmd; within a group the fourth value runs 1, 2, 3 and
        ' so on as ind. "0^Номер^nplat^2^0^3^60^-1^1" becomes cmd=0, nam=Номер, fna=nplat, ind=2,
        ' ali=0, typ=3, wid=60, sel=True, att=1.
        Dim arlist() As String = {"0^Опер.день^operdate^1^0^0^90^0^34", _
                                        "0^Номер^nplat^2^0^3^60^-1^1", _
                                        "0^Дата^dplat^3^0^0^90^-1^2", _
                                        "0^Сумма^splat^4^1^1^100^-1^3", _
                                        "0^Сумма в валюте^splatv^5^0^1^100^0^4", _
                                        "0^Очередность^priority^6^0^1^50^0^7", _
                                        "0^Срок платежа^dpolt^7^0^0^90^0^8", _
                                        "0^Статус^docstat^8^0^3^90^-1^10", _
                                        "0^Вид платежа^pochta^9^0^3^90^0^12", _
                                        "0^ИНН плательщика^a.inn^10^0^3^70^0^15", _
                                        "0^Счет плательщика^a.rsch^11^0^3^110^0^16", _
                                        "0^Плательщик^a.name^12^0^3^200^-1^17", _
                                        "0^БИК плательщика^a.bank.bic^13^0^3^90^0^18", _
                                        "0^К/счет банка плательщика^a.bank.ksch^14^0^3^110^0^19", _
                                        "0^Наименование банка плательщика^a.bank.name^15^0^3^200^0^20", _
                                        "0^ИНН получателя^b.inn^16^0^3^90^0^21", _
                                        "0^Счет получателя^b.rsch^17^0^3^110^0^22", _
                                        "0^Получатель^b.name^18^0^3^200^-1^23", _
                                        "0^БИК получателя^b.bank.bic^19^0^3^90^0^24", _
                                        "0^К/счет банка получателя^b.bank.ksch^20^0^3^110^0^25", _
                                        "0^Наименование банка получателя^b.bank.name^21^0^3^200^0^26", _
                                        "0^Назначение платежа^nazn^22^0^3^200^-1^9", _
                          "0^Тип^tdoc^23^0^3^70^-1^5", _
                          "0^Тип П^tplat^24^0^3^70^0^6", _
                          "0^Контрагент^b.name^25^0^3^200^0^35", _
                                        "1^Опер.день^operdate^1^0^0^90^-1^16", _
                                        "1^Счет^schnnsch^2^0^3^150^-1^2", _
                                        "1^Дебет^debet^3^1^1^100^-1^14", _
                                        "1^Кредит^credit^4^1^1^100^-1^15", _
                                        "1^Остаток^outost^5^1^1^100^-1^8", _
                                        "1^ДПД^lastdat^6^1^0^200^-1^10", _
                                        "1^ДПД пр^lastdato^7^1^0^80^0^17", _
                                        "1^Изменен^updated^8^0^0^90^-1^13", _
                                        "1^Остаток В^outostv^9^1^1^100^0^9", _
                          "1^Тип^type^10^0^3^200^-1^4", _
                          "1^Открыт^dopen^11^0^0^90^0^5", _
                          "1^Закрыт^dclos^12^0^0^90^0^6", _
                                        "2^Дата^dattime^1^0^0^90^-1^6", _
                                        "2^Статус^messtatus^2^0^3^100^-1^5", _
                                        "2^Тип^mestype^3^0^3^90^-1^3", _
                                        "2^Куда^inout^4^0^3^90^-1^7", _
                                        "2^Текст^txt^5^0^3^200^-1^8", _
                                        "3^Когда^eventdtime^1^0^0^90^-1^3", _
                                        "3^Тип^eventtype^2^0^3^90^-1^1", _
                                        "3^Содержание^event^3^0^3^200^-1^2"}
        Dim i As Integer, j As Integer, res As Boolean, rescount As Int32, errcount As Int32
        Dim dic As New Dictionary(Of String, Object), iFldValue As Int32, sqlText As String

        res = True
        rescount = 0
        errcount = 0
        serror = ""
        For i = 0 To arlist.Length - 1
            If ParseNext(snum, arlist(i), "^") = snames.Length Then
                dic.Clear()
                For j = 0 To snames.Length - 1
                    Select Case j
                        Case 0 'cmd
                            ' In update mode cmd, nam and fna are left out of the SET list because
                            ' they form the match key in the WHERE clause built below.
                            If Not isUpdate Then
                                If Not Integer.TryParse(snum(j + 1), iFldValue) Then iFldValue = 0
                                dic.Add(snames(j), iFldValue)
                            End If
                        Case 1, 2 'nam,fna
                            If Not isUpdate Then dic.Add(snames(j), snum(j + 1))
                        Case 3, 4, 5, 6, 8 'ind,ali,typ,wid,att
                            ' Text that is not an integer is stored as 0.
                            If Not Integer.TryParse(snum(j + 1), iFldValue) Then iFldValue = 0
                            dic.Add(snames(j), iFldValue)
                        Case 7 'sel
                            ' sel is stored as a Boolean: 0 gives False and any other number, such
                            ' as -1, gives True.
                            Integer.TryParse(snum(j + 1), iFldValue)
                            Dim blFldValue As Boolean = IIf(iFldValue = 0, False, True)
                            dic.Add(snames(j), blFldValue)
                        Case Else
                            dic.Add(snames(j), snum(j + 1))
                    End Select
                Next
                If isUpdate Then
                    ' Key values are pasted into the WHERE text as written in arlist, with nam and
                    ' fna quoted.
                    sqlText = " where " & _
                        snames(0) & "=" & snum(1) & " AND " & _
                        snames(1) & "='" & snum(2) & "' AND " & _
                        snames(2) & "='" & snum(3) & "'"
                    res = dbUpdate("columns", dic, sqlText)
                Else
                    res = dbAddNew("columns", dic, False)
                End If
                ' errcount counts failures in a row and is reset by each success; the third
                ' failure in a row stops the loop, and serror keeps the last error text.
                If res Then
                    rescount += 1
                    errcount = 0
                Else
                    errcount += 1
                    serror = GetError
                End If
                If errcount > 2 Then Exit For
            End If
        Next
        Return rescount
    End Function
    ''' <summary>
    ''' Opens a reader on a query meant to match no row and keeps it in null_reader. It queries the
    ''' first table the schema lists, filtered on that table's first column, or on "id" when no
    ''' columns are found. Any failure, including a database with no tables where lsTab(0) throws,
    ''' is only logged to hiddenTx.
    ''' </summary>
    Private Function CreNull() As Boolean
        Dim lsTab As List(Of String) = Nothing, lsCol As List(Of String) = Nothing
        Dim tn As String, cn As String, sqlText As String

        Try
            Me.getListTables(lsTab)
            tn = IIf(String.IsNullOrEmpty(lsTab(0)), "msysaces", lsTab(0))
            Me.getListColumns(lsCol, tn)
            cn = "id"
            If lsCol.Count > 0 Then cn = lsCol(0)
            sqlText = "select * from " & tn & " where " & cn & "='-12345'"
            null_reader = Me.dbSelect(sqlText, False)
            ' A successful run clears any error text left from before.
            m_last_error = ""
        Catch ex As Exception
            hiddenTx &= "DB[CreNull]=" & ex.Message & vbCrLf
        End Try
    End Function
    ''' <summary>
    ''' Creates the usersign table with two INT and three TEXT columns; the result is dbExec's, and
    ''' serror is left untouched.
    ''' </summary>
    Private Function AddTableUSIGN(ByRef serror As String) As Boolean
        Dim arnames() As String = {"id_sign", "idcln", "sign_owner", "sign_pub", "sign_keyid"}
        Dim n As Int32 = 0, s As String = ""

        s = "CREATE TABLE usersign (" & arnames(0) & " INT," & arnames(1) & " INT," & arnames(2) & " TEXT," & arnames(3) & " TEXT," & arnames(4) & " TEXT)"
        Return dbExec(s)
    End Function
    ''' <summary>
    ''' Replaces slist with a new list of every name in the provider's Tables schema, lower-cased.
    ''' </summary>
    Private Sub getListTables(ByRef slist As List(Of String))
        slist = New List(Of String)
        Dim dt As System.Data.DataTable = connection.GetSchema("Tables")
        For Each row As System.Data.DataRow In dt.Rows
            slist.Add(row.Item("TABLE_NAME").ToString.ToLower)
        Next
    End Sub
    ''' <summary>
    ''' Replaces slist with the lower-cased column names of tabname and returns their count. The
    ''' schema's table name is lower-cased before comparison but tabname is not, so callers must
    ''' pass it in lower case; a missing table gives 0.
    ''' </summary>
    Private Function getListColumns(ByRef slist As List(Of String), ByVal tabname As String) As Int32
        slist = New List(Of String)
        Dim dt As System.Data.DataTable = connection.GetSchema("Columns")
        For Each row As System.Data.DataRow In dt.Rows
            If row.Item("TABLE_NAME").ToLower = tabname Then
                slist.Add(row.Item("COLUMN_NAME").ToString.ToLower)
            End If
        Next
        Return slist.Count
    End Function
    ''' <summary>
    ''' Seeds the columns table only when it has no row with cmd=0; a table that already holds those
    ''' rows is left as it is and counts as success.
    ''' </summary>
    Private Function CheckColumns(ByRef serror As String) As Boolean
        Dim reader As System.Data.Common.DbDataReader

        reader = db.dbSelect("select * from columns where cmd=0")
        Dim bHasRows As Boolean = reader.HasRows
        reader.Close()
        If Not bHasRows Then
            Return (AddContextCOLUMNS(m_ColumnNames, serror) > 0)
        End If
        Return True
    End Function
    ''' <summary>
    ''' Turns a dictionary into SQL text with literal values: "a=1,b='x'" for an update, " (a,b)
    ''' VALUES (1,'x')" for an insert. Entries whose value is DBNull are left out of both the text
    ''' and the parameters. Returns False only for an empty dictionary.
    ''' </summary>
    Private Function buildCommand(ByVal isUpdate As Boolean, ByRef cmd As System.Data.Common.DbCommand, ByRef d As Dictionary(Of String, Object), ByRef sqlText As String) As Boolean
        Dim i As Int32, p As System.Data.Common.DbParameter
        Dim sHead As String = "", sValues As String = ""
        Dim pv As KeyValuePair(Of String, Object)

        i = d.Count
        If i < 1 Then Return False
        For Each pv In d
            p = cmd.CreateParameter()
            p.ParameterName = "@" & pv.Key
            p.Value = pv.Value
            ' i counts the entries still to come, so a comma follows each written entry except
            ' when it is the last one in the dictionary.
            i -= 1
            If Not IsDBNull(pv.Value) Then
                If isUpdate Then
                    sHead &= pv.Key & "=" & setSQLValue(pv.Value)
                Else
                    sHead &= pv.Key
                    sValues &= setSQLValue(pv.Value)
                End If
                cmd.Parameters.Add(p)
                If i > 0 Then
                    sHead &= ","
                    sValues &= ","
                End If
            End If
        Next
        ' When trailing entries were DBNull, the comma after the last written entry stays. With
        ' {a=1, b=DBNull} the head becomes "a," and is trimmed to "a" here.
        If Strings.Right(sHead, 1) = "," Then
            sHead = Strings.Left(sHead, sHead.Length - 1)
        End If
        If Strings.Right(sValues, 1) = "," Then
            sValues = Strings.Left(sValues, sValues.Length - 1)
        End If
        If isUpdate Then
            sqlText = sHead
        Else
            sqlText = " (" & sHead & ") VALUES (" & sValues & ")"
        End If
        Return True
    End Function
    ''' <summary>
    ''' Renders one value as an SQL literal, chosen by the runtime type name.
    ''' </summary>
    Private Function setSQLValue(ByVal o As Object) As String
        Dim t As System.Type = o.GetType, sTypeName As String = o.GetType.Name, d As Date
        Select Case sTypeName.ToUpper.Trim
            Case "STRING"
                ' Strings are quoted, with each single quote turned into a backtick so it cannot
                ' end the literal.
                Return "'" & o.ToString.Replace("'", "`") & "'"
            Case "DATETIME"
                d = o
                Return DateTimeSQL(d, False)
            Case "DECIMAL"
                ' A culture that writes a comma as decimal separator would break the SQL, so
                ' commas become dots, e.g. 12,50 gives 12.50.
                Return o.ToString.Replace(",", ".")
            Case "DBNULL"
                Return "'" & o.ToString & "'"
            Case Else
                Return o.ToString
        End Select
    End Function
    ''' <summary>
    ''' Makes sure the platd table has every column of tabfields. When some are missing, or none are
    ''' found, a table with rows only gets the missing columns added, while an empty table is
    ''' dropped and recreated with the full layout. Returns True when nothing needed changing.
    ''' </summary>
    Private Function chkPlatd() As Boolean
        Dim tabfields() As String = {"iddoc", _
                                     "idcln", _
                                     "tdoc", _
                                     "splat", _
                                     "splatv", _
                                     "dplat", _
                                     "priority", _
                                     "dpolt", _
                                     "nazn", _
                                     "rscha", _
                                     "namea", _
                                     "bica", _
                                     "bnamea", _
                                     "rschb", _
                                     "nameb", _
                                     "bicb", _
                                     "bnameb", _
                                     "tplat", _
                                     "docstat", _
                                     "docfrom", _
                                     "ucoddoc", _
                                     "pochta", _
                                     "splatm", _
                                     "ost", _
                                     "inna", _
                                     "innb", _
                                     "kppa", _
                                     "kppb", _
                                     "kscha", _
                                     "kschb", _
                                     "nplat", _
                                     "errors", _
                                     "operdate", _
                                     "ispolnit", _
                                     "signd", _
                                     "f101", _
                                     "f104", _
                                     "f105", _
                                     "f106", _
                                     "f107", _
                                     "f108", _
                                     "f109", _
                                     "f110", _
                                     "post_plat", _
                                     "spis_plat", _
                                     "f22", _
                                     "hash"}
        ' tabtypes runs parallel to tabfields, 47 entries each, so a column added to one array
        ' needs its type at the same index in the other.
        Dim tabtypes() As String = {"COUNTER", "INT", "TEXT", "CURRENCY", "CURRENCY", "DATE", "INT", "INT", "TEXT", "TEXT", "TEXT", _
                                    "TEXT", "TEXT", "TEXT", "TEXT", "TEXT", "TEXT", "TEXT", "TEXT", _
                                    "TEXT", "TEXT", "TEXT", "TEXT", "CURRENCY", "TEXT", "TEXT", "TEXT", "TEXT", "TEXT", "TEXT", "TEXT", "TEXT", _
                                    "DATE", "TEXT", "TEXT", "TEXT", "TEXT", "TEXT", "TEXT", "TEXT", "TEXT", "TEXT", "TEXT", _
                                    "DATE", "DATE", "TEXT", "TEXT"}
        Dim sTabCreateText As String = Me.m_tables(8)
        Dim lsColNames As List(Of String) = Nothing
        Dim lsColCol_notexist As New List(Of String), lsColType_notexist As New List(Of String), chked_cols As Boolean = False
        Dim i As Integer, sText As String

        chkPlatd = True
        ' A count of 0 means the table was not found in the schema, which also triggers the
        ' rebuild or add path.
        If Me.getListColumns(lsColNames, sTabCreateText) > 0 Then
            For i = 0 To tabfields.Length - 1
                If Not lsColNames.Contains(tabfields(i)) Then
                    chked_cols = True
                    lsColCol_notexist.Add(tabfields(i))
                    lsColType_notexist.Add(tabtypes(i))
                End If
            Next
        Else
            chked_cols = True
        End If
        If chked_cols Then
            ' Unless the table is empty only the missing columns are added. An empty table is
            ' dropped and recreated from tabfields.
            ' getCountRows returns -1 when the count query fails, which keeps the table.
            If getCountRows(sTabCreateText) <> 0 Then
                Dim arnames() As String = {}, arTypes() As String = {}
                ' ReDim to the count gives one slot more than the list holds, so each array ends
                ' with an empty entry; AddFields skips empty names, so that slot is harmless.
                ReDim arnames(lsColCol_notexist.Count)
                ReDim arTypes(lsColType_notexist.Count)
                lsColCol_notexist.CopyTo(arnames)
                lsColType_notexist.CopyTo(arTypes)
                chkPlatd = AddFields(sTabCreateText, arnames, arTypes)
            Else
                ' The DROP must succeed before the CREATE; otherwise False is returned and the
                ' table is left as it was.
                sText = "DROP TABLE " & sTabCreateText
                If Not Me.dbExec(sText) Then
                    chkPlatd = False
                    Exit Function
                End If
                sText = "CREATE TABLE " & sTabCreateText & " ("
                For i = 0 To tabfields.Length - 1
                    sText &= tabfields(i) & " " & tabtypes(i)
                    If i < tabfields.Length - 1 Then
                        sText &= ","
                    End If
                Next
                sText &= ")"
                chkPlatd = Me.dbExec(sText)
            End If
        End If
    End Function
    ''' <summary>
    ''' Runs one ALTER TABLE ... ADD per column, skipping pairs with an empty name or type. The
    ''' first failing statement stops the loop and returns False, and columns added before it stay
    ''' in place.
    ''' </summary>
    Private Function AddFields(ByVal tabname As String, ByRef fieldnames() As String, ByRef fieldtypes() As String) As Boolean
        Dim sSQLTxt As String = "ALTER TABLE " & tabname & " ADD ", sss As String, cmd As OleDbCommand
        Dim i As Integer

        Try
            For i = 0 To fieldnames.Length - 1
                If Not String.IsNullOrEmpty(fieldnames(i)) And Not String.IsNullOrEmpty(fieldtypes(i)) Then
                    sss = fieldnames(i) & " " & fieldtypes(i) & ";"
                    cmd = New OleDb.OleDbCommand(sSQLTxt & sss, connection)
                    cmd.ExecuteNonQuery()
                End If
            Next
            Return True
        Catch ex As Exception
            m_last_error = System.Reflection.MethodInfo.GetCurrentMethod.ToString & " - " & ex.Message
            hiddenTx &= "DB[AddFields]=" & m_last_error & vbCrLf
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Returns the row count of tabname through the global db, or -1 when the query throws or
    ''' returns no row.
    ''' </summary>
    Private Function getCountRows(ByVal tabname As String) As Long
        Dim ri As Long = -1
        Try
            Dim reader As System.Data.Common.DbDataReader
            Dim s As String

            reader = db.dbSelect("select count(*) from " & tabname)
            If reader.HasRows Then
                reader.Read()
                Long.TryParse(reader(0), ri)
            End If
            reader.Close()
        Catch ex As Exception
            m_last_error = System.Reflection.MethodInfo.GetCurrentMethod.ToString & " - " & ex.Message
            hiddenTx &= "DB[getCountRows]=" & m_last_error & vbCrLf
        Finally
            ' Set in Finally, so an error or an empty result gives -1.
            getCountRows = ri
        End Try

    End Function
    ''' <summary>
    ''' Checks the client table and rebuilds it when clnname is shorter than 160 characters or the
    ''' table has 14 columns or fewer. The rebuild reads all rows into memory, drops the table,
    ''' recreates it with the same columns, with clnname and unknown columns as TEXT of the
    ''' provider's default size, then inserts the rows back. The result is True when no rebuild is
    ''' needed, otherwise that of the last insert.
    ''' </summary>
    Private Function chkTbClient() As Boolean
        Dim nfrom As String, tabname As String
        Dim maxlen As Int32 = 0, fldcount As Int32 = 0
        Dim lsFields As New List(Of String)

        tabname = m_tables(1)
        chkTbClient = False
        maxlen = 0
        fldcount = 0
        lsFields = New List(Of String)
        nfrom = "CREATE TABLE " & tabname & " ("
        Try
            Dim dt As System.Data.DataTable = connection.GetSchema("Columns")
            For Each rows As System.Data.DataRow In dt.Rows
                If rows.Item("TABLE_NAME").ToLower = tabname Then
                    Dim colname As String = rows.Item("COLUMN_NAME").ToString.ToLower
                    fldcount += 1
                    Select Case colname
                        Case "clnname"
                            ' Reads the declared width of clnname. A column with no width found
                            ' leaves maxlen at 0, which counts as wide enough.
                            maxlen = rows.Item("CHARACTER_MAXIMUM_LENGTH").ToString
                            nfrom += colname & " TEXT"
                        Case "idcln", "clnmainid", "clncrc"
                            nfrom += colname & " INT"
                        Case "max_sign_doc"
                            nfrom += colname & " INT"
                        Case Else
                            nfrom += colname & " TEXT"
                    End Select
                    nfrom += ","
                    lsFields.Add(colname)
                End If
            Next
            nfrom = nfrom.Substring(0, nfrom.Length - 1) & ")"
            ' E.g. clnname 200 wide with 20 columns returns True untouched; a width of 100 leads
            ' to the rebuild.
            If (maxlen = 0 Or maxlen >= 160) And fldcount > 14 Then Return True

            Dim sSelect As String = "select * from " & tabname
            Dim reader As System.Data.Common.DbDataReader

            reader = dbSelect(sSelect)
            Dim i As Int32, field As String, Dic As Dictionary(Of String, Object)

            Dim listDic As New List(Of Dictionary(Of String, Object))

            ' Rows are copied under the lower-cased column names, which are also the names used in
            ' the new CREATE statement.
            If reader.HasRows Then
                While reader.Read()
                    Dic = New Dictionary(Of String, Object)
                    For i = 0 To lsFields.Count - 1
                        field = lsFields(i)
                        Dic.Add(field, reader(field))
                    Next
                    listDic.Add(Dic)
                End While
            End If
            reader.Close()

            ' Once the DROP succeeds, the rows live only in listDic; if the CREATE or an insert
            ' then fails, the rows not yet written are not restored.
            sSelect = "DROP TABLE " & tabname
            If Not dbExec(sSelect) Then Return False

            hiddenTx &= sSelect & vbCrLf
            If Not dbExec(nfrom) Then Return False

            hiddenTx &= nfrom & vbCrLf
            chkTbClient = True
            ' Each insert overwrites the result, so only the last one decides it; with no rows the
            ' function returns True.
            For i = 0 To listDic.Count - 1
                chkTbClient = dbAddNew(tabname, listDic(i))
            Next
        Catch ex As Exception
            m_last_error = System.Reflection.MethodInfo.GetCurrentMethod.ToString & " - " & ex.Message
            hiddenTx &= m_last_error & vbCrLf
        End Try
    End Function
    ''' <summary>
    ''' Same rebuild as chkTbClient for the corresp table: corrname must be at least 160 characters
    ''' wide and there must be more than 6 columns. The rebuild types corrid as COUNTER, bankid as
    ''' INT and other columns as TEXT.
    ''' </summary>
    Private Function chkTbCorr() As Boolean
        Dim nfrom As String, tabname As String
        Dim maxlen As Int32 = 0, fldcount As Int32 = 0
        Dim lsFields As New List(Of String)

        tabname = m_tables(4)
        chkTbCorr = False
        maxlen = 0
        fldcount = 0
        lsFields = New List(Of String)
        nfrom = "CREATE TABLE " & tabname & " ("
        Try
            Dim dt As System.Data.DataTable = connection.GetSchema("Columns")
            Dim reader As System.Data.Common.DbDataReader

            For Each rows As System.Data.DataRow In dt.Rows
                If rows.Item("TABLE_NAME").ToLower = tabname Then
                    Dim colname As String = rows.Item("COLUMN_NAME").ToString.ToLower
                    fldcount += 1
                    Select Case colname
                        Case "corrname"
                            maxlen = rows.Item("CHARACTER_MAXIMUM_LENGTH").ToString
                            nfrom += colname & " TEXT"
                        Case "corrid"
                            nfrom += colname & " COUNTER"
                        Case "bankid"
                            nfrom += colname & " INT"
                        Case Else
                            nfrom += colname & " TEXT"
                    End Select
                    nfrom += ","
                    lsFields.Add(colname)
                End If
            Next
            nfrom = nfrom.Substring(0, nfrom.Length - 1) & ")"
            ' E.g. corrname 100 wide triggers the rebuild even with 10 columns; corrname 255 wide
            ' with 7 columns returns True.
            If (maxlen = 0 Or maxlen >= 160) And fldcount > 6 Then Return True

            Dim sSelect As String = "select * from " & tabname
            reader = dbSelect(sSelect)
            Dim i As Int32, field As String, Dic As Dictionary(Of String, Object)
            Dim listDic As New List(Of Dictionary(Of String, Object))

            If reader.HasRows Then
                While reader.Read()
                    Dic = New Dictionary(Of String, Object)
                    For i = 0 To lsFields.Count - 1
                        field = lsFields(i)
                        Dic.Add(field, reader(field))
                    Next
                    listDic.Add(Dic)
                End While
            End If
            reader.Close()

            sSelect = "DROP TABLE " & tabname
            If Not dbExec(sSelect) Then Return False

            hiddenTx &= sSelect & vbCrLf
            If Not dbExec(nfrom) Then Return False
            hiddenTx &= nfrom & vbCrLf
            chkTbCorr = True
            For i = 0 To listDic.Count - 1
                chkTbCorr = dbAddNew(tabname, listDic(i))
            Next
        Catch ex As Exception
            m_last_error = System.Reflection.MethodInfo.GetCurrentMethod.ToString & " - " & ex.Message
            hiddenTx &= m_last_error & vbCrLf
        End Try
    End Function
    ''' <summary>
    ''' Drops the platdinx index on platd when the schema lists it, then creates it on (docfrom,
    ''' iddoc). Works through the global db and ignores both statement results.
    ''' </summary>
    Public Sub ReCreateInxOnSPlatd()
        Dim s As String = ""
        ' The restriction array follows the OLE DB Indexes schema order of catalog, schema, index
        ' name, type and table name, so only platdinx on platd is matched.
        If db.connection.GetSchema("Indexes", New String() {Nothing, Nothing, "platdinx", Nothing, "platd"}).Rows.Count > 0 Then
            s = "DROP INDEX platdinx ON platd"
            db.dbExec(s)
        End If
        s = "CREATE INDEX platdinx ON platd (docfrom, iddoc)"
        db.dbExec(s)
    End Sub
    ''' <summary>
    ''' Decides the provider once per process by trying to open dbName with ACE: success leaves
    ''' USE_ACE_ELSE_JET True, any exception sets it False so later connections use Jet 4.0.
    ''' </summary>
    Public Shared Sub CheckAceDriver(ByVal dbName As String)
        Dim locdb As clsAccess = Nothing

        If bDriverInited Then Exit Sub
        ' The flag is set before the attempt, so a failing probe is not repeated on the next
        ' Connect.
        bDriverInited = True
        Try
            ' The global must be True before Connect_NoEx runs, because that method picks the
            ' provider from it.
            USE_ACE_ELSE_JET = True
            locdb = New clsAccess
            locdb.Connect_NoEx(dbName)
            locdb.Close()
        Catch ex As Exception
            USE_ACE_ELSE_JET = False
        Finally
            ' The second Close covers the exception path. When the constructor itself failed,
            ' locdb is Nothing and the resulting exception is swallowed.
            Try
                locdb.Close()
            Catch
            End Try
        End Try
    End Sub
End Class
