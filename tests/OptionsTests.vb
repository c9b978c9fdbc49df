Imports BClient

' Options: zlib through modZip, Client.cfg written at exit and read back at the next start by clsOptions.
Public Class OptionsTests
    ReadOnly Dir As String = OpenBase()

    <Fact>
    Sub Compress2RoundTripsLongCyrillicText()
        Zlib_Initialize()
        Dim src As String = String.Concat(Enumerable.Range(0, 3000).Select(Function(i) "Платёж №" & i & " «ООО Ёлка»; "))
        Dim z As String = "", back As String = "", n As Integer, cnt As Long
        Assert.True(src.Length > 32000 And Compress2(src, z, 6, n))
        Assert.True(z.Length < src.Length \ 4)
        Assert.True(Decompress2(z, back, cnt))
        Assert.Equal(src, back)
        Assert.Equal(src, GetMultiText(SetMultiText(src)))
        ' Text that packs more than fifty to one, such as a long run of blanks, comes back whole.
        Assert.Equal(Space(40000), GetMultiText(SetMultiText(Space(40000))))
    End Sub

    ' A new clsOptions as the next start makes it.
    Function Started() As clsOptions
        opt = New clsOptions
        Return If(opt.LoadOptions(), opt, Nothing)
    End Function

    <Fact>
    Sub OptionsAreWrittenAtExitAndReadAtTheNextStart()
        Zlib_Initialize()
        Assert.Null(Started())
        opt.IPAddress = "127.0.0.1" : opt.DocNDS = 20 : opt.DocVidPlat = "электронно"
        opt.ForceSave() : opt.isExit()
        Dim cfg As String = File.ReadAllText(Dir & "Client.cfg", Text.Encoding.GetEncoding(1251))
        Assert.StartsWith("00001", cfg)
        Assert.DoesNotContain("127.0.0.1", cfg)
        Assert.Equal("127.0.0.1", Started().IPAddress)
        Assert.Equal("электронно", opt.DocVidPlat)
        ' a change made in the dialog goes into the client's section already in the file
        opt.DocExitSignDoc = False : opt.SaveOptions()
        Assert.False(Started().DocExitSignDoc)
        opt.DocNDS = 10 : opt.SaveOptions()
        ' Client.cfg lost: the copy the last save left in BACKUP is taken back
        File.Delete(Dir & "Client.cfg")
        Assert.Equal(20S, Started().DocNDS)
        ' damaged: the defaults
        File.WriteAllText(Dir & "Client.cfg", "мусор")
        Assert.Null(Started())
        Assert.Equal(New clsOptions().IPAddress, opt.IPAddress)
    End Sub

    <Fact>
    Sub ClientIniIsImportedAfterARestore()
        File.WriteAllText(Dir & "Client.INI", "[Параметры]" & vbCrLf & "IP адрес банка=127.0.0.1" & vbCrLf & "Номер документа" & ClientUS.idClient & "=77" & vbCrLf & "Удалять файл ИМПОРТА" & ClientUS.idClient & "=да" & vbCrLf, Text.Encoding.GetEncoding(1251))
        Assert.True(ImportINI(Dir & "Client.INI"))
        Assert.Equal("127.0.0.1", opt.IPAddress)
        Assert.Equal(77S, opt.Doc_Number)
        Assert.True(opt.DocIMPDeleteFile)
        Assert.True(File.Exists(Dir & "BACKUP/Client.INI"))
    End Sub
End Class
