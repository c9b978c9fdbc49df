Imports System.Reflection
Imports System.Reflection.Emit
Imports System.Windows.Forms
Imports BClient

' Base maintenance, clients in the base and the version check of the self-update, as the main window's menus run them.
Public Class BaseTests
    ReadOnly Dir As String = OpenBase()

    Function Count(ByVal table As String) As Integer
        Dim rs = db.dbSelect("select count(*) from " & table)
        rs.Read() : Count = CInt(rs(0)) : rs.Close()
    End Function

    <Fact>
    Sub CompactionKeepsTheRowsAndTheBaseInTheDataFolder()
        For i = 1 To 20 : GenerateEvent("ТЕСТ", "событие " & i) : Next
        Dim n = Count("events")
        Assert.True(CompactBD())
        Assert.True(File.Exists(Dir & "Client.mdb") And File.Exists(Dir & "BACKUP/Client.OLD"))
        Assert.Equal(n, Count("events"))
        Assert.Equal(1, Count("client"))
    End Sub

    ' Answers the dialogs as the user does: the login form with client 1002 and its password, the folder
    ' dialog (opened at the folder last chosen) and the message boxes with their default button.
    Function Answer() As IDisposable
        Dim t As New Timer With {.Interval = 300}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms.Cast(Of Form).Where(Function(w) w.Modal).ToArray
                                   Dim l = TryCast(f, frmLogin)
                                   If l Is Nothing Then f.AcceptButton.PerformClick() : Continue For
                                   l.cmbCode.SelectedIndex = l.cmbCode.Items.Count - 1 : l.txPassword.Text = "demo" : l.btnOK.PerformClick()
                               Next
                           End Sub
        t.Start()
        Return t
    End Function

    <Fact>
    Sub AClientIsAddedFromAnotherBaseOnceAndDeleted()
        Directory.CreateDirectory(Dir & "new")
        File.Copy(Dir & "Client.mdb", Dir & "new/Client.mdb")
        Dim other As New clsAccess
        other.Connect(Dir & "new/Client.mdb")
        other.dbUpdate("client", New Dictionary(Of String, Object) From {{"idcln", 2}, {"clncodpred", "1002"}}, "")
        other.dbUpdate("schet", New Dictionary(Of String, Object) From {{"idcln", 2}}, "")
        other.Close()
        GetType(modMain).GetField("last_path", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, Dir & "new/")
        Using Answer()
            Assert.Equal(2, AddClientToBase())
            Assert.Equal(-1, AddClientToBase())
            ClientCount = ClientUS.getClientCount()
            Assert.Equal(2, Count("schet"))
            Assert.True(DelClientFromBase())
        End Using
        Assert.Equal(1S, ClientUS.getClientCount())
        Assert.Equal(1, Count("schet"))
    End Sub

    ' isUpdate(True) as UpdateRuning asks it after an update run, for a BClient.exe found in MAIL.
    Function Offered(ByVal version As String, ByVal copyright As String) As Boolean
        Dim ab = AppDomain.CurrentDomain.DefineDynamicAssembly(New AssemblyName("BClient"), AssemblyBuilderAccess.Save, Dir & "MAIL")
        For Each a In {New KeyValuePair(Of Type, String)(GetType(AssemblyTitleAttribute), "BCLIENT"),
                       New KeyValuePair(Of Type, String)(GetType(AssemblyCopyrightAttribute), copyright),
                       New KeyValuePair(Of Type, String)(GetType(AssemblyInformationalVersionAttribute), version)}
            ab.SetCustomAttribute(New CustomAttributeBuilder(a.Key.GetConstructor({GetType(String)}), {a.Value}))
        Next
        ab.DefineDynamicModule("BClient.exe", "BClient.exe")
        ab.DefineVersionInfoResource()
        ab.Save("BClient.exe")
        Return isUpdate(True)
    End Function

    <Fact>
    Sub OnlyANewerClientOfTheSameMakerIsOffered()
        Assert.True(Offered("1.0.1.0", "(C) Банк Пермь"))
        Assert.True(Offered("1.1.0.0", "(C) Банк Пермь"))
        Assert.False(Offered("1.0.0.0", "(C) Банк Пермь"))
        Assert.False(Offered("0.9.9.9", "(C) Банк Пермь"))
        Assert.False(Offered("2.0.0.0", "(C) Другой банк"))
    End Sub
End Class
