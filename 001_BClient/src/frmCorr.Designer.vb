<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCorr
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCorr))
        Me.lvCorr = New System.Windows.Forms.ListView
        Me.rsch = New System.Windows.Forms.ColumnHeader
        Me.al = New System.Windows.Forms.ColumnHeader
        Me.cname = New System.Windows.Forms.ColumnHeader
        Me.inn = New System.Windows.Forms.ColumnHeader
        Me.kpp = New System.Windows.Forms.ColumnHeader
        Me.idbank = New System.Windows.Forms.ColumnHeader
        Me.bmenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnu_alias = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.mnu_Delete = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.mnu_load = New System.Windows.Forms.ToolStripMenuItem
        Me.mnu_save = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.lbBank = New System.Windows.Forms.Label
        Me.txSearch = New System.Windows.Forms.TextBox
        Me.txtAlias = New System.Windows.Forms.TextBox
        Me.chFind = New System.Windows.Forms.CheckBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.btnExit = New System.Windows.Forms.Button
        Me.bmenu.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'lvCorr
        '
        Me.lvCorr.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lvCorr.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.rsch, Me.al, Me.cname, Me.inn, Me.kpp, Me.idbank})
        Me.lvCorr.ContextMenuStrip = Me.bmenu
        Me.lvCorr.FullRowSelect = True
        Me.lvCorr.HideSelection = False
        Me.lvCorr.Location = New System.Drawing.Point(0, 1)
        Me.lvCorr.Name = "lvCorr"
        Me.lvCorr.Size = New System.Drawing.Size(748, 365)
        Me.lvCorr.TabIndex = 2
        Me.lvCorr.UseCompatibleStateImageBehavior = False
        Me.lvCorr.View = System.Windows.Forms.View.Details
        '
        'rsch
        '
        Me.rsch.Text = "Расчетный счет"
        Me.rsch.Width = 141
        '
        'al
        '
        Me.al.Text = "Алиас"
        Me.al.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.al.Width = 80
        '
        'cname
        '
        Me.cname.Text = "Наименование контрагента"
        Me.cname.Width = 309
        '
        'inn
        '
        Me.inn.Text = "ИНН"
        Me.inn.Width = 88
        '
        'kpp
        '
        Me.kpp.Text = "КПП"
        Me.kpp.Width = 100
        '
        'idbank
        '
        Me.idbank.Text = "Банк"
        '
        'bmenu
        '
        Me.bmenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnu_alias, Me.ToolStripSeparator2, Me.mnu_Delete, Me.ToolStripSeparator1, Me.mnu_load, Me.mnu_save})
        Me.bmenu.Name = "bmenu"
        Me.bmenu.Size = New System.Drawing.Size(155, 126)
        '
        'mnu_alias
        '
        Me.mnu_alias.Name = "mnu_alias"
        Me.mnu_alias.Size = New System.Drawing.Size(154, 22)
        Me.mnu_alias.Text = "Задать алиас"
        Me.mnu_alias.ToolTipText = "Короткое название"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(151, 6)
        '
        'mnu_Delete
        '
        Me.mnu_Delete.Name = "mnu_Delete"
        Me.mnu_Delete.Size = New System.Drawing.Size(154, 22)
        Me.mnu_Delete.Text = "Удалить"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(151, 6)
        '
        'mnu_load
        '
        Me.mnu_load.Name = "mnu_load"
        Me.mnu_load.Size = New System.Drawing.Size(154, 22)
        Me.mnu_load.Text = "Зарузка.."
        Me.mnu_load.ToolTipText = "Заполнить список данными из текстового файла"
        '
        'mnu_save
        '
        Me.mnu_save.Name = "mnu_save"
        Me.mnu_save.Size = New System.Drawing.Size(154, 22)
        Me.mnu_save.Text = "Выгрузка.."
        Me.mnu_save.ToolTipText = "Сохранить данные в текстовом файле "
        '
        'ToolTip1
        '
        Me.ToolTip1.IsBalloon = True
        '
        'lbBank
        '
        Me.lbBank.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lbBank.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbBank.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.lbBank.Location = New System.Drawing.Point(0, 369)
        Me.lbBank.Name = "lbBank"
        Me.lbBank.Size = New System.Drawing.Size(747, 30)
        Me.lbBank.TabIndex = 4
        Me.lbBank.Text = "Label1"
        Me.ToolTip1.SetToolTip(Me.lbBank, "Информация о Банке")
        '
        'txSearch
        '
        Me.txSearch.ForeColor = System.Drawing.Color.DarkBlue
        Me.txSearch.Location = New System.Drawing.Point(6, 19)
        Me.txSearch.Name = "txSearch"
        Me.txSearch.Size = New System.Drawing.Size(394, 20)
        Me.txSearch.TabIndex = 0
        Me.ToolTip1.SetToolTip(Me.txSearch, "Поиск данных в текущем списке")
        '
        'txtAlias
        '
        Me.txtAlias.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtAlias.Location = New System.Drawing.Point(627, 412)
        Me.txtAlias.Name = "txtAlias"
        Me.txtAlias.Size = New System.Drawing.Size(114, 20)
        Me.txtAlias.TabIndex = 7
        Me.ToolTip1.SetToolTip(Me.txtAlias, "Для сохранения нажмите ENTER")
        Me.txtAlias.Visible = False
        Me.txtAlias.WordWrap = False
        '
        'chFind
        '
        Me.chFind.AutoSize = True
        Me.chFind.Location = New System.Drawing.Point(13, 49)
        Me.chFind.Name = "chFind"
        Me.chFind.Size = New System.Drawing.Size(297, 17)
        Me.chFind.TabIndex = 1
        Me.chFind.Text = "фильтр по подстроке в наименовании или ИНН, КПП"
        Me.ToolTip1.SetToolTip(Me.chFind, "если добавить префикс  / - поиск по КПП,  если добавить суффикс / - поиск по ИНН")
        Me.chFind.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.chFind)
        Me.GroupBox1.Controls.Add(Me.txSearch)
        Me.GroupBox1.Location = New System.Drawing.Point(0, 402)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(406, 84)
        Me.GroupBox1.TabIndex = 5
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Поиск контрагента"
        '
        'btnExit
        '
        Me.btnExit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnExit.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnExit.Location = New System.Drawing.Point(627, 447)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(120, 29)
        Me.btnExit.TabIndex = 6
        Me.btnExit.Text = "Закрыть"
        Me.btnExit.UseVisualStyleBackColor = True
        '
        'frmCorr
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnExit
        Me.ClientSize = New System.Drawing.Size(760, 488)
        Me.Controls.Add(Me.lvCorr)
        Me.Controls.Add(Me.txtAlias)
        Me.Controls.Add(Me.btnExit)
        Me.Controls.Add(Me.lbBank)
        Me.Controls.Add(Me.GroupBox1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmCorr"
        Me.Text = "frmCorr"
        Me.bmenu.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lvCorr As System.Windows.Forms.ListView
    Friend WithEvents rsch As System.Windows.Forms.ColumnHeader
    Friend WithEvents al As System.Windows.Forms.ColumnHeader
    Friend WithEvents cname As System.Windows.Forms.ColumnHeader
    Friend WithEvents inn As System.Windows.Forms.ColumnHeader
    Friend WithEvents kpp As System.Windows.Forms.ColumnHeader
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents bmenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnu_Delete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_load As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnu_save As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lbBank As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents txSearch As System.Windows.Forms.TextBox
    Friend WithEvents btnExit As System.Windows.Forms.Button
    Friend WithEvents chFind As System.Windows.Forms.CheckBox
    Friend WithEvents idbank As System.Windows.Forms.ColumnHeader
    Friend WithEvents mnu_alias As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents txtAlias As System.Windows.Forms.TextBox
End Class
