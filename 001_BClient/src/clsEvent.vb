Imports System.Data.Common

''' <summary>
''' One row of table events: what happened (EventType, e.g. СТАРТ, СТОП, ОБМЕН) and when.
''' </summary>
Public Class clsEvent
    Public IDevent As Integer = 0
    Public EventTime As Date = Date.Now
    Public EventType As String = ""
    Public EventText As String = ""

    Public Function FromFields(ByRef fld As DbDataReader) As Boolean
        Try
            Integer.TryParse(fld("idevent").ToString, IDevent)
            EventTime = db.getFldDate(fld("eventdtime"))
            EventType = "" & fld("eventtype").ToString
            EventText = "" & fld("event").ToString
            Return True
        Catch ex As Exception
            MSGError(Reflection.MethodBase.GetCurrentMethod.ToString & " - " & ex.Message, "", False)
            Return False
        End Try
    End Function

    Public Function Generate(ByVal EType As String, ByVal EText As String) As Boolean
        Try
            If db Is Nothing OrElse Not db.IsConnected Then Return False
            EventTime = Date.Now
            EventType = EType
            EventText = EText
            Dim d As New Dictionary(Of String, Object)
            d.Add("idcln", ClientUS.idClient)
            d.Add("eventdtime", EventTime)
            d.Add("eventtype", GetdbTextContent(EventType))
            d.Add("event", GetdbTextContent(EventText))
            Return db.dbAddNew("events", d, False)
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function AttribText(ByVal Index As Short) As String
        Select Case Index
            Case 1 : Return EventType
            Case 2 : Return EventText
            Case 3 : Return EventTime.ToString
        End Select
        Return ""
    End Function
End Class
