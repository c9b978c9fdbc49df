Imports System.Data.Common

''' <summary>
''' A message type from table common: comname is its name, comcode its code, whose first letters
''' (Т, Б, Д, С, В, К) are the key that CreateMessageObject and the message files use.
''' </summary>
Public Class clsTypeRequest
    Public Name As String = ""
    Public Code As String = ""
    Public key As String = ""

    Public Function FromFields(ByRef fld As DbDataReader) As Boolean
        Name = ("" & fld("comname").ToString).Trim
        Code = ("" & fld("comcode").ToString).Trim
        key = Left(Code, 2)
        Return key.Length > 0
    End Function
End Class
