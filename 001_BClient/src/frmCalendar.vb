''' <summary>
''' A pop-up date picker: the caller sets the date property, which moves the calendar and permits
''' closing; picking a date or pressing Enter then stores it and closes, while Escape closes without
''' changing it.
''' </summary>
Public Class frmCalendar

    Dim curdate As Date = Date.Now
    Public Property [date]() As Date
        Get
            Return curdate
        End Get
        Set(ByVal dt As Date)
            curdate = dt
            MCalendar.SetDate(dt)
            ' Until a caller sets a date, selections are stored but never close the form.
            can_close = True
        End Set
    End Property

    Dim can_close As Boolean = False

    Public Sub New()
        InitializeComponent()
        MCalendar.BackColor = Color.WhiteSmoke
    End Sub

    Private Sub MCalendar_DateSelected(ByVal sender As Object, ByVal e As System.Windows.Forms.DateRangeEventArgs) Handles MCalendar.DateSelected
        ' Converting through the short date string drops any time part.
        curdate = CDate(e.Start.ToShortDateString)
        If can_close Then
            Me.Close()
        End If
    End Sub

    Private Sub MCalendar_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MCalendar.KeyPress
        ' Chr(27) is Escape.
        If e.KeyChar = Chr(27) Then
            Me.Close()
        ElseIf e.KeyChar = Chr(13) Then
            curdate = MCalendar.SelectionStart
            If can_close Then
                Me.Close()
            End If
        End If
    End Sub
End Class
