' Hands a text attachment to the user's mail client. Send first writes the text to a file. It then
' calls GetCmd, which relies on DetectMailer to read the default mail client's open command from
' the registry. When that command names Thunderbird, it is launched with compose arguments;
' otherwise a SendFileTo.MAPI object gets the file and recipient and SendMailPopup is called.
Imports Microsoft.VisualBasic.FileIO
Imports System.Diagnostics
Imports System.IO
Imports System.Text


Public Class clsMailer
    Shared Function Send(ByVal sTo As String, ByVal sSubj As String, ByVal sAttach As String, ByVal sFileName As String) As Boolean
        Dim sCmd As String = "", sArgs As String = ""
        Try
            ' The file goes to the user's Documents folder unless a send path is configured. It is
            ' written in code page 1251, overwriting any file of the same name.
            Dim sFolder As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.Personal)
            If opt.DocSendDocsToSignPath <> "" Then sFolder = opt.DocSendDocsToSignPath

            Dim sFullFileName As String = Path.Combine(sFolder, sFileName)
            My.Computer.FileSystem.WriteAllText(sFullFileName, sAttach, False, Encoding.GetEncoding(1251))

            GetCmd(sTo, sSubj, sFullFileName, sCmd, sArgs)
            If sCmd <> "" Then
                With New Process
                    .StartInfo.CreateNoWindow = True
                    .StartInfo.FileName = sCmd
                    .StartInfo.Arguments = sArgs
                    .Start()
                    ' Send blocks until the launched process exits.
                    .WaitForExit()
                End With
            Else
                Dim mMAPI As New SendFileTo.MAPI
                mMAPI.AddAttachment(sFullFileName)
                mMAPI.AddRecipientTo(sTo)
                mMAPI.SendMailPopup(sSubj, "")
            End If
            ' Any failure in writing, launching or sending shows the exception text and returns
            ' False.
            Return True
        Catch ex As Exception
            MessageBox.Show("Ошибка формирования письма." & vbCrLf & vbCrLf & ex.ToString, "Ошибка", _
                     MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End Try
    End Function
    Shared Sub GetCmd(ByVal sTo As String, ByVal sSubj As String, ByVal sFileName As String, ByRef sCmd As String, ByRef sArgs As String)
        sCmd = DetectMailer()
        ' The command is lowercased, so the Thunderbird check ignores case.
        sCmd = sCmd.Trim.ToLower
        If sCmd.Contains("thunderbird") Then
            ' A trailing '-mail' switch (5 characters) is cut so that -compose can be passed
            ' instead.
            If sCmd.EndsWith("-mail") Then
                sCmd = sCmd.Substring(0, sCmd.Length - 5).Trim
            End If
            ' Double quotes in recipient and subject are backslash-escaped because the whole
            ' compose value sits inside double quotes.
            sArgs = "-compose ""to='" & sTo.Replace("""", "\""") & "',subject='" & sSubj.Replace("""", "\""") & "',attachment='file://" & sFileName & "'"""
        Else
            sCmd = "" : sArgs = ""
        End If
    End Sub

    Shared Function DetectMailer() As String
        Dim sRes As String = ""
        Dim sMailerName As Object
        Try
            ' The client name is looked up under HKLM, then HKCU, but its open command is read
            ' only from HKLM. A missing value gives 'none', a missing key gives Nothing (turned
            ' into empty), and any registry error gives an empty string. A result that does not
            ' name Thunderbird makes GetCmd fall back to MAPI.
            sMailerName = Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Clients\Mail", "", "none")
            If sMailerName = "none" Then
                sMailerName = Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\Clients\Mail", "", "none")
            End If
            If sMailerName <> "none" Then
                Dim s As String = CType(sMailerName, String)
                sRes = Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Clients\Mail\" & s & "\shell\open\command", "", "none")
                If sRes Is Nothing Then sRes = ""
            End If
        Catch ex As Exception
            sRes = ""
        End Try
        Return sRes
    End Function

End Class
