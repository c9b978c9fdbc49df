Imports System.ComponentModel

Partial Class frmOptions
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmOptions))
        Me.TabOptions = New System.Windows.Forms.TabControl()
        Me.common = New System.Windows.Forms.TabPage()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.chkComLVGridLines = New System.Windows.Forms.CheckBox()
        Me.chkComTrackMouse = New System.Windows.Forms.CheckBox()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.chkComFormSetting = New System.Windows.Forms.CheckBox()
        Me.txtComDayCopyBD = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.chkDocsMultiClients = New System.Windows.Forms.CheckBox()
        Me.cmbFilterSchet = New System.Windows.Forms.ComboBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.chkOneDay = New System.Windows.Forms.CheckBox()
        Me.txtFilterDateBegin = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.cmbFilterDateBegin = New System.Windows.Forms.ComboBox()
        Me.cmbDateFormat = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.clnOKATO = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.clnKPP = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.clnINN = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.doc = New System.Windows.Forms.TabPage()
        Me.GroupBox10 = New System.Windows.Forms.GroupBox()
        Me.txtDocSendDocsToSignPath = New System.Windows.Forms.TextBox()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.txtDocSendDocsToSignEMail = New System.Windows.Forms.TextBox()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.chkDocSendDocsToSignByEMail = New System.Windows.Forms.CheckBox()
        Me.GroupBox8 = New System.Windows.Forms.GroupBox()
        Me.ChkPreView = New System.Windows.Forms.CheckBox()
        Me.GroupBox7 = New System.Windows.Forms.GroupBox()
        Me.ComboRazd = New System.Windows.Forms.ComboBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.optDocFormatPerm = New System.Windows.Forms.RadioButton()
        Me.optDocFormat1C = New System.Windows.Forms.RadioButton()
        Me.chkIMPDeleteFile = New System.Windows.Forms.CheckBox()
        Me.chkIMPSignDoc = New System.Windows.Forms.CheckBox()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.ChkAddEPAfterEPDop = New System.Windows.Forms.CheckBox()
        Me.txAddr = New System.Windows.Forms.TextBox()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.ChkCloseDoc = New System.Windows.Forms.CheckBox()
        Me.txtDocNDS = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.txtDocPriority = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.txtDocNumber = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.cmbSchetA = New System.Windows.Forms.ComboBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.cmbPochta = New System.Windows.Forms.ComboBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.chkDocNumber = New System.Windows.Forms.CheckBox()
        Me.chkDocEnableEditRekv = New System.Windows.Forms.CheckBox()
        Me.connect = New System.Windows.Forms.TabPage()
        Me.chkUpdate = New System.Windows.Forms.CheckBox()
        Me.GroupBox24 = New System.Windows.Forms.GroupBox()
        Me.txtProxyPsw = New System.Windows.Forms.TextBox()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.txtProxyLogin = New System.Windows.Forms.TextBox()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.chkProxy = New System.Windows.Forms.CheckBox()
        Me.txtProxyPort = New System.Windows.Forms.TextBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.txtProxyIP = New System.Windows.Forms.TextBox()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.GroupBox22 = New System.Windows.Forms.GroupBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.chkPostVisible = New System.Windows.Forms.CheckBox()
        Me.txtIPTimeOut = New System.Windows.Forms.TextBox()
        Me.chkPost = New System.Windows.Forms.CheckBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.txtIPCount = New System.Windows.Forms.TextBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.GroupBox9 = New System.Windows.Forms.GroupBox()
        Me.cmbServers = New System.Windows.Forms.ComboBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.txtIPPort = New System.Windows.Forms.TextBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.txtIPAddress = New System.Windows.Forms.TextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.log = New System.Windows.Forms.TabPage()
        Me.GroupBox11 = New System.Windows.Forms.GroupBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.txtProtocolDaysSave = New System.Windows.Forms.TextBox()
        Me.chkProtocolFiles = New System.Windows.Forms.CheckBox()
        Me.chkProtocolINNMessage = New System.Windows.Forms.CheckBox()
        Me.chkProtocolConnect = New System.Windows.Forms.CheckBox()
        Me.chkProtocolStart = New System.Windows.Forms.CheckBox()
        Me.secur = New System.Windows.Forms.TabPage()
        Me.GroupBox23 = New System.Windows.Forms.GroupBox()
        Me.cmdChangePassword = New System.Windows.Forms.Button()
        Me.GroupBox15 = New System.Windows.Forms.GroupBox()
        Me.btnWarnPath = New System.Windows.Forms.Button()
        Me.cmdKeyPath = New System.Windows.Forms.Button()
        Me.lblKeyPath = New System.Windows.Forms.Label()
        Me.GroupBox14 = New System.Windows.Forms.GroupBox()
        Me.cmdNewKeyB = New System.Windows.Forms.Button()
        Me.cmdKeySignB = New System.Windows.Forms.Button()
        Me.lblKeyB = New System.Windows.Forms.Label()
        Me.GroupBox13 = New System.Windows.Forms.GroupBox()
        Me.frKeysWarning = New System.Windows.Forms.GroupBox()
        Me.cmdKeyMove = New System.Windows.Forms.Button()
        Me.listBoxKeys = New System.Windows.Forms.ListBox()
        Me.lblKey = New System.Windows.Forms.Label()
        Me.cmdKeySign = New System.Windows.Forms.Button()
        Me.cmdKeyGenerate = New System.Windows.Forms.Button()
        Me.GroupBox12 = New System.Windows.Forms.GroupBox()
        Me.btnKeyPrint = New System.Windows.Forms.Button()
        Me.lbExt = New System.Windows.Forms.Label()
        Me.message = New System.Windows.Forms.TabPage()
        Me.GroupBox16 = New System.Windows.Forms.GroupBox()
        Me.chkInMsgConfirm = New System.Windows.Forms.CheckBox()
        Me.chkSendNow = New System.Windows.Forms.CheckBox()
        Me.GroupBox20 = New System.Windows.Forms.GroupBox()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.txtMessageDeleDays = New System.Windows.Forms.TextBox()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.chkMessageDelete4 = New System.Windows.Forms.CheckBox()
        Me.chkMessageDelete3 = New System.Windows.Forms.CheckBox()
        Me.chkMessageDelete2 = New System.Windows.Forms.CheckBox()
        Me.chkMessageDelete1 = New System.Windows.Forms.CheckBox()
        Me.chkDocAndSchet = New System.Windows.Forms.CheckBox()
        Me.chkAddOUTMess = New System.Windows.Forms.CheckBox()
        Me.sign = New System.Windows.Forms.TabPage()
        Me.lblMAX_SIGN = New System.Windows.Forms.Label()
        Me.frSignWarning = New System.Windows.Forms.GroupBox()
        Me.cmdSignMove = New System.Windows.Forms.Button()
        Me.listBoxKeysDoc = New System.Windows.Forms.ListBox()
        Me.GroupBox17 = New System.Windows.Forms.GroupBox()
        Me.cmdSIGNnewKey = New System.Windows.Forms.Button()
        Me.cmdSIGNupdateBD = New System.Windows.Forms.Button()
        Me.btnKeySignPrint = New System.Windows.Forms.Button()
        Me.cmdSIGNShow = New System.Windows.Forms.Button()
        Me.GroupBox19 = New System.Windows.Forms.GroupBox()
        Me.btnWarnPathSign = New System.Windows.Forms.Button()
        Me.btnSignPathReset = New System.Windows.Forms.Button()
        Me.lbSignPath = New System.Windows.Forms.Label()
        Me.cmdSIGNdel = New System.Windows.Forms.Button()
        Me.cmdSIGNAdd = New System.Windows.Forms.Button()
        Me.lvSign = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader4 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.chkShowFormInMessage = New System.Windows.Forms.CheckBox()
        Me.TabOptions.SuspendLayout()
        Me.common.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.doc.SuspendLayout()
        Me.GroupBox10.SuspendLayout()
        Me.GroupBox8.SuspendLayout()
        Me.GroupBox7.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        Me.connect.SuspendLayout()
        Me.GroupBox24.SuspendLayout()
        Me.GroupBox22.SuspendLayout()
        Me.GroupBox9.SuspendLayout()
        Me.log.SuspendLayout()
        Me.GroupBox11.SuspendLayout()
        Me.secur.SuspendLayout()
        Me.GroupBox23.SuspendLayout()
        Me.GroupBox15.SuspendLayout()
        Me.GroupBox14.SuspendLayout()
        Me.GroupBox13.SuspendLayout()
        Me.frKeysWarning.SuspendLayout()
        Me.GroupBox12.SuspendLayout()
        Me.message.SuspendLayout()
        Me.GroupBox16.SuspendLayout()
        Me.GroupBox20.SuspendLayout()
        Me.sign.SuspendLayout()
        Me.frSignWarning.SuspendLayout()
        Me.GroupBox17.SuspendLayout()
        Me.GroupBox19.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabOptions
        '
        Me.TabOptions.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabOptions.Appearance = System.Windows.Forms.TabAppearance.FlatButtons
        Me.TabOptions.Controls.Add(Me.common)
        Me.TabOptions.Controls.Add(Me.doc)
        Me.TabOptions.Controls.Add(Me.connect)
        Me.TabOptions.Controls.Add(Me.log)
        Me.TabOptions.Controls.Add(Me.secur)
        Me.TabOptions.Controls.Add(Me.message)
        Me.TabOptions.Controls.Add(Me.sign)
        Me.TabOptions.HotTrack = True
        Me.TabOptions.Location = New System.Drawing.Point(6, 6)
        Me.TabOptions.Name = "TabOptions"
        Me.TabOptions.SelectedIndex = 0
        Me.TabOptions.Size = New System.Drawing.Size(708, 366)
        Me.TabOptions.TabIndex = 1
        '
        'common
        '
        Me.common.Controls.Add(Me.GroupBox5)
        Me.common.Controls.Add(Me.GroupBox4)
        Me.common.Controls.Add(Me.GroupBox3)
        Me.common.Controls.Add(Me.GroupBox2)
        Me.common.Controls.Add(Me.GroupBox1)
        Me.common.Location = New System.Drawing.Point(4, 25)
        Me.common.Name = "common"
        Me.common.Padding = New System.Windows.Forms.Padding(3)
        Me.common.Size = New System.Drawing.Size(700, 337)
        Me.common.TabIndex = 0
        Me.common.Text = "Общие"
        Me.common.UseVisualStyleBackColor = True
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.chkComLVGridLines)
        Me.GroupBox5.Controls.Add(Me.chkComTrackMouse)
        Me.GroupBox5.ForeColor = System.Drawing.Color.Navy
        Me.GroupBox5.Location = New System.Drawing.Point(6, 277)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(690, 47)
        Me.GroupBox5.TabIndex = 4
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "Отображение списка:"
        '
        'chkComLVGridLines
        '
        Me.chkComLVGridLines.AutoSize = True
        Me.chkComLVGridLines.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkComLVGridLines.Location = New System.Drawing.Point(225, 19)
        Me.chkComLVGridLines.Name = "chkComLVGridLines"
        Me.chkComLVGridLines.Size = New System.Drawing.Size(120, 17)
        Me.chkComLVGridLines.TabIndex = 1
        Me.chkComLVGridLines.Text = "Показывать сетку"
        Me.chkComLVGridLines.UseVisualStyleBackColor = True
        '
        'chkComTrackMouse
        '
        Me.chkComTrackMouse.AutoSize = True
        Me.chkComTrackMouse.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkComTrackMouse.Location = New System.Drawing.Point(15, 19)
        Me.chkComTrackMouse.Name = "chkComTrackMouse"
        Me.chkComTrackMouse.Size = New System.Drawing.Size(177, 17)
        Me.chkComTrackMouse.TabIndex = 0
        Me.chkComTrackMouse.Text = "Слежение за курсором &мыши"
        Me.chkComTrackMouse.UseVisualStyleBackColor = True
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.chkComFormSetting)
        Me.GroupBox4.Controls.Add(Me.txtComDayCopyBD)
        Me.GroupBox4.Controls.Add(Me.Label8)
        Me.GroupBox4.Controls.Add(Me.Label9)
        Me.GroupBox4.ForeColor = System.Drawing.Color.Navy
        Me.GroupBox4.Location = New System.Drawing.Point(6, 222)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(690, 49)
        Me.GroupBox4.TabIndex = 3
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Резервная копия:"
        '
        'chkComFormSetting
        '
        Me.chkComFormSetting.AutoSize = True
        Me.chkComFormSetting.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkComFormSetting.Location = New System.Drawing.Point(309, 21)
        Me.chkComFormSetting.Name = "chkComFormSetting"
        Me.chkComFormSetting.Size = New System.Drawing.Size(348, 17)
        Me.chkComFormSetting.TabIndex = 2
        Me.chkComFormSetting.Text = "Сохранять расположение основных окон в системном реестре"
        Me.chkComFormSetting.UseVisualStyleBackColor = True
        '
        'txtComDayCopyBD
        '
        Me.txtComDayCopyBD.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.txtComDayCopyBD.Location = New System.Drawing.Point(181, 18)
        Me.txtComDayCopyBD.MaxLength = 3
        Me.txtComDayCopyBD.Name = "txtComDayCopyBD"
        Me.txtComDayCopyBD.Size = New System.Drawing.Size(45, 20)
        Me.txtComDayCopyBD.TabIndex = 1
        Me.txtComDayCopyBD.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label8.Location = New System.Drawing.Point(233, 21)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(31, 13)
        Me.Label8.TabIndex = 8
        Me.Label8.Text = "дней"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label9.Location = New System.Drawing.Point(15, 21)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(158, 13)
        Me.Label9.TabIndex = 0
        Me.Label9.Text = "Сохранять базу данных через"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.chkDocsMultiClients)
        Me.GroupBox3.Controls.Add(Me.cmbFilterSchet)
        Me.GroupBox3.Controls.Add(Me.Label7)
        Me.GroupBox3.ForeColor = System.Drawing.Color.Navy
        Me.GroupBox3.Location = New System.Drawing.Point(6, 143)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(690, 75)
        Me.GroupBox3.TabIndex = 2
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Фильтр:"
        '
        'chkDocsMultiClients
        '
        Me.chkDocsMultiClients.AutoSize = True
        Me.chkDocsMultiClients.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkDocsMultiClients.Location = New System.Drawing.Point(14, 49)
        Me.chkDocsMultiClients.Name = "chkDocsMultiClients"
        Me.chkDocsMultiClients.Size = New System.Drawing.Size(385, 17)
        Me.chkDocsMultiClients.TabIndex = 1
        Me.chkDocsMultiClients.Text = "Отображать непроведенные документы других клиентов базы данных"
        Me.chkDocsMultiClients.UseVisualStyleBackColor = True
        '
        'cmbFilterSchet
        '
        Me.cmbFilterSchet.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbFilterSchet.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.cmbFilterSchet.FormattingEnabled = True
        Me.cmbFilterSchet.Location = New System.Drawing.Point(179, 22)
        Me.cmbFilterSchet.Name = "cmbFilterSchet"
        Me.cmbFilterSchet.Size = New System.Drawing.Size(212, 21)
        Me.cmbFilterSchet.Sorted = True
        Me.cmbFilterSchet.TabIndex = 0
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label7.Location = New System.Drawing.Point(6, 25)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(156, 13)
        Me.Label7.TabIndex = 3
        Me.Label7.Text = "При старте показывать счет:"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.chkOneDay)
        Me.GroupBox2.Controls.Add(Me.txtFilterDateBegin)
        Me.GroupBox2.Controls.Add(Me.Label6)
        Me.GroupBox2.Controls.Add(Me.cmbFilterDateBegin)
        Me.GroupBox2.Controls.Add(Me.cmbDateFormat)
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Controls.Add(Me.Label4)
        Me.GroupBox2.ForeColor = System.Drawing.Color.Navy
        Me.GroupBox2.Location = New System.Drawing.Point(6, 63)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(690, 79)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Отображение дат:"
        '
        'chkOneDay
        '
        Me.chkOneDay.AutoSize = True
        Me.chkOneDay.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkOneDay.Location = New System.Drawing.Point(429, 22)
        Me.chkOneDay.Name = "chkOneDay"
        Me.chkOneDay.Size = New System.Drawing.Size(171, 17)
        Me.chkOneDay.TabIndex = 1
        Me.chkOneDay.Text = "Диапазон дат из одного дня"
        Me.chkOneDay.UseVisualStyleBackColor = True
        '
        'txtFilterDateBegin
        '
        Me.txtFilterDateBegin.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.txtFilterDateBegin.Location = New System.Drawing.Point(429, 49)
        Me.txtFilterDateBegin.MaxLength = 9
        Me.txtFilterDateBegin.Name = "txtFilterDateBegin"
        Me.txtFilterDateBegin.Size = New System.Drawing.Size(45, 20)
        Me.txtFilterDateBegin.TabIndex = 6
        Me.txtFilterDateBegin.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label6.Location = New System.Drawing.Point(480, 52)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(31, 13)
        Me.Label6.TabIndex = 5
        Me.Label6.Text = "дней"
        '
        'cmbFilterDateBegin
        '
        Me.cmbFilterDateBegin.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbFilterDateBegin.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.cmbFilterDateBegin.FormattingEnabled = True
        Me.cmbFilterDateBegin.Location = New System.Drawing.Point(180, 48)
        Me.cmbFilterDateBegin.Name = "cmbFilterDateBegin"
        Me.cmbFilterDateBegin.Size = New System.Drawing.Size(212, 21)
        Me.cmbFilterDateBegin.TabIndex = 2
        '
        'cmbDateFormat
        '
        Me.cmbDateFormat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDateFormat.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.cmbDateFormat.FormattingEnabled = True
        Me.cmbDateFormat.Location = New System.Drawing.Point(180, 18)
        Me.cmbDateFormat.Name = "cmbDateFormat"
        Me.cmbDateFormat.Size = New System.Drawing.Size(212, 21)
        Me.cmbDateFormat.TabIndex = 0
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label5.Location = New System.Drawing.Point(91, 51)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(74, 13)
        Me.Label5.TabIndex = 2
        Me.Label5.Text = "Дата начала:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label4.Location = New System.Drawing.Point(15, 22)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(150, 13)
        Me.Label4.TabIndex = 1
        Me.Label4.Text = "Формат отображения даты:"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.clnOKATO)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.clnKPP)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.clnINN)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.ForeColor = System.Drawing.Color.Navy
        Me.GroupBox1.Location = New System.Drawing.Point(6, 6)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(690, 51)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Реквизиты клиента:"
        '
        'clnOKATO
        '
        Me.clnOKATO.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.clnOKATO.Location = New System.Drawing.Point(429, 19)
        Me.clnOKATO.MaxLength = 11
        Me.clnOKATO.Name = "clnOKATO"
        Me.clnOKATO.Size = New System.Drawing.Size(94, 20)
        Me.clnOKATO.TabIndex = 2
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(377, 22)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(44, 13)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "ОКАТО"
        '
        'clnKPP
        '
        Me.clnKPP.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.clnKPP.Location = New System.Drawing.Point(233, 19)
        Me.clnKPP.MaxLength = 9
        Me.clnKPP.Name = "clnKPP"
        Me.clnKPP.Size = New System.Drawing.Size(94, 20)
        Me.clnKPP.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(195, 22)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(30, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "КПП"
        '
        'clnINN
        '
        Me.clnINN.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.clnINN.Location = New System.Drawing.Point(55, 19)
        Me.clnINN.MaxLength = 12
        Me.clnINN.Name = "clnINN"
        Me.clnINN.Size = New System.Drawing.Size(94, 20)
        Me.clnINN.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(15, 22)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(31, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "ИНН"
        '
        'doc
        '
        Me.doc.Controls.Add(Me.GroupBox10)
        Me.doc.Controls.Add(Me.GroupBox8)
        Me.doc.Controls.Add(Me.GroupBox7)
        Me.doc.Controls.Add(Me.GroupBox6)
        Me.doc.Location = New System.Drawing.Point(4, 25)
        Me.doc.Name = "doc"
        Me.doc.Padding = New System.Windows.Forms.Padding(3)
        Me.doc.Size = New System.Drawing.Size(700, 337)
        Me.doc.TabIndex = 1
        Me.doc.Text = "Документ"
        Me.doc.UseVisualStyleBackColor = True
        '
        'GroupBox10
        '
        Me.GroupBox10.Controls.Add(Me.txtDocSendDocsToSignPath)
        Me.GroupBox10.Controls.Add(Me.Label32)
        Me.GroupBox10.Controls.Add(Me.txtDocSendDocsToSignEMail)
        Me.GroupBox10.Controls.Add(Me.Label33)
        Me.GroupBox10.Controls.Add(Me.chkDocSendDocsToSignByEMail)
        Me.GroupBox10.ForeColor = System.Drawing.Color.Navy
        Me.GroupBox10.Location = New System.Drawing.Point(432, 181)
        Me.GroupBox10.Name = "GroupBox10"
        Me.GroupBox10.Size = New System.Drawing.Size(265, 97)
        Me.GroupBox10.TabIndex = 4
        Me.GroupBox10.TabStop = False
        Me.GroupBox10.Text = "Документы на подпись:"
        '
        'txtDocSendDocsToSignPath
        '
        Me.txtDocSendDocsToSignPath.Location = New System.Drawing.Point(128, 24)
        Me.txtDocSendDocsToSignPath.Name = "txtDocSendDocsToSignPath"
        Me.txtDocSendDocsToSignPath.Size = New System.Drawing.Size(130, 20)
        Me.txtDocSendDocsToSignPath.TabIndex = 28
        Me.ToolTip1.SetToolTip(Me.txtDocSendDocsToSignPath, "используются в бюджетных платежах")
        '
        'Label32
        '
        Me.Label32.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label32.Location = New System.Drawing.Point(6, 18)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(120, 32)
        Me.Label32.TabIndex = 29
        Me.Label32.Text = "Путь для документов на подпись"
        Me.Label32.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtDocSendDocsToSignEMail
        '
        Me.txtDocSendDocsToSignEMail.Location = New System.Drawing.Point(55, 73)
        Me.txtDocSendDocsToSignEMail.Name = "txtDocSendDocsToSignEMail"
        Me.txtDocSendDocsToSignEMail.Size = New System.Drawing.Size(203, 20)
        Me.txtDocSendDocsToSignEMail.TabIndex = 26
        Me.ToolTip1.SetToolTip(Me.txtDocSendDocsToSignEMail, "используются в бюджетных платежах")
        '
        'Label33
        '
        Me.Label33.AutoSize = True
        Me.Label33.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label33.Location = New System.Drawing.Point(6, 77)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(38, 13)
        Me.Label33.TabIndex = 27
        Me.Label33.Text = "E-mail:"
        Me.Label33.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkDocSendDocsToSignByEMail
        '
        Me.chkDocSendDocsToSignByEMail.AutoSize = True
        Me.chkDocSendDocsToSignByEMail.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkDocSendDocsToSignByEMail.Location = New System.Drawing.Point(6, 54)
        Me.chkDocSendDocsToSignByEMail.Name = "chkDocSendDocsToSignByEMail"
        Me.chkDocSendDocsToSignByEMail.Size = New System.Drawing.Size(252, 17)
        Me.chkDocSendDocsToSignByEMail.TabIndex = 15
        Me.chkDocSendDocsToSignByEMail.Text = "Передавать документы на подпись по почте"
        Me.chkDocSendDocsToSignByEMail.UseVisualStyleBackColor = True
        '
        'GroupBox8
        '
        Me.GroupBox8.Controls.Add(Me.ChkPreView)
        Me.GroupBox8.ForeColor = System.Drawing.Color.Navy
        Me.GroupBox8.Location = New System.Drawing.Point(6, 284)
        Me.GroupBox8.Name = "GroupBox8"
        Me.GroupBox8.Size = New System.Drawing.Size(690, 43)
        Me.GroupBox8.TabIndex = 3
        Me.GroupBox8.TabStop = False
        Me.GroupBox8.Text = "Печать:"
        '
        'ChkPreView
        '
        Me.ChkPreView.AutoSize = True
        Me.ChkPreView.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ChkPreView.Location = New System.Drawing.Point(16, 19)
        Me.ChkPreView.Name = "ChkPreView"
        Me.ChkPreView.Size = New System.Drawing.Size(340, 17)
        Me.ChkPreView.TabIndex = 0
        Me.ChkPreView.Text = "Предварительный просмотр при печати документа из списка"
        Me.ChkPreView.UseVisualStyleBackColor = True
        '
        'GroupBox7
        '
        Me.GroupBox7.Controls.Add(Me.ComboRazd)
        Me.GroupBox7.Controls.Add(Me.Label10)
        Me.GroupBox7.Controls.Add(Me.optDocFormatPerm)
        Me.GroupBox7.Controls.Add(Me.optDocFormat1C)
        Me.GroupBox7.Controls.Add(Me.chkIMPDeleteFile)
        Me.GroupBox7.Controls.Add(Me.chkIMPSignDoc)
        Me.GroupBox7.ForeColor = System.Drawing.Color.Navy
        Me.GroupBox7.Location = New System.Drawing.Point(6, 181)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Size = New System.Drawing.Size(420, 97)
        Me.GroupBox7.TabIndex = 2
        Me.GroupBox7.TabStop = False
        Me.GroupBox7.Text = "Импорт и экспорт документов:"
        '
        'ComboRazd
        '
        Me.ComboRazd.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboRazd.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.ComboRazd.FormattingEnabled = True
        Me.ComboRazd.Location = New System.Drawing.Point(355, 18)
        Me.ComboRazd.Name = "ComboRazd"
        Me.ComboRazd.Size = New System.Drawing.Size(54, 21)
        Me.ComboRazd.TabIndex = 14
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label10.Location = New System.Drawing.Point(243, 21)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(106, 13)
        Me.Label10.TabIndex = 2
        Me.Label10.Text = "Разделитель полей"
        '
        'optDocFormatPerm
        '
        Me.optDocFormatPerm.AutoSize = True
        Me.optDocFormatPerm.Location = New System.Drawing.Point(102, 19)
        Me.optDocFormatPerm.Name = "optDocFormatPerm"
        Me.optDocFormatPerm.Size = New System.Drawing.Size(135, 17)
        Me.optDocFormatPerm.TabIndex = 1
        Me.optDocFormatPerm.TabStop = True
        Me.optDocFormatPerm.Text = "формат Банка Calvenia"
        Me.optDocFormatPerm.UseVisualStyleBackColor = True
        '
        'optDocFormat1C
        '
        Me.optDocFormat1C.AutoSize = True
        Me.optDocFormat1C.Location = New System.Drawing.Point(16, 19)
        Me.optDocFormat1C.Name = "optDocFormat1C"
        Me.optDocFormat1C.Size = New System.Drawing.Size(80, 17)
        Me.optDocFormat1C.TabIndex = 0
        Me.optDocFormat1C.TabStop = True
        Me.optDocFormat1C.Text = "формат 1C"
        Me.optDocFormat1C.UseVisualStyleBackColor = True
        '
        'chkIMPDeleteFile
        '
        Me.chkIMPDeleteFile.AutoSize = True
        Me.chkIMPDeleteFile.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkIMPDeleteFile.Location = New System.Drawing.Point(16, 52)
        Me.chkIMPDeleteFile.Name = "chkIMPDeleteFile"
        Me.chkIMPDeleteFile.Size = New System.Drawing.Size(286, 17)
        Me.chkIMPDeleteFile.TabIndex = 3
        Me.chkIMPDeleteFile.Text = "Удалять исходный файл после успешного импорта"
        Me.chkIMPDeleteFile.UseVisualStyleBackColor = True
        '
        'chkIMPSignDoc
        '
        Me.chkIMPSignDoc.AutoSize = True
        Me.chkIMPSignDoc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkIMPSignDoc.Location = New System.Drawing.Point(16, 75)
        Me.chkIMPSignDoc.Name = "chkIMPSignDoc"
        Me.chkIMPSignDoc.Size = New System.Drawing.Size(317, 17)
        Me.chkIMPSignDoc.TabIndex = 4
        Me.chkIMPSignDoc.Text = "Изменять статус успешно импортированных документов"
        Me.chkIMPSignDoc.UseVisualStyleBackColor = True
        '
        'GroupBox6
        '
        Me.GroupBox6.Controls.Add(Me.ChkAddEPAfterEPDop)
        Me.GroupBox6.Controls.Add(Me.txAddr)
        Me.GroupBox6.Controls.Add(Me.Label27)
        Me.GroupBox6.Controls.Add(Me.ChkCloseDoc)
        Me.GroupBox6.Controls.Add(Me.txtDocNDS)
        Me.GroupBox6.Controls.Add(Me.Label15)
        Me.GroupBox6.Controls.Add(Me.txtDocPriority)
        Me.GroupBox6.Controls.Add(Me.Label14)
        Me.GroupBox6.Controls.Add(Me.txtDocNumber)
        Me.GroupBox6.Controls.Add(Me.Label13)
        Me.GroupBox6.Controls.Add(Me.cmbSchetA)
        Me.GroupBox6.Controls.Add(Me.Label12)
        Me.GroupBox6.Controls.Add(Me.cmbPochta)
        Me.GroupBox6.Controls.Add(Me.Label11)
        Me.GroupBox6.Controls.Add(Me.chkDocNumber)
        Me.GroupBox6.Controls.Add(Me.chkDocEnableEditRekv)
        Me.GroupBox6.ForeColor = System.Drawing.Color.Navy
        Me.GroupBox6.Location = New System.Drawing.Point(6, 6)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(690, 174)
        Me.GroupBox6.TabIndex = 1
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = "Настройки при создании нового документа:"
        '
        'ChkAddEPAfterEPDop
        '
        Me.ChkAddEPAfterEPDop.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ChkAddEPAfterEPDop.Location = New System.Drawing.Point(343, 120)
        Me.ChkAddEPAfterEPDop.Name = "ChkAddEPAfterEPDop"
        Me.ChkAddEPAfterEPDop.Size = New System.Drawing.Size(336, 17)
        Me.ChkAddEPAfterEPDop.TabIndex = 26
        Me.ChkAddEPAfterEPDop.Text = "Подписать ЭП при подписывании последней ЭПДоп"
        Me.ChkAddEPAfterEPDop.UseVisualStyleBackColor = True
        '
        'txAddr
        '
        Me.txAddr.Location = New System.Drawing.Point(123, 148)
        Me.txAddr.Name = "txAddr"
        Me.txAddr.Size = New System.Drawing.Size(495, 20)
        Me.txAddr.TabIndex = 24
        Me.ToolTip1.SetToolTip(Me.txAddr, "используются в бюджетных платежах")
        '
        'Label27
        '
        Me.Label27.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label27.Location = New System.Drawing.Point(13, 151)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(116, 17)
        Me.Label27.TabIndex = 25
        Me.Label27.Text = "Адресные данные:"
        '
        'ChkCloseDoc
        '
        Me.ChkCloseDoc.AutoSize = True
        Me.ChkCloseDoc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ChkCloseDoc.Location = New System.Drawing.Point(343, 97)
        Me.ChkCloseDoc.Name = "ChkCloseDoc"
        Me.ChkCloseDoc.Size = New System.Drawing.Size(294, 17)
        Me.ChkCloseDoc.TabIndex = 7
        Me.ChkCloseDoc.Text = "Закрывать документ при установке/снятии подписи"
        Me.ChkCloseDoc.UseVisualStyleBackColor = True
        '
        'txtDocNDS
        '
        Me.txtDocNDS.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.txtDocNDS.Location = New System.Drawing.Point(484, 39)
        Me.txtDocNDS.MaxLength = 2
        Me.txtDocNDS.Name = "txtDocNDS"
        Me.txtDocNDS.Size = New System.Drawing.Size(45, 20)
        Me.txtDocNDS.TabIndex = 2
        Me.txtDocNDS.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label15.Location = New System.Drawing.Point(343, 42)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(131, 13)
        Me.Label15.TabIndex = 23
        Me.Label15.Text = "Текущая ставка НДС %:"
        '
        'txtDocPriority
        '
        Me.txtDocPriority.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.txtDocPriority.Location = New System.Drawing.Point(259, 65)
        Me.txtDocPriority.MaxLength = 2
        Me.txtDocPriority.Name = "txtDocPriority"
        Me.txtDocPriority.Size = New System.Drawing.Size(74, 20)
        Me.txtDocPriority.TabIndex = 3
        Me.txtDocPriority.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label14.Location = New System.Drawing.Point(170, 68)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(76, 13)
        Me.Label14.TabIndex = 21
        Me.Label14.Text = "Очередность:"
        '
        'txtDocNumber
        '
        Me.txtDocNumber.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.txtDocNumber.Location = New System.Drawing.Point(259, 39)
        Me.txtDocNumber.MaxLength = 5
        Me.txtDocNumber.Name = "txtDocNumber"
        Me.txtDocNumber.Size = New System.Drawing.Size(74, 20)
        Me.txtDocNumber.TabIndex = 1
        Me.txtDocNumber.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label13.Location = New System.Drawing.Point(16, 42)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(230, 13)
        Me.Label13.TabIndex = 19
        Me.Label13.Text = "Номер следующего платежного документа:"
        '
        'cmbSchetA
        '
        Me.cmbSchetA.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSchetA.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.cmbSchetA.FormattingEnabled = True
        Me.cmbSchetA.Location = New System.Drawing.Point(123, 91)
        Me.cmbSchetA.Name = "cmbSchetA"
        Me.cmbSchetA.Size = New System.Drawing.Size(212, 21)
        Me.cmbSchetA.Sorted = True
        Me.cmbSchetA.TabIndex = 5
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label12.Location = New System.Drawing.Point(16, 94)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(104, 13)
        Me.Label12.TabIndex = 17
        Me.Label12.Text = "Счет плательщика:"
        '
        'cmbPochta
        '
        Me.cmbPochta.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPochta.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.cmbPochta.FormattingEnabled = True
        Me.cmbPochta.Location = New System.Drawing.Point(484, 65)
        Me.cmbPochta.Name = "cmbPochta"
        Me.cmbPochta.Size = New System.Drawing.Size(134, 21)
        Me.cmbPochta.TabIndex = 4
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label11.Location = New System.Drawing.Point(396, 68)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(75, 13)
        Me.Label11.TabIndex = 15
        Me.Label11.Text = "Вид платежа:"
        '
        'chkDocNumber
        '
        Me.chkDocNumber.AutoSize = True
        Me.chkDocNumber.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkDocNumber.Location = New System.Drawing.Point(15, 19)
        Me.chkDocNumber.Name = "chkDocNumber"
        Me.chkDocNumber.Size = New System.Drawing.Size(335, 17)
        Me.chkDocNumber.TabIndex = 0
        Me.chkDocNumber.Text = "Автоматически присваивать номера платежных документов"
        Me.chkDocNumber.UseVisualStyleBackColor = True
        '
        'chkDocEnableEditRekv
        '
        Me.chkDocEnableEditRekv.AutoSize = True
        Me.chkDocEnableEditRekv.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkDocEnableEditRekv.Location = New System.Drawing.Point(16, 120)
        Me.chkDocEnableEditRekv.Name = "chkDocEnableEditRekv"
        Me.chkDocEnableEditRekv.Size = New System.Drawing.Size(263, 17)
        Me.chkDocEnableEditRekv.TabIndex = 6
        Me.chkDocEnableEditRekv.Text = "Разрешить изменять реквизиты плательщика"
        Me.chkDocEnableEditRekv.UseVisualStyleBackColor = True
        '
        'connect
        '
        Me.connect.Controls.Add(Me.chkUpdate)
        Me.connect.Controls.Add(Me.GroupBox24)
        Me.connect.Controls.Add(Me.GroupBox22)
        Me.connect.Controls.Add(Me.GroupBox9)
        Me.connect.Location = New System.Drawing.Point(4, 25)
        Me.connect.Name = "connect"
        Me.connect.Size = New System.Drawing.Size(700, 337)
        Me.connect.TabIndex = 2
        Me.connect.Text = "Соединение"
        Me.connect.UseVisualStyleBackColor = True
        '
        'chkUpdate
        '
        Me.chkUpdate.AutoSize = True
        Me.chkUpdate.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkUpdate.Location = New System.Drawing.Point(25, 309)
        Me.chkUpdate.Name = "chkUpdate"
        Me.chkUpdate.Size = New System.Drawing.Size(223, 17)
        Me.chkUpdate.TabIndex = 5
        Me.chkUpdate.Text = "Автоматически проверять обновления"
        Me.chkUpdate.UseVisualStyleBackColor = True
        '
        'GroupBox24
        '
        Me.GroupBox24.Controls.Add(Me.txtProxyPsw)
        Me.GroupBox24.Controls.Add(Me.Label30)
        Me.GroupBox24.Controls.Add(Me.txtProxyLogin)
        Me.GroupBox24.Controls.Add(Me.Label29)
        Me.GroupBox24.Controls.Add(Me.chkProxy)
        Me.GroupBox24.Controls.Add(Me.txtProxyPort)
        Me.GroupBox24.Controls.Add(Me.Label23)
        Me.GroupBox24.Controls.Add(Me.txtProxyIP)
        Me.GroupBox24.Controls.Add(Me.Label24)
        Me.GroupBox24.ForeColor = System.Drawing.Color.DarkBlue
        Me.GroupBox24.Location = New System.Drawing.Point(6, 210)
        Me.GroupBox24.Name = "GroupBox24"
        Me.GroupBox24.Size = New System.Drawing.Size(690, 93)
        Me.GroupBox24.TabIndex = 4
        Me.GroupBox24.TabStop = False
        Me.GroupBox24.Text = "Настройки Proxy-сервера для программы обновления версий"
        '
        'txtProxyPsw
        '
        Me.txtProxyPsw.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.txtProxyPsw.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.txtProxyPsw.Location = New System.Drawing.Point(151, 67)
        Me.txtProxyPsw.MaxLength = 60
        Me.txtProxyPsw.Name = "txtProxyPsw"
        Me.txtProxyPsw.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtProxyPsw.Size = New System.Drawing.Size(106, 20)
        Me.txtProxyPsw.TabIndex = 2
        Me.txtProxyPsw.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label30
        '
        Me.Label30.AutoSize = True
        Me.Label30.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label30.Location = New System.Drawing.Point(97, 70)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(48, 13)
        Me.Label30.TabIndex = 36
        Me.Label30.Text = "Пароль:"
        '
        'txtProxyLogin
        '
        Me.txtProxyLogin.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.txtProxyLogin.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.txtProxyLogin.Location = New System.Drawing.Point(151, 45)
        Me.txtProxyLogin.MaxLength = 60
        Me.txtProxyLogin.Name = "txtProxyLogin"
        Me.txtProxyLogin.Size = New System.Drawing.Size(106, 20)
        Me.txtProxyLogin.TabIndex = 1
        Me.txtProxyLogin.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label29
        '
        Me.Label29.AutoSize = True
        Me.Label29.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label29.Location = New System.Drawing.Point(39, 49)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(106, 13)
        Me.Label29.TabIndex = 34
        Me.Label29.Text = "Имя пользователя:"
        '
        'chkProxy
        '
        Me.chkProxy.AutoSize = True
        Me.chkProxy.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.chkProxy.Location = New System.Drawing.Point(19, 22)
        Me.chkProxy.Name = "chkProxy"
        Me.chkProxy.Size = New System.Drawing.Size(165, 17)
        Me.chkProxy.TabIndex = 0
        Me.chkProxy.Text = "использовать Proxy-сервер"
        Me.chkProxy.UseVisualStyleBackColor = True
        '
        'txtProxyPort
        '
        Me.txtProxyPort.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.txtProxyPort.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.txtProxyPort.Location = New System.Drawing.Point(552, 67)
        Me.txtProxyPort.MaxLength = 5
        Me.txtProxyPort.Name = "txtProxyPort"
        Me.txtProxyPort.Size = New System.Drawing.Size(45, 20)
        Me.txtProxyPort.TabIndex = 4
        Me.txtProxyPort.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label23.Location = New System.Drawing.Point(439, 70)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(105, 13)
        Me.Label23.TabIndex = 31
        Me.Label23.Text = "Номер порта Proxy:"
        '
        'txtProxyIP
        '
        Me.txtProxyIP.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.txtProxyIP.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.txtProxyIP.Location = New System.Drawing.Point(552, 42)
        Me.txtProxyIP.MaxLength = 15
        Me.txtProxyIP.Name = "txtProxyIP"
        Me.txtProxyIP.Size = New System.Drawing.Size(113, 20)
        Me.txtProxyIP.TabIndex = 3
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label24.Location = New System.Drawing.Point(462, 46)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(82, 13)
        Me.Label24.TabIndex = 29
        Me.Label24.Text = "IP адрес Proxy:"
        '
        'GroupBox22
        '
        Me.GroupBox22.Controls.Add(Me.chkShowFormInMessage)
        Me.GroupBox22.Controls.Add(Me.Label21)
        Me.GroupBox22.Controls.Add(Me.chkPostVisible)
        Me.GroupBox22.Controls.Add(Me.txtIPTimeOut)
        Me.GroupBox22.Controls.Add(Me.chkPost)
        Me.GroupBox22.Controls.Add(Me.Label19)
        Me.GroupBox22.Controls.Add(Me.txtIPCount)
        Me.GroupBox22.Controls.Add(Me.Label18)
        Me.GroupBox22.ForeColor = System.Drawing.Color.Navy
        Me.GroupBox22.Location = New System.Drawing.Point(6, 111)
        Me.GroupBox22.Name = "GroupBox22"
        Me.GroupBox22.Size = New System.Drawing.Size(690, 93)
        Me.GroupBox22.TabIndex = 1
        Me.GroupBox22.TabStop = False
        Me.GroupBox22.Text = "Программа обмена данными:"
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label21.Location = New System.Drawing.Point(165, 27)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(122, 13)
        Me.Label21.TabIndex = 36
        Me.Label21.Text = "сеансов обмена через"
        '
        'chkPostVisible
        '
        Me.chkPostVisible.AutoSize = True
        Me.chkPostVisible.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkPostVisible.Location = New System.Drawing.Point(254, 66)
        Me.chkPostVisible.Name = "chkPostVisible"
        Me.chkPostVisible.Size = New System.Drawing.Size(191, 17)
        Me.chkPostVisible.TabIndex = 3
        Me.chkPostVisible.Text = "не отображать во время работы"
        Me.chkPostVisible.UseVisualStyleBackColor = True
        '
        'txtIPTimeOut
        '
        Me.txtIPTimeOut.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.txtIPTimeOut.Location = New System.Drawing.Point(293, 24)
        Me.txtIPTimeOut.MaxLength = 2
        Me.txtIPTimeOut.Name = "txtIPTimeOut"
        Me.txtIPTimeOut.Size = New System.Drawing.Size(45, 20)
        Me.txtIPTimeOut.TabIndex = 1
        Me.txtIPTimeOut.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'chkPost
        '
        Me.chkPost.AutoSize = True
        Me.chkPost.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkPost.Location = New System.Drawing.Point(19, 66)
        Me.chkPost.Name = "chkPost"
        Me.chkPost.Size = New System.Drawing.Size(221, 17)
        Me.chkPost.TabIndex = 2
        Me.chkPost.Text = "запомнить положение окна на экране"
        Me.chkPost.UseVisualStyleBackColor = True
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label19.Location = New System.Drawing.Point(344, 27)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(42, 13)
        Me.Label19.TabIndex = 34
        Me.Label19.Text = "секунд"
        '
        'txtIPCount
        '
        Me.txtIPCount.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.txtIPCount.Location = New System.Drawing.Point(103, 24)
        Me.txtIPCount.MaxLength = 2
        Me.txtIPCount.Name = "txtIPCount"
        Me.txtIPCount.Size = New System.Drawing.Size(45, 20)
        Me.txtIPCount.TabIndex = 0
        Me.txtIPCount.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.ToolTip1.SetToolTip(Me.txtIPCount, "Сеанс включает передачу и прием данных")
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label18.Location = New System.Drawing.Point(19, 27)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(77, 13)
        Me.Label18.TabIndex = 32
        Me.Label18.Text = "выполнить до"
        '
        'GroupBox9
        '
        Me.GroupBox9.Controls.Add(Me.cmbServers)
        Me.GroupBox9.Controls.Add(Me.Label20)
        Me.GroupBox9.Controls.Add(Me.txtIPPort)
        Me.GroupBox9.Controls.Add(Me.Label17)
        Me.GroupBox9.Controls.Add(Me.txtIPAddress)
        Me.GroupBox9.Controls.Add(Me.Label16)
        Me.GroupBox9.ForeColor = System.Drawing.Color.Navy
        Me.GroupBox9.Location = New System.Drawing.Point(6, 6)
        Me.GroupBox9.Name = "GroupBox9"
        Me.GroupBox9.Size = New System.Drawing.Size(690, 99)
        Me.GroupBox9.TabIndex = 0
        Me.GroupBox9.TabStop = False
        Me.GroupBox9.Text = "Коммуникационный сервер Банка:"
        '
        'cmbServers
        '
        Me.cmbServers.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbServers.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.cmbServers.FormattingEnabled = True
        Me.cmbServers.Location = New System.Drawing.Point(151, 29)
        Me.cmbServers.Name = "cmbServers"
        Me.cmbServers.Size = New System.Drawing.Size(294, 21)
        Me.cmbServers.TabIndex = 0
        '
        'Label20
        '
        Me.Label20.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label20.Location = New System.Drawing.Point(16, 32)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(129, 32)
        Me.Label20.TabIndex = 29
        Me.Label20.Text = "Интернет-подключение Банка:"
        '
        'txtIPPort
        '
        Me.txtIPPort.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.txtIPPort.Location = New System.Drawing.Point(552, 58)
        Me.txtIPPort.MaxLength = 5
        Me.txtIPPort.Name = "txtIPPort"
        Me.txtIPPort.Size = New System.Drawing.Size(45, 20)
        Me.txtIPPort.TabIndex = 2
        Me.txtIPPort.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label17.Location = New System.Drawing.Point(468, 61)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(76, 13)
        Me.Label17.TabIndex = 27
        Me.Label17.Text = "Номер порта:"
        '
        'txtIPAddress
        '
        Me.txtIPAddress.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.txtIPAddress.Location = New System.Drawing.Point(552, 32)
        Me.txtIPAddress.MaxLength = 15
        Me.txtIPAddress.Name = "txtIPAddress"
        Me.txtIPAddress.Size = New System.Drawing.Size(113, 20)
        Me.txtIPAddress.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.txtIPAddress, "IP-адрес подключения")
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label16.Location = New System.Drawing.Point(491, 32)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(53, 13)
        Me.Label16.TabIndex = 25
        Me.Label16.Text = "IP адрес:"
        '
        'log
        '
        Me.log.Controls.Add(Me.GroupBox11)
        Me.log.Location = New System.Drawing.Point(4, 25)
        Me.log.Name = "log"
        Me.log.Size = New System.Drawing.Size(700, 337)
        Me.log.TabIndex = 3
        Me.log.Text = "Протокол"
        Me.log.UseVisualStyleBackColor = True
        '
        'GroupBox11
        '
        Me.GroupBox11.Controls.Add(Me.Label22)
        Me.GroupBox11.Controls.Add(Me.txtProtocolDaysSave)
        Me.GroupBox11.Controls.Add(Me.chkProtocolFiles)
        Me.GroupBox11.Controls.Add(Me.chkProtocolINNMessage)
        Me.GroupBox11.Controls.Add(Me.chkProtocolConnect)
        Me.GroupBox11.Controls.Add(Me.chkProtocolStart)
        Me.GroupBox11.ForeColor = System.Drawing.Color.Navy
        Me.GroupBox11.Location = New System.Drawing.Point(6, 6)
        Me.GroupBox11.Name = "GroupBox11"
        Me.GroupBox11.Size = New System.Drawing.Size(690, 186)
        Me.GroupBox11.TabIndex = 1
        Me.GroupBox11.TabStop = False
        Me.GroupBox11.Text = "Отображать в списке следующие события:"
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label22.Location = New System.Drawing.Point(66, 139)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(338, 13)
        Me.Label22.TabIndex = 36
        Me.Label22.Text = "дней хранить записи в протоколе, затем удалять автоматически"
        '
        'txtProtocolDaysSave
        '
        Me.txtProtocolDaysSave.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.txtProtocolDaysSave.Location = New System.Drawing.Point(15, 136)
        Me.txtProtocolDaysSave.MaxLength = 3
        Me.txtProtocolDaysSave.Name = "txtProtocolDaysSave"
        Me.txtProtocolDaysSave.Size = New System.Drawing.Size(45, 20)
        Me.txtProtocolDaysSave.TabIndex = 35
        Me.txtProtocolDaysSave.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'chkProtocolFiles
        '
        Me.chkProtocolFiles.AutoSize = True
        Me.chkProtocolFiles.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkProtocolFiles.Location = New System.Drawing.Point(15, 99)
        Me.chkProtocolFiles.Name = "chkProtocolFiles"
        Me.chkProtocolFiles.Size = New System.Drawing.Size(208, 17)
        Me.chkProtocolFiles.TabIndex = 34
        Me.chkProtocolFiles.Text = "прием-передачу файлов-сообщений"
        Me.chkProtocolFiles.UseVisualStyleBackColor = True
        '
        'chkProtocolINNMessage
        '
        Me.chkProtocolINNMessage.AutoSize = True
        Me.chkProtocolINNMessage.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkProtocolINNMessage.Location = New System.Drawing.Point(15, 76)
        Me.chkProtocolINNMessage.Name = "chkProtocolINNMessage"
        Me.chkProtocolINNMessage.Size = New System.Drawing.Size(252, 17)
        Me.chkProtocolINNMessage.TabIndex = 33
        Me.chkProtocolINNMessage.Text = "окончание обработки принятой информации"
        Me.chkProtocolINNMessage.UseVisualStyleBackColor = True
        '
        'chkProtocolConnect
        '
        Me.chkProtocolConnect.AutoSize = True
        Me.chkProtocolConnect.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkProtocolConnect.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.chkProtocolConnect.Location = New System.Drawing.Point(15, 53)
        Me.chkProtocolConnect.Name = "chkProtocolConnect"
        Me.chkProtocolConnect.Size = New System.Drawing.Size(137, 17)
        Me.chkProtocolConnect.TabIndex = 32
        Me.chkProtocolConnect.Text = "соединения с Банком"
        Me.chkProtocolConnect.UseVisualStyleBackColor = True
        '
        'chkProtocolStart
        '
        Me.chkProtocolStart.AutoSize = True
        Me.chkProtocolStart.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkProtocolStart.Location = New System.Drawing.Point(15, 30)
        Me.chkProtocolStart.Name = "chkProtocolStart"
        Me.chkProtocolStart.Size = New System.Drawing.Size(123, 17)
        Me.chkProtocolStart.TabIndex = 31
        Me.chkProtocolStart.Text = "запуск программы"
        Me.chkProtocolStart.UseVisualStyleBackColor = True
        '
        'secur
        '
        Me.secur.Controls.Add(Me.GroupBox23)
        Me.secur.Controls.Add(Me.GroupBox15)
        Me.secur.Controls.Add(Me.GroupBox14)
        Me.secur.Controls.Add(Me.GroupBox13)
        Me.secur.Controls.Add(Me.GroupBox12)
        Me.secur.Location = New System.Drawing.Point(4, 25)
        Me.secur.Name = "secur"
        Me.secur.Size = New System.Drawing.Size(700, 337)
        Me.secur.TabIndex = 4
        Me.secur.Text = "Безопасность"
        Me.secur.UseVisualStyleBackColor = True
        '
        'GroupBox23
        '
        Me.GroupBox23.Controls.Add(Me.cmdChangePassword)
        Me.GroupBox23.ForeColor = System.Drawing.Color.Navy
        Me.GroupBox23.Location = New System.Drawing.Point(516, 6)
        Me.GroupBox23.Name = "GroupBox23"
        Me.GroupBox23.Size = New System.Drawing.Size(181, 50)
        Me.GroupBox23.TabIndex = 5
        Me.GroupBox23.TabStop = False
        Me.GroupBox23.Text = "Пароль запуска программы:"
        '
        'cmdChangePassword
        '
        Me.cmdChangePassword.AutoSize = True
        Me.cmdChangePassword.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdChangePassword.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdChangePassword.Location = New System.Drawing.Point(6, 19)
        Me.cmdChangePassword.Name = "cmdChangePassword"
        Me.cmdChangePassword.Size = New System.Drawing.Size(161, 25)
        Me.cmdChangePassword.TabIndex = 0
        Me.cmdChangePassword.Text = "Сменить пароль"
        Me.ToolTip1.SetToolTip(Me.cmdChangePassword, "Пароль запрашивается при запуске программы")
        Me.cmdChangePassword.UseVisualStyleBackColor = False
        '
        'GroupBox15
        '
        Me.GroupBox15.Controls.Add(Me.btnWarnPath)
        Me.GroupBox15.Controls.Add(Me.cmdKeyPath)
        Me.GroupBox15.Controls.Add(Me.lblKeyPath)
        Me.GroupBox15.ForeColor = System.Drawing.Color.Navy
        Me.GroupBox15.Location = New System.Drawing.Point(6, 260)
        Me.GroupBox15.Name = "GroupBox15"
        Me.GroupBox15.Size = New System.Drawing.Size(690, 55)
        Me.GroupBox15.TabIndex = 4
        Me.GroupBox15.TabStop = False
        Me.GroupBox15.Text = "Ключи считываются из:"
        '
        'btnWarnPath
        '
        Me.btnWarnPath.AutoSize = True
        Me.btnWarnPath.BackColor = System.Drawing.SystemColors.Control
        Me.btnWarnPath.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.btnWarnPath.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.btnWarnPath.ForeColor = System.Drawing.SystemColors.Control
        Me.btnWarnPath.Image = CType(resources.GetObject("btnWarnPath.Image"), System.Drawing.Image)
        Me.btnWarnPath.Location = New System.Drawing.Point(3, 25)
        Me.btnWarnPath.Name = "btnWarnPath"
        Me.btnWarnPath.Size = New System.Drawing.Size(21, 21)
        Me.btnWarnPath.TabIndex = 22
        Me.ToolTip1.SetToolTip(Me.btnWarnPath, "Предупреждение о безопасности")
        Me.btnWarnPath.UseVisualStyleBackColor = True
        Me.btnWarnPath.Visible = False
        '
        'cmdKeyPath
        '
        Me.cmdKeyPath.Location = New System.Drawing.Point(549, 19)
        Me.cmdKeyPath.Name = "cmdKeyPath"
        Me.cmdKeyPath.Size = New System.Drawing.Size(128, 25)
        Me.cmdKeyPath.TabIndex = 0
        Me.cmdKeyPath.Text = "Очистить"
        Me.ToolTip1.SetToolTip(Me.cmdKeyPath, "Удалить ключи ЭП из памяти и сбросить источник считывания ключей")
        Me.cmdKeyPath.UseVisualStyleBackColor = True
        '
        'lblKeyPath
        '
        Me.lblKeyPath.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblKeyPath.ForeColor = System.Drawing.Color.DodgerBlue
        Me.lblKeyPath.Location = New System.Drawing.Point(25, 21)
        Me.lblKeyPath.Name = "lblKeyPath"
        Me.lblKeyPath.Size = New System.Drawing.Size(509, 30)
        Me.lblKeyPath.TabIndex = 21
        Me.lblKeyPath.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'GroupBox14
        '
        Me.GroupBox14.Controls.Add(Me.cmdNewKeyB)
        Me.GroupBox14.Controls.Add(Me.cmdKeySignB)
        Me.GroupBox14.Controls.Add(Me.lblKeyB)
        Me.GroupBox14.ForeColor = System.Drawing.Color.Navy
        Me.GroupBox14.Location = New System.Drawing.Point(6, 196)
        Me.GroupBox14.Name = "GroupBox14"
        Me.GroupBox14.Size = New System.Drawing.Size(690, 60)
        Me.GroupBox14.TabIndex = 3
        Me.GroupBox14.TabStop = False
        Me.GroupBox14.Text = "Ключ проверки ЭП Банка:"
        '
        'cmdNewKeyB
        '
        Me.cmdNewKeyB.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdNewKeyB.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdNewKeyB.Location = New System.Drawing.Point(391, 20)
        Me.cmdNewKeyB.Name = "cmdNewKeyB"
        Me.cmdNewKeyB.Size = New System.Drawing.Size(139, 32)
        Me.cmdNewKeyB.TabIndex = 1
        Me.cmdNewKeyB.Text = "Взять ключ Банка"
        Me.ToolTip1.SetToolTip(Me.cmdNewKeyB, "Скопировать ключ проверки ЭП Банка на ключевой носитель")
        Me.cmdNewKeyB.UseVisualStyleBackColor = False
        '
        'cmdKeySignB
        '
        Me.cmdKeySignB.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdKeySignB.Location = New System.Drawing.Point(549, 24)
        Me.cmdKeySignB.Name = "cmdKeySignB"
        Me.cmdKeySignB.Size = New System.Drawing.Size(128, 25)
        Me.cmdKeySignB.TabIndex = 0
        Me.cmdKeySignB.Text = "Сигнатура"
        Me.ToolTip1.SetToolTip(Me.cmdKeySignB, "Показать сигнатуру ключа ЭП Банка")
        Me.cmdKeySignB.UseVisualStyleBackColor = True
        '
        'lblKeyB
        '
        Me.lblKeyB.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblKeyB.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblKeyB.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblKeyB.Location = New System.Drawing.Point(6, 21)
        Me.lblKeyB.Name = "lblKeyB"
        Me.lblKeyB.Size = New System.Drawing.Size(379, 30)
        Me.lblKeyB.TabIndex = 20
        '
        'GroupBox13
        '
        Me.GroupBox13.Controls.Add(Me.frKeysWarning)
        Me.GroupBox13.Controls.Add(Me.lblKey)
        Me.GroupBox13.Controls.Add(Me.cmdKeySign)
        Me.GroupBox13.Controls.Add(Me.cmdKeyGenerate)
        Me.GroupBox13.ForeColor = System.Drawing.Color.Navy
        Me.GroupBox13.Location = New System.Drawing.Point(6, 58)
        Me.GroupBox13.Name = "GroupBox13"
        Me.GroupBox13.Size = New System.Drawing.Size(690, 132)
        Me.GroupBox13.TabIndex = 2
        Me.GroupBox13.TabStop = False
        Me.GroupBox13.Text = "Ключ ЭП Клиента:"
        '
        'frKeysWarning
        '
        Me.frKeysWarning.Controls.Add(Me.cmdKeyMove)
        Me.frKeysWarning.Controls.Add(Me.listBoxKeys)
        Me.frKeysWarning.ForeColor = System.Drawing.Color.Red
        Me.frKeysWarning.Location = New System.Drawing.Point(6, 14)
        Me.frKeysWarning.Name = "frKeysWarning"
        Me.frKeysWarning.Size = New System.Drawing.Size(530, 67)
        Me.frKeysWarning.TabIndex = 39
        Me.frKeysWarning.TabStop = False
        Me.frKeysWarning.Text = "Список сигнатур новых ключей..."
        Me.ToolTip1.SetToolTip(Me.frKeysWarning, "Выделите строку с нужной сигнатурой")
        '
        'cmdKeyMove
        '
        Me.cmdKeyMove.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdKeyMove.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdKeyMove.Location = New System.Drawing.Point(385, 14)
        Me.cmdKeyMove.Name = "cmdKeyMove"
        Me.cmdKeyMove.Size = New System.Drawing.Size(139, 44)
        Me.cmdKeyMove.TabIndex = 0
        Me.cmdKeyMove.Text = "Перенести новые ключи на ключевой носитель"
        Me.ToolTip1.SetToolTip(Me.cmdKeyMove, "Выделите строку с нужной сигнатурой")
        Me.cmdKeyMove.UseVisualStyleBackColor = False
        '
        'listBoxKeys
        '
        Me.listBoxKeys.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.listBoxKeys.ForeColor = System.Drawing.Color.Red
        Me.listBoxKeys.FormattingEnabled = True
        Me.listBoxKeys.Location = New System.Drawing.Point(6, 14)
        Me.listBoxKeys.Name = "listBoxKeys"
        Me.listBoxKeys.Size = New System.Drawing.Size(373, 43)
        Me.listBoxKeys.TabIndex = 35
        Me.ToolTip1.SetToolTip(Me.listBoxKeys, "Выделите строку с нужной сигнатурой")
        '
        'lblKey
        '
        Me.lblKey.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblKey.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblKey.ForeColor = System.Drawing.Color.Maroon
        Me.lblKey.Location = New System.Drawing.Point(6, 85)
        Me.lblKey.Name = "lblKey"
        Me.lblKey.Size = New System.Drawing.Size(530, 44)
        Me.lblKey.TabIndex = 38
        Me.lblKey.Text = "информация о ключах"
        '
        'cmdKeySign
        '
        Me.cmdKeySign.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdKeySign.Location = New System.Drawing.Point(549, 101)
        Me.cmdKeySign.Name = "cmdKeySign"
        Me.cmdKeySign.Size = New System.Drawing.Size(128, 25)
        Me.cmdKeySign.TabIndex = 0
        Me.cmdKeySign.Text = "Сигнатура"
        Me.ToolTip1.SetToolTip(Me.cmdKeySign, "Показать сигнатуру ключа ЭП Клиента")
        Me.cmdKeySign.UseVisualStyleBackColor = True
        '
        'cmdKeyGenerate
        '
        Me.cmdKeyGenerate.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdKeyGenerate.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdKeyGenerate.Location = New System.Drawing.Point(549, 28)
        Me.cmdKeyGenerate.Name = "cmdKeyGenerate"
        Me.cmdKeyGenerate.Size = New System.Drawing.Size(128, 25)
        Me.cmdKeyGenerate.TabIndex = 1
        Me.cmdKeyGenerate.Text = "Создать новые ключи"
        Me.ToolTip1.SetToolTip(Me.cmdKeyGenerate, "Генерация новых ключей ЭП сообщений клиента")
        Me.cmdKeyGenerate.UseVisualStyleBackColor = False
        '
        'GroupBox12
        '
        Me.GroupBox12.Controls.Add(Me.btnKeyPrint)
        Me.GroupBox12.Controls.Add(Me.lbExt)
        Me.GroupBox12.ForeColor = System.Drawing.Color.Navy
        Me.GroupBox12.Location = New System.Drawing.Point(6, 6)
        Me.GroupBox12.Name = "GroupBox12"
        Me.GroupBox12.Size = New System.Drawing.Size(504, 50)
        Me.GroupBox12.TabIndex = 1
        Me.GroupBox12.TabStop = False
        Me.GroupBox12.Text = "Файл Регистрационной карточки ключа проверки ЭП:"
        '
        'btnKeyPrint
        '
        Me.btnKeyPrint.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnKeyPrint.Location = New System.Drawing.Point(264, 19)
        Me.btnKeyPrint.Name = "btnKeyPrint"
        Me.btnKeyPrint.Size = New System.Drawing.Size(234, 24)
        Me.btnKeyPrint.TabIndex = 0
        Me.btnKeyPrint.Text = "Печать регистрационной карточки"
        Me.ToolTip1.SetToolTip(Me.btnKeyPrint, "Для повторной печати во время регистрации ключей ЭП в Банке")
        Me.btnKeyPrint.UseVisualStyleBackColor = True
        '
        'lbExt
        '
        Me.lbExt.BackColor = System.Drawing.SystemColors.Control
        Me.lbExt.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lbExt.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lbExt.Location = New System.Drawing.Point(10, 27)
        Me.lbExt.Name = "lbExt"
        Me.lbExt.Size = New System.Drawing.Size(191, 13)
        Me.lbExt.TabIndex = 34
        '
        'message
        '
        Me.message.Controls.Add(Me.GroupBox16)
        Me.message.Location = New System.Drawing.Point(4, 25)
        Me.message.Name = "message"
        Me.message.Size = New System.Drawing.Size(700, 337)
        Me.message.TabIndex = 5
        Me.message.Text = "Сообщение"
        Me.message.UseVisualStyleBackColor = True
        '
        'GroupBox16
        '
        Me.GroupBox16.Controls.Add(Me.chkInMsgConfirm)
        Me.GroupBox16.Controls.Add(Me.chkSendNow)
        Me.GroupBox16.Controls.Add(Me.GroupBox20)
        Me.GroupBox16.Controls.Add(Me.chkDocAndSchet)
        Me.GroupBox16.Controls.Add(Me.chkAddOUTMess)
        Me.GroupBox16.ForeColor = System.Drawing.Color.Navy
        Me.GroupBox16.Location = New System.Drawing.Point(6, 6)
        Me.GroupBox16.Name = "GroupBox16"
        Me.GroupBox16.Size = New System.Drawing.Size(690, 265)
        Me.GroupBox16.TabIndex = 1
        Me.GroupBox16.TabStop = False
        Me.GroupBox16.Text = "Настройка:"
        '
        'chkInMsgConfirm
        '
        Me.chkInMsgConfirm.AutoSize = True
        Me.chkInMsgConfirm.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkInMsgConfirm.Location = New System.Drawing.Point(15, 240)
        Me.chkInMsgConfirm.Name = "chkInMsgConfirm"
        Me.chkInMsgConfirm.Size = New System.Drawing.Size(272, 17)
        Me.chkInMsgConfirm.TabIndex = 44
        Me.chkInMsgConfirm.Text = "Подтверждать полученные сообщения из Банка"
        Me.chkInMsgConfirm.UseVisualStyleBackColor = True
        '
        'chkSendNow
        '
        Me.chkSendNow.AutoSize = True
        Me.chkSendNow.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkSendNow.Location = New System.Drawing.Point(15, 217)
        Me.chkSendNow.Name = "chkSendNow"
        Me.chkSendNow.Size = New System.Drawing.Size(421, 17)
        Me.chkSendNow.TabIndex = 2
        Me.chkSendNow.Text = "При создании нового сообщения - сразу стартовать сеанс обмена с  Банком"
        Me.chkSendNow.UseVisualStyleBackColor = True
        '
        'GroupBox20
        '
        Me.GroupBox20.Controls.Add(Me.Label25)
        Me.GroupBox20.Controls.Add(Me.txtMessageDeleDays)
        Me.GroupBox20.Controls.Add(Me.Label26)
        Me.GroupBox20.Controls.Add(Me.chkMessageDelete4)
        Me.GroupBox20.Controls.Add(Me.chkMessageDelete3)
        Me.GroupBox20.Controls.Add(Me.chkMessageDelete2)
        Me.GroupBox20.Controls.Add(Me.chkMessageDelete1)
        Me.GroupBox20.ForeColor = System.Drawing.Color.Navy
        Me.GroupBox20.Location = New System.Drawing.Point(15, 67)
        Me.GroupBox20.Name = "GroupBox20"
        Me.GroupBox20.Size = New System.Drawing.Size(414, 144)
        Me.GroupBox20.TabIndex = 43
        Me.GroupBox20.TabStop = False
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label25.Location = New System.Drawing.Point(119, 17)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(266, 13)
        Me.Label25.TabIndex = 2
        Me.Label25.Text = "дней удалять обработанные сообщения (запросы):"
        '
        'txtMessageDeleDays
        '
        Me.txtMessageDeleDays.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.txtMessageDeleDays.Location = New System.Drawing.Point(57, 14)
        Me.txtMessageDeleDays.MaxLength = 3
        Me.txtMessageDeleDays.Name = "txtMessageDeleDays"
        Me.txtMessageDeleDays.Size = New System.Drawing.Size(45, 20)
        Me.txtMessageDeleDays.TabIndex = 0
        Me.txtMessageDeleDays.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label26.Location = New System.Drawing.Point(10, 17)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(39, 13)
        Me.Label26.TabIndex = 0
        Me.Label26.Text = "Через"
        '
        'chkMessageDelete4
        '
        Me.chkMessageDelete4.AutoSize = True
        Me.chkMessageDelete4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkMessageDelete4.Location = New System.Drawing.Point(29, 118)
        Me.chkMessageDelete4.Name = "chkMessageDelete4"
        Me.chkMessageDelete4.Size = New System.Drawing.Size(142, 17)
        Me.chkMessageDelete4.TabIndex = 4
        Me.chkMessageDelete4.Text = "запросы курсов валют"
        Me.chkMessageDelete4.UseVisualStyleBackColor = True
        '
        'chkMessageDelete3
        '
        Me.chkMessageDelete3.AutoSize = True
        Me.chkMessageDelete3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkMessageDelete3.Location = New System.Drawing.Point(29, 95)
        Me.chkMessageDelete3.Name = "chkMessageDelete3"
        Me.chkMessageDelete3.Size = New System.Drawing.Size(158, 17)
        Me.chkMessageDelete3.TabIndex = 3
        Me.chkMessageDelete3.Text = "запросы на поиск Банков"
        Me.chkMessageDelete3.UseVisualStyleBackColor = True
        '
        'chkMessageDelete2
        '
        Me.chkMessageDelete2.AutoSize = True
        Me.chkMessageDelete2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkMessageDelete2.Location = New System.Drawing.Point(29, 72)
        Me.chkMessageDelete2.Name = "chkMessageDelete2"
        Me.chkMessageDelete2.Size = New System.Drawing.Size(117, 17)
        Me.chkMessageDelete2.TabIndex = 2
        Me.chkMessageDelete2.Text = "запросы выписок"
        Me.chkMessageDelete2.UseVisualStyleBackColor = True
        '
        'chkMessageDelete1
        '
        Me.chkMessageDelete1.AutoSize = True
        Me.chkMessageDelete1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkMessageDelete1.Location = New System.Drawing.Point(29, 49)
        Me.chkMessageDelete1.Name = "chkMessageDelete1"
        Me.chkMessageDelete1.Size = New System.Drawing.Size(192, 17)
        Me.chkMessageDelete1.TabIndex = 1
        Me.chkMessageDelete1.Text = "запросы платежных документов"
        Me.chkMessageDelete1.UseVisualStyleBackColor = True
        '
        'chkDocAndSchet
        '
        Me.chkDocAndSchet.AutoSize = True
        Me.chkDocAndSchet.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkDocAndSchet.Location = New System.Drawing.Point(15, 44)
        Me.chkDocAndSchet.Name = "chkDocAndSchet"
        Me.chkDocAndSchet.Size = New System.Drawing.Size(380, 17)
        Me.chkDocAndSchet.TabIndex = 1
        Me.chkDocAndSchet.Text = "При запросе документов в контекстном меню запрашивать выписки"
        Me.chkDocAndSchet.UseVisualStyleBackColor = True
        '
        'chkAddOUTMess
        '
        Me.chkAddOUTMess.AutoSize = True
        Me.chkAddOUTMess.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkAddOUTMess.Location = New System.Drawing.Point(15, 21)
        Me.chkAddOUTMess.Name = "chkAddOUTMess"
        Me.chkAddOUTMess.Size = New System.Drawing.Size(245, 17)
        Me.chkAddOUTMess.TabIndex = 0
        Me.chkAddOUTMess.Text = "Всегда показывать исходящие сообщения"
        Me.chkAddOUTMess.UseVisualStyleBackColor = True
        '
        'sign
        '
        Me.sign.Controls.Add(Me.lblMAX_SIGN)
        Me.sign.Controls.Add(Me.frSignWarning)
        Me.sign.Controls.Add(Me.GroupBox17)
        Me.sign.Location = New System.Drawing.Point(4, 25)
        Me.sign.Name = "sign"
        Me.sign.Size = New System.Drawing.Size(700, 337)
        Me.sign.TabIndex = 6
        Me.sign.Text = "Подписи"
        Me.sign.UseVisualStyleBackColor = True
        '
        'lblMAX_SIGN
        '
        Me.lblMAX_SIGN.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblMAX_SIGN.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblMAX_SIGN.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblMAX_SIGN.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblMAX_SIGN.Location = New System.Drawing.Point(6, 312)
        Me.lblMAX_SIGN.Name = "lblMAX_SIGN"
        Me.lblMAX_SIGN.Size = New System.Drawing.Size(688, 17)
        Me.lblMAX_SIGN.TabIndex = 45
        Me.lblMAX_SIGN.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'frSignWarning
        '
        Me.frSignWarning.Controls.Add(Me.cmdSignMove)
        Me.frSignWarning.Controls.Add(Me.listBoxKeysDoc)
        Me.frSignWarning.ForeColor = System.Drawing.Color.Red
        Me.frSignWarning.Location = New System.Drawing.Point(6, 231)
        Me.frSignWarning.Name = "frSignWarning"
        Me.frSignWarning.Size = New System.Drawing.Size(691, 80)
        Me.frSignWarning.TabIndex = 2
        Me.frSignWarning.TabStop = False
        Me.frSignWarning.Text = "Список сигнатур новых ключей..."
        '
        'cmdSignMove
        '
        Me.cmdSignMove.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdSignMove.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdSignMove.Location = New System.Drawing.Point(547, 18)
        Me.cmdSignMove.Name = "cmdSignMove"
        Me.cmdSignMove.Size = New System.Drawing.Size(139, 55)
        Me.cmdSignMove.TabIndex = 48
        Me.cmdSignMove.Text = "Перенести ключи ЭП документов на ключевой носитель"
        Me.ToolTip1.SetToolTip(Me.cmdSignMove, "Перенести закрытые ключи ЭП Клиента на ключевой носитель")
        Me.cmdSignMove.UseVisualStyleBackColor = False
        '
        'listBoxKeysDoc
        '
        Me.listBoxKeysDoc.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.listBoxKeysDoc.ForeColor = System.Drawing.Color.Red
        Me.listBoxKeysDoc.FormattingEnabled = True
        Me.listBoxKeysDoc.Location = New System.Drawing.Point(12, 19)
        Me.listBoxKeysDoc.Name = "listBoxKeysDoc"
        Me.listBoxKeysDoc.Size = New System.Drawing.Size(529, 56)
        Me.listBoxKeysDoc.TabIndex = 47
        '
        'GroupBox17
        '
        Me.GroupBox17.Controls.Add(Me.cmdSIGNnewKey)
        Me.GroupBox17.Controls.Add(Me.cmdSIGNupdateBD)
        Me.GroupBox17.Controls.Add(Me.btnKeySignPrint)
        Me.GroupBox17.Controls.Add(Me.cmdSIGNShow)
        Me.GroupBox17.Controls.Add(Me.GroupBox19)
        Me.GroupBox17.Controls.Add(Me.cmdSIGNdel)
        Me.GroupBox17.Controls.Add(Me.cmdSIGNAdd)
        Me.GroupBox17.Controls.Add(Me.lvSign)
        Me.GroupBox17.ForeColor = System.Drawing.Color.Navy
        Me.GroupBox17.Location = New System.Drawing.Point(6, 6)
        Me.GroupBox17.Name = "GroupBox17"
        Me.GroupBox17.Size = New System.Drawing.Size(690, 219)
        Me.GroupBox17.TabIndex = 1
        Me.GroupBox17.TabStop = False
        Me.GroupBox17.Text = "Список лиц, имеющих право дополнительной подписи платежных документов:"
        '
        'cmdSIGNnewKey
        '
        Me.cmdSIGNnewKey.AutoSize = True
        Me.cmdSIGNnewKey.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdSIGNnewKey.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdSIGNnewKey.Location = New System.Drawing.Point(396, 123)
        Me.cmdSIGNnewKey.Name = "cmdSIGNnewKey"
        Me.cmdSIGNnewKey.Size = New System.Drawing.Size(198, 24)
        Me.cmdSIGNnewKey.TabIndex = 5
        Me.cmdSIGNnewKey.Text = "Создать новые ключи"
        Me.ToolTip1.SetToolTip(Me.cmdSIGNnewKey, "Генерация новых ключей ЭП  для подписи документов")
        Me.cmdSIGNnewKey.UseVisualStyleBackColor = False
        '
        'cmdSIGNupdateBD
        '
        Me.cmdSIGNupdateBD.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdSIGNupdateBD.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdSIGNupdateBD.Location = New System.Drawing.Point(547, 160)
        Me.cmdSIGNupdateBD.Name = "cmdSIGNupdateBD"
        Me.cmdSIGNupdateBD.Size = New System.Drawing.Size(139, 54)
        Me.cmdSIGNupdateBD.TabIndex = 6
        Me.cmdSIGNupdateBD.Text = "Обновить Базу Регистрации ключей ЭП"
        Me.ToolTip1.SetToolTip(Me.cmdSIGNupdateBD, "Сохранить в Базе зарегистрированные ключи ЭП, полученные из Банка")
        Me.cmdSIGNupdateBD.UseVisualStyleBackColor = False
        '
        'btnKeySignPrint
        '
        Me.btnKeySignPrint.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnKeySignPrint.Location = New System.Drawing.Point(152, 123)
        Me.btnKeySignPrint.Name = "btnKeySignPrint"
        Me.btnKeySignPrint.Size = New System.Drawing.Size(234, 24)
        Me.btnKeySignPrint.TabIndex = 3
        Me.btnKeySignPrint.Text = "Печать регистрационной карточки"
        Me.ToolTip1.SetToolTip(Me.btnKeySignPrint, "Для повторной печати во время регистрации ключей ЭП в Банке")
        Me.btnKeySignPrint.UseVisualStyleBackColor = True
        '
        'cmdSIGNShow
        '
        Me.cmdSIGNShow.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdSIGNShow.Location = New System.Drawing.Point(12, 123)
        Me.cmdSIGNShow.Name = "cmdSIGNShow"
        Me.cmdSIGNShow.Size = New System.Drawing.Size(134, 25)
        Me.cmdSIGNShow.TabIndex = 2
        Me.cmdSIGNShow.Text = "Сигнатура"
        Me.ToolTip1.SetToolTip(Me.cmdSIGNShow, "Показать сигнатуру зарегистрированного ключа ЭП")
        Me.cmdSIGNShow.UseVisualStyleBackColor = True
        '
        'GroupBox19
        '
        Me.GroupBox19.Controls.Add(Me.btnWarnPathSign)
        Me.GroupBox19.Controls.Add(Me.btnSignPathReset)
        Me.GroupBox19.Controls.Add(Me.lbSignPath)
        Me.GroupBox19.ForeColor = System.Drawing.Color.Navy
        Me.GroupBox19.Location = New System.Drawing.Point(6, 155)
        Me.GroupBox19.Name = "GroupBox19"
        Me.GroupBox19.Size = New System.Drawing.Size(535, 59)
        Me.GroupBox19.TabIndex = 4
        Me.GroupBox19.TabStop = False
        Me.GroupBox19.Text = "В предыдущий раз ключи ЭП документов были считаны из:"
        '
        'btnWarnPathSign
        '
        Me.btnWarnPathSign.AutoSize = True
        Me.btnWarnPathSign.BackColor = System.Drawing.SystemColors.Control
        Me.btnWarnPathSign.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.btnWarnPathSign.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.btnWarnPathSign.ForeColor = System.Drawing.SystemColors.Control
        Me.btnWarnPathSign.Image = CType(resources.GetObject("btnWarnPathSign.Image"), System.Drawing.Image)
        Me.btnWarnPathSign.Location = New System.Drawing.Point(3, 22)
        Me.btnWarnPathSign.Name = "btnWarnPathSign"
        Me.btnWarnPathSign.Size = New System.Drawing.Size(21, 21)
        Me.btnWarnPathSign.TabIndex = 45
        Me.ToolTip1.SetToolTip(Me.btnWarnPathSign, "Предупреждение о безопасности")
        Me.btnWarnPathSign.UseVisualStyleBackColor = True
        Me.btnWarnPathSign.Visible = False
        '
        'btnSignPathReset
        '
        Me.btnSignPathReset.Location = New System.Drawing.Point(401, 19)
        Me.btnSignPathReset.Name = "btnSignPathReset"
        Me.btnSignPathReset.Size = New System.Drawing.Size(128, 25)
        Me.btnSignPathReset.TabIndex = 44
        Me.btnSignPathReset.Text = "Очистить"
        Me.ToolTip1.SetToolTip(Me.btnSignPathReset, "Удалить ключи ЭП из памяти и сбросить источник считывания ключей")
        Me.btnSignPathReset.UseVisualStyleBackColor = True
        '
        'lbSignPath
        '
        Me.lbSignPath.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lbSignPath.ForeColor = System.Drawing.Color.DarkTurquoise
        Me.lbSignPath.Location = New System.Drawing.Point(25, 16)
        Me.lbSignPath.Name = "lbSignPath"
        Me.lbSignPath.Size = New System.Drawing.Size(371, 36)
        Me.lbSignPath.TabIndex = 43
        Me.lbSignPath.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ToolTip1.SetToolTip(Me.lbSignPath, "Диск/каталог для хранения ключей ЭП")
        '
        'cmdSIGNdel
        '
        Me.cmdSIGNdel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdSIGNdel.Location = New System.Drawing.Point(602, 52)
        Me.cmdSIGNdel.Name = "cmdSIGNdel"
        Me.cmdSIGNdel.Size = New System.Drawing.Size(79, 25)
        Me.cmdSIGNdel.TabIndex = 1
        Me.cmdSIGNdel.Text = "Удалить.."
        Me.ToolTip1.SetToolTip(Me.cmdSIGNdel, "Удалить выбранного владельца подписи")
        Me.cmdSIGNdel.UseVisualStyleBackColor = True
        '
        'cmdSIGNAdd
        '
        Me.cmdSIGNAdd.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdSIGNAdd.Location = New System.Drawing.Point(602, 21)
        Me.cmdSIGNAdd.Name = "cmdSIGNAdd"
        Me.cmdSIGNAdd.Size = New System.Drawing.Size(79, 25)
        Me.cmdSIGNAdd.TabIndex = 0
        Me.cmdSIGNAdd.Text = "Добавить.."
        Me.ToolTip1.SetToolTip(Me.cmdSIGNAdd, "Добавить нового владельца подписи")
        Me.cmdSIGNAdd.UseVisualStyleBackColor = True
        '
        'lvSign
        '
        Me.lvSign.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3, Me.ColumnHeader4})
        Me.lvSign.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lvSign.FullRowSelect = True
        Me.lvSign.HideSelection = False
        Me.lvSign.Location = New System.Drawing.Point(6, 19)
        Me.lvSign.MultiSelect = False
        Me.lvSign.Name = "lvSign"
        Me.lvSign.Size = New System.Drawing.Size(588, 101)
        Me.lvSign.TabIndex = 0
        Me.ToolTip1.SetToolTip(Me.lvSign, "выбери владельца")
        Me.lvSign.UseCompatibleStateImageBehavior = False
        Me.lvSign.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Владелец подписи"
        Me.ColumnHeader1.Width = 330
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Регистрация в Банке"
        Me.ColumnHeader2.Width = 140
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "ID"
        Me.ColumnHeader3.Width = 50
        '
        'ColumnHeader4
        '
        Me.ColumnHeader4.Text = "№ ключа"
        Me.ColumnHeader4.Width = 70
        '
        'ToolTip1
        '
        Me.ToolTip1.IsBalloon = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(618, 392)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(79, 25)
        Me.cmdCancel.TabIndex = 3
        Me.cmdCancel.Text = "Отменить"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.Location = New System.Drawing.Point(526, 392)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(79, 25)
        Me.cmdOK.TabIndex = 4
        Me.cmdOK.Text = "Сохранить"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'chkShowFormInMessage
        '
        Me.chkShowFormInMessage.AutoSize = True
        Me.chkShowFormInMessage.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkShowFormInMessage.Location = New System.Drawing.Point(451, 66)
        Me.chkShowFormInMessage.Name = "chkShowFormInMessage"
        Me.chkShowFormInMessage.Size = New System.Drawing.Size(221, 17)
        Me.chkShowFormInMessage.TabIndex = 37
        Me.chkShowFormInMessage.Text = "отображать окно обработки входящих"
        Me.chkShowFormInMessage.UseVisualStyleBackColor = True
        '
        'frmOptions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(712, 429)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.TabOptions)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.Name = "frmOptions"
        Me.ShowIcon = False
        Me.Text = "Параметры"
        Me.TabOptions.ResumeLayout(False)
        Me.common.ResumeLayout(False)
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.doc.ResumeLayout(False)
        Me.GroupBox10.ResumeLayout(False)
        Me.GroupBox10.PerformLayout()
        Me.GroupBox8.ResumeLayout(False)
        Me.GroupBox8.PerformLayout()
        Me.GroupBox7.ResumeLayout(False)
        Me.GroupBox7.PerformLayout()
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox6.PerformLayout()
        Me.connect.ResumeLayout(False)
        Me.connect.PerformLayout()
        Me.GroupBox24.ResumeLayout(False)
        Me.GroupBox24.PerformLayout()
        Me.GroupBox22.ResumeLayout(False)
        Me.GroupBox22.PerformLayout()
        Me.GroupBox9.ResumeLayout(False)
        Me.GroupBox9.PerformLayout()
        Me.log.ResumeLayout(False)
        Me.GroupBox11.ResumeLayout(False)
        Me.GroupBox11.PerformLayout()
        Me.secur.ResumeLayout(False)
        Me.GroupBox23.ResumeLayout(False)
        Me.GroupBox23.PerformLayout()
        Me.GroupBox15.ResumeLayout(False)
        Me.GroupBox15.PerformLayout()
        Me.GroupBox14.ResumeLayout(False)
        Me.GroupBox13.ResumeLayout(False)
        Me.frKeysWarning.ResumeLayout(False)
        Me.GroupBox12.ResumeLayout(False)
        Me.message.ResumeLayout(False)
        Me.GroupBox16.ResumeLayout(False)
        Me.GroupBox16.PerformLayout()
        Me.GroupBox20.ResumeLayout(False)
        Me.GroupBox20.PerformLayout()
        Me.sign.ResumeLayout(False)
        Me.frSignWarning.ResumeLayout(False)
        Me.GroupBox17.ResumeLayout(False)
        Me.GroupBox17.PerformLayout()
        Me.GroupBox19.ResumeLayout(False)
        Me.GroupBox19.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
End Class
