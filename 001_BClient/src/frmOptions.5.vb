Partial Public Class frmOptions

    Public Sub SetDelDays()
    End Sub

    Private Sub BuildKeys(ByVal isSignKeys As Boolean)
    End Sub

    Private Sub fillBoxes(ByVal sKeyPath As String)
    End Sub

    Private Sub findDocBoxes(ByVal sPath As String)
    End Sub

    Private Sub MoveKeysDocFromBox(ByVal sKey As String, ByVal isDoc As Boolean, ByVal sPath As String)
    End Sub

    Private Sub FillListSign()
    End Sub
End Class
