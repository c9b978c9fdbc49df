' Copies the payment form's fields into a clsPlatd object and checks them, then redraws the form's
' editable or locked state from the loaded document tmpObj. Text2obj collects every problem into
' the form-level err_list through set_erro, turns that into a severity, and always finishes by
' calling f_show. f_show reads err_list to decide whether cmdErr is shown. SetNavigator and the
' two IsNavigator functions share iNavigator. EvalSumm and SumString derive the total amount
' fields and the amount in words from the tKP/tSimKP rows.
Partial Public Class frmPlatDoc
    Inherits Form

    ''' <summary>
    ''' Returns D_Err_critical whenever err_list holds any text, otherwise whatever tObj.check
    ''' returns. Because sERR_List seeds err_list, passing earlier messages makes the result
    ''' critical even if every field here is valid. isPrint only changes the tax block: with it set,
    ''' an empty tax status no longer clears F101-F110, and those fields are validated instead.
    ''' </summary>
    Public Function Text2obj(ByVal tObj As clsPlatd, Optional ByVal isPrint As Boolean = False, Optional ByVal sERR_List As String = "") As D_Err_level
        Dim ret_err As D_Err_level
        Dim i As Integer
        Dim sTemp As String = ""

        Try
            ret_err = D_Err_level.D_Err_none
            ' err_list is a form field, not a local, so the messages gathered here outlive the
            ' call and are read by f_show.
            err_list = sERR_List
            With tObj
                ' An empty Tag falls back to the literal " П". The comparison below needs the same
                ' literal, leading space included.
                .TDOC = IIf(Len(Me.Tag) > 0, Me.Tag, " П")

                ' Only the non-" П" branch reads the deadline and rebuilds Splatm, so for " П"
                ' both keep whatever tObj already held.
                If .TDOC = " П" Then
                    tDpolt.Text = "" 'для п/п ставится безусловно "сегодня"
                Else
                    ' An empty deadline is accepted silently; only non-empty text that is not a
                    ' date raises error 1.
                    If Len(tDpolt.Text) > 0 Then
                        If IsDate(tDpolt.Text) Then
                            .DpolT = CDate(tDpolt.Text)
                        Else
                            .set_erro(err_list, 1, "Срок " & L_PLAT & "а", "")
                        End If
                    End If
                    ' Splatm is rebuilt from empty on each call, so validating twice does not
                    ' duplicate its lines.
                    .Splatm = ""
                    Dim sVal As String, n As Decimal
                    ' The loop bound comes from tSimKP but tKP is indexed with the same i, so tKP
                    ' must have at least as many boxes; an out-of-range index would end up in the
                    ' Catch as message text.
                    For i = 0 To tSimKP.Length - 1  '(5) ' "остаток сб. суммы
                        If Len(tSimKP(i).Text) > 0 And Len(tKP(i).Text) > 0 Then
                            ' TryParse uses the current culture, so a dot is turned into a comma
                            ' first: "12.50" is parsed as "12,50".
                            sVal = tKP(i).Text.Replace(".", ",") 'заменить разделитель для парсинга числа в десятичное
                            n = 0
                            ' Both parses write into n, so after the second one n holds the tSimKP
                            ' value, which becomes the line's two-digit prefix.
                            If Decimal.TryParse(sVal, n) And Decimal.TryParse(tSimKP(i).Text, n) Then
                                ' With tSimKP "3", the line starts with "03", followed by the
                                ' Str2Curr result of the tKP text with two decimals, then a
                                ' newline.
                                .Splatm &= Format(n, "0#") & Format(Str2Curr(tKP(i).Text), "###########0.00") & vbNewLine
                            End If
                        End If
                    Next
                End If

                'дата платежа 
                If IsDate(tDplat.Text) Then
                    ' The payment date is mandatory for every document type and shares error code
                    ' 1 with the deadline, told apart only by the label.
                    .DPLAT = CDate(tDplat.Text)
                Else
                    .set_erro(err_list, 1, "Дата " & L_DOC & "а", "")
                End If

                'назначение платежа

                If Len(tNazn.Text) = 0 Then
                    .set_erro(err_list, 12, "", "")
                Else
                    ' The replacements are written back into the textbox before CheckTrueSymbols
                    ' runs, so these three characters are substituted rather than reported, and
                    ' the user sees the new text.
                    tNazn.Text = tNazn.Text.Replace("|", "I")
                    tNazn.Text = tNazn.Text.Replace("~", "-")
                    tNazn.Text = tNazn.Text.Replace("\", "/")
                    ' sTemp is reused as the output of each CheckTrueSymbols call; non-empty text
                    ' after the call is appended to error 13.
                    CheckTrueSymbols(tNazn.Text, sTemp, True)
                    If Len(sTemp) > 0 Then
                        tObj.set_erro(err_list, 13, UCase("в поле 'назначение " & L_PLAT & "а'") & vbNewLine & sTemp, "")
                    End If
                End If


                '--- параметры платежа
                .Pochta = Strings.Left(cmbPochta.Text, 1)
                ' SPLAT is reset to 0 first, so if either rubles or kopecks fail to parse the
                ' amount stays 0 instead of keeping an old value.
                .NPLAT = tNplat.Text
                .SPLAT = 0
                Dim Val1, Val2 As Decimal
                ' Both parses always run, because And does not short-circuit. Rubles "1500" and
                ' kopecks "7" give 1500 + 7/100 = 1500.07.
                If Decimal.TryParse(tSplatRub.Text, Val1) And Decimal.TryParse(TSplatKop.Text, Val2) Then .SPLAT = Val1 + Val2 / 100
                ' A failed parse leaves Priority at 0, since TryParse writes the default into its
                ' output argument.
                Int16.TryParse(tPriority.Text, .Priority)

                With .a
                    .RSCH = cmbRscha.Text 'номер счета отправителя

                    If .RSCH.Length = 0 Then  'не определен счет отправителя
                        tObj.set_erro(err_list, 4, L_RSH & "ный " & L_SH & " " & L_NAMEA & "а", "")
                    End If

                    .Name = tCNameA.Text
                    If .Name.Length = 0 Then
                        tObj.set_erro(err_list, 4, "поле " & L_NAMEA, "")
                    End If

                    .INN = tINNA.Text
                    If .INN.Length = 0 Then
                        tObj.set_erro(err_list, 4, "поле ИНН " & L_NAMEA & "а", "")
                    End If

                    ' Only new documents fall back to ClientUS.KPP for a blank payer KPP; an
                    ' existing document with a blank KPP fails the check below.
                    If mIsNew Then
                        .KPP = IIf(tKPPA.Text.Trim.Length > 0, tKPPA.Text, ClientUS.KPP)
                    Else
                        .KPP = tKPPA.Text
                    End If

                    If .KPP.Length = 0 Then
                        tObj.set_erro(err_list, 4, "поле КПП " & L_NAMEA & "а", "")
                    End If

                    With .Bank

                        .Name = tBNameA.Text
                        If .Name.Length = 0 Then
                            tObj.set_erro(err_list, 4, "поле " & L_BANK & " " & L_NAMEA & "а", "")
                        End If

                        .BIC = tBicA.Text
                        If .BIC.Length = 0 Then
                            tObj.set_erro(err_list, 4, "поле БИК " & L_BANK & "а " & L_NAMEA & "а", "")
                        End If

                        .KSCH = tKschA.Text
                        If .KSCH.Length = 0 Then
                            tObj.set_erro(err_list, 4, "поле КорСчет " & L_BANK & "а " & L_NAMEA & "а", "")
                        End If

                    End With
                End With

                ' The recipient account is cut to 20 characters before the emptiness check, so
                ' longer combo text is stored truncated.
                With .b
                    '--- получатель
                    .RSCH = Strings.Left(cmbRschb.Text, 20)

                    If .RSCH.Length = 0 Then
                        tObj.set_erro(err_list, 4, L_RSH & "ный " & L_SH & " " & L_NAMEB & "я", "")
                    End If

                    .Name = tCNameB.Text
                    If .Name.Length = 0 Then
                        tObj.set_erro(err_list, 4, "поле " & L_NAMEB & "ь", "")
                    End If

                    .INN = tINNB.Text
                    If .INN.Length = 0 Then
                        tObj.set_erro(err_list, 4, "поле ИНН " & L_NAMEB & "я", "")
                    End If

                    ' A blank recipient KPP is stored as "0", so the recipient never gets a
                    ' missing-KPP error.
                    .KPP = IIf(Len(Trim(tKPPB.Text)) > 0, tKPPB.Text, "0")

                    With .Bank
                        ' The bank name is trimmed and limited to 80 characters, so a name of
                        ' spaces only counts as empty.
                        .Name = Strings.Left(tBNameB.Text.Trim, 80)
                        If .Name.Length = 0 Then
                            tObj.set_erro(err_list, 4, "поле " & L_BANK & " " & L_NAMEB & "я", "")

                        End If

                        .BIC = tBicB.Text
                        ' Only a BIC of exactly 9 characters reaches the database lookup; any
                        ' other length is error 4.
                        If .BIC.Length <> 9 Then
                            tObj.set_erro(err_list, 4, "поле БИК " & L_BANK & "а " & L_NAMEB & "я", "")

                        Else
                            Dim bank As New clsBank
                            Dim bcoll As New colBank
                            ' A BIC not found in the database raises nothing. Error 19 is raised
                            ' only when the bank is found and isLocalBankDeleted reports it, and
                            ' it carries the BIC as its last argument.
                            If bank.GetFromDB(.BIC, "bic") Then
                                If bcoll.isLocalBankDeleted(bank) Then
                                    tObj.set_erro(err_list, 19, "", bank.BIC)
                                End If
                            End If
                        End If

                        .KSCH = tKschB.Text
                        ' Banks whose upper-cased name contains "РКЦ" skip the
                        ' correspondent-account check entirely, so an empty account is allowed for
                        ' them.
                        If Not (.Name.ToUpper.Contains("РКЦ")) Then
                            If .KSCH.Length = 0 Then 'если корсчет пустой, то проверим по бику, м.б. он нужен (только для банков 
                                '>= 010000000)
                                Dim i2 As Integer = 0
                                ' BIC "041234567" gives 567, which is above 9, so an empty account
                                ' is error 4. Endings 000 to 009, or a non-numeric ending that
                                ' leaves i2 at 0, allow it empty.
                                Int32.TryParse(Strings.Right(.BIC, 3), i2)
                                If i2 > 9 Then tObj.set_erro(err_list, 4, "поле КорСчет " & L_BANK & "а " & L_NAMEB & "я", "")
                            End If
                        End If

                    End With
                End With

                'доработка для св. плат
                If .TDOC = "ОБ" Then
                    ' For "ОБ" the payer account is overwritten with the recipient's only after
                    ' both were checked, so a blank payer combo is still reported.
                    .a.RSCH = .b.RSCH
                End If

                ' Nazn is taken after the replacements, so the stored purpose matches the
                ' corrected textbox.
                .Nazn = tNazn.Text

                With .nalog
                    'проверка стандартных полей на корректность по форме 0401060
                    '0401060 форма
                    '101, 104-110   - 1 раздел 
                    '22			    - constr (старая форма)
                    '24             - p33    (старая форма)

                    'дополнительные поля по решению от 30.57 (с 1 января 2014) -
                    ' полный КБК (число 20 символов)
                    'КПП участника ЕСГПР, совершающего платеж

                    '103 КПП организации-плательщика перестали использовать с 08.09.2013
                    '102 ИНН организации-плательщика - нет проверки
                    'Присутствует полный КБК

                    If tF22.Text.Trim.Length > 0 Then
                        ' F22 is assigned only when clean; on a symbol error the object keeps its
                        ' previous F22 value.
                        CheckTrueSymbols(tF22.Text, sTemp, False)
                        If Len(sTemp) > 0 Then
                            tObj.set_erro(err_list, 13, UCase("в поле 'Уникальный идентификатор начисления' ") & vbNewLine & sTemp, "")

                        Else
                            .F22 = tF22.Text
                        End If
                    Else
                        .F22 = ""
                    End If


                    ' Unless printing, a status that is empty, "0" or "00" clears F101-F110
                    ' without checking them; F22 was handled above and is not affected.
                    If Not isPrint And (Len(tF101.Text) = 0 Or tF101.Text = "0" Or tF101.Text = "00") Then
                        'пустой статус составителя - остальные поля должны быть пустыми
                        .F101 = ""
                        .F104 = ""
                        .F105 = ""
                        .F106 = ""
                        .F107 = ""
                        .F108 = ""
                        .F109 = ""
                        .F110 = ""

                    Else
                        Dim sMessage As String = "в поле " & UCase("'Статус составителя'")
                        ' The length is tested on trimmed text, but the untrimmed text is what
                        ' gets stored in F101.
                        If tF101.Text.Trim.Length = 2 Then
                            CheckTrueSymbols(tF101.Text, sTemp, False)

                            If Len(sTemp) > 0 Then
                                tObj.set_erro(err_list, 13, sMessage & vbNewLine & sTemp, "")
                            Else
                                .F101 = tF101.Text
                            End If
                        Else
                            tObj.set_erro(err_list, 11, "" & sMessage & vbNewLine, "")
                        End If

                        ' Each of F104-F110 is assigned only when clean, so a rejected field keeps
                        ' its earlier value, and that value is what the required-field checks
                        ' below see.
                        CheckTrueSymbols(tF104.Text, sTemp, False)
                        If Len(sTemp) > 0 Then
                            tObj.set_erro(err_list, 13, UCase("в поле 'КБК'") & vbNewLine & sTemp, "")
                        Else
                            .F104 = tF104.Text
                        End If

                        CheckTrueSymbols(tF105.Text, sTemp, False)
                        If Len(sTemp) > 0 Then
                            tObj.set_erro(err_list, 13, UCase("в поле 'ОКТМО'") & vbNewLine & sTemp, "")
                        Else
                            .F105 = tF105.Text
                        End If

                        CheckTrueSymbols(tF106.Text, sTemp, False)
                        If Len(sTemp) > 0 Then
                            tObj.set_erro(err_list, 13, UCase("в поле 'Основание " & L_PLAT & "а'") & vbNewLine & sTemp, "")
                        Else
                            .F106 = tF106.Text
                        End If

                        CheckTrueSymbols(tF107.Text, sTemp, False)
                        If Len(sTemp) > 0 Then
                            tObj.set_erro(err_list, 13, UCase("в поле 'Налоговый период'") & vbNewLine & sTemp, "")
                        Else
                            .F107 = tF107.Text
                        End If

                        CheckTrueSymbols(tF108.Text, sTemp, False)
                        If Len(sTemp) > 0 Then
                            tObj.set_erro(err_list, 13, UCase("в поле 'Номер налогового " & L_DOC & "а'") & vbNewLine & sTemp, "")
                        Else
                            .F108 = tF108.Text
                        End If

                        CheckTrueSymbols(tF109.Text, sTemp, False)
                        If Len(sTemp) > 0 Then
                            tObj.set_erro(err_list, 13, UCase("в поле 'Показатель даты " & L_DOC & "а'") & vbNewLine & sTemp, "")
                        Else
                            .F109 = tF109.Text
                        End If

                        CheckTrueSymbols(tF110.Text, sTemp, False)
                        If Len(sTemp) > 0 Then
                            tObj.set_erro(err_list, 13, UCase("в поле 'Тип " & L_PLAT & "а'") & vbNewLine & sTemp, "")
                        Else
                            .F110 = tF110.Text
                        End If

                        If IsNumeric(tF101.Text) Then
                            ' A numeric status makes F104-F109 required (error 16 naming the
                            ' field) and requires F110 to be empty (error 20).
                            If Len(.F104) = 0 Then tObj.set_erro(err_list, 16, "F104", "")
                            If Len(.F105) = 0 Then tObj.set_erro(err_list, 16, "F105", "")
                            If Len(.F106) = 0 Then tObj.set_erro(err_list, 16, "F106", "")
                            If Len(.F107) = 0 Then tObj.set_erro(err_list, 16, "F107", "")
                            If Len(.F108) = 0 Then tObj.set_erro(err_list, 16, "F108", "")
                            If Len(.F109) = 0 Then tObj.set_erro(err_list, 16, "F109", "")
                            If Len(.F110) <> 0 Then tObj.set_erro(err_list, 20, "", "")
                        End If
                    End If
                End With
            End With

        Catch ex As Exception
            ' The exception text is appended so that an unexpected failure still yields a critical
            ' result in the Finally block.
            err_list &= ex.Message & vbNewLine
        Finally
            ' Any text in err_list is treated as critical. Only an empty list goes on to
            ' tObj.check, which receives err_list for its own messages.
            ret_err = CType(IIf(err_list.Trim.Length = 0, D_Err_level.D_Err_none, D_Err_level.D_Err_critical), D_Err_level) 'все ошибки считаем критическими
            If ret_err = D_Err_level.D_Err_none Then ret_err = CType(IIf(ret_err = D_Err_level.D_Err_critical, D_Err_level.D_Err_critical, tObj.check(err_list, False)), D_Err_level) 'обычный контроль платежа
            ' f_show runs even after an exception, so the lock state and cmdErr always reflect the
            ' latest err_list.
            f_show(False)
        End Try
        Return ret_err
    End Function
    '--- функции, используемые другими модулями для работы с формой документа ---
    Public Sub SetNavigator(ByVal isPrev As Boolean, ByVal isNext As Boolean)
        ' Resetting iNavigator to 0 makes IsPrevNavigator and IsNextNavigator return False until
        ' iNavigator becomes 1 or 2.
        cmdPrev.Enabled = isPrev
        cmdNext.Enabled = isNext
        iNavigator = 0
    End Sub
    ''' <summary>
    ''' True only when iNavigator is 1; IsNextNavigator checks for 2 in the same way.
    ''' </summary>
    Public Function IsPrevNavigator() As Boolean
        Return iNavigator = 1
    End Function
    Public Function IsNextNavigator() As Boolean
        Return iNavigator = 2
    End Function

    ''' <summary>
    ''' Works out fgstop, the edit lock, from Docstat, the document type, the signature count and
    ''' ClientUS.MAX_SIGN_DOC, then applies it to buttons and input controls. isClone only affects
    ''' cmbTdoc at the end.
    ''' </summary>
    Friend Sub f_show(Optional ByVal isClone As Boolean = False)
        Dim fgstop As Boolean = False 'флаг блокировки
        Dim ndoc As DOCS_TYPES = getDocTypeID(tmpObj.TDOC)

        lblDocStat.Text = GetFullStr(tmpObj.Docstat, "docstat") 'установить статус документа
        lblSIGN.Text = ""

        ' Statuses at or above GB_D_MODERCLIENT, plus GB_D_NO_ERR and GB_D_CANCEL, lock the
        ' document whatever its type.
        If tmpObj.Docstat >= G_STATUS_DOC.GB_D_MODERCLIENT Or tmpObj.Docstat = G_STATUS_DOC.GB_D_NO_ERR Or tmpObj.Docstat = G_STATUS_DOC.GB_D_CANCEL Then
            fgstop = True ''блокируем документ от изменений когда он подписан на половину и большето
            cmdSign.Visible = False
            cmdDesign.Enabled = False
            If tmpObj.GetSignCount > 0 Then lblSIGN.Text = L_PODP & "и (" & tmpObj.GetSignCount & "/" & ClientUS.MAX_SIGN_DOC & "): " & tmpObj.GetAllSignFIO

        Else
            ' When signing is enabled, any existing signature locks the document. With
            ' MAX_SIGN_DOC 2 and one signature, fgstop is True and the label shows "(1/2)".
            If ndoc = DOCS_TYPES.DOC_PP Then
                '---------------------------------- обработка п/п. вопрос с подписями 
                fgstop = tmpObj.Docstat >= G_STATUS_DOC.GB_D_READYTOOUT Or (tmpObj.GetSignCount > 0 And ClientUS.MAX_SIGN_DOC > 0)

                If ClientUS.MAX_SIGN_DOC > 0 Then
                    cmdSign.Text = Uword(L_PODP) & "ать"
                    ToolTipP.SetToolTip(cmdSign, "Поставить " & L_PODP & "ь под " & L_DOC & "ом")
                    ' When all required signatures are present, a GB_D_SIGN status turns cmdSign
                    ' into an edit button that removes the signature. Any other status offers
                    ' "ready for bank".
                    If tmpObj.GetSignCount = ClientUS.MAX_SIGN_DOC Then
                        lblSIGN.Text = Uword(L_PODP) & "и: " & tmpObj.GetAllSignFIO
                        If tmpObj.Docstat = G_STATUS_DOC.GB_D_SIGN Then 'не готов в банк ??
                            cmdSign.Text = "Редактировать"
                            ToolTipP.SetToolTip(cmdSign, "Снять " & L_PODP & "ь, разрешить изменения")
                            cmdSign.Visible = True
                            cmdDesign.Enabled = False
                        Else
                            cmdSign.Text = "Готов в " & L_BANK.ToLower
                            ToolTipP.SetToolTip(cmdSign, Uword(L_PODP) & "ать " & L_DOC & ", запретить изменения")
                            cmdDesign.Enabled = True
                        End If
                    Else
                        If tmpObj.GetSignCount > 0 Then
                            lblSIGN.Text = Uword(L_PODP) & "и (" & tmpObj.GetSignCount & "/" & ClientUS.MAX_SIGN_DOC & "): " & tmpObj.GetAllSignFIO
                            cmdDesign.Enabled = True
                            cmdSign.Enabled = True
                        Else
                            lblSIGN.Text = ""
                            cmdDesign.Enabled = False
                            cmdSign.Visible = True
                        End If
                    End If
                Else
                    ' Without signing, the lock depends on status alone, and cmdSign switches
                    ' between edit and ready-for-bank according to GB_D_SIGN.
                    fgstop = tmpObj.Docstat >= G_STATUS_DOC.GB_D_READYTOOUT
                    lblSIGN.Text = ""
                    If tmpObj.Docstat = G_STATUS_DOC.GB_D_SIGN Then
                        cmdSign.Text = "Редактировать"
                        ToolTipP.SetToolTip(cmdSign, "Снять " & L_PODP & "ь, разрешить изменения")
                    Else
                        cmdSign.Text = "Готов в " & L_BANK.ToLower
                        ToolTipP.SetToolTip(cmdSign, Uword(L_PODP) & "ать " & L_DOC & ", запретить изменения")
                    End If
                    cmdSign.Visible = tmpObj.Docstat < G_STATUS_DOC.GB_D_MODERCLIENT
                End If
                ' btnAddr needs the option, an unlocked document and ClientUS.IsIP(); the lock
                ' block below hides it again whenever fgstop is set.
                btnAddr.Visible = (opt.DocEnableEditRekv) And (Not fgstop) And ClientUS.IsIP() 'форма заполнения плательщика
            Else
                '---------------------------------- обработка других типов
                cmdSign.Visible = False
                ' Every document type other than DOC_PP opens locked here, with cmdSign hidden.
                fgstop = True
            End If

        End If

        'если документ блокируем для редактирования
        If fgstop Then
            cmdOK.Enabled = False
            cNDS.Enabled = False
            cmdBnkSeek.Visible = False
            cmdClnSeek.Visible = False
            cmdRekvClear.Visible = False
            cmdCancel.Text = "Выход"
            cmdErr.Visible = False
            btnAddr.Visible = False
        Else
            'возможности для редактирования покажем
            cmdOK.Enabled = True
            ' The VAT checkbox stays disabled for DOC_OB even when the document is editable.
            cNDS.Enabled = IIf(ndoc = DOCS_TYPES.DOC_OB, False, True)
            cmdBnkSeek.Visible = True
            cmdClnSeek.Visible = True
            cmdRekvClear.Visible = True
            cmdCancel.Text = "Отмена"
            ' cmdErr appears only for editable documents with pending messages, which Text2obj
            ' leaves in err_list before calling this.
            cmdErr.Visible = Len(err_list) > 0
        End If

        ' Only top-level controls and controls directly inside a GroupBox are handled; deeper
        ' nesting is not touched. TextBoxes become ReadOnly, so their text can still be selected,
        ' while ComboBoxes are disabled.
        For Each ctrl As Control In Controls
            If TypeOf ctrl Is GroupBox Then
                For Each ctrlg As Control In ctrl.Controls
                    If TypeOf ctrlg Is TextBox Or TypeOf ctrlg Is ComboBox Then
                        ctrlg.BackColor = Color.White
                        If TypeOf ctrlg Is TextBox Then
                            CType(ctrlg, TextBox).ReadOnly = fgstop
                        Else
                            ctrlg.Enabled = Not fgstop
                        End If
                        ctrlg.ForeColor = IIf(fgstop, Color.Gray, Color.Black)
                    End If
                Next ctrlg

            Else
                If TypeOf ctrl Is TextBox Or TypeOf ctrl Is ComboBox Then
                    ctrl.BackColor = Color.White
                    If TypeOf ctrl Is TextBox Then
                        CType(ctrl, TextBox).ReadOnly = fgstop
                    Else
                        ctrl.Enabled = Not fgstop
                    End If
                    ctrl.ForeColor = IIf(fgstop, Color.Gray, Color.Black)
                End If
            End If
        Next ctrl

        ' The VAT rate box is re-enabled after the loop regardless of the lock, and is grey only
        ' through its text colour.
        tStavkaNds.Enabled = True
        tStavkaNds.ForeColor = Color.DarkGray


        If Not fgstop Then
            '-- заполнять рекв. можно только новый
            winlist(cmbRschb)
            winlist(cmbRscha)

            ' Only unlocked documents reach this point. SelectedIndex -1 means no saved entry was
            ' chosen, so the recipient fields are typed by hand; choosing a saved entry locks them
            ' to its data.
            If cmbRschb.SelectedIndex = -1 Then 'выбран пустой элемент, поля доступны для ред.
                tINNB.Enabled = True
                tCNameB.Enabled = True
                tBicB.Enabled = True
                tKschB.Enabled = True
                tBNameB.Enabled = True

            Else
                tINNB.Enabled = False
                tINNB.Enabled = False
                tCNameB.Enabled = False
                tBicB.Enabled = False
                tKschB.Enabled = False
                tBNameB.Enabled = False
            End If

            If cmbRscha.SelectedIndex = -1 Then 'выбран пустой элемент, поля доступны для ред.
                tINNA.Enabled = True
                tCNameA.Enabled = True
                tBicA.Enabled = True
                tKschA.Enabled = True
                tBNameA.Enabled = True
            Else
                ' For a chosen payer account, name and INN stay editable only through the
                ' DocEnableEditRekv option; the bank fields are always fixed.
                tINNA.Enabled = opt.DocEnableEditRekv
                tCNameA.Enabled = opt.DocEnableEditRekv
                tBicA.Enabled = False
                tKschA.Enabled = False
                tBNameA.Enabled = False
            End If
        End If

        ' KPP follows the INN box's Enabled state, including on locked documents, where INN keeps
        ' whatever state it had before.
        tKPPA.Enabled = tINNA.Enabled
        tKPPB.Enabled = tINNB.Enabled

        '-- доступность нового поля КПП 
        tKPPA.Visible = tmpObj.isNewFormat
        ' The KPP boxes and their labels, and the status field, appear only for documents where
        ' isNewFormat is set.
        tKPPB.Visible = tmpObj.isNewFormat
        lbKPPA.Visible = tmpObj.isNewFormat
        lbKPPB.Visible = tmpObj.isNewFormat
        tF101.Visible = tmpObj.isNewFormat
        ' The tax fields are shown only when a status has been typed in and the format is new.
        NalogVisible(tF101.Text.Length > 0 And tmpObj.isNewFormat)

        ' The identifier field tF22 is shown only when the payment date's year is past the
        ' threshold in this condition.
        If tmpObj.DPLAT.Year > 2013 Then
            tF22.Visible = True
            lb22.Visible = True
        Else
            tF22.Visible = False
            lb22.Visible = False
        End If


        'редактирование типа документа разрешено при создании
        If cmbTdoc.Enabled Then cmbTdoc.Enabled = IIf(isClone, False, True)
    End Sub

    'подсчет суммы в поле суммы (p7) (пересчитывается идеологически только при перебивке по нажатию на кнопку)
    Private Sub EvalSumm()
        ' Sums the amounts of rows where both boxes are filled; an unparseable amount is skipped
        ' silently, unlike Text2obj, which drops the whole row.
        Dim i As Int16
        Dim kplata As Decimal = 0

        ' The bound comes from tKP while tSimKP uses the same index, the reverse of the loop in
        ' Text2obj.
        For i = 0 To tKP.Length - 1
            If Len(tSimKP(i).Text) > 0 And Len(tKP(i).Text) > 0 Then
                Dim sVal As String = tKP(i).Text.Replace(".", ",") 'заменить разделитель для парсинга числа в десятичное
                Dim n As Decimal = 0
                If Decimal.TryParse(sVal, n) Then kplata = kplata + n
            End If
        Next

        ' Rows of 100.25 and 50.5 total 150.75, which gives rubles "150" and kopecks "75" after
        ' the fraction is multiplied by 100.
        tSplatRub.Text = Int(kplata).ToString
        TSplatKop.Text = Format((kplata - Int(kplata)) * 100, "00")

    End Sub

    ''' <summary>
    ''' Recomputes the amount in words with NumStr from the ruble and kopeck boxes.
    ''' </summary>
    Private Sub SumString()
        Dim kop, rub As Decimal

        ' If either box fails to parse, the label keeps its old text. Rubles 150 and kopecks 75
        ' give 150.75.
        If Decimal.TryParse(tSplatRub.Text, rub) And Decimal.TryParse(TSplatKop.Text, kop) Then
            lblSplatStr.Text = NumStr(rub + kop / 100, True)
        End If
    End Sub


End Class
