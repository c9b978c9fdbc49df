Imports BClient

' BClient's start: the base, the login, the functions of the main window and the event log.
Public Class StartTests
    ReadOnly Dir As String = OpenBase()

    <Fact>
    Sub LoginAcceptsTheDemoPasswordOnly()
        Dim f As New frmLogin
        Assert.Equal(1001, f.GetPasswordA(1001, "demo"))
        Assert.Equal(0, f.GetPasswordA(1001, "Demo"))
        Assert.Equal(0, f.GetPasswordA(1002, "demo"))
    End Sub

    <Fact>
    Sub FreshBaseGetsItsTablesAndTheClientItsAccounts()
        Dim rs = db.dbSelect("select count(*) from columns where cmd=3")
        rs.Read()
        Assert.Equal(3, CInt(rs(0)))
        rs.Close()
        db.dbSelect("select * from usersign").Close()
        Assert.Equal(1S, ClientUS.getClientCount())
        Assert.Equal(1, ClientUS.Schets.Count)
        Assert.Equal("40702810800000001001", ClientUS.GetRSCH())
    End Sub

    ' A base from an older version, whose platd lacks a column, gets it added at the next start and keeps its order.
    <Fact>
    Sub AnOlderPlatdTableKeepsItsOrder()
        Dim d As New Dictionary(Of String, Object) From {{"idcln", 1}, {"tdoc", "П"}, {"nplat", "5"}, {"rscha", "40702810800000001001"}, {"dplat", Date.Today}, {"splat", 12.5D}}
        Assert.True(db.dbAddNew("platd", d))
        Assert.True(db.dbExec("ALTER TABLE platd DROP COLUMN hash"))
        Assert.True(db.CheckTables())
        Dim rs = db.dbSelect("select nplat, hash from platd")
        Assert.True(rs.Read())
        Assert.Equal("5", rs(0).ToString)
        Assert.False(rs.Read())
        rs.Close()
    End Sub

    <Fact>
    Sub EventsAreWrittenAndTheLogHidesWhatTheOptionsFilter()
        CFunctions = New colFunction
        CFunctions.Add("События", "", ClientCommonFunctions.funEvent, 3, 19).FuncObject = New colEvent
        GenerateEvent("СТАРТ", "запуск")
        GenerateEvent("КЛИЕН", "Вход")
        GenerateEvent("ОБМЕН", "сеанс")
        opt.ProtocolConnect = False
        SetFilterEvents()
        Dim ev As colEvent = CFunctions(ClientCommonFunctions.funEvent).FuncObject
        ev.DateBegin = Date.Today : ev.DateEnd = Date.Today
        Assert.True(ev.GetFromDB())
        Dim types = ev.Cast(Of DictionaryEntry).Select(Function(e) CType(e.Value, clsEvent).EventType).ToList
        Assert.Contains("СТАРТ", types)
        Assert.DoesNotContain("КЛИЕН", types)
        Assert.DoesNotContain("ОБМЕН", types)
        ev.DateBegin = Date.Today.AddDays(-3) : ev.DateEnd = Date.Today.AddDays(-1)
        ev.GetFromDB()
        Assert.Equal(0, ev.Count)
    End Sub
End Class

Public Class JetSqlTests
    ReadOnly Dir As String = OpenBase()

    <Fact>
    Sub TheCodesJetStatementsRunOnTheStandIn()
        For Each n As String In {"87", "100", "9"}
            Dim d As New Dictionary(Of String, Object) From {{"idcln", 1}, {"tdoc", "П"}, {"nplat", n}, {"rscha", "40702810800000001001"}, {"dplat", Date.Today}, {"splat", 12.5D}}
            Assert.True(db.dbAddNew("platd", d))
        Next
        ' max(Right('000000' + nplat, 6))
        Assert.Equal(100, colPlatd.GetMaxNPlat())
        ' #MM/dd/yyyy# literals, BETWEEN and the day range
        Dim rs = db.dbSelect("select count(*) from platd where " & DatesSQLWhere(Date.Today, sparam:="dplat") & " and splat=" & NumSQL(12.5D))
        rs.Read() : Assert.Equal(3, CInt(rs(0))) : rs.Close()
        rs = db.dbSelect("select count(*) from platd where " & DatesSQLWhere(Date.Today.AddDays(-2), Date.Today.AddDays(-1), "dplat"))
        rs.Read() : Assert.Equal(0, CInt(rs(0))) : rs.Close()
        ' LEN(...)<>0
        rs = db.dbSelect("select count(*) from platd where " & db.getLengthText("nplat") & " and " & db.getLengthText("nazn"))
        rs.Read() : Assert.Equal(0, CInt(rs(0))) : rs.Close()
        ' DROP INDEX i ON t, then CREATE INDEX, twice
        db.ReCreateInxOnSPlatd()
        db.ReCreateInxOnSPlatd()
    End Sub
End Class
