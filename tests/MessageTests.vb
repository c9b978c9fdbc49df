Imports BClient

' Message files to and from the bank (clsMessage.ToFile/FromFile), the requests and INMessage, with keys
' from ClientGEN.EXE for the demo client (id 1): its pair and the bank's pair for it.
Public Class MessageTests
    Implements IDisposable
    ReadOnly Dir As String = OpenBase()
    Shared ReadOnly KeyDir As String = ClientAndBankKeys(1)
    ReadOnly Bank As clsKey

    Sub New()
        opt.sKeyPath = KeyDir : opt.ShowFormInMessage = False
        Zlib_Initialize()
        IfrmStart = New frmStart
        Bank = BankKey(KeyDir, 1)
    End Sub

    Sub Dispose() Implements IDisposable.Dispose
        KillTimer(3) ' the key timer that reading keys starts (its warnings would stop later tests)
    End Sub

    Private Function Rows(ByVal sql As String) As List(Of String)
        Dim r As New List(Of String), rs = db.dbSelect(sql, True)
        While rs.Read : r.Add(String.Join("|", Enumerable.Range(0, rs.FieldCount).Select(Function(i) rs(i).ToString))) : End While
        rs.Close()
        Return r
    End Function

    <Fact>
    Sub ToFileGoesToTheBankAndBack()
        ' Long enough for SetMultiText to pack it in parts.
        Dim t As String = String.Concat(Enumerable.Range(1, 2500).Select(Function(i) "Строка " & i & " {|} " & (i * 7919) Mod 1000 & vbCrLf))
        Using CloseDialogs()
            Assert.True(SendTextMessage(t))
        End Using
        Dim id As Integer = CInt(Rows("select max(idmes) from message")(0))
        Assert.Equal({id & ".1"}, Directory.GetFiles(Dir & "OUT").Select(Function(f) Path.GetFileName(f)))
        Dim m As clsMessage = FromClient(Bank, Dir & "OUT/", id & ".1")
        Assert.Equal({"Т", id.ToString, Rows("select txt from message where idmes=" & id)(0)}, {m.MessageType, m.IDMessage.ToString, m.Text})
        Assert.EndsWith(t.Replace("}", Chr(135)), m.Text)
        ' Only the bank reads it: the client's own keys do not.
        Assert.False(New clsMessage().FromFile(1, id & ".1", Dir & "OUT", False))
    End Sub

    ' The date fields of a request open the picker at today's date (frmMessage.getDate).
    <Fact>
    Sub DatePickerOpensAtToday()
        Using f As New frmCalendar
            f.date = Date.Now
            Assert.Equal(Date.Today, f.MCalendar.SelectionStart.Date)
        End Using
    End Sub

    <Fact>
    Sub StatementRequestIsSplitIntoPeriods()
        Using CloseDialogs()
            Assert.True(CreateRqOborot(#2/15/2025#, #12/20/2024#, "40702810800000001001"))
        End Using
        Assert.Equal({"20122024|31122024", "01012025|02022025", "03022025|15022025"},
                     Rows("select txt from message where mestype='В' order by idmes").Select(Function(s) s.Substring(0, 17)))
        Assert.Equal(3, Rows("select idmes from message where mestype='Д'").Count)
        Assert.Equal(6, Directory.GetFiles(Dir & "OUT").Length)
    End Sub

    <Fact>
    Sub INMessageStoresEachKindAndSortsTheRest()
        Dim rq As New clsMessage With {.MessageType = "В", .Text = "15122026|15122026|40702810800000001001}Запрос}"}
        Assert.True(rq.ToDB(0))
        ' A sent order of the client, which the bank answers as received.
        Dim p As New clsPlatd With {.NPLAT = "7", .DPLAT = Date.Today, .DpolT = Date.Today, .SPLAT = 70D, .TDOC = " П", .Priority = 5, .Nazn = "Оплата", .Docstat = G_STATUS_DOC.GB_D_SENT}
        p.a.INN = ClientUS.INN : p.a.Name = ClientUS.ClientName : p.a.RSCH = "40702810800000001001" : p.a.Bank.GetFromDB("045773756", "bic")
        p.b.INN = "7701234560" : p.b.Name = "ООО ПОСТАВЩИК" : p.b.RSCH = "40702810500000012345" : p.b.Bank.GetFromDB("045773756", "bic")
        Assert.Equal(1S, p.ToDB(False))
        p.Docstat = G_STATUS_DOC.GB_D_RECEIVED : p.Ucoddoc = "B7"
        Dim inbox As String = Dir & "IN/"
        Assert.True(ToClient(Bank, "В", rq.IDMessage, "15122026|15122026|40702810800000001001}ВЫПИСКА}15122026|1001001|10000000|425000|50000|9625000|15122026|14122026|14122026}", inbox, "B0.1"))
        Dim files As String()() = {({"Д", "15122026|15122026||}ДОКУМЕНТЫ}" & p.ToMessage()}), ({"Т", "1|}СООБЩЕНИЕ БАНКА}Платеж принят"}),
            ({"Б", "*|||}Банки}044525987|30101810400000000987|ТЕСТБАНК|МОСКВА}"}), ({"С", "ООО ""ОБРАЗЕЦ""}Счета}1001002|40702978100000001002|01122026|01011991|Валютный|978|1}"}),
            ({"К", "15122026|15122026}КУРСЫ}USD 90.00"}), ({"Z", "неизвестное"})}
        For i As Integer = 0 To files.Length - 1
            Assert.True(ToClient(Bank, files(i)(0), 0, files(i)(1), inbox, "B" & i + 1 & ".1"))
        Next
        ' Signed with another bank key pair, and the two files that go to MAIL unread.
        Dim other As String = Dir & "other/"
        Directory.CreateDirectory(other)
        ClientGen(1, "Чужой", "B", other)
        File.Copy(KeyDir & "PUBLIC_K.1", other & "PUBLIC_K.1")
        Assert.True(ToClient(BankKey(other, 1), "Т", 0, "1|}ПОДДЕЛКА}x", inbox, "X.1"))
        File.Copy(KeyDir & "PUBLIC_B.1", inbox & "PUBLIC_B.1")
        File.WriteAllText(inbox & "SERTBOOK.1", "base")
        Using CloseDialogs()
            INMessage()
        End Using
        Assert.Empty(Directory.GetFiles(inbox))
        Assert.Equal({"X.1"}, Directory.GetFiles(Dir & "BAD").Select(Function(f) Path.GetFileName(f)))
        Assert.Equal({"B6.1", "PUBLIC_B.1", "SERTBOOK.1"}, Directory.GetFiles(Dir & "MAIL").Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f))
        Assert.Equal(2, CQues.Count)
        Assert.Equal({"Б|из Банка", "В|ответ|15122026|15122026|40702810800000001001}ВЫПИСКА", "Д|из Банка", "К|из Банка", "Т|из Банка"},
                     Rows("select mestype, messtatus, txt from message where inout=1 order by mestype").Select(Function(r) If(r.StartsWith("В"), r, r.Substring(0, InStr(3, r, "|") - 1))))
        Assert.Equal(4250D, CDec(Rows("select debet from oborot where nschob='1001001'").Single))
        Assert.Equal({"12"}, Rows("select docstat from platd where nplat='7'"))
        Assert.Equal({"ТЕСТБАНК"}, Rows("select bankname from bank where bankbic='044525987'"))
        Assert.Equal({"40702978100000001002"}, Rows("select schnnsch from schet where nsch='1001002'"))
    End Sub
End Class
