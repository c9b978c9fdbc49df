''' <summary>
''' Holds one document as a set of text fields filled from a clsPlatd. The amount goes into DEB or
''' KRED, depending on whether a matches the given account. Every field starts as a single space,
''' and its setter ignores empty or Nothing input, so a field changes only when the converted value
''' has at least one character. The constructor does all the work: each value passes through
''' GetdbTextContent before it is stored, and a Nothing document leaves every field at its default.
''' </summary>
Public Class VTAB
    Private mNDOC As String = " "
    Public Property NDOC As String
        Get
            Return mNDOC
        End Get
        Set(ByVal value As String)
            ' Len returns 0 for Nothing as well as for an empty string, so both keep the previous
            ' value; every setter below follows the same rule.
            If Len(value) > 0 Then mNDOC = value
        End Set
    End Property
    Private mBIC As String = " "
    Public Property BIC As String
        Get
            Return mBIC
        End Get
        Set(ByVal value As String)
            If Len(value) > 0 Then mBIC = value
        End Set
    End Property
    Private mOP As String = " "
    Public Property OP As String
        Get
            Return mOP
        End Get
        Set(ByVal value As String)
            If Len(value) > 0 Then mOP = value
        End Set
    End Property
    Private mNAZN As String = " "
    Public Property NAZN As String
        Get
            Return mNAZN
        End Get
        Set(ByVal value As String)
            If Len(value) > 0 Then mNAZN = value
        End Set
    End Property
    Private mRSHA As String = " "
    Public Property RSHA As String
        Get
            Return mRSHA
        End Get
        Set(ByVal value As String)
            If Len(value) > 0 Then mRSHA = value
        End Set
    End Property
    Private mNAMEA As String = " "
    Public Property NAMEA As String
        Get
            Return mNAMEA
        End Get
        Set(ByVal value As String)
            If Len(value) > 0 Then mNAMEA = value
        End Set
    End Property
    Private mDEB As String = " "
    Public Property DEB As String
        Get
            Return mDEB
        End Get
        Set(ByVal value As String)
            If Len(value) > 0 Then mDEB = value
        End Set
    End Property
    Private mKRED As String = " "
    Public Property KRED As String
        Get
            Return mKRED
        End Get
        Set(ByVal value As String)
            If Len(value) > 0 Then mKRED = value
        End Set
    End Property
    Private mFLAG As String = " "
    Public Property FLAG As String
        Get
            Return mFLAG
        End Get
        Set(ByVal value As String)
            If Len(value) > 0 Then mFLAG = value
        End Set
    End Property
    Public Sub New(ByVal PD As clsPlatd, ByVal NNSCH As String)
        If Not PD Is Nothing Then
            Dim NAZN As String
            With PD
                Me.NDOC = GetdbTextContent(.NPLAT)
                Me.OP = GetdbTextContent(.TDOC)
                If .TDOC = "ОБ" Then
                    ' For "ОБ" the purpose is the third part split on "¦", not "|". It needs at
                    ' least three non-empty parts, else the whole text is used, and with a limit
                    ' of 3 the third part keeps any further "¦".
                    Dim parts As String() = .Nazn.Split("¦", 3, StringSplitOptions.RemoveEmptyEntries)
                    NAZN = If(parts.Length > 2, parts(2), "")
                    If NAZN.Length = 0 Then NAZN = .Nazn
                Else
                    NAZN = .Nazn
                End If
                ' Trim runs after the part is chosen, so blanks around the selected part are
                ' removed before conversion.
                Me.NAZN = GetdbTextContent(NAZN.Trim)
                ' Both conditions must hold: a's RSCH equals NNSCH and a's bank BIC equals the
                ' fixed value. Then the fields describe b, the amount goes to DEB and FLAG is "9".
                ' Otherwise they describe a, the amount goes to KRED and FLAG is "0".
                If .a.RSCH = NNSCH And .a.Bank.BIC = "045773756" Then
                    Me.BIC = GetdbTextContent(.b.Bank.BIC)
                    Me.RSHA = GetdbTextContent(.b.RSCH)
                    Me.NAMEA = GetdbTextContent("ИНН " & .b.INN & vbCrLf & .b.Name)
                    ' The amount is formatted by ShowCurrency with 15 as its second argument, then
                    ' any comma becomes a period, so a text such as "1250,00" is stored as
                    ' "1250.00".
                    Me.DEB = GetdbTextContent(ShowCurrency(.SPLAT, 15).Replace(",", "."))
                    Me.KRED = GetdbTextContent(" ")
                    Me.FLAG = GetdbTextContent("9")
                Else
                    Me.BIC = GetdbTextContent(.a.Bank.BIC)
                    Me.RSHA = GetdbTextContent(.a.RSCH)
                    Me.NAMEA = GetdbTextContent("ИНН " & .a.INN & vbCrLf & .a.Name)
                    Me.KRED = GetdbTextContent(ShowCurrency(.SPLAT, 15).Replace(",", "."))
                    Me.DEB = GetdbTextContent(" ")
                    Me.FLAG = GetdbTextContent("0")
                End If
            End With

        End If
    End Sub
End Class
