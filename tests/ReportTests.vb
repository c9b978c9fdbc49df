Imports BClient

' Printing and reports: an order's print form, the account statements and the saved list, read from the
' preview window (closed from a timer) and from the file written.
Public Class ReportTests
    ReadOnly Dir As String = OpenBase()

    ' Runs act while a timer records each modal window (caption and text) and closes it; the format
    ' dialog of a saved list is closed with CSV ticked.
    Shared Function Shown(ByVal act As Action) As String
        Dim txt As String = ""
        Using New Threading.Timer(
            Sub()
                For Each f As Windows.Forms.Form In Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form).ToArray
                    If f.Modal Then f.BeginInvoke(Sub()
                                                      If TypeOf f Is frmExportTo Then CType(f, frmExportTo).chkCSV.Checked = True
                                                      txt &= "==" & f.Text & vbLf & String.Join(vbLf, f.Controls.OfType(Of Windows.Forms.TextBox).Select(Function(t) t.Text)) & vbLf
                                                      f.Close()
                                                  End Sub)
                Next
            End Sub, Nothing, 700, 700)
            act()
        End Using
        Return txt
    End Function

    ' A document the bank has carried out, from or to the client's account.
    Shared Function Order(ByVal n As String, ByVal sum As Decimal, ByVal dt As Date, ByVal isOut As Boolean, ByVal nazn As String) As clsPlatd
        Dim p As New clsPlatd With {.TDOC = "П", .NPLAT = n, .DPLAT = dt, .OperDate = dt, .SPLAT = sum, .Priority = 5, .Nazn = nazn,
            .Docstat = G_STATUS_DOC.GB_D_RECEIVED, .Ucoddoc = "U" & n, .Ispolnit = "Иванова", .tPlat = "э", .Post_Plat = dt, .Spis_Plat = dt}
        Dim cl As clsCorr = If(isOut, p.a, p.b), other As clsCorr = If(isOut, p.b, p.a)
        cl.Name = ClientUS.ClientName : cl.INN = ClientUS.INN : cl.RSCH = ClientUS.GetRSCH() : cl.Bank.BIC = "045773756"
        other.Name = "АО ""ПОСТАВЩИК""" : other.INN = "7701234567" : other.RSCH = "40702810400000000777" : other.Bank.BIC = "044525225"
        Assert.Equal(1S, p.ToDB(False))
        Return p
    End Function

    <Fact>
    Sub OrderPrintFormCarriesTheOrderAndItsAmountInWords()
        Dim p As clsPlatd = Order("5", 1500.5D, Date.Today, True, "Оплата по счету № 12")
        Dim s As String = Shown(Sub() p.PrintDocFR(False, True))
        For Each part In {"ПЛАТЕЖНОЕ ПОРУЧЕНИЕ № 5", Date.Today.ToLongDateString, "Сумма прописью: Одна тысяча пятьсот рублей 50 копеек.",
                          "Сумма: 1500-50", "Плательщик: " & ClientUS.ClientName, "Получатель: АО ""ПОСТАВЩИК""",
                          "Назначение платежа: Оплата по счету № 12", "Проведено банком"}
            Assert.Contains(part, s)
        Next
        Assert.DoesNotContain("==ПЕЧАТ", s)
        ' A cash order pads its amount in words with " =" and nothing else.
        p.TDOC = "ОБ" : p.Splatm = "0212345"
        Assert.Contains("Сумма прописью: Одна тысяча пятьсот = =", Shown(Sub() p.PrintDocFR(False, True)))
        ' Printing with no preview and no printer ends in the print error box.
        opt.IsPrintPreview = False
        If Drawing.Printing.PrinterSettings.InstalledPrinters.Count = 0 Then Assert.Contains("==ПЕЧАТ", Shown(Sub() p.PrintDocFR(False, False)))
    End Sub

    <Fact>
    Sub StatementPreviewsShowTheDaysBalancesAndDocuments()
        Dim d0 As Date = Date.Today.AddDays(-2)
        Order("3", 700D, d0, True, "Оплата услуг связи")
        Order("91", 2000D, d0, False, "Возврат аванса")
        Dim ob As New clsOborot With {.NSCH = "1001001", .OperDate = d0, .Debet = 700D, .Credt = 2000D, .OutOst = 11300D, .LastDate = d0,
            .LS = "Выписка" & vbCrLf & "заголовок" & vbCrLf & "П № 3 700.00 Оплата услуг связи"}
        Assert.True(ob.ToDB())
        cFILTER.fDateBegin = d0.AddDays(-3) : cFILTER.fDateEnd = Date.Today
        Dim c As New colSchet With {.DateBegin = cFILTER.fDateBegin, .DateEnd = cFILTER.fDateEnd}
        Assert.True(c.GetFromDB())
        Dim sch As clsSchet = c.getSCHET("1001001")
        Dim s As String = Shown(Sub() c.Preview(sch))
        For Each part In {"Выписка за " & DateFormat(d0), "Входящий остаток ПАССИВ", "10 000.00", "П № 3 700.00 Оплата услуг связи", "Исходящий остаток ПАССИВ", "11 300.00"}
            Assert.Contains(part, s)
        Next
        s = Shown(Sub() c.Preview4(sch))
        For Each part In {"Дата: " & d0.ToShortDateString, "Оплата услуг связи", "Возврат аванса", "Исходящий остаток ПАССИВ на " & d0.ToShortDateString}
            Assert.Contains(part, s)
        Next
        ' A bank order whose purpose is plain text, not parts split by "¦", shows that text.
        Assert.True(db.dbExec("update platd set tdoc='ОБ' where nplat='91'"))
        Assert.Contains("Возврат аванса", Shown(Sub() c.Preview4(sch)))
        Assert.Contains("Возврат аванса", Shown(Sub() c.Preview1(sch)))
    End Sub

    <Fact>
    Sub DocumentsListSavedAsCsvHoldsItsRows()
        Order("5", 1500.5D, Date.Today, True, "Оплата по счету № 12")
        Order("6", 99D, Date.Today, False, "Возврат")
        ' The main window and its functions as Sub Main makes them, showing the documents.
        CFunctions = New colFunction
        For Each k In {ClientCommonFunctions.funplatd, ClientCommonFunctions.funSchet, ClientCommonFunctions.funMess, ClientCommonFunctions.funEvent}
            Dim f As clsFunction = CFunctions.Add({"Документы", "Счета", "Сообщения", "События"}(k), "Платежные документы", k, k, 0)
            f.FuncObject = {New colPlatd, New colSchet, New colMessage, New colEvent}(k)
            f.ListFields = New colListField
            f.ListFields.GetFromDB(k)
        Next
        CFunctions.SetArrayPopupMenus()
        cFILTER.fDateBegin = Date.Today : cFILTER.fDateEnd = Date.Today
        IfrmStart = New frmStart
        IfrmStart.isStart(True)
        Directory.CreateDirectory(GetUserTempPath())
        Dim cwd As String = Environment.CurrentDirectory
        Environment.CurrentDirectory = Dir
        Try
            Shown(Sub() IfrmStart.DoCommand(CMD_TO_EXCEL))
        Finally
            Environment.CurrentDirectory = cwd
        End Try
        Dim rows = File.ReadAllLines(Directory.GetFiles(Dir, "*_Документы_list.csv").Single)
        Assert.Equal("Платежные документы " & DatePeriod(Date.Today, Date.Today), rows(0))
        Assert.StartsWith(IfrmStart.lv.Columns(0).Text & ";", rows(1))
        Assert.Equal(4, rows.Length)
        Assert.Contains(rows, Function(r) r.Contains("-1500,50") And r.Contains("Оплата по счету № 12"))
    End Sub
End Class
