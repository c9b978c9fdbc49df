' Holds one client's program settings, loads them from the data folder, lets the user edit them in
' the frmOptions dialog and writes them back. LoadOptions takes the client id from ClientUS, then
' FromINI either migrates a Client.xml list once (load it, move it to BACKUP, rewrite it as
' Client.cfg) or reads Client.cfg, whose client sections are key=value text in code page 1251. A
' save through ToINI rereads the whole file, replaces or appends this client's section, drops ids
' ClientUS no longer reports and copies this instance's connection, proxy and window settings into
' every other section before rewriting the file. A snapshot taken at load in started_options
' bounds DocNumberPrev and seeds NewClient, and a change of the document number is written to disk
' at once.
Imports System.IO
Imports System.Xml.Serialization
Public Class clsOptions
    ''' <summary>
    ''' Format selectors for SetNameINIfile and FromINI: the XML value picks Client.xml, the
    ''' key-pair value picks Client.cfg.
    ''' </summary>
    Private Const CFORMAT_PARAMS_XML As Short = 0
    Private Const CFORMAT_PARAMS_KEYPAR As Short = 1

    ''' <summary>
    ''' Written by ToINInext before each client's block and used by LoadListOptions to split the
    ''' file back into blocks, so it must not appear inside any saved value.
    ''' </summary>
    Private Const CKEYPAR_SECTION As String = "[0]" & vbCrLf
    ''' <summary>
    ''' Keys of the key=value lines that _To writes and _From looks up. A key's string is what ties
    ''' a stored value to its field, so changing one makes older files lose that value on the next
    ''' read; a new setting needs a new, unused key.
    ''' </summary>
    Private Const CK_IDCLIENT As String = "_1"
    Private Const CK_COMUPDATEBANK As String = "_2"
    Private Const CK_COMTRACKMOUSE As String = "_3"
    Private Const CK_COMDATEFORMAT As String = "_4"
    Private Const CK_COMFORMSETTING As String = "_5"
    Private Const CK_COMLVGRIDLINES As String = "_6"
    Private Const CK_COMONEDAY As String = "_7"

    Private Const CK_COMFILTERSCHET As String = "_8"
    Private Const CK_COMFILTERDATEBEGINMINUS As String = "_9"
    Private Const CK_COMDAYCOPYBD As String = "_10"

    Private Const CK_IPADDRESS As String = "_11"
    Private Const CK_IPPORT As String = "_12"
    Private Const CK_IPCOUNT As String = "_13"
    Private Const CK_IPTIMEOUT As String = "_14"
    Private Const CK_SAVEXY As String = "_15"
    Private Const CK_SCRX As String = "_16"
    Private Const CK_SCRY As String = "_17"
    Private Const CK_POSTMIN As String = "_18"

    Private Const CK_PROXYADDRESS As String = "_19"
    Private Const CK_PROXYENABLE As String = "_20"
    Private Const CK_PROXYPORT As String = "_21"
    Private Const CK_PROXYPSW As String = "_22"
    Private Const CK_PROXYUSER As String = "_23"

    Private Const CK_DOCNUMBERAUTO As String = "_24"
    Private Const CK_DOCENABLEEDITREKV As String = "_25"

    Private Const CK_DOCSUMPRINT As String = "_26"
    Private Const CK_DOCNDS As String = "_27"
    Private Const CK_DOC_NUMBER As String = "_28"
    Private Const CK_DOCRAZD As String = "_29"

    Private Const CK_DOCIPATH As String = "_30"
    Private Const CK_DOCIFILE As String = "_31"
    Private Const CK_DOCEPATH As String = "_32"
    Private Const CK_DOCEFILE As String = "_33"

    Private Const CK_DOCPRINTFONT As String = "_34"
    Private Const CK_DOCNUMOFCOPIES As String = "_35"
    Private Const CK_DOCPRIORITY As String = "_36"

    Private Const CK_DOCVIDPLAT As String = "_37"
    Private Const CK_DOCSCHETA As String = "_38"
    Private Const CK_DOCIMPDELETEFILE As String = "_39"
    Private Const CK_DOCIMPDELETEDOC As String = "_40"
    Private Const CK_DOCIMPEXPFORMAT As String = "_41"

    Private Const CK_DOCIMPSIGNDOC As String = "_42"
    Private Const CK_ISPRINTPREVIEW As String = "_43"
    Private Const CK_ISVIEWNORECIEVEDDOCS As String = "_44"

    Private Const CK_PROTOCOLSTART As String = "_45"
    Private Const CK_PROTOCOLCONNECT As String = "_46"
    Private Const CK_PROTOCOLRECSENDFILES As String = "_47"
    Private Const CK_PROTOCOLINNMESSAGE As String = "_48"
    Private Const CK_PROTOCOLDAYSSAVE As String = "_49"

    Private Const CK_SECEXTSERTIFICATE As String = "_50"

    Private Const CK_SKEYPATHDOC As String = "_51"
    Private Const CK_SKEYPATH As String = "_52"
    Private Const CK_COMADDOUTMESS As String = "_53"
    Private Const CK_COMDOCANDSCHET As String = "_54"
    Private Const CK_MESSAGEDELETEDAYS As String = "_55"
    Private Const CK_MESSAGEDELETEPLATD As String = "_56"
    Private Const CK_MESSAGEDELETESCHET As String = "_57"
    Private Const CK_MESSAGEDELETEBANKS As String = "_58"
    Private Const CK_MESSAGEDELETECURS As String = "_59"
    Private Const CK_STARTNOWFORNEWMESSAGE As String = "_60"

    Private Const CK_DOCADDRESS As String = "_61"
    Private Const CK_MSGFILEPATH As String = "_62"

    Private Const CK_MESSAGECONFIRM As String = "_63"
    Private Const CK_AUTOUPDATE As String = "_64"

    Private Const CK_ADDEPAFTEREPDOP As String = "_65"
    Private Const CK_DOCSENDDOCSTOSIGNBYEMAIL = "_66"
    Private Const CK_DOCSENDDOCSTOSIGNEMAIL = "_67"
    Private Const CK_DOCSENDDOCSTOSIGNPATH = "_68"
    Private Const CK_SHOWFORMINMESSAGE = "_69"
    Private Const CK_DOCEXITSIGNDOC = "_70"

    ''' <summary>
    ''' The dialog exists only while EditOptions runs; setFormParams and ReadFormParams rely on it
    ''' being set there.
    ''' </summary>
    Private f As frmOptions

    Public Sub New()

    End Sub
    ''' <summary>
    ''' File name under pathData and its BACKUP name, both set by SetNameINIfile; the load and save
    ''' paths reset them, so between calls they hold whichever format was used last.
    ''' </summary>
    Private mNameINI As String = ""
    Private mNameOLD_INI As String = ""
    ''' <summary>
    ''' Culture captured when the instance is built; its date separator shapes ComDateFormat's
    ''' default and the three choices in the date-format box. Field initializers run in declaration
    ''' order, so dtf must stay above ComDateFormat.
    ''' </summary>
    Private cf As Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
    Private dtf As Globalization.DateTimeFormatInfo = cf.DateTimeFormat

    ''' <summary>
    ''' True while values have changed since the last successful write; isExit saves only when it is
    ''' set, and SaveOptions clears it on success.
    ''' </summary>
    Private isModify As Boolean = False

    Private mKeyPathDoc As String = ""
    Private mKeyPath As String = ""
    ''' <summary>
    ''' Copy of this client's values as first loaded from file, set only by the two list loaders
    ''' when not in search mode; it stays Nothing if this client had no section.
    ''' </summary>
    Private started_options As clsOptions

    Public ComUpdateBank As Boolean = True
    Public ComTrackMouse As Boolean = False
    ''' <summary>
    ''' Default built from the culture's separator, for example dd.MM.yyyy where the separator is a
    ''' dot; it is the third entry that setFormParams offers.
    ''' </summary>
    Public ComDateFormat As String = "dd" & dtf.DateSeparator & "MM" & dtf.DateSeparator & "yyyy"
    Public ComFormSetting As Boolean = True
    Public ComLVGridLines As Boolean = True
    Public ComOneDay As Boolean = False
    Public ComFilterSchet As String = L_ALL_RSCHET
    ''' <summary>
    ''' Encodes the filter's start: 0, -1 and -2 pick the first three entries of cmbFilterDateBegin,
    ''' any other value is a number of days shown in the text box. The default 5 therefore means
    ''' five days.
    ''' </summary>
    Public ComFilterDateBeginMinus As Short = 5
    Public ComDayCopyBD As Short = 5
    Public IsViewNoRecievedDocs As Boolean = False
    Public idClient As Integer = 0
    Public IPAddress As String = "203.0.113.10"
    Public IPPort As Integer = 21198
    Public IPCount As Short = 3
    Public IPTimeOut As Short = 5
    Public SaveXY As Boolean = True
    Public ScrX As Integer = 0
    Public ScrY As Integer = 0
    Public PostMin As Boolean = False
    Public ProxyAddress As String = ""
    Public ProxyPort As Integer = 0
    Public ProxyUser As String = ""
    Public ProxyPsw As String = ""
    Public ProxyEnable As Boolean = False
    Public isAutoUpdate As Boolean = True
    Public ShowFormInMessage As Boolean = True
    Public DocNumberAuto As Boolean = True
    Public DocEnableEditRekv As Boolean = False
    Public DocSumPrint As Boolean = True
    Public DocNDS As Short = 18
    ''' <summary>
    ''' Backing field of Doc_Number; From and _From set it directly so that copying or loading does
    ''' not trigger the immediate save done by the property setter.
    ''' </summary>
    Private _doc_number As Short = 1
    ''' <summary>
    ''' Index of the field separator: 0 is ';', 1 is a tab, anything else '|' (see getRazd); it is
    ''' also the selected index of ComboRazd.
    ''' </summary>
    Public DocRazd As Short = 2
    Public DocIPath As String = ""
    Public DocIFile As String = ""
    Public DocEPath As String = ""
    Public DocEFile As String = ""
    Public DocPrintFont As String = ""
    Public DocNumOfCopies As Short = 1
    ''' <summary>
    ''' Kept in 1 to 5 when loaded or copied; From and _From turn any other value into 5.
    ''' </summary>
    Public DocPriority As Short = 5
    Public DocVidPlat As String = vid_plat(0)
    Public DocSchetA As String = ""
    Public DocIMPDeleteFile As Boolean = False
    Public DocIMPDeleteDoc As Boolean = False
    ''' <summary>
    ''' 2 checks optDocFormat1C in the dialog and any other value checks optDocFormatPerm;
    ''' ReadFormParams stores only 1 or 2.
    ''' </summary>
    Public DocIMPEXPFormat As Short = 2
    Public DocIMPSignDoc As Boolean = True
    Public DocExitSignDoc As Boolean = True
    Public IsPrintPreview As Boolean = True
    Public DocAddr As String = ""
    Public AddEPAfterEPDop As Boolean = True
    Public DocSendDocsToSignByEMail As Boolean = False
    Public DocSendDocsToSignEMail As String = ""
    Public ProtocolStart As Boolean = True
    Public ProtocolConnect As Boolean = True
    Public ProtocolRecSendFiles As Boolean = True
    Public ProtocolINNMessage As Boolean = True
    ''' <summary>
    ''' Not below 14 after a load or a dialog edit; smaller values are raised to 14.
    ''' </summary>
    Public ProtocolDaysSave As Short = 14
    Public SECExtSertificate As String = "TXT"
    Public ComAddOUTMess As Boolean = False
    Public ComDocAndSchet As Boolean = False
    Public MessageDeleteDays As Short = 10
    Public MessageDeletePlatd As Boolean = True
    Public MessageDeleteSchet As Boolean = True
    Public MessageDeleteBanks As Boolean = True
    Public MessageDeleteCurs As Boolean = True
    Public StartNowForNewMessage As Boolean = True
    Public MsgFilePath As String = ""
    Public MessageConfirm As Boolean = True

    ''' <summary>
    ''' Setting a different number saves the whole settings file at once through ToINI; isModify
    ''' ends up True only if that write failed. Assigning the same value does nothing.
    ''' </summary>
    Public Property Doc_Number() As Short
        Get
            Doc_Number = _doc_number
        End Get
        Set(ByVal value As Short)
            If value <> _doc_number Then
                _doc_number = value
                isModify = Not ToINI()
            End If
        End Set
    End Property

    Private _DocSendDocsToSignPath As String = ""
    ''' <summary>
    ''' Reading this property creates the folder when it does not exist; a failing creation, such as
    ''' for an empty path, is swallowed and the stored text is still returned. From and _To read it,
    ''' so copying or saving settings can also create the folder.
    ''' </summary>
    Public Property DocSendDocsToSignPath() As String
        Get
            If Not System.IO.Directory.Exists(_DocSendDocsToSignPath) Then
                Try
                    System.IO.Directory.CreateDirectory(_DocSendDocsToSignPath)
                Catch ex As Exception

                End Try

            End If
            DocSendDocsToSignPath = _DocSendDocsToSignPath
        End Get
        Set(ByVal value As String)
            _DocSendDocsToSignPath = value
        End Set
    End Property

    ''' <summary>
    ''' Gives 1 instead of 0: the getter stores 1 through Doc_Number, which saves the file, and then
    ''' sets isModify regardless, so isExit will save once more.
    ''' </summary>
    Public Property DocNumber() As Short
        Get
            If Doc_Number = 0 Then
                Doc_Number = 1
                isModify = True
            End If
            DocNumber = Doc_Number 'сначала проверка, потом возврат
        End Get
        Set(ByVal value As Short)
            Doc_Number = value
        End Set
    End Property

    ''' <summary>
    ''' Both key path setters only mark the change; the value reaches the file on the next save.
    ''' </summary>
    Public Property sKeyPathDoc() As String
        Get
            sKeyPathDoc = mKeyPathDoc
        End Get
        Set(ByVal value As String)
            mKeyPathDoc = value
            isModify = True
        End Set
    End Property

    Public Property sKeyPath() As String
        Get
            sKeyPath = mKeyPath
        End Get
        Set(ByVal value As String)
            mKeyPath = value
            isModify = True
        End Set
    End Property

    ''' <summary>
    ''' Goes through Doc_Number, so each increment is written to the settings file right away.
    ''' </summary>
    Public Sub DocNumberNext()
        Doc_Number += 1S
    End Sub

    ''' <summary>
    ''' Steps the number back only below the value loaded at start: with a loaded number of 10,
    ''' DocNumberPrev(7) or (9) sets it, while 10, 0 or any larger value is ignored; nothing happens
    ''' if no section was loaded.
    ''' </summary>
    Public Sub DocNumberPrev(value As Short)
        If value > 0 And Not started_options Is Nothing AndAlso started_options.Doc_Number >= value + 1 Then
            Doc_Number = value
        End If
    End Sub

    Public Function LoadOptions() As Boolean
        ' The id must be set first: both loaders pick this client's section by comparing each
        ' entry's idClient with it.
        idClient = ClientUS.idClient

        ' XML is tried first so that an existing Client.xml is migrated; once it has been moved to
        ' BACKUP this fails and the Client.cfg reader runs.
        LoadOptions = FromINI()
        If Not LoadOptions Then
            LoadOptions = FromINI(CFORMAT_PARAMS_KEYPAR)
        End If
    End Function

    Public Function SaveOptions() As Boolean
        ' Returns True when the write succeeded, and only then clears the pending-change flag.
        isModify = Not ToINI()
        SaveOptions = Not isModify
    End Function
    ''' <summary>
    ''' Shows the options dialog modally and returns whether the dialog reported a change, even if
    ''' reading or saving the values then failed. Saving happens only after ReadFormParams accepts
    ''' every box.
    ''' </summary>
    Public Function EditOptions() As Boolean

        f = New frmOptions
        ' setFormParams and ReadFormParams fill from and write into the shared opt, while
        ' SaveOptions writes Me; the edited values reach the file through this call when this
        ' instance is opt.
        setFormParams()
        f.ShowDialog()
        EditOptions = f.isModify
        If f.isModify Then
            If ReadFormParams() Then
                ' ClientUS is saved too because ReadFormParams has written INN, KPP and OKATO into
                ' it.
                ClientUS.SaveRecv()
                SaveOptions()
            End If
        End If
        f.Dispose()
        f = Nothing
    End Function
    ''' <summary>
    ''' Writes pending changes only when isModify is set, for example after ForceSave, a key path
    ''' change or a failed save.
    ''' </summary>
    Public Function isExit() As Boolean
        If isModify Then
            SaveOptions()
        End If
    End Function

    ''' <summary>
    ''' Copies the settings fields from src. With isNewClient the target keeps its own automatic
    ''' numbering, detail editing, document number, DocSchetA, IsViewNoRecievedDocs and idClient.
    ''' Key paths are copied field to field, so isModify is not touched. A new setting has to be
    ''' added here as well as in _To and _From, or a save loses it for clients that already have a
    ''' section.
    ''' </summary>
    Public Sub From(ByRef src As clsOptions, Optional ByVal isNewClient As Boolean = False)
        With Me
            .ComUpdateBank = src.ComUpdateBank
            .ComTrackMouse = src.ComTrackMouse
            .ComDateFormat = src.ComDateFormat
            .ComFormSetting = src.ComFormSetting
            .ComLVGridLines = src.ComLVGridLines
            .ComOneDay = src.ComOneDay
            .ComFilterSchet = src.ComFilterSchet
            .ComFilterDateBeginMinus = src.ComFilterDateBeginMinus
            .ComDayCopyBD = src.ComDayCopyBD

            .IPAddress = src.IPAddress
            .IPPort = src.IPPort
            .IPCount = src.IPCount
            .IPTimeOut = src.IPTimeOut
            .SaveXY = src.SaveXY
            .ScrX = src.ScrX
            .ScrY = src.ScrY
            .PostMin = src.PostMin

            .ProxyAddress = src.ProxyAddress
            .ProxyEnable = src.ProxyEnable
            .ProxyPort = src.ProxyPort
            .ProxyPsw = src.ProxyPsw
            .ProxyUser = src.ProxyUser

            If Not isNewClient Then .DocNumberAuto = src.DocNumberAuto
            If Not isNewClient Then .DocEnableEditRekv = src.DocEnableEditRekv

            .DocSumPrint = src.DocSumPrint

            .DocNDS = src.DocNDS
            If Not isNewClient Then ._doc_number = src._doc_number
            .DocRazd = src.DocRazd

            .DocIPath = src.DocIPath
            .DocIFile = src.DocIFile
            .DocEPath = src.DocEPath
            .DocEFile = src.DocEFile

            .DocPrintFont = src.DocPrintFont
            .DocNumOfCopies = src.DocNumOfCopies
            .DocPriority = src.DocPriority
            ' Example: a source priority of 0 or 9 becomes 5.
            If .DocPriority < 1 Or .DocPriority > 5 Then .DocPriority = 5

            .DocVidPlat = src.DocVidPlat
            If Not isNewClient Then .DocSchetA = src.DocSchetA

            .DocIMPDeleteFile = src.DocIMPDeleteFile
            .DocIMPDeleteDoc = src.DocIMPDeleteDoc
            .DocIMPEXPFormat = src.DocIMPEXPFormat

            .DocIMPSignDoc = src.DocIMPSignDoc
            .DocAddr = src.DocAddr

            .IsPrintPreview = src.IsPrintPreview
            .DocExitSignDoc = src.DocExitSignDoc
            If Not isNewClient Then .IsViewNoRecievedDocs = src.IsViewNoRecievedDocs

            .ProtocolStart = src.ProtocolStart
            .ProtocolConnect = src.ProtocolConnect
            .ProtocolRecSendFiles = src.ProtocolRecSendFiles
            .ProtocolINNMessage = src.ProtocolINNMessage
            .ProtocolDaysSave = src.ProtocolDaysSave

            .SECExtSertificate = src.SECExtSertificate

            .mKeyPathDoc = src.mKeyPathDoc
            .mKeyPath = src.mKeyPath
            .ComAddOUTMess = src.ComAddOUTMess
            .ComDocAndSchet = src.ComDocAndSchet

            .MessageDeleteDays = src.MessageDeleteDays
            .MessageDeletePlatd = src.MessageDeletePlatd
            .MessageDeleteSchet = src.MessageDeleteSchet
            .MessageDeleteBanks = src.MessageDeleteBanks
            .MessageDeleteCurs = src.MessageDeleteCurs
            .StartNowForNewMessage = src.StartNowForNewMessage

            .MsgFilePath = src.MsgFilePath
            .MessageConfirm = src.MessageConfirm
            .isAutoUpdate = src.isAutoUpdate
            .AddEPAfterEPDop = src.AddEPAfterEPDop
            .DocSendDocsToSignByEMail = src.DocSendDocsToSignByEMail
            .DocSendDocsToSignEMail = src.DocSendDocsToSignEMail
            ' Goes through the property, which reads src's getter and so may create src's folder.
            .DocSendDocsToSignPath = src.DocSendDocsToSignPath
            .ShowFormInMessage = src.ShowFormInMessage
            If Not isNewClient Then
                .idClient = src.idClient
            End If
        End With
    End Sub

    ''' <summary>
    ''' Only marks the settings as changed; the write happens in isExit.
    ''' </summary>
    Public Sub ForceSave()
        isModify = True
    End Sub

    ''' <summary>
    ''' Returns ';' for 0, a tab for 1 and '|' otherwise. An argument below 1, including an explicit
    ''' 0, is replaced by DocRazd, so getRazd(0) with DocRazd = 2 gives '|', and ';' comes only from
    ''' a DocRazd of 0.
    ''' </summary>
    Public Function getRazd(Optional ByVal idx As Short = -1) As String
        getRazd = "|"
        If idx < 1 Then idx = DocRazd
        Select Case idx
            Case 0
                getRazd = ";"
            Case 1
                getRazd = vbTab
        End Select
    End Function


    ''' <summary>
    ''' Writes a section for a new client id, seeded from the snapshot loaded at start or, if there
    ''' is none, from this instance. Returns False for an id below 1 or a failed write.
    ''' </summary>
    Public Function NewClient(ByVal id As Integer) As Boolean
        Dim item As clsOptions = Nothing

        NewClient = False
        If id < 1 Then Exit Function

        item = New clsOptions
        item.idClient = id
        ' isNewClient keeps the fresh defaults for the per-client values, so the new client starts
        ' at document number 1 with an empty DocSchetA.
        item.From(IIf(started_options Is Nothing, Me, started_options), True)

        ' The new item does its own save: finding no section with its id, ToINI appends it, and
        ' ToINInext keeps it only if ClientUS already reports that id; its connection settings are
        ' also copied into the other sections.
        NewClient = item.ToINI()
    End Function


    ''' <summary>
    ''' Fills the dialog from the shared opt and ClientUS. Several combo boxes are filled in a fixed
    ''' order whose indexes ReadFormParams relies on.
    ''' </summary>
    Private Function setFormParams() As Boolean
        Dim sForm As String
        Dim flag As Boolean
        Dim v As Object
        Dim be As clsSchet
        With ClientUS
            f.clnINN.Text = .INN
            f.clnKPP.Text = .KPP
            f.clnOKATO.Text = .OKATO
        End With

        With opt
            f.chkComTrackMouse.CheckState = IIf(.ComTrackMouse, CheckState.Checked, CheckState.Unchecked)
            f.chkComFormSetting.CheckState = IIf(.ComFormSetting, CheckState.Checked, CheckState.Unchecked)
            f.chkComLVGridLines.CheckState = IIf(.ComLVGridLines, CheckState.Checked, CheckState.Unchecked)
            f.chkOneDay.CheckState = IIf(.ComOneDay, vbChecked, vbUnchecked)
            ' Three formats, each shown as today's date, in the order short year, month name, full
            ' year; ReadFormParams maps indexes 0 to 2 back in the same order. A stored format
            ' matching none of them, compared without case, leaves the box unselected.
            sForm = "dd" & dtf.DateSeparator & "MM" & dtf.DateSeparator & "yy"
            f.cmbDateFormat.Items.Add(Format(System.DateTime.Today, sForm))
            If StrComp(.ComDateFormat, sForm, CompareMethod.Text) = 0 Then
                f.cmbDateFormat.SelectedIndex = 0
            End If
            sForm = "dd MMMM yyyy"
            f.cmbDateFormat.Items.Add(Format(System.DateTime.Today, sForm))
            If StrComp(.ComDateFormat, sForm, CompareMethod.Text) = 0 Then
                f.cmbDateFormat.SelectedIndex = 1
            End If
            sForm = "dd" & dtf.DateSeparator & "MM" & dtf.DateSeparator & "yyyy"
            f.cmbDateFormat.Items.Add(Format(System.DateTime.Today, sForm))
            If StrComp(.ComDateFormat, sForm, CompareMethod.Text) = 0 Then
                f.cmbDateFormat.SelectedIndex = 2
            End If

            f.txtComDayCopyBD.Text = .ComDayCopyBD

            ' The account filter shows account numbers, while opt stores account ids; GetNNSCH and
            ' GetNSCH convert between the two.
            With f.cmbFilterSchet
                v = ClientUS.Schets.GetEnumerator
                .Items.Clear()
                For Each v In ClientUS.Schets
                    be = v.value
                    If be.isClosed Then
                        ' A closed account is listed only if it closed at most 30 days before the
                        ' filter's start date: closed on 1 March with the filter from 20 March
                        ' gives 19 and is listed, closed on 1 January gives 78 and is not. Closed
                        ' accounts are not offered for DocSchetA.
                        If DateDiff("d", be.DateClose, cFILTER.fDateBegin) <= 30 Then
                            .Items.Add(be.NNSCH)
                        End If
                    Else
                        .Items.Add(be.NNSCH)
                        If be.isPP Then f.cmbSchetA.Items.Add(be.NNSCH)
                    End If
                Next
                ' The two 'all' entries follow the accounts, so the last item is L_ALL_SCHET.
                If .Items.Count >= 1 Then
                    .Items.Add(L_ALL_RSCHET)
                    .Items.Add(L_ALL_SCHET)
                    .Enabled = True
                Else
                    .Enabled = False
                End If
                ' A stored value that FindString does not find gives index -1, leaving the box
                ' without a selection. With no stored value and at least one account, the last
                ' entry, L_ALL_SCHET, is chosen.
                If Len(opt.ComFilterSchet) > 0 Then
                    If StrComp(opt.ComFilterSchet, L_ALL_SCHET) = 0 Then
                        .SelectedIndex = .FindString(L_ALL_SCHET)
                    ElseIf StrComp(opt.ComFilterSchet, L_ALL_RSCHET) = 0 Then
                        .SelectedIndex = .FindString(L_ALL_RSCHET)
                    Else
                        .SelectedIndex = .FindString(ClientUS.GetNNSCH(opt.ComFilterSchet))
                    End If
                ElseIf .Items.Count > 1 Then
                    .SelectedIndex = .Items.Count - 1
                End If
                .Visible = True
            End With
            ' Defaults to the first account added above and switches to the stored one when it
            ' resolves to a number; if that number is not in the list the index becomes -1.
            With f.cmbSchetA
                If .Items.Count > 0 Then .SelectedIndex = 0
                If Len(opt.DocSchetA) > 0 Then
                    If Len(ClientUS.GetNNSCH(opt.DocSchetA)) > 0 Then
                        .SelectedIndex = .FindString(ClientUS.GetNNSCH(opt.DocSchetA))
                    End If
                End If
            End With

            ' Entry order matters: ReadFormParams stores the negated index for the first three (0,
            ' -1, -2), and the fourth takes a day count from txtFilterDateBegin. The entries mean
            ' the date of the last document, Monday of the current week, the first day of the
            ' current month, and a span back from today.
            With f.cmbFilterDateBegin
                .Items.Add("Дата последнего документа")
                .Items.Add("Понедельник текущей недели")
                .Items.Add("1 число текущего месяца")
                .Items.Add("От текущей даты за")
                Select Case opt.ComFilterDateBeginMinus
                    Case 0
                        .SelectedIndex = 0
                    Case -1
                        .SelectedIndex = 1
                    Case -2
                        .SelectedIndex = 2
                    Case Else
                        .SelectedIndex = 3
                        f.txtFilterDateBegin.Text = opt.ComFilterDateBeginMinus
                End Select
            End With

            f.chkDocsMultiClients.CheckState = IIf(.IsViewNoRecievedDocs, CheckState.Checked, CheckState.Unchecked)
            ' The multi-client view option can be changed only when more than one client exists.
            f.chkDocsMultiClients.Enabled = ClientCount > 1

            f.cmbServers.Items.Add("ЗАО ЭР-Телеком Холдинг")
            f.cmbServers.Items.Add("ОАО Ростелеком")
            f.cmbServers.Items.Add("ЗАО КОМСТАР-Регионы")
            f.cmbServers.Items.Add("Произвольный")
            flag = False
            f.txtIPAddress.Text = .IPAddress

            ' Three fixed addresses select the first three server entries and lock the address and
            ' port boxes; any other address selects the last entry, the only case in which both
            ' boxes are editable.
            If StrComp(f.txtIPAddress.Text, "203.0.113.10") = 0 Then
                f.cmbServers.SelectedIndex = 0
            ElseIf StrComp(f.txtIPAddress.Text, "203.0.113.20") = 0 Then
                f.cmbServers.SelectedIndex = 1
            ElseIf StrComp(f.txtIPAddress.Text, "203.0.113.30") = 0 Then
                f.cmbServers.SelectedIndex = 2
            Else
                f.cmbServers.SelectedIndex = 3
                flag = True
            End If

            f.txtIPPort.Text = .IPPort
            f.txtIPCount.Text = .IPCount
            f.txtIPTimeOut.Text = .IPTimeOut

            f.txtIPAddress.Enabled = flag
            f.txtIPPort.Enabled = flag

            f.chkPost.CheckState = IIf(.SaveXY, CheckState.Checked, CheckState.Unchecked)
            f.chkPostVisible.CheckState = IIf(.PostMin, CheckState.Checked, CheckState.Unchecked)

            f.chkProxy.CheckState = IIf(.ProxyEnable, CheckState.Checked, CheckState.Unchecked)
            f.txtProxyIP.Text = .ProxyAddress
            f.txtProxyIP.Enabled = .ProxyEnable
            f.txtProxyLogin.Text = .ProxyUser
            f.txtProxyLogin.Enabled = .ProxyEnable
            f.txtProxyPort.Text = .ProxyPort.ToString
            f.txtProxyPort.Enabled = .ProxyEnable
            f.txtProxyPsw.Text = .ProxyPsw
            f.txtProxyPsw.Enabled = .ProxyEnable
            f.chkUpdate.CheckState = IIf(.isAutoUpdate, CheckState.Checked, CheckState.Unchecked)

            f.chkDocNumber.CheckState = IIf(.DocNumberAuto, CheckState.Checked, CheckState.Unchecked)
            f.chkDocEnableEditRekv.CheckState = IIf(.DocEnableEditRekv, CheckState.Checked, CheckState.Unchecked)
            f.txtDocNumber.Text = .Doc_Number
            f.txtDocNDS.Text = .DocNDS
            f.txtDocPriority.Text = .DocPriority
            f.ComboRazd.Items.Add(";")
            f.ComboRazd.Items.Add("{TAB}")
            f.ComboRazd.Items.Add("|")
            ' The three items follow getRazd's order, so DocRazd is used directly as the index.
            f.ComboRazd.SelectedIndex = .DocRazd

            f.chkIMPSignDoc.CheckState = IIf(.DocIMPSignDoc, CheckState.Checked, CheckState.Unchecked)
            f.chkIMPDeleteFile.CheckState = IIf(.DocIMPDeleteFile, CheckState.Checked, CheckState.Unchecked)
            f.cmbPochta.Items.AddRange(vid_plat)
            f.cmbPochta.Text = .DocVidPlat
            ' Any value other than 2 checks optDocFormatPerm, and the separator box is enabled
            ' only for that option.
            If .DocIMPEXPFormat = 2 Then
                f.optDocFormat1C.Checked = True
            Else
                f.optDocFormatPerm.Checked = True
            End If
            f.ComboRazd.Enabled = f.optDocFormatPerm.Checked

            ' Checked is Boolean; CheckState.Checked converts to True and CheckState.Unchecked,
            ' which is 0, to False, so these lines set the boxes as intended.
            f.ChkPreView.Checked = IIf(.IsPrintPreview, CheckState.Checked, CheckState.Unchecked)
            f.ChkCloseDoc.Checked = IIf(.DocExitSignDoc, CheckState.Checked, CheckState.Unchecked)
            f.txAddr.Text = .DocAddr

            f.chkProtocolStart.Checked = IIf(.ProtocolStart, CheckState.Checked, CheckState.Unchecked)
            f.chkProtocolConnect.Checked = IIf(.ProtocolConnect, CheckState.Checked, CheckState.Unchecked)
            f.chkProtocolFiles.Checked = IIf(.ProtocolRecSendFiles, CheckState.Checked, CheckState.Unchecked)
            f.chkProtocolINNMessage.Checked = IIf(.ProtocolINNMessage, CheckState.Checked, CheckState.Unchecked)
            f.txtProtocolDaysSave.Text = .ProtocolDaysSave
            ' The button appears only when a file named PUBLIC_B.<client id> exists in the MAIL
            ' folder under pathData.
            f.cmdNewKeyB.Visible = System.IO.File.Exists(pathData & "\MAIL\" & "PUBLIC_B." & ClientUS.idClient)
            f.lbExt.Text = "PUBLIC_K." & ClientUS.idClient & ".TXT"
            f.chkAddOUTMess.Checked = IIf(.ComAddOUTMess, CheckState.Checked, CheckState.Unchecked)
            f.chkDocAndSchet.Checked = IIf(.ComDocAndSchet, CheckState.Checked, CheckState.Unchecked)
            f.txtMessageDeleDays.Text = .MessageDeleteDays
            f.chkMessageDelete1.Checked = IIf(.MessageDeletePlatd, CheckState.Checked, CheckState.Unchecked)
            f.chkMessageDelete2.Checked = IIf(.MessageDeleteSchet, CheckState.Checked, CheckState.Unchecked)
            f.chkMessageDelete3.Checked = IIf(.MessageDeleteBanks, CheckState.Checked, CheckState.Unchecked)
            f.chkMessageDelete4.Checked = IIf(.MessageDeleteCurs, CheckState.Checked, CheckState.Unchecked)
            ' Called after the day count and the four deletion boxes already hold the loaded
            ' values.
            f.SetDelDays()
            f.chkSendNow.Checked = IIf(.StartNowForNewMessage, CheckState.Checked, CheckState.Unchecked)
            f.chkInMsgConfirm.Checked = IIf(.MessageConfirm, CheckState.Checked, CheckState.Unchecked)
            f.ChkAddEPAfterEPDop.Checked = .AddEPAfterEPDop
            ' The signing options are offered only when ClientUS.MAX_SIGN_DOC is above zero;
            ' otherwise their controls stay disabled and unfilled, and ReadFormParams still reads
            ' them back.
            f.ChkAddEPAfterEPDop.Visible = ClientUS.MAX_SIGN_DOC > 0
            If ClientUS.MAX_SIGN_DOC > 0 Then
                f.chkDocSendDocsToSignByEMail.Enabled = True
                f.chkDocSendDocsToSignByEMail.Checked = .DocSendDocsToSignByEMail
                f.txtDocSendDocsToSignEMail.Text = .DocSendDocsToSignEMail
                f.txtDocSendDocsToSignEMail.Enabled = f.chkDocSendDocsToSignByEMail.Checked

                f.txtDocSendDocsToSignPath.Text = .DocSendDocsToSignPath
                f.txtDocSendDocsToSignPath.Enabled = True
            Else
                f.chkDocSendDocsToSignByEMail.Enabled = False
                f.txtDocSendDocsToSignEMail.Enabled = False
                f.txtDocSendDocsToSignPath.Enabled = False
            End If
            f.chkShowFormInMessage.CheckState = IIf(.ShowFormInMessage, CheckState.Checked, CheckState.Unchecked)
        End With
    End Function

    ''' <summary>
    ''' Copies the dialog's values into the shared opt and into ClientUS. Text boxes are parsed
    ''' strictly, check boxes map to Booleans, and combo boxes to indexes or texts.
    ''' </summary>
    Private Function ReadFormParams() As Boolean
        ' Empty, non-numeric or out-of-range text in any parsed box ends in the Catch with False
        ' and an error message. The values that From copies get their previous values back in opt,
        ' as do INN, KPP and OKATO on ClientUS. EditOptions then saves neither.
        Dim prev As clsOptions = New clsOptions
        Dim prevINN = ClientUS.INN, prevKPP = ClientUS.KPP, prevOKATO = ClientUS.OKATO
        prev.From(opt)
        Try
            ReadFormParams = True

            With opt
                .ComTrackMouse = f.chkComTrackMouse.CheckState = CheckState.Checked
                .ComFormSetting = f.chkComFormSetting.CheckState = CheckState.Checked
                .ComLVGridLines = f.chkComLVGridLines.CheckState = CheckState.Checked
                .ComOneDay = f.chkOneDay.CheckState = vbChecked

                ' Indexes 0 to 2 become 0, -1 and -2; the fourth takes the typed day count, so
                ' typing 7 stores 7, while typing 0, -1 or -2 reloads as the matching preset.
                If f.cmbFilterDateBegin.SelectedIndex < 3 Then
                    .ComFilterDateBeginMinus = -f.cmbFilterDateBegin.SelectedIndex
                Else
                    .ComFilterDateBeginMinus = Short.Parse(f.txtFilterDateBegin.Text)
                End If
                ' Special entries are stored as their label; any other selection is converted from
                ' the shown account number to the account id.
                With f.cmbFilterSchet
                    If StrComp(.SelectedItem, modMain.L_ALL_SCHET) = 0 Then
                        opt.ComFilterSchet = modMain.L_ALL_SCHET
                    ElseIf StrComp(.SelectedItem, modMain.L_ALL_RSCHET) = 0 Then
                        opt.ComFilterSchet = modMain.L_ALL_RSCHET
                    Else
                        opt.ComFilterSchet = ClientUS.GetNSCH(.Text)
                    End If
                End With

                .ComDayCopyBD = Short.Parse(f.txtComDayCopyBD.Text)
                ' Negative day counts are stored as 0.
                If .ComDayCopyBD < 0 Then .ComDayCopyBD = 0

                ' ClientUS changes before the remaining boxes are parsed, which is why the Catch
                ' restores these three values as well.
                With ClientUS
                    .INN = f.clnINN.Text
                    .KPP = f.clnKPP.Text
                    .OKATO = f.clnOKATO.Text
                End With
                .IsViewNoRecievedDocs = f.chkDocsMultiClients.CheckState = CheckState.Checked

                ' An unselected box (-1) matches no case and keeps the previous format.
                Select Case f.cmbDateFormat.SelectedIndex
                    Case 0
                        .ComDateFormat = "dd" & dtf.DateSeparator & "MM" & dtf.DateSeparator & "yy"
                    Case 1
                        .ComDateFormat = "dd MMMM yyyy"
                    Case 2
                        .ComDateFormat = "dd" & dtf.DateSeparator & "MM" & dtf.DateSeparator & "yyyy"
                End Select
                .IPAddress = f.txtIPAddress.Text
                .IPPort = Integer.Parse(f.txtIPPort.Text)
                .IPCount = Short.Parse(f.txtIPCount.Text)
                .IPTimeOut = Short.Parse(f.txtIPTimeOut.Text)
                .SaveXY = f.chkPost.CheckState = CheckState.Checked
                .PostMin = f.chkPostVisible.CheckState = CheckState.Checked

                .ProxyEnable = f.chkProxy.CheckState = CheckState.Checked
                .ProxyAddress = f.txtProxyIP.Text

                ' An empty proxy port is allowed and stored as 0; the other port box must parse.
                If f.txtProxyPort.Text.Trim.Length > 0 Then
                    .ProxyPort = Integer.Parse(f.txtProxyPort.Text)
                Else
                    .ProxyPort = 0
                End If

                .ProxyUser = f.txtProxyLogin.Text
                .ProxyPsw = f.txtProxyPsw.Text
                .isAutoUpdate = f.chkUpdate.CheckState = CheckState.Checked
                .DocNumberAuto = f.chkDocNumber.CheckState = CheckState.Checked
                .DocEnableEditRekv = f.chkDocEnableEditRekv.CheckState = CheckState.Checked
                ' Goes through the property, so a changed number is written to the cfg file at
                ' this point, before the remaining boxes are parsed.
                .Doc_Number = Short.Parse(f.txtDocNumber.Text)
                .DocNDS = Short.Parse(f.txtDocNDS.Text)
                ' Not range-checked here; when the client already has a section, the saved copy
                ' passes through From, which stores a value outside 1 to 5 as 5.
                .DocPriority = Short.Parse(f.txtDocPriority.Text)
                .DocRazd = CShort(f.ComboRazd.SelectedIndex)
                .DocVidPlat = f.cmbPochta.Text
                .DocSchetA = ClientUS.GetNSCH(f.cmbSchetA.Text)
                .DocIMPDeleteFile = f.chkIMPDeleteFile.CheckState = CheckState.Checked
                .DocIMPSignDoc = f.chkIMPSignDoc.CheckState = CheckState.Checked
                .DocIMPEXPFormat = 1
                If f.optDocFormat1C.Checked Then .DocIMPEXPFormat = 2
                .IsPrintPreview = f.ChkPreView.CheckState = CheckState.Checked
                .DocExitSignDoc = f.ChkCloseDoc.CheckState = CheckState.Checked
                .DocAddr = f.txAddr.Text

                .ProtocolStart = f.chkProtocolStart.CheckState = CheckState.Checked
                .ProtocolConnect = f.chkProtocolConnect.CheckState = CheckState.Checked
                .ProtocolRecSendFiles = f.chkProtocolFiles.CheckState = CheckState.Checked
                .ProtocolINNMessage = f.chkProtocolINNMessage.CheckState = CheckState.Checked
                .ProtocolDaysSave = Short.Parse(f.txtProtocolDaysSave.Text)
                ' Example: typing 7 stores 14.
                If .ProtocolDaysSave < 14 Then .ProtocolDaysSave = 14
                ' Goes through the setters, which set isModify on opt.
                .sKeyPath = f.lblKeyPath.Text
                .sKeyPathDoc = f.lbSignPath.Text
                .ComAddOUTMess = f.chkAddOUTMess.CheckState = CheckState.Checked

                .ComDocAndSchet = f.chkDocAndSchet.CheckState = CheckState.Checked


                ' Uses CShort instead of Short.Parse, so the text goes through Visual Basic
                ' conversion; non-numeric text still throws into the Catch.
                .MessageDeleteDays = CShort(f.txtMessageDeleDays.Text)
                .MessageDeletePlatd = f.chkMessageDelete1.CheckState = CheckState.Checked
                .MessageDeleteSchet = f.chkMessageDelete2.CheckState = CheckState.Checked
                .MessageDeleteBanks = f.chkMessageDelete3.CheckState = CheckState.Checked
                .MessageDeleteCurs = f.chkMessageDelete4.CheckState = CheckState.Checked
                .StartNowForNewMessage = f.chkSendNow.CheckState = CheckState.Checked
                .MessageConfirm = f.chkInMsgConfirm.CheckState = CheckState.Checked
                .AddEPAfterEPDop = f.ChkAddEPAfterEPDop.CheckState = CheckState.Checked
                .DocSendDocsToSignByEMail = f.chkDocSendDocsToSignByEMail.Checked
                .DocSendDocsToSignEMail = f.txtDocSendDocsToSignEMail.Text.Trim
                ' Only stored here; the folder is created on the next read of the property.
                .DocSendDocsToSignPath = f.txtDocSendDocsToSignPath.Text.Trim
                .ShowFormInMessage = f.chkShowFormInMessage.CheckState = CheckState.Checked
            End With
        Catch ex As Exception
            opt.From(prev)
            ClientUS.INN = prevINN
            ClientUS.KPP = prevKPP
            ClientUS.OKATO = prevOKATO
            ReadFormParams = False
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().ToString & " - " & ex.Message, L_ERR, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Sets Client.xml or Client.cfg as the file name under pathData and the same name with a
    ''' trailing underscore for its copy in BACKUP, e.g. Client.cfg and Client.cfg_. Any other
    ''' format value leaves the name as "Client." with no extension.
    ''' </summary>
    Private Sub SetNameINIfile(Optional ByVal iformat As Short = CFORMAT_PARAMS_XML)

        mNameINI = "Client."

        Select Case iformat
            Case CFORMAT_PARAMS_XML
                mNameINI = mNameINI & "xml"
            Case CFORMAT_PARAMS_KEYPAR
                mNameINI = mNameINI & "cfg"
        End Select

        mNameOLD_INI = mNameINI & "_"
    End Sub


    ''' <summary>
    ''' Reads Client.xml as a list of clsOptions and returns the index of the first entry with this
    ''' client's id, or -1 when the file is missing, cannot be read or has no such entry. The caller
    ''' always gets a list, empty on failure. Unless onlySearch is set, the match is copied into Me
    ''' and into a new started_options snapshot.
    ''' </summary>
    Private Function LoadListOptions_(ByRef aoptions As List(Of clsOptions), Optional ByVal onlySearch As Boolean = False) As Integer
        Dim x As Integer

        aoptions = New List(Of clsOptions)
        LoadListOptions_ = -1

        If Not System.IO.File.Exists(pathData & mNameINI) Then Exit Function

        Try
            Using stream As FileStream = File.OpenRead(pathData & mNameINI)
                Dim deserializer As XmlSerializer = New XmlSerializer(GetType(List(Of clsOptions)))
                aoptions = CType(deserializer.Deserialize(stream), List(Of clsOptions))
            End Using
            For x = 0 To aoptions.Count - 1
                If aoptions(x).idClient = idClient Then
                    If Not onlySearch Then
                        Me.From(aoptions(x))
                        started_options = New clsOptions
                        started_options.From(aoptions(x))
                    End If
                    LoadListOptions_ = x
                    Exit For
                End If
            Next
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().ToString & " - " & ex.Message, L_ERR, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Reads Client.cfg and returns the index in aoptions of this client's section, or -1. Sections
    ''' whose _From finds no positive id are left out of aoptions, so a save built from this list
    ''' drops them from the file.
    ''' </summary>
    Private Function LoadListOptions(ByRef aoptions As List(Of clsOptions), Optional ByVal onlySearch As Boolean = False) As Integer
        Dim startx As Integer = -1
        Dim x As Integer

        Dim astr() As String
        Dim sall As String = ""
        Dim abyte() As Byte = New Byte() {}

        aoptions = New List(Of clsOptions)
        LoadListOptions = -1
        If Not System.IO.File.Exists(pathData & mNameINI) Then Exit Function
        ' A file that cannot be read, or is blank after decoding, ends with -1 and an empty list.
        If Not LoadBinFile(pathData & mNameINI, abyte) Then GoTo getout

        ' The file is stored in code page 1251; GetMultiText is applied to the decoded text before
        ' splitting, matching the SetMultiText call in ToINInext.
        sall = System.Text.Encoding.GetEncoding(1251).GetString(abyte, 0, abyte.Length)
        sall = GetMultiText(sall)

        If sall.Trim.Length = 0 Then GoTo getout

        ReDim astr(-1)
        x = ParseNext(astr, sall, CKEYPAR_SECTION)

        If x < 1 Then GoTo getout
        startx = -1
        Dim i As Integer
        ' Blank pieces between separators are skipped.
        For i = 1 To x
            If astr(i).Trim.Length = 0 Then Continue For
            Dim item As clsOptions = New clsOptions
            If item._From(astr(i)) Then
                aoptions.Add(item)
                If item.idClient = idClient Then
                    If Not onlySearch Then
                        Me.From(item)
                        started_options = New clsOptions
                        started_options.From(item)
                    End If
                    startx = aoptions.Count - 1
                    ' The position in aoptions, which holds only the sections that parsed. A match
                    ' in section 3 after two unparsable sections gives Count = 1, so 0.
                ElseIf Not onlySearch Then
                    ' When loading, each other client's connection, proxy and window settings
                    ' overwrite Me's, so the last differing section decides them even after the
                    ' match; ToINInext normally keeps them equal in every section. Example: with
                    ' sections 1, 2, 3 and client 2, Me ends with section 3's values for these
                    ' fields.
                    CloneSeansParams(item, Me)
                End If
            End If
        Next
        LoadListOptions = startx
getout:
    End Function


    ''' <summary>
    ''' For XML, an existing Client.xml is loaded, then moved to BACKUP whatever the result and
    ''' rewritten as Client.cfg, so the migration runs once; the result is True only when this
    ''' client was found and the cfg was written.
    ''' </summary>
    Private Function FromINI(Optional ByVal iformat As Short = CFORMAT_PARAMS_XML) As Boolean
        Dim abitem As List(Of clsOptions) = New List(Of clsOptions)
        FromINI = False

        SetNameINIfile(iformat)
        Select Case iformat
            Case CFORMAT_PARAMS_XML
                If Not File.Exists(pathData & mNameINI) Then Exit Function

                FromINI = LoadListOptions_(abitem, False) >= 0
                MoveFile(pathData & mNameINI, UnchkPath(pathData) & "\BACKUP\" & mNameOLD_INI, True)
                ' And does not short-circuit, so Client.cfg is rewritten from the XML list even
                ' when this client was not in it; ToINInext switches the names to the cfg pair
                ' itself.
                FromINI = FromINI And ToINInext(abitem)

            Case CFORMAT_PARAMS_KEYPAR

                ' A missing Client.cfg is taken back from its BACKUP copy, which a failed write
                ' leaves there; with neither present the load fails and the defaults stay.
                If Not File.Exists(pathData & mNameINI) Then
                    If Not System.IO.File.Exists(UnchkPath(pathData) & "\BACKUP\" & mNameOLD_INI) Then Exit Function
                    If Not MoveFile(UnchkPath(pathData) & "\BACKUP\" & mNameOLD_INI, pathData & mNameINI, True) Then Exit Function
                End If

                FromINI = LoadListOptions(abitem, False) >= 0
        End Select
    End Function

    ''' <summary>
    ''' Writes the settings as an XML list: the stored entries whose ids ClientUS still reports,
    ''' with this instance's values copied over its own entry or appended. If GetAllID fails, an
    ''' empty list is written. The current file is moved to BACKUP first, so File.OpenWrite, which
    ''' does not truncate, writes into a new file.
    ''' </summary>
    Private Function ToINI_() As Boolean
        Dim abitem As List(Of clsOptions) = New List(Of clsOptions)
        Dim idx As Integer
        Dim aselitem As List(Of clsOptions) = New List(Of clsOptions)
        ToINI_ = False

        If mNameINI.Length = 0 Then SetNameINIfile()

        idx = LoadListOptions(abitem, True)
        If idx < 0 Then
            abitem.Add(Me)
        Else
            abitem(idx).From(Me)
        End If

        Dim alist As List(Of Integer) = Nothing
        If ClientUS.GetAllID(alist) Then
            Dim i As Integer
            For i = 0 To abitem.Count - 1
                If alist.Contains(abitem(i).idClient) Then
                    aselitem.Add(abitem(i))
                End If
            Next
        End If
        MoveFile(pathData & mNameINI, UnchkPath(pathData) & "\BACKUP\" & mNameOLD_INI, True)
        Try
            Using Stream As FileStream = File.OpenWrite(pathData & mNameINI)
                Dim formatter As XmlSerializer = New XmlSerializer(GetType(List(Of clsOptions)))
                formatter.Serialize(Stream, aselitem)
            End Using
            ToINI_ = True
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().ToString & " - " & ex.Message, "Ошибка записи конфигурации", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Saves this client's values into Client.cfg. The file is reread in search mode, which leaves
    ''' Me unchanged, then this client's section is replaced by a full copy of Me or, if there is
    ''' none, Me itself is appended.
    ''' </summary>
    Private Function ToINI() As Boolean
        Dim abitem As List(Of clsOptions) = New List(Of clsOptions)
        Dim idx As Integer
        Dim aselitem As List(Of clsOptions) = New List(Of clsOptions)
        ToINI = False
        SetNameINIfile(CFORMAT_PARAMS_KEYPAR)

        idx = LoadListOptions(abitem, True)
        If idx < 0 Then
            abitem.Add(Me)
        ElseIf idx < abitem.Count Then
            abitem(idx).From(Me)
        End If

        ToINI = ToINInext(abitem)
    End Function

    ''' <summary>
    ''' Writes the given list to Client.cfg in list order, keeping only ids that ClientUS.GetAllID
    ''' reports; if that call fails nothing is written and the previous file is restored. Example:
    ''' sections 1, 2 and 5 with reported ids 1 and 2 leave a file with sections 1 and 2.
    ''' </summary>
    Private Function ToINInext(ByRef aoptions As List(Of clsOptions)) As Boolean
        Dim alist As List(Of Integer)
        Dim aselitem As List(Of clsOptions) = New List(Of clsOptions)
        Dim tmp As String
        Dim i As Integer
        ToINInext = False
        alist = Nothing
        If ClientUS.GetAllID(alist) Then
            For i = 0 To aoptions.Count - 1
                If alist.Contains(aoptions(i).idClient) Then
                    ' Spreads this instance's connection, proxy and window settings to every kept
                    ' section of another client; the section with this instance's own id is left
                    ' as it is.
                    CloneSeansParams(Me, aoptions(i))
                    aselitem.Add(aoptions(i))
                End If
            Next

        End If
        SetNameINIfile(CFORMAT_PARAMS_KEYPAR)
        ' The current Client.cfg is moved to BACKUP before writing because the new file is opened
        ' with FileMode.CreateNew, which fails if the file already exists. When nothing is written
        ' below or the write fails, the copy is moved back from BACKUP.
        MoveFile(pathData & mNameINI, UnchkPath(pathData) & "\BACKUP\" & mNameOLD_INI, True)
        tmp = ""
        ' Each section starts with the separator, so the text always begins with it.
        For i = 0 To aselitem.Count - 1
            tmp = tmp & CKEYPAR_SECTION & aselitem(i)._To
        Next
        If tmp.Length > 0 Then
            Dim buff() As Byte = New Byte() {}
            ' SetMultiText is applied before encoding to code page 1251, matching the GetMultiText
            ' call when reading.
            buff = System.Text.Encoding.GetEncoding(1251).GetBytes(SetMultiText(tmp))
            ToINInext = SaveBinToFile(buff, pathData & mNameINI, FileMode.CreateNew, FileAccess.Write)
        End If
        If Not ToINInext Then MoveFile(UnchkPath(pathData) & "\BACKUP\" & mNameOLD_INI, pathData & mNameINI, True)
    End Function

    ''' <summary>
    ''' Copies connection, proxy and window settings between two different clients; when both have
    ''' the same id nothing is copied. The result is always True.
    ''' </summary>
    Private Function CloneSeansParams(ByRef src As clsOptions, ByRef dst As clsOptions) As Boolean
        If dst.idClient <> src.idClient Then
            With dst
                .IPAddress = src.IPAddress
                .IPPort = src.IPPort
                .IPCount = src.IPCount
                .IPTimeOut = src.IPTimeOut
                .ProxyAddress = src.ProxyAddress
                .ProxyPort = src.ProxyPort
                .ProxyUser = src.ProxyUser
                .ProxyPsw = src.ProxyPsw
                .ProxyEnable = src.ProxyEnable
                .SaveXY = src.SaveXY
                .ScrX = src.ScrX
                .ScrY = src.ScrY
                .PostMin = src.PostMin
            End With
        End If
        CloneSeansParams = True
    End Function

    ''' <summary>
    ''' Builds one client's section as CRLF-ended key=value lines. Booleans are written through
    ''' ToString as True or False, which Boolean.TryParse in _From reads back; a value that itself
    ''' contains a line break would be split there when read.
    ''' </summary>
    Private Function _To() As String
        Dim s As String = ""
        With Me
            s = CK_IDCLIENT & "=" & .idClient.ToString & vbCrLf

            s = s & CK_COMUPDATEBANK & "=" & .ComUpdateBank.ToString & vbCrLf
            s = s & CK_COMTRACKMOUSE & "=" & .ComTrackMouse.ToString & vbCrLf
            s = s & CK_COMDATEFORMAT & "=" & .ComDateFormat & vbCrLf
            s = s & CK_COMFORMSETTING & "=" & .ComFormSetting.ToString & vbCrLf
            s = s & CK_COMLVGRIDLINES & "=" & .ComLVGridLines.ToString & vbCrLf
            s = s & CK_COMONEDAY & "=" & .ComOneDay.ToString & vbCrLf

            s = s & CK_COMFILTERSCHET & "=" & .ComFilterSchet & vbCrLf
            s = s & CK_COMFILTERDATEBEGINMINUS & "=" & .ComFilterDateBeginMinus.ToString & vbCrLf
            s = s & CK_COMDAYCOPYBD & "=" & .ComDayCopyBD.ToString & vbCrLf

            s = s & CK_IPADDRESS & "=" & .IPAddress & vbCrLf
            s = s & CK_IPPORT & "=" & .IPPort.ToString & vbCrLf
            s = s & CK_IPCOUNT & "=" & .IPCount.ToString & vbCrLf
            s = s & CK_IPTIMEOUT & "=" & .IPTimeOut.ToString & vbCrLf

            s = s & CK_SAVEXY & "=" & .SaveXY.ToString & vbCrLf
            s = s & CK_SCRX & "=" & .ScrX.ToString & vbCrLf
            s = s & CK_SCRY & "=" & .ScrY.ToString & vbCrLf
            s = s & CK_POSTMIN & "=" & .PostMin.ToString & vbCrLf

            s = s & CK_PROXYADDRESS & "=" & .ProxyAddress & vbCrLf
            s = s & CK_PROXYENABLE & "=" & .ProxyEnable.ToString & vbCrLf
            s = s & CK_PROXYPORT & "=" & .ProxyPort.ToString & vbCrLf
            s = s & CK_PROXYPSW & "=" & .ProxyPsw & vbCrLf
            s = s & CK_PROXYUSER & "=" & .ProxyUser & vbCrLf

            s = s & CK_DOCNUMBERAUTO & "=" & .DocNumberAuto.ToString & vbCrLf
            s = s & CK_DOCENABLEEDITREKV & "=" & .DocEnableEditRekv.ToString & vbCrLf

            s = s & CK_DOCSUMPRINT & "=" & .DocSumPrint.ToString & vbCrLf

            s = s & CK_DOCNDS & "=" & .DocNDS.ToString & vbCrLf
            ' Reads through Doc_Number, so 0 is written as 0; the DocNumber getter would turn it
            ' into 1 and save.
            s = s & CK_DOC_NUMBER & "=" & .Doc_Number.ToString & vbCrLf
            s = s & CK_DOCRAZD & "=" & .DocRazd.ToString & vbCrLf

            s = s & CK_DOCIPATH & "=" & .DocIPath & vbCrLf
            s = s & CK_DOCIFILE & "=" & .DocIFile & vbCrLf
            s = s & CK_DOCEPATH & "=" & .DocEPath & vbCrLf
            s = s & CK_DOCEFILE & "=" & .DocEFile & vbCrLf

            s = s & CK_DOCPRINTFONT & "=" & .DocPrintFont & vbCrLf
            s = s & CK_DOCNUMOFCOPIES & "=" & .DocNumOfCopies.ToString & vbCrLf
            s = s & CK_DOCPRIORITY & "=" & .DocPriority.ToString & vbCrLf

            s = s & CK_DOCVIDPLAT & "=" & .DocVidPlat & vbCrLf
            s = s & CK_DOCSCHETA & "=" & .DocSchetA & vbCrLf
            s = s & CK_DOCIMPDELETEFILE & "=" & .DocIMPDeleteFile.ToString & vbCrLf
            s = s & CK_DOCIMPDELETEDOC & "=" & .DocIMPDeleteDoc.ToString & vbCrLf
            s = s & CK_DOCIMPEXPFORMAT & "=" & .DocIMPEXPFormat.ToString & vbCrLf

            s = s & CK_DOCIMPSIGNDOC & "=" & .DocIMPSignDoc.ToString & vbCrLf
            s = s & CK_ISPRINTPREVIEW & "=" & .IsPrintPreview.ToString & vbCrLf
            s = s & CK_ISVIEWNORECIEVEDDOCS & "=" & .IsViewNoRecievedDocs.ToString & vbCrLf

            s = s & CK_PROTOCOLSTART & "=" & .ProtocolStart.ToString & vbCrLf
            s = s & CK_PROTOCOLCONNECT & "=" & .ProtocolConnect.ToString & vbCrLf
            s = s & CK_PROTOCOLRECSENDFILES & "=" & .ProtocolRecSendFiles.ToString & vbCrLf
            s = s & CK_PROTOCOLINNMESSAGE & "=" & .ProtocolINNMessage.ToString & vbCrLf
            s = s & CK_PROTOCOLDAYSSAVE & "=" & .ProtocolDaysSave.ToString & vbCrLf

            s = s & CK_SECEXTSERTIFICATE & "=" & .SECExtSertificate & vbCrLf

            s = s & CK_SKEYPATHDOC & "=" & .mKeyPathDoc & vbCrLf
            s = s & CK_SKEYPATH & "=" & .mKeyPath & vbCrLf
            s = s & CK_COMADDOUTMESS & "=" & .ComAddOUTMess.ToString & vbCrLf
            s = s & CK_COMDOCANDSCHET & "=" & .ComDocAndSchet.ToString & vbCrLf
            s = s & CK_MESSAGEDELETEDAYS & "=" & .MessageDeleteDays.ToString & vbCrLf
            s = s & CK_MESSAGEDELETEPLATD & "=" & .MessageDeletePlatd.ToString & vbCrLf
            s = s & CK_MESSAGEDELETESCHET & "=" & .MessageDeleteSchet.ToString & vbCrLf
            s = s & CK_MESSAGEDELETEBANKS & "=" & .MessageDeleteBanks.ToString & vbCrLf
            s = s & CK_MESSAGEDELETECURS & "=" & .MessageDeleteCurs.ToString & vbCrLf
            s = s & CK_STARTNOWFORNEWMESSAGE & "=" & .StartNowForNewMessage.ToString & vbCrLf

            s = s & CK_DOCADDRESS & "=" & .DocAddr & vbCrLf
            s = s & CK_MSGFILEPATH & "=" & .MsgFilePath & vbCrLf

            'Стаpые глобальные переменнные
            s = s & CK_MESSAGECONFIRM & "=" & .MessageConfirm.ToString & vbCrLf
            s = s & CK_AUTOUPDATE & "=" & .isAutoUpdate.ToString & vbCrLf

            s = s & CK_ADDEPAFTEREPDOP & "=" & .AddEPAfterEPDop.ToString & vbCrLf

            s = s & CK_DOCSENDDOCSTOSIGNBYEMAIL & "=" & .DocSendDocsToSignByEMail.ToString & vbCrLf
            s = s & CK_DOCSENDDOCSTOSIGNEMAIL & "=" & .DocSendDocsToSignEMail.ToString & vbCrLf
            ' Reading the property may create the folder as a side effect.
            s = s & CK_DOCSENDDOCSTOSIGNPATH & "=" & .DocSendDocsToSignPath.ToString & vbCrLf
            s = s & CK_SHOWFORMINMESSAGE & "=" & .ShowFormInMessage.ToString & vbCrLf
            s = s & CK_DOCEXITSIGNDOC & "=" & .DocExitSignDoc.ToString & vbCrLf
        End With
        _To = s
    End Function

    ''' <summary>
    ''' Fills Me from one section's text and returns True only for a positive client id;
    ''' LoadListOptions drops sections where it is False.
    ''' </summary>
    Private Function _From(ByRef stext As String) As Boolean
        Dim aparam As String()
        Dim idx As Integer
        Dim tmp As String
        ReDim aparam(-1)
        ' Splits the section into lines; the count goes with the line array into each lookup.
        idx = ParseNext(aparam, stext, vbCrLf)
        tmp = ""
        With Me
            ' TryParse writes into the field even when it fails: a missing or unreadable value
            ' leaves 0 or False, not the field's default. Example: a section without the
            ' bank-update key sets ComUpdateBank to False although its default is True.
            Integer.TryParse(FindStrParam(aparam, CK_IDCLIENT, idx), .idClient)
            Boolean.TryParse(FindStrParam(aparam, CK_COMUPDATEBANK, idx), .ComUpdateBank)
            Boolean.TryParse(FindStrParam(aparam, CK_COMTRACKMOUSE, idx), .ComTrackMouse)
            .ComDateFormat = FindStrParam(aparam, CK_COMDATEFORMAT, idx)
            Boolean.TryParse(FindStrParam(aparam, CK_COMFORMSETTING, idx), .ComFormSetting)
            Boolean.TryParse(FindStrParam(aparam, CK_COMLVGRIDLINES, idx), .ComLVGridLines)
            Boolean.TryParse(FindStrParam(aparam, CK_COMONEDAY, idx), .ComOneDay)

            .ComFilterSchet = FindStrParam(aparam, CK_COMFILTERSCHET, idx)
            Short.TryParse(FindStrParam(aparam, CK_COMFILTERDATEBEGINMINUS, idx), .ComFilterDateBeginMinus)
            Short.TryParse(FindStrParam(aparam, CK_COMDAYCOPYBD, idx), .ComDayCopyBD)

            .IPAddress = FindStrParam(aparam, CK_IPADDRESS, idx)
            Integer.TryParse(FindStrParam(aparam, CK_IPPORT, idx), .IPPort)
            Short.TryParse(FindStrParam(aparam, CK_IPCOUNT, idx), .IPCount)
            Short.TryParse(FindStrParam(aparam, CK_IPTIMEOUT, idx), .IPTimeOut)

            Boolean.TryParse(FindStrParam(aparam, CK_SAVEXY, idx), .SaveXY)
            Integer.TryParse(FindStrParam(aparam, CK_SCRX, idx), .ScrX)
            Integer.TryParse(FindStrParam(aparam, CK_SCRY, idx), .ScrY)
            Boolean.TryParse(FindStrParam(aparam, CK_POSTMIN, idx), .PostMin)

            .ProxyAddress = FindStrParam(aparam, CK_PROXYADDRESS, idx)
            Boolean.TryParse(FindStrParam(aparam, CK_PROXYENABLE, idx), .ProxyEnable)
            Integer.TryParse(FindStrParam(aparam, CK_PROXYPORT, idx), .ProxyPort)
            .ProxyPsw = FindStrParam(aparam, CK_PROXYPSW, idx)
            .ProxyUser = FindStrParam(aparam, CK_PROXYUSER, idx)

            Boolean.TryParse(FindStrParam(aparam, CK_DOCNUMBERAUTO, idx), .DocNumberAuto)
            Boolean.TryParse(FindStrParam(aparam, CK_DOCENABLEEDITREKV, idx), .DocEnableEditRekv)
            Boolean.TryParse(FindStrParam(aparam, CK_DOCSUMPRINT, idx), .DocSumPrint)

            Short.TryParse(FindStrParam(aparam, CK_DOCNDS, idx), .DocNDS)
            Short.TryParse(FindStrParam(aparam, CK_DOC_NUMBER, idx), ._doc_number)
            Short.TryParse(FindStrParam(aparam, CK_DOCRAZD, idx), .DocRazd)

            .DocIPath = FindStrParam(aparam, CK_DOCIPATH, idx)
            .DocIFile = FindStrParam(aparam, CK_DOCIFILE, idx)
            .DocEPath = FindStrParam(aparam, CK_DOCEPATH, idx)
            .DocEFile = FindStrParam(aparam, CK_DOCEFILE, idx)

            .DocPrintFont = FindStrParam(aparam, CK_DOCPRINTFONT, idx)
            Short.TryParse(FindStrParam(aparam, CK_DOCNUMOFCOPIES, idx), .DocNumOfCopies)
            Short.TryParse(FindStrParam(aparam, CK_DOCPRIORITY, idx), .DocPriority)
            ' A missing priority parses as 0 and becomes 5.
            If .DocPriority < 1 Or .DocPriority > 5 Then .DocPriority = 5

            .DocVidPlat = FindStrParam(aparam, CK_DOCVIDPLAT, idx)
            .DocSchetA = FindStrParam(aparam, CK_DOCSCHETA, idx)

            Boolean.TryParse(FindStrParam(aparam, CK_DOCIMPDELETEFILE, idx), .DocIMPDeleteFile)
            Boolean.TryParse(FindStrParam(aparam, CK_DOCIMPDELETEDOC, idx), .DocIMPDeleteDoc)
            Short.TryParse(FindStrParam(aparam, CK_DOCIMPEXPFORMAT, idx), .DocIMPEXPFormat)

            Boolean.TryParse(FindStrParam(aparam, CK_DOCIMPSIGNDOC, idx), .DocIMPSignDoc)
            Boolean.TryParse(FindStrParam(aparam, CK_ISPRINTPREVIEW, idx), .IsPrintPreview)
            Boolean.TryParse(FindStrParam(aparam, CK_ISVIEWNORECIEVEDDOCS, idx), .IsViewNoRecievedDocs)

            Boolean.TryParse(FindStrParam(aparam, CK_PROTOCOLSTART, idx), .ProtocolStart)
            Boolean.TryParse(FindStrParam(aparam, CK_PROTOCOLCONNECT, idx), .ProtocolConnect)
            Boolean.TryParse(FindStrParam(aparam, CK_PROTOCOLRECSENDFILES, idx), .ProtocolRecSendFiles)
            Boolean.TryParse(FindStrParam(aparam, CK_PROTOCOLINNMESSAGE, idx), .ProtocolINNMessage)

            Short.TryParse(FindStrParam(aparam, CK_PROTOCOLDAYSSAVE, idx), .ProtocolDaysSave)
            ' Example: a missing value parses as 0 and becomes 14.
            If .ProtocolDaysSave < 14 Then .ProtocolDaysSave = 14

            .SECExtSertificate = FindStrParam(aparam, CK_SECEXTSERTIFICATE, idx)
            .mKeyPathDoc = FindStrParam(aparam, CK_SKEYPATHDOC, idx)
            .mKeyPath = FindStrParam(aparam, CK_SKEYPATH, idx)
            Boolean.TryParse(FindStrParam(aparam, CK_COMADDOUTMESS, idx), .ComAddOUTMess)
            Boolean.TryParse(FindStrParam(aparam, CK_COMDOCANDSCHET, idx), .ComDocAndSchet)
            Short.TryParse(FindStrParam(aparam, CK_MESSAGEDELETEDAYS, idx), .MessageDeleteDays)
            Boolean.TryParse(FindStrParam(aparam, CK_MESSAGEDELETEPLATD, idx), .MessageDeletePlatd)
            Boolean.TryParse(FindStrParam(aparam, CK_MESSAGEDELETESCHET, idx), .MessageDeleteSchet)
            Boolean.TryParse(FindStrParam(aparam, CK_MESSAGEDELETEBANKS, idx), .MessageDeleteBanks)
            Boolean.TryParse(FindStrParam(aparam, CK_MESSAGEDELETECURS, idx), .MessageDeleteCurs)
            Boolean.TryParse(FindStrParam(aparam, CK_STARTNOWFORNEWMESSAGE, idx), .StartNowForNewMessage)

            .DocAddr = FindStrParam(aparam, CK_DOCADDRESS, idx)
            .MsgFilePath = FindStrParam(aparam, CK_MSGFILEPATH, idx)

            'Проверяем наличие старых глобальных переменных
            tmp = FindStrParam(aparam, CK_MESSAGECONFIRM, idx)
            ' From here on each key is applied only when its text is non-empty, so sections
            ' written before these keys existed keep the field defaults instead of the zeroed
            ' results above.
            If tmp.Length > 0 Then
                Boolean.TryParse(tmp, .MessageConfirm)
            End If

            tmp = FindStrParam(aparam, CK_AUTOUPDATE, idx)
            If tmp.Length > 0 Then
                Boolean.TryParse(tmp, .isAutoUpdate)
            End If
            tmp = FindStrParam(aparam, CK_ADDEPAFTEREPDOP, idx)
            If tmp.Length > 0 Then
                Boolean.TryParse(tmp, .AddEPAfterEPDop)
            End If
            tmp = FindStrParam(aparam, CK_DOCSENDDOCSTOSIGNBYEMAIL, idx)
            If tmp.Length > 0 Then
                Boolean.TryParse(tmp, .DocSendDocsToSignByEMail)
            End If
            tmp = FindStrParam(aparam, CK_DOCSENDDOCSTOSIGNEMAIL, idx)
            If tmp.Length > 0 Then
                .DocSendDocsToSignEMail = tmp
            End If
            tmp = FindStrParam(aparam, CK_DOCSENDDOCSTOSIGNPATH, idx)
            If tmp.Length > 0 Then
                .DocSendDocsToSignPath = tmp
            End If
            tmp = FindStrParam(aparam, CK_SHOWFORMINMESSAGE, idx)
            If tmp.Length > 0 Then
                Boolean.TryParse(tmp, .ShowFormInMessage)
            End If
            tmp = FindStrParam(aparam, CK_DOCEXITSIGNDOC, idx)
            If tmp.Length > 0 Then
                Boolean.TryParse(tmp, .DocExitSignDoc)
            End If
        End With
        ' A section with no positive id, including one where the id key is missing, is rejected.
        _From = idClient > 0
    End Function

End Class
