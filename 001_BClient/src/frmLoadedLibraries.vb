''' <summary>
''' Fills the lvLibs list view with the name, version, size and full path of the key-generation
''' program and of a fixed set of libraries and executables, skipping any file that does not exist.
''' The generator is looked for in the folder from GetPathKey, then opt.sKeyPath, then a folder
''' chosen by the user; every other file is looked for only in pathWork. Each row has four columns,
''' built the same way in the load handler and in AddDllInfo. Pressing Escape closes the form.
''' </summary>
Public Class frmLoadedLibraries

    Private Sub frmLoadedLibraries_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Const sKeyGenName As String = "ClientGEN.EXE"
        Dim sProc As String = "Выработка новых " & L_KEY & "ей " & L_ECP & " " & L_MSG & "ий"


        ' An empty result from GetPathKey falls back to opt.sKeyPath; the file name is appended
        ' with no separator, so both paths must already end with one.
        Dim sKeyGenFullName As String = GetPathKey(False)
        If sKeyGenFullName.Length = 0 Then
            sKeyGenFullName = opt.sKeyPath
        End If

        sKeyGenFullName &= sKeyGenName
        If Not IO.File.Exists(sKeyGenFullName) Then
            ' открыть диалог и выбрать информацию
            sKeyGenFullName = GetFolderAPI("Выберите диск/каталог программы ГЕНЕРАЦИИ " & L_KEY.ToUpper & "ЕЙ", sKeyGenFullName)
            ' An empty folder leaves sKeyGenFullName empty, so the existence check below fails and
            ' a second warning shows with a blank path line.
            If sKeyGenFullName.Length = 0 Then
                ' пути нет выбор сделан не был лимон отдыхает
                MessageBox.Show("Каталог указан не верно.", L_ERR, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                ' Вернули откуда брать
                sKeyGenFullName &= sKeyGenName
            End If
        End If

        If Not IO.File.Exists(sKeyGenFullName) Then
            MessageBox.Show("Внимание! Не найдена программа выработки " & L_KEY & "ей" & ControlChars.NewLine & _
                sKeyGenFullName & ControlChars.NewLine & _
                "Программа обычно расположена на " & L_KEY & "евом " & L_FLSH & "е" & ControlChars.NewLine _
                , sProc, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        If IO.File.Exists(sKeyGenFullName) Then
            Dim lviItem As ListViewItem
            Dim fiInfo As New IO.FileInfo(sKeyGenFullName)
            lviItem = New ListViewItem()
            lviItem.Text = fiInfo.Name
            Dim fv As FileVersionInfo = FileVersionInfo.GetVersionInfo(sKeyGenFullName)
            ' FileVersion is Nothing when the file has no version resource; an empty cell keeps
            ' the size and path in their own columns.
            If Not IsNothing(fv) AndAlso Not IsNothing(fv.FileVersion) Then
                lviItem.SubItems.Add(fv.FileMajorPart & "." & fv.FileMinorPart & "." & fv.FileBuildPart & "." & fv.FilePrivatePart)
            Else
                lviItem.SubItems.Add("")
            End If
            ' Digits are grouped by spaces, e.g. 1234567 gives "1 234 567", and the final 0 makes
            ' a zero-length file show "0"; Trim drops the leading literal spaces that unused
            ' placeholders leave.
            lviItem.SubItems.Add(fiInfo.Length.ToString("### ### ### ### ##0").Trim)
            lviItem.SubItems.Add(fiInfo.FullName)
            lvLibs.Items.Add(lviItem)
        End If
        '-------------------------------------------------------------
        Dim sLibsName() As String = {"ClientKey.dll", "Client.dll", "ClientFr.dll", "ClientPlus.dll", "ClientZip.dll", _
        "FastReport.Bars.dll", "FastReport.dll"}
        Dim sLibName As String
        Dim sExeName() As String = {"BClientUpdt.exe", "BCstart.exe", "ClientPlus.exe"}
        Dim sExeExeName As String
        ' Libraries are listed before executables, in array order, after the generator row.
        For Each sLibName In sLibsName
            AddDllInfo(sLibName)
        Next
        For Each sExeExeName In sExeName
            AddDllInfo(sExeExeName)
        Next
        ' A width of -1 sizes the path column to its longest entry, so this must follow all the
        ' adds.
        lvLibs.Columns(3).Width = -1

    End Sub
    Private Sub AddDllInfo(ByVal sLibName As String)
        If IO.File.Exists(pathWork & sLibName) Then
            Dim lviItem As ListViewItem
            Dim fiInfo As New IO.FileInfo(pathWork & sLibName)
            lviItem = New ListViewItem()
            lviItem.Text = sLibName
            Dim fv As FileVersionInfo = FileVersionInfo.GetVersionInfo(pathWork & sLibName)
            If Not IsNothing(fv) AndAlso Not IsNothing(fv.FileVersion) Then
                lviItem.SubItems.Add(fv.FileMajorPart & "." & fv.FileMinorPart & "." & fv.FileBuildPart & "." & fv.FilePrivatePart)
            Else
                lviItem.SubItems.Add("")
            End If
            lviItem.SubItems.Add(fiInfo.Length.ToString("### ### ### ### ##0").Trim)
            lviItem.SubItems.Add(fiInfo.FullName)
            lvLibs.Items.Add(lviItem)
        End If
    End Sub

    Private Sub frmLoadedLibraries_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = System.Windows.Forms.Keys.Escape Then
            ' Marking the key handled and suppressed stops Escape from also reaching any other
            ' control.
            e.Handled = True
            e.SuppressKeyPress = True
            Me.Close()
        End If
    End Sub

End Class
