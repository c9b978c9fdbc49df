' Holds the parameters of one job and moves them through files named from a fixed base "Job.xml"
' under a caller-supplied folder prefix. ReadJob loads the parameters from Job.xml, SetActiveJob
' renames it to Job.xml.run, SaveJob writes this instance to Job.xml.end, and KillParams removes
' the .run and .end files. ReadJob must come before SetActiveJob, since the rename leaves no
' Job.xml to read. The prefix is joined to the names without a separator, so it must already end
' with one.
Imports System.Xml.Serialization


Public Class clsJob
    Public idClient As Integer = 0
    Public IPAddress As String = ""
    Public IPPort As Integer = 0
    Public IPCount As Short = 0
    Public IPTimeOut As Short = 10
    Public IPAddress1 As String = ""
    Public IPAddress2 As String = ""
    Public IPAddress3 As String = ""
    Public ScrX As Integer = 0
    Public ScrY As Integer = 0
    Public Result As String = ""
    Private mNameJOB As String = "Job.xml"
    Private mJOB_BUSY As String = ".run"
    Private mJOB_END As String = ".end"
    ''' <summary>
    ''' Slots 1 to 3 for getIPadr; only ReadJob fills them, and as a private field it is not
    ''' serialized.
    ''' </summary>
    Private aIP() As String = {"", "", ""}

    Public Function SaveJob(spath As String) As Boolean
        Dim flOK As Boolean
        Dim x As XmlSerializer

        Try
            flOK = False
            ' File.Create overwrites any existing .end file; on failure a message box is shown and
            ' False is returned.
            Using s As System.IO.FileStream = System.IO.File.Create(spath & mNameJOB & mJOB_END) ' открываем поток для записи
                x = New XmlSerializer(GetType(clsJob))
                x.Serialize(s, Me)
            End Using
            flOK = True
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.ToString & " - " & ex.Message, "Ошибка записи параметров задания", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return flOK
    End Function


    Public Function ReadJob(spath As String) As Boolean
        Dim flOK As Boolean
        Dim x As XmlSerializer
        Dim f As clsJob

        flOK = False

        If Not System.IO.File.Exists(spath & mNameJOB) Then Return flOK

        Try
            Using s As System.IO.FileStream = System.IO.File.OpenRead(spath & mNameJOB)
                x = New XmlSerializer(GetType(clsJob))
                ' Values are copied field by field into this instance, so Result keeps its current
                ' text rather than taking the file's.
                f = CType(x.Deserialize(s), clsJob) ' запоняем его из файла

                ' задаем значения
                aIP(0) = f.IPAddress1
                aIP(1) = f.IPAddress2
                aIP(2) = f.IPAddress3

                IPAddress = f.IPAddress
                IPPort = f.IPPort
                IPTimeOut = f.IPTimeOut
                IPCount = f.IPCount
                ScrX = f.ScrX
                ScrY = f.ScrY
                idClient = f.idClient

                flOK = True
            End Using

        Catch ex As Exception
            ' Unlike the other methods, a load error is recorded in Result instead of being shown
            ' in a message box.
            Result = "Ошибка при загрузке параметров сеанса - " & ex.Message
        End Try

        Return flOK
    End Function

    Public Function KillParams(spath As String) As Boolean
        Dim s As String
        Try
            s = spath & mNameJOB
            If System.IO.File.Exists(s & mJOB_END) Then System.IO.File.Delete(s & mJOB_END)
            If System.IO.File.Exists(s & mJOB_BUSY) Then System.IO.File.Delete(s & mJOB_BUSY)
            Return True
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.ToString & " - " & ex.Message, "Ошибка", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    Public Function SetActiveJob(spath As String) As Boolean
        Dim flOK As Boolean
        Dim s As String
        flOK = False

        Try
            s = mNameJOB & mJOB_BUSY
            ' If Job.xml is absent, True is still returned when a .run file already exists; if
            ' both files exist, Move throws and False is returned.
            If System.IO.File.Exists(spath & mNameJOB) Then System.IO.File.Move(spath & mNameJOB, spath & s)
            flOK = System.IO.File.Exists(spath & s)
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.ToString & " - " & ex.Message, "Ошибка", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try


        Return flOK
    End Function

    Public Function getIPadr(num As Short) As String
        ' For example, num = 2 returns aIP(1), while 0 or 4 returns an empty string.
        If num <= aIP.Length And num > 0 Then
            Return aIP(num - 1)
        End If
        Return ""
    End Function

    Public Sub setResult(smsg As String)
        ' Each entry begins with the same "+" that getCBREAK returns, so callers can split Result
        ' into entries on it.
        Result = Result & "+[" & DateTime.Now.ToLongTimeString & "]: " & smsg
    End Sub

    Public Function getCBREAK() As String
        Return "+"
    End Function

End Class
