''' <summary>
''' Lets the user edit a list of column definitions (name, width, shown or hidden, alignment) for a
''' ListView and then apply or discard the changes. SetParam must be called before the form is
''' shown: it builds a working copy of the caller's collection and fills the checked list GroupName
''' from it. The detail controls (width box, checkbox, alignment options, up/down buttons) then edit
''' the selected entry of that copy. List index i always maps to collection item i+1. Apply
''' (btnGroup) copies the working entries back into the caller's collection, saves them, rebuilds
''' the ListView headers and sets the flag read by IsUpdated; Cancel closes without writing anything
''' back.
''' </summary>
Public Class frmListFields
    ''' <summary>
    ''' Set by txtWidth_KeyDown and read by txtWidth_KeyPress for the same keystroke.
    ''' </summary>
    Private nonNumberEntered As Boolean = False

    ''' <summary>
    ''' Working copy edited by the controls; the caller's collection is refilled from it only on
    ''' apply.
    ''' </summary>
    Dim mcolListFS As colListField
    ''' <summary>
    ''' The caller's collection, cleared and refilled by btnGroup_Click.
    ''' </summary>
    Dim mcolListFSReturn As colListField
    Dim mlvD As ListView

    ''' <summary>
    ''' Becomes True only after a successful reset or an apply, so the caller can tell whether to
    ''' reload.
    ''' </summary>
    Dim mIsUpdated As Boolean = False

    Public Function IsUpdated() As Boolean
        IsUpdated = mIsUpdated
    End Function

    ''' <summary>
    ''' With Update = True, a stored width is replaced by the live width of a ListView column whose
    ''' header text equals the field name. For example, a field "Sum" stored at 80 and shown in a
    ''' column "Sum" 120 wide enters the copy with width 120. Fields with no matching column keep
    ''' their stored width.
    ''' </summary>
    Public Sub SetParam(ByVal Title As String, ByRef FullParam As colListField, ByRef lv As ListView, Optional ByVal Update As Boolean = False)
        Dim i As Integer, j As Integer
        Dim wd As Integer

        Me.Text = Title

        mcolListFS = New colListField
        mcolListFSReturn = FullParam
        mlvD = lv

        For i = 1 To FullParam.Count
            With FullParam(i)
                wd = .width
                'проверяем актуальность ширины, если нужно
                If Update = True Then
                    ' ListView columns are zero-based while j starts at 1, hence j - 1.
                    For j = 1 To lv.Columns.Count     'меняем только у имеющихся колонок
                        If lv.Columns(j - 1).Text = .Name Then
                            wd = lv.Columns(j - 1).Width
                            Exit For
                        End If
                    Next
                End If
                mcolListFS.Add(.Name, .fName, wd, .AttribIndex, .TypeData, .Selected, .Alignment)
            End With
        Next

        fillList()

        If GroupName.Items.Count > 0 Then
            GroupName.SelectedIndex = 0
            ' Called directly so the detail controls show the first entry at once.
            GroupName_Click(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the checked list from the working copy, in collection order, with each check mark
    ''' taken from Selected.
    ''' </summary>
    Private Sub fillList()
        Dim i As Integer
        Dim fld As clsListField

        i = 0
        GroupName.Items.Clear()

        For i = 1 To mcolListFS.Count
            fld = mcolListFS.Item(i)
            If Not fld Is Nothing Then
                GroupName.Items.Add(fld.Name, fld.Selected)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Sets both the check mark and Selected for every entry, so the list and the collection stay
    ''' in step.
    ''' </summary>
    Private Sub ForAllInList(ByVal Status As Boolean)
        'заполнение списка
        Dim j As Integer

        j = GroupName.SelectedIndex

        For i As Integer = 1 To mcolListFS.Count
            GroupName.SetItemChecked(i - 1, Status)
            mcolListFS(i).Selected = Status
        Next
    End Sub

    ''' <summary>
    ''' Does nothing when no entry is selected.
    ''' </summary>
    Private Sub isAlign(ByVal al As System.Windows.Forms.HorizontalAlignment)
        If GroupName.SelectedIndex < 0 Then Exit Sub
        If Not mcolListFS(GroupName.SelectedIndex + 1) Is Nothing Then
            mcolListFS(GroupName.SelectedIndex + 1).Alignment = al
        End If
    End Sub

    Private Sub btnSelectAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelectAll.Click
        Call ForAllInList(True)
    End Sub

    Private Sub btnUnSelectAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUnSelectAll.Click
        Call ForAllInList(False)
    End Sub

    Private Sub GroupName_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupName.Click
        'loadListParam
        With GroupName
            ' Up is disabled on the first entry and Down on the last, matching the guards in
            ' btnUp_Click and btnDown_Click.
            btnUp.Enabled = (.SelectedIndex > 0)
            btnDown.Enabled = (.SelectedIndex < mcolListFS.Count - 1)

            ' Alignment cannot be chosen for the first entry; apply forces it to Left anyway.
            optAlign1.Enabled = (.SelectedIndex > 0)
            optAlign2.Enabled = optAlign1.Enabled
            optAlign3.Enabled = optAlign1.Enabled
        End With

        With mcolListFS.Item(GroupName.SelectedIndex + 1)
            txtWidth.Text = .width.ToString
            chkSelected.Checked = IIf(.Selected = True, True, False)
            Select Case .Alignment
                Case System.Windows.Forms.HorizontalAlignment.Left
                    optAlign1.Checked = True
                Case System.Windows.Forms.HorizontalAlignment.Center
                    optAlign2.Checked = True
                Case System.Windows.Forms.HorizontalAlignment.Right
                    optAlign3.Checked = True
            End Select
        End With
    End Sub

    ''' <summary>
    ''' Arrow keys change the selection without a click, so the detail controls are refreshed here
    ''' too.
    ''' </summary>
    Private Sub GroupName_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles GroupName.KeyUp
        Call GroupName_Click(Nothing, Nothing)
    End Sub


    ''' <summary>
    ''' ItemCheck fires before the check state changes, so the new state has to be read from
    ''' e.NewValue.
    ''' </summary>
    Private Sub GroupName_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles GroupName.ItemCheck
        If GroupName.SelectedIndex < 0 Then Exit Sub
        If Not mcolListFS.Item(GroupName.SelectedIndex + 1) Is Nothing Then
            mcolListFS.Item(GroupName.SelectedIndex + 1).Selected = (e.NewValue = System.Windows.Forms.CheckState.Checked)
            chkSelected.Checked = (e.NewValue = System.Windows.Forms.CheckState.Checked)
        End If
    End Sub

    Private Sub chkSelected_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSelected.CheckStateChanged

    End Sub

    ''' <summary>
    ''' Mirrors the checkbox into both the list's check mark and the selected entry's Selected.
    ''' </summary>
    Private Sub chkSelected_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSelected.Click
        Dim chk As CheckBox
        chk = sender
        GroupName.SetItemChecked(GroupName.SelectedIndex, chk.Checked)
        mcolListFS.Item(GroupName.SelectedIndex + 1).Selected = chk.Checked
    End Sub

    Private Sub optAlign1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles optAlign1.Click
        Call isAlign(System.Windows.Forms.HorizontalAlignment.Left)
    End Sub

    Private Sub optAlign2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles optAlign2.Click
        Call isAlign(System.Windows.Forms.HorizontalAlignment.Center)
    End Sub

    Private Sub optAlign3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles optAlign3.Click
        Call isAlign(System.Windows.Forms.HorizontalAlignment.Right)
    End Sub

    ''' <summary>
    ''' The width is clamped to 10..500. Text that fails to parse, including an empty box, gives 0
    ''' and so becomes 10. "5" stores 10 but leaves the text as typed. "800" stores 500 and rewrites
    ''' the text to "500", which raises this handler once more with a value already in range.
    ''' </summary>
    Private Sub txtWidth_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtWidth.TextChanged
        Dim wd As Integer
        Dim blnChanged As Boolean = False

        Integer.TryParse(txtWidth.Text, wd)
        If GroupName.SelectedIndex < 0 Then Exit Sub
        If Not mcolListFS.Item(GroupName.SelectedIndex + 1) Is Nothing Then
            If wd < 10 Then wd = 10
            If wd > 500 Then wd = 500 : blnChanged = True
            If blnChanged Then
                txtWidth.Text = wd.ToString
            End If
            mcolListFS.Item(GroupName.SelectedIndex + 1).width = wd
        End If
    End Sub

    ''' <summary>
    ''' On success, the column lists for the four ClientCommonFunctions values 0 to 3 are reloaded
    ''' from the database. The form closes whether the reset succeeds or fails.
    ''' </summary>
    Private Sub btnReset_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnReset.Click
        ' делает sql comand DELETE из таблы COLUMNS для данного пользователя
        Dim stError As String = ""

        If Not db.ResetTableCOLUMNS(stError) Then
            MSGError("Сброс значений-" & db.GetError, "ОШИБКА", False)
        Else
            'списки колонок
            For i As Short = 0 To 3
                CFunctions(CType(i, ClientCommonFunctions)).ListFields.GetFromDB(i)
            Next
            mIsUpdated = True
        End If
        Me.Close()
    End Sub

    Private Sub frmListFields_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Saves the form's settings on close, which RestoreFormSetting reads back on load.
        Call SaveFormSetting(Me, True)
    End Sub

    Private Sub frmListFields_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Call RestoreFormSetting(Me, True)
    End Sub

#Region "NonNumberCheck"
    ''' <summary>
    ''' Only top-row digits, keypad digits and Backspace leave the flag False; any other key sets
    ''' it, and its character is dropped in KeyPress.
    ''' </summary>
    Private Sub txtWidth_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtWidth.KeyDown
        nonNumberEntered = False

        ' Determine whether the keystroke is a number from the top of the keyboard.
        If e.KeyCode < System.Windows.Forms.Keys.D0 OrElse e.KeyCode > System.Windows.Forms.Keys.D9 Then
            ' Determine whether the keystroke is a number from the keypad.
            If e.KeyCode < System.Windows.Forms.Keys.NumPad0 OrElse e.KeyCode > System.Windows.Forms.Keys.NumPad9 Then
                ' Determine whether the keystroke is a backspace.
                If e.KeyCode <> System.Windows.Forms.Keys.Back Then
                    ' A key other than 0-9 or backspace was pressed.
                    ' Set nonNumberEntered to true.
                    nonNumberEntered = True
                End If
            End If
        End If
    End Sub

    Private Sub txtWidth_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtWidth.KeyPress
        ' If the last key pressed was not a number or a backspace,
        ' cancel the keystroke so the non-numeric character does
        ' not appear in txtWidth.
        If nonNumberEntered = True Then
            e.Handled = True
        End If
    End Sub
#End Region

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub


    ''' <summary>
    ''' On the last entry, focus moves to Up instead. Otherwise the entry at collection position i+1
    ''' moves one place down, the list is rebuilt, and the selection follows it: selected index 2
    ''' (item 3) becomes item 4, shown at index 3.
    ''' </summary>
    Private Sub btnDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDown.Click
        Dim i As Integer

        With GroupName
            i = .SelectedIndex
            If i = .Items.Count - 1 Then
                Me.btnUp.Focus()
                Exit Sub
            End If
            mcolListFS.MoveDown(i + 1)
            Call fillList()
            .SelectedIndex = i + 1
        End With
    End Sub

    ''' <summary>
    ''' Mirror of btnDown_Click: from index 2 (item 3), the entry becomes item 2 and is reselected
    ''' at index 1.
    ''' </summary>
    Private Sub btnUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUp.Click
        Dim i As Integer

        With GroupName
            i = .SelectedIndex
            If i = 0 Then
                Me.btnDown.Focus()
                Exit Sub
            End If
            mcolListFS.MoveUp(i + 1)
            Call fillList()
            .SelectedIndex = i - 1
        End With
    End Sub

    ''' <summary>
    ''' The caller's collection is emptied and refilled with the entry objects from the working
    ''' copy's dictionary enumerator, while wd counts the selected ones.
    ''' </summary>
    Private Sub btnGroup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGroup.Click
        'transfer to another collection
        Dim m As Object
        Dim wd As Short = 0

        m = mcolListFS.GetEnumerator
        mcolListFSReturn.Clear()

        Dim c As IDictionaryEnumerator = mcolListFS.GetEnumerator
        Dim obj As clsListField

        While c.MoveNext
            m = c.Current
            obj = m.value()
            mcolListFSReturn.Add(obj)
            If obj.Selected Then wd = wd + 1
        End While

        mcolListFS(1).Alignment = System.Windows.Forms.HorizontalAlignment.Left
        ' When nothing is selected, the first column is turned on so the ListView always keeps at
        ' least one visible column.
        If wd = 0 Then mcolListFS(1).Selected = True

        ' The edited layout is stored under the currently selected CFunctions number.
        mcolListFS.SaveToDB(CShort(CFunctions.SelectedNo))

        ' Rebuilds the headers of the ListView passed to SetParam from the edited entries.
        SetHeaders(mlvD, mcolListFS)

        ' References are dropped after apply, so SetParam must be called again before the form can
        ' be reused.
        mcolListFS = Nothing
        mcolListFSReturn = Nothing
        mlvD = Nothing

        mIsUpdated = True

        Me.Close()
    End Sub
End Class
