' Shows the counterparty directory from the corresp table in a list view, lets the user filter it,
' and returns a picked record to the caller through GetSelected. FillList queries the table and
' writes each record into a row, and getCorr later rebuilds the shared m_corr buffer from that
' row's cells, so both must agree on column order. Bank details come from the cbanks cache, which
' the Load handler fills before any row can be selected. Keystrokes in the list build the search
' text, and each change refills or searches the list. Aliases are edited in place, and rows can be
' deleted or exported to and imported from a pipe-delimited text file.
Imports System.Data.Common

Public Class frmCorr
    ''' <summary>
    ''' Base name, without extension, of the export and import file under pathData.
    ''' </summary>
    Private CORRESP_FILE_NAME As String = "agents"
    ''' <summary>
    ''' Greater than zero only after getCorr has read a row without error; GetSelected uses it to
    ''' tell whether a record was picked.
    ''' </summary>
    Private m_idCorr As Integer = 0
    ''' <summary>
    ''' Shared buffer that every getCorr call overwrites, including the calls made while deleting
    ''' and exporting.
    ''' </summary>
    Private m_corr As New clsCorr()
    ''' <summary>
    ''' Copy of the record taken when alias editing starts, so later selection changes do not alter
    ''' which row IsStopAlias updates.
    ''' </summary>
    Private m_corrA As New clsCorr()
    Private m_li As New ListViewItem
    Private m_isReadOnly As Boolean = True
    ''' <summary>
    ''' Set by KeyDown for keys it has already handled, so the KeyPress of the same keystroke does
    ''' not add that character to the search text.
    ''' </summary>
    Private m_isCheckKey As Boolean = False
    Private cbanks As New colBank
    ''' <summary>
    ''' When mode is False, Enter or a double-click captures the selection and closes the form,
    ''' making it work as a picker; when True, the form stays open.
    ''' </summary>
    Public Sub SetReadOnlyMode(ByVal mode As Boolean)
        m_isReadOnly = mode
        btnExit.Visible = m_isReadOnly
    End Sub
    ''' <summary>
    ''' An empty likeText lists all rows. "7701/" matches INN starting with 7701, "/7701" matches
    ''' KPP starting with 7701, and any other text matches names containing it. Quotes are doubled
    ''' before being placed in the SQL.
    ''' </summary>
    Public Sub FillList(Optional ByVal likeText As String = "")
        Dim li As New ListViewItem
        Dim dr As DbDataReader
        Dim cc As clsCorr, i As Short
        Dim txtColumn As String
        If li.ListView IsNot Nothing Then li.ListView.BeginUpdate()
        If Len(likeText) > 0 Then
            likeText = Replace(likeText, "'", "''")
            Dim sSql As String = "select * from corresp where "
            If Strings.Right(likeText, 1) = "/" Then
                dr = db.dbSelect(sSql & "corrinn like '" & Strings.Left(likeText, Len(likeText) - 1) & "%' order by corrsch", True)
            ElseIf Strings.Left(likeText, 1) = "/" Then
                dr = db.dbSelect(sSql & "corrkpp like '" & Mid(likeText, 2) & "%' order by corrsch", True)
            Else
                dr = db.dbSelect(sSql & "corrname like '%" & likeText & "%' order by corrsch", True)
            End If
        Else
            dr = db.dbSelect("select * from corresp order by corrsch", True)
        End If

        Me.lvCorr.Items.Clear()
        If Not dr.IsClosed Then
            If dr.HasRows Then

                While dr.Read
                    cc = New clsCorr
                    ' Rows that FromFieldsWithoutBank rejects are skipped. The Tag keeps the id
                    ' and the last cell keeps the bank id as text, and getCorr parses both back.
                    If cc.FromFieldsWithoutBank(dr, True) Then
                        li = lvCorr.Items.Add(cc.RSCH)
                        li.Tag = cc.IDCorr
                        li.SubItems.Add(cc._alias)
                        li.SubItems.Add(cc.Name)
                        li.SubItems.Add(cc.INN)
                        li.SubItems.Add(cc.KPP)
                        li.SubItems.Add(cc.Bank.IDBank.ToString)
                    End If
                End While

                ' Column types are judged from the last row added. lvCorr_ColumnClick sorts a column
                ' only if its Tag parses as a Short.
                For i = 0 To lvCorr.Columns.Count - 1
                    txtColumn = IIf(i = 0, li.Text, li.SubItems(i).Text)
                    SetTypeColumn(lvCorr.Columns(i), txtColumn)
                Next
            End If
        End If
        ' The title shows how many rows were actually added, not how many the query returned.
        Me.Text = "Справочник контрагентов. Всего записей - " & lvCorr.Items.Count.ToString
        lbBank.Text = ""
        If li.ListView IsNot Nothing Then li.ListView.EndUpdate()
    End Sub
    Public Function GetSelected() As clsCorr
        If m_idCorr < 1 Then
            Return Nothing
        Else
            Return m_corr
        End If
    End Function
    Private Sub IsExit(Optional ByVal noSelect As Boolean = False)
        If noSelect = False Then
            IsSelect()
        End If
        If m_isReadOnly = False Then
            SaveFormSetting(Me, False)
            Me.Close()
        End If
    End Sub
    Private Function IsSelect(Optional ByVal idx As Int32 = 0) As Boolean
        If lvCorr.SelectedItems.Count < 1 Then
            Return False
        Else
            ' idx indexes the selected items, so IsDelete can walk each selected row in turn.
            Return getCorr(lvCorr.SelectedItems(idx))
        End If
    End Function
    ''' <summary>
    ''' Cells are read by position: 0 is the account, 1 the alias, 2 the name, 3 INN, 4 KPP and 5
    ''' the bank id. A parse failure resets m_idCorr to 0 and returns False.
    ''' </summary>
    Private Function getCorr(ByVal li As ListViewItem) As Boolean
        Dim bankId As Integer = 0
        Try
            getCorr = False
            m_corr.IDCorr = Integer.Parse(li.Tag.ToString)
            m_corr.RSCH = li.Text
            m_corr._alias = li.SubItems(1).Text
            m_corr.Name = li.SubItems(2).Text
            m_corr.INN = li.SubItems(3).Text
            m_corr.KPP = li.SubItems(4).Text
            bankId = Integer.Parse(li.SubItems(5).Text)
            FindBank(m_corr, bankId)
            m_idCorr = m_corr.IDCorr
            getCorr = True
        Catch ex As Exception
            m_idCorr = 0
        End Try
    End Function
    ''' <summary>
    ''' Every selected row is parsed again. Its id is added only if parsing succeeds, so ids 5 and 9
    ''' give "delete from corresp where corrid in (5,9)". The list is reloaded afterwards.
    ''' </summary>
    Private Function IsDelete() As Boolean
        Dim sSql As String
        Dim sField As String
        Dim sId As String
        IsDelete = False
        If lvCorr.SelectedItems.Count < 1 Then Exit Function
        If MessageBox.Show("Удалить выбранных контрагентов из списка ?", "Уверены", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then Exit Function
        sSql = "delete from corresp"
        sField = " where corrid in ("
        sId = ""
        For i As Integer = 0 To lvCorr.SelectedItems.Count - 1
            If IsSelect(i) Then
                ' The comma goes in only when an id already exists, so a row that fails to parse
                ' leaves no stray separator.
                If i > 0 And sId.Length > 0 Then sId = sId & ","
                sId = sId & m_idCorr.ToString
            End If
        Next
        If sId.Length = 0 Then Exit Function
        sSql = sSql & sField & sId & ")"
        db.dbExec(sSql)
        FillList()
    End Function
    Private Function IsSave() As Boolean
        Dim fName As String = pathData & CORRESP_FILE_NAME
        Dim fExt As String = ".TXT"
        Dim delim As String = "|"
        Dim txtSave As String = ""
        Dim i As Integer
        Dim di As Date
        IsSave = False
        ' Each exported line holds bank BIC, bank account, bank name, city, account, name, INN,
        ' KPP and alias, each followed by "|".
        For i = 0 To lvCorr.Items.Count - 1
            If getCorr(lvCorr.Items(i)) Then
                txtSave = txtSave & m_corr.Bank.BIC & delim & m_corr.Bank.KSCH & delim & m_corr.Bank.Name & delim & m_corr.Bank.City & delim _
                & m_corr.RSCH & delim & m_corr.Name & delim & m_corr.INN & delim & m_corr.KPP & delim & m_corr._alias & delim & vbCrLf
            End If
        Next
        If txtSave.Trim.Length < 1 Then Exit Function
        di = Now
        ' Before the new file is written, the existing one is moved to a name with the current
        ' short date added as a suffix.
        MoveFile(fName & fExt, fName & "_" & di.ToShortDateString & fExt, True)
        If SaveTextToFile(txtSave, fName & fExt) Then
            ' The count shown is the total rows in the list, including any that getCorr skipped.
            MessageBox.Show("Список из " & lvCorr.Items.Count.ToString & " контрагентов сохранен в файл " & CORRESP_FILE_NAME & fExt, "Выгрузка списка", MessageBoxButtons.OK, MessageBoxIcon.Information)
            IsSave = True
        End If
    End Function
    Private Function IsLoad(ByVal noSearch As Boolean) As Boolean
        Dim fFile As String = pathData & CORRESP_FILE_NAME
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ' LoadAgents gets the base path without an extension, and the wait cursor stays on while
        ' it runs.
        IsLoad = LoadAgents(fFile)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Function
    Private Function IsLoad() As Boolean
        Return False
    End Function
    Private Function IsSearch() As Boolean
        Dim li As ListViewItem
        IsSearch = False
        Try
            If lvCorr.Items.Count < 1 Or txSearch.Text.Length < 1 Then Exit Function
            ' The search is a prefix match over each row's text and all its cells, starting from
            ' the first row. On success the list scrolls to the match and selects only that row.
            li = lvCorr.FindItemWithText(txSearch.Text, True, 0, True)
            lvCorr.SelectedItems.Clear()
            If Not li Is Nothing Then
                lvCorr.TopItem = li
                li.Selected = True
                li.Focused = True
                IsSearch = True
            End If
        Catch ex As Exception
        End Try
    End Function
    Private Function LoadBanks() As Boolean
        LoadBanks = cbanks.GetFromDB("")
    End Function
    ''' <summary>
    ''' Returns True only when the bank is found in the cache and has a non-empty name. A bank id
    ''' not in the cache resets the record's bank from an empty clsBank.
    ''' </summary>
    Private Function FindBank(ByRef ccorr As clsCorr, ByVal bankId As Integer) As Boolean
        Dim cbank As clsBank = cbanks.GetBank(bankId)
        FindBank = False
        If cbank Is Nothing Then
            ccorr.Bank.FromBank(New clsBank)
            Exit Function
        End If
        ccorr.Bank.FromBank(cbank)
        Return cbank.GetBankName.Length > 0
    End Function
    ''' <summary>
    ''' Works only with exactly one selected row. The editor box is placed over the alias column,
    ''' using the first column's width as its left edge and the row's Y position.
    ''' </summary>
    Private Function IsStartAlias() As Boolean
        Dim y As Integer
        Dim x As Integer
        IsStartAlias = False
        If Me.lvCorr.SelectedItems.Count = 0 Or Me.lvCorr.SelectedItems.Count > 1 Then Exit Function
        m_li = Me.lvCorr.SelectedItems(0)
        x = lvCorr.Columns(0).Width
        y = m_li.Position.Y
        getCorr(m_li)
        m_corrA.FromCorr(m_corr)
        txtAlias.Location = New Point(x, y)
        txtAlias.Width = lvCorr.Columns(1).Width
        txtAlias.Text = m_li.SubItems(1).Text
        txtAlias.Visible = True
        txtAlias.BringToFront()
        txtAlias.Focus()
        ' Clearing CancelButton lets Esc reach txtAlias_KeyPress instead of triggering btnExit.
        Me.CancelButton = Nothing
    End Function
    ''' <summary>
    ''' Without doSave, this only hides the editor. With doSave, a non-empty alias is written only
    ''' if no other record already has it. An empty alias is written only when the old one was not
    ''' empty, which clears it.
    ''' </summary>
    Private Function IsStopAlias(Optional ByVal doSave As Boolean = False) As Boolean
        Dim sSql As String
        Dim sql As String = " where corrid=" & m_corrA.IDCorr.ToString
        Dim alold As String = m_corrA._alias
        Dim isupdate As Boolean = False
        txtAlias.Visible = False
        Me.CancelButton = Me.btnExit
        If doSave Then
            If txtAlias.Text.Trim.Length > 0 Then
                sSql = "select corrname, corrsch from corresp where corralias='" & Replace(txtAlias.Text.Trim, "'", "''") & "' and corrid<>" & m_corrA.IDCorr
                With db.dbSelect(sSql, True)
                    If Not .HasRows Then isupdate = True
                    .Close()
                End With
            Else
                If alold.Trim.Length > 0 Then isupdate = True
            End If
            If Not isupdate Then Exit Function
            sSql = "update corresp set corralias = '" & Replace(txtAlias.Text.Trim, "'", "''") & "'" & sql
            If db.dbExec(sSql) Then
                ' The list cell changes only after the database update succeeds.
                m_li.SubItems(1).Text = txtAlias.Text
            End If
        End If
    End Function
    Private Sub btnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExit.Click
        ' Clearing the flag makes IsExit close the form. Passing True skips capturing the current
        ' selection.
        m_isReadOnly = False
        IsExit(True)
    End Sub

    Private Sub lvCorr_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvCorr.ColumnClick
        Dim colType As Short
        ' A column's Tag holds its sort type, set by SetTypeColumn in FillList. A missing or
        ' non-numeric Tag leaves the column unsorted. Each click flips between ascending and
        ' descending order.
        If Short.TryParse("" & CType(sender, ListView).Columns(e.Column).Tag, colType) Then
            lvCorr.ListViewItemSorter = New ListViewItemComparer(e.Column, colType)
            lvCorr.Sorting = IIf(lvCorr.Sorting = System.Windows.Forms.SortOrder.Ascending, System.Windows.Forms.SortOrder.Descending, System.Windows.Forms.SortOrder.Ascending)
            lvCorr.BeginUpdate()
            Application.DoEvents()
            lvCorr.Sort()
            lvCorr.EndUpdate()
        End If
    End Sub

    Private Sub lvCorr_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvCorr.DoubleClick
        IsExit()
    End Sub

    Private Sub frmCorr_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        cbanks = Nothing
    End Sub

    Private Sub frmCorr_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        RestoreFormSetting(Me, False)
        btnExit.Visible = True
        ' The bank cache must be filled before FindBank runs on row selection.
        LoadBanks()
    End Sub
    Private Sub lvCorr_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lvCorr.KeyDown
        Select Case e.KeyCode
            ' Numpad + and - switch between a database filter and an in-list search; changing
            ' chFind also fires txSearch_TextChanged.
            Case System.Windows.Forms.Keys.Add
                chFind.Checked = True
                m_isCheckKey = True
            Case System.Windows.Forms.Keys.Subtract
                chFind.Checked = False
                m_isCheckKey = True
            Case System.Windows.Forms.Keys.Back
                If e.Control = True Then

                ' Ctrl+Backspace clears the search text, which reloads the full list.
                txSearch.Text = ""
                End If
                m_isCheckKey = True
            Case Else
        End Select
    End Sub

    Private Sub lvCorr_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles lvCorr.KeyPress, chFind.KeyPress, Me.KeyPress
        ' Enter picks the row. Backspace removes the last search character. Other characters are
        ' added to the search text unless KeyDown has already handled the keystroke. The flag is
        ' then cleared for the next key.
        Select Case Strings.Asc(e.KeyChar)
            Case 13
                IsExit()
            Case 8
                If txSearch.Text.Length > 0 Then
                    txSearch.Text = txSearch.Text.Substring(0, txSearch.Text.Length - 1)
                End If
            Case Else
                If m_isCheckKey = False Then txSearch.Text() += e.KeyChar
        End Select
        m_isCheckKey = False
    End Sub
    Private Sub lvCorr_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lvCorr.KeyUp, chFind.KeyUp, Me.KeyUp
        Select Case e.KeyCode
            Case System.Windows.Forms.Keys.Delete
                IsDelete()
        End Select
    End Sub

    Private Sub lvCorr_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvCorr.SelectedIndexChanged
        ' Multi-selection leaves the bank label unchanged, so m_corr is not overwritten while
        ' several rows are selected.
        If lvCorr.SelectedItems.Count > 1 Then Return
        If IsSelect() Then
            lbBank.Text = m_corr.Bank.BIC & ", " & m_corr.Bank.GetBankName
            ' Red text marks a bank that the cache flags as deleted; green marks any other bank.
            If cbanks.isLocalBankDeleted(m_corr.Bank) Then
                lbBank.Text = lbBank.Text & " - " & L_BANK & " отмечен в справочнике как не действующий !"
                lbBank.ForeColor = Color.Red
            Else
                lbBank.ForeColor = Color.DarkGreen
            End If
        Else
            lbBank.Text = ""
        End If
    End Sub
    Private Sub mnu_Delete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_Delete.Click
        IsDelete()
    End Sub
    Private Sub mnu_save_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_save.Click
        IsSave()
    End Sub

    Private Sub mnu_load_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_load.Click
        ' After a successful import, the bank cache is reloaded before the list, so new bank ids
        ' resolve.
        If IsLoad(True) Then
            LoadBanks()
            FillList()
            MessageBox.Show("В окне справочника БАНКОВ" & vbCrLf & "необходимо синхронизировать реквизиты с ЦБ РФ", "Информация", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If

    End Sub

    Private Sub txSearch_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txSearch.KeyPress
        Select Case Strings.Asc(e.KeyChar)
            Case 13
                lvCorr.Focus()
        End Select
    End Sub
    Private Sub txSearch_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txSearch.TextChanged, chFind.CheckedChanged
        ' With chFind checked, every edit queries the database again. Otherwise the search runs
        ' within the loaded rows, and the list is reloaded only when it is empty, for example
        ' after a filter that found nothing.
        If txSearch.Text.Trim.Length < 1 Then
            FillList()
        Else
            If chFind.Checked Then
                FillList(txSearch.Text)
            Else
                If IsSearch() = False Then
                    If lvCorr.Items.Count < 1 Then
                        ' refresh list
                        FillList()
                    End If
                End If
            End If
        End If
    End Sub
    Private Sub mnu_alias_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_alias.Click
        IsStartAlias()
    End Sub

    Private Sub txtAlias_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtAlias.KeyPress
        Select Case Strings.Asc(e.KeyChar)
            Case 13
                IsStopAlias(True)
            Case 27
                IsStopAlias()
            Case Else
        End Select
    End Sub

    ''' <summary>
    ''' Leaving the box throws away the edit without saving.
    ''' </summary>
    Private Sub txtAlias_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtAlias.Leave
        IsStopAlias()
    End Sub

End Class
