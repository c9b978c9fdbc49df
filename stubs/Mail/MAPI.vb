' Stand-in for the SendFileTo.MAPI mail helper (Windows Simple MAPI), compiled into BClient: there
' is no MAPI mail client here, so SendMailPopup writes the message (mail.txt with recipients,
' subject and body) and a copy of each attachment into a new folder under Documents/Outbox.
Imports System.IO

Namespace SendFileTo
    Public Class MAPI
        Private mTo As New List(Of String)
        Private mFiles As New List(Of String)

        Public Sub AddRecipientTo(ByVal email As String)
            mTo.Add(email)
        End Sub

        Public Sub AddAttachment(ByVal strAttachmentFileName As String)
            mFiles.Add(strAttachmentFileName)
        End Sub

        Public Function SendMailPopup(ByVal strSubject As String, ByVal strBody As String) As Integer
            Dim sDir As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "Outbox", Date.Now.ToString("yyyyMMdd_HHmmss_fff"))
            Directory.CreateDirectory(sDir)
            Dim names As New List(Of String)
            For Each f As String In mFiles
                File.Copy(f, Path.Combine(sDir, Path.GetFileName(f)), True)
                names.Add(Path.GetFileName(f))
            Next
            File.WriteAllText(Path.Combine(sDir, "mail.txt"), "To: " & String.Join("; ", mTo) & vbCrLf & "Subject: " & strSubject & vbCrLf &
                              "Attachments: " & String.Join("; ", names) & vbCrLf & vbCrLf & strBody)
            Return 0
        End Function
    End Class
End Namespace
