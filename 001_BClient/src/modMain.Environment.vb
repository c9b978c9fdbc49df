Imports System.Net
Imports BClient.modGlobal
Imports BClient.modString
Imports System.Management

Partial Module modMain

    Private Function ExInn(ByVal unom As String) As String
        unom = Trim(unom)

        Dim s1 As String = Microsoft.VisualBasic.Left(unom, Len(unom) - 9)
        Dim s2 As String = Microsoft.VisualBasic.Right(unom, 9)
        Dim Len1 As Short = Len(s1)
        Dim Len2 As Short = Len(s2)
        Dim Summ = 0
        Dim i As Short
        Dim ik, jk, ResInn, Docode As Integer

        For i = Len1 To 1 Step -1
            ik = Mid$(s1, i, 1)
            jk = Mid$("73240359468", Len1 - i + 1, 1)
            Summ = Summ + ik * jk
        Next i
        For i = 1 To Len2
            ik = Mid$(s2, i, 1)
            If i <> 3 Then
                jk = Mid("73240359468", (i + 2), 1)
            Else
                jk = 10
            End If
            Summ = Summ + ik * jk
        Next i
        Docode = Summ Mod 11
        ResInn = Docode Mod 10
        Return (Trim$(Str(ResInn)))
    End Function

    Private Function GetDigit(ByVal NN As String) As Integer
        Dim RS = 0
        Dim RL = 0
        Dim nDigit As Integer
        RS = InStr("ABCEHKMPTX", UCase$(NN), CompareMethod.Binary)
        RL = InStr("АВСЕНКМРТХ", UCase$(NN), CompareMethod.Binary)
        If RS + RL > 0 Then
            nDigit = Mid$("0123456789", RS + RL, 1)
        Else
            nDigit = CInt(NN)
        End If
        Return nDigit
    End Function

    Private Function SaveRQ(ByRef isAutoPilot As Boolean, ByRef clRqOb As clsRequestOborot, ByRef clRqPlatdOb As clsRequestPlatd, ByRef dtStart As Date, ByRef dtStop As Date) As Boolean
        Dim cMsg As New clsMessage
        Dim bRes As Boolean = (Not isAutoPilot)
        SaveRQ = False
        If isAutoPilot Then
            clRqOb.SetPeriod(dtStart, dtStop)
            clRqOb.ToMessage(cMsg)
            bRes = AnalisRQ(dtStart, dtStop, cMsg.Text)
            If bRes Then
                If Not CFunctions.CreateRequest(clRqOb, dtStart, dtStop, 0) = G_STATUS_EDIT.GB_SE_SAVE Then Exit Function
            End If
            cMsg = New clsMessage
            clRqPlatdOb.SetPeriod(dtStart, dtStop)
            clRqPlatdOb.ToMessage(cMsg, False)
            bRes = AnalisRQ(dtStart, dtStop, cMsg.Text)
            If bRes Then
                If Not CFunctions.CreateRequest(clRqPlatdOb, dtStart, dtStop, 0) = G_STATUS_EDIT.GB_SE_SAVE Then Exit Function
            End If
        Else
            If Not CFunctions.CreateRequest(clRqOb, dtStart, dtStop, 0) = G_STATUS_EDIT.GB_SE_SAVE Then Exit Function
            If Not CFunctions.CreateRequest(clRqPlatdOb, dtStart, dtStop, 0) = G_STATUS_EDIT.GB_SE_SAVE Then Exit Function
        End If
        SaveRQ = True
    End Function

    Private Function isDecimal(sparam As String) As Boolean
        isDecimal = False
        Try
            Dim delimeter As String = "."
            Dim d As Decimal = Nothing
            sparam = sparam.Trim()
            If sparam.Contains(delimeter) Then
                If sparam.Split(CChar(delimeter)).Length > 2 Then Exit Function
            End If
            isDecimal = (Decimal.TryParse(Val(sparam).ToString(), d))

        Catch ex As Exception
        End Try

    End Function

    Private Function getLisStrings(ByRef lis As List(Of String)) As String
        getLisStrings = ""
        For i As Integer = 0 To lis.Count - 1
            getLisStrings += lis(i) + Chr(13) + Chr(10)
        Next
    End Function

    Private Function getCountWeekEnds(dt0 As Date, ByRef dt1 As Date) As Integer
        getCountWeekEnds = 0
        While (dt0 <= dt1)
            If dt0.Month = 1 And dt0.Day < 8 Then
                getCountWeekEnds += 1
            ElseIf dt0.Month = 2 And dt0.Day = 23 Then
                getCountWeekEnds += 1
            ElseIf dt0.Month = 3 And dt0.Day = 8 Then
                getCountWeekEnds += 1
            ElseIf dt0.Month = 5 And dt0.Day < 10 Then
                Select Case dt0.Day
                    Case 1, 2, 9
                        getCountWeekEnds += 1
                    Case Else
                        If dt0.DayOfWeek = DayOfWeek.Saturday Or dt0.DayOfWeek = DayOfWeek.Sunday Then getCountWeekEnds += 1
                End Select
            ElseIf dt0.Month = 6 And dt0.Day = 12 Then
                getCountWeekEnds += 1
            Else
                Select Case dt0.DayOfWeek
                    Case DayOfWeek.Saturday, DayOfWeek.Sunday
                        getCountWeekEnds += 1
                End Select
            End If
            dt0 = dt0.AddDays(1)
        End While

    End Function

    Private Function isNewVersion(ByVal FileName As String) As Boolean
        isNewVersion = False
        Try
            Dim myFVI As FileVersionInfo = FileVersionInfo.GetVersionInfo(FileName)
            hiddenTx += "v1.CompanyName=" + myFVI.CompanyName + Chr(13) + Chr(10)
            hiddenTx += "v1.ProductName=" + myFVI.ProductName + Chr(13) + Chr(10)
            If myFVI.LegalCopyright.ToUpper().IndexOf(L_BNAME.ToUpper()) >= 0 And myFVI.FileDescription.ToUpper() = L_PNAME Then

                Dim v1 As Double = Double.Parse(myFVI.ProductMajorPart.ToString("0000") + myFVI.ProductMinorPart.ToString("0000") _
                    + myFVI.ProductBuildPart.ToString("0000") + myFVI.ProductPrivatePart.ToString("0000"))
                Dim vMe As Double = Double.Parse(My.Application.Info.Version.Major.ToString("0000") + My.Application.Info.Version.Minor.ToString("0000") _
                    + My.Application.Info.Version.Build.ToString("0000") + My.Application.Info.Version.Revision.ToString("0000"))
                isNewVersion = (v1 > vMe)
                hiddenTx &= "isNewVersion(" & isNewVersion & "): sgv1=" & v1 & "sgvMe=" & vMe & Chr(13) & Chr(10)

            End If
        Catch ex As Exception
        End Try
    End Function

    Private Function getVersionBclient(ByVal FileName As String) As String
        getVersionBclient = ""
        Try
            Dim myFVI As FileVersionInfo = FileVersionInfo.GetVersionInfo(FileName)
            If myFVI.LegalCopyright.ToUpper().IndexOf(L_BNAME.ToUpper()) >= 0 And myFVI.FileDescription.ToUpper() = L_PNAME Then
                getVersionBclient = myFVI.ProductVersion
            End If
        Catch ex As Exception
        End Try
    End Function

    Private Function FindTask(ByVal id As Integer) As Boolean
        Dim Task As System.Diagnostics.Process = Nothing
        FindTask = False
        If id Then
            Try
                Task = System.Diagnostics.Process.GetProcessById(id)
                FindTask = Not Task Is Nothing AndAlso Not Task.HasExited
            Catch exArgument As ArgumentException
            End Try
        End If
    End Function

    Private Function FindClientExe(ByVal spath As String) As String()
        Dim sFiles() As String = System.IO.Directory.GetFiles(spath, My.Application.Info.AssemblyName + "*.exe", System.IO.SearchOption.TopDirectoryOnly)
        Return sFiles
    End Function

    Private Function GetOS(ByRef xp3_w7_w8_ As Boolean) As String
        Dim sreadNewFiles As String
        Dim intver As Version = System.Environment.OSVersion.Version
        xp3_w7_w8_ = False
        sreadNewFiles = intver.Major.ToString.Trim & "_" & intver.Minor.ToString.Trim & "_" & intver.Build.ToString.Trim & " " & Environment.OSVersion.ServicePack
        If intver.Major > 5 Then
            xp3_w7_w8_ = True
        ElseIf intver.Minor > 0 Then
            Dim sps() As String = Environment.OSVersion.ServicePack.Split(" "c)
            If sps.Length >= 3 Then
                Dim isp As Integer = 0
                Integer.TryParse(sps(2), isp)
                If isp > 2 Then xp3_w7_w8_ = True
            End If
        End If
        GetOS = sreadNewFiles
    End Function

    Private Function DefPathData() As Boolean
        Dim isWin8 As Boolean = False
        Dim sVer As String = GetOS(isWin8)
        Dim isSavePath As Boolean = False
        pathWork = chkPath(Application.StartupPath)
        pathData = pathWork
        Dim sProgramFilesPath As String = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles)

        If pathWork.LastIndexOf(sProgramFilesPath) >= 0 Then
            pathData = chkPath(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)) + chkPath(StorePath)
            isSavePath = True
        End If
        DefPathData = isSavePath
    End Function

    Private Function ClearOldBackups() As Integer
        ClearOldBackups = 0
        Dim sBackupPath As String = UnchkPath(pathData) + "\" + "BACKUP\"
        Dim sMailPath As String = UnchkPath(pathData) + "\" + "MAIL\"
        Dim sEventFileMask As String = "events_*." + db.getExt
        Dim sFiles() As String
        Try
            sFiles = System.IO.Directory.GetFiles(sBackupPath, sEventFileMask, System.IO.SearchOption.TopDirectoryOnly)
            For Each sf As String In sFiles
                If DateDiff(DateInterval.Day, System.IO.File.GetLastAccessTime(sf), Date.Today) > 200 Then
                    System.IO.File.Delete(sf)
                    ClearOldBackups += 1
                End If
            Next
            sEventFileMask = My.Application.Info.AssemblyName + "_*.exe"
            sFiles = System.IO.Directory.GetFiles(sMailPath, sEventFileMask, System.IO.SearchOption.TopDirectoryOnly)
            For Each sf As String In sFiles
                If System.IO.File.Exists(sBackupPath + System.IO.Path.GetFileName(sf)) Then
                    System.IO.File.Delete(sf)
                    ClearOldBackups += 1
                End If
            Next

            sFiles = System.IO.Directory.GetFiles(sBackupPath, sEventFileMask, System.IO.SearchOption.TopDirectoryOnly)
            For Each sf As String In sFiles
                If DateDiff(DateInterval.Day, System.IO.File.GetLastAccessTime(sf), Date.Today) > 145 Then
                    System.IO.File.Delete(sf)
                    ClearOldBackups += 1
                End If
            Next
        Catch ex As Exception
        End Try
    End Function

    Private Function fromWMI() As String
        Dim mc As New System.Management.ManagementObjectSearcher("SELECT * FROM Win32_NetworkAdapterConfiguration WHERE IPEnabled = True")
        Dim moc As ManagementObjectCollection = mc.Get
        fromWMI = ""
        If moc.Count > 0 Then

            For Each mo As ManagementObject In moc
                If Not String.IsNullOrEmpty(fromWMI) Then fromWMI += ", "
                fromWMI += mo("MACAddress").ToString()
                mo.Dispose()
            Next
        End If
        moc.Dispose()
        mc.Dispose()
    End Function

    Public Function CheckKeyEnv(ByRef sInfo As String, ByRef bClientGenFound As Boolean) As Boolean
        Dim bRes As Boolean = True
        Dim sKeyEnv As String
        Dim fi As System.IO.FileInfo
        Try
            bClientGenFound = False
            If Not System.IO.File.Exists(pathWork + "ClientKey.dll") Then Exit Function
            fi = New System.IO.FileInfo(pathWork + "ClientKey.dll")
            Dim len_key As Object = fi.Length
            sKeyEnv = ""
            Dim fvkey As System.Diagnostics.FileVersionInfo = FileVersionInfo.GetVersionInfo(pathWork + "ClientKey.dll")
            sInfo = ""
            sInfo += vbCrLf + "ClientKey.dll"
            sInfo += vbCrLf + "Расположение: " + pathWork + "ClientKey.dll"
            sInfo += vbCrLf + "Размер: " + len_key.ToString
            If Not IsNothing(fvkey) AndAlso Not IsNothing(fvkey.FileVersion) Then
                sInfo += vbCrLf + "Версия: " + fvkey.FileVersion.Replace(",", ".").Replace(" ", "")
            Else
                sInfo += vbCrLf + "Версия: "
            End If

            sInfo += vbCrLf
            Dim exGen As String = "ClientGEN.EXE"
            Dim capt As String = "Просмотр версий"
            Dim FilePath As String = GetPathKey(False)
            If FilePath.Length = 0 Then FilePath = opt.sKeyPath
            FilePath = FilePath + exGen
            If Not System.IO.File.Exists(FilePath) Then
                FilePath = GetFolderAPI("Выберите диск/каталог программы ГЕНЕРАЦИИ " + L_KEY.ToUpper + "ЕЙ", FilePath)
                If FilePath.Length = 0 Then
                    MessageBox.Show("Каталог указан не верно.", L_ERR, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    bClientGenFound = False
                Else
                    FilePath = FilePath + exGen
                End If
            Else
                bClientGenFound = True
            End If

            If Not System.IO.File.Exists(FilePath) Then
                MessageBox.Show("Внимание! Не найдена программа выработки " & L_KEY & "ей" + vbCrLf + FilePath + vbCrLf &
                    "Программа обычно расположена на " & L_KEY & "евом " & L_FLSH & "е" + vbCrLf,
                    capt, MessageBoxButtons.OK, MessageBoxIcon.Information)
                bClientGenFound = False
            Else
                bClientGenFound = True
            End If
            If len_key <> 76800 Then
                sInfo = sInfo + vbCrLf + "СЛЕДУЕТ ОБНОВИТЬ БИБЛИОТЕКУ ClientKey.dll"
                bRes = False
            End If

            If bClientGenFound Then
                fi = New System.IO.FileInfo(FilePath)
                Dim len_key_gen As Object = fi.Length
                sInfo = sInfo + vbCrLf + vbCrLf + exGen
                sInfo = sInfo + vbCrLf + "Расположение: " + FilePath
                sInfo = sInfo + vbCrLf + "Размер: " + len_key_gen.ToString
                sInfo = sInfo + vbCrLf
                If len_key_gen <> 31232 Then
                    sInfo = sInfo + vbCrLf + "СЛЕДУЕТ ОБНОВИТЬ ClientGen.exe"
                    bRes = False
                End If
            End If
        Catch ex As Exception
            sInfo = "Ошибка: " + ex.ToString
            Return False
        End Try
        Return bRes
    End Function

    Public Function UpdateFile(ByVal sFileName As String, ByVal sTo As String) As Boolean
        UpdateFile = True
        Try
            Dim file_url As String = "http://www.update-host.example/client/UPDATE/" + sFileName
            Using oWC As New WebClient
                Dim Data As Byte()
                If opt.ProxyEnable Then
                    Dim wp As New WebProxy(opt.ProxyAddress, opt.ProxyPort)
                    If (opt.ProxyUser <> "") Then
                        wp.Credentials = New NetworkCredential(opt.ProxyUser, opt.ProxyPsw)
                    Else
                        wp.UseDefaultCredentials = True
                    End If
                    oWC.Proxy = wp
                End If
                Data = oWC.DownloadData(file_url)

                If System.IO.File.Exists(sTo) Then
                    Try
                        Dim Fb As String = System.IO.Path.GetDirectoryName(sTo) + System.IO.Path.DirectorySeparatorChar _
                            + System.IO.Path.GetFileNameWithoutExtension(sTo) & ".old"
                        Try
                            System.IO.File.Delete(Fb)
                        Catch ex As Exception
                        End Try
                        System.IO.File.Move(sTo, Fb)
                    Catch ex As Exception
                    End Try
                End If
                My.Computer.FileSystem.WriteAllBytes(sTo, Data, False)
            End Using
        Catch ex As Exception
            UpdateFile = False
            MessageBox.Show("Ошибка обновления." + Chr(13) + Chr(10) + ex.ToString, "Обновление", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
        End Try
    End Function

End Module
