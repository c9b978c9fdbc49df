<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmCalendar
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
        Me.MCalendar = New System.Windows.Forms.MonthCalendar
        Me.SuspendLayout()
        '
        'MCalendar
        '
        Me.MCalendar.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.MCalendar.Location = New System.Drawing.Point(1, -1)
        Me.MCalendar.MaxDate = System.Windows.Forms.DateTimePicker.MaximumDateTime
        Me.MCalendar.MaxSelectionCount = 1
        Me.MCalendar.MinDate = New Date(1991, 1, 1, 0, 0, 0, 0)
        Me.MCalendar.Name = "MCalendar"
        Me.MCalendar.ShowWeekNumbers = True
        Me.MCalendar.TabIndex = 0
        '
        'frmCalendar
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(159, 155)
        Me.Controls.Add(Me.MCalendar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCalendar"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Календарь"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents MCalendar As System.Windows.Forms.MonthCalendar
End Class
