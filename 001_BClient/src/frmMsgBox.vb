Public Class frmMsgBox

    Private result As Boolean = False

    Public ReadOnly Property ReturnCode() As String
        Get
            Return result
        End Get
    End Property

    Public Property Showtext() As String
        Get
            Return txt.Text
        End Get
        Set(ByVal value As String)
            If Len(value) > 0 Then
                txt.Text = value
            End If
        End Set
    End Property

    Private Sub IsClose()
        Call SaveFormSetting(Me, False)
        Me.Close()
    End Sub

    Private Sub cmdExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExit.Click
        Call IsClose()
    End Sub

    Private Sub cmdPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrint.Click
        If cmdPrint.Text.StartsWith("Печ") Then
            Dim a As New clsReport()
            a.Print(Showtext, "", False)
            a = Nothing
        End If
        result = True
        IsClose()
    End Sub

    Private Sub frmMsgBox_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Call RestoreFormSetting(Me, False)
    End Sub
End Class
