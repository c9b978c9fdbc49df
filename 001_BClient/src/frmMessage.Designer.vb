<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMessage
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMessage))
        Me.lb4 = New System.Windows.Forms.Label
        Me.lb3 = New System.Windows.Forms.Label
        Me.lb2 = New System.Windows.Forms.Label
        Me.lb1 = New System.Windows.Forms.Label
        Me.lb = New System.Windows.Forms.Label
        Me.cmbMessageTypes = New System.Windows.Forms.ComboBox
        Me.txt1 = New System.Windows.Forms.TextBox
        Me.txt2 = New System.Windows.Forms.TextBox
        Me.txt3 = New System.Windows.Forms.TextBox
        Me.txt4 = New System.Windows.Forms.TextBox
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.cmdFile = New System.Windows.Forms.Button
        Me.lblInfo = New System.Windows.Forms.Label
        Me.CmdPrint = New System.Windows.Forms.Button
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.txtResult = New System.Windows.Forms.TextBox
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdCalendar1 = New System.Windows.Forms.Button
        Me.cmdCalendar2 = New System.Windows.Forms.Button
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.Panel1.SuspendLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lb4
        '
        Me.lb4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lb4.Location = New System.Drawing.Point(12, 114)
        Me.lb4.Name = "lb4"
        Me.lb4.Size = New System.Drawing.Size(202, 20)
        Me.lb4.TabIndex = 9
        Me.lb4.Text = "4"
        Me.lb4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lb4.Visible = False
        '
        'lb3
        '
        Me.lb3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lb3.Location = New System.Drawing.Point(12, 92)
        Me.lb3.Name = "lb3"
        Me.lb3.Size = New System.Drawing.Size(202, 20)
        Me.lb3.TabIndex = 10
        Me.lb3.Text = "3"
        Me.lb3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lb3.Visible = False
        '
        'lb2
        '
        Me.lb2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lb2.Location = New System.Drawing.Point(12, 70)
        Me.lb2.Name = "lb2"
        Me.lb2.Size = New System.Drawing.Size(202, 20)
        Me.lb2.TabIndex = 11
        Me.lb2.Text = "2"
        Me.lb2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lb2.Visible = False
        '
        'lb1
        '
        Me.lb1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lb1.Location = New System.Drawing.Point(12, 48)
        Me.lb1.Name = "lb1"
        Me.lb1.Size = New System.Drawing.Size(202, 20)
        Me.lb1.TabIndex = 12
        Me.lb1.Text = "1"
        Me.lb1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lb1.Visible = False
        '
        'lb
        '
        Me.lb.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lb.Location = New System.Drawing.Point(12, 5)
        Me.lb.Name = "lb"
        Me.lb.Size = New System.Drawing.Size(202, 27)
        Me.lb.TabIndex = 13
        Me.lb.Text = "Тип сообщения"
        Me.lb.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cmbMessageTypes
        '
        Me.cmbMessageTypes.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbMessageTypes.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbMessageTypes.FormattingEnabled = True
        Me.cmbMessageTypes.Location = New System.Drawing.Point(220, 9)
        Me.cmbMessageTypes.Name = "cmbMessageTypes"
        Me.cmbMessageTypes.Size = New System.Drawing.Size(210, 21)
        Me.cmbMessageTypes.TabIndex = 14
        '
        'txt1
        '
        Me.txt1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txt1.Location = New System.Drawing.Point(220, 48)
        Me.txt1.Name = "txt1"
        Me.txt1.Size = New System.Drawing.Size(210, 20)
        Me.txt1.TabIndex = 15
        Me.txt1.Visible = False
        Me.txt1.WordWrap = False
        '
        'txt2
        '
        Me.txt2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txt2.Location = New System.Drawing.Point(220, 70)
        Me.txt2.Name = "txt2"
        Me.txt2.Size = New System.Drawing.Size(210, 20)
        Me.txt2.TabIndex = 16
        Me.txt2.Visible = False
        Me.txt2.WordWrap = False
        '
        'txt3
        '
        Me.txt3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txt3.Location = New System.Drawing.Point(220, 92)
        Me.txt3.Name = "txt3"
        Me.txt3.Size = New System.Drawing.Size(210, 20)
        Me.txt3.TabIndex = 17
        Me.txt3.Visible = False
        Me.txt3.WordWrap = False
        '
        'txt4
        '
        Me.txt4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txt4.Location = New System.Drawing.Point(220, 114)
        Me.txt4.Name = "txt4"
        Me.txt4.Size = New System.Drawing.Size(210, 20)
        Me.txt4.TabIndex = 18
        Me.txt4.Visible = False
        Me.txt4.WordWrap = False
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.Controls.Add(Me.cmdFile)
        Me.Panel1.Controls.Add(Me.lblInfo)
        Me.Panel1.Controls.Add(Me.CmdPrint)
        Me.Panel1.Controls.Add(Me.cmdOK)
        Me.Panel1.Controls.Add(Me.cmdCancel)
        Me.Panel1.Controls.Add(Me.txtResult)
        Me.Panel1.Location = New System.Drawing.Point(15, 137)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(448, 196)
        Me.Panel1.TabIndex = 27
        '
        'cmdFile
        '
        Me.cmdFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdFile.Location = New System.Drawing.Point(6, 146)
        Me.cmdFile.Name = "cmdFile"
        Me.cmdFile.Size = New System.Drawing.Size(100, 24)
        Me.cmdFile.TabIndex = 30
        Me.cmdFile.Text = "+Файл"
        Me.ToolTip1.SetToolTip(Me.cmdFile, "Прикрепить файл к сообщению")
        Me.cmdFile.UseVisualStyleBackColor = True
        Me.cmdFile.Visible = False
        '
        'lblInfo
        '
        Me.lblInfo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblInfo.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblInfo.ForeColor = System.Drawing.Color.Navy
        Me.lblInfo.Location = New System.Drawing.Point(3, 173)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(436, 23)
        Me.lblInfo.TabIndex = 29
        Me.lblInfo.Text = "info"
        Me.lblInfo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'CmdPrint
        '
        Me.CmdPrint.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CmdPrint.Location = New System.Drawing.Point(112, 146)
        Me.CmdPrint.Name = "CmdPrint"
        Me.CmdPrint.Size = New System.Drawing.Size(100, 24)
        Me.CmdPrint.TabIndex = 28
        Me.CmdPrint.Text = "Печать"
        Me.CmdPrint.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.Enabled = False
        Me.cmdOK.Location = New System.Drawing.Point(223, 146)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(100, 24)
        Me.cmdOK.TabIndex = 27
        Me.cmdOK.Text = "Сохранить"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(329, 146)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(100, 24)
        Me.cmdCancel.TabIndex = 26
        Me.cmdCancel.Text = "Отмена"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'txtResult
        '
        Me.txtResult.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtResult.Location = New System.Drawing.Point(3, 3)
        Me.txtResult.Multiline = True
        Me.txtResult.Name = "txtResult"
        Me.txtResult.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtResult.Size = New System.Drawing.Size(436, 137)
        Me.txtResult.TabIndex = 21
        Me.txtResult.Visible = False
        '
        'ToolTip1
        '
        Me.ToolTip1.IsBalloon = True
        Me.ToolTip1.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info
        '
        'cmdCalendar1
        '
        Me.cmdCalendar1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCalendar1.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdCalendar1.Image = My.Resources.Resources.calendar
        Me.cmdCalendar1.Location = New System.Drawing.Point(436, 46)
        Me.cmdCalendar1.Name = "cmdCalendar1"
        Me.cmdCalendar1.Size = New System.Drawing.Size(25, 25)
        Me.cmdCalendar1.TabIndex = 28
        Me.ToolTip1.SetToolTip(Me.cmdCalendar1, "Календарь")
        Me.cmdCalendar1.UseVisualStyleBackColor = False
        Me.cmdCalendar1.Visible = False
        '
        'cmdCalendar2
        '
        Me.cmdCalendar2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCalendar2.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdCalendar2.Image = My.Resources.Resources.calendar
        Me.cmdCalendar2.Location = New System.Drawing.Point(436, 70)
        Me.cmdCalendar2.Name = "cmdCalendar2"
        Me.cmdCalendar2.Size = New System.Drawing.Size(25, 25)
        Me.cmdCalendar2.TabIndex = 29
        Me.ToolTip1.SetToolTip(Me.cmdCalendar2, "Календарь")
        Me.cmdCalendar2.UseVisualStyleBackColor = False
        Me.cmdCalendar2.Visible = False
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'frmMessage
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(463, 333)
        Me.Controls.Add(Me.txt4)
        Me.Controls.Add(Me.cmdCalendar2)
        Me.Controls.Add(Me.cmdCalendar1)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.cmbMessageTypes)
        Me.Controls.Add(Me.txt3)
        Me.Controls.Add(Me.txt2)
        Me.Controls.Add(Me.txt1)
        Me.Controls.Add(Me.lb)
        Me.Controls.Add(Me.lb1)
        Me.Controls.Add(Me.lb2)
        Me.Controls.Add(Me.lb3)
        Me.Controls.Add(Me.lb4)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "frmMessage"
        Me.Text = "frmMessage"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lb4 As System.Windows.Forms.Label
    Friend WithEvents lb3 As System.Windows.Forms.Label
    Friend WithEvents lb2 As System.Windows.Forms.Label
    Friend WithEvents lb1 As System.Windows.Forms.Label
    Friend WithEvents lb As System.Windows.Forms.Label
    Friend WithEvents cmbMessageTypes As System.Windows.Forms.ComboBox
    Friend WithEvents txt1 As System.Windows.Forms.TextBox
    Friend WithEvents txt2 As System.Windows.Forms.TextBox
    Friend WithEvents txt3 As System.Windows.Forms.TextBox
    Friend WithEvents txt4 As System.Windows.Forms.TextBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents txtResult As System.Windows.Forms.TextBox
    Friend WithEvents CmdPrint As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents lblInfo As System.Windows.Forms.Label
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents cmdCalendar1 As System.Windows.Forms.Button
    Friend WithEvents cmdCalendar2 As System.Windows.Forms.Button
    Friend WithEvents cmdFile As System.Windows.Forms.Button
End Class
