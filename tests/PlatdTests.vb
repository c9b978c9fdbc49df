Imports BClient
Imports System.Reflection

' Payment orders: the checks clsPlatd.check makes, the 1C exchange files and the delimited import.
Public Class PlatdTests
    ReadOnly Dir As String = OpenBase()

    ' An order of the demo client to a counterparty of another bank, filled as frmPlatDoc fills it.
    Private Function NewOrder(ByVal n As String, ByVal sum As Decimal) As clsPlatd
        Dim p As New clsPlatd With {.NPLAT = n, .DPLAT = Date.Today, .DpolT = Date.Today, .SPLAT = sum, .TDOC = " П", .Priority = 5, .Nazn = "Оплата по счету " & n}
        With p.a
            .INN = ClientUS.INN : .KPP = ClientUS.KPP : .Name = ClientUS.ClientName : .RSCH = ClientUS.GetRSCH()
            .Bank.GetFromDB("045773756", "bic")
        End With
        With p.b
            .INN = "7701234560" : .KPP = "770101001" : .Name = "ООО ПОСТАВЩИК" : .RSCH = "40702810500000012345"
            .Bank.BIC = "044525987" : .Bank.KSCH = "30101810400000000987" : .Bank.Name = "ТЕСТБАНК"
        End With
        Return p
    End Function

    ' colPlatd.Import's readers, below its file dialog: returns the count added, the report and the count read.
    Private Function Import(ByVal reader As String, ByVal f As String, ByRef report As String, ByRef all As Integer) As Integer
        Dim bank As New clsBank
        bank.GetFromDB("045773756", "bic")
        opt.DocIMPSignDoc = False
        Dim args As Object() = If(reader = "ImportFromTXT", {f, "", 0, bank, False}, {f, "", 0, bank})
        Dim added As Integer = GetType(colPlatd).GetMethod(reader, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(New colPlatd, args)
        report = args(1) : all = args(2)
        Return added
    End Function

    <Fact>
    Sub CheckRefusesAWrongInnOrAccountKey()
        Dim err As String = ""
        Assert.Equal(D_Err_level.D_Err_none, NewOrder("1", 100D).check(err))
        Dim p = NewOrder("1", 100D)
        p.b.INN = "7701234561"
        Assert.NotEqual(D_Err_level.D_Err_none, p.check(err))
        Assert.Contains("Неверный ИНН", err)
        p = NewOrder("1", 100D)
        p.b.RSCH = "40702810600000012345" : err = ""
        Assert.Equal(D_Err_level.D_Err_critical, p.check(err))
        Assert.Contains("Неверный контрольный разряд", err)
    End Sub

    <Fact>
    Sub TwoOrdersExportedTo1CComeBackIntoAnEmptyClient()
        Using CloseDialogs()
            Assert.Equal(1S, NewOrder("1", 100.5D).ToDB(False))
            Assert.Equal(1S, NewOrder("2", 200D).ToDB(False))
            Dim c As New colPlatd With {.DateBegin = Date.Today, .DateEnd = Date.Today}
            c.GetFromDB()
            Dim f As String = Dir & "kl_to_1c.txt"
            flagModeIsAuto = True : autoNameExportFile = f
            Try
                c.Export()
            Finally
                flagModeIsAuto = False : autoNameExportFile = ""
            End Try
            OpenBase()
            Dim report As String = "", all As Integer
            Assert.Equal(2, Import("ImportFrom1C", f, report, all))
            Assert.Equal(2, all)
            c = New colPlatd With {.DateBegin = Date.Today, .DateEnd = Date.Today}
            c.GetFromDB()
            Dim docs = c.GetSortedByDPlatNPlatDocs().Cast(Of clsPlatd)
            Assert.Equal({100.5D, 200D}, docs.Select(Function(p) p.SPLAT))
            Assert.All(docs, Sub(p) Assert.Equal("7701234560", p.b.INN))
        End Using
    End Sub

    <Fact>
    Sub DelimitedImportReportsAMalformedLine()
        Using CloseDialogs()
            opt.DocRazd = 2
            Dim f As String = Dir & "pp.txt"
            File.WriteAllText(f, NewOrder("7", 70D).Export(2) & "70.00|8|" & vbCrLf, Text.Encoding.GetEncoding(1251))
            Dim report As String = "", all As Integer
            Assert.Equal(1, Import("ImportFromTXT", f, report, all))
            Assert.Equal(1, all)
            Assert.Contains("в строке 2", report)
            Assert.Contains("1-сохранено", report) ' not signed: the option to sign imported orders is off
        End Using
    End Sub

    ' The bank list an order opens to pick a bank stays a picker when the end of an exchange refreshes it.
    <Fact>
    Sub BankListOpenedToPickStaysAPickerWhenRefreshed()
        Dim deletable As Boolean = True
        Using New Threading.Timer(Sub()
                                      For Each f In Windows.Forms.Application.OpenForms.OfType(Of frmBank).ToArray
                                          f.BeginInvoke(Sub()
                                                            f.f_update()
                                                            deletable = f.mnu_Delete.Enabled
                                                            f.Close()
                                                        End Sub)
                                      Next
                                  End Sub, Nothing, 1000, Threading.Timeout.Infinite)
            ShowListBanks(ClientUS.idClient)
        End Using
        Assert.False(deletable)
    End Sub
End Class
