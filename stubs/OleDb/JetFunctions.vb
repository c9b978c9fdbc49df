' Jet SQL functions that SQLite lacks, for the OleDb stand-in (OleDbConnection.vb): LEN, Right
' (called as JetRight, see OleDbCommand.FromJet) and a LIKE that, as Jet's, ignores case in every
' alphabet (SQLite's only in ASCII). Mono.Data.Sqlite finds them by their attribute and adds them
' to each connection it opens.
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb
    <SqliteFunction(Name:="LEN", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Public Class JetLen
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            If IsDBNull(args(0)) Then Return DBNull.Value
            Return CStr(args(0)).Length
        End Function
    End Class

    <SqliteFunction(Name:="JetRight", Arguments:=2, FuncType:=FunctionType.Scalar)>
    Public Class JetRight
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            If IsDBNull(args(0)) Then Return DBNull.Value
            Return Strings.Right(CStr(args(0)), CInt(args(1)))
        End Function
    End Class

    ''' <summary>
    ''' SQLite calls like(pattern, text) for "text LIKE pattern".
    ''' </summary>
    <SqliteFunction(Name:="like", Arguments:=2, FuncType:=FunctionType.Scalar)>
    Public Class JetLike
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            If IsDBNull(args(0)) OrElse IsDBNull(args(1)) Then Return DBNull.Value
            Dim re As String = "^" & Regex.Escape(CStr(args(0))).Replace("%", ".*").Replace("_", ".") & "$"
            Return If(Regex.IsMatch(CStr(args(1)), re, RegexOptions.IgnoreCase Or RegexOptions.Singleline), 1, 0)
        End Function
    End Class
End Namespace
