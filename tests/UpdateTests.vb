Imports System.Diagnostics
Imports System.Reflection
Imports System.Windows.Forms
Imports BClientUpdt

' BClientUpdt's update run (frmMain.StartUpdate, as Sub Main starts it, or the Start button) against a copy of
' stubs/update served by python3 -m http.server; the closing message box is read and closed by a timer.
Public Class UpdateTests
    Implements IDisposable
    Private ReadOnly T As String = Path.Combine(Path.GetTempPath(), "upd" & Guid.NewGuid.ToString("N")) & "/"

    Sub New()
        My.Computer.FileSystem.CopyDirectory(Path.GetDirectoryName(GetType(UpdateTests).Assembly.Location) & "/../../../../stubs/update", T & "site")
        pathWork = T & "work/" : pathData = T & "data/"
        Directory.CreateDirectory(pathData & "MAIL")
        Directory.CreateDirectory(pathWork)
        ' the installed client the updater looks for beside itself (ProductName BClient)
        Dim ab = AppDomain.CurrentDomain.DefineDynamicAssembly(New AssemblyName("BClient"), Emit.AssemblyBuilderAccess.Save, pathWork)
        ab.DefineDynamicModule("BClient.exe", "BClient.exe")
        ab.DefineVersionInfoResource("BClient", "1.0.0.0", "", "", "")
        ab.Save("BClient.exe")
    End Sub

    Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(T, True)
    End Sub

    ' Runs the update from the site (manual: typed address without the closing slash, then Start); returns the message.
    Function Run(manual As Boolean) As String
        Dim l As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        l.Start() : Dim port = CType(l.LocalEndpoint, Net.IPEndPoint).Port : l.Stop()
        Dim msg As String = Nothing, f As New frmMain
        Using py = Process.Start(New ProcessStartInfo("python3", "-m http.server --bind 127.0.0.1 " & port) With {
                .WorkingDirectory = T & "site", .UseShellExecute = False, .RedirectStandardError = True, .RedirectStandardOutput = True}),
              tm As New Timer With {.Interval = 200}
            For i = 1 To 50
                Try
                    Using New Net.Sockets.TcpClient("127.0.0.1", port) : End Using : Exit For
                Catch ex As Exception : Threading.Thread.Sleep(100)
                End Try
            Next
            AddHandler tm.Tick, Sub()
                                    For Each w As Form In Application.OpenForms.Cast(Of Form).ToArray()
                                        If w IsNot f Then msg = w.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)?.GetValue(w) : w.Close()
                                    Next
                                End Sub
            tm.Start()
            isRunManual = manual
            Try
                If manual Then
                    f.Show() : f.txAddr.Text = "http://127.0.0.1:" & port : f.btnStart.PerformClick()
                Else
                    f.SourceAddr = "http://127.0.0.1:" & port & "/" : f.Show() : f.StartUpdate("")
                End If
            Finally
                f.Close() : py.Kill()
            End Try
        End Using
        Return msg
    End Function

    <Fact>
    Sub FetchesChangedFilesOnly()
        Assert.Contains("Принято: 2" & vbCrLf & "Обновлено: 2", Run(False))
        Assert.True(File.Exists(pathData & "NEWS.TXT") And File.Exists(pathData & "MAIL/TARIFF.TXT"))
        Assert.Contains("модуль NEWS.TXT был обновлен", File.ReadAllText(pathData & "ClientUpdate.LOG", Text.Encoding.GetEncoding(1251)))
        Assert.StartsWith("У Вас установлена последняя версия", Run(False))
    End Sub

    <Fact>
    Sub BadCrcIsAnErrorExeStaysInMail()
        Dim b = File.ReadAllBytes(T & "site/NEWS.TXT")
        b(0) = b(0) Xor 1 : File.WriteAllBytes(T & "site/NEWS.TXT", b)
        File.Move(T & "site/TARIFF.TXT", T & "site/TARIFF.exe")
        File.WriteAllText(T & "site/Info.xml", File.ReadAllText(T & "site/Info.xml").Replace("TARIFF.TXT", "TARIFF.exe").Replace("<Path>MAIL</Path>", "<Path/>"))
        Dim m = Run(False)
        Assert.Contains("Обновлено: 0" & vbCrLf & "Ошибок: 1", m)
        Assert.False(File.Exists(pathData & "NEWS.TXT") Or File.Exists(pathData & "MAIL/NEWS.TXT") Or File.Exists(pathData & "TARIFF.exe"))
        Assert.True(File.Exists(pathData & "MAIL/TARIFF.exe"))
    End Sub

    <Fact>
    Sub ManualStartWithTypedAddress()
        Assert.Contains("Принято: 2" & vbCrLf & "Обновлено: 2", Run(True))
    End Sub
End Class
