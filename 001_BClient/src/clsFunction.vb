''' <summary>
''' One function of the main window (documents, accounts, messages, events): its list object
''' (FuncObject), edit form, list columns and popup menu. A popup item's Tag is the command that
''' the main window hands to CFunctions.ExecuteCommand.
''' </summary>
Public Class clsFunction
    Public key As ClientCommonFunctions
    Public Caption As String = ""
    Public ToolTipText As String = ""
    Public CmdIndex As Short
    Public No As Short
    Public whelpid As Short
    Public FuncObject As Object
    Public FuncForm As Form
    Public ListFields As colListField
    Public PopupMenu As ContextMenuStrip
    Public SelectedObject As Object
    Public SelectedIndex As Integer = -1
    Private mView As frmStart

    Public Sub setfView(ByVal f As frmStart)
        mView = f
    End Sub

    Public Sub AddPopUpItem(ByVal sText As String, ByVal CommandNo As Short)
        If sText = "-" Then
            PopupMenu.Items.Add(New ToolStripSeparator With {.Tag = CommandNo})
        Else
            Dim mi As New ToolStripMenuItem(sText) With {.Tag = CommandNo}
            AddHandler mi.Click, AddressOf PopUpItem_Click
            PopupMenu.Items.Add(mi)
        End If
    End Sub

    Private Sub PopUpItem_Click(ByVal sender As Object, ByVal e As EventArgs)
        If Not mView Is Nothing Then mView.DoCommand(CShort(CType(sender, ToolStripItem).Tag))
    End Sub

    ''' <summary>
    ''' One column for each selected field, in the order SetListItem fills them.
    ''' </summary>
    Public Sub SetHeaders(ByVal cols As ListView.ColumnHeaderCollection)
        cols.Clear()
        If ListFields Is Nothing Then Exit Sub
        For i As Integer = 1 To ListFields.Count
            Dim lf As clsListField = ListFields.Item(i)
            If lf.Selected Then cols.Add(lf.Name, lf.width, lf.Alignment)
        Next
    End Sub

    Public Function SetStatusBar() As String
        Try
            Return FuncObject.StatusLine()
        Catch ex As MissingMemberException
            Return Caption & ": " & FuncObject.Count
        End Try
    End Function
End Class
