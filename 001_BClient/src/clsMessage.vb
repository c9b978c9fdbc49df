Imports System.Data.Common

''' <summary>
''' A message to or from the bank (table message). Text holds the request object's data as its
''' ToMessage writes it; ToFile and FromFile carry it through OUT and IN.
''' </summary>
Public Class clsMessage
    Public IDMessage As Integer = 0
    Public InOut As MESSAGE_INOUT = MESSAGE_INOUT.MESSAGE_OUT
    Public MessageType As String = "Т"
    Public Text As String = ""
    Public Status As String = MSG_NEW
    Public TimeLine As Date = Date.Now
    Public FileName As String = ""
    Public SatusEdit As G_STATUS_EDIT = G_STATUS_EDIT.GB_SE_CANCEL
    Public ResultError As Integer = 0
    Public MessageObject As Object = Nothing

    Public ReadOnly Property Name() As String
        Get
            Dim t As clsTypeRequest = GB_TYPE_Request(MessageType)
            Return IIf(t Is Nothing, MessageType, t.Name)
        End Get
    End Property

    Public Sub From(ByVal src As clsMessage)
        With src
            IDMessage = .IDMessage
            InOut = .InOut
            MessageType = .MessageType
            Text = .Text
            Status = .Status
            TimeLine = .TimeLine
            FileName = .FileName
            ResultError = .ResultError
        End With
    End Sub

    Public Function FromFields(ByRef fld As DbDataReader) As Boolean
        Try
            Integer.TryParse(fld("idmes").ToString, IDMessage)
            Dim i As Integer
            Integer.TryParse(fld("inout").ToString, i)
            InOut = i
            MessageType = ("" & fld("mestype").ToString).Trim
            Status = "" & fld("messtatus").ToString
            Text = "" & fld("txt").ToString
            FileName = "" & fld("mesfile").ToString
            TimeLine = db.getFldDate(fld("dattime"))
            Return IDMessage > 0
        Catch ex As Exception
            MSGError(Reflection.MethodBase.GetCurrentMethod.ToString & " - " & ex.Message, "", False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Inserts the message for client idcln (0: the current client) and reads its id back, or
    ''' updates the row it already has.
    ''' </summary>
    Public Function ToDB(ByVal idcln As Integer) As Boolean
        Try
            If idcln = 0 Then idcln = ClientUS.idClient
            Dim d As New Dictionary(Of String, Object)
            d.Add("inout", CInt(InOut))
            d.Add("mestype", MessageType)
            d.Add("messtatus", Status)
            d.Add("txt", Text)
            d.Add("mesfile", FileName)
            d.Add("dattime", TimeLine)
            If IDMessage > 0 Then Return db.dbUpdate("message", d, "where idmes=" & IDMessage)
            d.Add("idcln", idcln)
            If Not db.dbAddNew("message", d, True) Then Return False
            Dim rs As DbDataReader = db.dbSelect("select max(idmes) from message where idcln=" & idcln, True)
            If rs.Read() Then Integer.TryParse(rs(0).ToString, IDMessage)
            rs.Close()
            Return IDMessage > 0
        Catch ex As Exception
            ResultError = -1
            MSGError(Reflection.MethodBase.GetCurrentMethod.ToString & " - " & ex.Message, "", False)
            Return False
        End Try
    End Function

    Public Function Delete() As Boolean
        If IDMessage > 0 Then Return db.dbExec("delete from message where idmes=" & IDMessage)
        Return False
    End Function

    Public Function GetTypeMessage() As String
        Return Left(MessageType.Trim, 1)
    End Function

    Public Function GetStatus() As String
        Return IIf(InOut = MESSAGE_INOUT.MESAGE_IN, "Входящее", "Исходящее") & ", " & Status & ", " & TimeLine.ToString &
            IIf(FileName.Length > 0, ", файл " & FileName, "")
    End Function

    ''' <summary>
    ''' GB_M_T_INFO keeps the request part (up to the first "}"), GB_M_T_DATA the part after it.
    ''' </summary>
    Public Sub TruncateText(ByVal mode As GB_MESSAGE_TRUNCATE)
        Dim i As Integer = InStr(Text, "}")
        If i = 0 Then Exit Sub
        If mode = GB_MESSAGE_TRUNCATE.GB_M_T_INFO Then Text = Left(Text, i) Else Text = Mid(Text, i + 1)
    End Sub

    Public Function AttribText(ByVal Index As Short) As String
        Select Case Index
            Case 3 : Return Name
            Case 5 : Return Status
            Case 6 : Return TimeLine.ToString
            Case 7 : Return IIf(InOut = MESSAGE_INOUT.MESAGE_IN, "из " & L_BANK & "а", "в " & L_BANK)
            Case 8 : Return SubStr(Text, "}", 1)
        End Select
        Return ""
    End Function

    ''' <summary>
    ''' Writes the message file into sPath (OUT when empty) as sFileName (when empty "idmes.idcln",
    ''' ending in the owner's id as INMessage reads it): the line "type|idmes", CRLF and Text,
    ''' packed by SetMultiText, encrypted and signed with client idcln's keys for the bank.
    ''' </summary>
    Public Function ToFile(ByVal idcln As Integer, ByVal sPath As String, ByVal sFileName As String) As Boolean
        Dim b() As Byte, s As String = "", r As Integer
        If sPath.Length = 0 Then sPath = UnchkPath(pathData) & "\OUT"
        If sFileName.Length = 0 Then sFileName = IDMessage & "." & idcln
        b = System.Text.Encoding.GetEncoding(1251).GetBytes(SetMultiText(MessageType & "|" & IDMessage & vbCrLf & Text))
        If Not CryptBuffClientID(b, b.Length, s, idcln, r) OrElse Not SaveTextToFile(s, chkPath(sPath) & sFileName) Then
            ResultError = IIf(r = 0, -1, r)
            Return False
        End If
        ResultError = 0
        FileName = sFileName
        Return True
    End Function

    ''' <summary>
    ''' Reads a file that ToFile wrote on the other side (from IN when sPath is empty): decrypted,
    ''' its signature verified with idOwner's keys, then the type, the answered message and Text.
    ''' </summary>
    Public Function FromFile(ByVal idOwner As Integer, ByVal sFileName As String, ByVal sPath As String, ByVal isShow As Boolean) As Boolean
        Dim b() As Byte = Nothing, d() As Byte = Nothing, n As Integer, s As String, i As Integer
        If sPath.Length = 0 Then sPath = UnchkPath(pathData) & "\IN"
        Try
            If LoadBinFile(chkPath(sPath) & sFileName, b) AndAlso DeCryptBuffer(b, d, n, idOwner, ResultError) Then
                s = GetMultiText(System.Text.Encoding.GetEncoding(1251).GetString(d, 0, n))
                i = InStr(s, vbCrLf)
                If i > 1 Then
                    Dim h() As String = Left(s, i - 1).Split("|")
                    MessageType = h(0)
                    IDMessage = Integer.Parse(h(1))
                    Text = Mid(s, i + 2)
                    FileName = sFileName
                    Return True
                End If
            End If
        Catch ex As Exception
        End Try
        If isShow Then MSGError("Файл " & sFileName & " не прочитан (" & ResultError & ")", "", True)
        Return False
    End Function

    ''' <summary>
    ''' Prints (or previews) the message through the pmessage template: its type, then its text with
    ''' one line for each "}" part.
    ''' </summary>
    Public Sub PrintDocFR(Optional ByVal isGroup As Boolean = False)
        Dim rp As New clsReport
        rp.Print(Name & vbCrLf & Text.Replace("}", vbCrLf), GetStatus(), isGroup)
    End Sub
End Class
