' Stand-in for FastReport's report objects (FastReport.dll is not served here): the page, its bands and the
' text and picture objects of a .frx, with the members BClient sets on them.
Imports System.Globalization

''' <summary>An object of the report, read from the .frx element of the same name.</summary>
Public Class Base
    Public Property Name As String = ""
    Public Property Left As Single
    Public Property Top As Single
    Public Property Width As Single
    Public Property Visible As Boolean = True
    Public Property Printable As Boolean = True
    Public Property Exportable As Boolean = True
    Friend Kind As String = ""
    Friend ReadOnly Objects As New List(Of Base)

    Friend Shared Function FromXml(ByVal x As XElement) As Base
        Dim o As Base
        Dim kind As String = x.Name.LocalName
        Select Case kind
            Case "ReportPage" : o = New ReportPage With {.PaperWidth = Num(x.@PaperWidth, 210)}
            Case "DataBand" : o = New DataBand With {.DataSourceName = If(x.@DataSource, "")}
            Case "TextObject" : o = New TextObject With {.Text = If(x.@Text, "")}
            Case "PictureObject" : o = New PictureObject()
            Case Else
                If Not kind.EndsWith("Band") Then Return Nothing
                o = New BandBase()
        End Select
        o.Kind = kind
        o.Name = If(x.@Name, "")
        o.Left = Num(x.@Left, 0)
        o.Top = Num(x.@Top, 0)
        o.Width = Num(x.@Width, 0)
        For Each c As XElement In x.Elements()
            Dim k As Base = FromXml(c)
            If k IsNot Nothing Then o.Objects.Add(k)
        Next
        Return o
    End Function

    Private Shared Function Num(ByVal s As String, ByVal def As Single) As Single
        If s Is Nothing Then Return def
        Return Single.Parse(s, CultureInfo.InvariantCulture)
    End Function

    Friend Function Find(ByVal objName As String) As Base
        If String.Equals(Name, objName, StringComparison.OrdinalIgnoreCase) Then Return Me
        For Each o As Base In Objects
            Dim f As Base = o.Find(objName)
            If f IsNot Nothing Then Return f
        Next
        Return Nothing
    End Function
End Class

Public Class ReportPage
    Inherits Base
    ''' <summary>Millimetres.</summary>
    Public Property PaperWidth As Single
End Class

''' <summary>Any band of the .frx: its objects print once, in rows by Top.</summary>
Public Class BandBase
    Inherits Base
End Class

''' <summary>Prints once per row of its data source; with none, RowCount times.</summary>
Public Class DataBand
    Inherits BandBase
    Friend DataSourceName As String = ""
    Public Property DataSource As Data.TableDataSource
    Public Property RowCount As Integer = 1
    ''' <summary>0: no limit.</summary>
    Public Property MaxRows As Integer
End Class

Public Class TextObject
    Inherits Base
    Public Property Text As String = ""
End Class

Public Class PictureObject
    Inherits Base
    Public Property Image As Image
End Class
