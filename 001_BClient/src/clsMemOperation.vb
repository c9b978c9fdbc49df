''' <summary>
''' Holds monetary totals in three classes: VLS keeps one snapshot set by a single Add call, MOBR
''' gathers OBR records that fall in one calendar month and sums them, and OBR holds one record's
''' values. Values go into an OBR through its Add and come out through getMe's ByRef parameters,
''' which is how MOBR.Add reads each record before adding it to the running sums. MOBR takes its
''' month from the first record it accepts, so records from other months are turned away. Each
''' String amount property passes its Decimal to ShowCurrency with width 18 and turns commas into
''' dots.
''' </summary>
Public Class VLS

    ''' <summary>
    ''' Set only by Add, which stores the caller's list reference rather than a copy, so later
    ''' changes the caller makes to that list show through VTABS.
    ''' </summary>
    Private mList As List(Of VTAB)
    Private mIN, mOUT As Decimal
    Private mDATA As Date, mLASTDATA As Date
    Private mOBD, mOBK As Decimal
    Private mCntCredt As Integer = 0, mCntDebet As Integer = 0

    Private mIN_ACTIV As Boolean
    Private mOUT_ACTIV As Boolean

    Public Property IsReady As Boolean = False

    Public ReadOnly Property LS_IN As String
        Get
            ' 18 is the length of the pattern string; any comma in ShowCurrency's output becomes a
            ' dot, so a decimal comma is shown as a dot.
            Return ShowCurrency(mIN, Len("### ### ### ##0.00")).Replace(",", ".")
        End Get
    End Property

    Public ReadOnly Property LS_OUT As String
        Get
            Return ShowCurrency(mOUT, Len("### ### ### ##0.00")).Replace(",", ".")
        End Get
    End Property

    Public ReadOnly Property LS_DATA As String
        Get
            Return mDATA.ToShortDateString()
        End Get
    End Property

    Public Property LS_LASTDATA As String
        Get
            Return mLASTDATA.ToShortDateString()
        End Get

        Set(value As String)
            ' An empty string keeps the previous value, which is Date's default until first set;
            ' any other text goes through VB's implicit String-to-Date conversion, which throws if
            ' the text is not a date.
            If Len(value) > 0 Then
                mLASTDATA = value
            End If
        End Set
    End Property

    Public ReadOnly Property LS_OBD As String
        Get
            Return ShowCurrency(mOBD, Len("### ### ### ##0.00")).Replace(",", ".")
        End Get
    End Property

    Public ReadOnly Property LS_OBK As String
        Get
            Return ShowCurrency(mOBK, Len("### ### ### ##0.00")).Replace(",", ".")
        End Get
    End Property

    Public ReadOnly Property LS_COUNTS As String
        Get
            ' Debit and credit counts are added for the total: with 3 credits and 2 debits the
            ' text reports 5 documents, 2 written off and 3 received.
            Return "Всего документов - " & (mCntCredt + mCntDebet) & ": из них списано - " & mCntDebet & ", поступило - " & mCntCredt
        End Get
    End Property

    Public ReadOnly Property I_ACTIV As Boolean
        Get
            Return mIN_ACTIV
        End Get
    End Property

    Public ReadOnly Property O_ACTIV As Boolean
        Get
            Return mOUT_ACTIV
        End Get
    End Property

    Public ReadOnly Property VTABS As List(Of VTAB)
        Get
            Return mList
        End Get
    End Property

    ''' <summary>
    ''' Overwrites every field rather than accumulating, so each call replaces the whole snapshot;
    ''' mLASTDATA is left untouched.
    ''' </summary>
    Public Function Add(dt As Date, vt As List(Of VTAB), ls_in As Decimal, ls_out As Decimal, obd As Decimal, obk As Decimal, cntCredt As Integer, cntDebet As Integer, f_in_activ As Boolean, f_out_activ As Boolean) As Boolean

        mList = vt
        mIN = ls_in
        mOUT = ls_out
        mDATA = dt
        mOBD = obd
        mOBK = obk
        mCntCredt = cntCredt
        mCntDebet = cntDebet

        mIN_ACTIV = f_in_activ
        mOUT_ACTIV = f_out_activ

        ' True only when the list holds at least one item; passing Nothing makes Count throw
        ' NullReferenceException.
        Return (mList.Count > 0)
    End Function

    Public Function getDate() As Date
        Return mDATA
    End Function

    Public Function getLastDate() As Date
        Return mLASTDATA
    End Function

    Public Function getCredit() As Decimal
        Return mOBK
    End Function
    Public Function getDebet() As Decimal
        Return mOBD
    End Function

    Public Function getIn() As Decimal
        Return mIN
    End Function


    Public Function getOut() As Decimal
        Return mOUT
    End Function

    Public Function getCntDebet() As Integer
        Return mCntDebet
    End Function

    Public Function getCntCredit() As Integer
        Return mCntCredt
    End Function

End Class

#Region " Model And Operation "

Public Class MOBR

    Private mList As New List(Of OBR)
    Private mIN As Decimal = 0
    Private mOUT As Decimal = 0
    Private mDATA As Date
    Private mOBD As Decimal = 0
    Private mOBK As Decimal = 0
    Private mIN_ACTIV As Decimal = 0
    Private mOUT_ACTIV As Decimal = 0

    ''' <summary>
    ''' Returns True when the record is accepted; a record from another month exits early with the
    ''' Boolean default False, and nothing is added.
    ''' </summary>
    Public Function Add(ob As OBR) As Boolean

        Dim dt As Date
        Dim pin As Decimal
        Dim pout As Decimal
        Dim obd As Decimal
        Dim obk As Decimal
        Dim ain As Decimal
        Dim adt As Decimal

        ' The record's seven values are read through ByRef arguments into these locals.
        ob.getMe(dt, pin, pout, obd, obk, ain, adt)


        ' The first accepted record fixes the month; for example, if it falls in month 3 of some
        ' year, a later record from month 4, or from month 3 of another year, is rejected.
        If mList.Count = 0 Then
            mDATA = dt
        Else
            If mDATA.Month <> dt.Month Or mDATA.Year <> dt.Year Then
                Exit Function
            End If
        End If


        ' The record is stored by reference and its amounts are added field by field, so the
        ' totals always equal the sums over OBRS.
        mList.Add(ob)

        mIN += pin
        mOUT += pout
        mOBD += obd
        mOBK += obk
        mIN_ACTIV += ain
        mOUT_ACTIV += adt

        Return True

    End Function

    Public ReadOnly Property OBRS As List(Of OBR)

        Get
            Return mList
        End Get

    End Property
    Public ReadOnly Property M_IN As String
        Get
            Return ShowCurrency(mIN, Len("### ### ### ##0.00")).Replace(",", ".")
        End Get
    End Property
    Public ReadOnly Property M_OUT As String
        Get
            Return ShowCurrency(mOUT, Len("### ### ### ##0.00")).Replace(",", ".")
        End Get
    End Property
    Public ReadOnly Property M_OBD As String
        Get
            Return ShowCurrency(mOBD, Len("### ### ### ##0.00")).Replace(",", ".")
        End Get
    End Property
    Public ReadOnly Property M_OBK As String
        Get
            Return ShowCurrency(mOBK, Len("### ### ### ##0.00")).Replace(",", ".")
        End Get
    End Property

    ''' <summary>
    ''' Maps the month of the first accepted record to its Russian name; before any Add, mDATA is
    ''' Date's default, whose month is 1.
    ''' </summary>
    Public ReadOnly Property M_MON As String
        Get
            Dim mm As String = ""
            Select Case mDATA.Month
                Case 1
                    mm = "январь"
                Case 2
                    mm = "февраль"
                Case 3
                    mm = "март"
                Case 4
                    mm = "апрель"
                Case 5
                    mm = "май"
                Case 6
                    mm = "июнь"
                Case 7
                    mm = "июль"
                Case 8
                    mm = "август"
                Case 9
                    mm = "сентябрь"
                Case 10
                    mm = "октябрь"
                Case 11
                    mm = "ноябрь"
                Case 12
                    mm = "декабрь"
            End Select
            Return mm
        End Get
    End Property
    ''' <summary>
    ''' Unlike the String amount properties, these return the raw Decimal sum without formatting.
    ''' </summary>
    Public ReadOnly Property M_ACTIV_IN As Decimal
        Get
            Return mIN_ACTIV
        End Get
    End Property
    Public ReadOnly Property M_ACTIV_OUT As Decimal
        Get
            Return mOUT_ACTIV
        End Get
    End Property
    Public Function getDate() As Date
        Return mDATA
    End Function

    ''' <summary>
    ''' Mirrors OBR.getMe, so the month totals can be read with the same seven ByRef arguments as a
    ''' single record.
    ''' </summary>
    Public Function getMe(ByRef dt As Date, ByRef in_passiv As Decimal, ByRef out_passiv As Decimal, ByRef obd As Decimal, ByRef obk As Decimal, ByRef in_activ As Decimal, ByRef out_activ As Decimal) As Boolean

        in_passiv = mIN
        out_passiv = mOUT
        dt = mDATA
        obd = mOBD
        obk = mOBK
        in_activ = mIN_ACTIV
        out_activ = mOUT_ACTIV

    End Function

    ''' <summary>
    ''' Counts accepted records only; rejected ones are not included.
    ''' </summary>
    Public Function getOpDays() As Integer
        Return mList.Count
    End Function

End Class

''' <summary>
''' Plain value holder: Add stores the values and getMe hands them back, and the OBR_ properties
''' give the amounts formatted for display.
''' </summary>
Public Class OBR

    Private mIN As Decimal
    Private mOUT As Decimal
    Private mDATA As Date
    Private mOBD As Decimal
    Private mOBK As Decimal
    Private mIN_ACTIV As Decimal
    Private mOUT_ACTIV As Decimal

    Public ReadOnly Property OBR_IN As String
        Get
            Return ShowCurrency(mIN, Len("### ### ### ##0.00")).Replace(",", ".")
        End Get
    End Property
    Public ReadOnly Property OBR_OUT As String
        Get
            Return ShowCurrency(mOUT, Len("### ### ### ##0.00")).Replace(",", ".")
        End Get
    End Property
    Public ReadOnly Property OBR_OBD As String
        Get
            Return ShowCurrency(mOBD, Len("### ### ### ##0.00")).Replace(",", ".")
        End Get
    End Property
    Public ReadOnly Property OBR_OBK As String
        Get
            Return ShowCurrency(mOBK, Len("### ### ### ##0.00")).Replace(",", ".")
        End Get
    End Property
    Public ReadOnly Property OBR_DATA As String
        Get
            Return mDATA.ToShortDateString()
        End Get
    End Property
    Public ReadOnly Property OBR_ACTIV_IN As Decimal
        Get
            Return mIN_ACTIV
        End Get
    End Property
    Public ReadOnly Property OBR_ACTIV_OUT As Decimal
        Get
            Return mOUT_ACTIV
        End Get
    End Property
    ''' <summary>
    ''' Replaces all seven values at once, so a second call overwrites the first rather than adding
    ''' to it.
    ''' </summary>
    Public Function Add(dt As Date, in_passiv As Decimal, out_passiv As Decimal, obd As Decimal, obk As Decimal, in_activ As Decimal, out_activ As Decimal) As Boolean

        mIN = in_passiv
        mOUT = out_passiv
        mDATA = dt
        mOBD = obd
        mOBK = obk
        mIN_ACTIV = in_activ
        mOUT_ACTIV = out_activ

    End Function

    ''' <summary>
    ''' Copies the stored values out in the same order Add takes them, which MOBR.Add relies on when
    ''' summing.
    ''' </summary>
    Public Function getMe(ByRef dt As Date, ByRef in_passiv As Decimal, ByRef out_passiv As Decimal, ByRef obd As Decimal, ByRef obk As Decimal, ByRef in_activ As Decimal, ByRef out_activ As Decimal) As Boolean

        in_passiv = mIN
        out_passiv = mOUT
        dt = mDATA
        obd = mOBD
        obk = mOBK
        in_activ = mIN_ACTIV
        out_activ = mOUT_ACTIV

    End Function

End Class
#End Region
