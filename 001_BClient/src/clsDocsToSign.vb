''' <summary>
''' The file of documents passed to a co-signer ("НаПодписьMMdd.000"), encrypted with the client's
''' keys and decrypted back.
''' </summary>
Public Class clsDocsToSign
    Public Shared Function CrStr_EPClient(ByVal sIn As String, ByRef sOut As String) As Boolean
        Return False
    End Function

    Public Shared Function DecrData_EPClient(ByVal bIn() As Byte, ByRef sOut As String) As Boolean
        Return False
    End Function
End Class
