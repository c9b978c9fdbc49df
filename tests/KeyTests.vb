Imports System.Diagnostics
Imports System.Text
Imports BClient

' Keys made by ClientGEN.EXE for client 7: the client's pair (K) and the bank's pair for it (B).
Public Class KeyTests
    Implements IDisposable
    ' Closes the program's message boxes, so that a failing read fails the test instead of hanging it.
    ReadOnly Closer As New Threading.Timer(
        Sub()
            Try
                For Each f As Windows.Forms.Form In Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form).ToArray
                    f.BeginInvoke(New Action(AddressOf f.Close))
                Next
            Catch
            End Try
        End Sub, Nothing, 2000, 2000)
    Shared ReadOnly Dir As String = ClientAndBankKeys(7)
    Shared ReadOnly Win As Encoding = Encoding.GetEncoding(1251)
    Const Text As String = "Платёж №5 за товар, НДС не облагается"

    Sub New()
        pathWork = Dir : opt.sKeyPath = Dir : ClientUS.idClient = 7 : modMain.Keys = New colKey
    End Sub

    Sub Dispose() Implements IDisposable.Dispose
        Closer.Dispose()
        ' the key timer the read keys started on the main window (its warnings would stop later tests)
        If IfrmStart IsNot Nothing Then KillTimer(3)
    End Sub

    ' The bank's side: its private key and the client's public key.
    Shared Function BankKey() As clsKey
        Dim k As New clsKey, id As Integer
        Assert.True(ReadKey(KEY_TYPE.K_PRIVATE, id, Dir & "PRIVAT_B.7", k) And ReadKey(KEY_TYPE.K_PUBLIC, id, Dir & "PUBLIC_K.7", k))
        Return k
    End Function

    <Fact>
    Sub KeysFromClientGenAreRead()
        Dim key As clsKey = InitKeysClient(7)
        Assert.Equal(G_KEYS_READ_RESULT.G_KEYS_READ_OK, key.ReadResult)
        Assert.Equal("Иванов Иван Иванович", key.OwnerGetFIO(True))
        Assert.Equal("АКБ Банк", key.OwnerGetFIO(False))
        Assert.Equal(7, key.OwnerGetKEYIdCln(True))
        Assert.Equal(Date.Today, key.KeyDate(False))
        Dim fromFile As clsKey = Nothing
        Assert.Equal(GetKeySign(key.PUBLIC_KEY), GetKeySignFromFile(Dir & "PUBLIC_B.7", fromFile))
    End Sub

    <Fact>
    Sub EncryptionRoundTripsBothWays()
        Dim src As Byte() = Win.GetBytes(Text), s As String = "", r As Integer, dst As Byte() = Nothing, n As Integer
        Assert.True(CryptBuffClientID(src, src.Length, s, 7, r))
        Assert.True(DeCryptBuffByKey(Win.GetBytes(s), dst, n, BankKey(), r))
        Assert.Equal(Text, Win.GetString(dst, 0, n))
        ' Only the bank opens what the client sent.
        Assert.False(DeCryptBuffer(Win.GetBytes(s), dst, n, 7, r))
        Assert.Equal(CInt(G_CRYPT_SIGN_NOT_OK), r)
        Assert.True(CryptBuffByKey(src, src.Length, s, BankKey(), r))
        ' A changed character fails the sender's signature.
        Assert.False(DeCryptBuffer(Win.GetBytes(s.Remove(60, 1).Insert(60, If(s(60) = "A", "B", "A"))), dst, n, 7, r))
        Assert.Equal(CInt(G_CRYPT_SIGN_NOT_OK), r)
        Assert.True(DeCryptBuffer(Win.GetBytes(s), dst, n, 7, r))
        Assert.Equal(Text, Win.GetString(dst, 0, n))
    End Sub

    <Fact>
    Sub SignatureVerifiesAndTamperedTextFails()
        Dim key As clsKey = InitKeysClient(7, False), sign As String = ""
        Assert.Equal(0, GetSignToStr(Text, key, sign))
        Assert.EndsWith(vbCrLf, sign)
        Assert.Equal(0, GetDeSignToStr(Text, key, sign))
        Assert.Equal(CInt(G_CRYPT_SIGN_NOT_OK), GetDeSignToStr(Text.Replace("5", "6"), key, sign))
    End Sub

    <Fact>
    Sub EditedKeyFileIsRefused()
        Dim lines As String() = File.ReadAllLines(Dir & "PRIVAT_K.7", Win)
        File.WriteAllText(Dir & "PRIVAT_X.7", lines(0).Replace("7:", "8:") & vbCrLf & lines(1) & vbCrLf & lines(2) & vbCrLf, Win)
        Dim k As New clsKey, id As Integer
        Assert.False(ReadKey(KEY_TYPE.K_PRIVATE, id, Dir & "PRIVAT_X.7", k))
        Assert.Equal(G_KEYS_READ_RESULT.G_KEYS_READ_NOT_FOUND_PRIVATE, k.ReadResult)
    End Sub
End Class
