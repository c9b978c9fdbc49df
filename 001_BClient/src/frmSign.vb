''' <summary>
''' Choosing the signer's key for an additional signature on a document or for its removal.
''' </summary>
Public Class frmSign
    Private mKeys As clsKeysCollection
    Private mSelected As clsKey = Nothing

    Public ReadOnly Property SelectedKey() As clsKey
        Get
            Return mSelected
        End Get
    End Property

    ''' <summary>
    ''' The signers' keys not yet among the document's signatures.
    ''' </summary>
    Public Sub GetKey4AddSign(ByVal sSign As String)
        Text = "Добавить " & L_PODP & "ь"
        GetKeyCollection(clsKeysCollection.GetKeys4AddSign(sSign))
    End Sub

    ''' <summary>
    ''' The keys whose signatures the document carries.
    ''' </summary>
    Public Sub GetKey4DelSign(ByVal sSign As String)
        Text = "Снять " & L_PODP & "ь"
        GetKeyCollection(clsKeysCollection.GetKey4DelSign(sSign))
    End Sub

    Public Sub GetKeyCollection(ByVal keys As clsKeysCollection)
        mKeys = keys
        mSelected = Nothing
        lvKeys.Items.Clear()
        For Each k As clsKey In mKeys
            lvKeys.Items.Add(New ListViewItem(New String() {k.OwnerGetFIO(), k.idKey}))
        Next
        If lvKeys.Items.Count = 0 Then
            MessageBox.Show("Нет " & L_KEY & "ей для выбора", Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        lvKeys.Items(0).Selected = True
        If ShowDialog() = DialogResult.OK AndAlso lvKeys.SelectedIndices.Count > 0 Then mSelected = mKeys(lvKeys.SelectedIndices(0))
    End Sub

    Private Sub lvKeys_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles lvKeys.DoubleClick
        DialogResult = DialogResult.OK
    End Sub
End Class
