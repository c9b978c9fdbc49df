' Shows one clsMessage as up to four labelled input boxes plus a larger text area, and writes
' changes back to the caller only on save. SetParam must run first: it copies the caller's message
' into a working copy, fills the type list and sets enabled and read-only state by direction and
' newness. Choosing a type, including the one SetParam sets, runs the type-change handler, which
' creates the late-bound Request object (allowed by Option Strict Off) and lays out the fields. On
' save, Request checks each box and writes the attributes into the working copy, which is copied
' into the caller's object with an edit status. For type "Т" a file can be attached and is moved
' into the OUT folder on save.
Option Strict Off
Option Explicit On

Imports System.IO

' Форма "Техническая поддержка"
' отображает элементы формы "clsMessage"

Public Class frmMessage

    ' переменные доступные внутри модуля

    '- служебные объекты
    Private tmpObj As clsMessage
    ''' <summary>
    ''' The caller's own object, kept so that only a successful save or cancel changes it.
    ''' </summary>
    Private SaveToObj As clsMessage
    Private RTypes As colTypeRequest
    ''' <summary>
    ''' Built per type by CreateMessageObject and called late-bound; attribute indexes 1 to
    ''' AttribCount-1 map to atxt(0..), and index AttribCount is the free text shown in txtResult.
    ''' </summary>
    Private Request As Object
    Private mIsNew As Boolean

    ' коллекция объектов на форме
    Private atxt() As TextBox
    Private alb() As Label
    ''' <summary>
    ''' Full path of the file the user picked, while send_file is the name it gets under OUT.
    ''' </summary>
    Private attach_file As String
    Private send_file As String
    ''' <summary>
    ''' Set only after a non-empty header was built, and cleared on every type change.
    ''' </summary>
    Private IsAttach As Boolean

    Sub New()

        ' Этот вызов является обязательным для конструктора форм Windows.
        InitializeComponent()

        '- коллекция для обработки
        atxt = New TextBox() {txt1, txt2, txt3, txt4}
        alb = New Label() {lb1, lb2, lb3, lb4}
        ' Tags carry the 1-based attribute index that the Validating handler and getDate pass to
        ' CheckText.
        txt1.Tag = 1
        txt2.Tag = 2
        txt3.Tag = 3
        txt4.Tag = 4
        cmdFile.Visible = False
    End Sub

    ''' <summary>
    ''' Does nothing when Message is Nothing, leaving the form in its constructor state.
    ''' </summary>
    Public Sub SetParam(ByRef Message As clsMessage, ByVal IsNew As Boolean, Optional ByVal SaveEnable As Boolean = False)

        If Message Is Nothing Then
            Exit Sub
        End If
        mIsNew = IsNew

        '- доп.объект, чтобы не вносить сразу изменения в объект
        tmpObj = New clsMessage
        ' Edits go to this copy, so closing without saving leaves the caller's message untouched.
        tmpObj.From(Message)

        '- для сохранения окончательных изменений
        SaveToObj = Message

        '- добавляем доступные типы в компонент со списком
        RTypes = New colTypeRequest
        RTypes.GetFromDB(tmpObj.InOut, cmbMessageTypes)
        ' The type is looked up by key, and selecting its name fires the type-change handler that
        ' builds the fields; the list is locked for existing messages.
        cmbMessageTypes.Text = RTypes(tmpObj.MessageType).Name
        cmbMessageTypes.Enabled = IsNew

        lblInfo.Text = tmpObj.GetStatus()
        If tmpObj.InOut = MESSAGE_INOUT.MESAGE_IN Then
            ' сообщение пришло из банка
            txtResult.Enabled = True
            ' Incoming text stays enabled but read-only so it can still be scrolled and copied,
            ' and OK is disabled so nothing is saved.
            txtResult.ReadOnly = True
            cmdOK.Enabled = False
            '- печать бланка возможна при любом статусе
            CmdPrint.Visible = True
        Else
            '- сообщение формируется внутри клиента
            cmdOK.Enabled = SaveEnable
            '- печать возможна, только если сообщение не новое
            CmdPrint.Visible = Not mIsNew

            '- анализ статуса не для новых сообщений
            CheckStatus()
        End If

        If Not IsNew Then
            ToolTip1.SetToolTip(txtResult, "")
        End If

        ' A new "Т" message gets an empty editable text area limited to 10000 characters and the
        ' attach button; an existing one is read-only.
        If tmpObj.GetTypeMessage = "Т" Then
            If IsNew Then
                txtResult.MaxLength = 10000
                ToolTip1.SetToolTip(txtResult, "Размер ограничен " & txtResult.MaxLength & " символами")
                txtResult.Text = ""
                txtResult.ReadOnly = False
                cmdFile.Visible = True
            Else
                txtResult.ReadOnly = True
                txtResult.SelectionLength = 0
                cmdFile.Visible = False
            End If
        End If

        cmdCancel.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' Checks run in order and the first match wins: no file name gives "not written", a file still
    ''' present in pathData\OUT gives "not transferred", and otherwise an existing message gets a
    ''' missing-file note.
    ''' </summary>
    Private Sub CheckStatus()
        '- анализ статуса не для новых сообщений

        If Len(tmpObj.FileName) = 0 Then
            lblInfo.Text = lblInfo.Text & ", в файл не записано!"
        ElseIf File.Exists(pathData & "\OUT\" & tmpObj.FileName) Then
            lblInfo.Text = lblInfo.Text & ", в " & L_BANK & " не передавалось"
        ElseIf Not mIsNew Then
            lblInfo.Text = lblInfo.Text & " Отсутствует файл " & L_MSG & "ия"
        End If

    End Sub

    ''' <summary>
    ''' Validates box index (1-based, so index 2 is atxt(1)); Request.IsAttribOK fills TmpMsg with
    ''' the error text. For existing messages it returns False and clears the error, since TmpMsg
    ''' stays empty.
    ''' </summary>
    Private Function CheckText(ByVal index As Short) As Boolean
        Dim retColor As Boolean
        Dim TmpMsg As String
        Dim myIndex As Integer

        TmpMsg = ""

        '- только для новых сообщений
        If mIsNew Then
            myIndex = index - 1
            retColor = Request.IsAttribOK(index, atxt(myIndex).Text, TmpMsg)
        End If

        ErrorProvider1.SetError(atxt(index - 1), TmpMsg)

        Return retColor
    End Function

    ''' <summary>
    ''' Opens the calendar beside the box preset to today, writes its date back in short form
    ''' whatever way the dialog closed, then revalidates the box through its Tag.
    ''' </summary>
    Private Sub getDate(ByRef tx As TextBox)
        Dim frm As New frmCalendar

        setPosition(tx, frm)

        frm.date = Date.Now
        frm.ShowDialog(Me)
        tx.Text = frm.date.ToShortDateString

        CheckText(CType(tx.Tag.ToString, Short))

    End Sub

    Private Sub setPosition(ByRef tx As TextBox, ByRef o As Control)
        ' Half the box height yields a Double, hence the CInt.
        o.Top = CInt(Me.Location.Y + tx.Location.Y + tx.Height + tx.Size.Height / 2)
        o.Left = Me.Location.X + tx.Location.X + tx.Size.Width
    End Sub

    '=== ------------------------------------------------------
    ' обработка нажатия кнопки "Отмена"

    Private Sub isCancel()

        ' Marks the caller's object as cancelled; working-copy edits are simply dropped.
        SaveToObj.SatusEdit = G_STATUS_EDIT.GB_SE_CANCEL
        Me.Close()

    End Sub

    ''' <summary>
    ''' Picks a file, remembers its folder, rejects empty files and files over 499990 bytes, then
    ''' has clsFHeader build the header text shown in txtResult. Any exception is shown as a message
    ''' and leaves IsAttach False.
    ''' </summary>
    Private Sub isFile()

        Try

            Dim di As String = chkPath(opt.MsgFilePath)

            IsAttach = False

            attach_file = DialogOpenFile(di, "", "Выберите файл для отправки в Банк", " (*.*)|*.*", 1)

            ' An empty path means the dialog was dismissed.
            If attach_file.Length = 0 Then
                Exit Sub
            End If

            opt.MsgFilePath = IO.Path.GetDirectoryName(attach_file)
            ' The folder is saved even if the file is then rejected.
            opt.ForceSave()

            If FileLen(attach_file) = 0 Then
                MessageBox.Show("Размер файла нулевой длины !", "Инфо", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            If FileLen(attach_file) > 499990 Then
                MessageBox.Show("Размер файла превышает лимит по длине !" & vbNewLine & "Запакуйте в архив", "Инфо", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            ' Прикрепление файла

            Dim fh As New clsFHeader

            ' The target name is the prefix, the getUnixTime value, a dot and the client id.
            send_file = fh.GetPrefix(False) & getUnixTime(Date.Today.Year).ToString & "." & ClientUS.idClient.ToString

            txtResult.Text = fh.GetHeader(attach_file, send_file)

            ' Only a non-empty header locks the text area and hides the button, so a failed header
            ' lets the user retry.
            If txtResult.Text.Length > 0 Then
                txtResult.Enabled = False
                cmdFile.Visible = False
                IsAttach = True
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Инфо", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    '=== ------------------------------------------------------
    ' обработка нажатия кнопки "Сохранить"

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click

        Dim nChar As Integer
        Dim i As Short

        ' нет текста - завершаем
        If tmpObj.GetTypeMessage = "Т" And txtResult.Text.Trim.Length = 0 Then
            ' An empty "Т" message closes without touching the caller's edit status.
            Me.Close()
            Exit Sub
        End If

        nChar = 0

        '- заполняем атрибуты из формы
        For i = 1 To CType(Request.AttribCount - 1, Short)

            '- доп.проверка ввода значения
            If Request.TextAttrib(i, atxt(i - 1).Text) Then
                ' Characters of accepted boxes are summed to tell whether anything was entered.
                nChar = nChar + Len(atxt(i - 1).Text)
                ErrorProvider1.SetError(atxt(i - 1), "")
            Else
                '- ошибка ввода. Ставим курсор
                atxt(i - 1).SelectionStart = 0
                ' Selects the whole bad value for retyping, shows the error through CheckText and
                ' leaves the form open.
                atxt(i - 1).SelectionLength = atxt(i - 1).Text.Length
                atxt(i - 1).Focus()
                '- ошибка ввода в элемент
                CheckText(i)
                Exit Sub
            End If
        Next

        If tmpObj.GetTypeMessage = "Т" Then
            ' The free text is stored as the last attribute, index AttribCount.
            Request.TextAttrib(Request.AttribCount, txtResult.Text)
        End If

        ' Only characters in the attribute boxes count, not txtResult. A single field holding
        ' "5" gives nChar = 1, and the message is saved.
        If nChar > 0 Then
            ' Request writes its attributes into the working copy, which is stamped new with the
            ' current time and only then copied into the caller's object.
            Request.ToMessage(tmpObj)
            tmpObj.Status = "Новое"
            tmpObj.TimeLine = Now()

            SaveToObj.From(tmpObj)
            SaveToObj.SatusEdit = G_STATUS_EDIT.GB_SE_SAVE

            ' если файл, то переносим 
            If IsAttach Then
                ' The attachment is moved into OUT under send_file only after the message itself
                ' was saved.
                MoveFile(attach_file, UnchkPath(pathData) & "\OUT\" & send_file, False)
            End If

        Else
            ' Nothing typed in the boxes is treated as a cancel.
            SaveToObj.SatusEdit = G_STATUS_EDIT.GB_SE_CANCEL
        End If


        Me.Close()

    End Sub

    '=== ------------------------------------------------------
    ' обработка нажатия кнопки "Отмена"

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        '- обработка
        isCancel()
    End Sub
    '=== ------------------------------------------------------
    ' изменился тип сообщения в списке

    Private Sub cmbMessageTypes_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbMessageTypes.SelectedIndexChanged
        Dim sRq As clsTypeRequest
        Dim index As Short
        Dim ta As TextBox
        Dim tl As Label
        Dim nText As Short

        ' Types are found by their displayed name.
        sRq = RTypes.Item4Name(cmbMessageTypes.Text)

        Text = sRq.Name

        '- очищаем все поля
        For index = 0 To atxt.Length - 1
            alb(index).Visible = False
            atxt(index).Visible = False
            '- текст в поле
            atxt(index).Text = ""
            ErrorProvider1.SetError(atxt(index), "")
        Next

        txtResult.Visible = False

        tmpObj.MessageType = sRq.key
        Request = CreateMessageObject(sRq.key)

        If Not Request Is Nothing Then

            '- если уже есть текст (например. из сохранения на форме анализа)
            If Len(tmpObj.Text) > 0 Then
                ' Existing text is parsed so the boxes show the saved values.
                Request.FromMessage(tmpObj.Text)
            End If

            '- устанавливаем доступные поля и их назначение
            nText = CType(Request.AttribCount, Short)

            ' With AttribCount 3 this fills atxt(0) and atxt(1); attribute 3 goes to txtResult
            ' when it is shown. For "Т" the boxes stay hidden, and they are read-only for incoming
            ' or existing messages.
            For index = 1 To CType(nText - 1, Short)
                ta = atxt(index - 1)
                ta.Text = Request.AttribText(index)
                atxt(index - 1).Visible = ((sRq.key <> "Т"))
                atxt(index - 1).ReadOnly = (tmpObj.InOut = MESSAGE_INOUT.MESAGE_IN) Or (Not mIsNew)
                tl = alb(index - 1)
                tl.Text = Request.AttribLabel(index) & ":"
                alb(index - 1).Visible = (sRq.key <> "Т")
            Next

        End If

        cmdCalendar1.Visible = False
        cmdCalendar2.Visible = False
        cmdFile.Visible = False
        IsAttach = False

        If Request Is Nothing Then
            Exit Sub
        End If

        ' For "Т" the label of the last attribute goes to alb(nText-1), e.g. alb(0) when
        ' AttribCount is 1.
        If tmpObj.InOut = MESSAGE_INOUT.MESAGE_IN Or sRq.key = "Т" Then
            txtResult.Text = Request.AttribText(nText)
            txtResult.Visible = True
            If sRq.key = "Т" Then
                alb(nText - 1).Text = Request.AttribLabel(nText) & ":"
                alb(nText - 1).Visible = True
            End If

            If mIsNew Then
                txtResult.Enabled = True
                If sRq.key = "Т" Then
                    cmdFile.Visible = True
                End If
            End If
        Else
            '- новое сообщение
            If mIsNew Then
                '- Текст подсказки по заполнению или не заполнению
                With txtResult
                    .Visible = True
                    ' New outgoing messages show the type's help text, disabled so it cannot be
                    ' edited.
                    .Text = Request.txtHelp
                    .Enabled = False

                End With

                Select Case sRq.key
                    ' Date types get calendar buttons for the first two boxes.
                    Case "В", "Д", "К"
                        cmdCalendar1.Visible = True
                        cmdCalendar2.Visible = True
                End Select
            End If
        End If
    End Sub

    Private Sub CmdPrint_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CmdPrint.Click

        tmpObj.PrintDocFR(False)

    End Sub

    Private Sub frmMessage_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        SaveFormSetting(Me, False)

    End Sub

    Private Sub frmMessage_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress

        ' Character 27 is Esc and cancels the same way as the Cancel button.
        If e.KeyChar = Chr(27) Then
            '- обработка
            isCancel()
        End If

    End Sub

    Private Sub txt1_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt1.Enter, txt2.Enter, txt3.Enter, txt4.Enter
        textBackColor(CType(sender, TextBox), True)
    End Sub

    Private Sub txt1_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt1.Leave, txt2.Leave, txt3.Leave, txt4.Leave
        textBackColor(CType(sender, TextBox), False)
    End Sub

    ''' <summary>
    ''' Only the first two boxes open the calendar, and only for the date types.
    ''' </summary>
    Private Sub txt1_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txt1.MouseDoubleClick, txt2.MouseDoubleClick
        '- будем вызывать форму календаря

        Select Case tmpObj.MessageType

            Case "В", "Д", "К"
                getDate(CType(sender, TextBox))
        End Select

    End Sub

    Private Sub txt1_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txt1.Validating, txt2.Validating, txt3.Validating, txt4.Validating

        ' The result is ignored, so validation never keeps focus in the box; it only shows the
        ' error icon.
        If Not CheckText(Short.Parse(CType(sender, TextBox).Tag.ToString)) Then
        End If
    End Sub

    Private Sub cmdCalendar1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCalendar1.Click
        getDate(atxt(0))
    End Sub

    Private Sub cmdCalendar2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCalendar2.Click
        getDate(atxt(1))

    End Sub

    Private Sub frmMessage_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        RestoreFormSetting(Me, False)

    End Sub

    Private Sub cmdFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFile.Click
        ' Прикрепление файла
        isFile()
    End Sub

End Class
