<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmStart
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.mnuMain = New System.Windows.Forms.MenuStrip()
        Me.mnuClient = New System.Windows.Forms.ToolStripMenuItem("Клиент")
        Me.mnuRelogin = New System.Windows.Forms.ToolStripMenuItem("Сменить клиента...")
        Me.mnuAddClient = New System.Windows.Forms.ToolStripMenuItem("Добавить клиента из другой базы...")
        Me.mnuDelClient = New System.Windows.Forms.ToolStripMenuItem("Удалить клиента из базы...")
        Me.mnuExit = New System.Windows.Forms.ToolStripMenuItem("Выход")
        Me.mnuBase = New System.Windows.Forms.ToolStripMenuItem("База данных")
        Me.mnuCopyBD = New System.Windows.Forms.ToolStripMenuItem("Создать копию")
        Me.mnuCompactBD = New System.Windows.Forms.ToolStripMenuItem("Сжать")
        Me.mnuMoveBD = New System.Windows.Forms.ToolStripMenuItem("Перенести в другой каталог...")
        Me.mnuLists = New System.Windows.Forms.ToolStripMenuItem("Справочники")
        Me.mnuBanks = New System.Windows.Forms.ToolStripMenuItem("Банки")
        Me.mnuCorr = New System.Windows.Forms.ToolStripMenuItem("Контрагенты")
        Me.mnuService = New System.Windows.Forms.ToolStripMenuItem("Сервис")
        Me.mnuSeans = New System.Windows.Forms.ToolStripMenuItem("Сеанс связи с банком")
        Me.mnuOptions = New System.Windows.Forms.ToolStripMenuItem("Параметры...")
        Me.mnuLibs = New System.Windows.Forms.ToolStripMenuItem("Загруженные библиотеки")
        Me.mnuDebug = New System.Windows.Forms.ToolStripMenuItem("Отправить отладочную информацию")
        Me.mnuHelp = New System.Windows.Forms.ToolStripMenuItem("Помощь")
        Me.mnuHelpShow = New System.Windows.Forms.ToolStripMenuItem("Справка")
        Me.mnuAbout = New System.Windows.Forms.ToolStripMenuItem("О программе")
        Me.tbMain = New System.Windows.Forms.ToolStrip()
        Me.btnCreate = New System.Windows.Forms.ToolStripButton("Создать")
        Me.btnDelete = New System.Windows.Forms.ToolStripButton("Удалить")
        Me.btnPrint = New System.Windows.Forms.ToolStripButton("Печать")
        Me.btnImport = New System.Windows.Forms.ToolStripButton("Импорт")
        Me.btnExport = New System.Windows.Forms.ToolStripButton("Экспорт")
        Me.btnPrepare = New System.Windows.Forms.ToolStripButton("Подготовить")
        Me.btnFilter = New System.Windows.Forms.ToolStripButton("Фильтр")
        Me.btnSeans = New System.Windows.Forms.ToolStripButton("Сеанс")
        Me.btnExit = New System.Windows.Forms.ToolStripButton("Выход")
        Me.pnFilter = New System.Windows.Forms.Panel()
        Me.dtBegin = New System.Windows.Forms.DateTimePicker()
        Me.dtEnd = New System.Windows.Forms.DateTimePicker()
        Me.cmbSchet = New System.Windows.Forms.ComboBox()
        Me.lbKey = New System.Windows.Forms.Label()
        Me.lv = New System.Windows.Forms.ListView()
        Me.StBar = New System.Windows.Forms.StatusStrip()
        Me.stText = New System.Windows.Forms.ToolStripStatusLabel()
        Me.NEW_MSG = New System.Windows.Forms.ToolStripStatusLabel()
        Me.IN_MSG = New System.Windows.Forms.ToolStripStatusLabel()
        Me.OUT_MSG = New System.Windows.Forms.ToolStripStatusLabel()
        Me.time_post = New System.Windows.Forms.Timer(Me.components)
        Me.time_update = New System.Windows.Forms.Timer(Me.components)
        Me.time_k = New System.Windows.Forms.Timer(Me.components)
        Me.time_auto = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'mnuMain
        '
        Me.mnuClient.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuRelogin, Me.mnuAddClient, Me.mnuDelClient, New System.Windows.Forms.ToolStripSeparator(), Me.mnuExit})
        Me.mnuBase.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuCopyBD, Me.mnuCompactBD, Me.mnuMoveBD})
        Me.mnuLists.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuBanks, Me.mnuCorr})
        Me.mnuService.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuSeans, Me.mnuOptions, Me.mnuLibs, Me.mnuDebug})
        Me.mnuHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuHelpShow, Me.mnuAbout})
        Me.mnuMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuClient, Me.mnuBase, Me.mnuLists, Me.mnuService, Me.mnuHelp})
        Me.mnuMain.Name = "mnuMain"
        '
        'tbMain
        '
        Me.btnCreate.Tag = CMD_CREATE
        Me.btnDelete.Tag = CMD_DELETE
        Me.btnPrint.Tag = CMD_PRINT
        Me.btnImport.Tag = CMD_IMPORT
        Me.btnExport.Tag = CMD_EXPORT
        Me.btnPrepare.Tag = CMD_PREPARE
        Me.btnDelete.Image = Global.BClient.My.Resources.Resources.DeleteHS
        Me.btnExit.Image = Global.BClient.My.Resources.Resources.b_exit_24c
        Me.tbMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnCreate, Me.btnDelete, Me.btnPrint, New System.Windows.Forms.ToolStripSeparator(), Me.btnImport, Me.btnExport, Me.btnPrepare, Me.btnFilter, New System.Windows.Forms.ToolStripSeparator(), Me.btnSeans, Me.btnExit})
        Me.tbMain.Name = "tbMain"
        '
        'pnFilter
        '
        Me.pnFilter.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnFilter.Height = 30
        Me.dtBegin.Format = System.Windows.Forms.DateTimePickerFormat.Short
        Me.dtBegin.Location = New System.Drawing.Point(4, 4)
        Me.dtBegin.Name = "dtBegin"
        Me.dtBegin.Size = New System.Drawing.Size(110, 20)
        Me.dtEnd.Format = System.Windows.Forms.DateTimePickerFormat.Short
        Me.dtEnd.Location = New System.Drawing.Point(120, 4)
        Me.dtEnd.Name = "dtEnd"
        Me.dtEnd.Size = New System.Drawing.Size(110, 20)
        Me.cmbSchet.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSchet.Location = New System.Drawing.Point(240, 4)
        Me.cmbSchet.Name = "cmbSchet"
        Me.cmbSchet.Size = New System.Drawing.Size(220, 21)
        Me.lbKey.Location = New System.Drawing.Point(470, 6)
        Me.lbKey.Name = "lbKey"
        Me.lbKey.Size = New System.Drawing.Size(160, 18)
        Me.lbKey.Text = "Ключи ЭП не считаны"
        Me.pnFilter.Controls.AddRange(New System.Windows.Forms.Control() {Me.dtBegin, Me.dtEnd, Me.cmbSchet, Me.lbKey})
        '
        'lv
        '
        Me.lv.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lv.FullRowSelect = True
        Me.lv.GridLines = True
        Me.lv.HideSelection = False
        Me.lv.Name = "lv"
        Me.lv.View = System.Windows.Forms.View.Details
        '
        'StBar
        '
        Me.stText.Name = "stText"
        Me.stText.Spring = True
        Me.stText.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.NEW_MSG.Name = "NEW_MSG"
        Me.NEW_MSG.IsLink = True
        Me.IN_MSG.Name = "IN_MSG"
        Me.OUT_MSG.Name = "OUT_MSG"
        Me.StBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.stText, Me.NEW_MSG, Me.IN_MSG, Me.OUT_MSG})
        Me.StBar.Name = "StBar"
        '
        'frmStart
        '
        Me.ClientSize = New System.Drawing.Size(1150, 600)
        Me.Controls.Add(Me.lv)
        Me.Controls.Add(Me.pnFilter)
        Me.Controls.Add(Me.tbMain)
        Me.Controls.Add(Me.mnuMain)
        Me.Controls.Add(Me.StBar)
        Me.MainMenuStrip = Me.mnuMain
        Me.Name = "frmStart"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents mnuMain As System.Windows.Forms.MenuStrip
    Friend WithEvents mnuClient As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRelogin As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAddClient As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDelClient As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuExit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuBase As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCopyBD As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCompactBD As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuMoveBD As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuLists As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuBanks As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCorr As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuService As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSeans As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuOptions As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuLibs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDebug As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHelp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHelpShow As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAbout As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tbMain As System.Windows.Forms.ToolStrip
    Friend WithEvents btnCreate As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnDelete As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnPrint As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnImport As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnExport As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnPrepare As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnFilter As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnSeans As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnExit As System.Windows.Forms.ToolStripButton
    Friend WithEvents pnFilter As System.Windows.Forms.Panel
    Friend WithEvents dtBegin As System.Windows.Forms.DateTimePicker
    Friend WithEvents dtEnd As System.Windows.Forms.DateTimePicker
    Friend WithEvents cmbSchet As System.Windows.Forms.ComboBox
    Friend WithEvents lbKey As System.Windows.Forms.Label
    Friend WithEvents lv As System.Windows.Forms.ListView
    Friend WithEvents StBar As System.Windows.Forms.StatusStrip
    Friend WithEvents stText As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents NEW_MSG As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents IN_MSG As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents OUT_MSG As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents time_post As System.Windows.Forms.Timer
    Friend WithEvents time_update As System.Windows.Forms.Timer
    Friend WithEvents time_k As System.Windows.Forms.Timer
    Friend WithEvents time_auto As System.Windows.Forms.Timer
End Class
