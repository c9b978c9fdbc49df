Imports System.Net
Imports System.Net.Sockets
Imports BClient

' BClient's auto mode as a scheduler starts it: BClient.exe /K= /P= /B= /F= from the install folder, in its own
' data folder, with the BankServer stand-in on 127.0.0.1.
Public Class AutoModeTests
    Implements IDisposable
    ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "auto" & Guid.NewGuid.ToString("N"))
    ReadOnly Keys As String = Root & "/keys/", Inbox As String = Root & "/inbox/", Export As String = Root & "/exp.txt"
    ReadOnly Listener As New TcpListener(IPAddress.Loopback, 0)

    Sub New()
        OpenBase(Root & "/DorveLix.Net/")
        Directory.CreateDirectory(Keys) : Directory.CreateDirectory(Inbox) : Directory.CreateDirectory(Root & "/outbox")
        For Each kind In {"K", "B"}
            ClientGen(ClientUS.idClient, "Иванов И.И.", kind, Keys)
        Next
        Listener.Start()
        Dim t As New Threading.Thread(Sub() BankServer.BankServer.Serve(Listener, Inbox, Root & "/outbox/", -1)) With {.IsBackground = True}
        t.Start()
        opt.LoadOptions()
        opt.IPAddress = "127.0.0.1" : opt.IPPort = CType(Listener.LocalEndpoint, IPEndPoint).Port : opt.IPCount = 1 : opt.IPTimeOut = 2
        opt.sKeyPath = Keys : opt.isAutoUpdate = False
        opt.SaveOptions()
        Dim p As New clsPlatd With {.TDOC = "П", .NPLAT = "7", .DPLAT = Today, .OperDate = Today, .SPLAT = 700D, .Nazn = "Оплата по счёту №7", .Docstat = G_STATUS_DOC.GB_D_SAVE}
        p.a.RSCH = ClientUS.GetRSCH() : p.a.Bank.BIC = "045773756" : p.a.INN = ClientUS.INN : p.a.Name = ClientUS.ClientName
        p.b.RSCH = "40702810900000000002" : p.b.Bank.BIC = "045773756" : p.b.INN = "5902000000" : p.b.Name = "ООО Получатель"
        p.ToDB(False)
        db.Close()
    End Sub

    Sub Dispose() Implements IDisposable.Dispose
        Listener.Stop()
        ' the key timer that reading the bank's files starts on the main window (its warnings would stop later tests)
        If IfrmStart IsNot Nothing Then KillTimer(3)
    End Sub

    ' Runs BClient.exe until it ends by itself without an error (False when it is still running after the time
    ' given).
    Function RunBClient(args As String, seconds As Integer) As Boolean
        Dim si As New ProcessStartInfo("mono", """" & Path.GetFullPath(Path.Combine(BinDir, "../../../../bin/BClient.exe")) & """ " & args) With {.UseShellExecute = False}
        si.EnvironmentVariables("XDG_CONFIG_HOME") = Root
        Using p = Process.Start(si)
            If p.WaitForExit(seconds * 1000) Then Return p.ExitCode = 0
            p.Kill()
            Return False
        End Using
    End Function

    <Fact>
    Sub AutoModeRequestsExchangesExportsAndEnds()
        Assert.True(RunBClient("/K=1001 /P=demo /B=10 /F=" & Export, 150))
        Assert.Contains("7", File.ReadAllText(Export, Text.Encoding.GetEncoding(1251)))
        ' The statement and document requests for the last /B days reached the bank.
        pathWork = Keys
        Dim types As New List(Of String)
        For Each f In Directory.GetFiles(Inbox)
            Dim m As clsMessage = FromClient(BankKey(Keys, 1), Inbox, Path.GetFileName(f))
            types.Add(m.MessageType)
            Assert.Contains(Format(Today.AddDays(-10), "dd.MM.yyyy"), m.Text)
        Next
        Assert.Equal({"В", "Д"}, types.OrderBy(Function(t) t).ToArray)
    End Sub

    <Fact>
    Sub AWrongPasswordEndsItWithNothingDone()
        Assert.True(RunBClient("/K=1001 /P=wrong /F=" & Export, 40))
        Assert.False(File.Exists(Export))
        Assert.Empty(Directory.GetFiles(Inbox))
    End Sub
End Class
