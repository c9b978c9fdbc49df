' Event handlers and helpers of a payment document edit form, which move data between the
' on-screen fields and the document object tmpObj. init_form prepares the form, and setFrames
' switches frames and fields by the type picked in cmbTdoc, storing a type code in Me.Tag that
' setListRSCH then reads. Typing in the receiver account, INN, name or BIC field searches the
' database into find_list, shows lboxFind under that field and records the field in idRunFunc, so
' that runFunc can load the chosen record back into the fields. The isSetuping flag stops these
' searches while the code itself writes into the fields. OK, Sign and Print pull the fields into
' tmpObj through Text2obj, and SaveAndExit copies tmpObj into SaveToObj, writes it and sets its
' edit status before closing.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports FastReport
Partial Public Class frmPlatDoc
	Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Must run before anything uses tmpObj, tSimKP or tKP: it creates a fresh tmpObj, clears
    ''' err_list, sets the VAT rate field from opt.DocNDS, fills the control arrays so later code
    ''' can loop over them by index, and empties the three combos.
    ''' </summary>
    Private Sub init_form()
        Dim I As Short
        SetTextBoxStyle(tINNA, 8192)
        SetTextBoxStyle(tINNB, 8192)
        SetTextBoxStyle(tKschA, 8192)
        SetTextBoxStyle(tKschB, 8192)
        SetTextBoxStyle(tBicA, 8192)
        SetTextBoxStyle(tBicB, 8192)
        SetTextBoxStyle(TSplatKop, 8192)
        SetTextBoxStyle(tSplatRub, 8192)
        SetTextBoxStyle(tPriority, 8192)
        SetTextBoxStyle(tKPPA, 8192)
        SetTextBoxStyle(tKPPB, 8192)
        SetTextBoxStyle(tNplat, 8192)
        SetTextBoxStyle(tF101, 8192)
        SetTextBoxStyle(tStavkaNds, 8192)
        tmpObj = New clsPlatd
        err_list = ""

        tStavkaNds.Text = CStr(opt.DocNDS)

        tSimKP(0) = tSimKP1
        tSimKP(1) = tSimKP2
        tSimKP(2) = tSimKP3
        tSimKP(3) = tSimKP4

        tKP(0) = tKP1
        tKP(1) = tKP2
        tKP(2) = tKP3
        tKP(3) = tKP4

        ' The loop bound comes from tSimKP only and tKP is indexed with the same I, so both arrays
        ' need the same upper bound.
        For I = 0 To CShort(UBound(tSimKP))
            tSimKP(I).Text = ""
            tKP(I).Text = ""
            SetTextBoxStyle(tSimKP(I), 8192)
        Next I

        ' FrameKP is placed exactly where cmdSign sits, because setFrames shows FrameKP only for
        ' types where cmdSign is hidden, so the two share one spot.
        FrameKP.Location = New System.Drawing.Point(cmdSign.Location.X, cmdSign.Location.Y)
        ' find_list is the array the FindInDB calls fill and moveFindBox binds to lboxFind.
        ReDim find_list(1)

        cmbRscha.Items.Clear()
        cmbRschb.Items.Clear()
        cmbTdoc.Items.Clear()

    End Sub
    ''' <summary>
    ''' Enables or disables tF104 to tF109 and paints them with tNazn's colour when enabled or
    ''' cmdCancel's colour when disabled; tF110 follows the flag but always keeps cmdCancel's
    ''' colour. Driven by tF101_TextChanged.
    ''' </summary>
    Private Sub NalogVisible(ByVal f As Boolean)
        tF104.Enabled = f
        tF104.BackColor = IIf(f, tNazn.BackColor, cmdCancel.BackColor)

        tF105.Enabled = f
        tF105.BackColor = IIf(f, tNazn.BackColor, cmdCancel.BackColor)

        tF106.Enabled = f
        tF106.BackColor = IIf(f, tNazn.BackColor, cmdCancel.BackColor)

        tF107.Enabled = f
        tF107.BackColor = IIf(f, tNazn.BackColor, cmdCancel.BackColor)

        tF108.Enabled = f
        tF108.BackColor = IIf(f, tNazn.BackColor, cmdCancel.BackColor)

        tF109.Enabled = f
        tF109.BackColor = IIf(f, tNazn.BackColor, cmdCancel.BackColor)

        tF110.Enabled = f
        tF110.BackColor = cmdCancel.BackColor
    End Sub
    ''' <summary>
    ''' Copies the payer (tmpObj.a) and its bank into the A-side fields; the B side goes through
    ''' ObTextClient instead.
    ''' </summary>
    Private Sub Ob2TextA()
        With tmpObj.a
            tCNameA.Text = .Name
            tINNA.Text = .INN
            tKPPA.Text = .KPP
            tBNameA.Text = .Bank.GetBankName
            With .Bank
                tBicA.Text = .BIC
                tKschA.Text = .KSCH
            End With
        End With
    End Sub
    Private Sub Ob2TextB()
        Call ObTextClient(tmpObj.b)
    End Sub
    ''' <summary>
    ''' Returns False and leaves the fields untouched when cbank is Nothing, otherwise fills the
    ''' three receiver bank fields and returns True; cmdBnkSeek_Click moves focus only on True.
    ''' </summary>
    Private Function ObTextBank(ByRef cbank As clsBank) As Boolean
        ObTextBank = False
        If Not cbank Is Nothing Then
            With cbank
                tBNameB.Text = .GetBankName
                tBicB.Text = .BIC
                tKschB.Text = .KSCH
            End With
            ObTextBank = True
        End If
    End Function
    ''' <summary>
    ''' Fills the receiver client fields and then its bank via ObTextBank, so the result is True
    ''' only when both the client and its Bank exist. Writing these fields fires their TextChanged
    ''' searches, so callers such as runFunc set isSetuping first.
    ''' </summary>
    Private Function ObTextClient(ByRef ccorr As clsCorr) As Boolean
        ObTextClient = False
        If Not ccorr Is Nothing Then
            With ccorr
                cmbRschb.Text = .RSCH
                tCNameB.Text = .Name
                tINNB.Text = .INN
                tKPPB.Text = .KPP
            End With
            ObTextClient = ObTextBank(ccorr.Bank)
        End If
    End Function
    ''' <summary>
    ''' Copies the payer's own requisites into the receiver fields for the ОБ and ДЧ types.
    ''' isSetuping is True during the writes so the TextChanged handlers of cmbRschb, tINNB, tCNameB
    ''' and tBicB start no search; afterwards it is set to False, not restored to its earlier value.
    ''' </summary>
    Private Sub FillHomeParam()
        Me.isSetuping = True
        With Me
            .tBNameB.Text = tmpObj.a.Bank.Name
            .tBicB.Text = tmpObj.a.Bank.BIC
            .tKschB.Text = tmpObj.a.Bank.KSCH
            .tCNameB.Text = tmpObj.a.Name
            .tINNB.Text = tmpObj.a.INN
            .tKPPB.Text = tmpObj.a.KPP
            .cmbRschb.Text = tmpObj.a.RSCH
        End With
        Me.isSetuping = False
    End Sub
    ''' <summary>
    ''' Resets the shared state first, then branches on the cmbTdoc text compared with TDocStr of
    ''' three codes and writes the matching code to Me.Tag for setListRSCH. isNewTDOC is True only
    ''' when the user changes the type; then receiver requisites are cleared, or filled from the
    ''' payer for ОБ and ДЧ.
    ''' </summary>
    Private Sub setFrames(Optional ByVal isNewTDOC As Boolean = False)
        frNazn.Text = "Назначение " & L_PLAT & "а"
        tSplatRub.Enabled = True
        TSplatKop.Enabled = True
        FrameKP.Visible = False
        frSender.Visible = True
        frBSender.Visible = True
        cNDS.Enabled = True
        lboxFind.Visible = False

        ' This code keeps its leading space, both here and in Me.Tag. The document number is
        ' reloaded from tmpObj.NPLAT every time this type is shown.
        If cmbTdoc.Text = TDocStr(" П") Then
            frNalog.Visible = True
            cmdSign.Visible = True
            tNplat.Enabled = True
            tNplat.Text = tmpObj.NPLAT
            cmbPochta.Visible = True
            lbPost.Visible = True
            Me.Tag = " П"
            cmdBnkSeek.Visible = True
            cmdRekvClear.Visible = True
            cmdClnSeek.Visible = True
            If isNewTDOC Then cmdRekvClear_Click(Nothing, Nothing)
        Else
            cmdSign.Visible = False
            frNalog.Visible = False
            ' For ОБ and ДЧ the sender frames are hidden, FrameKP takes cmdSign's place and the
            ' amount, VAT and number fields cannot be typed into; only the frame caption and the
            ' tag differ between the two.
            If cmbTdoc.Text = TDocStr("ОБ") Or cmbTdoc.Text = TDocStr("ДЧ") Then
                frSender.Visible = False
                frBSender.Visible = False
                FrameKP.Visible = True
                If cmbTdoc.Text = TDocStr("ОБ") Then
                    frNazn.Text = "Источник взноса"
                    Me.Tag = "ОБ"
                Else
                    frNazn.Text = "Вид расхода " & L_BANK.ToLower & "а"
                    Me.Tag = "ДЧ"
                End If
                If isNewTDOC Then Call FillHomeParam()
                tSplatRub.Enabled = False
                TSplatKop.Enabled = False
                cNDS.Enabled = False
                cmbPochta.Visible = False
                cmdBnkSeek.Visible = False
                cmdRekvClear.Visible = False
                cmdClnSeek.Visible = False
                lbPost.Visible = False
                tNplat.Enabled = False
                If isNewTDOC Then tNplat.Text = ""

            Else
                ' Any other type gets the tag "Т" and keeps the receiver editable with its search
                ' buttons; frNalog stays hidden from the step above.
                cmbPochta.Visible = True
                lbPost.Visible = True
                Me.Tag = "Т"
                cmdBnkSeek.Visible = True
                cmdRekvClear.Visible = True
                cmdClnSeek.Visible = True
                If isNewTDOC Then cmdRekvClear_Click(Nothing, Nothing)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Reads Me.Tag, so setFrames must run first. For "ОБ", the items are added only when
    ''' GetRSCHList reports a positive count, and isSetuping is then left True so later writes to
    ''' the receiver fields do not search; a zero count leaves isSetuping as it was, and every other
    ''' tag sets it False.
    ''' </summary>
    Private Sub setListRSCH()
        cmbRschb.Items.Clear()
        Select Case Me.Tag.ToString.ToUpper
            Case "ОБ"
                Dim n As Integer
                If ClientUS.GetRSCHList(listRSHB, mIsNew) > 0 Then
                    For n = 0 To listRSHB.Length - 1
                        cmbRschb.Items.Add(listRSHB(n))
                    Next
                    Me.isSetuping = True
                End If

            Case Else
                Me.isSetuping = False
        End Select
    End Sub

    ''' <summary>
    ''' idRunFunc tells which field opened the list: 1 account, 2 INN, 3 name, 4 BIC. It is set by
    ''' the TextChanged handlers and reset to 0 on every edit, and an idRunFunc of 0 makes this
    ''' method do nothing.
    ''' </summary>
    Private Sub runFunc()
        ' GB_Corr_id serves as a "no client lookup" marker, so case 4 and unknown values skip the
        ' client load further down.
        Dim FldName As G_corr_find = G_corr_find.GB_Corr_id
        Dim findText As String = lboxFind.SelectedItem
        If findText.Length = 0 Or Me.idRunFunc = 0 Then
            Return
        End If
        ' Searches stay off while the found record is written into the fields, otherwise that
        ' write would start a new search and reopen the list. The earlier value is restored
        ' instead of False, so a caller already in setup mode stays in it.
        Dim wasSetuping As Boolean = Me.isSetuping
        Me.isSetuping = True
        Select Case idRunFunc
            Case 1 'tID
                FldName = G_corr_find.GB_Corr_RSCH
            Case 2 'tMySH
                FldName = G_corr_find.GB_Corr_INN
            Case 3 'tNS
                FldName = G_corr_find.GB_Corr_NAME
            Case 4  'Bank
                With tmpObj.b.Bank
                    .GetFromDB(findText, "bic")
                    ' The bank fields change only when the BIC lookup found a row (IDBank > 0);
                    ' otherwise the typed BIC stays as it is.
                    If tmpObj.b.Bank.IDBank > 0 Then
                        tBNameB.Text = .GetBankName
                        tBicB.Text = .BIC
                        tKschB.Text = .KSCH
                    End If
                End With
        End Select
        If FldName <> G_corr_find.GB_Corr_id Then
            With tmpObj.b
                .GetFromDB(findText, FldName)
                ' IDCorr > 0 means the client was found; only then are the receiver fields
                ' overwritten through Ob2TextB.
                If .IDCorr > 0 Then
                    Ob2TextB()
                End If
            End With
        End If
        Me.isSetuping = wasSetuping
    End Sub
    ''' <summary>
    ''' Down arrow in a search field moves focus into the open list, with its first row selected;
    ''' nothing happens while the list is hidden.
    ''' </summary>
    Private Sub funKeyUp()
        If lboxFind.Visible Then
            lboxFind.SelectedIndex = 0
            lboxFind.Focus()
        End If
    End Sub
    Private Sub moveFindBox(ByVal x As Integer, ByVal y As Integer, ByVal w As Integer, ByVal h As Integer)
        ' DataSource is cleared before rebinding so the ListBox re-reads find_list, even when the
        ' same array object is bound again after FindInDB refilled it.
        lboxFind.DataSource = Nothing
        lboxFind.DataSource = find_list
        ' Callers pass the field position plus its frame's Y, since the field coordinates are
        ' relative to that frame; the width gets 10 extra pixels and the height stays as passed.
        lboxFind.Location = New System.Drawing.Point(x, y)
        lboxFind.Size = New System.Drawing.Size(w + 10, h)
        lboxFind.Visible = True

    End Sub
    ''' <summary>
    ''' For an existing document, chkDocActual is checked against SaveToObj first; if it fails, the
    ''' status becomes cancel and nothing is written. Otherwise OperDate takes the payment date,
    ''' tmpObj is copied into SaveToObj and written, and the save status is set only when ToDB
    ''' returns True. The form closes in every case, and callers read the result from
    ''' SaveToObj.SatusEdit.
    ''' </summary>
    Friend Sub SaveAndExit()
        Dim IsCheckOK As Boolean = True
        If Not Me.mIsNew Then
            If Not chkDocActual(SaveToObj, True, True) Then
                IsCheckOK = False
            End If
        End If
        If IsCheckOK Then
            tmpObj.OperDate = tmpObj.DPLAT
            SaveToObj.From(tmpObj, False)
            With SaveToObj
                If .ToDB(False, "", True) Then
                    SaveToObj.SatusEdit = G_STATUS_EDIT.GB_SE_SAVE
                End If
            End With
        Else
            SaveToObj.SatusEdit = G_STATUS_EDIT.GB_SE_CANCEL
        End If
        Me.Close()
    End Sub
    Private Sub ShowDocErrors(Optional ByVal flOpeningDoc As Boolean = False)
        Dim frm As frmShowErr
        ' When not opening a document, the current fields are first run through Text2obj, before
        ' err_list is shown in a modal dialog that is disposed after it closes.
        If flOpeningDoc = False Then Text2obj(tmpObj, False, "")
        frm = New frmShowErr
        With frm
            .set_text(err_list)
        End With
        frm.ShowDialog()
        frm.Dispose()
    End Sub
    ''' <summary>
    ''' Only when nothing is selected does it select the item whose text equals the typed text. The
    ''' loop does not stop at a match, so with duplicates the last one wins; with no match the index
    ''' stays -1.
    ''' </summary>
    Private Sub winlist(ByRef wli As System.Windows.Forms.ComboBox)
        Dim I As Integer
        If wli.SelectedIndex = -1 Then
            For I = 0 To wli.Items.Count - 1
                If wli.Items(I).ToString = wli.Text Then
                    wli.SelectedIndex = I
                End If
            Next
        End If
    End Sub

    Private Sub btnNalogShow_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) _
    Handles btnNalogShow.Click
        Dim pX As Integer
        ' Tag "1" means expanded. Collapsing shrinks the frame to the button's height and keeps
        ' the old height in frNalog.Tag, while expanding restores frNalogHeight, which is set at
        ' load.
        If btnNalogShow.Tag = "1" Then
            btnNalogShow.Tag = "0"
            btnNalogShow.Text = "v"
            frNalog.Tag = frNalog.Size.Height
            frNalog.Height = btnNalogShow.Height
        Else
            btnNalogShow.Tag = "1"
            btnNalogShow.Text = "^"
            frNalog.Height = frNalogHeight
        End If
        ' frNazn follows the frame one pixel below its bottom; for example, a frame at Y=100
        ' collapsed to 24 pixels puts frNazn at Y=125.
        With frNalog
            pX = .Location.X
            frNazn.Location = New System.Drawing.Point(pX, .Location.Y + .Size.Height + 1)
        End With
    End Sub

    Private Sub tSplatRub_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) _
    Handles tSplatRub.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        Select Case KeyCode
            ' A comma, period, decimal, plus or minus key in the rubles field jumps to the kopecks
            ' field, presets it to "00" and marks the key as handled.
            Case System.Windows.Forms.Keys.Oemcomma, System.Windows.Forms.Keys.Decimal, System.Windows.Forms.Keys.Oemplus, System.Windows.Forms.Keys.OemPeriod, System.Windows.Forms.Keys.Subtract, System.Windows.Forms.Keys.OemMinus
                TSplatKop.Text = "00"
                TSplatKop.Focus()
                eventArgs.Handled = True
        End Select
    End Sub

    Private Sub tSplatRub_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) _
    Handles tSplatRub.TextChanged, TSplatKop.TextChanged
        ' Both amount fields share this handler, so every change to either recomputes through
        ' SumString.
        SumString()
    End Sub

    Private Sub tSplatRub_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) _
    Handles tSplatRub.Validating
        ' Only sets the error icon; Cancel is never set, so focus can still leave a non-numeric
        ' field.
        If Not IsNumeric(tSplatRub.Text) Then
            ErrorProvider1.SetError(tSplatRub, "Допустимы только цифры")
        Else
            ErrorProvider1.SetError(tSplatRub, "")
        End If
    End Sub

    Private Sub cmdPrint_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) _
    Handles cmdPrint.Click
        ' ОБ documents print SaveToObj as it stands; every other type first pulls the current
        ' fields into tmpObj (with True as the second argument) and prints that.
        If getDocTypeID(tmpObj.TDOC) <> DOCS_TYPES.DOC_OB Then
            Text2obj(tmpObj, True, "")
            tmpObj.PrintDocFR(False, True)
        Else
            SaveToObj.PrintDocFR(False, True)
        End If
    End Sub

    Private Sub cmbTdoc_SelectedValueChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) _
    Handles cmbTdoc.SelectedValueChanged
        ' Order matters: setListRSCH reads the Me.Tag that setFrames has just written.
        Call setFrames(True)
        Call setListRSCH()
    End Sub

    Private Sub cmdRekvClear_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) _
    Handles cmdRekvClear.Click
        ' Clears the receiver requisites and the global G_ID_Selected. Emptying tF101 also fires
        ' tF101_TextChanged, which disables the tax fields, and the emptied search fields only
        ' hide the list.
        tBicB.Text = ""
        tBNameB.Text = ""
        tKschB.Text = ""
        tINNB.Text = ""
        tKPPB.Text = ""
        cmbRschb.Text = ""
        tCNameB.Text = ""
        tF101.Text = ""
        G_ID_Selected = ""
    End Sub

    Private Sub frmPlatDoc_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) _
    Handles Me.FormClosing
        ' Form settings are saved on close and restored in frmPlatDoc_Load.
        SaveFormSetting(Me, True)
    End Sub

    Private Sub frmPlatDoc_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) _
    Handles MyBase.Load
        RestoreFormSetting(Me, True)
        ' After settings are restored, a positive frNalogHeight is kept, otherwise the frame's
        ' current height becomes the expanded height; an empty button tag defaults to "1", meaning
        ' expanded.
        frNalogHeight = IIf(frNalogHeight > 0, frNalogHeight, frNalog.Height)
        btnNalogShow.Tag = VB.IIf(btnNalogShow.Tag = "", "1", btnNalogShow.Tag)

    End Sub

    Private Sub cmbRschb_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) _
    Handles cmbRschb.Enter, cmbRscha.Enter, cmbTdoc.Enter, cmbPochta.Enter
        ' Entering a combo shows the search list only for cmbRschb when that combo opened it
        ' (idRunFunc 1); entering any of the other listed combos hides it.
        Dim fl As Boolean = False
        If TypeOf (eventSender) Is ComboBox Then
            With DirectCast(eventSender, ComboBox)
                Select Case .Name
                    Case "cmbRschb"
                        fl = IIf(idRunFunc = 1, True, False)
                End Select
            End With
            lboxFind.Visible = fl
        End If
    End Sub

    Private Sub cmbRschb_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) _
    Handles cmbRschb.KeyPress
        ' cmbRschb accepts only digits and backspace (8); every other character is swallowed.
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
        If KeyAscii <> 8 Then
            If Char.IsDigit(eventArgs.KeyChar) = False Then
                eventArgs.Handled = True
            End If
        End If
    End Sub

    Private Sub cmbRschb_KeyUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) _
    Handles cmbRschb.KeyUp
        Dim KeyCode As Short = eventArgs.KeyCode
        Select Case KeyCode
            Case System.Windows.Forms.Keys.Down
                funKeyUp()
            Case System.Windows.Forms.Keys.V
                ' Ctrl+V replaces the whole text with the clipboard text instead of inserting it
                ' at the caret, and the text change then runs the account search.
                If eventArgs.Control Then
                    cmbRschb.Text = Clipboard.GetText()

                End If
        End Select

    End Sub

    Private Sub cmbRschb_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) _
    Handles cmbRschb.TextChanged
        ' Each edit hides the list and clears idRunFunc. A non-empty text typed outside setup mode
        ' is searched by account, and only a successful FindInDB shows the list under the combo
        ' (offset by frReceiver's Y) and marks it as idRunFunc 1.
        lboxFind.Visible = False
        idRunFunc = 0
        If Not isSetuping And cmbRschb.Text.Length > 0 Then
            If tmpObj.b.FindInDB(cmbRschb.Text, G_corr_find.GB_Corr_RSCH, find_list) Then
                moveFindBox(cmbRschb.Location.X, cmbRschb.Location.Y + cmbRschb.Size.Height + frReceiver.Location.Y, cmbRschb.Size.Width, lboxFind.Size.Height)
                idRunFunc = 1
            End If
        End If
    End Sub

    Private Sub lboxFind_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) _
    Handles lboxFind.DoubleClick
        ' A double-click or Enter applies the highlighted row through runFunc and then hides the
        ' list; Esc (27) or losing focus hide it without applying.
        runFunc()
        lboxFind.Visible = False
    End Sub

    Private Sub lboxFind_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) _
    Handles lboxFind.KeyPress
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
        If KeyAscii = 27 Then lboxFind.Visible = False

    End Sub

    Private Sub lboxFind_KeyUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) _
    Handles lboxFind.KeyUp
        Dim KeyCode As Short = eventArgs.KeyCode
        If KeyCode = System.Windows.Forms.Keys.Enter Then
            runFunc()
            lboxFind.Visible = False
        End If

    End Sub
    Private Sub lboxFind_LostFocus(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) _
    Handles lboxFind.LostFocus
        lboxFind.Visible = False
    End Sub

    Private Sub tINNB_KeyUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) _
    Handles tINNB.KeyUp, tBicB.KeyUp, tCNameB.KeyUp
        ' Down arrow in the INN, BIC or name field moves focus into the search list, just as it
        ' does in cmbRschb.
        Dim KeyCode As Short = eventArgs.KeyCode
        Select Case KeyCode
            Case System.Windows.Forms.Keys.Down
                funKeyUp()
        End Select

    End Sub

    Private Sub tINNB_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) _
    Handles tINNB.TextChanged
        ' Same pattern as cmbRschb_TextChanged, but searching by INN and marking the list as
        ' idRunFunc 2.
        lboxFind.Visible = False
        idRunFunc = 0
        If Not isSetuping And tINNB.Text.Length > 0 Then
            If tmpObj.b.FindInDB(tINNB.Text, G_corr_find.GB_Corr_INN, find_list) Then
                moveFindBox(tINNB.Location.X, tINNB.Location.Y + tINNB.Size.Height + frReceiver.Location.Y, tINNB.Size.Width, lboxFind.Size.Height)
                idRunFunc = 2
            End If
        End If

    End Sub
    Private Sub tCNameB_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) _
    Handles tCNameB.TextChanged
        ' Same pattern, searching by client name and marking the list as idRunFunc 3.
        lboxFind.Visible = False
        idRunFunc = 0
        If Not isSetuping And tCNameB.Text.Length > 0 Then
            If tmpObj.b.FindInDB(tCNameB.Text, G_corr_find.GB_Corr_NAME, find_list) Then
                moveFindBox(tCNameB.Location.X, tCNameB.Location.Y + tCNameB.Size.Height + frReceiver.Location.Y, tCNameB.Size.Width, lboxFind.Size.Height)
                idRunFunc = 3
            End If
        End If
    End Sub

    Private Sub tBNameB_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) _
    Handles tCNameA.Enter, tBNameB.Enter, tINNB.Enter, tKPPB.Enter, tCNameB.Enter,
    tBicB.Enter, tKschB.Enter, tNplat.Enter, tDplat.Enter, TSplatKop.Enter, _
     tSplatRub.Enter, tF101.Enter, tF104.Enter, tF105.Enter, tF106.Enter, tF107.Enter, _
     tF108.Enter, tF109.Enter, tStavkaNds.Enter, tNazn.Enter, tPriority.Enter, _
     tKPPA.Enter, tDpolt.Enter, tF22.Enter

        ' Highlights the field that gets focus. For tCNameB, tINNB and tBicB the list reappears
        ' only if that same field opened it and the document status is GB_D_SAVE; any other status
        ' or field hides it.
        Dim fl As Boolean = False
        If TypeOf (eventSender) Is TextBox Then
            With DirectCast(eventSender, TextBox)
                Call textBackColor(DirectCast(eventSender, TextBox), True)
                Select Case .Name
                    Case "tCNameB"
                        fl = IIf(idRunFunc = 3, True, False)
                    Case "tINNB"
                        fl = IIf(idRunFunc = 2, True, False)
                    Case "tBicB"
                        fl = IIf(idRunFunc = 4, True, False)
                End Select
            End With
            If tmpObj.Docstat = G_STATUS_DOC.GB_D_SAVE Then
                lboxFind.Visible = fl
            Else
                lboxFind.Visible = False
            End If
        End If
    End Sub

    Private Sub tBNameB_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) _
    Handles tCNameA.Leave, tBNameB.Leave, tINNB.Leave, tKPPB.Leave, tCNameB.Leave,
tBicB.Leave, tKschB.Leave, tNplat.Leave, tDplat.Leave, TSplatKop.Leave,
 tSplatRub.Leave, tF101.Leave, tF104.Leave, tF105.Leave, tF106.Leave, tF107.Leave,
 tF108.Leave, tF109.Leave, tStavkaNds.Leave, tNazn.Leave, tPriority.Leave,
 tKPPA.Leave, tDpolt.Leave, tF22.Leave
        ' Restores the normal background colour that the Enter handler changed.
        If TypeOf (eventSender) Is TextBox Then
            Call textBackColor(DirectCast(eventSender, TextBox), False)
        End If
    End Sub

    Private Sub tBNameB_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) _
    Handles tBNameB.TextChanged
    End Sub

    Private Sub tF101_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) _
    Handles tF101.TextChanged
        ' Tax fields are enabled only for text that parses as a non-zero Short and passes
        ' IsNumeric. For example, "01" gives 1 and enables them, while "", "0", "abc" and "70000"
        ' (too large for Short, so TryParse leaves 0) disable them.
        Dim id As Short = 0
        Short.TryParse(tF101.Text, id)
        If tF101.Text.Trim.Length = 0 Or id = 0 Then
            NalogVisible(False)
        Else
            If IsNumeric(tF101.Text) Then
                NalogVisible(True)
            Else
                NalogVisible(False)
            End If
        End If
    End Sub
    Private Sub tBicB_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) _
    Handles tBicB.TextChanged
        ' Like the other search fields, but it searches banks through tmpObj.b.Bank, places the
        ' list using frBReceiver's Y and marks it as idRunFunc 4.
        lboxFind.Visible = False
        idRunFunc = 0
        If Not isSetuping And tBicB.Text.Length > 0 Then
            If tmpObj.b.Bank.FindInDB(tBicB.Text, Me.find_list) Then
                moveFindBox(tBicB.Location.X, tBicB.Location.Y + tBicB.Size.Height + frBReceiver.Location.Y, tBicB.Size.Width, lboxFind.Size.Height)
                idRunFunc = 4
            End If
        End If
    End Sub

	Private Sub tKP1_KeyPress(ByVal eventSender As System.Object, ByVal  eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles tKP1.KeyPress, tSimKP1.KeyPress, tKP2.KeyPress, tSimKP2.KeyPress, tKP3.KeyPress, tSimKP3.KeyPress, tSimKP4.KeyPress, tKP4.KeyPress
		
		Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
		' The KP and sum fields take digits, backspace (8), period (46) and comma (44); everything
		' else is swallowed.
		If (KeyAscii <> 8) And (KeyAscii <> 46) And (KeyAscii <> 44) Then
			If Char.IsDigit(eventArgs.KeyChar) = False Then
				eventArgs.Handled = True
			End If
		End If
		
	End Sub

    Private Sub tKP1_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) _
    Handles tKP1.TextChanged, tSimKP1.TextChanged, tKP2.TextChanged, tSimKP2.TextChanged, tKP3.TextChanged, tSimKP3.TextChanged, tSimKP4.TextChanged, tKP4.TextChanged
        ' Any change in the eight KP fields recomputes the totals through EvalSumm.
        EvalSumm()
    End Sub

    Private Sub cmdErr_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) _
    Handles cmdErr.Click
        ' The errors button hides itself once the list has been shown.
        ShowDocErrors()
        cmdErr.Visible = False
    End Sub

    Private Sub cNDS_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) _
    Handles cNDS.Click
        Const NDS_STR As String = "В том числе НДС"
        Const Bez_NDS_STR As String = " Без НДС"

        Dim StrNazn As String = ""
        Dim Stavka As Short
        ' рассчитаем сумму
        Short.TryParse(tStavkaNds.Text, Stavka)
        ' Nothing is added when tNazn already holds either phrase, compared without case, so
        ' repeated clicks do not duplicate it.
        If Not (tNazn.Text.ToUpper.IndexOf(NDS_STR.ToUpper) >= 0) And Not (tNazn.Text.ToUpper.IndexOf(Bez_NDS_STR.ToUpper) >= 0) Then
            ' An unparsable or non-positive rate gives the no-VAT phrase. Otherwise the phrase is
            ' built only when both amount fields parse; if they do not, StrNazn stays empty.
            If Stavka > 0 Then
                Dim stoimost As Decimal = 0
                Dim summaNds As Decimal = 0
                If Decimal.TryParse(tSplatRub.Text, stoimost) And Decimal.TryParse(TSplatKop.Text, summaNds) Then
                    ' summaNds first receives the kopecks and then the total. VAT is included in
                    ' the amount: total*rate/(100+rate), with the separator turned into "-". For
                    ' example, 1180 rubles 00 kopecks at rate 18 gives 1180*18/118 = 180, shown as
                    ' "180-00".
                    summaNds = stoimost + summaNds / 100
                    StrNazn = " " & NDS_STR & " " & tStavkaNds.Text & _
                    "%: " & (Format((summaNds * Stavka / (100 + Stavka)), "###########0.00")).Replace(".", "-").Replace(",", "-") & _
                    " руб."
                End If
            Else
                StrNazn = Bez_NDS_STR
            End If
            With tNazn
                ' With the caret after the start, the phrase replaces the selection and gets a
                ' trailing space; otherwise it is appended to the end. The result is then cut to
                ' MaxLength.
                If .SelectionStart > 0 Then
                    .SelectedText = StrNazn & " "
                Else
                    .Text = .Text & StrNazn
                End If
                If .Text.Length > .MaxLength Then
                    .Text = .Text.Substring(0, .MaxLength)
                End If
            End With
        End If
    End Sub

    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) _
    Handles cmdOK.Click
        ' When Text2obj reports errors but the core data is present (receiver account, purpose,
        ' amount above zero, both parties filled), the user chooses between saving anyway and
        ' going back. Without that core data the error list is shown and the form stays open.
        If Text2obj(tmpObj, False, "") <> D_Err_level.D_Err_none Then  'не без ошибок
            If Len(tmpObj.b.RSCH) > 0 And Len(tmpObj.Nazn) > 0 And tmpObj.SPLAT > 0 And _
            tmpObj.b.isFill(False) And tmpObj.a.isFill(False) Then
                If vbNo = MessageBox.Show("При " & L_PROV & "е реквизитов " & L_DOC & "а обнаружены ошибки." & vbCrLf & _
                    "Перечень ошибок можно посмотреть по кнопке ОШИБКИ." & vbNewLine & "Сохранить " & L_DOC & " с ошибками (Да) или изменить реквизиты (Нет) ?", _
                    "Предупреждение", MessageBoxButtons.YesNo, MessageBoxIcon.Question) Then
                    Exit Sub
                End If
            Else
                cmdErr_Click(eventSender, eventArgs)
                'сюда передавать управление еще рано
                Exit Sub
            End If

        Else
            ' A clean check clears stored errors and moves a document in error status back to
            ' saved status before saving.
            tmpObj.Errors = ""
            If tmpObj.Docstat = G_STATUS_DOC.GB_D_ERR Then
                tmpObj.Docstat = G_STATUS_DOC.GB_D_SAVE
            End If
        End If
        SaveAndExit()

    End Sub


    Private Sub cmdSign_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) _
    Handles cmdSign.Click
        ' Signing applies only to type "П", compared after trimming.
        If tmpObj.TDOC.Trim <> "П" Then
            MessageBox.Show("Возможно работать только с платежным поручением!", _
            "Тип документа", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        Dim key As clsKey = Nothing
        ' A document already signed with the maximum signature count has its signatures removed
        ' and the form refreshed through f_show(False); otherwise it is signed only when Text2obj
        ' finds no errors. key is passed in as Nothing.
        If tmpObj.Docstat = G_STATUS_DOC.GB_D_SIGN And _
            tmpObj.GetSignCount = ClientUS.MAX_SIGN_DOC Then
            clsPlatd.DoDeSign(tmpObj, key, Me)
            f_show(False)
        Else
            Select Case Text2obj(tmpObj, False, "")
                Case D_Err_level.D_Err_none
                    clsPlatd.DoSign(tmpObj, key, Me)
                Case Else
                    MessageBox.Show("При " & L_PROV & "е реквизитов " & L_DOC & "а обнаружены ошибки." & vbCrLf & _
                        "Перечень ошибок можно посмотреть по кнопке ОШИБКИ." & vbNewLine & _
                        "Нельзя сохранить или передать в " & L_BANK & " " & L_DOC & " с ошибками", "Не готов для передачи в " & L_BANK & "", _
                            MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Select
        End If
    End Sub

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) _
    Handles cmdCancel.Click
        Dim newNumber As Short
        ' A new document that is cancelled hands its parsed number to opt.DocNumberPrev before the
        ' form closes without saving.
        If mIsNew And Short.TryParse(tNplat.Text, newNumber) Then
            opt.DocNumberPrev(newNumber)
        End If
        Me.Close()
    End Sub

	Private Sub cmdDesign_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDesign.Click
        Dim key As clsKey = Nothing
        ' Removes signatures without the type or status checks that cmdSign_Click makes.
        clsPlatd.DoDeSign(tmpObj, key, Me)
	End Sub

	Private Sub cmdBnkSeek_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdBnkSeek.Click
		' The bank is picked from a list for ClientUS.idClient. isSetuping stops the BIC write
		' from starting a search, focus moves to the receiver name only when a bank was chosen,
		' and the flag is reset to False afterwards.
		Dim bnk As clsBank = ShowListBanks(ClientUS.idClient)
		Me.isSetuping = True
        If ObTextBank(bnk) Then
            tCNameB.Focus()
        End If
		Me.isSetuping = False
    End Sub
End Class
