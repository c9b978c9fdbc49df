<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.gb1 = New System.Windows.Forms.GroupBox()
        Me.txAddr = New System.Windows.Forms.TextBox()
        Me.frLeds = New System.Windows.Forms.Panel()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.lbMsg = New System.Windows.Forms.Label()
        Me.btnStart = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.gb1.SuspendLayout()
        Me.frLeds.SuspendLayout()
        Me.SuspendLayout()
        '
        'gb1
        '
        Me.gb1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gb1.Controls.Add(Me.txAddr)
        Me.gb1.ForeColor = System.Drawing.Color.DarkBlue
        Me.gb1.Location = New System.Drawing.Point(2, 9)
        Me.gb1.Name = "gb1"
        Me.gb1.Size = New System.Drawing.Size(381, 44)
        Me.gb1.TabIndex = 1
        Me.gb1.TabStop = False
        Me.gb1.Text = "Адрес источника обновлений"
        '
        'txAddr
        '
        Me.txAddr.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txAddr.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txAddr.ForeColor = System.Drawing.Color.DarkBlue
        Me.txAddr.Location = New System.Drawing.Point(10, 18)
        Me.txAddr.Name = "txAddr"
        Me.txAddr.ReadOnly = True
        Me.txAddr.Size = New System.Drawing.Size(365, 20)
        Me.txAddr.TabIndex = 100
        Me.txAddr.WordWrap = False
        '
        'frLeds
        '
        Me.frLeds.Controls.Add(Me.ProgressBar1)
        Me.frLeds.Location = New System.Drawing.Point(4, 53)
        Me.frLeds.Name = "frLeds"
        Me.frLeds.Size = New System.Drawing.Size(378, 18)
        Me.frLeds.TabIndex = 2
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(3, 3)
        Me.ProgressBar1.Maximum = 10
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(369, 11)
        Me.ProgressBar1.TabIndex = 1
        '
        'lbMsg
        '
        Me.lbMsg.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lbMsg.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbMsg.Location = New System.Drawing.Point(1, 74)
        Me.lbMsg.Name = "lbMsg"
        Me.lbMsg.Size = New System.Drawing.Size(461, 20)
        Me.lbMsg.TabIndex = 3
        Me.lbMsg.Text = "Label2"
        '
        'btnStart
        '
        Me.btnStart.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnStart.Location = New System.Drawing.Point(386, 21)
        Me.btnStart.Name = "btnStart"
        Me.btnStart.Size = New System.Drawing.Size(74, 26)
        Me.btnStart.TabIndex = 1
        Me.btnStart.Text = "Старт.."
        Me.ToolTip1.SetToolTip(Me.btnStart, "Запуск обновления")
        Me.btnStart.UseVisualStyleBackColor = True
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(466, 98)
        Me.Controls.Add(Me.btnStart)
        Me.Controls.Add(Me.lbMsg)
        Me.Controls.Add(Me.frLeds)
        Me.Controls.Add(Me.gb1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Обновление модулей "
        Me.gb1.ResumeLayout(False)
        Me.gb1.PerformLayout()
        Me.frLeds.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gb1 As System.Windows.Forms.GroupBox
    Friend WithEvents frLeds As System.Windows.Forms.Panel
    Friend WithEvents lbMsg As System.Windows.Forms.Label
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents btnStart As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents txAddr As System.Windows.Forms.TextBox

End Class
