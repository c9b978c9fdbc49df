Partial Class frmPlatDoc
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPlatDoc))
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.frSender = New System.Windows.Forms.GroupBox()
        Me.btnAddr = New System.Windows.Forms.Button()
        Me.lbRscha = New System.Windows.Forms.Label()
        Me.cmbRscha = New System.Windows.Forms.ComboBox()
        Me.tCNameA = New System.Windows.Forms.TextBox()
        Me.tKPPA = New System.Windows.Forms.TextBox()
        Me.tINNA = New System.Windows.Forms.TextBox()
        Me.lbKPPA = New System.Windows.Forms.Label()
        Me.lbINNA = New System.Windows.Forms.Label()
        Me.frReceiver = New System.Windows.Forms.GroupBox()
        Me.cmdClnSeek = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmbRschb = New System.Windows.Forms.ComboBox()
        Me.tCNameB = New System.Windows.Forms.TextBox()
        Me.lbKPPB = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.tKPPB = New System.Windows.Forms.TextBox()
        Me.tINNB = New System.Windows.Forms.TextBox()
        Me.frBSender = New System.Windows.Forms.GroupBox()
        Me.tKschA = New System.Windows.Forms.TextBox()
        Me.lbKSA = New System.Windows.Forms.Label()
        Me.tBNameA = New System.Windows.Forms.TextBox()
        Me.lbBICA = New System.Windows.Forms.Label()
        Me.tBicA = New System.Windows.Forms.TextBox()
        Me.frBReceiver = New System.Windows.Forms.GroupBox()
        Me.cmdRekvClear = New System.Windows.Forms.Button()
        Me.cmdBnkSeek = New System.Windows.Forms.Button()
        Me.tKschB = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.tBNameB = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.tBicB = New System.Windows.Forms.TextBox()
        Me.cmbTdoc = New System.Windows.Forms.ComboBox()
        Me.tNplat = New System.Windows.Forms.TextBox()
        Me.lbNumDoc = New System.Windows.Forms.Label()
        Me.tDplat = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.cmbPochta = New System.Windows.Forms.ComboBox()
        Me.lbPost = New System.Windows.Forms.Label()
        Me.lblSplatStr = New System.Windows.Forms.Label()
        Me.tSplatRub = New System.Windows.Forms.TextBox()
        Me.TSplatKop = New System.Windows.Forms.TextBox()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdPrint = New System.Windows.Forms.Button()
        Me.cmdSign = New System.Windows.Forms.Button()
        Me.frNalog = New System.Windows.Forms.GroupBox()
        Me.lb22 = New System.Windows.Forms.Label()
        Me.tF22 = New System.Windows.Forms.TextBox()
        Me.btnNalogShow = New System.Windows.Forms.Button()
        Me.tF101 = New System.Windows.Forms.TextBox()
        Me.tF104 = New System.Windows.Forms.TextBox()
        Me.tF105 = New System.Windows.Forms.TextBox()
        Me.tF106 = New System.Windows.Forms.TextBox()
        Me.tF107 = New System.Windows.Forms.TextBox()
        Me.tF108 = New System.Windows.Forms.TextBox()
        Me.tF109 = New System.Windows.Forms.TextBox()
        Me.tF110 = New System.Windows.Forms.TextBox()
        Me.lb110 = New System.Windows.Forms.Label()
        Me.lb109 = New System.Windows.Forms.Label()
        Me.lb108 = New System.Windows.Forms.Label()
        Me.lb107 = New System.Windows.Forms.Label()
        Me.lb106 = New System.Windows.Forms.Label()
        Me.lb105 = New System.Windows.Forms.Label()
        Me.lb104 = New System.Windows.Forms.Label()
        Me.lb101 = New System.Windows.Forms.Label()
        Me.frNazn = New System.Windows.Forms.GroupBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.tNazn = New System.Windows.Forms.TextBox()
        Me.cmdErr = New System.Windows.Forms.Button()
        Me.cmdNext = New System.Windows.Forms.Button()
        Me.cmdPrev = New System.Windows.Forms.Button()
        Me.lblSIGN = New System.Windows.Forms.Label()
        Me.cmdDesign = New System.Windows.Forms.Button()
        Me.lblDocStat = New System.Windows.Forms.Label()
        Me.tDpolt = New System.Windows.Forms.TextBox()
        Me.lbDpolt = New System.Windows.Forms.Label()
        Me.lbPriority = New System.Windows.Forms.Label()
        Me.tPriority = New System.Windows.Forms.TextBox()
        Me.tStavkaNds = New System.Windows.Forms.TextBox()
        Me.cNDS = New System.Windows.Forms.Button()
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.lb = New System.Windows.Forms.Label()
        Me.FrameKP = New System.Windows.Forms.GroupBox()
        Me.tSimKP4 = New System.Windows.Forms.TextBox()
        Me.tSimKP3 = New System.Windows.Forms.TextBox()
        Me.tSimKP2 = New System.Windows.Forms.TextBox()
        Me.tKP4 = New System.Windows.Forms.TextBox()
        Me.tKP3 = New System.Windows.Forms.TextBox()
        Me.tKP2 = New System.Windows.Forms.TextBox()
        Me.tSimKP1 = New System.Windows.Forms.TextBox()
        Me.tKP1 = New System.Windows.Forms.TextBox()
        Me.lbk = New System.Windows.Forms.Label()
        Me.lbks = New System.Windows.Forms.Label()
        Me.ToolTipP = New System.Windows.Forms.ToolTip(Me.components)
        Me.lboxFind = New System.Windows.Forms.ListBox()
        Me.frSender.SuspendLayout()
        Me.frReceiver.SuspendLayout()
        Me.frBSender.SuspendLayout()
        Me.frBReceiver.SuspendLayout()
        Me.frNalog.SuspendLayout()
        Me.frNazn.SuspendLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FrameKP.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(684, 4)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(101, 25)
        Me.cmdOK.TabIndex = 8
        Me.cmdOK.Text = "Сохранить"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'frSender
        '
        Me.frSender.Controls.Add(Me.btnAddr)
        Me.frSender.Controls.Add(Me.lbRscha)
        Me.frSender.Controls.Add(Me.cmbRscha)
        Me.frSender.Controls.Add(Me.tCNameA)
        Me.frSender.Controls.Add(Me.tKPPA)
        Me.frSender.Controls.Add(Me.tINNA)
        Me.frSender.Controls.Add(Me.lbKPPA)
        Me.frSender.Controls.Add(Me.lbINNA)
        Me.frSender.Location = New System.Drawing.Point(2, 79)
        Me.frSender.Name = "frSender"
        Me.frSender.Size = New System.Drawing.Size(783, 72)
        Me.frSender.TabIndex = 12
        Me.frSender.TabStop = False
        Me.frSender.Text = "Плательщик"
        '
        'btnAddr
        '
        Me.btnAddr.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.btnAddr.Location = New System.Drawing.Point(707, 12)
        Me.btnAddr.Name = "btnAddr"
        Me.btnAddr.Size = New System.Drawing.Size(65, 21)
        Me.btnAddr.TabIndex = 7
        Me.btnAddr.TabStop = False
        Me.btnAddr.Text = "Адрес"
        Me.ToolTipP.SetToolTip(Me.btnAddr, "Добавить адресную строку в поле ПЛАТЕЛЬЩИК")
        Me.btnAddr.UseVisualStyleBackColor = True
        Me.btnAddr.Visible = False
        '
        'lbRscha
        '
        Me.lbRscha.AutoSize = True
        Me.lbRscha.Location = New System.Drawing.Point(422, 12)
        Me.lbRscha.Name = "lbRscha"
        Me.lbRscha.Size = New System.Drawing.Size(25, 13)
        Me.lbRscha.TabIndex = 6
        Me.lbRscha.Text = "Р/с"
        '
        'cmbRscha
        '
        Me.cmbRscha.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbRscha.FormattingEnabled = True
        Me.cmbRscha.Location = New System.Drawing.Point(453, 9)
        Me.cmbRscha.Name = "cmbRscha"
        Me.cmbRscha.Size = New System.Drawing.Size(150, 21)
        Me.cmbRscha.TabIndex = 0
        Me.ToolTipP.SetToolTip(Me.cmbRscha, "Расчетный счет плательщика")
        '
        'tCNameA
        '
        Me.tCNameA.Location = New System.Drawing.Point(6, 33)
        Me.tCNameA.MaxLength = 160
        Me.tCNameA.Multiline = True
        Me.tCNameA.Name = "tCNameA"
        Me.tCNameA.Size = New System.Drawing.Size(767, 35)
        Me.tCNameA.TabIndex = 3
        '
        'tKPPA
        '
        Me.tKPPA.Location = New System.Drawing.Point(293, 9)
        Me.tKPPA.MaxLength = 9
        Me.tKPPA.Name = "tKPPA"
        Me.tKPPA.Size = New System.Drawing.Size(69, 20)
        Me.tKPPA.TabIndex = 1
        Me.tKPPA.Text = "1234567890"
        '
        'tINNA
        '
        Me.tINNA.Location = New System.Drawing.Point(135, 9)
        Me.tINNA.MaxLength = 12
        Me.tINNA.Name = "tINNA"
        Me.tINNA.Size = New System.Drawing.Size(84, 20)
        Me.tINNA.TabIndex = 2
        Me.tINNA.Text = "123456789012"
        '
        'lbKPPA
        '
        Me.lbKPPA.Location = New System.Drawing.Point(257, 12)
        Me.lbKPPA.Name = "lbKPPA"
        Me.lbKPPA.Size = New System.Drawing.Size(40, 13)
        Me.lbKPPA.TabIndex = 3
        Me.lbKPPA.Text = "КПП"
        Me.ToolTipP.SetToolTip(Me.lbKPPA, "Значение поля задается в окне ""Параметры""")
        '
        'lbINNA
        '
        Me.lbINNA.Location = New System.Drawing.Point(98, 12)
        Me.lbINNA.Name = "lbINNA"
        Me.lbINNA.Size = New System.Drawing.Size(40, 13)
        Me.lbINNA.TabIndex = 2
        Me.lbINNA.Text = "ИНН"
        Me.ToolTipP.SetToolTip(Me.lbINNA, "Значение поля задается в окне ""Параметры""")
        '
        'frReceiver
        '
        Me.frReceiver.Controls.Add(Me.cmdClnSeek)
        Me.frReceiver.Controls.Add(Me.Label1)
        Me.frReceiver.Controls.Add(Me.cmbRschb)
        Me.frReceiver.Controls.Add(Me.tCNameB)
        Me.frReceiver.Controls.Add(Me.lbKPPB)
        Me.frReceiver.Controls.Add(Me.Label3)
        Me.frReceiver.Controls.Add(Me.tKPPB)
        Me.frReceiver.Controls.Add(Me.tINNB)
        Me.frReceiver.Location = New System.Drawing.Point(2, 260)
        Me.frReceiver.Name = "frReceiver"
        Me.frReceiver.Size = New System.Drawing.Size(783, 72)
        Me.frReceiver.TabIndex = 4
        Me.frReceiver.TabStop = False
        Me.frReceiver.Text = "Получатель"
        '
        'cmdClnSeek
        '
        Me.cmdClnSeek.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdClnSeek.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.cmdClnSeek.Image = CType(resources.GetObject("cmdClnSeek.Image"), System.Drawing.Image)
        Me.cmdClnSeek.Location = New System.Drawing.Point(605, 7)
        Me.cmdClnSeek.Name = "cmdClnSeek"
        Me.cmdClnSeek.Size = New System.Drawing.Size(25, 25)
        Me.cmdClnSeek.TabIndex = 2
        Me.ToolTipP.SetToolTip(Me.cmdClnSeek, "Найти контрагента в списке")
        Me.cmdClnSeek.UseVisualStyleBackColor = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(423, 14)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(25, 13)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "Р/с"
        '
        'cmbRschb
        '
        Me.cmbRschb.FormattingEnabled = True
        Me.cmbRschb.Location = New System.Drawing.Point(453, 9)
        Me.cmbRschb.MaxLength = 20
        Me.cmbRschb.Name = "cmbRschb"
        Me.cmbRschb.Size = New System.Drawing.Size(150, 21)
        Me.cmbRschb.TabIndex = 1
        Me.ToolTipP.SetToolTip(Me.cmbRschb, "Введите цифры расчетного счета для поиска в справочнике")
        '
        'tCNameB
        '
        Me.tCNameB.Location = New System.Drawing.Point(6, 34)
        Me.tCNameB.MaxLength = 160
        Me.tCNameB.Multiline = True
        Me.tCNameB.Name = "tCNameB"
        Me.tCNameB.Size = New System.Drawing.Size(767, 35)
        Me.tCNameB.TabIndex = 0
        Me.ToolTipP.SetToolTip(Me.tCNameB, "Введите текст для поиска в справочнике")
        '
        'lbKPPB
        '
        Me.lbKPPB.AutoSize = True
        Me.lbKPPB.Location = New System.Drawing.Point(257, 12)
        Me.lbKPPB.Name = "lbKPPB"
        Me.lbKPPB.Size = New System.Drawing.Size(30, 13)
        Me.lbKPPB.TabIndex = 3
        Me.lbKPPB.Text = "КПП"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(98, 12)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(31, 13)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "ИНН"
        '
        'tKPPB
        '
        Me.tKPPB.Location = New System.Drawing.Point(293, 9)
        Me.tKPPB.MaxLength = 9
        Me.tKPPB.Name = "tKPPB"
        Me.tKPPB.Size = New System.Drawing.Size(69, 20)
        Me.tKPPB.TabIndex = 4
        Me.ToolTipP.SetToolTip(Me.tKPPB, "КПП получателя")
        '
        'tINNB
        '
        Me.tINNB.Location = New System.Drawing.Point(135, 9)
        Me.tINNB.MaxLength = 12
        Me.tINNB.Name = "tINNB"
        Me.tINNB.Size = New System.Drawing.Size(84, 20)
        Me.tINNB.TabIndex = 2
        Me.ToolTipP.SetToolTip(Me.tINNB, "Введите цифры ИНН для поиска в справочнике")
        '
        'frBSender
        '
        Me.frBSender.Controls.Add(Me.tKschA)
        Me.frBSender.Controls.Add(Me.lbKSA)
        Me.frBSender.Controls.Add(Me.tBNameA)
        Me.frBSender.Controls.Add(Me.lbBICA)
        Me.frBSender.Controls.Add(Me.tBicA)
        Me.frBSender.Location = New System.Drawing.Point(2, 145)
        Me.frBSender.Name = "frBSender"
        Me.frBSender.Size = New System.Drawing.Size(783, 55)
        Me.frBSender.TabIndex = 13
        Me.frBSender.TabStop = False
        Me.frBSender.Text = "Банк плательщика"
        '
        'tKschA
        '
        Me.tKschA.Location = New System.Drawing.Point(630, 30)
        Me.tKschA.MaxLength = 20
        Me.tKschA.Name = "tKschA"
        Me.tKschA.Size = New System.Drawing.Size(130, 20)
        Me.tKschA.TabIndex = 1
        Me.tKschA.Text = "12345678901234567890"
        Me.ToolTipP.SetToolTip(Me.tKschA, "Корр.счет банка плательщика")
        '
        'lbKSA
        '
        Me.lbKSA.AutoSize = True
        Me.lbKSA.Location = New System.Drawing.Point(599, 33)
        Me.lbKSA.Name = "lbKSA"
        Me.lbKSA.Size = New System.Drawing.Size(25, 13)
        Me.lbKSA.TabIndex = 6
        Me.lbKSA.Text = "К/с"
        '
        'tBNameA
        '
        Me.tBNameA.Location = New System.Drawing.Point(6, 20)
        Me.tBNameA.MaxLength = 80
        Me.tBNameA.Multiline = True
        Me.tBNameA.Name = "tBNameA"
        Me.tBNameA.Size = New System.Drawing.Size(584, 32)
        Me.tBNameA.TabIndex = 2
        '
        'lbBICA
        '
        Me.lbBICA.AutoSize = True
        Me.lbBICA.Location = New System.Drawing.Point(596, 12)
        Me.lbBICA.Name = "lbBICA"
        Me.lbBICA.Size = New System.Drawing.Size(29, 13)
        Me.lbBICA.TabIndex = 3
        Me.lbBICA.Text = "БИК"
        '
        'tBicA
        '
        Me.tBicA.Location = New System.Drawing.Point(630, 9)
        Me.tBicA.MaxLength = 9
        Me.tBicA.Name = "tBicA"
        Me.tBicA.Size = New System.Drawing.Size(70, 20)
        Me.tBicA.TabIndex = 0
        Me.tBicA.Text = "1234567890"
        '
        'frBReceiver
        '
        Me.frBReceiver.Controls.Add(Me.cmdRekvClear)
        Me.frBReceiver.Controls.Add(Me.cmdBnkSeek)
        Me.frBReceiver.Controls.Add(Me.tKschB)
        Me.frBReceiver.Controls.Add(Me.Label4)
        Me.frBReceiver.Controls.Add(Me.tBNameB)
        Me.frBReceiver.Controls.Add(Me.Label5)
        Me.frBReceiver.Controls.Add(Me.tBicB)
        Me.frBReceiver.Location = New System.Drawing.Point(2, 200)
        Me.frBReceiver.Name = "frBReceiver"
        Me.frBReceiver.Size = New System.Drawing.Size(783, 60)
        Me.frBReceiver.TabIndex = 5
        Me.frBReceiver.TabStop = False
        Me.frBReceiver.Text = "Банк получателя"
        '
        'cmdRekvClear
        '
        Me.cmdRekvClear.BackColor = System.Drawing.Color.White
        Me.cmdRekvClear.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.cmdRekvClear.Image = CType(resources.GetObject("cmdRekvClear.Image"), System.Drawing.Image)
        Me.cmdRekvClear.Location = New System.Drawing.Point(737, 12)
        Me.cmdRekvClear.Name = "cmdRekvClear"
        Me.cmdRekvClear.Size = New System.Drawing.Size(25, 25)
        Me.cmdRekvClear.TabIndex = 6
        Me.ToolTipP.SetToolTip(Me.cmdRekvClear, "Очистить реквизиты получателя")
        Me.cmdRekvClear.UseVisualStyleBackColor = False
        '
        'cmdBnkSeek
        '
        Me.cmdBnkSeek.BackColor = System.Drawing.SystemColors.Control
        Me.cmdBnkSeek.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.cmdBnkSeek.Font = New System.Drawing.Font("Microsoft Sans Serif", 5.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.cmdBnkSeek.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdBnkSeek.Image = CType(resources.GetObject("cmdBnkSeek.Image"), System.Drawing.Image)
        Me.cmdBnkSeek.Location = New System.Drawing.Point(707, 12)
        Me.cmdBnkSeek.Name = "cmdBnkSeek"
        Me.cmdBnkSeek.Size = New System.Drawing.Size(25, 25)
        Me.cmdBnkSeek.TabIndex = 2
        Me.ToolTipP.SetToolTip(Me.cmdBnkSeek, "Найти банк в списке")
        Me.cmdBnkSeek.UseVisualStyleBackColor = False
        '
        'tKschB
        '
        Me.tKschB.Location = New System.Drawing.Point(631, 38)
        Me.tKschB.MaxLength = 20
        Me.tKschB.Name = "tKschB"
        Me.tKschB.Size = New System.Drawing.Size(130, 20)
        Me.tKschB.TabIndex = 2
        Me.tKschB.Text = "12345678901234567890"
        Me.ToolTipP.SetToolTip(Me.tKschB, "Корр.счет банка получателя")
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(600, 45)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(25, 13)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "К/с"
        '
        'tBNameB
        '
        Me.tBNameB.Location = New System.Drawing.Point(6, 17)
        Me.tBNameB.MaxLength = 80
        Me.tBNameB.Multiline = True
        Me.tBNameB.Name = "tBNameB"
        Me.tBNameB.Size = New System.Drawing.Size(584, 39)
        Me.tBNameB.TabIndex = 3
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(597, 23)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(29, 13)
        Me.Label5.TabIndex = 3
        Me.Label5.Text = "БИК"
        '
        'tBicB
        '
        Me.tBicB.Location = New System.Drawing.Point(631, 15)
        Me.tBicB.MaxLength = 9
        Me.tBicB.Name = "tBicB"
        Me.tBicB.Size = New System.Drawing.Size(70, 20)
        Me.tBicB.TabIndex = 1
        Me.ToolTipP.SetToolTip(Me.tBicB, "Введите цифры БИК для поиска в справочнике")
        '
        'cmbTdoc
        '
        Me.cmbTdoc.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTdoc.FormattingEnabled = True
        Me.cmbTdoc.Location = New System.Drawing.Point(4, 7)
        Me.cmbTdoc.Name = "cmbTdoc"
        Me.cmbTdoc.Size = New System.Drawing.Size(203, 21)
        Me.cmbTdoc.TabIndex = 15
        Me.ToolTipP.SetToolTip(Me.cmbTdoc, "Тип документа")
        '
        'tNplat
        '
        Me.tNplat.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.tNplat.Location = New System.Drawing.Point(229, 9)
        Me.tNplat.MaxLength = 6
        Me.tNplat.Name = "tNplat"
        Me.tNplat.Size = New System.Drawing.Size(60, 20)
        Me.tNplat.TabIndex = 0
        Me.tNplat.Text = "123456"
        Me.ToolTipP.SetToolTip(Me.tNplat, "Номер документа (не больше 5 знаков)")
        '
        'lbNumDoc
        '
        Me.lbNumDoc.AutoSize = True
        Me.lbNumDoc.Location = New System.Drawing.Point(213, 11)
        Me.lbNumDoc.Name = "lbNumDoc"
        Me.lbNumDoc.Size = New System.Drawing.Size(18, 13)
        Me.lbNumDoc.TabIndex = 7
        Me.lbNumDoc.Text = "№"
        '
        'tDplat
        '
        Me.tDplat.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.tDplat.Location = New System.Drawing.Point(330, 9)
        Me.tDplat.MaxLength = 10
        Me.tDplat.Name = "tDplat"
        Me.tDplat.Size = New System.Drawing.Size(158, 20)
        Me.tDplat.TabIndex = 1
        Me.tDplat.Text = "27.07.2012"
        Me.tDplat.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.ToolTipP.SetToolTip(Me.tDplat, "Дата документа")
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(296, 12)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(33, 13)
        Me.Label6.TabIndex = 9
        Me.Label6.Text = "Дата"
        '
        'cmbPochta
        '
        Me.cmbPochta.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPochta.FormattingEnabled = True
        Me.cmbPochta.Location = New System.Drawing.Point(578, 9)
        Me.cmbPochta.Name = "cmbPochta"
        Me.cmbPochta.Size = New System.Drawing.Size(90, 21)
        Me.cmbPochta.TabIndex = 14
        '
        'lbPost
        '
        Me.lbPost.AutoSize = True
        Me.lbPost.Location = New System.Drawing.Point(500, 14)
        Me.lbPost.Name = "lbPost"
        Me.lbPost.Size = New System.Drawing.Size(72, 13)
        Me.lbPost.TabIndex = 11
        Me.lbPost.Text = "Вид платежа"
        '
        'lblSplatStr
        '
        Me.lblSplatStr.ForeColor = System.Drawing.Color.Navy
        Me.lblSplatStr.Location = New System.Drawing.Point(6, 33)
        Me.lblSplatStr.Name = "lblSplatStr"
        Me.lblSplatStr.Size = New System.Drawing.Size(490, 42)
        Me.lblSplatStr.TabIndex = 12
        Me.lblSplatStr.Text = "----"
        '
        'tSplatRub
        '
        Me.tSplatRub.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.tSplatRub.Location = New System.Drawing.Point(546, 32)
        Me.tSplatRub.MaxLength = 14
        Me.tSplatRub.Name = "tSplatRub"
        Me.tSplatRub.Size = New System.Drawing.Size(108, 20)
        Me.tSplatRub.TabIndex = 2
        Me.tSplatRub.Text = "12345678901234"
        Me.tSplatRub.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TSplatKop
        '
        Me.TSplatKop.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.TSplatKop.Location = New System.Drawing.Point(656, 32)
        Me.TSplatKop.MaxLength = 2
        Me.TSplatKop.Name = "TSplatKop"
        Me.TSplatKop.Size = New System.Drawing.Size(21, 20)
        Me.TSplatKop.TabIndex = 3
        Me.TSplatKop.Text = "00"
        Me.TSplatKop.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(686, 32)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(99, 25)
        Me.cmdCancel.TabIndex = 11
        Me.cmdCancel.Text = "Отмена"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdPrint
        '
        Me.cmdPrint.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.cmdPrint.Location = New System.Drawing.Point(686, 58)
        Me.cmdPrint.Name = "cmdPrint"
        Me.cmdPrint.Size = New System.Drawing.Size(99, 25)
        Me.cmdPrint.TabIndex = 10
        Me.cmdPrint.Text = "Печать"
        Me.cmdPrint.UseVisualStyleBackColor = True
        '
        'cmdSign
        '
        Me.cmdSign.ForeColor = System.Drawing.Color.DarkMagenta
        Me.cmdSign.Location = New System.Drawing.Point(546, 55)
        Me.cmdSign.Name = "cmdSign"
        Me.cmdSign.Size = New System.Drawing.Size(131, 27)
        Me.cmdSign.TabIndex = 9
        Me.cmdSign.Text = "Готов в Банк"
        Me.cmdSign.UseVisualStyleBackColor = True
        '
        'frNalog
        '
        Me.frNalog.Controls.Add(Me.lb22)
        Me.frNalog.Controls.Add(Me.tF22)
        Me.frNalog.Controls.Add(Me.btnNalogShow)
        Me.frNalog.Controls.Add(Me.tF101)
        Me.frNalog.Controls.Add(Me.tF104)
        Me.frNalog.Controls.Add(Me.tF105)
        Me.frNalog.Controls.Add(Me.tF106)
        Me.frNalog.Controls.Add(Me.tF107)
        Me.frNalog.Controls.Add(Me.tF108)
        Me.frNalog.Controls.Add(Me.tF109)
        Me.frNalog.Controls.Add(Me.tF110)
        Me.frNalog.Controls.Add(Me.lb110)
        Me.frNalog.Controls.Add(Me.lb109)
        Me.frNalog.Controls.Add(Me.lb108)
        Me.frNalog.Controls.Add(Me.lb107)
        Me.frNalog.Controls.Add(Me.lb106)
        Me.frNalog.Controls.Add(Me.lb105)
        Me.frNalog.Controls.Add(Me.lb104)
        Me.frNalog.Controls.Add(Me.lb101)
        Me.frNalog.Location = New System.Drawing.Point(2, 328)
        Me.frNalog.Name = "frNalog"
        Me.frNalog.Size = New System.Drawing.Size(783, 67)
        Me.frNalog.TabIndex = 6
        Me.frNalog.TabStop = False
        Me.frNalog.Text = "Налоговые поля"
        '
        'lb22
        '
        Me.lb22.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lb22.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lb22.Location = New System.Drawing.Point(620, 16)
        Me.lb22.Name = "lb22"
        Me.lb22.Size = New System.Drawing.Size(153, 24)
        Me.lb22.TabIndex = 23
        Me.lb22.Text = "Уникальный идентификатор платежа"
        Me.lb22.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'tF22
        '
        Me.tF22.Location = New System.Drawing.Point(620, 43)
        Me.tF22.MaxLength = 25
        Me.tF22.Name = "tF22"
        Me.tF22.Size = New System.Drawing.Size(156, 20)
        Me.tF22.TabIndex = 9
        Me.tF22.Text = "1234567890123456789012345"
        Me.ToolTipP.SetToolTip(Me.tF22, "поле 22 (УИН)")
        Me.tF22.WordWrap = False
        '
        'btnNalogShow
        '
        Me.btnNalogShow.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnNalogShow.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.btnNalogShow.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.btnNalogShow.Location = New System.Drawing.Point(740, 0)
        Me.btnNalogShow.Name = "btnNalogShow"
        Me.btnNalogShow.Size = New System.Drawing.Size(40, 14)
        Me.btnNalogShow.TabIndex = 21
        Me.btnNalogShow.Tag = ""
        Me.btnNalogShow.Text = "^"
        Me.btnNalogShow.UseVisualStyleBackColor = False
        '
        'tF101
        '
        Me.tF101.Location = New System.Drawing.Point(20, 43)
        Me.tF101.MaxLength = 2
        Me.tF101.Name = "tF101"
        Me.tF101.Size = New System.Drawing.Size(25, 20)
        Me.tF101.TabIndex = 1
        Me.tF101.Text = "12"
        '
        'tF104
        '
        Me.tF104.Location = New System.Drawing.Point(62, 43)
        Me.tF104.MaxLength = 20
        Me.tF104.Name = "tF104"
        Me.tF104.Size = New System.Drawing.Size(127, 20)
        Me.tF104.TabIndex = 2
        Me.tF104.Text = "12345678901234567890"
        '
        'tF105
        '
        Me.tF105.Location = New System.Drawing.Point(195, 43)
        Me.tF105.MaxLength = 11
        Me.tF105.Name = "tF105"
        Me.tF105.Size = New System.Drawing.Size(75, 20)
        Me.tF105.TabIndex = 3
        Me.tF105.Text = "12345678901"
        '
        'tF106
        '
        Me.tF106.Location = New System.Drawing.Point(290, 43)
        Me.tF106.MaxLength = 2
        Me.tF106.Name = "tF106"
        Me.tF106.Size = New System.Drawing.Size(25, 20)
        Me.tF106.TabIndex = 4
        Me.tF106.Text = "12"
        '
        'tF107
        '
        Me.tF107.Location = New System.Drawing.Point(330, 43)
        Me.tF107.MaxLength = 10
        Me.tF107.Name = "tF107"
        Me.tF107.Size = New System.Drawing.Size(72, 20)
        Me.tF107.TabIndex = 5
        Me.tF107.Text = "1234567890"
        '
        'tF108
        '
        Me.tF108.Location = New System.Drawing.Point(408, 43)
        Me.tF108.MaxLength = 15
        Me.tF108.Name = "tF108"
        Me.tF108.Size = New System.Drawing.Size(96, 20)
        Me.tF108.TabIndex = 6
        Me.tF108.Text = "123456789012345"
        '
        'tF109
        '
        Me.tF109.Location = New System.Drawing.Point(510, 43)
        Me.tF109.MaxLength = 10
        Me.tF109.Name = "tF109"
        Me.tF109.Size = New System.Drawing.Size(72, 20)
        Me.tF109.TabIndex = 7
        Me.tF109.Text = "1234567890"
        '
        'tF110
        '
        Me.tF110.Location = New System.Drawing.Point(588, 43)
        Me.tF110.MaxLength = 2
        Me.tF110.Name = "tF110"
        Me.tF110.Size = New System.Drawing.Size(25, 20)
        Me.tF110.TabIndex = 8
        Me.tF110.Text = "12"
        '
        'lb110
        '
        Me.lb110.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lb110.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lb110.Location = New System.Drawing.Point(580, 16)
        Me.lb110.Name = "lb110"
        Me.lb110.Size = New System.Drawing.Size(44, 24)
        Me.lb110.TabIndex = 7
        Me.lb110.Text = "Тип платежа"
        Me.lb110.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lb109
        '
        Me.lb109.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lb109.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lb109.Location = New System.Drawing.Point(511, 16)
        Me.lb109.Name = "lb109"
        Me.lb109.Size = New System.Drawing.Size(68, 24)
        Me.lb109.TabIndex = 6
        Me.lb109.Text = "Показатель даты документа"
        Me.lb109.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lb108
        '
        Me.lb108.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lb108.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lb108.Location = New System.Drawing.Point(419, 16)
        Me.lb108.Name = "lb108"
        Me.lb108.Size = New System.Drawing.Size(77, 24)
        Me.lb108.TabIndex = 5
        Me.lb108.Text = "Номер документа"
        Me.lb108.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lb107
        '
        Me.lb107.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lb107.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lb107.Location = New System.Drawing.Point(333, 16)
        Me.lb107.Name = "lb107"
        Me.lb107.Size = New System.Drawing.Size(55, 24)
        Me.lb107.TabIndex = 4
        Me.lb107.Text = "   Налоговый    период"
        Me.lb107.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lb106
        '
        Me.lb106.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lb106.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lb106.Location = New System.Drawing.Point(272, 16)
        Me.lb106.Name = "lb106"
        Me.lb106.Size = New System.Drawing.Size(55, 24)
        Me.lb106.TabIndex = 3
        Me.lb106.Text = "     Основание    платежа"
        Me.lb106.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lb105
        '
        Me.lb105.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lb105.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lb105.Location = New System.Drawing.Point(195, 16)
        Me.lb105.Name = "lb105"
        Me.lb105.Size = New System.Drawing.Size(55, 24)
        Me.lb105.TabIndex = 2
        Me.lb105.Text = "ОКТМО"
        Me.lb105.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lb104
        '
        Me.lb104.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lb104.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lb104.Location = New System.Drawing.Point(96, 16)
        Me.lb104.Name = "lb104"
        Me.lb104.Size = New System.Drawing.Size(55, 24)
        Me.lb104.TabIndex = 1
        Me.lb104.Text = "КБК"
        Me.lb104.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lb101
        '
        Me.lb101.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lb101.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lb101.Location = New System.Drawing.Point(2, 16)
        Me.lb101.Name = "lb101"
        Me.lb101.Size = New System.Drawing.Size(55, 24)
        Me.lb101.TabIndex = 0
        Me.lb101.Text = "Статус составителя"
        Me.lb101.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'frNazn
        '
        Me.frNazn.Controls.Add(Me.Label2)
        Me.frNazn.Controls.Add(Me.tNazn)
        Me.frNazn.Controls.Add(Me.cmdErr)
        Me.frNazn.Controls.Add(Me.cmdNext)
        Me.frNazn.Controls.Add(Me.cmdPrev)
        Me.frNazn.Controls.Add(Me.lblSIGN)
        Me.frNazn.Controls.Add(Me.cmdDesign)
        Me.frNazn.Controls.Add(Me.lblDocStat)
        Me.frNazn.Controls.Add(Me.tDpolt)
        Me.frNazn.Controls.Add(Me.lbDpolt)
        Me.frNazn.Controls.Add(Me.lbPriority)
        Me.frNazn.Controls.Add(Me.tPriority)
        Me.frNazn.Controls.Add(Me.tStavkaNds)
        Me.frNazn.Controls.Add(Me.cNDS)
        Me.frNazn.Location = New System.Drawing.Point(3, 396)
        Me.frNazn.Name = "frNazn"
        Me.frNazn.Size = New System.Drawing.Size(782, 125)
        Me.frNazn.TabIndex = 7
        Me.frNazn.TabStop = False
        Me.frNazn.Text = "Назначение платежа"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(360, 15)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(19, 18)
        Me.Label2.TabIndex = 15
        Me.Label2.Text = "%"
        '
        'tNazn
        '
        Me.tNazn.Location = New System.Drawing.Point(9, 34)
        Me.tNazn.MaxLength = 210
        Me.tNazn.Multiline = True
        Me.tNazn.Name = "tNazn"
        Me.tNazn.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.tNazn.Size = New System.Drawing.Size(570, 45)
        Me.tNazn.TabIndex = 0
        '
        'cmdErr
        '
        Me.cmdErr.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdErr.Location = New System.Drawing.Point(683, 63)
        Me.cmdErr.Name = "cmdErr"
        Me.cmdErr.Size = New System.Drawing.Size(99, 42)
        Me.cmdErr.TabIndex = 14
        Me.cmdErr.Text = "Ошибки"
        Me.ToolTipP.SetToolTip(Me.cmdErr, "Показать описание ошибок")
        Me.cmdErr.UseVisualStyleBackColor = False
        '
        'cmdNext
        '
        Me.cmdNext.Enabled = False
        Me.cmdNext.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.cmdNext.Location = New System.Drawing.Point(732, 106)
        Me.cmdNext.Name = "cmdNext"
        Me.cmdNext.Size = New System.Drawing.Size(50, 18)
        Me.cmdNext.TabIndex = 9
        Me.cmdNext.Text = "==>>"
        Me.ToolTipP.SetToolTip(Me.cmdNext, "Следующий документ")
        Me.cmdNext.UseVisualStyleBackColor = True
        '
        'cmdPrev
        '
        Me.cmdPrev.Enabled = False
        Me.cmdPrev.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.cmdPrev.Location = New System.Drawing.Point(0, 106)
        Me.cmdPrev.Name = "cmdPrev"
        Me.cmdPrev.Size = New System.Drawing.Size(50, 18)
        Me.cmdPrev.TabIndex = 8
        Me.cmdPrev.Text = "<<=="
        Me.ToolTipP.SetToolTip(Me.cmdPrev, "Предыдующий документ")
        Me.cmdPrev.UseVisualStyleBackColor = True
        '
        'lblSIGN
        '
        Me.lblSIGN.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblSIGN.ForeColor = System.Drawing.Color.DarkMagenta
        Me.lblSIGN.Location = New System.Drawing.Point(114, 82)
        Me.lblSIGN.Name = "lblSIGN"
        Me.lblSIGN.Size = New System.Drawing.Size(662, 21)
        Me.lblSIGN.TabIndex = 9
        Me.lblSIGN.Text = "Подпись, поДпись, подпись, подпись, подпись, "
        Me.ToolTipP.SetToolTip(Me.lblSIGN, "Дополнительные ЭП документа")
        '
        'cmdDesign
        '
        Me.cmdDesign.Enabled = False
        Me.cmdDesign.Location = New System.Drawing.Point(9, 81)
        Me.cmdDesign.Name = "cmdDesign"
        Me.cmdDesign.Size = New System.Drawing.Size(102, 22)
        Me.cmdDesign.TabIndex = 4
        Me.cmdDesign.Text = "Снять подпись.."
        Me.ToolTipP.SetToolTip(Me.cmdDesign, "Удалить дополнительную ЭП документа")
        Me.cmdDesign.UseVisualStyleBackColor = True
        '
        'lblDocStat
        '
        Me.lblDocStat.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblDocStat.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lblDocStat.Location = New System.Drawing.Point(572, 63)
        Me.lblDocStat.Name = "lblDocStat"
        Me.lblDocStat.Size = New System.Drawing.Size(163, 22)
        Me.lblDocStat.TabIndex = 7
        Me.lblDocStat.Text = "Статус"
        Me.lblDocStat.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'tDpolt
        '
        Me.tDpolt.Location = New System.Drawing.Point(666, 40)
        Me.tDpolt.MaxLength = 10
        Me.tDpolt.Name = "tDpolt"
        Me.tDpolt.Size = New System.Drawing.Size(69, 20)
        Me.tDpolt.TabIndex = 2
        Me.tDpolt.Text = "27,07,2012"
        '
        'lbDpolt
        '
        Me.lbDpolt.AutoSize = True
        Me.lbDpolt.Location = New System.Drawing.Point(582, 40)
        Me.lbDpolt.Name = "lbDpolt"
        Me.lbDpolt.Size = New System.Drawing.Size(78, 13)
        Me.lbDpolt.TabIndex = 5
        Me.lbDpolt.Text = "Срок платежа"
        '
        'lbPriority
        '
        Me.lbPriority.AutoSize = True
        Me.lbPriority.Location = New System.Drawing.Point(541, 17)
        Me.lbPriority.Name = "lbPriority"
        Me.lbPriority.Size = New System.Drawing.Size(119, 13)
        Me.lbPriority.TabIndex = 4
        Me.lbPriority.Text = "Очередность платежа"
        '
        'tPriority
        '
        Me.tPriority.Location = New System.Drawing.Point(666, 14)
        Me.tPriority.MaxLength = 1
        Me.tPriority.Name = "tPriority"
        Me.tPriority.Size = New System.Drawing.Size(17, 20)
        Me.tPriority.TabIndex = 1
        Me.tPriority.Text = "5"
        Me.ToolTipP.SetToolTip(Me.tPriority, "Очередность должна быть в диапазоне 1-5")
        '
        'tStavkaNds
        '
        Me.tStavkaNds.Location = New System.Drawing.Point(334, 11)
        Me.tStavkaNds.MaxLength = 3
        Me.tStavkaNds.Name = "tStavkaNds"
        Me.tStavkaNds.Size = New System.Drawing.Size(27, 20)
        Me.tStavkaNds.TabIndex = 7
        Me.tStavkaNds.Text = "12%"
        Me.ToolTipP.SetToolTip(Me.tStavkaNds, "Ставка НДС")
        '
        'cNDS
        '
        Me.cNDS.Location = New System.Drawing.Point(192, 8)
        Me.cNDS.Name = "cNDS"
        Me.cNDS.Size = New System.Drawing.Size(133, 23)
        Me.cNDS.TabIndex = 3
        Me.cNDS.Text = "В том числе НДС..."
        Me.cNDS.UseVisualStyleBackColor = True
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'lb
        '
        Me.lb.AutoSize = True
        Me.lb.Location = New System.Drawing.Point(502, 35)
        Me.lb.Name = "lb"
        Me.lb.Size = New System.Drawing.Size(41, 13)
        Me.lb.TabIndex = 21
        Me.lb.Text = "Сумма"
        Me.lb.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'FrameKP
        '
        Me.FrameKP.Controls.Add(Me.tSimKP4)
        Me.FrameKP.Controls.Add(Me.tSimKP3)
        Me.FrameKP.Controls.Add(Me.tSimKP2)
        Me.FrameKP.Controls.Add(Me.tKP4)
        Me.FrameKP.Controls.Add(Me.tKP3)
        Me.FrameKP.Controls.Add(Me.tKP2)
        Me.FrameKP.Controls.Add(Me.tSimKP1)
        Me.FrameKP.Controls.Add(Me.tKP1)
        Me.FrameKP.Controls.Add(Me.lbk)
        Me.FrameKP.Controls.Add(Me.lbks)
        Me.FrameKP.Location = New System.Drawing.Point(40, 34)
        Me.FrameKP.Name = "FrameKP"
        Me.FrameKP.Size = New System.Drawing.Size(131, 144)
        Me.FrameKP.TabIndex = 22
        Me.FrameKP.TabStop = False
        Me.FrameKP.Text = "Касс. план"
        Me.FrameKP.Visible = False
        '
        'tSimKP4
        '
        Me.tSimKP4.Location = New System.Drawing.Point(89, 117)
        Me.tSimKP4.MaxLength = 2
        Me.tSimKP4.Name = "tSimKP4"
        Me.tSimKP4.Size = New System.Drawing.Size(35, 20)
        Me.tSimKP4.TabIndex = 7
        Me.tSimKP4.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'tSimKP3
        '
        Me.tSimKP3.Location = New System.Drawing.Point(89, 91)
        Me.tSimKP3.MaxLength = 2
        Me.tSimKP3.Name = "tSimKP3"
        Me.tSimKP3.Size = New System.Drawing.Size(35, 20)
        Me.tSimKP3.TabIndex = 5
        Me.tSimKP3.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'tSimKP2
        '
        Me.tSimKP2.Location = New System.Drawing.Point(89, 65)
        Me.tSimKP2.MaxLength = 2
        Me.tSimKP2.Name = "tSimKP2"
        Me.tSimKP2.Size = New System.Drawing.Size(35, 20)
        Me.tSimKP2.TabIndex = 3
        Me.tSimKP2.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'tKP4
        '
        Me.tKP4.Location = New System.Drawing.Point(6, 117)
        Me.tKP4.MaxLength = 10
        Me.tKP4.Name = "tKP4"
        Me.tKP4.Size = New System.Drawing.Size(77, 20)
        Me.tKP4.TabIndex = 6
        '
        'tKP3
        '
        Me.tKP3.Location = New System.Drawing.Point(6, 91)
        Me.tKP3.MaxLength = 10
        Me.tKP3.Name = "tKP3"
        Me.tKP3.Size = New System.Drawing.Size(77, 20)
        Me.tKP3.TabIndex = 4
        '
        'tKP2
        '
        Me.tKP2.Location = New System.Drawing.Point(6, 65)
        Me.tKP2.MaxLength = 10
        Me.tKP2.Name = "tKP2"
        Me.tKP2.Size = New System.Drawing.Size(77, 20)
        Me.tKP2.TabIndex = 2
        '
        'tSimKP1
        '
        Me.tSimKP1.Location = New System.Drawing.Point(89, 38)
        Me.tSimKP1.MaxLength = 2
        Me.tSimKP1.Name = "tSimKP1"
        Me.tSimKP1.Size = New System.Drawing.Size(35, 20)
        Me.tSimKP1.TabIndex = 1
        Me.tSimKP1.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'tKP1
        '
        Me.tKP1.Location = New System.Drawing.Point(6, 38)
        Me.tKP1.MaxLength = 10
        Me.tKP1.Name = "tKP1"
        Me.tKP1.Size = New System.Drawing.Size(77, 20)
        Me.tKP1.TabIndex = 0
        '
        'lbk
        '
        Me.lbk.AutoSize = True
        Me.lbk.Location = New System.Drawing.Point(80, 21)
        Me.lbk.Name = "lbk"
        Me.lbk.Size = New System.Drawing.Size(46, 13)
        Me.lbk.TabIndex = 1
        Me.lbk.Text = "Символ"
        '
        'lbks
        '
        Me.lbks.AutoSize = True
        Me.lbks.Location = New System.Drawing.Point(18, 21)
        Me.lbks.Name = "lbks"
        Me.lbks.Size = New System.Drawing.Size(41, 13)
        Me.lbks.TabIndex = 0
        Me.lbks.Text = "Сумма"
        '
        'lboxFind
        '
        Me.lboxFind.BackColor = System.Drawing.SystemColors.Info
        Me.lboxFind.FormattingEnabled = True
        Me.lboxFind.Location = New System.Drawing.Point(349, 47)
        Me.lboxFind.Name = "lboxFind"
        Me.lboxFind.ScrollAlwaysVisible = True
        Me.lboxFind.Size = New System.Drawing.Size(139, 121)
        Me.lboxFind.Sorted = True
        Me.lboxFind.TabIndex = 23
        Me.lboxFind.Visible = False
        '
        'frmPlatDoc
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(788, 520)
        Me.Controls.Add(Me.lboxFind)
        Me.Controls.Add(Me.FrameKP)
        Me.Controls.Add(Me.lb)
        Me.Controls.Add(Me.frNazn)
        Me.Controls.Add(Me.frNalog)
        Me.Controls.Add(Me.cmdSign)
        Me.Controls.Add(Me.cmdPrint)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.TSplatKop)
        Me.Controls.Add(Me.tSplatRub)
        Me.Controls.Add(Me.lblSplatStr)
        Me.Controls.Add(Me.lbPost)
        Me.Controls.Add(Me.cmbPochta)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.tDplat)
        Me.Controls.Add(Me.lbNumDoc)
        Me.Controls.Add(Me.tNplat)
        Me.Controls.Add(Me.cmbTdoc)
        Me.Controls.Add(Me.frBReceiver)
        Me.Controls.Add(Me.frBSender)
        Me.Controls.Add(Me.frReceiver)
        Me.Controls.Add(Me.frSender)
        Me.Controls.Add(Me.cmdOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPlatDoc"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.frSender.ResumeLayout(False)
        Me.frSender.PerformLayout()
        Me.frReceiver.ResumeLayout(False)
        Me.frReceiver.PerformLayout()
        Me.frBSender.ResumeLayout(False)
        Me.frBSender.PerformLayout()
        Me.frBReceiver.ResumeLayout(False)
        Me.frBReceiver.PerformLayout()
        Me.frNalog.ResumeLayout(False)
        Me.frNalog.PerformLayout()
        Me.frNazn.ResumeLayout(False)
        Me.frNazn.PerformLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FrameKP.ResumeLayout(False)
        Me.FrameKP.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
