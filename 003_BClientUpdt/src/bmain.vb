Imports System.IO
Imports System.IO.Path
Imports System.Security.Cryptography
Imports System.Text
Imports Microsoft.Win32
Imports System.Reflection
Imports System.Xml

Module bmain

    ''' <summary>
    ''' Holds one file entry taken from the update XML by GetParamFromINFO_XML: the file name, its
    ''' size in bytes, the CRC as text (later checked with CheckCRC) and the target path from the
    ''' Path element.
    ''' </summary>
    Public Class UInfo
        Private mName As String
        Private mSize As Integer
        Private mCRC As String
        Private mPath As String
        Private mIsReg As Boolean

        Public Property Name() As String
            Get
                Return mName
            End Get
            Set(ByVal value As String)
                mName = value
            End Set
        End Property

        Public Property Size() As Integer
            Get
                Return mSize
            End Get
            Set(ByVal value As Integer)
                mSize = value
            End Set
        End Property

        Public Property CRC() As String
            Get
                Return mCRC
            End Get
            Set(ByVal value As String)
                mCRC = value
            End Set
        End Property

        Public Property Path() As String
            Get
                Return mPath
            End Get
            Set(ByVal value As String)
                mPath = value
            End Set
        End Property

        Public Property IsReg() As Boolean
            Get
                Return mIsReg
            End Get
            Set(ByVal value As Boolean)
                mIsReg = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Keeps the whole session text in m_log and appends each message to a log file named from
    ''' NamePrefix, an optional yyMMdd stamp and ".LOG". StartLog must run before WriteLog so that
    ''' FullNameLog is set. Failed writes are only collected in sError, never thrown.
    ''' </summary>
    Public Class clsLog
        Private NameLog As String
        Private NamePrefix As String = "Update_"
        Private DirLog As String
        Private FullNameLog As String
        Private m_dataLog As String
        Private m_log As String
        Private sError As String
        Private bDateInName As Boolean = True

        ''' <summary>
        ''' Rebuilds the file name and resets m_log to a header with an empty version string.
        ''' FullNameLog changes only in StartLog, so call this before StartLog for the new prefix to
        ''' take effect.
        ''' </summary>
        Public Sub SetPrefix(ByVal sprefix As String, ByVal bDateON As Boolean)
            NamePrefix = sprefix
            bDateInName = bDateON
            Dim s As String = ""
            CreateName(s)
        End Sub

        Public Sub ViewLog(ByVal caption As String)
        End Sub

        ''' <summary>
        ''' With an empty spath, DirLog keeps its earlier value. If DirLog was never set it stays
        ''' Nothing, so the log name is used as a path relative to the current directory. The header
        ''' built by CreateName is written as the first block of the file.
        ''' </summary>
        Public Function StartLog(ByRef sversion As String, ByVal spath As String) As Boolean
            If Not String.IsNullOrEmpty(spath) Then DirLog = chkPath(spath)
            CreateName(sversion)
            FullNameLog = DirLog + NameLog
            Return SaveToLog(m_log)
        End Function

        Public Function WriteLog(ByVal stext As String) As Boolean
            ' m_log collects every line, so WriteLogAll can write the whole session, header
            ' included, a second time. Only stext itself goes to the file here.
            m_log = m_log & stext & vbCrLf  'CRLF !!
            Return SaveToLog(stext)
        End Function

        Public Function WriteLogAll() As Boolean
            Return SaveToLog(m_log)
        End Function

        Public Function getErrors() As String
            Return sError
        End Function

        ''' <summary>
        ''' Opens the file in append mode on each call, so it is closed between writes. Returns
        ''' False without touching the file when the text is empty.
        ''' </summary>
        Private Function SaveToLog(ByVal stext As String) As Boolean
            Dim sw As StreamWriter = Nothing
            Dim bError As Boolean = True
            Dim ret As Boolean = False
            If stext.Length = 0 Then
                Exit Function
            End If
            Try
                ' Append mode creates the file when it is missing. The text is written in code
                ' page 1251.
                sw = New StreamWriter(Me.FullNameLog, True, System.Text.Encoding.GetEncoding(1251))
                ' bError turns False only once the writer exists, so the Finally block closes the
                ' writer only after it was opened.
                bError = False
                sw.WriteLine(stext)
                sw.Flush()
                ret = True
            Catch ex As Exception
                sError += ex.Message & vbCrLf
            Finally
                If Not bError Then
                    sw.Close()
                End If
                sw = Nothing
            End Try
            Return ret
        End Function

        ''' <summary>
        ''' Example: prefix "Update_" with the date on gives "Update_" plus six digits plus ".LOG".
        ''' With the date off it gives "Update_.LOG", one file shared across days.
        ''' </summary>
        Private Sub CreateName(Optional ByRef sversion As String = "")
            NameLog = NamePrefix
            If bDateInName Then NameLog = NameLog & Format(DateTime.Today, "yyMMdd")
            NameLog = NameLog & ".LOG"

            m_dataLog = DateTime.Today.ToShortDateString
            Dim sLine As New StringBuilder
            ' An 80-character dash rule goes above and below the header lines, so each session
            ' stands out in the appended file.
            sLine.Append("-"c, 80)

            m_log = vbCrLf & sLine.ToString & vbCrLf & "[*] Протокол приема обновлений программы Банк-Клиент (" & sversion & ")" & vbCrLf & "дата:  " & m_dataLog & vbCrLf &
                    "время: " & DateTime.Now.ToLongTimeString & vbCrLf & sLine.ToString & vbCrLf
        End Sub

        Public Sub New()

        End Sub
    End Class


    ''' <summary>
    ''' Table-driven, right-shifting CRC. readCrc holds the raw register from the last CalculateCrc
    ''' call, and getCRC applies the final XOR with all ones. To continue over a second buffer, pass
    ''' the previous result XORed with UInteger.MaxValue as the next starting value.
    ''' </summary>
    Public Class clsCRC
        Private readCrc As UInteger = UInteger.MaxValue
        Private table() As UInteger = {}

        Private Sub GenerateTable()
            ' Each entry is its index byte run through eight shift-and-conditional-XOR steps with
            ' the reflected polynomial. Lookups mask the index with &HFF, so only entries 0 to 255
            ' are read.
            ReDim table(256)

            Dim tmp As UInteger
            Dim poly As UInteger = &HEDB88320UI
            Dim n As UInteger
            For n = 0 To table.Length - 1
                tmp = n
                Dim i As Integer = 8
                Do
                    ' When the low bit is set, the shifted value is XORed with the polynomial.
                    ' Index 0 never sets a bit, so its entry stays 0.
                    If (tmp And 1) = 1 Then
                        tmp = (tmp >> 1) Xor poly
                    Else
                        tmp = tmp >> 1
                    End If
                    i -= 1
                Loop While i >= 1
                table(CInt(n)) = tmp
            Next n
        End Sub

        ''' <summary>
        ''' A negative offset means 0 and a negative count means the whole buffer. offset plus count
        ''' must not pass the buffer's end. With an empty buffer and a starting value of MaxValue,
        ''' the loop never runs and the result is 0.
        ''' </summary>
        Public Function CalculateCrc(ByVal crc As UInteger, ByVal buffer() As Byte, Optional ByVal offset As Integer = -1, Optional ByVal count As Integer = -1) As UInteger
            If offset < 0 Then
                offset = 0
            End If
            If count < 0 Then
                count = buffer.Length
            End If

            Dim end_ As Integer = offset + count
            For i As Integer = offset To end_ - 1
                ' The low byte of the register XORed with the data byte picks a table entry, and
                ' the register shifted right by 8 is folded into it.
                crc = (crc >> 8) Xor table(CInt((crc Xor buffer(i)) And &HFF))
            Next
            ' The raw register is stored on the shared instance, so concurrent callers of one
            ' instance would overwrite each other's state.
            Me.readCrc = crc

            Return Me.getCRC()
        End Function

        Public ReadOnly Property getCRC() As UInteger
            Get
                Return Me.readCrc Xor UInteger.MaxValue
            End Get
        End Property

        Public Sub New()
            GenerateTable()
        End Sub
    End Class


    ''' <summary>
    ''' The updater builds its own file names from the assembly name. A staged copy is named
    ''' AssemblyName.exe in the MAIL folder, and the replaced program becomes AssemblyName.old_exe
    ''' in pathWork.
    ''' </summary>
    Public CLIENT_EXE As String = "BClient"
    Public NEW_EXE As String = "exe"
    Public OLD_EXE As String = "old_exe"
    ''' <summary>
    ''' Both folder names end with a separator, so pathData &amp; GB_MAIL_BOX forms a directory path
    ''' directly.
    ''' </summary>
    Public GB_MAIL_BOX As String = "MAIL" & System.IO.Path.DirectorySeparatorChar
    Public GB_BACKUP_BOX As String = "BACKUP" & System.IO.Path.DirectorySeparatorChar

    ''' <summary>
    ''' Element names in the update XML: an Updates element with Title, DateInfo and Hash children
    ''' and repeated Update elements, each with FileName, Size, CRC and Path.
    ''' </summary>
    Private xKey_Body As String = "Updates"
    Private xKey_Title As String = "Title"
    Private xKey_DateInfo As String = "DateInfo"
    Private xKey_Update As String = "Update"
    Private xKey_FileName As String = "FileName"
    Private xKey_Size As String = "Size"
    Private xKey_CRC As String = "CRC"
    Private xKey_Path As String = "Path"
    Private xKey_Hash As String = "Hash"

    ''' <summary>
    ''' Command-line switch letters, matched by findParams as "/X" or "/X=value" after upper-casing.
    ''' </summary>
    Private PARAM_DEBUG As String = "D"
    Private PARAM_URL_UPDATE As String = "S"
    Private PARAM_AUTO As String = "A"
    Private PARAM_PROXY_USER As String = "U"
    Private PARAM_PROXY_PSW As String = "W"
    Private PARAM_PROXY_ADDR As String = "X"
    Private PARAM_PROXY_PORT As String = "R"

    ''' <summary>
    ''' isNewVersion accepts a staged exe only if its LegalCopyright contains L_BNAME and its
    ''' FileDescription equals L_PNAME, both compared case-insensitively.
    ''' </summary>
    Dim L_BNAME As String = "Calvenia"
    Dim L_PNAME As String = "BClientUpdt"

    Dim url_source As String = ""

    ''' <summary>
    ''' One CRC instance shared by every CheckCRC call.
    ''' </summary>
    Dim ocrc As New clsCRC
    Public cLOG As New clsLog
    Public isRunManual As Boolean = True
    Public FL_DEBUG As Boolean = False
    Private myFInfo As FileVersionInfo
    Public UpdateDate As Date
    Public addr_proxy As String = ""
    Public port_proxy As Integer = 0
    Public user_proxy As String = ""
    Public psw_proxy As String = ""
    Public IfrmStart As frmMain
    ''' <summary>
    ''' Folder placed under the user's ApplicationData folder when the program runs from under
    ''' Program Files.
    ''' </summary>
    Public StorePath As String = "DorveLix.Net"
    Public pathData As String = ""
    Public pathWork As String = Application.StartupPath
    Public prog_vers As String = ""

    ''' <summary>
    ''' findParams and DefPathData must run first, because the MAIL and BACKUP folders are created
    ''' under pathData. If isUpdate swaps in a newer exe, that exe is started with the same switches
    ''' and this process ends without showing a form.
    ''' </summary>
    <STAThread()>
    Public Sub Main()
        Dim sparam = findParams()

        DefPathData() 'где писать - в сеть.папку или в домашнюю

        If Not Directory.Exists(pathData & GB_MAIL_BOX) Then Directory.CreateDirectory(pathData & GB_MAIL_BOX)
        If Not Directory.Exists(pathData & GB_BACKUP_BOX) Then Directory.CreateDirectory(pathData & GB_BACKUP_BOX)

        If isUpdate() Then
            CreateProcessNoWait(pathWork & My.Application.Info.AssemblyName & ".exe", sparam, "")

        Else
            IfrmStart = New frmMain

            If url_source.Length > 0 Then IfrmStart.SourceAddr = url_source

            ' In auto mode no message loop is started here, so Main returns as soon as StartUpdate
            ' returns.
            If isRunManual Then
                Application.Run(IfrmStart)
            Else
                'так ленивый вызов "IfrmStart.ShowDialog();" не работает
                'поэтому руками открываем и подаем сигнал на обновление
                IfrmStart.Show()
                IfrmStart.StartUpdate("")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the argument string for a relaunch: each argument longer than one character is
    ''' appended with a trailing space, whether recognised or not. Example: "/s=host" is longer than
    ''' 2, so n=3 and "/S=" matches with value "host". "/A" gives n=2 and matches, but "/Auto" gives
    ''' "/AU", which matches nothing. So /A and /D work only as exact two-character arguments.
    ''' </summary>
    Private Function findParams() As String
        Dim ssend As String = ""
        Try
            For Each c In My.Application.CommandLineArgs
                If c.Length > 1 Then
                    ssend += c & " "
                    Dim n As Integer = IIf(c.Length > 2, 3, 2)
                    Select Case c.Substring(0, n).ToUpper()
                        Case "/" & PARAM_AUTO
                            isRunManual = False
                        Case "/" & PARAM_DEBUG
                            FL_DEBUG = True
                        Case "/" & PARAM_URL_UPDATE & "="
                            url_source = c.Remove(0, n)
                        Case "/" & PARAM_PROXY_USER & "="
                            user_proxy = c.Remove(0, n)
                        Case "/" & PARAM_PROXY_PSW & "="
                            psw_proxy = c.Remove(0, n)
                        Case "/" & PARAM_PROXY_ADDR & "="
                            addr_proxy = c.Remove(0, n)
                        Case "/" & PARAM_PROXY_PORT & "="
                            ' A port that does not parse leaves port_proxy at 0.
                            Integer.TryParse(c.Remove(0, n), port_proxy)
                    End Select
                End If
            Next
            Return ssend
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Splits on every '=', so "key=a=b" returns only "a". The key match ignores case and
    ''' surrounding spaces, and a missing '=' yields "".
    ''' </summary>
    Private Function GetParam(ByVal stext As String, ByVal sparam As String) As String
        Dim ret As String = ""
        Dim ss = stext.Split("="c)
        If ss.Length > 1 Then
            If String.Compare(sparam.ToUpper, ss(0).Trim.ToUpper, True) = 0 Then
                ret = ss(1).Trim()
            End If
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Returns "major_minor_build servicepack", for example "6_1_7601 Service Pack 1". The flag is
    ''' True for major versions above 5. For 5.1 or 5.2 it is True only when the third word of the
    ''' service-pack text is a number above 2, such as "Service Pack 3". It stays False for 5.0.
    ''' </summary>
    Private Function GetOS(ByRef xp3_w7_w8_ As Boolean) As String
        Dim ver As Version = System.Environment.OSVersion.Version
        xp3_w7_w8_ = False
        Dim sRet As String = ver.Major.ToString().Trim() & "_" & ver.Minor.ToString().Trim() & "_" & ver.Build.ToString().Trim() & " " & Environment.OSVersion.ServicePack

        If ver.Major > 5 Then
            xp3_w7_w8_ = True
        Else
            If ver.Minor > 0 Then  'значит 5.1(xp) или 5.2(2003)
                Dim ss() As String = Environment.OSVersion.ServicePack.Split(" "c)
                If ss.Length >= 3 Then
                    Dim n As Integer = 0
                    Integer.TryParse(ss(2), n)
                    'винда сервиспак3 и выше (2008,XP), то можно в папку аппдате писать
                    If n > 2 Then xp3_w7_w8_ = True
                End If
            End If
        End If
        Return sRet
    End Function

    ''' <summary>
    ''' pathData defaults to the program folder with a trailing separator. If the Program Files path
    ''' occurs anywhere in the startup path (a case-sensitive substring test), data goes to
    ''' ApplicationData\StorePath\ instead and the function returns True.
    ''' </summary>
    Private Function DefPathData() As Boolean
        Dim w7 As Boolean = False
        Dim ss As String = GetOS(w7)

        DefPathData = False
        pathWork = chkPath(Application.StartupPath)
        pathData = pathWork

        Dim sROOT As String = Environment.GetFolderPath(System.Environment.SpecialFolder.ProgramFiles)
        If pathWork.LastIndexOf(sROOT) >= 0 Then
            pathData = chkPath(Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData)) & chkPath(StorePath)
            DefPathData = True
        End If

    End Function

    ''' <summary>
    ''' Splits with 1-based results: slot 0 stays unused and pieces sit at indexes 1 to cnt. Trace
    ''' "a;b" with ";": "a" goes to slot 1, then InStr finds nothing, the rest "b" goes to slot 2,
    ''' and 2 is returned. For "a;;b" the empty middle piece gives "" at slot 2 and "b" at slot 3.
    ''' An empty stext returns 0 and leaves the array untouched.
    ''' </summary>
    Public Function ParseNext(ByRef sParamUser() As String, ByVal stext As String, ByVal sbreak As String) As Integer
        Dim x As Integer
        Dim iPos As Integer
        Dim cnt As Integer
        Dim start As Integer
        Dim val As String

        If Len(stext) > 0 Then
            x = Len(sbreak)
            iPos = 1
            start = 1
            cnt = 0

            'пустой массив, а то в DLLках из COM все плохо
            ReDim sParamUser(Len(stext))


            Do While iPos > 0
                iPos = InStr(start, stext, sbreak)
                If iPos > start Then
                    val = Mid$(stext, start, iPos - start)
                Else
                    val = Mid$(stext, start)
                    ParseNext = cnt
                End If
                cnt = cnt + 1

                'режем пустые подстроки
                If (StrComp(Left$(val, x), sbreak) <> 0) Then
                    sParamUser(cnt) = val
                Else
                    sParamUser(cnt) = ""
                End If
                start = iPos + x
            Loop
            ReDim Preserve sParamUser(cnt)
        End If
        Return cnt
    End Function

    ''' <summary>
    ''' Example: "C:\App" becomes "C:\App\". A path already ending in the separator, or an empty
    ''' string, is returned unchanged.
    ''' </summary>
    Public Function chkPath(ByVal spath As String) As String
        Dim sret As String = spath

        If spath.Length = 0 Then Return sret

        'приведение к формату: есть завершающий слэш 
        If Microsoft.VisualBasic.Right(spath, 1) <> System.IO.Path.DirectorySeparatorChar Then
            sret = spath & System.IO.Path.DirectorySeparatorChar
        End If

        Return sret
    End Function

    ''' <summary>
    ''' Failures go to the session log with the time of day as a prefix. With no exception, the
    ''' given text is logged instead.
    ''' </summary>
    Public Sub ViewError(ByRef ex As Exception, Optional ByVal stext As String = "")
        Dim sss As String
        If ex Is Nothing Then
            sss = stext
        Else
            sss = ex.Message
        End If
        cLOG.WriteLog(DateTime.Now.ToLongTimeString & " - " & sss)

    End Sub

    ''' <summary>
    ''' Any failure, such as a missing file, returns "" and leaves pname as the caller passed it.
    ''' </summary>
    Public Function GetVersionString(ByVal FileName As String, ByRef pname As String) As String
        Dim FInfo As FileVersionInfo
        Dim sret As String = ""
        Try
            FInfo = FileVersionInfo.GetVersionInfo(FileName)
            pname = FInfo.ProductName
            sret = FInfo.ProductVersion
        Catch ex As Exception
        End Try
        Return sret
    End Function

    ''' <summary>
    ''' The expected CRC is parsed as a decimal unsigned number, so non-numeric text compares
    ''' against 0. The file is read whole and hashed from an all-ones start, and a read failure
    ''' returns False.
    ''' </summary>
    Public Function CheckCRC(ByVal fname As String, ByVal crc As String) As Boolean
        Dim ImageFile() As Byte = {}
        CheckCRC = False
        Dim dcrc As UInteger

        Try
            UInteger.TryParse(crc, dcrc)

            If LoadBinFile(fname, ImageFile) Then
                If ocrc.CalculateCrc(UInteger.MaxValue, ImageFile, -1, -1) = dcrc Then
                    Return True
                End If
            End If

        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Returns False quietly for an empty name or a missing file. On an exception, an empty sError
    ''' (the default) shows a message box; a non-empty sError is overwritten with the message
    ''' instead. Callers that want silence must pass a non-empty string.
    ''' </summary>
    Public Function LoadBinFile(ByRef sFilename As String, ByRef arrImage() As Byte, Optional ByRef sError As String = "") As Boolean
        Dim fInfo As FileInfo
        Dim sWork As FileStream = Nothing
        Dim wReaded As BinaryReader = Nothing
        Dim bError As Boolean = True
        LoadBinFile = False
        Try
            If sFilename.Length = 0 Then Exit Function
            fInfo = New FileInfo(sFilename)
            If Not fInfo.Exists Then Exit Function
            sWork = New FileStream(sFilename, FileMode.Open, FileAccess.Read)
            wReaded = New BinaryReader(sWork)

            ReDim arrImage(CInt(fInfo.Length + 1))
            ' bError is False only between allocation and the explicit closes, so the Finally
            ' block closes the streams only when ReadBytes throws.
            bError = False
            ' ReadBytes returns a new array that replaces the buffer above. Its length equals the
            ' bytes actually read.
            arrImage = wReaded.ReadBytes(CInt(fInfo.Length))
            wReaded.Close()
            sWork.Close()

            bError = True
            Return True
        Catch ex As Exception
            If sError.Length = 0 Then
                MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.ToString & " - " & ex.Message, "Ошибка", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                sError = ex.Message
            End If
        Finally
            If Not bError Then
                wReaded.Close()
                sWork.Close()
            End If
            fInfo = Nothing
            sWork = Nothing
            wReaded = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Copy and optional delete instead of File.Move, so an existing target is replaced after its
    ''' attributes (such as read-only) are cleared. The result is whether the target exists
    ''' afterwards, so a missing source still gives True if the target was already there. Exceptions
    ''' are logged and return False.
    ''' </summary>
    Public Function MoveFile(ByVal sFrom As String, ByVal sTo As String, Optional ByVal flagKill As Boolean = False) As Boolean
        MoveFile = False
        Try
            If IO.File.Exists(sFrom) Then
                If IO.File.Exists(sTo) Then
                    File.SetAttributes(sTo, FileAttributes.Normal)
                    File.Delete(sTo)
                End If
                File.Copy(sFrom, sTo)
                If flagKill Then File.Delete(sFrom)
            End If
            Return File.Exists(sTo)
        Catch ex As Exception
            ViewError(ex)
        End Try
    End Function

    ''' <summary>
    ''' A leftover AssemblyName.old_exe from an earlier swap is first moved to BACKUP, even when
    ''' isReadOnly is True. Then, if MAIL holds a staged exe that isNewVersion accepts, the running
    ''' exe is renamed to .old_exe and the staged file is moved into its place. isReadOnly only
    ''' reports that such an update is available.
    ''' </summary>
    Public Function isUpdate(Optional ByVal isReadOnly As Boolean = False) As Boolean

        'файл нового EXE
        Dim sFrom As String = pathData & GB_MAIL_BOX & My.Application.Info.AssemblyName & "." & NEW_EXE
        'обновляемая программа
        Dim sTo As String = pathWork & My.Application.Info.AssemblyName & "." & OLD_EXE
        isUpdate = False

        'берем версию обновляющего - он уже с новой версией (результата обновления)
        myFInfo = FileVersionInfo.GetVersionInfo(pathWork & My.Application.Info.AssemblyName & "." & NEW_EXE)

        'Складываем в бэкап! только старый файл бэкапа, на всякий случай
        If System.IO.File.Exists(sTo) Then
            Dim sNameprod As String = ""
            Dim ver As String = GetVersionString(sTo, sNameprod)
            If ver.Length = 0 Or String.Compare(sNameprod, myFInfo.ProductName, True) <> 0 Then
                ver = OLD_EXE
            Else
                ver = ver.Replace(".", "_")
            End If

            MoveFile(sTo, pathData & GB_BACKUP_BOX & My.Application.Info.AssemblyName & "." & ver, True)
        End If

        ' With nothing staged in MAIL the result is False.
        If Not File.Exists(sFrom) Then Exit Function

        Try
            'проверяем, что новый выше старого 
            If isNewVersion(sFrom) Then

                If isReadOnly Then
                    Return True
                Else

                    'переименовываем запускаемый (выполняемый) EXE
                    File.Move(pathWork & My.Application.Info.AssemblyName & ".exe", pathWork & My.Application.Info.AssemblyName & "." & OLD_EXE)

                    'переносим на место запускаемого нового лично здесь и теперь  
                    If MoveFile(sFrom, pathWork & My.Application.Info.AssemblyName & ".exe", True) Then
                        Return True
                    Else
                        'возвращаем старый обратно (неведомай фигня с правами, например)
                        MoveFile(pathWork & My.Application.Info.AssemblyName & "." & OLD_EXE, pathWork & My.Application.Info.AssemblyName & ".exe")
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Ошибка", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    ''' <summary>
    ''' Any exception, including a missing file, gives False.
    ''' </summary>
    Private Function isNewVersion(ByVal FileName As String) As Boolean
        Dim FInfo As FileVersionInfo
        Dim n As Double
        Dim m As Double
        isNewVersion = False
        Try
            FInfo = FileVersionInfo.GetVersionInfo(FileName)

            'здесь особая проверка - парсим поля и если не совпадают - выходим
            'чтобы не ломать остальную клиентуру строкой замены и
            'строка версии FileVersionInfo и названий учреждений
            If FInfo.LegalCopyright.ToUpper.IndexOf(L_BNAME.ToUpper) < 0 Or
                 String.Compare(FInfo.FileDescription.ToUpper, L_PNAME.ToUpper) <> 0 Then Exit Function

            n = Double.Parse(FInfo.ProductMajorPart.ToString("0000") & FInfo.ProductMinorPart.ToString("0000") & FInfo.ProductBuildPart.ToString("0000") & FInfo.ProductPrivatePart.ToString("0000"))
            m = Double.Parse(My.Application.Info.Version.Major.ToString("0000") & My.Application.Info.Version.Minor.ToString("0000") &
                             My.Application.Info.Version.Build.ToString("0000") & My.Application.Info.Version.Revision.ToString("0000"))

            'True - is new  
            isNewVersion = (n > m)

        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Starts the program without waiting and returns its process id. On a start failure it shows a
    ''' message and returns 0.
    ''' </summary>
    Public Function CreateProcessNoWait(ByVal Exe As String, Optional ByVal Arguments As String = "", Optional ByVal WorkingDirectory As String = "") As Integer
        Dim process As New Process
        Dim processID As Integer

        process.StartInfo.FileName = Exe
        process.StartInfo.Arguments = Arguments
        If WorkingDirectory <> "" Then
            process.StartInfo.WorkingDirectory = WorkingDirectory
        End If

        Try
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            process.Start()
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            processID = process.Id
        Catch ex As Exception
            MessageBox.Show("Ошибка запуска приложения. " & vbCrLf & ex.Message, "Ошибка: CreateProcessNoWait", MessageBoxButtons.OK, MessageBoxIcon.Error)
            processID = 0
        End Try
        process = Nothing
        Return processID
    End Function

    ''' <summary>
    ''' sfile is XML text, not a path. Only the first Updates element is used. Entries with an empty
    ''' FileName, a non-positive or unparsable Size, or an empty CRC are skipped. A missing child
    ''' element or a non-numeric Hash throws, is logged, and returns False, with col keeping any
    ''' entries added so far.
    ''' </summary>
    Public Function GetParamFromINFO_XML(ByRef sfile As String, ByRef col As List(Of UInfo)) As Boolean
        Dim xdoc As XmlDocument
        Dim xnodes As XmlNodeList
        Dim xnodes_item As XmlNodeList

        GetParamFromINFO_XML = False

        Dim retString As String = ""
        Try
            col.Clear()
            xdoc = New XmlDocument
            ' With no resolver, external resources referenced by the document are not fetched.
            xdoc.XmlResolver = Nothing
            xdoc.PreserveWhitespace = True

            xdoc.LoadXml(sfile)

            xnodes = xdoc.GetElementsByTagName(xKey_Body)
            If xnodes.Count = 0 Then Exit Function

            Dim stitle As String = xnodes.Item(0).SelectNodes(xKey_Title).Item(0).InnerText
            Dim sDateInfo As String = xnodes.Item(0).SelectNodes(xKey_DateInfo).Item(0).InnerText
            ' An unparsable date sets UpdateDate to Date.MinValue.
            Date.TryParse(sDateInfo, UpdateDate)
            Dim hash As Integer = Integer.Parse(xnodes.Item(0).SelectNodes(xKey_Hash).Item(0).InnerText)

            xnodes_item = xnodes.Item(0).SelectNodes(xKey_Update)
            If xnodes_item.Count = 0 Then Exit Function

            For Each inode As XmlNode In xnodes_item
                Dim objU As UInfo = New UInfo

                Dim sName As String = inode.SelectNodes(xKey_FileName).Item(0).InnerText
                If sName.Length > 0 Then
                    objU.Name = sName
                Else
                    Continue For
                End If

                sName = inode.SelectNodes(xKey_Size).Item(0).InnerText
                ' Passing the property ByRef copies the parsed value back into Size. A parse
                ' failure writes 0, so the entry is skipped.
                Integer.TryParse(sName, objU.Size)
                If objU.Size <= 0 Then
                    Continue For
                End If

                sName = inode.SelectNodes(xKey_CRC).Item(0).InnerText
                If sName.Length > 0 Then
                    objU.CRC = sName
                Else
                    Continue For
                End If

                objU.Path = inode.SelectNodes(xKey_Path).Item(0).InnerText.Trim
                col.Add(objU)

                retString += objU.Name & objU.Size.ToString & objU.Path & objU.CRC

            Next

            If col.Count > 0 Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            ViewError(ex)
        Finally
            xdoc = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Decodes the file bytes as code page 1251. A read failure returns "", and LoadBinFile may
    ''' already have shown a message box.
    ''' </summary>
    Public Function ReadStrFile(ByRef fName As String) As String
        Dim strArray As Byte() = {}
        ReadStrFile = ""

        If LoadBinFile(fName, strArray) Then
            ReadStrFile = System.Text.Encoding.GetEncoding(1251).GetString(strArray)
        End If
    End Function



End Module
