Imports System.Data.Common

''' <summary>
''' The events list of the current client for DateBegin..DateEnd, newest first, without the event
''' types that SetFilter names.
''' </summary>
Public Class colEvent
    Inherits clsO

    Private mFilter() As String = {}

    Public Sub SetFilter(ByVal sTypes() As String)
        mFilter = sTypes
    End Sub

    Public Function GetFromDB(Optional ByRef lview As ListView = Nothing, Optional ByVal ListFields As Object = Nothing) As Boolean
        Dim rs As DbDataReader
        Dim ev As clsEvent
        Dim items As New List(Of ListViewItem)
        GetFromDB = False
        Try
            Dim sSql As String = "select * from events where idcln=" & ClientUS.idClient & " and " & DatesSQLWhere(DateBegin, DateEnd, "eventdtime")
            For Each s As String In mFilter
                If Not String.IsNullOrEmpty(s) Then sSql &= " and eventtype<>'" & Replace(s, "'", "''") & "'"
            Next
            rs = db.dbSelect(sSql & " order by eventdtime desc, idevent desc", True)
            Clear()
            While rs.Read()
                ev = New clsEvent
                If ev.FromFields(rs) AndAlso Add_new("k" & ev.IDevent, ev, False) Then
                    If Not lview Is Nothing Then
                        Dim lvi As New ListViewItem("") With {.Tag = "k" & ev.IDevent}
                        SetListItem(ev, lvi, lview)
                        items.Add(lvi)
                    End If
                End If
            End While
            rs.Close()
            If Not lview Is Nothing Then lview.Items.AddRange(items.ToArray)
            GetFromDB = True
        Catch ex As Exception
            MSGError(Reflection.MethodBase.GetCurrentMethod.ToString & " - " & ex.Message, "", False)
        End Try
    End Function
End Class
