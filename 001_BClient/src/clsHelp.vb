''' <summary>
''' Generates local HTML help when constructed and opens it on request. For each listed picture
''' found in the DEMO folder under pathData, the constructor writes a page showing it and records a
''' link for each page it saved. It then writes the index hlp_client.htm with T_HELP and those
''' links. Exist reports whether any page was made, and Show opens the index through StartItask.
''' </summary>
Public Class clsHelp

    Public Const HLP_START = "hlp_client"
    Public Const HLP_NEW_KEY = "hlp_build_keys"
    Public Const HLP_NEW_KEY_DOC = "hlp_build_sign_keys"
    Public Const HLP_SAVE_KEY = "hlp_save_keys"
    Public Const HLP_SAVE_KEY_DOC = "hlp_save_sign_keys"
    Public Const HLP_BASE_KEY_DOC = "hlp_load_sign_base"
    Public Const HLP_IMG = ".gif"
    Public Const HLP_HTM = ".htm"
    Public Const HTM_BREAK = """>"
    Private hlp_path As String = ""
    Private hlp_list As New List(Of String)
    Private hlp_gifs() As String = {HLP_NEW_KEY, HLP_NEW_KEY_DOC, HLP_SAVE_KEY, HLP_SAVE_KEY_DOC, HLP_BASE_KEY_DOC}
    ''' <summary>
    ''' Two entries per hlp_gifs item: index 2x is the page title and 2x+1 the heading and link
    ''' text, so HLP_SAVE_KEY (x=2) uses entries 4 and 5.
    ''' </summary>
    Private hlp_titles() As String = {"Создание ключей ЭП", _
                                      "Создание новых ключей ЭП для обмена данными", _
                                      "Создание ключей ЭП", _
                                      "Создание новых ключей ЭП для документов", _
                                      "Переход на новые ключи ЭП", _
                                      "Переход на новые ключи ЭП для обмена данными", _
                                      "Переход на новые ключи ЭП", _
                                      "Переход на новые ключи ЭП документов", _
                                      "Обновление базы регистрации", _
                                      "Обновление базы регистрации ключей ЭП документов"}
    Sub New()
        hlp_path = UnchkPath(pathData) & "\DEMO\"

        ' Any exception is swallowed, leaving hlp_list with the pages written so far; the index is
        ' written even for an empty list, but Show then refuses.
        Try
            Dim x As Integer
            For x = 0 To hlp_gifs.Length - 1
                If IO.File.Exists(hlp_path & hlp_gifs(x) & HLP_IMG) Then
                    Dim s = build_htm(hlp_titles(x * 2), hlp_titles(x * 2 + 1), hlp_gifs(x) & HLP_IMG)
                    If SaveTextToFile(s, hlp_path & hlp_gifs(x) & HLP_HTM) Then
                        ' The entry is file name, closing quote and bracket, then link text;
                        ' build_index adds the opening tag, so x=0 becomes <li><a
                        ' href="hlp_build_keys.htm">Создание новых ключей ЭП для обмена
                        ' данными</a></li>.
                        hlp_list.Add(hlp_gifs(x) & ".htm"">" & hlp_titles(x * 2 + 1))
                    End If
                End If
            Next
            Dim t = build_index()
            SaveTextToFile(t, hlp_path & "hlp_client.htm")
        Catch ex As Exception
        End Try
    End Sub

    Public Function Exist() As Boolean
        Return hlp_list.Count > 0
    End Function

    ''' <summary>
    ''' Returns False when no page was built or the index is missing, otherwise the StartItask
    ''' result.
    ''' </summary>
    Public Function Show() As Boolean
        Show = False
        If Not Exist() Then Exit Function
        If IO.File.Exists(hlp_path & "hlp_client.htm") Then
            Return RunBrowser(hlp_path & "hlp_client.htm", hlp_path)
        End If
    End Function

    ''' <summary>
    ''' Switches the process's current directory to the help folder only for the StartItask call,
    ''' then restores the previous one.
    ''' </summary>
    Private Function RunBrowser(ByVal url As String, ByVal run_path As String) As Boolean
        Dim currentPath As String = IO.Directory.GetCurrentDirectory
        IO.Directory.SetCurrentDirectory(run_path)
        RunBrowser = StartItask(url)
        IO.Directory.SetCurrentDirectory(currentPath)
    End Function

    ''' <summary>
    ''' img is a bare file name, so it resolves beside the .htm in the same folder.
    ''' </summary>
    Private Function build_htm(ByVal title As String, ByVal stext As String, ByVal img As String) As String
        Return _
"<meta http-equiv=""Content-Type"" content=""text/html; charset=windows-1251"">" & vbCrLf & _
"<title>" & title & "</title>" & vbCrLf & _
"<BODY>" & vbCrLf & _
"<center>" & vbCrLf & _
"<H1>" & stext & "</H1>" & vbCrLf & _
"<div id=img>" & vbCrLf & _
"<img src=""" & img & """>" & vbCrLf & _
"</div>" & vbCrLf & _
"</center>" & vbCrLf & _
"</BODY>" & vbCrLf & _
"</HTML>" & vbCrLf
    End Function

    Private Function build_index() As String
        Dim newKey As String = "новые ключи ЭП"
        Dim what As String = "Как создать "
        Dim about As String = "Как перейти на "
        Dim doc As String = " документов"
        Dim sdb As String = " для обмена данными"
        Dim link = "<li><a href="
        build_index = _
"<html>" & vbCrLf & _
"<meta http-equiv=""Content-Type"" content=""text/html; charset=windows-1251"">" & vbCrLf & _
"<title>Справка</title>" & vbCrLf & _
"<BODY>" & vbCrLf
        'HELP
        build_index = build_index & "<H3>" & T_HELP.Replace(vbCrLf, "<BR>") & "</H3>" & vbCrLf

        build_index = build_index & "<H1>Часто задаваемые вопросы</H1>" & vbCrLf & _
                        "<H3>" & vbCrLf & _
                        "<ul>" & vbCrLf
        Dim x As Integer
        For x = 0 To hlp_list.Count - 1
            build_index = build_index & link & """" & hlp_list(x) & "</a></li>" & vbCrLf
        Next
        build_index = build_index & "</ul>" & vbCrLf & _
                        "</H3>" & vbCrLf & _
                        "</BODY>" & vbCrLf & _
                        "</HTML>"
    End Function

End Class
