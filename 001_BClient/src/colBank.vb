Imports System.Data.Common

''' <summary>
''' The local bank directory (table bank), keyed "k" &amp; bank id when read from the base. A bank
''' whose name carries getPrefix was asked about and not confirmed by the bank: it counts as not
''' active.
''' </summary>
Public Class colBank
    Inherits DictionaryBase

    Private Const C_PREFIX As String = "#"

    Public Function Add(ByVal b As clsBank) As Boolean
        Return Add(b.getKey, b)
    End Function

    Public Function Add(ByVal skey As String, ByVal b As clsBank) As Boolean
        If Dictionary.Contains(skey) Then Return False
        Dictionary.Add(skey, b)
        Return True
    End Function

    Default Public ReadOnly Property Item(ByVal skey As String) As clsBank
        Get
            Return Dictionary.Item(skey)
        End Get
    End Property

    ''' <summary>
    ''' Reads the banks whose BIC starts with sbic (all with "").
    ''' </summary>
    Public Function GetFromDB(ByVal sbic As String) As Boolean
        Dictionary.Clear()
        Dim rs As DbDataReader = db.dbSelect("select * from bank", True)
        While rs.Read()
            Dim b As New clsBank
            If b.FromFields(rs) AndAlso b.BIC.StartsWith(sbic) Then Add("k" & b.IDBank, b)
        End While
        rs.Close()
        Return Count > 0
    End Function

    Public Function GetBank(ByVal idBank As Integer) As clsBank
        Return Dictionary.Item("k" & idBank)
    End Function

    Public Sub FillListView(ByRef lv As ListView, ByVal sbic As String)
        GetFromDB(sbic)
        lv.BeginUpdate()
        lv.Items.Clear()
        For Each b As clsBank In Dictionary.Values.Cast(Of clsBank).OrderBy(Function(x) x.BIC)
            Dim li As New ListViewItem(New String() {b.BIC, b.KSCH, b.Name, b.City}) With {.Tag = b.IDBank}
            If isLocalBankDeleted(b) Then li.ForeColor = Color.Red
            lv.Items.Add(li)
        Next
        ' The columns sort by the type of their last row's text, as frmCorr.FillList sets them.
        For i As Integer = 0 To lv.Columns.Count - 1
            SetTypeColumn(lv.Columns(i), If(lv.Items.Count > 0, lv.Items(lv.Items.Count - 1).SubItems(i).Text, ""))
        Next
        lv.EndUpdate()
    End Sub

    Public Function GetBankFromListView(ByVal li As ListViewItem) As clsBank
        Return GetBank(CInt(li.Tag))
    End Function

    Public Function getPrefix() As String
        Return C_PREFIX
    End Function

    Public Function isLocalBankDeleted(ByVal b As clsBank) As Boolean
        Return b.Name.StartsWith(C_PREFIX)
    End Function
End Class
