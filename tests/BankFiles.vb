Imports BClient

' The bank's side of the message files, for tests and tries: clsMessage.ToFile and FromFile run with the
' bank's key pair for a client (its PRIVAT_B and the client's PUBLIC_K, as ClientGEN.EXE makes them).
Public Module BankFiles
    Public Function BankKey(ByVal dir As String, ByVal idClient As Integer) As clsKey
        Dim k As New clsKey With {.idClient = idClient}, id As Integer
        If pathWork = "" Then pathWork = dir
        If Not (ReadKey(KEY_TYPE.K_PRIVATE, id, dir & "PRIVAT_B." & idClient, k) And ReadKey(KEY_TYPE.K_PUBLIC, id, dir & "PUBLIC_K." & idClient, k)) Then Return Nothing
        k.SetResult(G_KEYS_READ_RESULT.G_KEYS_READ_OK)
        Return k
    End Function

    ' Runs f with the bank's key as the only key BClient holds.
    Private Function WithKey(ByVal key As clsKey, ByVal f As Func(Of Boolean)) As Boolean
        Dim keep As colKey = modMain.Keys
        Zlib_Initialize()
        modMain.Keys = New colKey
        modMain.Keys.Add(key)
        Try
            Return f()
        Finally
            modMain.Keys = keep
        End Try
    End Function

    ' A bank file for the client: its type, the message it answers (0: none) and text, written into folder.
    Public Function ToClient(ByVal key As clsKey, ByVal type As String, ByVal idmes As Integer, ByVal text As String,
                             ByVal folder As String, ByVal name As String) As Boolean
        Dim m As New clsMessage With {.MessageType = type, .IDMessage = idmes, .Text = text}
        Return WithKey(key, Function() m.ToFile(key.idClient, folder, name))
    End Function

    ' A file the client sent, read as the bank reads it; Nothing when it does not decrypt or verify.
    Public Function FromClient(ByVal key As clsKey, ByVal folder As String, ByVal name As String) As clsMessage
        Dim m As New clsMessage
        Return If(WithKey(key, Function() m.FromFile(key.idClient, name, folder, False)), m, Nothing)
    End Function
End Module
