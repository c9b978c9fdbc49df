''' <summary>
''' Last-in, first-out stack of strings: Push appends at the end and Pop removes the newest item.
''' Pop on an empty stack returns an empty string.
''' </summary>
Public Class colQue
    Private queTxt As List(Of String) = New List(Of String)
    Public ReadOnly Property Count() As Integer
        Get
            Count = queTxt.Count
        End Get
    End Property
    Public Sub Push(ByVal stext As String)
        queTxt.Add(stext)
    End Sub
    Public Function Pop() As String
        Dim cnt As Integer = queTxt.Count
        Pop = ""
        If cnt > 0 Then
            Pop = queTxt(cnt - 1)
            queTxt.RemoveAt(cnt - 1)
        End If
    End Function
End Class
