' Stand-in for the bank's exchange server, the peer of ClientPlus: it speaks the protocol of
' 002_ClientPlus/src/clsClntPlus.vb and bDef.vb on 127.0.0.1, stores what the client uploads in an
' inbox folder, sends every file of an outbox folder (deleting each one the client has taken), then BYE.
' Start: mono BankServer.exe <port> <inbox> <outbox> [idClient]  (with idClient, other clients get BYE)
Public Module BankServer
    Private ReadOnly cp As Text.Encoding = Text.Encoding.GetEncoding(1251)

    Sub Main(args() As String)
        Dim l As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        l.Start()
        Console.WriteLine("Сервер обмена 127.0.0.1:" & args(0))
        Serve(l, args(1), args(2), If(args.Length > 3, CInt(args(3)), -1))
    End Sub

    ' Serves sessions one after another until the listener is stopped.
    Public Sub Serve(l As TcpListener, inbox As String, outbox As String, idClient As Integer)
        Do
            Dim c As TcpClient
            Try
                c = l.AcceptTcpClient()
            Catch
                Return
            End Try
            Using c
                c.ReceiveTimeout = 30000
                Try
                    Seans(c.GetStream(), inbox, outbox, idClient)
                Catch ex As Exception
                    Console.WriteLine(MSG_ERR & ex.Message)
                End Try
            End Using
        Loop
    End Sub

    ' HELLO -> READY (or BYE with the reason); the client's files: STARTDATA name+size -> READYRECEIVE
    ' name+1, blocks "B|E+count+data" each -> OK (ISERROR for one whose check byte is wrong); the
    ' client's READY; then each outbox file the same way the other round; BYE, answered by the client's BYE.
    Private Sub Seans(s As NetworkStream, inbox As String, outbox As String, idClient As Integer)
        Dim id As Integer, txt As String = "", p() As String, typ As Byte
        If Read(s, id, txt) <> TYP_HELLO Then Return
        Console.WriteLine(MSG_CLIENT & id & ": " & txt)
        If idClient >= 0 And id <> idClient Then Send(s, TYP_BYE, id, MSG_ERR_CLIENT) : Return
        Send(s, TYP_READY, id, "")
        Do
            typ = Read(s, id, txt)
            If typ = TYP_READY Then Exit Do
            If typ <> TYP_STARTDATA Then Return
            p = txt.Split("+"c)
            Send(s, TYP_READYRECEIVE, id, p(0) & "+1")
            Dim data As New MemoryStream, blk() As String = {""}
            Do
                typ = Read(s, id, txt)
                If typ = TYP_ERR Then Send(s, TYP_ISERROR, id, "") : Continue Do ' spoilt on the line: the client sends it again
                If typ <> TYP_BLOCK Then Return
                blk = txt.Split(New Char() {"+"c}, 3)
                data.Write(cp.GetBytes(blk(2)), 0, CInt(blk(1)))
                Send(s, TYP_OK, id, "")
            Loop Until blk(0) = C_END_DATA
            If data.Length = CLng(p(1)) Then
                File.WriteAllBytes(Path.Combine(inbox, Path.GetFileName(p(0))), data.ToArray())
                Console.WriteLine(MSG_RECEIVE & MSG_FILE & p(0))
            End If
        Loop
        For Each fpath In Directory.GetFiles(outbox)
            Dim b = File.ReadAllBytes(fpath), name = Path.GetFileName(fpath), poz As Integer
            If b.Length = 0 Then Continue For
            Send(s, TYP_STARTDATA, id, name & "+" & b.Length)
            Do  ' the client names the 1-based position to start from; one past the end is refused
                If Read(s, id, txt) <> TYP_READYRECEIVE Then Return
                p = txt.Split("+"c)
                poz = CInt(p(1))
                If p(0) = name And poz >= 1 And poz <= b.Length + 1 Then Exit Do
                Send(s, TYP_ISERROR, id, "")
            Loop
            Dim n = LENBUFDATA, cnt As Integer
            Do  ' a refused block goes again, halved, as the client's own sender does
                cnt = Math.Min(n, b.Length - poz + 1)
                Send(s, TYP_BLOCK, id, If(cnt = 0, C_END_DATA & "+0+" & ChrW(20), C_BLOCK_DATA & "+" & cnt & "+" & cp.GetString(b, poz - 1, cnt)))
                typ = Read(s, id, txt)
                If typ = TYP_OK Then
                    poz += cnt
                ElseIf typ = TYP_ISERROR And n > 1 Then
                    n \= 2
                Else
                    Return
                End If
            Loop Until typ = TYP_OK And cnt = 0
            File.Delete(fpath)
            Console.WriteLine(MSG_SEND & MSG_FILE & name)
        Next
        Send(s, TYP_BYE, id, "")
        Read(s, id, txt)
    End Sub

    ' Frame as clsClntPlus.PackBuf makes it: type, client number (4 bytes), text length (4 bytes), text
    ' (cp1251, coded by Burn), XOR of all bytes before, and one byte more.
    Private Sub Send(s As Stream, typ As Byte, id As Integer, txt As String)
        Dim t = Burn(cp.GetBytes(txt), id), b(t.Length + 10) As Byte
        b(0) = typ
        BitConverter.GetBytes(id).CopyTo(b, 1)
        BitConverter.GetBytes(t.Length).CopyTo(b, 5)
        t.CopyTo(b, 9)
        For i = 0 To t.Length + 8
            b(t.Length + 9) = b(t.Length + 9) Xor b(i)
        Next
        s.Write(b, 0, b.Length)
    End Sub

    Private Function Read(s As Stream, ByRef id As Integer, ByRef txt As String) As Byte
        Dim h = ReadBytes(s, 9)
        id = BitConverter.ToInt32(h, 1)
        Dim t = ReadBytes(s, BitConverter.ToInt32(h, 5) + 2) ' the text, the check byte and the one more
        Dim bcc As Byte = 0
        For i = 0 To 7 + t.Length
            bcc = bcc Xor If(i < 9, h(i), t(i - 9))
        Next
        ReDim Preserve t(t.Length - 3)
        txt = cp.GetString(Burn(t, id))
        Return If(bcc = 0, h(0), TYP_ERR) ' the XOR of the header, the text and the check byte is 0
    End Function

    Private Function ReadBytes(s As Stream, n As Integer) As Byte()
        Dim b(n - 1) As Byte, i, k As Integer
        While i < n
            k = s.Read(b, i, n - i)
            If k = 0 Then Throw New EndOfStreamException()
            i += k
        End While
        Return b
    End Function

    ' clsClntPlus.Burn and getN: byte i is XORed with a key made from the digits of id + 1 + (i mod 10).
    Private Function Burn(t() As Byte, id As Integer) As Byte()
        Dim r(t.Length - 1) As Byte, mask As Byte
        For i = 0 To t.Length - 1
            mask = 0
            For Each c In Trim(Str(id + 1 + i Mod 10))
                mask = mask Xor AscW(c)
                If mask < 254 Then mask += 1
            Next
            r(i) = t(i) Xor If(mask = 0, 77, mask)
        Next
        Return r
    End Function
End Module
