<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmExportTo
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
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.chkExcel7 = New System.Windows.Forms.CheckBox
        Me.chkCSV = New System.Windows.Forms.CheckBox
        Me.chkOOC = New System.Windows.Forms.CheckBox
        Me.chkExcel = New System.Windows.Forms.CheckBox
        Me.btnOK = New System.Windows.Forms.Button
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.chkExcel7)
        Me.GroupBox1.Controls.Add(Me.chkCSV)
        Me.GroupBox1.Controls.Add(Me.chkOOC)
        Me.GroupBox1.Controls.Add(Me.chkExcel)
        Me.GroupBox1.ForeColor = System.Drawing.Color.DarkBlue
        Me.GroupBox1.Location = New System.Drawing.Point(1, -1)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(164, 164)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Выбор формата данных"
        '
        'chkExcel7
        '
        Me.chkExcel7.AutoSize = True
        Me.chkExcel7.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkExcel7.Location = New System.Drawing.Point(25, 61)
        Me.chkExcel7.Name = "chkExcel7"
        Me.chkExcel7.Size = New System.Drawing.Size(121, 17)
        Me.chkExcel7.TabIndex = 3
        Me.chkExcel7.Text = "Excel 2007 формат"
        Me.chkExcel7.UseVisualStyleBackColor = True
        '
        'chkCSV
        '
        Me.chkCSV.AutoSize = True
        Me.chkCSV.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkCSV.Location = New System.Drawing.Point(25, 127)
        Me.chkCSV.Name = "chkCSV"
        Me.chkCSV.Size = New System.Drawing.Size(89, 17)
        Me.chkCSV.TabIndex = 2
        Me.chkCSV.Text = "CSV формат"
        Me.chkCSV.UseVisualStyleBackColor = True
        '
        'chkOOC
        '
        Me.chkOOC.AutoSize = True
        Me.chkOOC.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkOOC.Location = New System.Drawing.Point(25, 93)
        Me.chkOOC.Name = "chkOOC"
        Me.chkOOC.Size = New System.Drawing.Size(104, 17)
        Me.chkOOC.TabIndex = 1
        Me.chkOOC.Text = "OpenOffice Calc"
        Me.chkOOC.UseVisualStyleBackColor = True
        '
        'chkExcel
        '
        Me.chkExcel.AutoSize = True
        Me.chkExcel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkExcel.Location = New System.Drawing.Point(25, 29)
        Me.chkExcel.Name = "chkExcel"
        Me.chkExcel.Size = New System.Drawing.Size(125, 17)
        Me.chkExcel.TabIndex = 0
        Me.chkExcel.Text = "XML (Excel) формат"
        Me.chkExcel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(37, 169)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(94, 22)
        Me.btnOK.TabIndex = 1
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'frmExportTo
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(169, 196)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmExportTo"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents chkExcel As System.Windows.Forms.CheckBox
    Friend WithEvents chkCSV As System.Windows.Forms.CheckBox
    Friend WithEvents chkOOC As System.Windows.Forms.CheckBox
    Friend WithEvents chkExcel7 As System.Windows.Forms.CheckBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
End Class
