' Manages the current client's messages. GetFromDB reads the message table for the DateBegin to
' DateEnd period into the collection and, optionally, a ListView. Create and Edit run the message
' form and write accepted messages to the database and a file, Delete removes one message or a
' selected group after confirmation, and Preview prints the selected ones. Each message is stored
' under "k" plus its IDMessage, and the same string goes into the ListViewItem's Tag, which maps
' selected rows back to collection entries. Several methods act on the ListView's first selected
' item, so that row must be the message being changed.
Imports System.IO

Partial Public Class colMessage
    Inherits clsO

    Public Function GetFromDB(Optional ByRef lview As ListView = Nothing, Optional ByVal ListFields As colListField = Nothing _
                                                                 , Optional ByVal OutsMessages As Boolean = False) As Boolean
        Dim listItems As New ArrayList
        Dim dr As Common.DbDataReader = Nothing
        GetFromDB = False
        Try
            Cursor.Current = Cursors.WaitCursor
            If lview IsNot Nothing Then lview.BeginUpdate()
            Application.DoEvents()
            Dim s As String

            ' The upper bound is one day after DateEnd. With ComAddOUTMess on, rows whose inout is
            ' MESSAGE_OUTPARS are also included whatever their date.
            If opt.ComAddOUTMess Then
                s = "dattime >= " & DateTimeSQL(DateBegin, False) & " and dattime <= " & DateTimeSQL(DateEnd.AddDays(1), False)
                s = "where idcln=" & ClientUS.idClient & " and (" & s & " or inout=" & MESSAGE_INOUT.MESSAGE_OUTPARS & ")"
            Else
                s = "where idcln=" & ClientUS.idClient & " and dattime >= " & DateTimeSQL(DateBegin, False) & " and dattime <= " & DateTimeSQL(DateEnd.AddDays(1), False)

            End If
            ' Newest messages come first.
            s = "select * from message " & s & " order by dattime desc"

            dr = db.dbSelect(s, True)
            ' The collection is cleared only after the select has returned, and is then refilled
            ' from the reader.
            Call Clear()
            Dim newMessage As clsMessage
            Dim lvi As ListViewItem
            Do While dr.Read
                newMessage = New clsMessage
                If newMessage.FromFields(dr) Then
                    ' Rows that FromFields rejects or that Add_new refuses are skipped; the result
                    ' becomes True with the first message added.
                    If Add_new("k" & newMessage.IDMessage, newMessage, True) Then
                        GetFromDB = True
                        If lview IsNot Nothing Then
                            lvi = New ListViewItem("+")
                            lvi.Tag = "k" & newMessage.IDMessage
                            Call SetListItem(newMessage, lvi, lview)
                            ' Row colour depends on direction: outgoing messages get the saved
                            ' edit status and all others the cancelled one.
                            Call SetColorDoc(lvi, G_STATUS_DOC.GB_D_SAVE, DOCS_TYPES.DOC_MSG, IIf(newMessage.InOut = MESSAGE_INOUT.MESSAGE_OUT, G_STATUS_EDIT.GB_SE_SAVE, G_STATUS_EDIT.GB_SE_CANCEL))
                            listItems.Add(lvi)
                        End If
                    End If
                End If
            Loop
            Call dr.Close()
            newMessage = Nothing
            If lview IsNot Nothing Then
                ' Items are gathered in listItems and added in one AddRange while BeginUpdate has
                ' suspended redrawing.
                lview.Items.AddRange(listItems.ToArray(GetType(ListViewItem)))
                listItems.Clear()
            End If
        Catch ex As Exception
            MessageBox.Show(Reflection.MethodBase.GetCurrentMethod.ToString & " - " & ex.Message, L_ERR, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Runs on success and on error, so the reader is closed, the ListView's update mode
            ' ended and the cursor restored in every case.
            If dr IsNot Nothing AndAlso Not dr.IsClosed Then dr.Close()
            If lview IsNot Nothing Then lview.EndUpdate()
            Cursor.Current = Cursors.Default
        End Try
    End Function

    Public Function Delete(Optional ByRef Message As clsMessage = Nothing, Optional ByRef ListView As ListView = Nothing, Optional ByVal isGroup As Boolean = False) As G_STATUS_EDIT
        Delete = G_STATUS_EDIT.GB_SE_CANCEL
        If ListView IsNot Nothing Then

            ' A multi-selection is handled as a group unless this call is itself part of a group
            ' delete.
            If ListView.SelectedItems.Count > 1 Then
                Dim selItems As ListView.SelectedListViewItemCollection = ListView.SelectedItems
                If selItems.Count > 1 And Not isGroup Then
                    ' 7 is DialogResult.No, which cancels the whole group.
                    If 7 = MessageBox.Show("Удалить группу из " & selItems.Count & " " & L_MSG & "ий ?", "Предупреждение", _
                                        MessageBoxButtons.YesNo, MessageBoxIcon.Warning) Then Exit Function
                    Dim idx As Integer
                    Dim msg As clsMessage
                    For idx = 0 To selItems.Count - 1
                        msg = Me(selItems(idx).Tag)
                        ' Each message is deleted with isGroup True and no ListView, so there are
                        ' no per-item prompts and no row removal. The list is then cleared and
                        ' reloaded from the database instead.
                        Call Me.Delete(msg, Nothing, True)
                    Next
                    Delete = G_STATUS_EDIT.GB_SE_SAVE
                    ListView.Items.Clear()
                    Call Me.GetFromDB(ListView)
                    Exit Function
                End If
            End If
        End If
        ' Reached with a single selection or from a group delete; without a message nothing is
        ' deleted.
        If Message Is Nothing Then
            MessageBox.Show("Удаление списка - пока не умею", "Инфо", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Function
        End If

        With Message
            Dim s As String
            Dim dlgres As Boolean
            If Not isGroup Then
                s = "Вы хотите удалить " & L_MSG & "ие" & vbNewLine & .TimeLine & " " & .Status & " " _
                    & IIf(.InOut = MESSAGE_INOUT.MESAGE_IN, " Входящее", " Исходящее") & vbNewLine & .Name & vbNewLine & "Текст: " & vbNewLine & SubStr(.Text, "}", 1)

                If vbNo = MessageBox.Show(s & vbNewLine & "Удалить?", "Удаление " & L_MSG & "ия", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) Then Exit Function
                dlgres = True
                ' Messages whose Status is "из банка" need a second confirmation; 6 is
                ' DialogResult.Yes.
                If .Status = "из банка" Then
                    dlgres = 6 = MessageBox.Show(s & vbNewLine + vbNewLine & Uword(L_MSG) & "ие получено из " & L_BANK & "а" & vbNewLine & vbNewLine &
                                           "Вы действительно хотите удалить его?", "Удаление " & L_MSG & "ия " & .Status, MessageBoxButtons.YesNo, MessageBoxIcon.Warning)
                End If
            Else
                dlgres = True
            End If
            If dlgres Then ' Ответ Да
                ' Deletes the message object and drops its collection entry. When a ListView is
                ' given, also removes its first selected row, which is assumed to be this message.
                Call .Delete()
                Call Remove("k" & .IDMessage)
                If ListView IsNot Nothing Then Call ListView.Items.Remove(ListView.SelectedItems.Item(0))
                If .InOut = MESSAGE_INOUT.MESSAGE_OUT Then
                    Call GenerateEvent("удл.С", "Удален файл " & .FileName & ": " & SubStr(.Text, "}", 1))
                    ' Outgoing messages also lose their file in OUT, after the event is logged.
                    s = UnchkPath(pathData) & "\OUT\" & Message.FileName
                    If File.Exists(s) Then File.Delete(s)
                End If
                Delete = G_STATUS_EDIT.GB_SE_SAVE
            End If
        End With
    End Function

    ''' <summary>
    ''' Keys by "k" plus IDMessage, the same form that GetFromDB and the ListView tags use.
    ''' </summary>
    Public Function Add(ByVal Message As clsMessage) As Boolean
        Dim ns As String = "k" & Message.IDMessage
        Return MyBase.Add_new(ns, Message, True)
    End Function

    Public Function Create(ByVal f As System.Windows.Forms.Form, Optional ByVal analog As clsMessage = Nothing _
                                                                    , Optional ByRef lview As ListView = Nothing) As G_STATUS_EDIT

        Dim frmM As frmMessage = f
        Dim li As ListViewItem
        Dim tmpMes As New clsMessage

        ' An analog supplies only the message type and truncated text; everything else starts
        ' fresh.
        If analog IsNot Nothing Then
            With tmpMes
                .MessageType = analog.MessageType
                .Text = analog.Text
                .TruncateText(GB_MESSAGE_TRUNCATE.GB_M_T_INFO)
            End With
        End If
        ' With a form, the message is marked outgoing and the modal dialog's outcome is read back
        ' from SatusEdit. Without one, SatusEdit is set to save directly.
        If Not IsNothing(frmM) Then
            With frmM
                tmpMes.InOut = MESSAGE_INOUT.MESSAGE_OUT
                .Text = tmpMes.Text
                Call .SetParam(tmpMes, True, True)
                Call .ShowDialog()
            End With
        Else    ' Загрузка из файла или генерация авт
            tmpMes.SatusEdit = G_STATUS_EDIT.GB_SE_SAVE
        End If

        If tmpMes.SatusEdit = G_STATUS_EDIT.GB_SE_SAVE Then
            ' Stored in the database, written to a file for the current client, then stored again,
            ' so the second ToDB writes the object as it stands after ToFile.
            tmpMes.ToDB(0)
            tmpMes.ToFile(ClientUS.idClient, "", "")
            tmpMes.ToDB(0)

            ' Added to the collection only after the database writes, keyed by its IDMessage at
            ' that point.
            Call Add(tmpMes)
            If lview IsNot Nothing Then
                li = lview.Items.Add("+")
                li.Tag = "k" & tmpMes.IDMessage
                Call SetListItem(tmpMes, li, lview)
                Call SetColorDoc(li, G_STATUS_DOC.GB_D_SAVE, DOCS_TYPES.DOC_MSG, tmpMes.SatusEdit)
            End If

            ' When this option is on, each newly accepted message calls StartSeans immediately.
            If opt.StartNowForNewMessage Then Call StartSeans()
            Application.DoEvents()
        End If

        Create = tmpMes.SatusEdit
        tmpMes = Nothing
    End Function

    Public Function Edit(ByVal f As System.Windows.Forms.Form, ByRef tmpMes As clsMessage, Optional ByRef lview As ListView = Nothing) As G_STATUS_EDIT
        Dim frmM As frmMessage = f
        Edit = G_STATUS_EDIT.GB_SE_CANCEL
        ' Cancel is returned when no message is given; otherwise the result is the message's
        ' SatusEdit after the dialog.
        If tmpMes Is Nothing Then Exit Function
        Dim li As ListViewItem
        With frmM
            .Text = ""
            Dim RO As Boolean = (tmpMes.InOut = MESSAGE_INOUT.MESSAGE_OUT) And File.Exists(Application.ExecutablePath & "\OUT\" & (tmpMes.FileName))
            .SetParam(tmpMes, False, False)
            .ShowDialog()
        End With

        If tmpMes.SatusEdit = G_STATUS_EDIT.GB_SE_SAVE Then
            ' An accepted edit rewrites the message under its existing file name before updating
            ' the database.
            tmpMes.ToFile(ClientUS.idClient, "", tmpMes.FileName)
            tmpMes.ToDB(0)
            If lview IsNot Nothing Then
                ' The first selected row is refreshed, so it must be the edited message.
                li = lview.SelectedItems.Item(0)
                Call SetListItem(tmpMes, li, lview)
                Call SetColorDoc(li, G_STATUS_DOC.GB_D_SAVE, DOCS_TYPES.DOC_MSG, tmpMes.SatusEdit)
            End If
        End If
        li = Nothing
        Edit = tmpMes.SatusEdit
    End Function

    ''' <summary>
    ''' Prints each selected message found through the keys in the rows' tags and ignores tmpMes;
    ''' the result is GB_SE_CANCEL in every case.
    ''' </summary>
    Public Function Preview(ByVal tmpMes As clsMessage, Optional ByVal isGroup As Boolean = False) As G_STATUS_EDIT
        Preview = G_STATUS_EDIT.GB_SE_CANCEL
        Dim SelList As ListView.SelectedListViewItemCollection = GetMultiSelectKeys(Nothing)
        Dim Message As clsMessage
        For idx As Integer = 0 To SelList.Count - 1
            Message = Me(SelList(idx).Tag)
            If Message IsNot Nothing Then Message.PrintDocFR(isGroup)
        Next
    End Function

    Public Function StatusLine() As String
        Try
            ' An empty list yields "no messages" with the period. Otherwise the line gives the
            ' count, plus the number of outgoing messages when there are any. Any error gives an
            ' empty string.
            StatusLine = "Нет " & L_MSG & "ий " & DatePeriod(DateBegin, DateEnd)
            If Count > 0 Then
                Dim ind As Integer
                Dim Message As clsMessage
                Dim pair As Object = Dictionary.GetEnumerator
                For Each pair In Dictionary
                    Message = pair.value
                    If Message.InOut = MESSAGE_INOUT.MESSAGE_OUT Then ind += 1
                Next
                StatusLine = "Показано " & L_MSG & "ий " & Count
                If ind > 0 Then StatusLine = StatusLine & ", из них исходящих " & ind
            End If

        Catch ex As Exception
            StatusLine = ""
        End Try
    End Function
End Class
