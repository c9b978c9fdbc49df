''' <summary>
''' Carries a free-text message with a status and a file name. The text form is "status|file}leading
''' text}body", with any "}" in the body sent as Chr(135). FromMessage reads back the status, file
''' name and body and ignores the leading text. Update acts only on high-status messages.
''' </summary>
Public Class clsRequestText
    Inherits clsRequest

    Public Text As String = ""
    Public Status As GB_MESSAGE_STATUS = GB_MESSAGE_STATUS.GB_MESSAGE_STATUS_LOW
    Public FileName As String = ""

    Public Function FromMessage(ByRef MsgBuffer As String) As String
        ' result is a Boolean but the function returns String, so callers receive "True" or
        ' "False".
        Dim result = False
        Dim str() As String = MsgBuffer.Split("}")
        If str.Length > 2 Then
            Dim sy() As String = str(0).Split("|")
            If sy.Length > 1 Then
                Me.Status = sy(0)
                Me.FileName = sy(1)
                Me.Text = str(2)
                Me.Text = Me.Text.Replace(Chr(135), "}")
                result = True
            End If
        End If
        Return result
    End Function

    Public Sub ToMessage(ByRef msg As clsMessage, Optional ByVal LeadingTXT As String = "")
        With msg
            .MessageType = "Т"
            If Len(LeadingTXT) = 0 Then LeadingTXT = L_MSG.ToUpper & "ИЕ"
            ' The replacement changes the Text field itself, not just the outgoing copy;
            ' FromMessage restores "}".
            Text = Text.Replace("}", Chr(135))
            .Text = Me.Status & "|" & Me.FileName & "}" & LeadingTXT & "}" & Text
        End With
    End Sub

    Public Sub Update(ByRef ob As Object)
        If Status = GB_MESSAGE_STATUS.GB_MESSAGE_STATUS_HIGH Then
            ' High-status text is queued and is shown in a window only outside auto mode.
            AddToQue(Text)
            If Not flagModeIsAuto Then ShowText(Text, "Срочное сообщение", True, "Печать", "Закрыть")
        End If
    End Sub

    Public Function AttribCount() As Integer
        Return 3
    End Function

    Public Function AttribLabel(Index As Integer) As String
        Dim result = Choose(Index, "Имя файла", "Срочность", "Текст " + L_MSG + "ия")
        Return result
    End Function

    Public Function AttribText(Index As Integer) As String
        Dim result As String = ""
        Select Case Index
            Case 1
                result = Me.FileName
            Case 2
                If Me.Status = GB_MESSAGE_STATUS.GB_MESSAGE_STATUS_HIGH Then result = "СРОЧНОЕ" Else result = "ОБЫЧНОЕ"
            Case 3
                result = Me.Text
        End Select
        Return result
    End Function

    Public Function TextAttrib(Index As Integer, txt As String) As Boolean
        Dim result = True
        Select Case Index
            Case 1
                Me.FileName = txt
            Case 2
                ' Any text other than "СРОЧНОЕ" sets the low status.
                If txt = "СРОЧНОЕ" Then Me.Status = GB_MESSAGE_STATUS.GB_MESSAGE_STATUS_HIGH Else Me.Status = GB_MESSAGE_STATUS.GB_MESSAGE_STATUS_LOW
            Case 3
                Me.Text = txt
        End Select
        Return result
    End Function

    Public Function IsAttribOK(ByVal Index As Integer, txt As String, ByRef err As String) As Boolean
        Dim result = True
        err = ""
        Return result
    End Function
End Class
