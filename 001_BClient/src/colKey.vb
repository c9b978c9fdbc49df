''' <summary>
''' Keeps per-client, per-signature key objects in memory under string keys of the form
''' "k{idClient}s{idSign}": client 12 with signature 3 is stored as "k12s3", and signature 0 is the
''' client's own key. Every successful Add renews a 60-second expiry and starts timer 3. A
''' chkTimeKeys call made after that expiry empties the whole collection. Emptying the collection by
''' any route kills timer 3 and clears the shared loaded flag. That flag becomes True only when an
''' added key has KeysInited set, and it stays True until the collection empties or ResetKeysTime
''' runs.
''' </summary>
Public Class colKey
    Private Const MAX_LIFE_KEYS As Double = 60#

    Private mCol As New Dictionary(Of String, clsKey)
    Private cleaKeysTime As Date
    Private isKeysLoaded As Boolean

    ''' <summary>
    ''' Returns Nothing instead of throwing when no entry has that key, because the dictionary's
    ''' lookup exception is caught.
    ''' </summary>
    Public Function Item(ByVal idClient As Integer, Optional ByVal idSign As Integer = 0) As clsKey
        Try
            Dim ns As String = "k" & idClient.ToString.Trim & "s" & idSign.ToString.Trim
            Item = mCol(ns)
        Catch ex As Exception
            Item = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Pushes the expiry 60 seconds ahead without touching the stored keys. It drops the shared
    ''' loaded flag, so KeysClientInited then depends only on each key's own KeysInited.
    ''' </summary>
    Public Function ResetKeysTime() As Integer
        cleaKeysTime = Date.Now.AddSeconds(MAX_LIFE_KEYS)
        isKeysLoaded = False
    End Function

    Public Function Add(ByVal ckey As clsKey) As Boolean
        Try
            Dim ns As String = "k" & ckey.idClient.ToString.Trim & "s" & ckey.idSign.ToString.Trim
            ' An entry already stored under the same key is removed first, so the new object
            ' replaces it. Positive signatures are removed through RemoveSign and all others
            ' through Remove.
            If mCol.ContainsKey(ns) Then
                If ckey.idSign > 0 Then
                    Call RemoveSign(ckey.idClient, ckey.idSign)
                Else
                    Call Remove(ckey.idClient, 0)
                End If
            End If
            Call mCol.Add(ns, ckey)
            isKeysLoaded = isKeysLoaded Or ckey.KeysInited
            cleaKeysTime = Date.Now.AddSeconds(MAX_LIFE_KEYS)
            Call StartTimer(3)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reports success even when the key is absent, and the empty-collection check runs in both
    ''' cases.
    ''' </summary>
    Public Function Remove(ByVal idClient As Integer, Optional ByVal isSign As Integer = 0) As Boolean
        Dim ns As String = "k" & idClient.ToString.Trim & "s" & isSign.ToString.Trim
        Try
            If mCol.ContainsKey(ns) Then
                Call mCol.Remove(ns)
            End If
            If mCol.Count < 1 Then
                isKeysLoaded = False
                Call KillTimer(3)
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Unlike Remove, returns False when nothing was stored under that key.
    ''' </summary>
    Public Function RemoveSign(ByVal idClient As Integer, Optional ByVal idSign As Integer = -1) As Boolean
        Dim ns As String = "k" & idClient.ToString.Trim & "s" & idSign.ToString.Trim
        Try
            If mCol.ContainsKey(ns) Then
                Call mCol.Remove(ns)
                If mCol.Count < 1 Then
                    isKeysLoaded = False
                    Call KillTimer(3)
                End If
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Sub RemoveALL()
        Call mCol.Clear()
        isKeysLoaded = False
        Call KillTimer(3)
    End Sub

    Public Function chkTimeKeys() As Boolean
        If Date.Now > cleaKeysTime Then
            Call RemoveALL()
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' True only when the entry exists and either the collection-wide flag or that entry's
    ''' KeysInited is set; lookup errors yield False.
    ''' </summary>
    Public Function KeysClientInited(ByVal idClient As Integer, Optional ByVal idSign As Integer = 0) As Boolean
        Dim ckey As clsKey
        Dim ns As String = "k" & idClient.ToString.Trim & "s" & idSign.ToString.Trim
        Dim ISkeysLoaded As Boolean = False
        Try
            If mCol.ContainsKey(ns) Then
                ckey = mCol(ns)
                ISkeysLoaded = isKeysLoaded Or ckey.KeysInited
            End If
        Catch e As Exception
        End Try
        Return ISkeysLoaded
    End Function

    Private Function IsKeysInMemory() As Boolean
        Return isKeysLoaded
    End Function
End Class
