' Stand-in for System.Data.OleDb.OleDbCommand (Jet/ACE through OLE DB, which Mono lacks): runs
' BClient's Jet SQL on SQLite through Mono.Data.Sqlite, after rewriting the few Jet forms the code
' uses that SQLite lacks (see FromJet). Jet's LEN, Right and LIKE are in JetFunctions.vb.
Imports System.Data.Common
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb
    Public Class OleDbCommand
        Inherits DbCommand
        Private ReadOnly m_cmd As SqliteCommand

        Public Sub New(ByVal cmdText As String, ByVal connection As OleDbConnection)
            m_cmd = New SqliteCommand(connection.Sqlite)
            CommandText = cmdText
        End Sub

        Public Overrides Property CommandText() As String
            Get
                Return m_cmd.CommandText
            End Get
            Set(ByVal value As String)
                m_cmd.CommandText = FromJet(value)
            End Set
        End Property

        ''' <summary>
        ''' Rewrites, outside '...' literals: #MM/dd/yyyy[ HH:mm:ss]# to 'yyyy-MM-dd HH:mm:ss' (the
        ''' text the date columns hold, so that text order is date order); + beside a text literal
        ''' to ||; COUNTER to an autoincrement key; Right( to JetRight( (RIGHT is a join keyword in
        ''' SQLite); DROP INDEX i ON t to DROP INDEX i.
        ''' </summary>
        Friend Shared Function FromJet(ByVal sql As String) As String
            If sql Is Nothing Then Return Nothing
            Dim parts() As String = sql.Split("'"c)
            For i As Integer = 0 To parts.Length - 1 Step 2
                Dim s As String = parts(i)
                s = Regex.Replace(s, "#(\d+)/(\d+)/(\d+)(?:\s+(\d+):(\d+):(\d+))?#",
                    Function(m) String.Format("'{0:0000}-{1:00}-{2:00} {3:00}:{4:00}:{5:00}'", Val(m.Groups(3).Value), Val(m.Groups(1).Value),
                                              Val(m.Groups(2).Value), Val(m.Groups(4).Value), Val(m.Groups(5).Value), Val(m.Groups(6).Value)))
                If i > 0 Then s = Regex.Replace(s, "^\s*\+", " ||")
                If i < parts.Length - 1 Then s = Regex.Replace(s, "\+\s*$", "|| ")
                s = Regex.Replace(s, "\bCOUNTER\b", "INTEGER PRIMARY KEY AUTOINCREMENT", RegexOptions.IgnoreCase)
                s = Regex.Replace(s, "\bRight\s*\(", "JetRight(", RegexOptions.IgnoreCase)
                s = Regex.Replace(s, "^(\s*DROP\s+INDEX\s+\w+)\s+ON\s+\w+", "$1", RegexOptions.IgnoreCase)
                parts(i) = s
            Next
            Return String.Join("'", parts)
        End Function

        ''' <summary>
        ''' The rows are read at once and the SQLite statement ends here: a reader the code leaves
        ''' open then holds no lock that would stop a later DROP or another connection's write.
        ''' </summary>
        Protected Overrides Function ExecuteDbDataReader(ByVal behavior As CommandBehavior) As DbDataReader
            Using r As SqliteDataReader = m_cmd.ExecuteReader()
                Return ReadAll(r).CreateDataReader()
            End Using
        End Function

        Friend Shared Function ReadAll(ByVal r As SqliteDataReader) As DataTable
            Dim t As New DataTable
            For i As Integer = 0 To r.FieldCount - 1
                ' A join repeats column names; a DataTable's must differ.
                t.Columns.Add(If(t.Columns.Contains(r.GetName(i)), r.GetName(i) & i, r.GetName(i)), GetType(Object))
            Next
            Dim row(r.FieldCount - 1) As Object
            While r.Read()
                r.GetValues(row)
                t.Rows.Add(row)
            End While
            Return t
        End Function

        Public Overrides Function ExecuteNonQuery() As Integer
            Return m_cmd.ExecuteNonQuery()
        End Function

        Public Overrides Function ExecuteScalar() As Object
            Return m_cmd.ExecuteScalar()
        End Function

        Protected Overrides Function CreateDbParameter() As DbParameter
            Return m_cmd.CreateParameter()
        End Function

        Protected Overrides ReadOnly Property DbParameterCollection() As DbParameterCollection
            Get
                Return m_cmd.Parameters
            End Get
        End Property

        Protected Overrides Property DbConnection() As DbConnection
            Get
                Return m_cmd.Connection
            End Get
            Set(ByVal value As DbConnection)
                m_cmd.Connection = CType(value, SqliteConnection)
            End Set
        End Property

        Protected Overrides Property DbTransaction() As DbTransaction
            Get
                Return m_cmd.Transaction
            End Get
            Set(ByVal value As DbTransaction)
                m_cmd.Transaction = CType(value, SqliteTransaction)
            End Set
        End Property

        Public Overrides Property CommandTimeout() As Integer
            Get
                Return m_cmd.CommandTimeout
            End Get
            Set(ByVal value As Integer)
                m_cmd.CommandTimeout = value
            End Set
        End Property

        Public Overrides Property CommandType() As CommandType
            Get
                Return m_cmd.CommandType
            End Get
            Set(ByVal value As CommandType)
                m_cmd.CommandType = value
            End Set
        End Property

        Public Overrides Property DesignTimeVisible() As Boolean
            Get
                Return m_cmd.DesignTimeVisible
            End Get
            Set(ByVal value As Boolean)
                m_cmd.DesignTimeVisible = value
            End Set
        End Property

        Public Overrides Property UpdatedRowSource() As UpdateRowSource
            Get
                Return m_cmd.UpdatedRowSource
            End Get
            Set(ByVal value As UpdateRowSource)
                m_cmd.UpdatedRowSource = value
            End Set
        End Property

        Public Overrides Sub Prepare()
            m_cmd.Prepare()
        End Sub

        Public Overrides Sub Cancel()
            m_cmd.Cancel()
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then m_cmd.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class
End Namespace
