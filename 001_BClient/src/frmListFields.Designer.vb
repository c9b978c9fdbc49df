<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmListFields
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
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.optAlign3 = New System.Windows.Forms.RadioButton
        Me.optAlign2 = New System.Windows.Forms.RadioButton
        Me.optAlign1 = New System.Windows.Forms.RadioButton
        Me.chkSelected = New System.Windows.Forms.CheckBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtWidth = New System.Windows.Forms.TextBox
        Me.Lb1 = New System.Windows.Forms.Label
        Me.GroupName = New System.Windows.Forms.CheckedListBox
        Me.btnUp = New System.Windows.Forms.Button
        Me.btnDown = New System.Windows.Forms.Button
        Me.btnSelectAll = New System.Windows.Forms.Button
        Me.btnUnSelectAll = New System.Windows.Forms.Button
        Me.btnGroup = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnReset = New System.Windows.Forms.Button
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.GroupBox2)
        Me.GroupBox1.Controls.Add(Me.chkSelected)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.txtWidth)
        Me.GroupBox1.Location = New System.Drawing.Point(215, 41)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(116, 158)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Колонка: "
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.optAlign3)
        Me.GroupBox2.Controls.Add(Me.optAlign2)
        Me.GroupBox2.Controls.Add(Me.optAlign1)
        Me.GroupBox2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.GroupBox2.Location = New System.Drawing.Point(6, 68)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(107, 86)
        Me.GroupBox2.TabIndex = 6
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Выравнивать:"
        '
        'optAlign3
        '
        Me.optAlign3.AutoSize = True
        Me.optAlign3.Location = New System.Drawing.Point(6, 65)
        Me.optAlign3.Name = "optAlign3"
        Me.optAlign3.Size = New System.Drawing.Size(61, 17)
        Me.optAlign3.TabIndex = 7
        Me.optAlign3.TabStop = True
        Me.optAlign3.Text = "вправо"
        Me.optAlign3.UseVisualStyleBackColor = True
        '
        'optAlign2
        '
        Me.optAlign2.AutoSize = True
        Me.optAlign2.Location = New System.Drawing.Point(6, 42)
        Me.optAlign2.Name = "optAlign2"
        Me.optAlign2.Size = New System.Drawing.Size(74, 17)
        Me.optAlign2.TabIndex = 6
        Me.optAlign2.TabStop = True
        Me.optAlign2.Text = "по центру"
        Me.optAlign2.UseVisualStyleBackColor = True
        '
        'optAlign1
        '
        Me.optAlign1.AutoSize = True
        Me.optAlign1.Location = New System.Drawing.Point(6, 19)
        Me.optAlign1.Name = "optAlign1"
        Me.optAlign1.Size = New System.Drawing.Size(55, 17)
        Me.optAlign1.TabIndex = 5
        Me.optAlign1.TabStop = True
        Me.optAlign1.Text = "влево"
        Me.optAlign1.UseVisualStyleBackColor = True
        '
        'chkSelected
        '
        Me.chkSelected.AutoSize = True
        Me.chkSelected.Location = New System.Drawing.Point(6, 45)
        Me.chkSelected.Name = "chkSelected"
        Me.chkSelected.Size = New System.Drawing.Size(87, 17)
        Me.chkSelected.TabIndex = 2
        Me.chkSelected.Text = "показывать"
        Me.chkSelected.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(58, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(50, 27)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "ширина пикс."
        '
        'txtWidth
        '
        Me.txtWidth.Location = New System.Drawing.Point(6, 19)
        Me.txtWidth.MaxLength = 4
        Me.txtWidth.Name = "txtWidth"
        Me.txtWidth.ShortcutsEnabled = False
        Me.txtWidth.Size = New System.Drawing.Size(46, 20)
        Me.txtWidth.TabIndex = 1
        Me.txtWidth.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtWidth.WordWrap = False
        '
        'Lb1
        '
        Me.Lb1.AutoEllipsis = True
        Me.Lb1.Location = New System.Drawing.Point(0, -1)
        Me.Lb1.Name = "Lb1"
        Me.Lb1.Size = New System.Drawing.Size(270, 39)
        Me.Lb1.TabIndex = 1
        Me.Lb1.Text = "В списке будут показаны только помеченные Вами колонки, порядок колонок Вы можете" & _
            " изменить кнопками <Левее>/<Правее>."
        '
        'GroupName
        '
        Me.GroupName.FormattingEnabled = True
        Me.GroupName.Items.AddRange(New Object() {"AAAAAAA"})
        Me.GroupName.Location = New System.Drawing.Point(3, 41)
        Me.GroupName.Name = "GroupName"
        Me.GroupName.Size = New System.Drawing.Size(206, 319)
        Me.GroupName.TabIndex = 0
        '
        'btnUp
        '
        Me.btnUp.Location = New System.Drawing.Point(215, 205)
        Me.btnUp.Name = "btnUp"
        Me.btnUp.Size = New System.Drawing.Size(55, 23)
        Me.btnUp.TabIndex = 4
        Me.btnUp.Text = "Левее"
        Me.btnUp.UseVisualStyleBackColor = True
        '
        'btnDown
        '
        Me.btnDown.Location = New System.Drawing.Point(276, 205)
        Me.btnDown.Name = "btnDown"
        Me.btnDown.Size = New System.Drawing.Size(55, 23)
        Me.btnDown.TabIndex = 5
        Me.btnDown.Text = "Правее"
        Me.btnDown.UseVisualStyleBackColor = True
        '
        'btnSelectAll
        '
        Me.btnSelectAll.Location = New System.Drawing.Point(215, 234)
        Me.btnSelectAll.Name = "btnSelectAll"
        Me.btnSelectAll.Size = New System.Drawing.Size(116, 25)
        Me.btnSelectAll.TabIndex = 6
        Me.btnSelectAll.Text = "Показать все"
        Me.btnSelectAll.UseVisualStyleBackColor = True
        '
        'btnUnSelectAll
        '
        Me.btnUnSelectAll.Location = New System.Drawing.Point(215, 265)
        Me.btnUnSelectAll.Name = "btnUnSelectAll"
        Me.btnUnSelectAll.Size = New System.Drawing.Size(116, 25)
        Me.btnUnSelectAll.TabIndex = 7
        Me.btnUnSelectAll.Text = "Скрыть все"
        Me.btnUnSelectAll.UseVisualStyleBackColor = True
        '
        'btnGroup
        '
        Me.btnGroup.Location = New System.Drawing.Point(215, 296)
        Me.btnGroup.Name = "btnGroup"
        Me.btnGroup.Size = New System.Drawing.Size(116, 24)
        Me.btnGroup.TabIndex = 8
        Me.btnGroup.Text = "Сохранить"
        Me.btnGroup.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(215, 327)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(116, 24)
        Me.btnCancel.TabIndex = 9
        Me.btnCancel.Text = "Отменить"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnReset
        '
        Me.btnReset.AutoSize = True
        Me.btnReset.BackColor = System.Drawing.SystemColors.ButtonHighlight
        Me.btnReset.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnReset.Location = New System.Drawing.Point(276, 18)
        Me.btnReset.Name = "btnReset"
        Me.btnReset.Size = New System.Drawing.Size(54, 25)
        Me.btnReset.TabIndex = 10
        Me.btnReset.Text = "Сброс"
        Me.ToolTip1.SetToolTip(Me.btnReset, "Установить в первоначальные размеры")
        Me.btnReset.UseVisualStyleBackColor = False
        '
        'frmListFields
        '
        Me.AcceptButton = Me.btnGroup
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(332, 363)
        Me.Controls.Add(Me.btnReset)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnGroup)
        Me.Controls.Add(Me.btnUnSelectAll)
        Me.Controls.Add(Me.btnSelectAll)
        Me.Controls.Add(Me.btnDown)
        Me.Controls.Add(Me.btnUp)
        Me.Controls.Add(Me.GroupName)
        Me.Controls.Add(Me.Lb1)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmListFields"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Колонки"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Lb1 As System.Windows.Forms.Label
    Friend WithEvents txtWidth As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents chkSelected As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents optAlign2 As System.Windows.Forms.RadioButton
    Friend WithEvents optAlign1 As System.Windows.Forms.RadioButton
    Friend WithEvents GroupName As System.Windows.Forms.CheckedListBox
    Friend WithEvents optAlign3 As System.Windows.Forms.RadioButton
    Friend WithEvents btnUp As System.Windows.Forms.Button
    Friend WithEvents btnDown As System.Windows.Forms.Button
    Friend WithEvents btnSelectAll As System.Windows.Forms.Button
    Friend WithEvents btnUnSelectAll As System.Windows.Forms.Button
    Friend WithEvents btnGroup As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnReset As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
End Class
