''' <summary>
''' Requests the client's accounts and converts between account records and "}"-separated reply
''' text. Segment 0 holds the client name, segment 1 a result text, and each later segment one
''' account of at least seven "|" fields. ToMessage writes this layout and FromMessage reads it.
''' FromMessage also renames ClientUS, and Update stores the accounts and then saves that name.
''' </summary>
Public Class clsRequestSchet
    Inherits clsRequest

    Public schs As New colSchet
    Public result As String = ""

    Public Function FromMessage(ByRef MsgBuffer As String) As Object ' colAccounts
        Dim result As Object = Nothing
        Try

            Dim Sch As clsSchet
            Dim accounts As New colSchet

            Dim str() As String = MsgBuffer.Split("}")



            ' With fewer than three segments there is no account part, and Nothing is returned.
            If str.Length > 2 Then

                Me.result = str(0)
                If Me.result.Length > 0 Then
                    ' The name is replaced only when it is non-empty and differs ignoring case, so
                    ' a change of case alone is not applied.
                    If StrComp(Me.result, ClientUS.ClientName, CompareMethod.Text) <> 0 Then
                        ClientUS.ClientName = Me.result
                    End If
                End If
                Dim param() As String
                Dim s As String

                Me.result = str(1)
                For i As Int32 = 2 To str.Length - 1
                    s = str(i)
                    If Len(s) > 0 Then
                        Sch = New clsSchet
                        param = s.Split("|")
                        ' Records with fewer than seven fields are skipped. A non-numeric seventh
                        ' field makes Int32.Parse throw, which ends the whole parse with Nothing.
                        If param.Length > 6 Then
                            With Sch
                                .NSCH = param(0)
                                .NNSCH = param(1)
                                .DateOpen = Text2Date(param(2))
                                .DateClose = Text2Date(param(3))
                                .SchetType = param(4)
                                .ValCode = param(5)
                                .IDcln = Int32.Parse(param(6))
                            End With
                            accounts.Add(Sch)
                        End If
                    End If
                Next

                ' An empty account list also yields Nothing, the same result as a failed parse.
                If accounts.Count > 0 Then
                    result = accounts
                End If
            End If


            accounts = Nothing
            Sch = Nothing

            Return result
        Catch ex As Exception
            MSGError(Reflection.MethodBase.GetCurrentMethod().ToString & " - " & ex.Message, "", True)
        End Try
    End Function

    ''' <summary>
    ''' The schs parameter hides the field of the same name; when it is omitted, only the name and
    ''' result segments are written.
    ''' </summary>
    Public Sub ToMessage(ByRef msg As clsMessage, Optional ByRef schs As colSchet = Nothing)
        Dim txt = ""
        Try
            With msg
                .MessageType = "С"
                txt = ClientUS.ClientName
                txt = txt & "}" & Me.result & "}"

                Dim klp As Object = Nothing
                If Not schs Is Nothing Then
                    Dim [Enum] As IDictionaryEnumerator
                    Dim Sch As clsSchet
                    [Enum] = schs.GetEnumerator
                    Do While [Enum].MoveNext
                        klp = [Enum].Current
                        Sch = klp.value
                        With Sch
                            txt = txt & .NSCH & "|" & .NNSCH & "|" & Date2Text(.DateOpen) & "|" & Date2Text(.DateClose) & "|" & .SchetType & "|" & .ValCode & "|" & .IDcln.ToString & "}"
                        End With
                    Loop
                End If
            End With
            Return
        Catch ex As Exception
            MSGError(Reflection.MethodBase.GetCurrentMethod().ToString & " - " & ex.Message, "", True)
            Return
        Finally
            ' Finally assigns the text even after an exception, so msg.Text may hold a partial
            ' list.
            msg.Text = txt
        End Try
    End Sub

    Public Function Update(ByRef schs As colSchet) As Int16
        Dim CntUpdatedSch As Int16 = 0
        Try
            Dim klp
            klp = Nothing
            If Not schs Is Nothing Then
                Dim [Enum] As IDictionaryEnumerator
                Dim Sch As clsSchet
                [Enum] = schs.GetEnumerator
                Do While [Enum].MoveNext
                    klp = [Enum].Current
                    Sch = klp.value
                    If Sch.ToDB() Then CntUpdatedSch += 1
                Loop
            End If
            ' The client name is saved even when schs is Nothing.
            ClientUS.SaveNameClient()
            Return CntUpdatedSch
        Catch ex As Exception
            MSGError(Reflection.MethodBase.GetCurrentMethod().ToString & " - " & ex.Message, "", True)
        End Try
    End Function

    Public Overrides Function Truncate(ByRef msg As clsMessage) As Boolean
        ' Cuts at the second "}" and keeps "name}result". Unlike the document request, it also
        ' cuts when that "}" is the last character, and it always returns True.
        Dim j As Integer = InStr(msg.Text, "}")
        Dim Result As Boolean = True
        If j > 0 Then
            j = InStr(j + 1, msg.Text, "}")
            If j > 1 Then
                msg.Text = Left(msg.Text, (j - 1))
            End If
        End If
        Return Result
    End Function
End Class
