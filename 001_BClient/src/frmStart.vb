''' <summary>
''' The main window: the four functions of CFunctions (documents, accounts, messages, events)
''' shown in lv with their popup menus, the period and account filter, the exchange timers and
''' the menu of what the modules offer.
''' </summary>
Public Class frmStart
    Private mIsExit As Boolean = False
    Private mLoading As Boolean = False
    Private mInWarning As Boolean = False

    ''' <summary>
    ''' Fills the window for the logged-in client; on relogin the lists are read again.
    ''' </summary>
    Public Sub isStart(Optional ByVal isRelogin As Boolean = False)
        mLoading = True
        SetCaption(False)
        dtBegin.Value = cFILTER.fDateBegin
        dtEnd.Value = cFILTER.fDateEnd
        cmbSchet.Items.Clear()
        For Each v As DictionaryEntry In ClientUS.Schets
            Dim s As clsSchet = v.Value
            If Not cmbSchet.Items.Contains(s.NNSCH) Then cmbSchet.Items.Add(s.NNSCH)
        Next
        cmbSchet.Items.Add(L_ALL_RSCHET)
        cmbSchet.Items.Add(L_ALL_SCHET)
        If cFILTER.fNSCH = L_ALL_RSCHET Or cFILTER.fNSCH = L_ALL_SCHET Then
            cmbSchet.SelectedItem = cFILTER.fNSCH
        Else
            cmbSchet.SelectedItem = ClientUS.GetNNSCH(cFILTER.fNSCH)
        End If
        lv.GridLines = opt.ComLVGridLines
        mLoading = False
        If isRelogin Then SelectFunction(ClientCommonFunctions.funplatd, True)
    End Sub

    ''' <summary>
    ''' Sets the caption and returns the program version (ClientPlus takes it as /V=).
    ''' </summary>
    Public Function SetCaption(ByVal isVersionOnly As Boolean) As String
        Dim sVer As String = Application.ProductVersion
        If Not isVersionOnly Then Text = L_BANK & "-Клиент " & sVer & " - " & ClientUS.ClientName & " (" & ClientUS.ClientCodePred & ")"
        Return sVer
    End Function

    Private Sub SelectFunction(ByVal key As ClientCommonFunctions, Optional ByVal bNewClient As Boolean = False)
        stText.Text = CFunctions.FunctionSelect(key, lv, bNewClient)
        lv.ContextMenuStrip = CFunctions.SelectedItem.PopupMenu
        For Each b As ToolStripItem In tbMain.Items
            If TypeOf b Is ToolStripButton AndAlso TypeOf b.Tag Is ClientCommonFunctions Then
                CType(b, ToolStripButton).Checked = (b.Tag = key)
            End If
        Next
        lv_SelectedIndexChanged(Nothing, Nothing)
        CheckMailBox(StBar)
    End Sub

    Public Sub RefreshList(Optional ByVal idx As Integer = -1, Optional ByVal isNew As Boolean = False)
        If CFunctions.SelectedItem Is Nothing Then Exit Sub
        SelectFunction(CFunctions.SelectedNo, isNew)
        If idx >= 0 And idx < lv.Items.Count Then
            lv.SelectedItems.Clear()
            lv.Items(idx).Selected = True
            lv.EnsureVisible(idx)
        End If
    End Sub

    ''' <summary>
    ''' The window closes from the message loop, after its caller: under Mono an Application.DoEvents
    ''' right after the main form has closed (TimeDog, after IsEndDataExchange in auto mode) takes the
    ''' message that ends Application.Run.
    ''' </summary>
    Public Shadows Sub Close()
        Dim t As New Timer With {.Interval = 1}
        AddHandler t.Tick, Sub(s As Object, e As EventArgs)
                               t.Dispose()
                               CloseNow()
                           End Sub
        t.Start()
    End Sub

    Private Sub CloseNow()
        MyBase.Close()
    End Sub

    Public Sub RefreshFltr()
        RefreshList(-1, False)
    End Sub

    ''' <summary>
    ''' Runs a popup command: the column layout (200) and saving the list (315) are the window's
    ''' own, the rest goes to CFunctions.ExecuteCommand.
    ''' </summary>
    Public Sub DoCommand(ByVal cmd As Short)
        Dim fun As clsFunction = CFunctions.SelectedItem
        If fun Is Nothing Then Exit Sub
        Select Case cmd
            Case CMD_COLUMNS
                Dim f As New frmListFields
                f.SetParam(fun.Caption, fun.ListFields, lv, True)
                f.ShowDialog()
                If f.IsUpdated Then RefreshList(-1, True)
            Case CMD_TO_EXCEL
                ExportToFR(lv, fun.ToolTipText & " " & DatePeriod(cFILTER.fDateBegin, cFILTER.fDateEnd), fun.Caption)
            Case Else
                Dim idx As Integer = If(lv.SelectedIndices.Count > 0, lv.SelectedIndices(0), -1)
                If CFunctions.ExecuteCommand(cmd, lv) = G_STATUS_EDIT.GB_SE_SAVE Then RefreshList(idx, True)
        End Select
        CheckMailBox(StBar)
    End Sub

    ''' <summary>
    ''' In auto mode the documents of the period are exported once the session has ended.
    ''' </summary>
    Public Sub StartExportFunc()
        SelectFunction(ClientCommonFunctions.funplatd)
        CFunctions.ExecuteCommand(CMD_EXPORT, lv)
    End Sub

    Public Sub SetLbKeyColor(ByVal isKeys As Boolean)
        lbKey.ForeColor = IIf(isKeys, Color.DarkGreen, Color.Gray)
        lbKey.Text = IIf(isKeys, "Ключи ЭП считаны", "Ключи ЭП не считаны")
    End Sub

    ''' <summary>
    ''' A message was queued (CQues): the status bar shows it until the user reads it.
    ''' </summary>
    Public Sub isNewMsg()
        NEW_MSG.Image = IIf(CQues.Count > 0, My.Resources.Resources.MAIL01A, Nothing)
        NEW_MSG.Text = IIf(CQues.Count > 0, CQues.Count & " нов.", "")
    End Sub

    Private Sub NEW_MSG_Click(ByVal sender As Object, ByVal e As EventArgs) Handles NEW_MSG.Click
        NEW_MSG.Image = My.Resources.Resources.MAIL01b
        While CQues.Count > 0
            ShowText(CQues.Pop(), Uword(L_MSG) & "ие", True)
        End While
        isNewMsg()
    End Sub

    Private Sub frmStart_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        RestoreFormSetting(Me)
        Dim i As Integer = 0
        For Each key As ClientCommonFunctions In {ClientCommonFunctions.funplatd, ClientCommonFunctions.funSchet, ClientCommonFunctions.funMess, ClientCommonFunctions.funEvent}
            Dim fun As clsFunction = CFunctions.Item(key)
            Dim b As New ToolStripButton(fun.Caption) With {.Tag = key, .ToolTipText = fun.ToolTipText}
            AddHandler b.Click, Sub(s As Object, a As EventArgs) SelectFunction(CType(s, ToolStripItem).Tag)
            tbMain.Items.Insert(i, b)
            i += 1
        Next
        tbMain.Items.Insert(i, New ToolStripSeparator)
        SelectFunction(ClientCommonFunctions.funplatd, True)
        isNewMsg()
        ' Auto mode (/K= /P=): the autopilot starts TIME_START_POST seconds after the window.
        If flagModeIsAuto Then
            time_auto.Interval = TIME_START_POST * 1000
            time_auto.Enabled = True
        End If
    End Sub

    Private Sub time_auto_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles time_auto.Tick
        time_auto.Enabled = False
        funcAutoPilot()
    End Sub

    Private Sub frmStart_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        If Not mIsExit Then mIsExit = IsExit()
        e.Cancel = Not mIsExit
    End Sub

    Private Sub lv_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lv.SelectedIndexChanged
        Dim fun As clsFunction = CFunctions.SelectedItem
        If fun Is Nothing Then Exit Sub
        fun.SelectedObject = Nothing
        If lv.SelectedItems.Count = 1 Then
            fun.SelectedObject = fun.FuncObject.Item(lv.SelectedItems(0).Tag)
            fun.SelectedIndex = lv.SelectedIndices(0) + 1
        End If
        CFunctions.ChangePopupMenu(cFILTER, lv.SelectedItems.Count < 2)
    End Sub

    Private Sub lv_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles lv.DoubleClick
        If CFunctions.SelectedNo <> ClientCommonFunctions.funEvent Then DoCommand(CMD_EDIT)
    End Sub

    Private Sub lv_ColumnClick(ByVal sender As Object, ByVal e As ColumnClickEventArgs) Handles lv.ColumnClick
        Dim t As Short
        Short.TryParse("" & lv.Columns(e.Column).Tag, t)
        lv.Sorting = IIf(lv.Sorting = SortOrder.Ascending, SortOrder.Descending, SortOrder.Ascending)
        lv.ListViewItemSorter = New ListViewItemComparer(e.Column, t)
        lv.Sort()
    End Sub

    Private Sub lv_ColumnWidthChanged(ByVal sender As Object, ByVal e As ColumnWidthChangedEventArgs) Handles lv.ColumnWidthChanged
        If CFunctions.SelectedItem IsNot Nothing AndAlso CFunctions.SelectedItem.ListFields IsNot Nothing Then CFunctions.SelectedItem.ListFields.SoftUpdate(lv)
    End Sub

    Private Sub dtBegin_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles dtBegin.ValueChanged, dtEnd.ValueChanged
        If mLoading Then Exit Sub
        cFILTER.fDateBegin = dtBegin.Value.Date
        cFILTER.fDateEnd = dtEnd.Value.Date
        RefreshFltr()
    End Sub

    Private Sub cmbSchet_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbSchet.SelectedIndexChanged
        If mLoading Then Exit Sub
        Dim s As String = cmbSchet.Text
        cFILTER.fNSCH = IIf(s = L_ALL_RSCHET Or s = L_ALL_SCHET, s, ClientUS.GetNSCH(s))
        RefreshFltr()
    End Sub

    ' The toolbar's command buttons carry their command in Tag.
    Private Sub btnCommand_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCreate.Click, btnDelete.Click, btnPrint.Click, btnImport.Click, btnExport.Click, btnPrepare.Click
        DoCommand(CShort(CType(sender, ToolStripItem).Tag))
    End Sub

    Private Sub btnFilter_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnFilter.Click
        Dim f As New frmFilter
        f.SetPlat(CType(CFunctions.SelectedItem.SelectedObject, clsPlatd))
        f.ShowDialog()
        RefreshFltr()
    End Sub

    Private Sub btnSeans_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSeans.Click, mnuSeans.Click
        StartSeans()
    End Sub

    Private Sub btnExit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnExit.Click, mnuExit.Click
        Close()
    End Sub

    Private Sub mnuRelogin_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuRelogin.Click
        Dim code As Integer = GetClientPassword()
        If code > 0 AndAlso ClientUS.GetFromDB(code) Then RefreshClient(True)
    End Sub

    Private Sub mnuAddClient_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuAddClient.Click
        If AddClientToBase() > 0 Then ClientCount = ClientUS.getClientCount()
    End Sub

    Private Sub mnuDelClient_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuDelClient.Click
        If DelClientFromBase() Then ClientCount = ClientUS.getClientCount()
    End Sub

    Private Sub mnuCopyBD_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuCopyBD.Click
        CopyBD("", True)
    End Sub

    Private Sub mnuCompactBD_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuCompactBD.Click
        CompactBD(True)
        RefreshList(-1, True)
    End Sub

    Private Sub mnuMoveBD_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuMoveBD.Click
        ' The base is gone from the data folder, so the exit steps that write to it are skipped.
        If MoveBD() Then
            mIsExit = True
            Close()
        End If
    End Sub

    Private Sub mnuBanks_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuBanks.Click
        ShowListBanks()
    End Sub

    Private Sub mnuCorr_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuCorr.Click
        ShowListClients(False)
    End Sub

    Private Sub mnuOptions_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuOptions.Click
        If opt.EditOptions() Then isStart(True)
    End Sub

    Private Sub mnuLibs_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuLibs.Click
        Dim f As New frmLoadedLibraries
        f.ShowDialog()
    End Sub

    Private Sub mnuDebug_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuDebug.Click
        If SendDebug() Then CheckMailBox(StBar)
    End Sub

    Private Sub mnuHelpShow_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuHelpShow.Click
        Dim h As New clsHelp
        h.Show()
    End Sub

    Private Sub mnuAbout_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuAbout.Click
        Dim f As New frmAbout
        f.lbVers.Text = "версия " & Application.ProductVersion
        f.lbClient.Text = ClientUS.ClientName & vbCrLf & "ИНН " & ClientUS.INN & vbCrLf & "код " & ClientUS.ClientCodePred
        f.ShowDialog()
    End Sub

    Private Sub time_post_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles time_post.Tick
        TimeDog()
        CheckMailBox(StBar)
    End Sub

    Private Sub time_update_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles time_update.Tick
        UpdateRuning()
    End Sub

    Private Sub time_k_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles time_k.Tick
        Keys.chkTimeKeys()
        ' Warnings the key reading raised (keys not on removable media, key dates apart).
        If ChkWarning() And Not flagModeIsAuto And Not mInWarning Then
            mInWarning = True
            ShowWarning()
            mInWarning = False
        End If
    End Sub
End Class
