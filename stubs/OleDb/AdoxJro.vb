' Stand-ins for the COM classes ADOX.Catalog (Create) and JRO.JetEngine (CompactDatabase), which
' BClient makes with CreateObject by their ProgIDs: they make and compact the SQLite file that
' stands in for the Jet base (see OleDbConnection.vb).
Imports System.Data.OleDb
Imports System.Runtime.InteropServices
Imports Mono.Data.Sqlite

Namespace Global.ADOX
    <ProgId("ADOX.Catalog")>
    Public Class Catalog
        ''' <summary>
        ''' Makes the empty base named by the connection string; as with Jet, an existing file is an
        ''' error.
        ''' </summary>
        Public Sub Create(ByVal connectString As String)
            Dim path As String = OleDbConnection.DataSource(connectString)
            If IO.File.Exists(path) Then Throw New IO.IOException("База данных уже существует: " & path)
            SqliteConnection.CreateFile(path)
        End Sub
    End Class
End Namespace

Namespace Global.JRO
    <ProgId("JRO.JetEngine")>
    Public Class JetEngine
        ''' <summary>
        ''' Writes a compacted copy of the source base to the destination, which must not exist.
        ''' </summary>
        Public Sub CompactDatabase(ByVal sourceConnection As String, ByVal destConnection As String)
            Dim src As New OleDbConnection With {.ConnectionString = sourceConnection}
            src.Open()
            Try
                Using c As New SqliteCommand("VACUUM INTO @dest", src.Sqlite)
                    c.Parameters.AddWithValue("@dest", OleDbConnection.DataSource(destConnection))
                    c.ExecuteNonQuery()
                End Using
            Finally
                src.Close()
            End Try
        End Sub
    End Class
End Namespace
