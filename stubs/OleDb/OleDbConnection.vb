' Stand-in for System.Data.OleDb.OleDbConnection (Jet/ACE through OLE DB, which Mono lacks): the
' members BClient calls, on SQLite through Mono.Data.Sqlite. The file named by "Data Source" in
' the Jet connection string (Client.mdb) is an SQLite file.
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb
    Public Class OleDbConnection
        Friend ReadOnly Sqlite As New SqliteConnection
        Private m_cs As String = ""

        Public Property ConnectionString() As String
            Get
                Return m_cs
            End Get
            Set(ByVal value As String)
                m_cs = value
                ' Like Jet, opening a missing file fails instead of making an empty base.
                Sqlite.ConnectionString = New SqliteConnectionStringBuilder With {.DataSource = DataSource(value), .FailIfMissing = True}.ToString
            End Set
        End Property

        ''' <summary>
        ''' The path after "Data Source=" in a Jet connection string, with the Windows separators
        ''' turned into this system's (SQLite opens the file itself, past Mono's path mapping).
        ''' </summary>
        Friend Shared Function DataSource(ByVal jetConnect As String) As String
            For Each part As String In jetConnect.Split(";"c)
                Dim kv() As String = part.Split(New Char() {"="c}, 2)
                If kv.Length = 2 AndAlso String.Equals(kv(0).Trim, "Data Source", StringComparison.OrdinalIgnoreCase) Then
                    Return kv(1).Trim.Replace("\"c, IO.Path.DirectorySeparatorChar)
                End If
            Next
            Throw New ArgumentException("Data Source", NameOf(jetConnect))
        End Function

        Public ReadOnly Property State() As ConnectionState
            Get
                Return Sqlite.State
            End Get
        End Property

        Public Sub Open()
            Sqlite.Open()
        End Sub

        Public Sub Close()
            Sqlite.Close()
        End Sub

        Public Function CreateCommand() As OleDbCommand
            Return New OleDbCommand("", Me)
        End Function

        ''' <summary>
        ''' The schema rowsets the code reads: Tables (TABLE_NAME), Columns (TABLE_NAME, COLUMN_NAME,
        ''' CHARACTER_MAXIMUM_LENGTH: the size of a text column, 255 when none is given as for Jet's
        ''' TEXT) and Indexes (TABLE_NAME, INDEX_NAME), restricted by index name (3rd restriction)
        ''' and table name (5th).
        ''' </summary>
        Public Function GetSchema(ByVal collectionName As String, Optional ByVal restrictionValues() As String = Nothing) As DataTable
            Dim sql As String
            Select Case collectionName.ToUpperInvariant
                Case "TABLES"
                    sql = "select name as TABLE_NAME from sqlite_master where type='table' and name not like 'sqlite%' order by name"
                Case "COLUMNS"
                    sql = "select m.name as TABLE_NAME, p.name as COLUMN_NAME, case when p.type like '%CHAR%' or p.type like '%TEXT%' then " &
                          "case when instr(p.type, '(') > 0 then cast(substr(p.type, instr(p.type, '(') + 1) as integer) else 255 end end as CHARACTER_MAXIMUM_LENGTH " &
                          "from sqlite_master m join pragma_table_info(m.name) p where m.type='table' and m.name not like 'sqlite%' order by m.name, p.cid"
                Case "INDEXES"
                    sql = "select tbl_name as TABLE_NAME, name as INDEX_NAME from sqlite_master where type='index' " &
                          "and name = coalesce(@index, name) and tbl_name = coalesce(@table, tbl_name) order by tbl_name, name"
                Case Else
                    Throw New ArgumentException(collectionName, NameOf(collectionName))
            End Select
            Using c As New SqliteCommand(sql, Sqlite)
                Dim r() As String = If(restrictionValues, New String(4) {})
                c.Parameters.AddWithValue("@index", If(r.Length > 2, r(2), Nothing))
                c.Parameters.AddWithValue("@table", If(r.Length > 4, r(4), Nothing))
                Using rows As SqliteDataReader = c.ExecuteReader()
                    Return OleDbCommand.ReadAll(rows)
                End Using
            End Using
        End Function
    End Class
End Namespace
