''' <summary>
''' Lists the files in the IN folder under the data path and tracks them until they vanish, then
''' closes itself when the folder stays empty. ReloadFiles runs on load and on each tInMessages
''' tick. It adds a row for each new file and marks rows whose file has gone. FilePercentDone lets
''' outside code write progress into a row's status column. When no files are found, polling stops
''' and tAutoClose counts down iAutoClose. A file appearing again cancels the countdown.
''' </summary>
Public Class frmInMessageFiles
    ''' <summary>
    ''' Ticks of tAutoClose left before the form closes itself. Each new file found resets it to 6.
    ''' </summary>
    Private iAutoClose As Integer = 6

    Public Sub ReloadFiles()
        ' Polling pauses during the scan. It restarts below only if files were found.
        tInMessages.Stop()

        Dim filePaths() As String = System.IO.Directory.GetFiles(pathData & "\IN\", "*.*", IO.SearchOption.TopDirectoryOnly)

        ' Any file present cancels a running countdown and restores the plain button caption.
        If filePaths.Length > 0 Then
            tAutoClose.Stop()
            iAutoClose = 6
            cmdClose.Text = "Выйти"
        End If

        Dim sFile As String = ""
        Dim sFilePath As String
        Dim Item As ListViewItem
        Dim ItemNew As ListViewItem
        Dim fCreated As Date
        Dim Found As Boolean = False

        For Each sFilePath In filePaths
            sFile = System.IO.Path.GetFileName(sFilePath)

            fCreated = System.IO.File.GetCreationTime(sFilePath)

            Found = False
            ' Rows are matched by full path in Tag, so a file already listed is not added twice.
            For Each Item In lvFiles.Items
                If CStr(Item.Tag) = sFilePath Then
                    Found = True
                End If
            Next

            If Not Found Then
                ItemNew = New ListViewItem
                ItemNew.Text = sFile
                ItemNew.SubItems.Add(fCreated.ToString("dd.MM.yyyy HH:mm:ss"))
                ItemNew.SubItems.Add("")
                ItemNew.Tag = sFilePath
                lvFiles.Items.Add(ItemNew)
            End If
        Next

        Dim path_in As String
        ' Rows are never removed here. A row whose file no longer exists gets "+" and a green
        ' background.
        For Each Item In lvFiles.Items
            path_in = Item.Tag
            If Not System.IO.File.Exists(path_in) Then
                Item.SubItems(2).Text = "+"
                Item.BackColor = Color.LightGreen
            End If
        Next

        ' With files, polling continues. With none, only the countdown runs.
        If filePaths.Length > 0 Then
            tInMessages.Start()
        Else
            tAutoClose.Start()
        End If

    End Sub

    ''' <summary>
    ''' Rows are matched by file name only. For example, 45 and "recv" give "45% (recv)", and an
    ''' empty description gives "45%".
    ''' </summary>
    Public Sub FilePercentDone(ByVal sFileName As String, ByVal iPercent As Integer, ByVal sDescription As String)
        For Each Item As ListViewItem In lvFiles.Items
            Dim path_in As String = Item.Tag
            Dim sName As String = System.IO.Path.GetFileName(path_in)
            If sName = sFileName Then
                Item.SubItems(2).Text = iPercent.ToString & "%" & IIfS(sDescription <> "", " (" & sDescription & ")", "")
            End If
        Next
    End Sub

    Private Sub tInMessages_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tInMessages.Tick
        ReloadFiles()
    End Sub

    Private Sub frmInMessageFiles_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim col As ColumnHeader = lvFiles.Columns(2)
        ' Doubles the status column, which holds progress text.
        col.Width = col.Width * 2
        ReloadFiles()
    End Sub

    Private Sub tAutoClose_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tAutoClose.Tick
        ' Starting from 6, the caption shows 5, 4, 3, 2, 1, and the sixth tick clears the list and
        ' closes.
        iAutoClose -= 1
        If iAutoClose <= 0 Then
            lvFiles.Items.Clear()
            tAutoClose.Stop()
            Me.Close()
        Else
            cmdClose.Text = "Выйти (" + iAutoClose.ToString + ")"
        End If
    End Sub

    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub
End Class
