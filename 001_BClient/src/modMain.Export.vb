Imports System.Data.SqlClient
Imports System.Threading
Imports System.Data.Common
Imports System.Management
Imports System.IO
Imports System.Xml
Imports System.Security.Cryptography
Imports FastReport.Export

Partial Module modMain




    Public Function ExportToFR(ByRef lv As ListView, sheader As String, typ_data As String) As Boolean
        Dim res As Boolean = False
        Dim tmpDB As String = ""
        Dim txDB As New clsAccess
        Const CNT_COL_TD As Integer = 26
        Try
            If Not (lv Is Nothing) Then
                If lv.Items.Count > 0 Then
                    Dim ci As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
                    Dim cn As System.Globalization.NumberFormatInfo = ci.NumberFormat
                    Dim path_temp As String = chkPath(GetUserTempPath())
                    tmpDB = path_temp & db.getTempName(True)
                    If db.CreateTempBase(tmpDB) Then
                        If txDB.Connect(tmpDB) Then
                            Dim cnt As Integer = IIf(lv.Columns.Count > CNT_COL_TD, CNT_COL_TD, lv.Columns.Count)
                            Dim s(cnt - 1) As String
                            Dim s_f(CNT_COL_TD - 1) As String
                            Dim i As Integer
                            For i = 0 To CNT_COL_TD - 1
                                If i < cnt Then s(i) = lv.Columns(i).Text
                                s_f(i) = "TH" & (i + 1).ToString()
                            Next
                            If txDB.CreateTable("TAB", s_f) Then
                                Dim sval As String
                                Dim lvi As ListViewItem
                                For Each lvi In lv.Items
                                    Dim d As New Dictionary(Of String, Object)
                                    Dim j As Integer
                                    For j = 0 To CNT_COL_TD - 1
                                        sval = ""
                                        If j < lvi.SubItems.Count Then sval = lvi.SubItems(j).Text
                                        Dim ResD As Decimal = 0
                                        If Decimal.TryParse(Val(sval).ToString(), ResD) And ResD <> 0 Then
                                            If isDecimal(sval) Then sval = Format(ResD, "###########0.00")
                                        End If
                                        d.Add(s_f(j), sval)
                                    Next
                                    txDB.dbAddNew("TAB", d, True)
                                Next
                                txDB.Close()

                                Dim myRep As Object = New clsReport
                                Dim frep As FastReport.Report = myRep.getFRX("exp.frx")
                                If Not (frep Is Nothing) Then
                                    Dim datab As FastReport.DataBand
                                    Dim dtsrc As FastReport.Data.TableDataSource
                                    Dim tx As FastReport.TextObject
                                    Dim page As FastReport.ReportPage
                                    dtsrc = Nothing
                                    If frep.Dictionary.Connections.Count >= 1 Then
                                        frep.Dictionary.Connections.Item(0).ConnectionString = db.getConnectString(tmpDB)

                                        datab = frep.FindObject("Data1")
                                        datab.RowCount = lv.Items.Count
                                        datab.MaxRows = lv.Items.Count
                                        frep.SetParameterValue("H", sheader)

                                        page = frep.FindObject("Page1")
                                        Dim wmm As Single = page.PaperWidth / CNT_COL_TD * 2.54

                                        tx = frep.FindObject("txTH1")
                                        Dim wss As Single = (CNT_COL_TD - cnt) * wmm / cnt

                                        For i = 0 To CNT_COL_TD - 1
                                            Dim st As String = "TH" & (i + 1).ToString()
                                            Dim sz As String = ""
                                            Dim ttx As FastReport.TextObject = frep.FindObject("tx" & st)
                                            Dim mtx As FastReport.TextObject = frep.FindObject("m" & st)
                                            ttx.Width = wmm + wss
                                            ttx.Left = i * (wmm + wss)
                                            mtx.Width = wmm + wss
                                            mtx.Left = i * (wmm + wss)
                                            If i < cnt Then sz = s(i)
                                            If sz.Length = 0 Then
                                                ttx.Printable = False
                                                ttx.Visible = False
                                                ttx.Exportable = False
                                                mtx.Printable = False
                                                mtx.Visible = False
                                                mtx.Exportable = False
                                            End If
                                            mtx.Text = sz
                                        Next

                                        Dim str As String = ""
                                        Dim listf As New List(Of String)
                                        Dim [type] As String = ".csv"
                                        Dim type_xml As String = ".xml"
                                        Dim type_XL7 As String = ".xlsx"
                                        Dim type_ods As String = ".ods"
                                        If frep.Prepare Then
                                            Dim df As New frmExportTo
                                            df.ShowDialog()
                                            Dim fn As String = ""
                                            If df.chkCSV.CheckState = CheckState.Checked Then
                                                Dim excel As New FastReport.Export.Csv.CSVExport
                                                fn = getExpFileName(typ_data, [type])
                                                str = fn + [type]
                                                listf.Add(fn + [type])
                                                excel.Export(frep, str)
                                            End If
                                            If df.chkExcel.CheckState = CheckState.Checked Then
                                                Dim excel_xml As New FastReport.Export.Xml.XMLExport()
                                                If fn.Length = 0 Then fn = getExpFileName(typ_data, type_xml)
                                                str = fn + type_xml
                                                listf.Add(fn + type_xml)
                                                excel_xml.Wysiwyg = False
                                                excel_xml.Export(frep, str)
                                            End If
                                            If df.chkExcel7.CheckState = CheckState.Checked Then
                                                Dim excel_xls7 As New FastReport.Export.OoXML.Excel2007Export
                                                If fn.Length = 0 Then fn = getExpFileName(typ_data, type_XL7)
                                                str = fn + type_XL7
                                                listf.Add(fn + type_XL7)
                                                excel_xls7.Wysiwyg = False
                                                excel_xls7.DataOnly = True
                                                excel_xls7.PageBreaks = False
                                                excel_xls7.Export(frep, str)
                                            End If
                                            If df.chkOOC.CheckState = CheckState.Checked Then
                                                Dim excel_ooc As New FastReport.Export.Odf.ODSExport
                                                If fn.Length = 0 Then fn = getExpFileName(typ_data, type_ods)
                                                str = fn + type_ods
                                                listf.Add(fn + type_ods)
                                                excel_ooc.Wysiwyg = False
                                                excel_ooc.Export(frep, str)
                                            End If
                                        End If
                                        If str.Length > 0 Then
                                            MessageBox.Show(Uword(L_LIST) & "ок сохранен в " & IIf(listf.Count > 1, vbCrLf & getLisStrings(listf), "файле " + str + " !"), "Информация", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                        Else
                                            frep.PrintSettings.ShowDialog = True
                                            frep.Show(True)
                                        End If
                                    End If
                                    frep.Dispose()
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MSGError(Reflection.MethodBase.GetCurrentMethod.ToString() & vbCrLf & ex.Message, "", True)
        Finally
            If txDB.IsConnected Then txDB.Close()
            listTempFiles.Add(tmpDB)
        End Try
        Return res
    End Function

    Public Function getExpFileName(typ_data As String, Optional ext As String = "") As String
        Dim rfld As Boolean = (ext.Length > 0)
        Dim filter As String = IIf(rfld, " *" + ext + " (*" + ext + ")|*" + ext + "| Все (*.*)|*.*", "")
        Dim nvf As String = DialogSaveFile("", "", "Сохранить под именем..", filter, 1)
        Dim expf As String
        If nvf.Trim.Length = 0 Then
            expf = Format(Date.Now, "yyMMdd") + "_" + typ_data + "_list"
        Else
            expf = chkPath(Path.GetDirectoryName(nvf)) + Path.GetFileNameWithoutExtension(nvf)
        End If
        Return expf
    End Function

    Public Function funcAutoPilot() As Boolean
        Dim EndView As Date = cFILTER.fDateEnd
        Dim BeginView As Date = cFILTER.fDateBegin
        Dim dToday As Date = Date.Today
        Dim dLimit As Date = dToday.AddDays(-1825)
        Try
            Dim odl As New Date(315253728000000000)
            Dim rds As DbDataReader = db.dbSelect("select max(operdate) as od from oborot where idcln=" & ClientUS.idClient, True)
            If (rds.HasRows) Then
                rds.Read()
                odl = db.getFldDate(rds.Item(0))
            End If
            rds.Close()
            If BeginView < dLimit Then BeginView = dLimit
            If EndView < dLimit Then EndView = dLimit
            Dim dif As Integer = EndView.Subtract(BeginView).Days
            If dif > 365 Then
                BeginView = EndView.AddDays(-365)
            End If
            If EndView > dToday Then EndView = dToday

            If (odl >= BeginView And odl <= EndView) Then
                Dim sql_cw() As String = {}
                Dim cStCntWD As Integer = ClientUS.GetSCH_PP(sql_cw, True)
                Dim cntWD As Integer = 0
                rds = db.dbSelect("select COUNT(*) AS cnt from oborot where " & DatesSQLWhere(BeginView, odl, "operdate") & " AND idcln=" & ClientUS.idClient & " AND " & db.getLengthText("ls"), True)
                If (rds.HasRows) Then
                    rds.Read()
                    Integer.TryParse(rds.Item(0).ToString, cntWD)
                End If
                rds.Close()

                Dim sum_p As Integer = cStCntWD * (odl.Subtract(BeginView).Days - getCountWeekEnds(BeginView, odl))

                If cntWD >= sum_p Then
                    BeginView = odl
                End If
            End If

            If flagModeIsAuto Then
                If BeginView > Today.AddDays(-iAutoModePeriod) Then BeginView = Today.AddDays(-iAutoModePeriod)
            End If

            CreateRqOborot(BeginView, EndView, "", True)
            StartSeans()

        Catch ex As Exception
            MSGError("[funcAutoPilot]: " & ex.Message, "", True)
        End Try

    End Function

    Public Function AnalisRQ(dt0 As Date, dt1 As Date, ByRef stext As String) As Boolean
        Const MINUTES_FOR_QUERY As Integer = 5
        Dim res As Boolean = True
        Try
            If SendRQ Is Nothing Then
                SendRQ = New clsO
            End If
            Dim key As String = "k" & (dt0.ToShortDateString() + dt1.ToShortDateString() + stext.GetHashCode().ToString()).GetHashCode().ToString()

            Dim bdt As Long = CType(SendRQ(key), Long)
            Dim DateSend As Date = Date.FromBinary(bdt)
            If bdt <> 0 Then
                If DateTime.Now.Subtract(DateSend).TotalMinutes >= MINUTES_FOR_QUERY Then
                    SendRQ.Remove(key)
                Else
                    Return False
                End If
            End If
            bdt = DateTime.Now.ToBinary()
            SendRQ.Add_new(key, bdt, False)
        Catch ex As Exception

        End Try
        Return res
    End Function

    Public Function StartItask(url As String) As Boolean
        Dim res As Boolean = False
        Try
            Dim TAsc As New Process
            TAsc.StartInfo = New ProcessStartInfo(url)
            TAsc.Start()
            res = (TAsc.Id > 0)
        Catch ex As Exception

        End Try
        Return res
    End Function

    Public Function chkDocActual(ByRef pl As clsPlatd, isReadOnly As Boolean, Optional isShow As Boolean = True) As Boolean
        Dim res As Boolean = False
        Dim msg As String = Uword(L_DOC) & " был изменен, возможно с другого компьютера"
        If CType(pl.Docstat, G_STAT_DOC_LETTER) < G_STAT_DOC_LETTER.GB_SDL_TDOC_ONLY Then
            Dim pd As clsPlatd = getDocFromBase(pl)
            If Not (pd.IDPlatd = -1) Then
                If String.Compare(pd.Nazn, pl.Nazn, True) = 0 Then
                    If String.Compare(pd.nalog.ToStr("", False), pl.nalog.ToStr("", False), True) = 0 Then
                        If Not isReadOnly Then pl.From(pd, False)
                        msg = ""
                    End If
                End If
            Else
                msg = Uword(L_DOC) & " не найден в " & L_BAZA & "е данных.."
            End If
            If msg.Length > 0 Then
                If isShow Then MessageBox.Show(msg, "Внимание", MessageBoxButtons.OK, MessageBoxIcon.Information)
                res = False
            Else
                res = True
            End If
        Else
            res = True
        End If
        Return res
    End Function

    Function getDocFromBase(ByRef pl As clsPlatd) As clsPlatd
        Dim res As New clsPlatd
        res.IDPlatd = -1
        res.SatusEdit = G_STATUS_EDIT.GB_SE_CANCEL
        Try
            Dim rd As DbDataReader
            Dim str_sql As String = "select * from platd where idcln=" & ClientUS.idClient & " AND IDDoc=" & pl.IDPlatd &
                " AND docstat='" & CInt(pl.Docstat) & "' AND splat=" & NumSQL(pl.SPLAT) & " AND TDoc='" & Replace(pl.TDOC, "'", "''") & "' AND ( " &
                DateSQL(pl.DPLAT, "dplat", True) & ") AND NPLAT='" & Replace(pl.NPLAT, "'", "''") & "' AND RSCHA='" & Replace(pl.a.RSCH, "'", "''") & "' AND RSCHB='" & Replace(pl.b.RSCH, "'", "''") &
                "' AND BICB='" & Replace(pl.b.Bank.BIC, "'", "''") & "'"
            rd = db.dbSelect(str_sql, True)
            If Not (rd Is Nothing) Then
                If rd.HasRows Then
                    rd.Read()
                    res.FromFields(rd)
                    rd.Close()
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.ToString & " - " & ex.Message, L_ERR & "", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return res
    End Function

    Public Function isUpdate(Optional isReadOnly As Boolean = False) As Boolean
        Dim res As Boolean = False
        Dim sNewExe As String = pathData & "\MAIL\" & My.Application.Info.AssemblyName & "." & NEW_EXE
        Dim sOldExe As String = pathWork & My.Application.Info.AssemblyName & "." & OLD_EXE
        hiddenTx += "pathData=" & pathData & vbCrLf
        hiddenTx += "pathWork=" & pathWork & vbCrLf
        hiddenTx += "OSPlatform=" & My.Computer.Info.OSPlatform & vbCrLf
        Try
            If myFname.Length = 0 Then myFname = My.Application.Info.AssemblyName
            myFInfo = FileVersionInfo.GetVersionInfo(pathWork & myFname & "." & NEW_EXE)
            hiddenTx += "My.FileName=" & myFInfo.FileName & vbCrLf
            hiddenTx += "My.IsDebug=" & myFInfo.IsDebug & vbCrLf
            If IO.File.Exists(sOldExe) Then
                Dim v_old As String = getVersionBclient(sOldExe)
                If v_old.Length = 0 Then
                    v_old = OLD_EXE
                    hiddenTx += "old_prog=OLD_EXE" & vbCrLf
                Else
                    v_old = v_old.Replace(".", "_")
                    Dim bres As Boolean = MoveFile(sOldExe, pathData & "\BACKUP\" & My.Application.Info.AssemblyName & "_" & v_old & "." & NEW_EXE, True)
                    hiddenTx += "bres(" & bres & ")=Move(" + sOldExe + ")-> " & pathData & "\BACKUP\" & My.Application.Info.AssemblyName & "_" & v_old & "." & NEW_EXE & vbCrLf
                End If
            End If
            Dim newf As String
            If Not IO.File.Exists(sNewExe) Then
                Dim modules() As String = FindClientExe(pathData & "\MAIL\")
                hiddenTx += "\MAIL\: modules.Length=" + modules.Length.ToString() + vbCrLf
                If modules.Length > 0 Then
                    newf = ""
                    For i As Integer = 0 To modules.Length - 1
                        hiddenTx += "modules[" + i.ToString + "]=" + modules(i) + " - "
                        If isNewVersion(modules(i)) Then
                            newf = modules(i)
                            hiddenTx += "новый" + vbCrLf
                        End If
                    Next
                    If newf.Length = 0 Then Return res
                Else
                    Return res
                End If
            Else
                newf = sNewExe
            End If

            If Not isNewVersion(newf) Then Return res
            If isReadOnly Then
                res = True
            Else
                IO.File.Move(pathWork & myFname & ".exe", pathWork & My.Application.Info.AssemblyName & "." & OLD_EXE)
                hiddenTx += "Rename(" & myFname & ".exe -> " & My.Application.Info.AssemblyName & "." & OLD_EXE + ")" & vbCrLf
                Dim bres As Boolean = MoveFile(newf, pathWork & My.Application.Info.AssemblyName + ".exe", False)
                If bres Then
                    res = True
                Else
                    MoveFile(pathWork & My.Application.Info.AssemblyName & "." & OLD_EXE, pathWork & myFname & ".exe", False)
                    hiddenTx += "Rename Back(" & myFname & ".exe)" & vbCrLf
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, L_ERR & " при замене программы на новую", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return res
    End Function

    Public Function StartUpdater() As Boolean
        Dim bres As Boolean = False
        If id_updater > 0 Then
            bres = FindTask(id_updater)
        End If
        If Not bres Then
            Dim addparam As String = ""
            If opt.ProxyEnable Then
                If opt.ProxyUser.Trim.Length > 0 Then
                    addparam += " /" + PARAM_PROXY_USER + "=" + opt.ProxyUser
                End If
                If opt.ProxyPsw.Length > 0 Then
                    addparam += " /" + PARAM_PROXY_PSW + "=" + opt.ProxyPsw
                End If
                If opt.ProxyAddress.Length > 0 Then
                    addparam += " /" + PARAM_PROXY_ADDR + "=" + opt.ProxyAddress
                End If
                If opt.ProxyPort > 0 Then
                    addparam += " /" + PARAM_PROXY_PORT + "=" & opt.ProxyPort
                End If
            End If
            id_updater = CreateProcessNoWait(pathWork & NAME_UPDATER, PARAM_AUTO + addparam, "")
            If id_updater > 0 Then StartTimer(ITIMER_UPDATE)
        End If
        Return (id_updater > 0)
    End Function

    Public Function UpdateRuning() As Boolean
        Dim res As Boolean = True
        If FindTask(id_updater) Then

        Else
            KillTimer(ITIMER_UPDATE)
            res = False
            id_updater = 0
            ClientUS.SaveDtUpd()
            If isUpdate(True) Then
                If DialogResult.Yes = MessageBox.Show("Получена новая версия программы" & vbCrLf & "запустить ее сейчас?", "Информация", MessageBoxButtons.YesNo, MessageBoxIcon.Question) Then
                    Restart()
                End If
            End If
        End If
        Return res
    End Function

    Public Sub Restart()
        If IsExit() Then
            CreateProcessNoWait(pathWork & My.Application.Info.AssemblyName & ".exe", "", "")
            IfrmStart.Close()
        End If
    End Sub

    Function getSqlText(ByRef slist() As String) As String
        Dim s As String = ""
        For i As Integer = 0 To slist.Length - 1
            If Not String.IsNullOrEmpty(slist(i)) Then
                s += "'" + Replace(slist(i), "'", "''") + "',"
            End If
        Next
        If s.Length > 1 Then
            Dim pos As Integer = s.LastIndexOf(",")
            s = s.Substring(0, pos)
        End If
        Return s
    End Function

    Function SyncDocs(dt1 As Date, dt2 As Date, shets As String) As Boolean
        Dim res As Boolean = False
        If dt1 <> dt2 Then Return False
        If dt1 = Date.Today Then Return False
        If shets.Trim.Length < 1 Then Return False
        Try
            Dim sh() As String = shets.Split(";"c)
            Dim sh_list As String = getSqlText(sh)
            If sh_list.Length < 1 Then Return False
            Dim str_sql As String = " from platd where " & DateSQL(dt1, "operdate", False) & " AND (RSCHA IN (" & sh_list & ") OR RSCHB IN (" & sh_list & "))" & " AND DOCSTAT IN (" & getSqlText(New String() {CInt(G_STAT_DOC_LETTER.GB_SDL_PRINT).ToString, CInt(G_STAT_DOC_LETTER.GB_SDL_DISKETTE).ToString, CInt(G_STAT_DOC_LETTER.GB_SDL_INTERNETBANK).ToString, CInt(G_STAT_DOC_LETTER.GB_SDL_FAX).ToString}) & " )"
            Dim rd As DbDataReader = db.dbSelect("select count(*)" & str_sql, True)
            If rd.HasRows Then
                rd.Read()
                Dim cnt_rec As Integer = 0
                Integer.TryParse(rd.Item(0), cnt_rec)
                If cnt_rec > 0 Then
                    res = db.dbExec("delete" & str_sql)
                End If
            End If
            rd.Close()
        Catch ex As Exception

        End Try
        Return res
    End Function

    Function SearchKeysInComp(spath As String, name_key As String) As String
        Dim res As String = ""
        Try
            Dim rootPath As String = Path.GetPathRoot(spath)
            Dim drvs() As DriveInfo = DriveInfo.GetDrives
            For Each cdisk As DriveInfo In drvs
                If cdisk.DriveType = DriveType.Removable And cdisk.IsReady Then
                    If rootPath.StartsWith(cdisk.RootDirectory.Name, StringComparison.InvariantCultureIgnoreCase) = False Then
                        Dim fObr As String = cdisk.RootDirectory.Name & spath.Substring(rootPath.Length)
                        If File.Exists(fObr & name_key) Then
                            res = fObr
                            Exit For
                        End If
                    End If
                End If
            Next
        Catch ex As Exception

        End Try
        Return res
    End Function

    Function IsDiskOK(spath As String) As Boolean
        Dim res As Boolean = False
        Try
            Dim rootPath As String = Path.GetPathRoot(spath)
            Dim drvs() As DriveInfo = DriveInfo.GetDrives
            For Each cdisk As DriveInfo In drvs
                If rootPath.StartsWith(cdisk.RootDirectory.Name, StringComparison.InvariantCultureIgnoreCase) Then
                    Select Case cdisk.DriveType
                        Case DriveType.Removable, DriveType.CDRom, DriveType.Ram
                            res = True
                        Case Else

                    End Select
                    Exit For
                End If
            Next
        Catch ex As Exception

        End Try
        Return res
    End Function
End Module
