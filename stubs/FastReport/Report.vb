' Stand-in for FastReport's Report and its settings (FastReport.dll is not served here): loads a plain
' .frx, fills its parameters and data rows into text, shows that text in a plain window, prints it through
' System.Drawing.Printing and hands its rows to the exports (Export.vb).
Imports System.Drawing.Printing
Imports System.Text.RegularExpressions

Public Class Report
    Implements IDisposable
    Private ReadOnly mPages As New List(Of ReportPage)
    Private ReadOnly mParams As New System.Collections.Generic.Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
    Private mRows As List(Of PreparedRow)
    Friend FileName As String = ""

    Public ReadOnly Property Dictionary As Data.Dictionary = New Data.Dictionary()
    Public ReadOnly Property PrintSettings As PrintSettings = New PrintSettings()

    ''' <summary>Reads the pages, bands, objects and connections of a .frx file (its Parameter elements only name them).</summary>
    Public Sub Load(ByVal fileName As String)
        Dim x As XElement = XDocument.Load(fileName).Root
        Me.FileName = fileName
        mPages.Clear()
        mParams.Clear()
        mRows = Nothing
        Dictionary.Load(x.Element("Dictionary"))
        For Each p As XElement In x.Elements("ReportPage")
            mPages.Add(Base.FromXml(p))
        Next
    End Sub

    ''' <summary>Drops the loaded pages, parameters and prepared rows.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        mPages.Clear()
        mParams.Clear()
        mRows = Nothing
    End Sub

    Public Sub SetParameterValue(ByVal complexName As String, ByVal value As Object)
        mParams(complexName) = value
    End Sub

    Public Function FindObject(ByVal name As String) As Base
        For Each p As ReportPage In mPages
            Dim o As Base = p.Find(name)
            If o IsNot Nothing Then Return o
        Next
        Return Nothing
    End Function

    Public Sub RegisterData(ByVal data As IEnumerable, ByVal name As String)
        Dictionary.Register(name, data)
    End Sub

    ''' <summary>"Parent.Child" gives the rows of the Child property of the parent's current row.</summary>
    Public Function GetDataSource(ByVal [alias] As String) As Data.TableDataSource
        Return Dictionary.Find([alias], True)
    End Function

    ''' <summary>Fills every band: plain bands once, each data band once per row of its source.</summary>
    Public Function Prepare() As Boolean
        mRows = New List(Of PreparedRow)
        For Each p As ReportPage In mPages
            For Each b As BandBase In p.Objects.OfType(Of BandBase)()
                RunBand(b)
            Next
        Next
        Return True
    End Function

    Private Sub RunBand(ByVal b As BandBase)
        Dim d As DataBand = TryCast(b, DataBand)
        If d Is Nothing Then Emit(b, False) : Return
        Dim src As Data.TableDataSource = If(d.DataSource, Dictionary.Find(d.DataSourceName, True))
        For Each h As BandBase In d.Objects.OfType(Of BandBase)().Where(Function(o) o.Kind = "DataHeaderBand")
            Emit(h, False)
        Next
        If src Is Nothing Then
            For i As Integer = 1 To d.RowCount
                Emit(d, True)
            Next
        Else
            Dim n As Integer = 0
            For Each r As Object In src.Rows()
                If d.MaxRows > 0 AndAlso n >= d.MaxRows Then Exit For
                src.Current = r
                n += 1
                Emit(d, True)
            Next
            src.Current = Nothing
        End If
        For Each f As BandBase In d.Objects.OfType(Of BandBase)().Where(Function(o) o.Kind = "DataFooterBand")
            Emit(f, False)
        Next
    End Sub

    ' Objects sharing a Top make one row, ordered by Left; the nested bands follow.
    Private Sub Emit(ByVal b As BandBase, ByVal isData As Boolean)
        Dim cells = b.Objects.Where(Function(o) Not TypeOf o Is BandBase AndAlso o.Visible)
        For Each g In cells.GroupBy(Function(o) o.Top).OrderBy(Function(o) o.Key)
            Dim row As New PreparedRow With {.IsData = isData}
            For Each o As Base In g.OrderBy(Function(c) c.Left)
                row.Cells.Add(o)
                If TypeOf o Is TextObject Then
                    row.Values.Add(Regex.Replace(CType(o, TextObject).Text, "\[([^\[\]]+)\]", AddressOf Fill).TrimEnd(ChrW(13), ChrW(10)))
                Else
                    row.Values.Add(CType(o, PictureObject).Image)
                End If
            Next
            mRows.Add(row)
        Next
        For Each c As BandBase In b.Objects.OfType(Of BandBase)().Where(Function(o) o.Kind <> "DataHeaderBand" AndAlso o.Kind <> "DataFooterBand")
            RunBand(c)
        Next
    End Sub

    ' [Name] is a parameter, [Source.Column] a column of the source's current row; unset ones print empty.
    Private Function Fill(ByVal m As Match) As String
        Dim name As String = m.Groups(1).Value
        Dim v As Object = Nothing
        If mParams.ContainsKey(name) Then
            v = mParams(name)
        ElseIf name.Contains(".") Then
            v = Dictionary.Value(name)
        End If
        If v Is Nothing OrElse IsDBNull(v) Then Return ""
        Return v.ToString()
    End Function

    ''' <summary>The printable lines (String) and pictures (Image); a row of several cells is one line of its non-empty cells.</summary>
    Friend Function PrintItems() As List(Of Object)
        If mRows Is Nothing Then Prepare()
        Dim items As New List(Of Object)
        For Each r As PreparedRow In mRows
            Dim t As New List(Of String)
            Dim pics As New List(Of Object)
            For i As Integer = 0 To r.Cells.Count - 1
                If Not r.Cells(i).Printable OrElse r.Values(i) Is Nothing Then Continue For
                If TypeOf r.Values(i) Is String Then t.Add(r.Values(i)) Else pics.Add(r.Values(i))
            Next
            If t.Count = 1 Then
                items.AddRange(t(0).Replace(vbCrLf, vbLf).Split(ChrW(10)))
            ElseIf t.Count > 1 Then
                items.Add(String.Join(" | ", t.Where(Function(s) s <> "").Select(Function(s) s.Replace(vbCrLf, " ").Replace(vbLf, " "))))
            End If
            items.AddRange(pics)
        Next
        Return items
    End Function

    ''' <summary>The exportable text cells of each row; dataOnly keeps the data bands' rows alone.</summary>
    Friend Function ExportRows(ByVal dataOnly As Boolean) As List(Of String())
        If mRows Is Nothing Then Prepare()
        Dim rows As New List(Of String())
        For Each r As PreparedRow In mRows
            If dataOnly AndAlso Not r.IsData Then Continue For
            Dim t As String() = Enumerable.Range(0, r.Cells.Count).Where(Function(i) r.Cells(i).Exportable AndAlso TypeOf r.Values(i) Is String).Select(Function(i) CStr(r.Values(i))).ToArray()
            If t.Length > 0 Then rows.Add(t)
        Next
        Return rows
    End Function

    ''' <summary>Prepares the report and opens the preview window; modal waits until it is closed.</summary>
    Public Sub Show(ByVal modal As Boolean)
        Prepare()
        Dim f As New PreviewForm(Me)
        If modal Then
            f.ShowDialog()
            f.Dispose()
        Else
            f.Show()
        End If
    End Sub

    ''' <summary>Prints the prepared text and pictures; PrintSettings.ShowDialog asks for the printer first.</summary>
    Public Sub Print()
        Dim items As List(Of Object) = PrintItems()
        Dim k As Integer = 0
        Using pd As New PrintDocument()
            pd.DocumentName = Path.GetFileNameWithoutExtension(FileName)
            If PrintSettings.ShowDialog Then
                Using dlg As New PrintDialog() With {.Document = pd, .UseEXDialog = True}
                    If dlg.ShowDialog() <> DialogResult.OK Then Return
                End Using
            End If
            ' In points, and long lines broken here: on paper libgdiplus places text in points whatever the
            ' page unit, and draws nothing into a layout rectangle.
            AddHandler pd.PrintPage,
                Sub(sender As Object, e As PrintPageEventArgs)
                    Dim b As Rectangle = e.MarginBounds
                    Dim m As New RectangleF(b.X * 0.72F, b.Y * 0.72F, b.Width * 0.72F, b.Height * 0.72F)
                    e.Graphics.PageUnit = GraphicsUnit.Point
                    Dim y As Single = m.Top
                    Using f As New Font(FontFamily.GenericMonospace, 9)
                        Dim lh As Single = f.GetHeight(e.Graphics)
                        Dim per As Integer = Math.Max(1, CInt(Math.Floor(m.Width * 10 / e.Graphics.MeasureString(New String("0"c, 10), f).Width)))
                        While k < items.Count
                            Dim img As Image = TryCast(items(k), Image)
                            Dim s As String = If(img Is Nothing, CStr(items(k)), "")
                            Dim n As Integer = Math.Max(1, CInt(Math.Ceiling(s.Length / per)))
                            Dim h As Single = If(img Is Nothing, n * lh, Math.Min(img.Height * 0.75F, m.Height))
                            If y + h > m.Bottom AndAlso y > m.Top Then e.HasMorePages = True : Return
                            If img Is Nothing Then
                                For j As Integer = 0 To n - 1
                                    e.Graphics.DrawString(Mid(s, j * per + 1, per), f, Brushes.Black, m.Left, y + j * lh)
                                Next
                            Else
                                e.Graphics.DrawImage(img, m.Left, y, CSng(img.Width * h / img.Height), h)
                            End If
                            y += h
                            k += 1
                        End While
                    End Using
                End Sub
            pd.Print()
        End Using
    End Sub
End Class

Friend Class PreparedRow
    Public ReadOnly Cells As New List(Of Base)
    Public ReadOnly Values As New List(Of Object)
    Public IsData As Boolean
End Class

' The preview: the report's text with its pictures below, and the buttons PreviewSettings allows.
Friend Class PreviewForm
    Inherits Form

    Public Sub New(ByVal rpt As Report)
        Dim st As PreviewSettings = EnvironmentSettings.Preview
        Text = Utils.Res.Get("Preview") & " - " & Path.GetFileName(rpt.FileName)
        ShowInTaskbar = st.ShowInTaskbar
        StartPosition = FormStartPosition.CenterScreen
        Size = New Size(900, 700)
        Dim tb As New TextBox With {.Multiline = True, .ReadOnly = True, .WordWrap = False, .ScrollBars = ScrollBars.Both,
            .Dock = DockStyle.Fill, .BackColor = Color.White, .Font = New Font(FontFamily.GenericMonospace, 10)}
        Dim pics As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .AutoSize = True}
        Dim lines As New List(Of String)
        For Each it As Object In rpt.PrintItems()
            If TypeOf it Is Image Then
                pics.Controls.Add(New PictureBox With {.Image = it, .SizeMode = PictureBoxSizeMode.AutoSize})
            Else
                lines.Add(it)
            End If
        Next
        tb.Text = String.Join(vbCrLf, lines)
        AddHandler Shown, Sub() tb.Select(0, 0)
        Dim bar As New ToolStrip With {.Dock = DockStyle.Top}
        If (st.Buttons And PreviewButtons.Print) <> 0 Then
            bar.Items.Add(Utils.Res.Get("Preview,Print"), Nothing,
                Sub()
                    Try
                        rpt.Print()
                    Catch ex As Exception
                        MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End Try
                End Sub)
        End If
        If (st.Buttons And PreviewButtons.Close) <> 0 Then bar.Items.Add(Utils.Res.Get("Preview,Close"), Nothing, Sub() Close())
        Controls.Add(tb)
        Controls.Add(pics)
        Controls.Add(bar)
    End Sub
End Class

Public Class PrintSettings
    Public Property ShowDialog As Boolean = True
End Class

''' <summary>The preview settings are shared by every report, as the code sets them on a new instance.</summary>
Public Class EnvironmentSettings
    Friend Shared ReadOnly Preview As New PreviewSettings()

    Public ReadOnly Property PreviewSettings As PreviewSettings
        Get
            Return Preview
        End Get
    End Property
End Class

Public Class PreviewSettings
    Public Property Buttons As PreviewButtons = PreviewButtons.Print Or PreviewButtons.Close
    Public Property ShowInTaskbar As Boolean
End Class

' Only Print and Close have a button in this window: it shows one text, with nothing to page, zoom or save.
<Flags>
Public Enum PreviewButtons
    Print = 1
    Save = 2
    Navigator = 4
    Zoom = 8
    PageSetup = 16
    Close = 32
End Enum
