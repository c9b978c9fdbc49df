' Converts text to and from Base64 through Windows-1251 bytes, so only characters that code page
' can hold survive a round trip.
Imports System.Text

Public Class clsBase64
    Public Shared Function Encode(ByRef strDatos As String) As String
        Dim arrBytes As Byte() = System.Text.Encoding.GetEncoding(1251).GetBytes(strDatos)
        Return Convert.ToBase64String(arrBytes)
    End Function

    Public Shared Function Decode(ByRef strDatos As String) As String
        Dim arrBytes() As Byte = Convert.FromBase64String(strDatos)
        Return System.Text.Encoding.GetEncoding(1251).GetString(arrBytes)
    End Function
End Class
