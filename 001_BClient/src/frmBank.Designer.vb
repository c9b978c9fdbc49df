<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBank
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmBank))
        Me.lvBanks = New System.Windows.Forms.ListView()
        Me.bic = New System.Windows.Forms.ColumnHeader()
        Me.ks = New System.Windows.Forms.ColumnHeader()
        Me.bname = New System.Windows.Forms.ColumnHeader()
        Me.city = New System.Windows.Forms.ColumnHeader()
        Me.bmenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnu_sync = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnu_Delete = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnu_refresh = New System.Windows.Forms.ToolStripMenuItem()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.btnRequest = New System.Windows.Forms.Button()
        Me.txSearch = New System.Windows.Forms.TextBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnRequestAll = New System.Windows.Forms.Button()
        Me.btnExit = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.bmenu.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'lvBanks
        '
        Me.lvBanks.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvBanks.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.bic, Me.ks, Me.bname, Me.city})
        Me.lvBanks.ContextMenuStrip = Me.bmenu
        Me.lvBanks.FullRowSelect = True
        Me.lvBanks.HideSelection = False
        Me.lvBanks.Location = New System.Drawing.Point(3, 1)
        Me.lvBanks.Name = "lvBanks"
        Me.lvBanks.Size = New System.Drawing.Size(742, 321)
        Me.lvBanks.TabIndex = 2
        Me.lvBanks.UseCompatibleStateImageBehavior = False
        Me.lvBanks.View = System.Windows.Forms.View.Details
        '
        'bic
        '
        Me.bic.Text = "БИК"
        Me.bic.Width = 102
        '
        'ks
        '
        Me.ks.Text = "Корр.счет"
        Me.ks.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.ks.Width = 159
        '
        'bname
        '
        Me.bname.Text = "Наименование кредитного учреждения"
        Me.bname.Width = 309
        '
        'city
        '
        Me.city.Text = "Адрес"
        Me.city.Width = 168
        '
        'bmenu
        '
        Me.bmenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnu_sync, Me.ToolStripSeparator2, Me.mnu_Delete, Me.ToolStripSeparator1, Me.mnu_refresh})
        Me.bmenu.Name = "bmenu"
        Me.bmenu.Size = New System.Drawing.Size(196, 82)
        '
        'mnu_sync
        '
        Me.mnu_sync.Name = "mnu_sync"
        Me.mnu_sync.Size = New System.Drawing.Size(195, 22)
        Me.mnu_sync.Text = "Проверить реквизиты"
        Me.mnu_sync.ToolTipText = "Проверить данные по справочнику ЦБ РФ"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(192, 6)
        '
        'mnu_Delete
        '
        Me.mnu_Delete.Name = "mnu_Delete"
        Me.mnu_Delete.Size = New System.Drawing.Size(195, 22)
        Me.mnu_Delete.Text = "Удалить записи"
        Me.mnu_Delete.ToolTipText = "Удалить данные из базы данных"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(192, 6)
        '
        'mnu_refresh
        '
        Me.mnu_refresh.Name = "mnu_refresh"
        Me.mnu_refresh.ShortcutKeys = System.Windows.Forms.Keys.F5
        Me.mnu_refresh.Size = New System.Drawing.Size(195, 22)
        Me.mnu_refresh.Text = "Обновить список"
        Me.mnu_refresh.ToolTipText = "Принудительно заполнить данные из базы "
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.btnRequest)
        Me.GroupBox1.Controls.Add(Me.txSearch)
        Me.GroupBox1.ForeColor = System.Drawing.Color.DarkBlue
        Me.GroupBox1.Location = New System.Drawing.Point(3, 323)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(340, 54)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Поиск Банка по БИК"
        '
        'btnRequest
        '
        Me.btnRequest.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnRequest.Location = New System.Drawing.Point(174, 19)
        Me.btnRequest.Name = "btnRequest"
        Me.btnRequest.Size = New System.Drawing.Size(159, 29)
        Me.btnRequest.TabIndex = 1
        Me.btnRequest.Text = "Запросить данные о Банке"
        Me.ToolTip1.SetToolTip(Me.btnRequest, "Получить реквизиты Банка из справочника ЦБ РФ")
        Me.btnRequest.UseVisualStyleBackColor = True
        '
        'txSearch
        '
        Me.txSearch.Location = New System.Drawing.Point(6, 23)
        Me.txSearch.Name = "txSearch"
        Me.txSearch.Size = New System.Drawing.Size(162, 20)
        Me.txSearch.TabIndex = 0
        Me.ToolTip1.SetToolTip(Me.txSearch, "Поиск данных в текущем списке")
        '
        'btnRequestAll
        '
        Me.btnRequestAll.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnRequestAll.Location = New System.Drawing.Point(7, 19)
        Me.btnRequestAll.Name = "btnRequestAll"
        Me.btnRequestAll.Size = New System.Drawing.Size(230, 29)
        Me.btnRequestAll.TabIndex = 2
        Me.btnRequestAll.Text = "Обновить все банки"
        Me.ToolTip1.SetToolTip(Me.btnRequestAll, "Проверить соответствие локального справочника со справочником ЦБ РФ")
        Me.btnRequestAll.UseVisualStyleBackColor = True
        '
        'btnExit
        '
        Me.btnExit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnExit.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnExit.Location = New System.Drawing.Point(600, 342)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(120, 29)
        Me.btnExit.TabIndex = 2
        Me.btnExit.Text = "OK"
        Me.btnExit.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.Controls.Add(Me.btnRequestAll)
        Me.GroupBox2.ForeColor = System.Drawing.Color.DarkBlue
        Me.GroupBox2.Location = New System.Drawing.Point(342, 323)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(243, 54)
        Me.GroupBox2.TabIndex = 3
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Синхронизация со справочником ЦБ РФ"
        '
        'frmBank
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnExit
        Me.ClientSize = New System.Drawing.Size(747, 378)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.lvBanks)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.btnExit)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmBank"
        Me.Text = "frmBank"
        Me.bmenu.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lvBanks As System.Windows.Forms.ListView
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents txSearch As System.Windows.Forms.TextBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents btnRequest As System.Windows.Forms.Button
    Friend WithEvents bic As System.Windows.Forms.ColumnHeader
    Friend WithEvents ks As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents bname As System.Windows.Forms.ColumnHeader
    Friend WithEvents city As System.Windows.Forms.ColumnHeader
    Friend WithEvents btnExit As System.Windows.Forms.Button
    Friend WithEvents bmenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnu_Delete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_refresh As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnu_sync As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents btnRequestAll As System.Windows.Forms.Button
End Class
