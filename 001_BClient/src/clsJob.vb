Imports System.Xml.Serialization

''' <summary>
''' The session job handed to ClientPlus.exe: SaveJob writes Job.xml in the data folder, ClientPlus
''' renames it to Job.xml.run while it works and answers with Job.xml.end, which ReadResult takes.
''' </summary>
Public Class clsJob
    Public idClient As Integer = 0
    Public IPAddress As String = ""
    Public IPPort As Integer = 0
    Public IPCount As Short = 0
    Public IPTimeOut As Short = 10
    Public ScrX As Integer = 0
    Public ScrY As Integer = 0
    Public Result As String = ""
    <XmlIgnore> Public pID As Integer = 0
    Private mNameJOB As String = "Job.xml"
    Private mJOB_BUSY As String = ".run"
    Private mJOB_END As String = ".end"
    Private mLastError As String = ""

    Public Function SaveJob(spath As String) As Boolean
        Try
            Using s As System.IO.FileStream = System.IO.File.Create(spath & mNameJOB)
                Dim x As New XmlSerializer(GetType(clsJob))
                x.Serialize(s, Me)
            End Using
            Return True
        Catch ex As Exception
            mLastError = "Ошибка записи параметров задания - " & ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' 2 when ClientPlus has left its result, 1 while the job waits or runs, 0 when neither.
    ''' </summary>
    Public Function GetStatus(spath As String) As Int16
        If System.IO.File.Exists(spath & mNameJOB & mJOB_END) Then Return 2
        If System.IO.File.Exists(spath & mNameJOB) Or System.IO.File.Exists(spath & mNameJOB & mJOB_BUSY) Then Return 1
        Try
            If pID > 0 AndAlso Not Process.GetProcessById(pID).HasExited Then Return 1
        Catch ex As ArgumentException
        End Try
        Return 0
    End Function

    Public Function ReadResult(spath As String) As String
        Dim s As String = spath & mNameJOB & mJOB_END
        Try
            Dim f As clsJob
            Using st As System.IO.FileStream = System.IO.File.OpenRead(s)
                f = CType(New XmlSerializer(GetType(clsJob)).Deserialize(st), clsJob)
            End Using
            System.IO.File.Delete(s)
            Result = f.Result
            ScrX = f.ScrX
            ScrY = f.ScrY
            If Result.Length = 0 Then mLastError = "Нет результата сеанса обмена"
            Return Result
        Catch ex As Exception
            mLastError = "Ошибка чтения результата сеанса обмена - " & ex.Message
            Return ""
        End Try
    End Function

    Public Function KillParams(spath As String) As Boolean
        Try
            For Each s As String In {mNameJOB, mNameJOB & mJOB_BUSY, mNameJOB & mJOB_END}
                If System.IO.File.Exists(spath & s) Then System.IO.File.Delete(spath & s)
            Next
            Return True
        Catch ex As Exception
            mLastError = ex.Message
            Return False
        End Try
    End Function

    Public Function getLastError() As String
        Return mLastError
    End Function

    Public Function getCBREAK() As String
        Return "+"
    End Function
End Class
