' Stores list-view column settings as records and sorts list-view rows by one column. clsListField
' moves one column's settings to and from a database row or a dictionary keyed by short field
' names. ListViewItemComparer orders ListViewItems by the text of one subitem, parsed according to
' a column type, and reverses the result when the owning ListView sorts descending.
Imports System.Data.Common


Public Class clsListField
    Public Name As String
    Public fName As String
    Public Index As Integer
    Public Alignment As HorizontalAlignment
    Public TypeData As LVItemTypes
    Public width As Int16
    Public Selected As Boolean
    Public AttribIndex As Int16

    ''' <summary>
    ''' Unparsable numbers become 0 because TryParse writes 0 on failure; for example, an 'ali' of
    ''' 'x' gives Alignment 0 (Left). Any exception, such as a missing column, is reported through
    ''' MSGError and returns False. Otherwise the result is True only when the name is non-empty.
    ''' </summary>
    Public Function FromFields(ByRef Fields As DbDataReader) As Boolean
        Try
            Name = "" & Fields("Nam")
            fName = "" & Fields("fna")
            Int16.TryParse(Fields("wid"), width)
            Int16.TryParse(Fields("att"), AttribIndex)
            Selected = db.getFldBoolean(Fields("sel"))
            Dim sAlign As String = Fields("ali"), IAlign As Int16 = Alignment
            Int16.TryParse(sAlign, IAlign)
            Alignment = IAlign

            Dim s As String = Fields("typ"), i As Integer = TypeData
            Integer.TryParse(s, i)
            TypeData = i
            Return Len(Name) > 0
        Catch ex As Exception
            MSGError(Reflection.MethodBase.GetCurrentMethod.ToString & " - " & ex.Message, "", False)
            Return False
        End Try
    End Function
    Public Function ToFields() As Dictionary(Of String, Object)
        ToFields = New Dictionary(Of String, Object)

        ' The keys match those FromFields reads, plus 'ind', which FromFields does not read back.
        ToFields.Add("Nam", Name)
        ToFields.Add("fna", fName)
        ToFields.Add("ind", Index)
        ToFields.Add("ali", CInt(Alignment))
        ToFields.Add("typ", CInt(TypeData))
        ToFields.Add("wid", width)
        ToFields.Add("sel", Selected)
        ToFields.Add("att", AttribIndex)
    End Function
End Class

Public Class ListViewItemComparer
    Implements IComparer
    Private col As Integer = 0
    Private compare_type As Int16

    Public Sub New()
        col = 0
    End Sub
    Public Sub New(ByVal column As Integer, itype As Int16)
        col = column
        compare_type = itype
    End Sub
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        Dim iReturn As Integer
        Dim item1 As ListViewItem = CType(x, ListViewItem)
        Dim item2 As ListViewItem = CType(y, ListViewItem)
        Try
            Dim condition1 As Boolean = item1.SubItems.Count > col
            Dim condition2 As Boolean = item2.SubItems.Count > col

            ' When only one item has the column, that item counts as larger, so rows lacking the
            ' column come first in ascending order. A compare type not listed leaves the result 0.
            If condition1 And condition2 Then
                Select Case compare_type
                    Case LVITEM_TYPES.LVIT_STRING : iReturn = String.Compare(item1.SubItems(col).Text, item2.SubItems(col).Text)
                    Case LVITEM_TYPES.LVIT_INT : iReturn = compareInteger(item1.SubItems(col).Text, item2.SubItems(col).Text)
                    Case LVITEM_TYPES.LVIT_DECIMAL : iReturn = compareDecimal(item1.SubItems(col).Text, item2.SubItems(col).Text)
                    Case LVITEM_TYPES.LVIT_DATETIME : iReturn = compareDate(item1.SubItems(col).Text, item2.SubItems(col).Text)
                End Select
            Else
                iReturn = IIf(condition1 = condition2, 0, IIf(condition1, 1, -1))
            End If
            ' The sort direction comes from the items' ListView, so the comparer holds no order of
            ' its own.
            Return IIf(item1.ListView.Sorting = SortOrder.Descending, -iReturn, iReturn)
        Catch ex As Exception
            ' Any exception, such as an item not placed in a ListView, makes the pair compare
            ' equal.
            Return 0
        End Try
    End Function
    Private Function compareInteger(stext1 As String, stext2 As String) As Integer
        ' Empty text sorts before any value. If either non-empty text fails to parse, the pair
        ' compares equal.
        If stext1.Length = 0 AndAlso stext2.Length = 0 Then
            Return 0
        ElseIf stext1.Length = 0 Then
            Return -1
        ElseIf stext2.Length = 0 Then
            Return 1
        End If
        Dim ibuf1 As Integer, ibuf2 As Integer, fok As Boolean
        fok = Integer.TryParse(stext1, ibuf1) AndAlso Integer.TryParse(stext2, ibuf2)
        If fok Then
            Return ibuf1.CompareTo(ibuf2)
        Else
            Return 0
        End If
    End Function
    Private Function compareDecimal(stext1 As String, stext2 As String) As Integer
        If stext1.Length = 0 AndAlso stext2.Length = 0 Then
            Return 0
        ElseIf stext1.Length = 0 Then
            Return -1
        ElseIf stext2.Length = 0 Then
            Return 1
        End If
        Dim ibuf1 As Decimal, ibuf2 As Decimal, fok As Boolean, val1 As Double

        ' Val reads only the leading number, with '.' as separator, so '12.5 t' gives 12.5 and
        ' 'abc' gives 0. The Double then passes through its string form into a Decimal for
        ' comparison.
        val1 = Val(stext1)
        fok = Decimal.TryParse(val1.ToString(), ibuf1)
        If fok Then
            If Decimal.TryParse(Val(stext2).ToString(), ibuf2) Then
                Return Decimal.Compare(ibuf1, ibuf2)
            End If
        End If
        Return 0
    End Function
    Private Function compareDate(stext1 As String, stext2 As String) As Integer
        If stext1.Length = 0 AndAlso stext2.Length = 0 Then
            Return 0
        ElseIf stext1.Length = 0 Then
            Return -1
        ElseIf stext2.Length = 0 Then
            Return 1
        End If
        Dim ibuf1 As Date, ibuf2 As Date
        ' Dates are parsed with the current culture; if either fails, the pair counts as equal.
        If Date.TryParse(stext1, ibuf1) Then
            If Date.TryParse(stext2, ibuf2) Then
                Return DateTime.Compare(ibuf1, ibuf2)
            End If
        End If
        Return 0
    End Function

End Class
