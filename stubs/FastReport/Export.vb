' Stand-in for FastReport's exports (FastReport.dll is not served here): each writes the prepared report's
' rows, one cell per text object, to the file it is given as CSV, Excel XML, XLSX or ODS.
Imports System.IO.Compression
Imports System.Text

Namespace Export
    Public MustInherit Class ExportBase
        Friend OnlyData As Boolean
        ''' <summary>Kept for the callers: the rows are written as cells, with no layout to follow.</summary>
        Public Property Wysiwyg As Boolean

        Public Sub Export(ByVal report As Report, ByVal fileName As String)
            Write(report.ExportRows(OnlyData), fileName)
        End Sub

        Friend MustOverride Sub Write(ByVal rows As List(Of String()), ByVal fileName As String)

        ' The XML parts of a package, in the order given: name, text, name, text ...
        Friend Shared Sub Zip(ByVal fileName As String, ByVal ParamArray parts() As String)
            Using z As New ZipArchive(File.Create(fileName), ZipArchiveMode.Create)
                For i As Integer = 0 To parts.Length - 1 Step 2
                    Using w As New StreamWriter(z.CreateEntry(parts(i)).Open(), New UTF8Encoding(False))
                        w.Write("<?xml version=""1.0"" encoding=""UTF-8"" standalone=""yes""?>" & vbCrLf)
                        w.Write(parts(i + 1))
                    End Using
                Next
            End Using
        End Sub
    End Class
End Namespace

Namespace Export.Csv
    Public Class CSVExport
        Inherits ExportBase

        Friend Overrides Sub Write(ByVal rows As List(Of String()), ByVal fileName As String)
            File.WriteAllLines(fileName, rows.Select(Function(r) String.Join(";", r.Select(AddressOf Quote))), New UTF8Encoding(True))
        End Sub

        Private Shared Function Quote(ByVal s As String) As String
            If s.IndexOfAny({";"c, """"c, ChrW(13), ChrW(10)}) < 0 Then Return s
            Return """" & s.Replace("""", """""") & """"
        End Function
    End Class
End Namespace

Namespace Export.Xml
    ''' <summary>The Excel 2003 XML workbook.</summary>
    Public Class XMLExport
        Inherits ExportBase

        Friend Overrides Sub Write(ByVal rows As List(Of String()), ByVal fileName As String)
            Dim ss As XNamespace = "urn:schemas-microsoft-com:office:spreadsheet"
            Dim doc As New XDocument(New XProcessingInstruction("mso-application", "progid=""Excel.Sheet"""),
                New XElement(ss + "Workbook", New XAttribute("xmlns", ss.NamespaceName), New XAttribute(XNamespace.Xmlns + "ss", ss.NamespaceName),
                    New XElement(ss + "Worksheet", New XAttribute(ss + "Name", "Sheet1"),
                        New XElement(ss + "Table", rows.Select(Function(r) New XElement(ss + "Row",
                            r.Select(Function(c) New XElement(ss + "Cell", New XElement(ss + "Data", New XAttribute(ss + "Type", "String"), c)))))))))
            doc.Save(fileName)
        End Sub
    End Class
End Namespace

Namespace Export.OoXML
    ''' <summary>The XLSX workbook: one sheet of inline strings.</summary>
    Public Class Excel2007Export
        Inherits ExportBase
        Public Property PageBreaks As Boolean = True

        ''' <summary>Only the data bands' rows.</summary>
        Public Property DataOnly As Boolean
            Get
                Return OnlyData
            End Get
            Set(ByVal value As Boolean)
                OnlyData = value
            End Set
        End Property

        Friend Overrides Sub Write(ByVal rows As List(Of String()), ByVal fileName As String)
            Const R As String = "http://schemas.openxmlformats.org/package/2006/relationships"
            Const DOC As String = "http://schemas.openxmlformats.org/officeDocument/2006/relationships"
            Const CT As String = "application/vnd.openxmlformats-officedocument.spreadsheetml."
            Dim x As XNamespace = "http://schemas.openxmlformats.org/spreadsheetml/2006/main"
            Dim sheet As New XElement(x + "worksheet", New XElement(x + "sheetData",
                rows.Select(Function(row, i) New XElement(x + "row", New XAttribute("r", i + 1),
                    row.Select(Function(c, j) New XElement(x + "c", New XAttribute("r", Col(j) & (i + 1)), New XAttribute("t", "inlineStr"),
                        New XElement(x + "is", New XElement(x + "t", New XAttribute(XNamespace.Xml + "space", "preserve"), c))))))))
            Zip(fileName,
                "[Content_Types].xml", "<Types xmlns=""http://schemas.openxmlformats.org/package/2006/content-types"">" &
                    "<Default Extension=""rels"" ContentType=""application/vnd.openxmlformats-package.relationships+xml""/>" &
                    "<Default Extension=""xml"" ContentType=""application/xml""/>" &
                    "<Override PartName=""/xl/workbook.xml"" ContentType=""" & CT & "sheet.main+xml""/>" &
                    "<Override PartName=""/xl/worksheets/sheet1.xml"" ContentType=""" & CT & "worksheet+xml""/></Types>",
                "_rels/.rels", "<Relationships xmlns=""" & R & """><Relationship Id=""rId1"" Type=""" & DOC & "/officeDocument"" Target=""xl/workbook.xml""/></Relationships>",
                "xl/workbook.xml", "<workbook xmlns=""" & x.NamespaceName & """ xmlns:r=""" & DOC & """><sheets><sheet name=""Sheet1"" sheetId=""1"" r:id=""rId1""/></sheets></workbook>",
                "xl/_rels/workbook.xml.rels", "<Relationships xmlns=""" & R & """><Relationship Id=""rId1"" Type=""" & DOC & "/worksheet"" Target=""worksheets/sheet1.xml""/></Relationships>",
                "xl/worksheets/sheet1.xml", sheet.ToString(SaveOptions.DisableFormatting))
        End Sub

        ' 0 -> A, 25 -> Z, 26 -> AA
        Private Shared Function Col(ByVal j As Integer) As String
            Return If(j >= 26, Col(j \ 26 - 1), "") & ChrW(65 + j Mod 26)
        End Function
    End Class
End Namespace

Namespace Export.Odf
    ''' <summary>The OpenDocument spreadsheet: one table of string cells. The package has no "mimetype" part
    ''' (optional; Mono's zip cannot store it uncompressed): its manifest names the type.</summary>
    Public Class ODSExport
        Inherits ExportBase

        Friend Overrides Sub Write(ByVal rows As List(Of String()), ByVal fileName As String)
            Dim o As XNamespace = "urn:oasis:names:tc:opendocument:xmlns:office:1.0"
            Dim t As XNamespace = "urn:oasis:names:tc:opendocument:xmlns:table:1.0"
            Dim p As XNamespace = "urn:oasis:names:tc:opendocument:xmlns:text:1.0"
            Dim m As String = "urn:oasis:names:tc:opendocument:xmlns:manifest:1.0"
            Dim content As New XElement(o + "document-content", New XAttribute(XNamespace.Xmlns + "office", o.NamespaceName),
                New XAttribute(XNamespace.Xmlns + "table", t.NamespaceName), New XAttribute(XNamespace.Xmlns + "text", p.NamespaceName),
                New XAttribute(o + "version", "1.2"),
                New XElement(o + "body", New XElement(o + "spreadsheet", New XElement(t + "table", New XAttribute(t + "name", "Sheet1"),
                    rows.Select(Function(r) New XElement(t + "table-row",
                        r.Select(Function(c) New XElement(t + "table-cell", New XAttribute(o + "value-type", "string"), New XElement(p + "p", c)))))))))
            Zip(fileName,
                "META-INF/manifest.xml", "<manifest:manifest xmlns:manifest=""" & m & """ manifest:version=""1.2"">" &
                    "<manifest:file-entry manifest:full-path=""/"" manifest:version=""1.2"" manifest:media-type=""application/vnd.oasis.opendocument.spreadsheet""/>" &
                    "<manifest:file-entry manifest:full-path=""content.xml"" manifest:media-type=""text/xml""/></manifest:manifest>",
                "content.xml", content.ToString(SaveOptions.DisableFormatting))
        End Sub
    End Class
End Namespace
