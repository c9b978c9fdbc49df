''' <summary>
''' The file of documents passed to a co-signer ("НаПодписьMMdd.000"), encrypted with the client's
''' keys and decrypted back.
''' </summary>
Public Class clsDocsToSign
    ' The text is encrypted for the client's own public key and signed with his private key
    ' (PUBLIC_K/PRIVAT_K), so any install of the same client opens it.
    Public Shared Function CrStr_EPClient(ByVal sIn As String, ByRef sOut As String) As Boolean
        Dim bIn As Byte() = System.Text.Encoding.GetEncoding(1251).GetBytes(sIn), res As Integer
        Return CryptBuffClientID(bIn, bIn.Length, sOut, ClientUS.idClient, res, False)
    End Function

    Public Shared Function DecrData_EPClient(ByVal bIn() As Byte, ByRef sOut As String) As Boolean
        Dim bOut As Byte() = Nothing, nOut, res As Integer
        If Not DeCryptBuffer(bIn, bOut, nOut, ClientUS.idClient, res, False) Then Return False
        sOut = System.Text.Encoding.GetEncoding(1251).GetString(bOut, 0, nOut)
        Return True
    End Function
End Class
