' Stand-in for FastReport's data dictionary and its locale loader (FastReport.dll is not served here): the
' report's data sources (lists the code registers, or a table read through an OLE DB connection) and the
' strings of the preview window.

Namespace Data
    ''' <summary>The connections and data sources of a report.</summary>
    Public Class Dictionary
        Public ReadOnly Property Connections As List(Of DataConnectionBase) = New List(Of DataConnectionBase)()
        Private ReadOnly mSources As New List(Of TableDataSource)

        ' <OleDbDataConnection ConnectionString="..."><TableDataSource Name="TAB" TableName="TAB"/></...>
        Friend Sub Load(ByVal x As XElement)
            Connections.Clear()
            mSources.Clear()
            If x Is Nothing Then Return
            For Each c As XElement In x.Elements().Where(Function(e) e.Name.LocalName.EndsWith("DataConnection"))
                Dim cn As New DataConnectionBase With {.ConnectionString = If(c.@ConnectionString, "")}
                Connections.Add(cn)
                For Each t As XElement In c.Elements("TableDataSource")
                    mSources.Add(New TableDataSource With {.Name = t.@Name, .TableName = If(t.@TableName, t.@Name), .Connection = cn})
                Next
            Next
        End Sub

        Friend Sub Register(ByVal name As String, ByVal data As IEnumerable)
            mSources.RemoveAll(Function(s) String.Equals(s.Name, name, StringComparison.OrdinalIgnoreCase) OrElse s.Name.StartsWith(name & ".", StringComparison.OrdinalIgnoreCase))
            mSources.Add(New TableDataSource With {.Name = name, .Items = data})
        End Sub

        ''' <summary>With create, "Parent.Child" not met before becomes the Child member of Parent's rows.</summary>
        Friend Function Find(ByVal name As String, ByVal create As Boolean) As TableDataSource
            Dim src As TableDataSource = mSources.FirstOrDefault(Function(s) String.Equals(s.Name, name, StringComparison.OrdinalIgnoreCase))
            Dim i As Integer = name.LastIndexOf("."c)
            If src Is Nothing AndAlso create AndAlso i > 0 Then
                Dim parent As TableDataSource = Find(name.Substring(0, i), True)
                If parent IsNot Nothing Then
                    src = New TableDataSource With {.Name = name, .Parent = parent, .Member = name.Substring(i + 1)}
                    mSources.Add(src)
                End If
            End If
            Return src
        End Function

        ''' <summary>"Source.Column" of the source's current row.</summary>
        Friend Function Value(ByVal path As String) As Object
            Dim i As Integer = path.LastIndexOf("."c)
            Dim src As TableDataSource = Find(path.Substring(0, i), False)
            If src Is Nothing Then Return Nothing
            Return src.Value(path.Substring(i + 1))
        End Function
    End Class

    ''' <summary>A data band's rows: a registered list, a member list of the parent's row, or a table.</summary>
    Public Class TableDataSource
        Friend Name As String = ""
        Friend TableName As String = ""
        Friend Items As IEnumerable
        Friend Parent As TableDataSource
        Friend Member As String = ""
        Friend Connection As DataConnectionBase
        Friend Current As Object

        Friend Function Rows() As IEnumerable
            Dim r As IEnumerable = Items
            If Parent IsNot Nothing Then
                r = TryCast(Parent.Value(Member), IEnumerable)
            ElseIf Connection IsNot Nothing Then
                r = Connection.SelectAll(TableName)
            End If
            Return If(r, New Object() {})
        End Function

        ' A table's row is a dictionary of its columns; a list's row is an object with properties.
        Friend Function Value(ByVal column As String) As Object
            If Current Is Nothing Then Return Nothing
            Dim d As IDictionary(Of String, Object) = TryCast(Current, IDictionary(Of String, Object))
            If d Is Nothing Then Return CallByName(Current, column, CallType.Get)
            Return If(d.ContainsKey(column), d(column), Nothing)
        End Function
    End Class

    ''' <summary>An OLE DB connection of the .frx; the code sets its ConnectionString.</summary>
    Public Class DataConnectionBase
        Public Property ConnectionString As String = ""

        Friend Function SelectAll(ByVal table As String) As List(Of IDictionary(Of String, Object))
            Dim rows As New List(Of IDictionary(Of String, Object))
            Dim cn As Object = Activator.CreateInstance(OleDbConnectionType())
            cn.ConnectionString = ConnectionString
            cn.Open()
            Try
                Dim cmd As Object = cn.CreateCommand()
                cmd.CommandText = "SELECT * FROM " & table
                Dim r As Object = cmd.ExecuteReader()
                While r.Read()
                    Dim row As New System.Collections.Generic.Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
                    For i As Integer = 0 To r.FieldCount - 1
                        row(r.GetName(i)) = r.GetValue(i)
                    Next
                    rows.Add(row)
                End While
                r.Close()
            Finally
                cn.Close()
            End Try
            Return rows
        End Function

        ' The program's own System.Data.OleDb.OleDbConnection (BClient compiles in a stand-in for the
        ' OLE DB provider, which Mono lacks) comes before System.Data's.
        Private Shared Function OleDbConnectionType() As Type
            For Each a As Reflection.Assembly In AppDomain.CurrentDomain.GetAssemblies()
                If a Is GetType(System.Data.DataSet).Assembly Then Continue For
                Dim t As Type = a.GetType("System.Data.OleDb.OleDbConnection", False)
                If t IsNot Nothing Then Return t
            Next
            Return GetType(System.Data.OleDb.OleDbConnection)
        End Function
    End Class
End Namespace

Namespace Utils
    ''' <summary>The locale: a .frl XML whose elements carry Text, e.g. Locale/Preview/Print Text="Печать".</summary>
    Public NotInheritable Class Res
        Private Shared mLocale As XElement

        Public Shared Sub LoadLocale(ByVal stream As Stream)
            mLocale = XDocument.Load(stream).Root
        End Sub

        ' "Preview,Print": the path of elements; with no locale or no such element, its last name.
        Friend Shared Function [Get](ByVal id As String) As String
            Dim e As XElement = mLocale
            For Each n As String In id.Split(","c)
                If e IsNot Nothing Then e = e.Element(n)
            Next
            If e Is Nothing OrElse e.@Text Is Nothing Then Return id.Split(","c).Last()
            Return e.@Text
        End Function
    End Class
End Namespace
