' Shows the local bank directory in a ListView, where the user can search it, delete banks
' together with their linked counterparties, send bank request messages or synchronize selected
' banks. FillData switches between read-only mode (a positive client id) and editable mode, sets
' up the controls and reloads the list. Double-click or Enter stores the chosen bank id in idBank,
' and GetSelected resolves that id through the collection key "k" plus the id. Deletion needs
' mnu_Delete_Click to fill delBanks before DeleteBanks reads it. Option Compare Text makes the <>
' string comparisons here case-insensitive.
Option Compare Text

Public Class frmBank

    ''' <summary>
    ''' Bank collection keyed as "k" plus the bank id, and the source of the ListView rows.
    ''' </summary>
    Private cbanks As New colBank
    ''' <summary>
    ''' Zero means nothing is chosen, and GetSelected returns Nothing for any value below 1.
    ''' </summary>
    Private idBank As Integer = 0
    ''' <summary>
    ''' Bank ids copied from the selection by mnu_Delete_Click, then read by DeleteBanks.
    ''' </summary>
    Private delBanks() As Integer = {}

    ''' <summary>
    ''' In read-only mode, Enter or double-click closes the form instead of showing details, and
    ''' delete and request-all are disabled.
    ''' </summary>
    Private isReadOnly As Boolean = True

    ''' <summary>
    ''' For example, idBank 15 looks up key "k15".
    ''' </summary>
    Public Function GetSelected() As clsBank
        If idBank < 1 Then
            Return Nothing
        Else
            Return cbanks.Item("k" + idBank.ToString)
        End If
    End Function

    ''' <summary>
    ''' A positive idclient gives read-only mode, and the default 0 gives editable mode. The list is
    ''' refilled with an empty filter, and the count of loaded rows goes into the title.
    ''' </summary>
    Public Sub FillData(Optional ByVal idclient As Integer = 0)
        isReadOnly = idclient > 0
        ConfigContrl()
        cbanks.FillListView(lvBanks, "")
        Me.Text = "Локальный справочник банков. Всего записей - " + Me.lvBanks.Items.Count.ToString
        txSearch.Focus()
    End Sub

    ''' <summary>
    ''' Reruns the refresh handler, so the current mode and search text are kept.
    ''' </summary>
    Public Sub f_update()
        mnu_refresh_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' When isSleep is True the confirmation is skipped. mnu_Delete_Click passes True only when it
    ''' is called with a Nothing sender.
    ''' </summary>
    Private Sub DeleteBanks(Optional ByVal isSleep As Boolean = False)
        Dim isDel As Boolean = isSleep
        If Not isSleep Then
            isDel = (Windows.Forms.DialogResult.Yes = MessageBox.Show("Удалить выделенные " + L_BANK + "и из списка ?", "Уверены", MessageBoxButtons.YesNo, MessageBoxIcon.Question))
        End If

        If isDel Then
            Dim idbanks As String = ""
            Dim q2 As String = Nothing
            ' Builds a comma-separated id list, for example "3,7". Ids missing from the collection
            ' and the bank with the fixed BIC are left out, so that bank is never deleted here.
            For i As Integer = 0 To delBanks.Length - 1
                Dim bank As clsBank = cbanks.Item("k" + delBanks(i).ToString)
                If Not IsNothing(bank) AndAlso (bank.BIC <> "045773756") Then
                    If i > 0 And idbanks.Length > 0 Then idbanks += ","
                    idbanks += bank.IDBank.ToString
                End If
            Next
            ' If nothing is left to delete, the method returns without reloading the list.
            If idbanks.Length = 0 Then Return

            ' Counterparties tied to these banks are counted first. If there are any, every answer
            ' except Yes abandons the whole deletion, and on Yes they are removed before the
            ' banks.
            Dim corrcount As Integer = clsCorr.GetCorrsCountByBankList(idbanks)
            If corrcount > 0 Then
                If MessageBox.Show("Будут удалены контрагенты, связанные с выбранными банками: " + corrcount.ToString + vbNewLine + "Продолжить?", "Удаление", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question) <> System.Windows.Forms.DialogResult.Yes Then Return
                clsCorr.DelCorrsByBankList(idbanks)
            End If

            ' The IN clause is built from numeric IDBank values taken from the collection.
            q2 = "delete from bank"
            q2 += " where bankid in (" + idbanks + ")"
            db.dbExec(q2)

            ' Called without an argument, so the list reloads in editable mode.
            FillData()
        End If
    End Sub

    ''' <summary>
    ''' Finds the first item whose text or subitem text starts with the search text, then scrolls it
    ''' to the top and selects it. The previous selection is cleared even when nothing matches.
    ''' </summary>
    Private Function FindBank() As Boolean
        If lvBanks.Items.Count = 0 Or txSearch.Text.Trim.Length = 0 Then Exit Function

        Dim fi As ListViewItem = lvBanks.FindItemWithText(txSearch.Text, True, 0, True)
        lvBanks.SelectedItems.Clear()
        If Not IsNothing(fi) Then
            lvBanks.TopItem = fi
            fi.Selected = True
            fi.Focused = True
        End If
    End Function

    ''' <summary>
    ''' Sends a message of type "Б" whose text is the search box text plus "|||}". It goes through
    ''' the shared message collection with a new frmMessage and returns True only when Create
    ''' reports GB_SE_SAVE.
    ''' </summary>
    Private Function SendReqBank() As Boolean
        Dim fl As Boolean = False
        Dim m As New clsMessage
        Dim mf As New frmMessage

        m.MessageType = "Б"
        m.Text = txSearch.Text + "|||}"

        Dim cm As colMessage = CFunctions(ClientCommonFunctions.funMess).FuncObject
        If cm.Create(mf, m, Nothing) = G_STATUS_EDIT.GB_SE_SAVE Then fl = True

        mf = Nothing
        cm = Nothing
        m = Nothing

        Return fl
    End Function

    'запросить все банки по нашему справочнику
    Private Function SendReqBank_All() As Boolean
        Dim fl As Boolean = False
        Dim m As New clsMessage
        Dim mf As frmMessage = Nothing

        m.MessageType = "Б"
        m.Text = "*|||}"

        Dim cm As colMessage = CFunctions(ClientCommonFunctions.funMess).FuncObject
        If cm.Create(mf, m, Nothing) = G_STATUS_EDIT.GB_SE_SAVE Then fl = True

        mf = Nothing
        cm = Nothing
        m = Nothing

        Return fl
    End Function

    ''' <summary>
    ''' Takes the tag of the first selected item as idBank. TryParse sets 0 on failure, and with no
    ''' selection the previous id stays. In editable mode a details box is shown only when the bank
    ''' has a BIC, while read-only mode closes the form so the caller can read GetSelected.
    ''' </summary>
    Private Sub IsExit()

        If lvBanks.SelectedItems.Count > 0 Then
            Int32.TryParse(lvBanks.SelectedItems(0).Tag.ToString, idBank)
        End If

        If Not isReadOnly Then
            Dim b As clsBank = GetSelected()
            If b Is Nothing Then Return
            Dim str As String = b.BIC

            If Not String.IsNullOrEmpty(str) Then
                str = "БИК          = " + str + vbNewLine + vbNewLine
                str += "Наименование = " + b.Name + vbNewLine + vbNewLine
                str += "КоррСчет     = " + b.KSCH + vbNewLine + vbNewLine
                str += "Город        = " + b.City + vbNewLine + vbNewLine
                str += "id           = " + b.IDBank.ToString
                ShowText(str, "Информация о Банке", False, "Печать", "Закрыть")
            End If
        Else
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' The exit button is visible only in editable mode.
    ''' </summary>
    Private Sub ConfigContrl()
        mnu_Delete.Enabled = Not isReadOnly
        btnRequestAll.Enabled = Not isReadOnly
        btnExit.Visible = Not isReadOnly
    End Sub

    ''' <summary>
    ''' Each selected bank, except the fixed BIC, is sent through SendFindBankMessage. On success
    ''' its name gets the collection prefix and it is saved. countErr counts consecutive failures:
    ''' from the third one on, the user is asked whether to cancel, and Yes leaves without
    ''' StartSeans. If nothing is selected and the directory is empty, one lookup for the fixed BIC
    ''' is sent. StartSeans runs when at least one send succeeded, even after an exception.
    ''' </summary>
    Private Sub GoSync()
        Dim bank As New clsBank
        Dim i As Integer
        Dim k As Integer = 0
        Dim countErr As Integer = 0

        ' The wait cursor and the disabled menu items are restored in Finally on every exit path.
        Cursor.Current = Cursors.WaitCursor
        mnu_sync.Enabled = False
        btnRequestAll.Enabled = False
        Try
            If lvBanks.SelectedItems.Count > 0 Then
                Dim li As ListViewItem
                For i = 0 To lvBanks.SelectedItems.Count - 1
                    li = lvBanks.SelectedItems.Item(i)
                    bank = cbanks.GetBankFromListView(li)

                    If bank.BIC.StartsWith("045773756") Then Continue For

                    If SendFindBankMessage(bank, True) Then
                        bank.Name = cbanks.getPrefix + bank.Name
                        bank.ToDB(False)
                        k += 1
                        countErr = 0
                    Else
                        countErr += 1
                        If countErr > 2 Then
                            If DialogResult.Yes = MessageBox.Show("Отменить операцию ?", "Внимание слишком много ошибок !", MessageBoxButtons.YesNo, MessageBoxIcon.Question) Then
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            ElseIf cbanks.Count = 0 Then
                ' наша база пустая
                bank.BIC = "045773756"
                If SendFindBankMessage(bank, False) Then k += 1
            End If

            If k > 0 Then
                k = 0
                StartSeans()
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Ошибка", MessageBoxButtons.OK, MessageBoxIcon.Error)
            If k > 0 Then StartSeans()
        Finally
            Cursor.Current = Cursors.Default
            mnu_sync.Enabled = True
            btnRequestAll.Enabled = Not isReadOnly
        End Try
    End Sub


    ''' <summary>
    ''' The column Tag must parse as a Short type code for ListViewItemComparer, so a column without
    ''' one is not sortable. Each click flips the order between ascending and descending.
    ''' </summary>
    Private Sub lvBanks_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvBanks.ColumnClick
        Dim colTypes As Short
        If Int16.TryParse(DirectCast(sender, ListView).Columns(e.Column).Tag.ToString, colTypes) Then
            lvBanks.ListViewItemSorter = New ListViewItemComparer(e.Column, colTypes)
            lvBanks.Sorting = IIf(lvBanks.Sorting = SortOrder.Ascending, SortOrder.Descending, SortOrder.Ascending)
            lvBanks.BeginUpdate()
            Application.DoEvents()
            lvBanks.Sort()
            lvBanks.EndUpdate()
        End If
    End Sub

    Private Sub lvBanks_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvBanks.DoubleClick
        IsExit()
    End Sub

    Private Sub mnu_Delete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_Delete.Click
        Try
            If lvBanks.SelectedItems.Count > 0 Then
                ReDim delBanks(lvBanks.SelectedItems.Count)
                Dim i As Integer
                For i = 0 To lvBanks.SelectedItems.Count - 1
                    ' Each item Tag holds the bank id.
                    delBanks(i) = lvBanks.SelectedItems(i).Tag
                Next
                ' A Nothing sender deletes without asking for confirmation.
                DeleteBanks(sender Is Nothing)
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Ошибка", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub mnu_refresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_refresh.Click
        ' In read-only mode the current client id is passed again, so the mode is kept, and then
        ' the search is applied again.
        FillData(If(isReadOnly, ClientUS.idClient, 0))
        FindBank()
    End Sub

    ''' <summary>
    ''' Shared by the search box and the list, so Enter (character 13) in either one acts like a
    ''' double-click.
    ''' </summary>
    Private Sub txSearch_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txSearch.KeyPress, lvBanks.KeyPress
        If e.KeyChar = Chr(13) Then IsExit()
    End Sub

    Private Sub txSearch_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txSearch.TextChanged
        ' The search runs again after each change of the text.
        FindBank()
    End Sub

    Private Sub btnRequest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRequest.Click
        ' The result is not used, and the request carries the current search text.
        If SendReqBank() Then

        End If
    End Sub

    Private Sub mnu_sync_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_sync.Click
        GoSync()
    End Sub

    Private Sub frmBank_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        SaveFormSetting(Me, False)
    End Sub

    Private Sub frmBank_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        RestoreFormSetting(Me, False)
    End Sub

    Private Sub btnRequestAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRequestAll.Click
        ' The default button is Cancel (Button3), so pressing Enter alone does not start a full
        ' update.
        If Windows.Forms.DialogResult.Yes = MessageBox.Show("Вы действительно хотите обновить ВСЕ банки?", "Внимание!", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button3) Then
            SendReqBank_All()
        End If
    End Sub
End Class
