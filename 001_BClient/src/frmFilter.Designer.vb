<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFilter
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmFilter))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.txtFStringName = New System.Windows.Forms.TextBox
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdFilter = New System.Windows.Forms.Button
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.lb1 = New System.Windows.Forms.Label
        Me.chkA = New System.Windows.Forms.CheckBox
        Me.chkB = New System.Windows.Forms.CheckBox
        Me.lb3 = New System.Windows.Forms.Label
        Me.txNazn = New System.Windows.Forms.TextBox
        Me.chkDate = New System.Windows.Forms.CheckBox
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtFStringName
        '
        Me.txtFStringName.Location = New System.Drawing.Point(7, 77)
        Me.txtFStringName.Name = "txtFStringName"
        Me.txtFStringName.Size = New System.Drawing.Size(340, 20)
        Me.txtFStringName.TabIndex = 0
        Me.ToolTip1.SetToolTip(Me.txtFStringName, "Подстрока в наименовании плательщика и/или получателя")
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(243, 187)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(104, 28)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "&Отмена"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdFilter
        '
        Me.cmdFilter.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdFilter.Location = New System.Drawing.Point(114, 187)
        Me.cmdFilter.Name = "cmdFilter"
        Me.cmdFilter.Size = New System.Drawing.Size(103, 28)
        Me.cmdFilter.TabIndex = 1
        Me.cmdFilter.Text = "&Искать"
        Me.cmdFilter.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.lb1)
        Me.GroupBox1.Controls.Add(Me.chkA)
        Me.GroupBox1.Controls.Add(Me.chkB)
        Me.GroupBox1.Controls.Add(Me.txtFStringName)
        Me.GroupBox1.Controls.Add(Me.lb3)
        Me.GroupBox1.Controls.Add(Me.txNazn)
        Me.GroupBox1.Controls.Add(Me.chkDate)
        Me.GroupBox1.ForeColor = System.Drawing.Color.DarkBlue
        Me.GroupBox1.Location = New System.Drawing.Point(5, 10)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(358, 170)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "По заданным условиям фильтра будет произведен поиск документов выбранного клиента" & _
            " по всей базе данных"
        '
        'lb1
        '
        Me.lb1.AutoSize = True
        Me.lb1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lb1.Location = New System.Drawing.Point(7, 54)
        Me.lb1.Name = "lb1"
        Me.lb1.Size = New System.Drawing.Size(151, 13)
        Me.lb1.TabIndex = 8
        Me.lb1.Text = "Подстрока в наименовании:"
        '
        'chkA
        '
        Me.chkA.AutoSize = True
        Me.chkA.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkA.Location = New System.Drawing.Point(164, 54)
        Me.chkA.Name = "chkA"
        Me.chkA.Size = New System.Drawing.Size(94, 17)
        Me.chkA.TabIndex = 2
        Me.chkA.Text = "пл&ательщика"
        Me.chkA.UseVisualStyleBackColor = True
        '
        'chkB
        '
        Me.chkB.AutoSize = True
        Me.chkB.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkB.Location = New System.Drawing.Point(264, 54)
        Me.chkB.Name = "chkB"
        Me.chkB.Size = New System.Drawing.Size(83, 17)
        Me.chkB.TabIndex = 3
        Me.chkB.Text = "п&олучателя"
        Me.chkB.UseVisualStyleBackColor = True
        '
        'lb3
        '
        Me.lb3.AutoSize = True
        Me.lb3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lb3.Location = New System.Drawing.Point(7, 100)
        Me.lb3.Name = "lb3"
        Me.lb3.Size = New System.Drawing.Size(182, 13)
        Me.lb3.TabIndex = 12
        Me.lb3.Text = "Подстрока в &назначении платежа:"
        '
        'txNazn
        '
        Me.txNazn.Location = New System.Drawing.Point(7, 116)
        Me.txNazn.Name = "txNazn"
        Me.txNazn.Size = New System.Drawing.Size(340, 20)
        Me.txNazn.TabIndex = 1
        '
        'chkDate
        '
        Me.chkDate.AutoSize = True
        Me.chkDate.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkDate.Location = New System.Drawing.Point(7, 142)
        Me.chkDate.Name = "chkDate"
        Me.chkDate.Size = New System.Drawing.Size(194, 17)
        Me.chkDate.TabIndex = 4
        Me.chkDate.Text = "поиск в заданном интервале дат"
        Me.chkDate.UseVisualStyleBackColor = True
        '
        'frmFilter
        '
        Me.AcceptButton = Me.cmdFilter
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(365, 221)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.cmdFilter)
        Me.Controls.Add(Me.cmdCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmFilter"
        Me.Text = "Задайте параметры фильтра"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdFilter As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents lb1 As System.Windows.Forms.Label
    Friend WithEvents chkA As System.Windows.Forms.CheckBox
    Friend WithEvents chkB As System.Windows.Forms.CheckBox
    Friend WithEvents txtFStringName As System.Windows.Forms.TextBox
    Friend WithEvents lb3 As System.Windows.Forms.Label
    Friend WithEvents txNazn As System.Windows.Forms.TextBox
    Friend WithEvents chkDate As System.Windows.Forms.CheckBox
End Class
