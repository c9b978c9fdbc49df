''' <summary>
''' What the lists show: the date range and account (set from the main window) and the text
''' filter on payment orders (frmFilter: purpose text, payer/payee name, with or without dates).
''' </summary>
Public Class clsFilter
    Public fDateBegin As Date = Date.Today
    Public fDateEnd As Date = Date.Today
    Public fNSCH As String = ""
    Public fString As String = ""
    Public fStringName As String = ""
    Public fStringNameA As Boolean = False
    Public fStringNameB As Boolean = False
    Public fDateFilter As Boolean = False

    Public ReadOnly Property isFilterSet() As Boolean
        Get
            Return fString.Trim.Length > 0 Or fStringName.Trim.Length > 0
        End Get
    End Property

    Public Sub ResetFilter()
        fString = ""
        fStringName = ""
        fStringNameA = False
        fStringNameB = False
        fDateFilter = False
    End Sub

    ''' <summary>
    ''' The range ends today and starts ComFilterDateBeginMinus days back, or today with ComOneDay.
    ''' </summary>
    Public Sub FilterInitDates()
        fDateEnd = Date.Today
        fDateBegin = IIf(opt.ComOneDay, Date.Today, Date.Today.AddDays(-opt.ComFilterDateBeginMinus))
        fNSCH = opt.ComFilterSchet
    End Sub
End Class
