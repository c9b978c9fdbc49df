Imports BClient

' What BClient's Sub Main sets up before its window, for tests that run the program's code in-process:
' a fresh copy of the starter base in its own data folder, logged in as the demo client (1001, "demo").
Public Module TestBase
    Public ReadOnly BinDir As String = AppDomain.CurrentDomain.BaseDirectory

    Public Function OpenBase(Optional ByVal d As String = Nothing) As String
        If d Is Nothing Then d = Path.Combine(Path.GetTempPath(), "bct" & Guid.NewGuid.ToString("N")) & "/"
        pathData = d : pathWork = chkPath(BinDir)
        chkBoxes()
        File.Copy(Path.Combine(BinDir, "Client.mdb"), d & "Client.mdb")
        myFInfo = FileVersionInfo.GetVersionInfo(Path.Combine(BinDir, "BClient.exe"))
        Zlib_Initialize()
        db = New clsAccess
        Assert.True(db.Connect(d & "Client.mdb") And db.CheckTables())
        ClientUS = New clsClient
        Assert.True(ClientUS.GetFromDB(New frmLogin().GetPasswordA(1001, "demo")))
        opt = New clsOptions
        modMain.Keys = New colKey
        Return d
    End Function

    ' A key pair made by ClientGEN.EXE in folder: kind K the client's, B the bank's for that client, Snnn a signer's.
    Public Sub ClientGen(ByVal idClient As Integer, ByVal owner As String, ByVal kind As String, ByVal folder As String)
        Using p = Process.Start(New ProcessStartInfo(Path.Combine(BinDir, "ClientGEN.EXE"), idClient & " """ & owner & """ " & kind & " " & folder) With {.UseShellExecute = False})
            p.WaitForExit()
        End Using
    End Sub

    ' The pair of client idClient and the bank's pair for it, in their own folder.
    Public Function ClientAndBankKeys(ByVal idClient As Integer) As String
        Dim d As String = Path.Combine(Path.GetTempPath(), "keys" & idClient & "_" & Process.GetCurrentProcess.Id) & "/"
        Directory.CreateDirectory(d)
        ClientGen(idClient, "Иванов Иван Иванович", "K", d)
        ClientGen(idClient, "АКБ Банк", "B", d)
        Return d
    End Function

    ' Closes the program's dialogs and message boxes while a test runs, so a failure cannot hang it.
    Public Function CloseDialogs(Optional ByVal ms As Integer = 1500) As IDisposable
        Return New Threading.Timer(
            Sub()
                Try
                    For Each f As Windows.Forms.Form In Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form).ToArray
                        If f.Modal Then f.BeginInvoke(New Action(AddressOf f.Close))
                    Next
                Catch
                End Try
            End Sub, Nothing, ms, ms)
    End Function
End Module
