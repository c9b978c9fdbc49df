Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports System.Windows.Forms
Imports System.Xml.Serialization

' ClientPlus's exchange run (frmMain with clsJob and clsClntPlus) against the BankServer stand-in on loopback.
Public Class ExchangeTests
    Implements IDisposable
    Private ReadOnly root As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly data As String = root & "/DorveLix.Net/"
    Private ReadOnly inbox As String = root & "/inbox/", outbox As String = root & "/outbox/"
    Private ReadOnly listeners As New List(Of TcpListener)
    Private boxes As String = ""

    Sub New()
        For Each d In {"IN", "IN.TMP", "OUT", "MAIL", "BACKUP"}
            Directory.CreateDirectory(data & d)
        Next
        Directory.CreateDirectory(inbox)
        Directory.CreateDirectory(outbox)
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", root)
    End Sub

    Sub Dispose() Implements IDisposable.Dispose
        listeners.ForEach(Sub(l) l.Stop())
        Directory.Delete(root, True)
    End Sub

    Private Function Listen(serve As Action(Of TcpListener)) As Integer
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        listeners.Add(l)
        Dim t As New Thread(Sub() serve(l)) With {.IsBackground = True}
        t.Start()
        Return CType(l.LocalEndpoint, IPEndPoint).Port
    End Function

    Private Function Server(Optional idClient As Integer = -1) As Integer
        Return Listen(Sub(l) BankServer.BankServer.Serve(l, inbox, outbox, idClient))
    End Function

    ' A line to the server that breaks after it has carried `cut` bytes to the client.
    Private Function Line(port As Integer, cut As Integer) As Integer
        Return Listen(Sub(l)
                          Using c = l.AcceptTcpClient(), s As New TcpClient("127.0.0.1", port)
                              c.GetStream().CopyToAsync(s.GetStream())
                              Dim b(cut - 1) As Byte, n = 0, k = 1
                              While n < cut And k > 0
                                  k = s.GetStream().Read(b, 0, cut - n)
                                  c.GetStream().Write(b, 0, k)
                                  n += k
                              End While
                          End Using
                      End Sub)
    End Function

    ' A line to the server that hands each piece of the server's answers on in two parts, and spoils the check
    ' byte of the client's nth block once.
    Private Function NoisyLine(port As Integer, nth As Integer) As Integer
        Return Listen(Sub(l)
                          Using c = l.AcceptTcpClient(), s As New TcpClient("127.0.0.1", port)
                              Dim down As New Thread(Sub()
                                                         Dim b(1023) As Byte, k = 1
                                                         Try
                                                             While k > 0
                                                                 k = s.GetStream().Read(b, 0, b.Length)
                                                                 c.GetStream().Write(b, 0, Math.Min(k, 5))
                                                                 Thread.Sleep(50)
                                                                 c.GetStream().Write(b, Math.Min(k, 5), k - Math.Min(k, 5))
                                                             End While
                                                         Catch
                                                         End Try
                                                     End Sub) With {.IsBackground = True}
                              down.Start()
                              Dim r As New BinaryReader(c.GetStream()), h = r.ReadBytes(9), n = 0
                              Try
                                  While h.Length = 9
                                      Dim t = r.ReadBytes(BitConverter.ToInt32(h, 5) + 2) ' the text, the check byte and one more
                                      If h(0) = 53 Then n += 1 : If n = nth Then t(t.Length - 2) = t(t.Length - 2) Xor CByte(1) ' 53: TYP_BLOCK
                                      s.GetStream().Write(h.Concat(t).ToArray(), 0, 9 + t.Length)
                                      h = r.ReadBytes(9)
                                  End While
                              Catch
                              End Try
                          End Using
                      End Sub)
    End Function

    ' Writes Job.xml as BClient does (none for port 0) and runs ClientPlus's window until it closes by
    ' itself, answering its message boxes, or (with inst) ClientPlus.exe from that install folder as BClient starts
    ' it; returns the Result of Job.xml.end (of the copy it may have restarted).
    Private Function Run(Optional port As Integer = 0, Optional count As Short = 1, Optional inst As String = Nothing) As String
        Dim x As New XmlSerializer(GetType(ClientPlus.clsJob))
        If port > 0 Then
            Using s = File.Create(data & "Job.xml")
                x.Serialize(s, New ClientPlus.clsJob With {.idClient = 7, .IPAddress = "127.0.0.1", .IPPort = port, .IPCount = count, .IPTimeOut = 1})
            End Using
        End If
        If inst IsNot Nothing Then
            Using p = Process.Start(New ProcessStartInfo("mono", """" & inst & "ClientPlus.exe"" /V=1.0") With {.UseShellExecute = False, .WorkingDirectory = data})
                If Not p.WaitForExit(60000) Then p.Kill()
            End Using
            For i = 1 To 300 ' a copy it restarted writes Job.xml.end after the first has ended
                Try
                    Using s = File.OpenRead(data & "Job.xml.end")
                        Return CType(x.Deserialize(s), ClientPlus.clsJob).Result
                    End Using
                Catch ex As Exception When i < 300
                    Thread.Sleep(100)
                End Try
            Next
        End If
        Dim t As New Thread(Sub()
                                Dim f As New ClientPlus.frmMain, w As New Windows.Forms.Timer With {.Interval = 200}, n = 0
                                AddHandler w.Tick, Sub()
                                                       n += 1
                                                       For Each b In Application.OpenForms.Cast(Of Form).Where(Function(o) o IsNot f Or n > 600).ToList()
                                                           boxes &= b.Text
                                                           b.Close()
                                                       Next
                                                   End Sub
                                w.Start()
                                Application.Run(f)
                                w.Dispose()
                            End Sub)
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
        t.Join()
        Using s = File.OpenRead(data & "Job.xml.end")
            Return CType(x.Deserialize(s), ClientPlus.clsJob).Result
        End Using
    End Function

    <Fact>
    Sub ExchangeSendsOutAndFetchesIn()
        Dim up(3000000) As Byte, down(3000000) As Byte ' each transfer outlasts the client's 10-second answer timer
        Call New Random(3).NextBytes(up)
        Call New Random(1).NextBytes(down)
        File.WriteAllBytes(data & "OUT/pay.dat", up)
        File.WriteAllBytes(outbox & "st.dat", down)
        Dim res = Run(Server())
        Assert.Equal(up, File.ReadAllBytes(inbox & "pay.dat"))
        Assert.Equal(down, File.ReadAllBytes(data & "IN/st.dat"))
        Assert.Empty(Directory.GetFiles(data & "OUT"))
        Assert.Empty(Directory.GetFiles(outbox))
        Assert.Contains("Передан файл pay.dat (3000001 байт)", res)
        Assert.Contains("Принят файл - st.dat, 3000001 байт", res)
        Assert.False(File.Exists(data & "Job.xml.run"))
    End Sub

    <Fact>
    Sub NoJobAsksAndEndsEmpty()
        Assert.Equal("", Run())
        Assert.EndsWith("Внимание", boxes) ' (in the test, isUpdate first misses ClientPlus.exe beside the runner)
    End Sub

    <Fact>
    Sub ServerRefusesWithBye()
        File.WriteAllBytes(data & "OUT/pay.dat", {1})
        File.WriteAllBytes(outbox & "st.dat", {2})
        Assert.Contains("Ошибка (0)- Клиента нет в списке разрешенных!", Run(Server(5)))
        Assert.True(File.Exists(data & "OUT/pay.dat"))
        Assert.Empty(Directory.GetFiles(data & "IN"))
    End Sub

    <Fact>
    Sub DownloadResumes()
        Dim a(4999) As Byte, b(299) As Byte, c(99999) As Byte
        Dim r As New Random(2)
        r.NextBytes(a) : r.NextBytes(b) : r.NextBytes(c)
        File.WriteAllBytes(outbox & "a.dat", a)
        File.WriteAllBytes(outbox & "b.dat", b)
        File.WriteAllBytes(data & "IN.TMP/a.dat", a.Take(1000).ToArray()) ' resumed from byte 1001
        File.WriteAllBytes(data & "IN.TMP/b.dat", New Byte(499) {})        ' longer than b: refused, fetched anew
        Run(Server())
        Assert.Equal(a, File.ReadAllBytes(data & "IN/a.dat"))
        Assert.Equal(b, File.ReadAllBytes(data & "IN/b.dat"))
        ' lines that break after whole frames and inside one (READY 11 bytes, STARTDATA 23, blocks 529)
        File.WriteAllBytes(outbox & "c.dat", c)
        Dim port = Server()
        For Each cut In {34 + 60 * 529, 34 + 50 * 529 + 200}
            Run(Line(port, cut))
            Assert.InRange(New FileInfo(data & "IN.TMP/c.dat").Length, 1, c.Length - 1)
        Next
        Run(port)
        Assert.Equal(c, File.ReadAllBytes(data & "IN/c.dat"))
    End Sub

    ' Answers that arrive in parts still make whole telegrams, and a last data block the server refuses goes again.
    <Fact>
    Sub NoisyLineStillCarriesTheFiles()
        Dim up(599) As Byte, down(299) As Byte ' up: blocks of 400 and 200 bytes, then the end block
        Call New Random(4).NextBytes(up)
        Call New Random(5).NextBytes(down)
        File.WriteAllBytes(data & "OUT/pay.dat", up)
        File.WriteAllBytes(outbox & "st.dat", down)
        Run(NoisyLine(Server(), 2))
        Assert.Equal(up, File.ReadAllBytes(inbox & "pay.dat"))
        Assert.Equal(down, File.ReadAllBytes(data & "IN/st.dat"))
    End Sub

    <Fact>
    Sub IPCountSessions()
        Dim res = Run(Server(), 3)
        Assert.Equal(3, Split(res, "Соединение с банком").Length - 1)
    End Sub

    ' ClientPlus.exe with another product version (major and minor part) and maker in its version resource.
    Private Shared Function Build(exe As Byte(), version As Integer, maker As String) As Byte()
        Dim b = CType(exe.Clone(), Byte()), l1 = Text.Encoding.GetEncoding(28591), t = l1.GetString(b)
        BitConverter.GetBytes(version).CopyTo(b, t.IndexOf(l1.GetString({&HBD, &H4, &HEF, &HFE}), StringComparison.Ordinal) + 16)
        Text.Encoding.Unicode.GetBytes(maker).CopyTo(b, t.LastIndexOf(l1.GetString(Text.Encoding.Unicode.GetBytes("Пермь")), StringComparison.Ordinal))
        Return b
    End Function

    ' ClientPlus.exe from a copy of the install folder: a newer build of the same maker in MAIL replaces it at its
    ' start (the old one to BACKUP) and the restarted copy runs the exchange; a foreign maker's or an older one stays.
    <Fact>
    Sub NewerBuildInMailIsSwappedInAtStart()
        Dim inst = root & "/inst/", bin = Path.Combine(BinDir, "../../../../bin/"), port = Server()
        Directory.CreateDirectory(inst)
        For Each f In Directory.GetFiles(bin, "ClientPlus.exe*").Concat(Directory.GetFiles(bin, "System.*.dll"))
            File.Copy(f, inst & Path.GetFileName(f))
        Next
        Dim exe = File.ReadAllBytes(inst & "ClientPlus.exe")
        For Each other In {Build(exe, &H10001, "Тверь"), Build(exe, 9, "Пермь")}
            File.WriteAllBytes(data & "MAIL/ClientPlus.exe", other)
            Assert.Contains("Соединение с банком", Run(port, inst:=inst))
            Assert.Equal(exe, File.ReadAllBytes(inst & "ClientPlus.exe"))
            Assert.True(File.Exists(data & "MAIL/ClientPlus.exe"))
        Next
        Dim newer = Build(exe, &H10001, "Пермь")
        File.WriteAllBytes(data & "MAIL/ClientPlus.exe", newer)
        Assert.Contains("Соединение с банком", Run(port, inst:=inst))
        Assert.Equal(newer, File.ReadAllBytes(inst & "ClientPlus.exe"))
        Assert.Equal(exe, File.ReadAllBytes(data & "BACKUP/ClientPlus.1_0_0_0"))
        Assert.False(File.Exists(data & "MAIL/ClientPlus.exe"))
    End Sub
End Class
