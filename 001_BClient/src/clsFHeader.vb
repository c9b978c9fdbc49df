Imports System.IO

Public Class clsFHeader

    Dim last_error As String = ""
    Public Function GetHeader(ByVal fullname As String, ByVal namesend As String) As String
        Try
            Dim txt As String = "%TYPE%=FILE" & vbCrLf & "%SIZE%=" & FileLen(fullname) & vbCrLf & "%INAME%=" & namesend & vbCrLf & "%ONAME%=" & Path.GetFileName(fullname) & vbCrLf & "%HASH%=" & Me.getHash(fullname)
            Return txt
        Catch ex As Exception
            Return ""
        End Try
    End Function
    Public Function GetPrefix(ByVal isMultiFile As Boolean) As String
        Dim txt As String = "00" & IIf(isMultiFile, "1", "0") & "_"
        Return txt
    End Function
    Public Function GetError() As String
        Return last_error
    End Function

    Private Function getHash(ByRef fullname As String) As String
        Dim ok As String = ""
        Dim XOR1(7) As Byte
        Dim XOR2(7) As Byte

        XOR1(0) = 1 : XOR1(1) = 2 : XOR1(2) = 3 : XOR1(3) = 4 : XOR1(4) = 5 : XOR1(5) = 6 : XOR1(6) = 7 : XOR1(7) = 8
        XOR2(0) = 8 : XOR2(1) = 7 : XOR2(2) = 6 : XOR2(3) = 5 : XOR2(4) = 4 : XOR2(5) = 3 : XOR2(6) = 2 : XOR2(7) = 1
        Dim data() As Byte = New Byte() {}
        Dim windows As Integer = XOR1.Length, pos As Integer
        Dim result As String = ""
        If Not LoadBinFile(fullname, data, Me.last_error) Then
            Return ok
        End If
        Try
            For pos = 0 To data.Length - 1
                If pos + windows > data.Length - 1 Then windows = data.Length - pos
                For p As Integer = 0 To windows - 1
                    XOR1(p) = XOR1(p) Xor data(pos + p)
                    XOR2(p) = XOR2(p) Xor XOR1(p)
                Next
                pos += (windows - 1)
            Next
            For j As Integer = 0 To XOR1.Length - 1
                result += Conversion.Hex(XOR1(j)) & Conversion.Hex(XOR2(j))
            Next
            ok = result
            ReDim data(0)
        Catch ex As Exception
            ok = ""
        End Try

        Return ok
    End Function

End Class
