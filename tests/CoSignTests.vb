Imports System.Diagnostics
Imports System.Reflection
Imports BClient

' Documents passed to a co-signer (820 «Передать на подпись», 830 «Принять на подпись»): the file encrypted with the
' client's own keys, its orders read into another base with their signatures, and the mail of clsMailer.Send.
Public Class CoSignTests
    Implements IDisposable
    ReadOnly Dir As String = OpenBase()
    ReadOnly KeyDir As String = Dir & "flash/"

    Sub New()
        Directory.CreateDirectory(KeyDir)
        For Each kind As String In {"K", "B", "S001", "S002"}
            ClientGen(ClientUS.idClient, "Сидоров Сидор " & kind, kind, KeyDir)
        Next
    End Sub

    Sub Dispose() Implements IDisposable.Dispose
        If IfrmStart IsNot Nothing Then KillTimer(3)
    End Sub

    ' A base of the client with two signers, as its signers' book leaves it.
    Sub TwoSigners()
        opt.sKeyPath = KeyDir : opt.sKeyPathDoc = KeyDir
        For n As Integer = 1 To 2
            Dim k As clsKey = SignerKey(n)
            db.dbAddNew("usersign", New Dictionary(Of String, Object) From {{"idcln", ClientUS.idClient}, {"id_sign", n}, {"sign_owner", k.OwnerPUBLIC_KEY}, {"sign_pub", toAString(k.PUBLIC_KEY)}, {"sign_keyid", k.OwnerGetKEYID()}})
        Next
        ClientUS.MAX_SIGN_DOC = 2
    End Sub

    Function SignerKey(n As Integer) As clsKey
        Dim k As New clsKey With {.idSign = n}, id As Integer
        Assert.True(ReadKey(KEY_TYPE.K_PUB_SIGN, id, KeyDir & "PUB_S00" & n & "." & ClientUS.idClient, k))
        Return k
    End Function

    Function Verifies(p As clsPlatd, n As Integer) As Boolean
        Dim k As clsKey = SignerKey(n)
        Dim entry As String = p.Sign.Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries).Single(Function(s) s.StartsWith(k.OwnerGetKEYID() & "~"))
        Return GetDeSignToStr(p.GetProtectBuf, k, entry.Split("~"c)(1) & vbCrLf) = 0
    End Function

    Function OnlyOrder() As clsPlatd
        Dim c As New colPlatd With {.DateBegin = Today, .DateEnd = Today}
        c.GetFromDB()
        Return c.GetSortedByDPlatNPlatDocs().Cast(Of clsPlatd).Single
    End Function

    <Fact>
    Sub TextEncryptedWithTheClientsKeysComesBack()
        opt.sKeyPath = KeyDir
        Const Orders As String = "1500.00|17|Оплата по счёту №17"
        Dim s As String = "", back As String = ""
        Assert.True(clsDocsToSign.CrStr_EPClient(Orders, s))
        Assert.Matches("^[A-Za-z0-9+/=\r\n]+$", s)
        Assert.True(clsDocsToSign.DecrData_EPClient(Text.Encoding.GetEncoding(1251).GetBytes(s), back))
        Assert.Equal(Orders, back)
    End Sub

    <Fact>
    Sub PassedOrderArrivesInAnotherBaseWithItsSignatureAndIsCoSigned()
        Using CloseDialogs()
            TwoSigners()
            Dim p As New clsPlatd With {.TDOC = " П", .NPLAT = "17", .DPLAT = Today, .SPLAT = 1500.5D, .Priority = 5, .Nazn = "Оплата по счёту №17", .Docstat = G_STATUS_DOC.GB_D_SAVE}
            p.a.RSCH = ClientUS.GetRSCH() : p.a.Bank.GetFromDB("045773756", "bic") : p.a.INN = ClientUS.INN : p.a.KPP = ClientUS.KPP : p.a.Name = ClientUS.ClientName
            p.b.RSCH = "40702810800000000002" : p.b.Bank.GetFromDB("045773756", "bic") : p.b.INN = "5902000008" : p.b.KPP = "590201001" : p.b.Name = "ООО Получатель"
            Assert.True(clsPlatd.DoSign(p, SignerKey(1)))
            p.ToDB(False)
            opt.DocSendDocsToSignPath = Dir
            Dim c As New colPlatd With {.DateBegin = Today, .DateEnd = Today}
            c.GetFromDB()
            c.Export(New List(Of String) From {"k" & p.IDPlatd}, True)
            Dim f As String = Dir & "НаПодпись" & Today.ToString("MMdd") & ".000"
            Assert.DoesNotContain("Получатель", File.ReadAllText(f, Text.Encoding.GetEncoding(1251)))

            ' the co-signer's install: another data folder and base of the same client
            OpenBase() : TwoSigners()
            Dim bank As New clsBank
            bank.GetFromDB("045773756", "bic")
            Assert.Equal(1, CInt(GetType(colPlatd).GetMethod("ImportFromTXT", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(New colPlatd, {f, "", 0, bank, True})))
            Dim q As clsPlatd = OnlyOrder()
            Assert.Equal({"17", "Оплата по счёту №17", "40702810800000000002", "ООО Получатель", p.Sign}, {q.NPLAT, q.Nazn, q.b.RSCH, q.b.Name, q.Sign})
            Assert.Equal(1500.5D, q.SPLAT)
            Assert.Equal(G_STATUS_DOC.GB_D_SAVE, q.Docstat)
            Assert.True(Verifies(q, 1))
            ' frmSign offers the co-signer alone
            Assert.True(clsPlatd.DoSign(q, clsKeysCollection.GetKeys4AddSign(q.Sign).Single))
            Assert.True(Verifies(q, 1) And Verifies(q, 2))
            Assert.Equal(G_STATUS_DOC.GB_D_SIGN, q.Docstat)
        End Using
    End Sub

    ' The mail stand-in gets the file clsMailer wrote into the folder for documents to sign, not a bare name.
    <Fact>
    Sub MailCarriesTheFileWrittenForSigning()
        opt.DocSendDocsToSignPath = Dir
        Dim outbox As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "Outbox")
        Dim before As String() = If(Directory.Exists(outbox), Directory.GetDirectories(outbox), {})
        Using CloseDialogs()
            Assert.True(clsMailer.Send("cosigner@example.org", "На подпись", "ABCD", "НаПодпись0101.000"))
        End Using
        Dim sent As String = Directory.GetDirectories(outbox).Except(before).Single
        Try
            Assert.Equal("ABCD", File.ReadAllText(Path.Combine(sent, "НаПодпись0101.000")))
            Assert.StartsWith("To: cosigner@example.org", File.ReadAllText(Path.Combine(sent, "mail.txt")))
        Finally
            Directory.Delete(sent, True)
        End Try
    End Sub
End Class
