Imports System.Diagnostics
Imports System.Windows.Forms
Imports BClient

' Keys made from the options (ClientGEN.EXE), and payment orders signed and unsigned with them: clsPlatd.DoSign and
' DoDeSign, a signer's key chosen in frmSign, colPlatd.SignList. A timer answers the program's dialogs as a user would.
Public Class SignTests
    Implements IDisposable
    ReadOnly Dir As String = OpenBase()
    ReadOnly KeyDir As String = Dir & "flash/"
    ReadOnly Answers As Threading.Timer
    Const Owner As String = "Сидоров Сидор Сидорович"

    Sub New()
        Directory.CreateDirectory(KeyDir)
        opt.sKeyPath = KeyDir : opt.sKeyPathDoc = KeyDir
        IfrmStart = New frmStart
        Zlib_Initialize()
        Answers = New Threading.Timer(AddressOf Answer, Nothing, 300, 300)
    End Sub

    Sub Dispose() Implements IDisposable.Dispose
        Answers.Dispose()
        ' the key timer the read keys started on the main window (its warnings would stop later tests)
        If IfrmStart IsNot Nothing Then KillTimer(3)
    End Sub

    ' The owner's name is typed, lists and the offered key are accepted, message boxes closed.
    Sub Answer(state As Object)
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray
            Try
                f.BeginInvoke(New Action(
                    Sub()
                        If TypeOf f Is frmInput Then
                            CType(f, frmInput).txInput.Text = Owner : f.DialogResult = DialogResult.OK
                        ElseIf TypeOf f Is frmMsgBox Then
                            CType(f, frmMsgBox).cmdPrint.PerformClick()
                        ElseIf TypeOf f Is frmSign Then
                            f.DialogResult = DialogResult.OK
                        ElseIf f.Modal Then
                            f.Close()
                        End If
                    End Sub))
            Catch
            End Try
        Next
    End Sub

    ' A key pair by ClientGEN.EXE on the key media: K the client's, B the bank's, Snnn a signer's.
    Sub Gen(kind As String, Optional id As Integer = 0)
        ClientGen(If(id > 0, id, ClientUS.idClient), Owner, kind, KeyDir)
    End Sub

    Function NewOrder(n As String) As clsPlatd
        Dim p As New clsPlatd With {.TDOC = "П", .NPLAT = n, .DPLAT = Today, .SPLAT = 1500.5D, .Nazn = "Оплата по счёту №" & n, .Docstat = G_STATUS_DOC.GB_D_SAVE}
        p.a.RSCH = ClientUS.GetRSCH() : p.a.Bank.BIC = "045773756" : p.a.INN = ClientUS.INN : p.a.Name = ClientUS.ClientName
        p.b.RSCH = "40702810900000000002" : p.b.Bank.BIC = "045773756" : p.b.INN = "5902000000" : p.b.Name = "ООО Получатель"
        ' ToDB finds the row it inserted by a key made from the time to the millisecond: orders are
        ' not saved within the same few milliseconds, as a user saves them.
        Threading.Thread.Sleep(40)
        p.ToDB(False)
        Return p
    End Function

    Function FromBase(p As clsPlatd) As clsPlatd
        Dim rs = db.dbSelect("select * from platd where iddoc=" & p.IDPlatd)
        rs.Read()
        Dim q As New clsPlatd
        q.FromFields(rs) : rs.Close()
        Return q
    End Function

    ' The signature of the entry with key id kid verifies against the public key file.
    Sub Verifies(p As clsPlatd, pubFile As String)
        Dim pub As New clsKey, id As Integer
        Assert.True(ReadKey(KEY_TYPE.K_PUBLIC, id, KeyDir & pubFile, pub))
        Dim entry As String = p.Sign.Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries).Single(Function(s) s.StartsWith(pub.OwnerGetKEYID() & "~"))
        Assert.Equal(0, GetDeSignToStr(p.GetProtectBuf, pub, entry.Split("~"c)(1) & vbCrLf))
    End Sub

    <Fact>
    Sub KeysAreMadeFromTheOptionsMovedOntoTheKeyMediaAndRead()
        File.Copy(Path.Combine(BinDir, "ClientGEN.EXE"), KeyDir & "ClientGEN.EXE")
        Gen("B")
        Using f As New frmOptions
            f.Show()
            f.TabOptions.SelectedTab = f.secur
            f.cmdKeyGenerate.PerformClick()
            ' the new pair waits in a box on the key media, listed by its fingerprint
            Assert.False(File.Exists(Dir & "PRIVAT_K." & ClientUS.idClient))
            Dim sign As String = SignRecover(f.listBoxKeys.Items(0))
            f.cmdKeyMove.PerformClick()
            Assert.Equal(sign, GetKeySignFromFile(KeyDir & "PUBLIC_K." & ClientUS.idClient, Nothing, False))
        End Using
        Dim key As clsKey = InitKeysClient(ClientUS.idClient)
        Assert.Equal(G_KEYS_READ_RESULT.G_KEYS_READ_OK, key.ReadResult)
        Assert.Equal(Owner, key.OwnerGetFIO(True))
    End Sub

    <Fact>
    Sub OrderIsSignedForTheBankAndUnsigned()
        Gen("K") : Gen("B")
        Dim p As clsPlatd = NewOrder("17")
        Assert.True(clsPlatd.DoSign(p))
        p.ToDB(False)
        p = FromBase(p)
        Assert.Equal(G_STATUS_DOC.GB_D_SIGN, p.Docstat)
        Verifies(p, "PUBLIC_K." & ClientUS.idClient)
        Assert.True(clsPlatd.DoDeSign(p))
        Assert.Equal(G_STATUS_DOC.GB_D_SAVE, p.Docstat)
        Assert.Equal("", p.Sign)
    End Sub

    <Fact>
    Sub AnotherClientsKeyIsRefused()
        Gen("K", 99) : Gen("B")
        File.Move(KeyDir & "PRIVAT_K.99", KeyDir & "PRIVAT_K." & ClientUS.idClient)
        Dim p As clsPlatd = NewOrder("31")
        Assert.False(clsPlatd.DoSign(p))
        Assert.Equal("", p.Sign)
        Assert.Equal(G_STATUS_DOC.GB_D_SAVE, p.Docstat)
    End Sub

    <Fact>
    Sub SignerChosenFromTheBaseSignsWithHisKeyThenTheClient()
        Gen("K") : Gen("B") : Gen("S001")
        Dim k As New clsKey, id As Integer
        Assert.True(ReadKey(KEY_TYPE.K_PUB_SIGN, id, KeyDir & "PUB_S001." & ClientUS.idClient, k))
        ' the signer as the bank's book registers him
        db.dbAddNew("usersign", New Dictionary(Of String, Object) From {{"idcln", ClientUS.idClient}, {"id_sign", 1}, {"sign_owner", k.OwnerPUBLIC_KEY}, {"sign_pub", toAString(k.PUBLIC_KEY)}, {"sign_keyid", k.OwnerGetKEYID()}})
        ClientUS.MAX_SIGN_DOC = 1
        Dim p As clsPlatd = NewOrder("41")
        Assert.True(clsPlatd.DoSign(p))
        Assert.Equal(G_STATUS_DOC.GB_D_SIGN, p.Docstat)
        Verifies(p, "PUB_S001." & ClientUS.idClient)
        Verifies(p, "PUBLIC_K." & ClientUS.idClient)
        ' the client's signature goes first, then the signer's, chosen again
        Assert.True(clsPlatd.DoDeSign(p))
        Assert.Equal("", p.Sign)
    End Sub

    <Fact>
    Sub SelectedOrdersAreSignedAsAList()
        Gen("K") : Gen("B")
        Dim docs = {NewOrder("51"), NewOrder("52"), NewOrder("53")}
        cFILTER.fDateBegin = Today : cFILTER.fDateEnd = Today
        Dim lv As New ListView, none As Boolean
        For Each p In docs
            lv.Items.Add(New ListViewItem(p.NPLAT) With {.Tag = "k" & p.IDPlatd})
        Next
        Using w As New Form
            w.Controls.Add(lv) : w.Show()
            lv.Items(0).Selected = True : lv.Items(2).Selected = True
            Assert.Equal(G_STATUS_EDIT.GB_SE_SAVE, New colPlatd().SignList(ClientUS, lv, none))
        End Using
        Assert.Equal(New G_STATUS_DOC() {G_STATUS_DOC.GB_D_SIGN, G_STATUS_DOC.GB_D_SAVE, G_STATUS_DOC.GB_D_SIGN}, docs.Select(Function(p) FromBase(p).Docstat).ToArray)
        Verifies(FromBase(docs(2)), "PUBLIC_K." & ClientUS.idClient)
    End Sub
End Class
