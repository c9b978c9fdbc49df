<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.Button1 = New System.Windows.Forms.Button()
        Me.IPTimer = New System.Windows.Forms.Timer(Me.components)
        Me.dboxLog = New System.Windows.Forms.GroupBox()
        Me.txProtocol = New System.Windows.Forms.TextBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.btnUp = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.grb3 = New System.Windows.Forms.GroupBox()
        Me.lbPausa = New System.Windows.Forms.Label()
        Me.lb2 = New System.Windows.Forms.Label()
        Me.lbSeans = New System.Windows.Forms.Label()
        Me.lb1 = New System.Windows.Forms.Label()
        Me.grb = New System.Windows.Forms.GroupBox()
        Me.lbErrors = New System.Windows.Forms.Label()
        Me.lb5 = New System.Windows.Forms.Label()
        Me.lbRecieve = New System.Windows.Forms.Label()
        Me.lbSend = New System.Windows.Forms.Label()
        Me.lb4 = New System.Windows.Forms.Label()
        Me.lb3 = New System.Windows.Forms.Label()
        Me.grb2 = New System.Windows.Forms.GroupBox()
        Me.lbPort = New System.Windows.Forms.Label()
        Me.lb7 = New System.Windows.Forms.Label()
        Me.lbIP = New System.Windows.Forms.Label()
        Me.lb6 = New System.Windows.Forms.Label()
        Me.dboxLog.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.grb3.SuspendLayout()
        Me.grb.SuspendLayout()
        Me.grb2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(197, 77)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(85, 26)
        Me.Button1.TabIndex = 0
        Me.Button1.Text = "Button1"
        Me.Button1.UseVisualStyleBackColor = True
        Me.Button1.Visible = False
        '
        'IPTimer
        '
        '
        'dboxLog
        '
        Me.dboxLog.Controls.Add(Me.grb2)
        Me.dboxLog.Controls.Add(Me.Button1)
        Me.dboxLog.Controls.Add(Me.txProtocol)
        Me.dboxLog.Font = New System.Drawing.Font("Times New Roman", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.dboxLog.ForeColor = System.Drawing.SystemColors.ControlText
        Me.dboxLog.Location = New System.Drawing.Point(0, 95)
        Me.dboxLog.Name = "dboxLog"
        Me.dboxLog.Size = New System.Drawing.Size(432, 198)
        Me.dboxLog.TabIndex = 18
        Me.dboxLog.TabStop = False
        Me.dboxLog.Text = "Протокол работы"
        '
        'txProtocol
        '
        Me.txProtocol.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txProtocol.Location = New System.Drawing.Point(6, 60)
        Me.txProtocol.Multiline = True
        Me.txProtocol.Name = "txProtocol"
        Me.txProtocol.ReadOnly = True
        Me.txProtocol.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txProtocol.Size = New System.Drawing.Size(420, 129)
        Me.txProtocol.TabIndex = 18
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.grb3)
        Me.GroupBox2.Controls.Add(Me.grb)
        Me.GroupBox2.Location = New System.Drawing.Point(0, 1)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(432, 93)
        Me.GroupBox2.TabIndex = 19
        Me.GroupBox2.TabStop = False
        '
        'btnUp
        '
        Me.btnUp.Location = New System.Drawing.Point(385, 10)
        Me.btnUp.Name = "btnUp"
        Me.btnUp.Size = New System.Drawing.Size(29, 31)
        Me.btnUp.TabIndex = 19
        Me.btnUp.Text = "^"
        Me.ToolTip1.SetToolTip(Me.btnUp, "Скрыть/отобразить протокол работы")
        Me.btnUp.UseVisualStyleBackColor = True
        '
        'grb3
        '
        Me.grb3.Controls.Add(Me.lbPausa)
        Me.grb3.Controls.Add(Me.lb2)
        Me.grb3.Controls.Add(Me.lbSeans)
        Me.grb3.Controls.Add(Me.btnUp)
        Me.grb3.Controls.Add(Me.lb1)
        Me.grb3.Location = New System.Drawing.Point(6, 47)
        Me.grb3.Name = "grb3"
        Me.grb3.Size = New System.Drawing.Size(420, 41)
        Me.grb3.TabIndex = 25
        Me.grb3.TabStop = False
        '
        'lbPausa
        '
        Me.lbPausa.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbPausa.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lbPausa.Location = New System.Drawing.Point(239, 16)
        Me.lbPausa.Name = "lbPausa"
        Me.lbPausa.Size = New System.Drawing.Size(42, 16)
        Me.lbPausa.TabIndex = 30
        Me.lbPausa.Text = "0"
        Me.lbPausa.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lb2
        '
        Me.lb2.AutoSize = True
        Me.lb2.Font = New System.Drawing.Font("Times New Roman", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lb2.Location = New System.Drawing.Point(203, 16)
        Me.lb2.Name = "lb2"
        Me.lb2.Size = New System.Drawing.Size(37, 14)
        Me.lb2.TabIndex = 29
        Me.lb2.Text = "Пауза "
        '
        'lbSeans
        '
        Me.lbSeans.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbSeans.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lbSeans.Location = New System.Drawing.Point(100, 16)
        Me.lbSeans.Name = "lbSeans"
        Me.lbSeans.Size = New System.Drawing.Size(42, 16)
        Me.lbSeans.TabIndex = 28
        Me.lbSeans.Text = "0"
        Me.lbSeans.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lb1
        '
        Me.lb1.AutoSize = True
        Me.lb1.Font = New System.Drawing.Font("Times New Roman", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lb1.Location = New System.Drawing.Point(7, 16)
        Me.lb1.Name = "lb1"
        Me.lb1.Size = New System.Drawing.Size(87, 14)
        Me.lb1.TabIndex = 27
        Me.lb1.Text = "Сеанс обмена №"
        '
        'grb
        '
        Me.grb.Controls.Add(Me.lbErrors)
        Me.grb.Controls.Add(Me.lb5)
        Me.grb.Controls.Add(Me.lbRecieve)
        Me.grb.Controls.Add(Me.lbSend)
        Me.grb.Controls.Add(Me.lb4)
        Me.grb.Controls.Add(Me.lb3)
        Me.grb.Location = New System.Drawing.Point(6, 7)
        Me.grb.Name = "grb"
        Me.grb.Size = New System.Drawing.Size(421, 39)
        Me.grb.TabIndex = 23
        Me.grb.TabStop = False
        '
        'lbErrors
        '
        Me.lbErrors.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbErrors.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lbErrors.Location = New System.Drawing.Point(373, 16)
        Me.lbErrors.Name = "lbErrors"
        Me.lbErrors.Size = New System.Drawing.Size(42, 16)
        Me.lbErrors.TabIndex = 24
        Me.lbErrors.Text = "0"
        Me.lbErrors.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lb5
        '
        Me.lb5.AutoSize = True
        Me.lb5.Font = New System.Drawing.Font("Times New Roman", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lb5.Location = New System.Drawing.Point(295, 16)
        Me.lb5.Name = "lb5"
        Me.lb5.Size = New System.Drawing.Size(79, 14)
        Me.lb5.TabIndex = 23
        Me.lb5.Text = "Кол-во ошибок"
        '
        'lbRecieve
        '
        Me.lbRecieve.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbRecieve.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lbRecieve.Location = New System.Drawing.Point(240, 16)
        Me.lbRecieve.Name = "lbRecieve"
        Me.lbRecieve.Size = New System.Drawing.Size(42, 16)
        Me.lbRecieve.TabIndex = 22
        Me.lbRecieve.Text = "1234"
        Me.lbRecieve.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbSend
        '
        Me.lbSend.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbSend.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lbSend.Location = New System.Drawing.Point(100, 16)
        Me.lbSend.Name = "lbSend"
        Me.lbSend.Size = New System.Drawing.Size(42, 16)
        Me.lbSend.TabIndex = 21
        Me.lbSend.Text = "0"
        Me.lbSend.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lb4
        '
        Me.lb4.AutoSize = True
        Me.lb4.Font = New System.Drawing.Font("Times New Roman", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lb4.Location = New System.Drawing.Point(155, 16)
        Me.lb4.Name = "lb4"
        Me.lb4.Size = New System.Drawing.Size(86, 14)
        Me.lb4.TabIndex = 20
        Me.lb4.Text = "Принято файлов"
        '
        'lb3
        '
        Me.lb3.AutoSize = True
        Me.lb3.Font = New System.Drawing.Font("Times New Roman", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lb3.Location = New System.Drawing.Point(11, 16)
        Me.lb3.Name = "lb3"
        Me.lb3.Size = New System.Drawing.Size(90, 14)
        Me.lb3.TabIndex = 19
        Me.lb3.Text = "Передано файлов"
        '
        'grb2
        '
        Me.grb2.Controls.Add(Me.lbPort)
        Me.grb2.Controls.Add(Me.lb7)
        Me.grb2.Controls.Add(Me.lbIP)
        Me.grb2.Controls.Add(Me.lb6)
        Me.grb2.Location = New System.Drawing.Point(6, 19)
        Me.grb2.Name = "grb2"
        Me.grb2.Size = New System.Drawing.Size(420, 39)
        Me.grb2.TabIndex = 25
        Me.grb2.TabStop = False
        '
        'lbPort
        '
        Me.lbPort.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbPort.ForeColor = System.Drawing.Color.Blue
        Me.lbPort.Location = New System.Drawing.Point(240, 15)
        Me.lbPort.Name = "lbPort"
        Me.lbPort.Size = New System.Drawing.Size(58, 16)
        Me.lbPort.TabIndex = 26
        Me.lbPort.Text = "0"
        Me.lbPort.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lb7
        '
        Me.lb7.AutoSize = True
        Me.lb7.Font = New System.Drawing.Font("Times New Roman", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lb7.Location = New System.Drawing.Point(204, 15)
        Me.lb7.Name = "lb7"
        Me.lb7.Size = New System.Drawing.Size(35, 14)
        Me.lb7.TabIndex = 25
        Me.lb7.Text = "Порт:"
        '
        'lbIP
        '
        Me.lbIP.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbIP.ForeColor = System.Drawing.Color.Blue
        Me.lbIP.Location = New System.Drawing.Point(60, 16)
        Me.lbIP.Name = "lbIP"
        Me.lbIP.Size = New System.Drawing.Size(138, 16)
        Me.lbIP.TabIndex = 24
        Me.lbIP.Text = "0"
        Me.lbIP.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lb6
        '
        Me.lb6.AutoSize = True
        Me.lb6.Font = New System.Drawing.Font("Times New Roman", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lb6.Location = New System.Drawing.Point(9, 16)
        Me.lb6.Name = "lb6"
        Me.lb6.Size = New System.Drawing.Size(50, 14)
        Me.lb6.TabIndex = 23
        Me.lb6.Text = "IP адрес:"
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(433, 295)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.dboxLog)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Обмен данными"
        Me.dboxLog.ResumeLayout(False)
        Me.dboxLog.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.grb3.ResumeLayout(False)
        Me.grb3.PerformLayout()
        Me.grb.ResumeLayout(False)
        Me.grb.PerformLayout()
        Me.grb2.ResumeLayout(False)
        Me.grb2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents IPTimer As System.Windows.Forms.Timer
    Friend WithEvents dboxLog As System.Windows.Forms.GroupBox
    Friend WithEvents txProtocol As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents btnUp As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents grb3 As System.Windows.Forms.GroupBox
    Friend WithEvents lbPausa As System.Windows.Forms.Label
    Friend WithEvents lb2 As System.Windows.Forms.Label
    Friend WithEvents lbSeans As System.Windows.Forms.Label
    Friend WithEvents lb1 As System.Windows.Forms.Label
    Friend WithEvents grb As System.Windows.Forms.GroupBox
    Friend WithEvents lbErrors As System.Windows.Forms.Label
    Friend WithEvents lb5 As System.Windows.Forms.Label
    Friend WithEvents lbRecieve As System.Windows.Forms.Label
    Friend WithEvents lbSend As System.Windows.Forms.Label
    Friend WithEvents lb4 As System.Windows.Forms.Label
    Friend WithEvents lb3 As System.Windows.Forms.Label
    Friend WithEvents grb2 As System.Windows.Forms.GroupBox
    Friend WithEvents lbPort As System.Windows.Forms.Label
    Friend WithEvents lb7 As System.Windows.Forms.Label
    Friend WithEvents lbIP As System.Windows.Forms.Label
    Friend WithEvents lb6 As System.Windows.Forms.Label

End Class
