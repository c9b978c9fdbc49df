' Loads a payment document into the form for editing or viewing. SetParam copies the caller's
' clsPlatd into the working copy tmpObj and keeps the caller's object in SaveToObj. For a new
' document it resets and prefills fields. It then fills the account, type, amount, purpose, tax
' and error controls from tmpObj, and finishes with setFrames and f_show. isSetuping is raised
' before init_form and lowered again at the end and on the no-account exit.
Option Strict Off
Option Explicit On



Partial Public Class frmPlatDoc
    Inherits System.Windows.Forms.Form

    ' ошибки в форме

    Public Function SetParam(ByRef obj As clsPlatd, ByVal IsNew As Boolean) As Boolean
        Dim i As Integer
        Dim tStr As String
        Dim Arr() As String
        Dim remote_Only As Boolean

        SetParam = False

        isSetuping = True
        init_form()

        ' Existing bindings are cleared before vid_plat is assigned, so a repeated call does not
        ' add a second binding.
        If cmbPochta.DataBindings.Count > 0 Then
            cmbPochta.DataBindings.Clear()
        End If
        cmbPochta.DataSource = vid_plat

        If obj Is Nothing Then Exit Function

        ' tmpObj is created once and reused on later calls, and all edits go to it rather than to
        ' obj.
        If tmpObj Is Nothing Then tmpObj = New clsPlatd
        SaveToObj = obj

        G_ID_Selected = ""

        Me.mIsNew = IsNew

        Call tmpObj.From(obj, False)

        ' A new document loses its id, signature, errors and executor, so a document copied from
        ' another one starts as unsaved. Its number comes from the options only when automatic
        ' numbering is on.
        If IsNew Then
            tmpObj.Docstat = G_STATUS_DOC.GB_D_SAVE
            If opt.DocNumberAuto Then tmpObj.NPLAT = opt.DocNumber
            tmpObj.IDPlatd = 0
            tmpObj.Ucoddoc = ""
            tmpObj.Sign = ""
            tmpObj.Errors = ""
            tmpObj.Ispolnit = ""
            lblDocStat.Text = "Не сохранен"
            tmpObj.TDOC = " П"
            isSetuping = True

        Else
            lblDocStat.Text = GetFullStr(tmpObj.Docstat, "docstat")
            If tmpObj.Docstat = G_STATUS_DOC.GB_D_ERR Then tmpObj.Sign = ""
        End If

        ' Arr starts empty, so if the account call adds nothing the loop does no iterations and
        ' the warning below fires.
        ReDim Arr(-1)
        ' New documents, and saved or signed " П" documents, get the GetSCH_PP list in cmbRscha
        ' only. Every other document gets all accounts in both cmbRscha and cmbRschb.
        If IsNew Or ((tmpObj.Docstat = G_STATUS_DOC.GB_D_SAVE Or tmpObj.Docstat = G_STATUS_DOC.GB_D_SIGN) And tmpObj.TDOC = " П") Then
            ClientUS.GetSCH_PP(Arr, False)
        Else
            ClientUS.GetAllSCH(Arr, False)
        End If

        For i = 0 To Arr.Length - 1
            If Not (Arr(i) Is Nothing) Then
                If IsNew Or ((tmpObj.Docstat = G_STATUS_DOC.GB_D_SAVE Or tmpObj.Docstat = G_STATUS_DOC.GB_D_SIGN) And tmpObj.TDOC = " П") Then
                    cmbRscha.Items.Add(Arr(i))
                Else
                    cmbRscha.Items.Add(Arr(i))
                    cmbRschb.Items.Add(Arr(i))
                End If
            End If
        Next

        If cmbRscha.Items.Count = 0 Then
            MessageBox.Show("Внимание !" & vbCrLf _
             & "В " & L_BAZA & "е данных отсутствует необходимая информация" & vbCrLf _
             & "Необходимо восстановить " & L_BAZA & "у из копии или с " & L_KEY & "евого " & L_FLSH & "я" & vbCrLf & _
               System.Reflection.MethodInfo.GetCurrentMethod.ToString(), "Предупреждение", MessageBoxButtons.OK, MessageBoxIcon.Error)
            isSetuping = False
            Exit Function
        End If

        ' Defaults are filled only for a new document with a zero amount. In every other case
        ' remote_Only is True and is passed to f_show.
        If mIsNew And tmpObj.SPLAT = 0 Then
            tmpObj.a.RSCH = ClientUS.GetNNSCH(opt.DocSchetA)

            ' проверка на правильность счета
            If Len(tmpObj.a.RSCH) = 0 Or Not Strings.Left(tmpObj.a.RSCH, 2) = "40" Then tmpObj.a.RSCH = cmbRscha.Items.Item(0).ToString()
            cmbRscha.Text = tmpObj.a.RSCH
            tmpObj.DPLAT = Date.Today
            tmpObj.DpolT = Date.Today

            tmpObj.Pochta = opt.DocVidPlat
            tmpObj.Priority = opt.DocPriority

            tmpObj.TDOC = " П"
            tmpObj.a.INN = ClientUS.INN
            ' A KPP of zero or one character after trimming is stored as "0".
            tmpObj.a.KPP = IIf(ClientUS.KPP.Trim.Length > 1, ClientUS.KPP, "0")
            tmpObj.a.Name = ClientUS.ClientName

            tmpObj.a.Bank.FromBank(BankUS)

            tmpObj.nalog.F105 = ClientUS.OKATO

            remote_Only = False
        Else
            remote_Only = True
        End If

        If mIsNew Then
            cmbTdoc.Items.Add(TDocStr(" П"))
        Else
            cmbTdoc.Items.Add(TDocStr(tmpObj.TDOC))
        End If

        ' Only received or card-status documents offer the longer type list.
        If tmpObj.Docstat = G_STATUS_DOC.GB_D_RECEIVED Or tmpObj.Docstat = G_STATUS_DOC.GB_D_KART Then
            cmbTdoc.Items.Add(TDocStr(" Т"))
            cmbTdoc.Items.Add(TDocStr("МО"))
            cmbTdoc.Items.Add(TDocStr("ДЧ"))
            cmbTdoc.Items.Add(TDocStr("РО"))
            cmbTdoc.Items.Add(TDocStr("ПО"))
            cmbTdoc.Items.Add(TDocStr("РЧ"))
            cmbTdoc.Items.Add(TDocStr(" И"))
            cmbTdoc.Items.Add(TDocStr("ИП"))
            cmbTdoc.Items.Add(TDocStr(" Р"))
            cmbTdoc.Items.Add(TDocStr("ПЛ"))
            cmbTdoc.Items.Add(TDocStr("ТП"))
            cmbTdoc.Items.Add(TDocStr("БО"))
        End If

        cmbTdoc.Text = TDocStr(tmpObj.TDOC).Trim()
        If cmbTdoc.Text.Length = 0 Then
            cmbTdoc.Text = TDocStr("П")
        End If

        cmbPochta.Text = tmpObj.VidPlatega(False)
        tNplat.Text = tmpObj.NPLAT
        tDplat.Text = Format(tmpObj.DPLAT, opt.ComDateFormat)
        ' The amount is split into roubles and kopecks. For example, 1234.56 gives "1234" and
        ' (0.56*100) formatted as "56".
        tSplatRub.Text = Int(tmpObj.SPLAT).ToString
        TSplatKop.Text = Format((tmpObj.SPLAT - Int(tmpObj.SPLAT)) * 100, "00")

        tPriority.Text = tmpObj.Priority

        tDpolt.Text = "" ' т.к. с сервера не приходит дата доставки

        ' If an existing document's account is not in the list, the list is replaced by that
        ' single account so it can still be shown.
        If Not (mIsNew And tmpObj.SPLAT = 0) Then
            Dim blRS As Boolean
            blRS = True
            For i = 0 To cmbRscha.Items.Count - 1
                If StrComp(cmbRscha.Items(i).ToString, tmpObj.a.RSCH) = 0 Then
                    blRS = False
                    Exit For
                End If
            Next
            If blRS Then
                cmbRscha.Items.Clear()
                cmbRscha.Items.Add(tmpObj.a.RSCH)
            End If
            cmbRscha.Text = tmpObj.a.RSCH
        End If

        ' Purpose text longer than MaxLength is cut and a notice is shown. For "ОБ" the second
        ' "¦"-separated part is used, or the whole text if that part is empty.
        If tmpObj.TDOC <> "ОБ" Then
            tNazn.Text = Mid(tmpObj.Nazn, 1, tNazn.MaxLength)

            If Len(tmpObj.Nazn) > tNazn.MaxLength Then
                MessageBox.Show("В " & L_DOC & "е №" & tmpObj.NPLAT & ", " & "поле НАЗНАЧЕНИЕ ПЛАТЕЖА было урезано по длине (максимум " & tNazn.MaxLength.ToString & " символов)" & vbCrLf & _
                     System.Reflection.MethodInfo.GetCurrentMethod.ToString(), "Предупреждение", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

        Else
            tNazn.Text = SubStr(tmpObj.Nazn, "¦", 2)
            If Len(tNazn.Text) = 0 Then tNazn.Text = tmpObj.Nazn
        End If
        ' Each line of Splatm is split first on LF+CR, then on CRLF. A line such as "0112.50"
        ' gives "01" and "12.50", and only amounts above zero are filled in.
        If Trim(tmpObj.TDOC) <> "П" Then
            For i = 0 To tSimKP.Length - 1
                tStr = SubStr(tmpObj.Splatm, vbLf & vbCr, i)
                If Len(Trim(tStr)) < 1 Then tStr = SubStr(tmpObj.Splatm, vbCrLf, i)
                If Len(Trim(tStr)) > 0 Then
                    If Val(Mid(tStr, 3)) > 0 Then
                        tSimKP(i).Text = Strings.Left(tStr, 2)
                        tKP(i).Text = Format(Str2Curr(Mid(tStr, 3)), "###########0.00")
                    End If
                End If
            Next
        End If
        Call Ob2TextA()
        Call Ob2TextB()

        ' сведения о налоговом платеже
        With tmpObj.nalog
            tF101.Text = .F101
            tF104.Text = .F104
            tF105.Text = .F105
            tF106.Text = .F106
            tF107.Text = .F107
            tF108.Text = .F108
            tF109.Text = .F109
            tF110.Text = .F110
            tF22.Text = .F22.Trim

            ' The tax block is shown only when F101 has exactly two characters.
            NalogVisible(Len(.F101) = 2)
        End With

        err_list = tmpObj.Errors
        If Len(err_list) > 0 Then Call ShowDocErrors(True)

        Call setFrames(False)

        Call f_show(remote_Only)
        ' Tag keeps the document type after setup.
        Me.Tag = tmpObj.TDOC

        isSetuping = False

        SetParam = True

    End Function

End Class
