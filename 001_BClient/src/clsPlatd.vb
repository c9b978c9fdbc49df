' Holds one payment document and moves it between a database row, delimited import and export
' lines, a message record and a printed form. The document carries amounts, number and dates,
' payer (a) and payee (b) with their banks, tax fields and a text block of signatures. FromFields,
' FromStrok and From fill the object, and check and CheckImport validate it, collecting messages
' through set_erro. ToDB chooses between updating a stored row and inserting a new one, and
' UpdateFields does the write. Signing edits the Sign text through SignAdd and SignDel, which the
' shared DoSign, DoDeSign, SignEPClient and DeSignEPClient wrap with key selection, status changes
' and form handling; many of these decisions compare the parties with the global ClientUS.
Imports System.Data.Common
Imports System.Reflection

Public Class clsPlatd
    ''' <summary>
    ''' Raw delivery-method text as stored or imported; readers never see it directly, because the
    ''' Pochta getter turns its first letter into a full word.
    ''' </summary>
    Private mPochta As String = ""
    ''' <summary>
    ''' Cleared at the start of every UpdateFields call; ToDB reports an imported document as added
    ''' ("+") only when this is still empty after the insert.
    ''' </summary>
    Private err_save As String = ""
    ''' <summary>
    ''' Random marker written into the docfrom column on insert, so that UpdateFields can find the
    ''' new row again and read the iddoc the database gave it.
    ''' </summary>
    Private docfrom As String = ""
    Public IDPlatd As Integer = 0
    Public NPLAT As String = ""
    ''' <summary>
    ''' Column width for the document number: UpdateFields keeps only the rightmost characters, so
    ''' "1234567" is stored as "234567".
    ''' </summary>
    Private lnNPLAT As Integer = 6
    Public DPLAT As Date
    Public SPLAT As Decimal = 0
    Public SPLATV As Decimal = 0
    Public TDOC As String = ""
    Public tPlat As String = ""
    ''' <summary>
    ''' a is the payer side and b the payee side: check reports problems with a under the payer's
    ''' name (плательщика) and with b under the recipient's (получателя).
    ''' </summary>
    Public a As New clsCorr
    Public b As New clsCorr
    Public nalog As New clsNalog
    Public Priority As Short = 0
    Public DpolT As Date
    Public Nazn As String = ""
    ''' <summary>
    ''' The purpose is cut to this many characters when saved; CheckImport rejects an imported
    ''' purpose longer than the same 210 characters as critical.
    ''' </summary>
    Private lnNazn As Integer = 210
    Public Docstat As G_STATUS_DOC
    Public Ucoddoc As String = ""
    Public Splatm As String = ""
    Public Ost As Decimal = 0
    Public Errors As String = ""
    Public OperDate As Date = Today
    Public SatusEdit As G_STATUS_EDIT
    Public Ispolnit As String = ""
    Public Sign As String = ""
    ''' <summary>
    ''' Both dates start at a sentinel far in the past. PrintDocFR treats only later values as
    ''' filled, and FromFields leaves them unchanged when their column is DBNull.
    ''' </summary>
    Public Post_Plat As Date = #1/1/1000#
    Public Spis_Plat As Date = #1/1/1000#
    Public HASH As String = ""
    ''' <summary>
    ''' Widths for the tax fields, the unique identifier F22 and the hash; UpdateFields cuts each
    ''' value to its width with Left before writing.
    ''' </summary>
    Private lnF101 As Integer = 2
    Private lnF104 As Integer = 20
    Private lnF105 As Integer = 11
    Private lnF106 As Integer = 2
    Private lnF107 As Integer = 10
    Private lnF108 As Integer = 15
    Private lnF109 As Integer = 10
    Private lnF110 As Integer = 2
    Private lnF22 As Integer = 25
    Private lnHASH As Integer = 32

    ''' <summary>
    ''' Frees the GDI bitmap handle that PrintDocFR gets from Bitmap.GetHbitmap; that handle is not
    ''' released by the .NET Bitmap itself.
    ''' </summary>
    Private Declare Function DeleteObject Lib "gdi32.dll" ( _
                  ByVal hObject As IntPtr) As Boolean
    Public Property Pochta() As String
        Get
            ' Only the first letter of the stored value counts, case-insensitively. "Электронно"
            ' and "э" both read back as "электронно", while an empty or unknown value reads back
            ' as a single space. VidPlatega and UpdateFields both work from this normalised word.
            Select Case LCase(Left(mPochta, 1))
                Case "п"
                    Pochta = "почтой"
                Case "т"
                    Pochta = "телеграфом"
                Case "э"
                    Pochta = "электронно"
                Case Else
                    Pochta = " "
            End Select
        End Get
        Set(ByVal value As String)
            mPochta = value
        End Set
    End Property
    '
    Public ReadOnly Property IsDebet() As Boolean
        Get
            ' A document is a debit when the payer INN is the client's and the payee INN is not.
            ' When both sides carry the client's INN, it is a debit only if all of these hold: the
            ' payer bank has the fixed BIC, the first five characters of the payer account lie
            ' between "40502" and "40807" by string comparison, and the type is not "ОБ". An
            ' account starting "40702" passes that range test. Any other payer INN gives False.
            IsDebet = False
            If ClientUS.INN = a.INN Then
                If ClientUS.INN = b.INN Then
                    If a.Bank.BIC = "045773756" And Left(a.RSCH, 5) >= "40502" And Left(a.RSCH, 5) <= "40807" And TDOC <> "ОБ" Then
                        IsDebet = True
                    End If
                Else
                    IsDebet = True
                End If
            End If
        End Get
    End Property
    '
    Public ReadOnly Property GetAllSignFIO() As String
        Get
            Dim ret As String = ""
            Dim tmp As String
            Dim rs2 As DbDataReader
            Dim wT() As String
            Dim sTmp As String
            Dim sKeyID As String

            GetAllSignFIO = ret
            ' With no signatures the result is empty and the database is not queried.
            If Sign.Length = 0 Then
                Exit Property
            End If

            ReDim wT(0)
            ' The Sign text is split into one entry per line. Entries are read from index 1
            ' onward, as ParseNext results are read elsewhere in this class. Blank lines, and
            ' entries with nothing before the "~", are skipped.
            ParseNext(wT, Sign, vbCrLf)
            For i As Short = 1 To wT.Length - 1
                If wT(i).Trim.Length = 0 Then
                    Continue For
                End If
                sTmp = wT(i)
                sKeyID = ""
                sKeyID = sTmp.Split("~")(0)
                If sKeyID.Trim.Length = 0 Then
                    Continue For
                End If
                ' Looks up the owner of the key id within the current client, doubling quotes so
                ' the id stays inside the SQL literal. Key ids with no matching row are left out,
                ' and the owners that are found are joined with ", " in signature order.
                rs2 = db.dbSelect("select sign_owner from usersign where sign_keyid='" & Replace(sKeyID, "'", "''") & "' and idcln=" & ClientUS.idClient, True)
                If rs2.HasRows Then
                    rs2.Read()
                    tmp = rs2(0)
                    sKeyID = gUserFIO(OwnerGetFIO(tmp))
                    ret &= IIf(ret.Length > 0, ", ", "") & sKeyID
                End If
                rs2.Close()
            Next
            GetAllSignFIO = ret

        End Get
    End Property
    '
    Private ReadOnly Property GetSignCountExact() As Short
        Get
            Dim wT() As String, i As Short
            Dim retVal As Object = 0
            ' Counts the non-blank pieces after splitting on carriage return. Trim removes the
            ' line feed left at the start of each piece, so "K1~s1" & vbCrLf & "K2~s2" & vbCrLf
            ' gives 2, and a trailing line break adds nothing.
            wT = Sign.Split(vbCr)
            For i = 0 To wT.Length - 1
                If wT(i).Trim.Length > 0 Then
                    retVal += 1
                End If
            Next
            GetSignCountExact = retVal
        End Get
    End Property
    '
    Public ReadOnly Property GetSignCount() As Short
        Get
            Dim rv As Short = GetSignCountExact()
            ' Caps the count at the number of signatures the client needs, so with MAX_SIGN_DOC =
            ' 2 and three entries the result is 2. DoSign and DoDeSign compare this value with
            ' MAX_SIGN_DOC to tell whether the set is complete.
            If rv > ClientUS.MAX_SIGN_DOC Then rv = ClientUS.MAX_SIGN_DOC
            GetSignCount = rv
        End Get
    End Property
    '
    Public ReadOnly Property HasEPClient() As Boolean
        Get
            Dim iGetSignCount As Short = GetSignCountExact()
            ' True only when there are more entries than required signatures, meaning the client
            ' signature sits on top of a full set; with MAX_SIGN_DOC = 2 this needs three entries.
            HasEPClient = iGetSignCount > ClientUS.MAX_SIGN_DOC
        End Get
    End Property
    '
    Public ReadOnly Property GetProtectBuf() As String
        Get '       Контрольная строка.
            '       сумма | номер | дата | счета | получатель | БИК | назначение
            GetProtectBuf = SPLAT.ToString("############0.##").Trim & NPLAT & Format(DPLAT, "dd.MM.yyyy") & a.RSCH & b.RSCH & b.Name & b.Bank.BIC & Nazn
        End Get
    End Property
    '
    Public Sub From(ByRef Platd As clsPlatd, Optional ByVal SMART_COPY As Boolean = False)
        ' Copies every field from another document. Without SMART_COPY both parties are copied
        ' unchanged. With it the parties are rebuilt so that the current client ends up as the
        ' payer.
        With Platd
            IDPlatd = .IDPlatd
            DPLAT = .DPLAT
            NPLAT = .NPLAT
            SPLAT = .SPLAT
            SPLATV = .SPLATV
            TDOC = .TDOC
            tPlat = .tPlat
            '
            If SMART_COPY Then
                ' Smart copy has three outcomes. If the source payer is the client, with one of
                ' its accounts at the fixed BIC, the parties are kept and only a missing KPP is
                ' filled. If the fixed BIC is only on the other side, payer and payee are swapped
                ' and the client's INN and KPP are forced onto the new payer. If neither bank has
                ' that BIC, the payer is rebuilt from ClientUS and BankUS and only the payee is
                ' kept.
                If .a.Bank.BIC = "045773756" Or .b.Bank.BIC = "045773756" Then
                    If .a.INN = ClientUS.INN And ClientUS.FindRSCH(.a.RSCH) And .a.Bank.BIC = "045773756" Then
                        a.FromCorr(.a)
                        b.FromCorr(.b)
                        ' A KPP counts as missing when it is "", "0" or "?". An individual
                        ' entrepreneur without a KPP of its own gets "0"; anyone else gets the
                        ' client's KPP.
                        If a.KPP = "" Or a.KPP = "0" Or a.KPP = "?" Then
                            If ClientUS.IsIP And (ClientUS.KPP = "" Or ClientUS.KPP = "?") Then
                                a.KPP = "0"
                            Else
                                a.KPP = ClientUS.KPP
                            End If
                        End If
                    Else
                        a.FromCorr(.b)
                        If a.INN <> ClientUS.INN Then a.INN = ClientUS.INN
                        If a.KPP <> ClientUS.KPP Then a.KPP = ClientUS.KPP
                        b.FromCorr(.a)
                    End If
                Else
                    ' платеж не проходит по докам УФК
                    a.Name = ClientUS.ClientName
                    a.RSCH = ClientUS.GetRSCH
                    a.INN = ClientUS.INN
                    a.KPP = ClientUS.KPP
                    If a.KPP = "" Or a.KPP = "0" Or a.KPP = "?" Then
                        If ClientUS.IsIP And (ClientUS.KPP = "" Or ClientUS.KPP = "?") Then
                            a.KPP = "0"
                        Else
                            a.KPP = ClientUS.KPP
                        End If
                    End If

                    a.Bank.FromBank(BankUS)
                    b.FromCorr(.b)
                End If

            Else
                a.FromCorr(.a)
                b.FromCorr(.b)

            End If
            Priority = .Priority
            DpolT = .DpolT
            Nazn = .Nazn
            Docstat = .Docstat
            Ucoddoc = .Ucoddoc
            ' Going through the Pochta property copies the source's normalised word, not its raw
            ' stored value.
            Pochta = .Pochta
            Splatm = .Splatm
            Ost = .Ost
            Errors = .Errors
            Ispolnit = .Ispolnit
            OperDate = .OperDate
            Sign = .Sign
            '
            nalog.From(.nalog)
            Spis_Plat = .Spis_Plat
            Post_Plat = .Post_Plat
            '
        End With

    End Sub
    '
    Public Function FromFields(ByRef fld As DbDataReader) As Boolean
        
        Try

            ' TryParse sets the target to 0 when a column cannot be parsed, so one bad number does
            ' not stop the load. Any other failure, such as a missing column, is caught below and
            ' shown in a message box. The method then returns False with the object partly filled.
            Int32.TryParse(fld("iddoc"), IDPlatd)
            NPLAT = "" & fld("nplat").ToString
            DPLAT = db.getFldDate(fld("dplat"))
            Decimal.TryParse(fld("splat"), SPLAT)
            Decimal.TryParse(fld("splatv"), SPLATV)
            Decimal.TryParse(fld("ost"), Ost)
            TDOC = "" & fld("tdoc").ToString
            tPlat = "" & fld("tplat").ToString
            Int16.TryParse(fld("priority"), Priority)
            DpolT = db.getFldDate(fld("dpolt"))
            ' DpolT values before 1990 are treated as empty and replaced by the same sentinel the
            ' other unset dates use.
            If Year(DpolT) < 1990 Then DpolT = #1/1/1000#
            OperDate = db.getFldDate(fld("operdate"))
            Nazn = "" & fld("nazn").ToString
            Int16.TryParse(fld("docstat"), Docstat)
            '
            Ucoddoc = "" & fld("ucoddoc").ToString
            Pochta = "" & fld("pochta").ToString
            Splatm = "" & fld("splatm").ToString
            Ispolnit = "" & fld("ispolnit").ToString
            corr_from(a, "a", fld)
            corr_from(b, "b", fld)
            '
            Errors = "" & fld("errors").ToString
            Sign = "" & fld("signd").ToString
            With nalog
                .F101 = Trim("" & fld("F101").ToString)
                .F104 = Trim("" & fld("F104").ToString)
                .F105 = Trim("" & fld("F105").ToString)
                .F106 = Trim("" & fld("F106").ToString)
                .F107 = Trim("" & fld("F107").ToString)
                .F108 = Trim("" & fld("F108").ToString)
                .F109 = Trim("" & fld("F109").ToString)
                .F110 = Trim("" & fld("F110").ToString)
                ' These columns are read only when their value is not DBNull, which is tested by
                ' the value's type name; otherwise the fields keep their current values.
                If String.Compare(fld("F22").GetType.Name, "DBNULL", True) <> 0 Then .F22 = fld("F22").ToString
            End With
            If String.Compare(fld("spis_plat").GetType.Name, "DBNULL", True) <> 0 Then Spis_Plat = db.getFldDate(fld("spis_plat"))
            If String.Compare(fld("post_plat").GetType.Name, "DBNULL", True) <> 0 Then Post_Plat = db.getFldDate(fld("post_plat"))
            docfrom = "" & fld("docfrom").ToString
            '
            If String.Compare(fld("hash").GetType.Name, "DBNULL", True) <> 0 Then HASH = fld("hash").ToString
            '
            FromFields = True
            '
        Catch ex As Exception
            MessageBox.Show("[clsPlatd:FromFields]: " & ex.Message, L_ERR, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False

        End Try

    End Function
    '
    Public Function AttribCount() As Short
        AttribCount = 34
    End Function
    '
    Public Function AttribText(ByVal Index As Short) As String
        Dim sTmp As String
        ' Returns the display text for the 1-based column Index. Columns 1–14 are the document's
        ' own fields, 15–20 the payer and 21–26 the payee. Column 27 holds the errors, 28–33 the
        ' counterparty and 34 the operation date. Column 35 gives the other party's name by debit
        ' direction.
        Select Case Index
            Case 1
                AttribText = NPLAT
            Case 2
                AttribText = ShowDate(DPLAT)
            Case 3
                ' Debits show their amount with a leading minus, so a debit of 1500 appears as "-"
                ' followed by ShowCurrency(1500).
                AttribText = IIf(IsDebet, "-", "") & ShowCurrency(SPLAT)
            Case 4
                AttribText = ShowCurrency(SPLATV)
            Case 5
                AttribText = TDOC
            Case 6
                AttribText = tPlat
            Case 7
                AttribText = Priority
            Case 8
                AttribText = ShowDate(DpolT)
            Case 9
                ' For OB documents the purpose holds several parts joined by "¦", and only the
                ' last part is shown. A purpose without "¦" is shown whole, because Split then
                ' returns a single element.
                If getDocTypeID(TDOC) = DOCS_TYPES.DOC_OB Then
                    Dim aT() As String = Nazn.Split("¦")
                    AttribText = aT(aT.Length - 1)
                Else
                    AttribText = Nazn
                End If
            Case 10
                AttribText = GetFullStr(Docstat, "Docstat")
            Case 11
                AttribText = Ucoddoc
            Case 12
                AttribText = Pochta
            Case 13
                AttribText = Splatm
            Case 14
                AttribText = ShowCurrency(Ost)

            Case 15
                AttribText = a.INN
            Case 16
                AttribText = a.RSCH
            Case 17
                AttribText = a.Name
            Case 18
                AttribText = a.Bank.BIC
            Case 19
                AttribText = a.Bank.KSCH
            Case 20
                AttribText = a.Bank.Name
            Case 21
                AttribText = b.INN
            Case 22
                AttribText = b.RSCH
            Case 23
                AttribText = b.Name
            Case 24
                AttribText = b.Bank.BIC
            Case 25
                AttribText = b.Bank.KSCH
            Case 26
                AttribText = b.Bank.Name
            Case 27
                AttribText = Errors
            Case 28
                ' Counterparty columns show the payee when the payer INN is the client's, and the
                ' payer in every other case, including when neither INN is the client's.
                AttribText = IIf(ClientUS.INN = a.INN, b.INN, a.INN)
            Case 29
                AttribText = IIf(ClientUS.INN = a.INN, b.RSCH, a.RSCH)
            Case 30
                AttribText = IIf(ClientUS.INN = a.INN, b.Name, a.Name)
            Case 31
                AttribText = IIf(ClientUS.INN = a.INN, b.Bank.BIC, a.Bank.BIC)
            Case 32
                AttribText = IIf(ClientUS.INN = a.INN, b.Bank.KSCH, a.Bank.KSCH)
            Case 33
                AttribText = IIf(ClientUS.INN = a.INN, b.Bank.Name, a.Bank.Name)
            Case 34
                AttribText = ShowDate(OperDate)
            Case 35
                AttribText = IIf(IsDebet, b.Name, a.Name)
            Case Else
                AttribText = Choose(Index, _
                NPLAT, ShowDate(DPLAT), ShowCurrency(SPLAT), ShowCurrency(SPLATV), _
                TDOC, tPlat, Priority, ShowDate(DpolT), Nazn, GetFullStr(Docstat, "Docstat"), _
                Ucoddoc, Pochta, Splatm, ShowCurrency(Ost), _
                a.INN, a.RSCH, a.Name, a.Bank.BIC, a.Bank.KSCH, a.Bank.Name, _
                b.INN, b.RSCH, b.Name, b.Bank.BIC, b.Bank.KSCH, b.Bank.Name, _
                Errors, IIf(ClientUS.INN = a.INN, b.INN, a.INN), _
                IIf(ClientUS.INN = a.INN, b.RSCH, a.RSCH), IIf(ClientUS.INN = a.INN, b.Name, a.Name), _
                IIf(ClientUS.INN = a.INN, b.Bank.BIC, a.Bank.BIC), IIf(ClientUS.INN = a.INN, b.Bank.KSCH, a.Bank.KSCH), _
                IIf(ClientUS.INN = a.INN, b.Bank.Name, a.Bank.Name), _
                ShowDate(OperDate), _
                IIf(IsDebet, b.Name, a.Name))

        End Select

    End Function
    '
    Public Function Delete() As Boolean
        Dim sSQL As String
        Delete = False
        ' An object with no row id (IDPlatd 0) returns False without touching the database.
        If IDPlatd = 0 Then Exit Function
        sSQL = "delete from platd where iddoc=" & IDPlatd
        Delete = db.dbExec(sSQL)
    End Function
    '
    Public Function check(ByRef errlist As String, Optional ByVal fromImport As Boolean = False) As D_Err_level
        ' Validates the document, adding one message per problem to errlist through set_erro and
        ' returning the worst level found. The INN checks come first and only decide the starting
        ' level: any text already in errlist makes it misc rather than none. For type "ОБ" the
        ' payer INN, number and payer-account checks are skipped, and so is the rule that the two
        ' accounts must differ.
        If (TDOC <> "ОБ") Then If Not bInnChk(a.INN) And Not a.INN = "0" Then Call set_erro(errlist, 2, "ИНН плательщика")
        If Not bInnChk(b.INN) Then Call set_erro(errlist, 2, "ИНН получателя " & b.INN)
        check = IIf(Len(errlist) = 0, D_Err_level.D_Err_none, D_Err_level.D_Err_misc)
        If TDOC <> "ОБ" Then
            ' A number of "?" skips these checks. An empty number, or one that Val reads as 0
            ' (such as "0" or "A5"), is critical. A number like "12a" starts with digits but is
            ' not numeric, so it only adds an invalid-character message and leaves the level as it
            ' is.
            If NPLAT <> "?" Then
                If (Len(NPLAT) = 0) Or (Val(NPLAT) = 0) Then
                    Call set_erro(errlist, 4, "Номер документа")
                    check = D_Err_level.D_Err_critical
                Else
                    If IsNumeric(NPLAT) Then
                        If CDbl(NPLAT) = 0 Then
                            Call set_erro(errlist, 9)
                            check = D_Err_level.D_Err_critical
                        End If
                    Else
                        Call set_erro(errlist, 13, "Номер " & L_DOC & "а")
                    End If
                End If
            End If
            ' An empty payer account is critical. Otherwise its control digit is checked by
            ' CheckRschKR against the BIC and correspondent account, and characters 6–8 must be
            ' "810", the part message 5 calls the currency code. "40702810…" passes; "40702840…"
            ' fails, and the message shows "840".
            If Len(Trim(a.RSCH)) = 0 Then
                Call set_erro(errlist, 4, "Счет плательщика")
                check = D_Err_level.D_Err_critical
            End If
            If Len(Trim(a.RSCH)) > 0 Then
                If Not CheckRschKR(a.Bank.BIC, a.Bank.KSCH, a.RSCH) Then
                    Call set_erro(errlist, 3, "Счет плательщика")
                    check = D_Err_level.D_Err_critical
                End If
                If Mid(a.RSCH, 6, 3) <> "810" Then
                    Call set_erro(errlist, 5, "Счет плательщика", Mid(a.RSCH, 6, 3))
                    check = D_Err_level.D_Err_critical
                End If
            End If
        End If
        ' The payee account must be exactly 20 characters after trimming and the payee BIC exactly
        ' 9. A 19-character account adds "Неверная длина 19: Счет получателя".
        If Len(Trim(b.RSCH)) = 0 Then
            Call set_erro(errlist, 4, "Счет получателя")
            check = D_Err_level.D_Err_critical
        ElseIf Len(Trim(b.RSCH)) <> 20 Then
            Call set_erro(errlist, 11, "Счет получателя", Len(Trim(b.RSCH)))
            check = D_Err_level.D_Err_critical
        End If
        If Len(Trim(b.Bank.BIC)) <> 9 Then
            Call set_erro(errlist, 11, "БИК получателя", Len(Trim(b.Bank.BIC)))
            check = D_Err_level.D_Err_critical
        End If
        ' An all-zero payee account skips the control-digit and currency checks, but it still has
        ' to pass the length check above.
        If (Len(Trim(b.RSCH)) > 0) And (Trim(b.RSCH) <> "00000000000000000000") Then
            If Not CheckRschKR(b.Bank.BIC, b.Bank.KSCH, b.RSCH) Then
                Call set_erro(errlist, 3, "Счет получателя")
                check = D_Err_level.D_Err_critical
            End If
            If Mid(b.RSCH, 6, 3) <> "810" Then
                Call set_erro(errlist, 5, "Счет получателя", Mid(b.RSCH, 6, 3))
                check = D_Err_level.D_Err_critical
            End If
        End If
        If (SPLAT = 0) Then
            Call set_erro(errlist, 4, "Сумма")
            check = D_Err_level.D_Err_critical
        End If
        If (TDOC) <> "ОБ" And (a.RSCH = b.RSCH) Then
            Call set_erro(errlist, 8)
            check = D_Err_level.D_Err_critical
        End If
        ' Accounts whose first character sorts above "8" get message 10. A pair where only one
        ' account starts that way also gets message 7; for example payer "40702…" with payee "91…"
        ' produces both messages.
        If (Left(a.RSCH, 1) > "8") Or (Left(b.RSCH, 1) > "8") Then
            Call set_erro(errlist, 10)
            check = D_Err_level.D_Err_critical
        End If
        If (Left(a.RSCH, 1) < "9") And (Left(b.RSCH, 1) > "8") Or _
           (Left(a.RSCH, 1) > "8") And (Left(b.RSCH, 1) < "9") Then
            Call set_erro(errlist, 7)
            check = D_Err_level.D_Err_critical
        End If

        ' проверки даты
        Dim nDays As Short = DateDiff("d", DPLAT, Today)
        ' nDays is the number of days from the document date to today. A date 12 days ago gives 12
        ' and fails as older than 10 days, and a date 61 days ahead gives -61 and fails as
        ' invalid. Dates from 10 days back to 60 days ahead pass.
        If nDays > 0 Then
            If nDays > 10 Then
                ' более 10 дней назад
                Call set_erro(errlist, 6, , Format(DPLAT, "dd/MM/yyyy"))
                check = D_Err_level.D_Err_critical
            End If
        Else
            If Math.Abs(nDays) > 60 Then
                Call set_erro(errlist, 1, "Дата")
                check = D_Err_level.D_Err_critical
            End If
        End If
        ' проверки КПП
        Dim isIP As Boolean = ClientUS.FindRSCH(a.RSCH) And ClientUS.IsIP
        ' The payer is treated as an individual entrepreneur only when the payer account belongs
        ' to the client and ClientUS.IsIP is set. For such a payer a bad KPP is only misc, and in
        ' import mode it is replaced at once, by the client's KPP when that is valid or by "0".
        ' For anyone else it is critical, unless F101 is empty and the client's KPP is valid; then
        ' that KPP is substituted and the level is set to misc.
        If Not checkKPP(a.KPP, isIP) And a.KPP <> "0" Then
            Call set_erro(errlist, 14, "Плательщика")
            If isIP Then
                If fromImport Then
                    errlist &= " - заменен на "
                    If checkKPP(ClientUS.KPP) Then
                        a.KPP = ClientUS.KPP
                        errlist &= "КПП из параметров"
                    Else
                        a.KPP = "0"
                        errlist &= "0"
                    End If
                End If
                check = D_Err_level.D_Err_misc
            Else
                check = D_Err_level.D_Err_critical
                If nalog.F101.Length <= 0 Then
                    ' проверим - м.б. задан КПП ИП
                    If checkKPP(ClientUS.KPP) Then
                        a.KPP = ClientUS.KPP
                        errlist &= " - заменен на КПП из параметров"
                        check = D_Err_level.D_Err_misc
                    End If
                End If
            End If

        End If

        ' The payee KPP matters only for tax payments (F101 filled). There a payee KPP of "0" is
        ' accepted, because isIP is passed as True.
        If Not checkKPP(b.KPP, True) AndAlso nalog.F101.Length > 0 Then
            Call set_erro(errlist, 14, "Получателя")
            check = D_Err_level.D_Err_critical
        End If

        ' проверим на лат букву
        Dim isErr As String = ""
        ' CheckTrueSymbols puts the offending characters into isErr. The same variable serves all
        ' four name fields and is tested right after each call.
        CheckTrueSymbols(a.Bank.Name, isErr, True)
        If Len(isErr) > 0 Then
            Call set_erro(errlist, 13, UCase("в поле 'банк Плательщика'") & vbCrLf & isErr)
            check = D_Err_level.D_Err_critical
        End If
        CheckTrueSymbols(a.Name, isErr, True)
        If Len(isErr) > 0 Then
            Call set_erro(errlist, 13, UCase("в поле 'Плательщик'") & vbCrLf & isErr)
            check = D_Err_level.D_Err_critical
        End If

        CheckTrueSymbols(b.Bank.Name, isErr, True)
        If Len(isErr) > 0 Then
            Call set_erro(errlist, 13, UCase("в поле 'банк Получателя'") & vbCrLf & isErr)
            check = D_Err_level.D_Err_critical
        End If
        CheckTrueSymbols(b.Name, isErr, True)
        If Len(isErr) > 0 Then
            Call set_erro(errlist, 13, UCase("в поле 'Получатель'") & vbCrLf & isErr)
            check = D_Err_level.D_Err_critical
        End If

        ' очередность должна быть  в диапазоне 1-5
        If (Priority < 1) Or (Priority > 5) Then
            ' An out-of-range priority raises the level to misc at most; it never replaces a
            ' critical result.
            Call set_erro(errlist, 18)
            If check <> D_Err_level.D_Err_critical Then check = D_Err_level.D_Err_misc
        End If
    End Function
    '
    Public Sub set_erro(ByRef err_list As String, ByVal nom_of_err As Short, _
        Optional ByVal field As String = "", _
        Optional ByVal val As String = "")
        ' Builds the text for code nom_of_err and puts it on a new line after any existing text,
        ' adding ": field" when a field is given. val is used only by codes whose text includes
        ' it: code 11 with val "19" and field "Счет получателя" adds "Неверная длина 19: Счет
        ' получателя". An unknown code gives "Неопознанная ошибка: " with nothing after it,
        ' because mess is still empty at that point.
        Dim mess As String = ""

        Select Case nom_of_err
            Case 1
                mess = "Неверная дата"
            Case 2
                mess = "Неверный ИНН"
            Case 3
                mess = "Неверный контрольный разряд"
            Case 4
                mess = "Отсутствуют данные"
            Case 5
                mess = "Неверный код валюты " & val
            Case 6
                mess = "Дата " & L_DOC & "а " & val & " старше 10 дней"
            Case 7
                mess = "Счета плательщика и получателя не из одной главы Плана счетов"
            Case 8
                mess = "Счета плательщика и получателя должны различаться"
            Case 9
                mess = "Номер " & L_DOC & "а кратен 1000"
            Case 10
                mess = "Счета плательщика и получателя - не балансовые"
            Case 11
                mess = "Неверная длина " & val
            Case 12
                mess = "Отсутствует назначение платежа"
            Case 13
                mess = "Недопустимый символ"
            Case 14
                mess = "Неверный КПП"
            Case 15
                mess = "Переполнено поле Назначение платежа (должно быть не больше 210 символов)"
            Case 16
                mess = "Не заполнено налоговое поле " & val
            Case 17
                mess = "Дата списания " & L_DOC & "а заполнена - возможно уже исполнен"
            Case 18
                mess = "Очередность платежа должна быть в диапазоне 1-5"
            Case 19
                mess = "БИК=" & val & ", " & L_BANK & " отмечен в справочнике как не действующий"
            Case 20 '20160811
                mess = "Поле 110 должно быть пустым"
            Case Else
                mess = "Неопознанная ошибка: " & mess
        End Select
        err_list = IIf(Len(err_list) = 0, mess, err_list & vbCrLf & mess)
        If Len(field) > 0 Then
            err_list = err_list & ": " & field
        End If
    End Sub
    '
    Public Function FromStrok(ByVal stro As String, ByVal razd As String, ByRef str_error As String, Optional ByVal bImportToSign As Boolean = False) As Boolean
        ' в base64 - sign
        Dim bIsDoc As Boolean = False
        Dim idx As Int32

        Dim wT() As String = {}
        FromStrok = False

        ' ParseNext splits the line by razd and returns the field count, and the fields are then
        ' read from index 1. A line meant for signing needs at least 35 fields and any other line
        ' at least 34. Shorter lines fail with a message and leave the object untouched.
        idx = ParseNext(wT, stro, razd)
        If bImportToSign Then
            If idx < 35 Then
                str_error = "Файл импорта содержит неверные данные - недостаточное кол-во параметров"
                Exit Function
            End If
        Else
            If idx < 34 Then
                str_error = "Файл импорта содержит неверные данные - недостаточное кол-во параметров"
                Exit Function
            End If
        End If

        Try

            str_error = ""
            ' Dots in amounts become commas before parsing with the current culture. A value that
            ' fails to parse becomes 0, and a date that fails becomes Date.MinValue.
            Decimal.TryParse(wT(1).Replace(".", ","), SPLAT)                                                '0
            NPLAT = wT(2)                                       '1
            Date.TryParse(Text2Date(wT(3)), DPLAT)              '2  
            Decimal.TryParse(wT(4).Replace(".", ","), SPLATV)                                            '3
            ' Every imported line gets type " П" and the saved status, whatever the file says. The
            ' leading space is dropped wherever callers trim the type, as DoSign does.
            TDOC = " П"                                         '4
            Int16.TryParse(wT(7), Priority)                    '6
            Date.TryParse(Text2Date(wT(8)), DpolT)                '7 
            Nazn = wT(9)
            Nazn = Nazn.Trim
            Docstat = G_STATUS_DOC.GB_D_SAVE                    '9 
            Pochta = wT(11)
            ' An empty delivery method falls back to the default from the options.
            If Pochta.Length = 0 Then Pochta = opt.DocVidPlat
            Call GetCorrAB(a, stro, 11, razd)                     '10
            With a.Bank
                ' The payer bank gets the fixed BIC and correspondent account when the file leaves
                ' them empty.
                If .BIC.Length = 0 Then .BIC = "045773756"
                If .KSCH.Length = 0 Then .KSCH = "30101810200000000756"
            End With
            Call GetCorrAB(b, stro, 17, razd)
            a.KPP = wT(25)
            b.KPP = wT(26)
            nalog.FromStr(stro, razd, 26)
            ' The line counts as a payment document only if all of these hold: field 5 starts with
            ' "ПЛАТЕЖНОЕ ПОРУЧЕНИЕ", both parties pass isFill, the amount is positive, and the
            ' number and purpose are not blank. Otherwise the method returns False and the
            ' document number is added to str_error on its own line.
            bIsDoc = wT(5).ToUpper.StartsWith("ПЛАТЕЖНОЕ ПОРУЧЕНИЕ") And a.isFill(True) And b.isFill(False) And SPLAT > 0 And NPLAT.Trim.Length > 0 And Nazn.Trim.Length > 0
            ' The trailing fields are optional and are read only when present. Fields 35 and 36
            ' are Spis_Plat and Post_Plat, 37 is F22 and 38 holds the signatures in Base64, the
            ' same order Export writes them in.
            If wT.Length > 36 Then
                If Not String.IsNullOrEmpty(wT(35)) Then
                    Date.TryParse(Text2Date(wT(35)), Spis_Plat)
                End If
                If Not String.IsNullOrEmpty(wT(36)) Then
                    Date.TryParse(Text2Date(wT(36)), Post_Plat)
                End If
            End If

            If wT.Length > 37 Then
                nalog.F22 = wT(37)
            End If

            If wT.Length > 38 Then
                Sign = clsBase64.Decode(wT(38))
            End If

            If Not bIsDoc Then
                str_error &= " № " & L_DOC & "а - " & NPLAT & vbCrLf
            Else
                FromStrok = True
            End If
            '
        Catch ex As Exception
            str_error = "Ошибка - " & ex.Message
        End Try

    End Function
    '
    Public Function VidPlatega(Optional ByVal IsIndex As Boolean = False) As String
        ' Works on the word the Pochta getter returns, so a stored "Э" or "э" gives "электронно",
        ' or "3" as an index. A value the getter maps to " " gives " ", or index "1".
        Select Case Left(Pochta, 1)
            Case "п"    '  "почтой"
                VidPlatega = IIf(IsIndex, "2", "почтой")
            Case "э"    '  "электронно"
                VidPlatega = IIf(IsIndex, "3", "электронно")
            Case "т"    '  "телеграфом"
                VidPlatega = IIf(IsIndex, "4", "телеграфом")
            Case Else
                VidPlatega = IIf(IsIndex, "1", " ")
        End Select

    End Function
    '
    Public Function SignAdd(ByRef key As clsKey) As Boolean
        ' подписать ЭП
        Dim sTmp As String = Me.GetProtectBuf()         ' контрольные данные
        Dim sSign As String = ""
        Dim bRet As Boolean = False
        ' Signs the control string from GetProtectBuf, which runs together the amount without
        ' group separators, the number, the date as dd.MM.yyyy, both accounts, the payee name, the
        ' payee BIC and the purpose. Changing any of these after signing changes what the
        ' signature covers. A zero return from GetSignToStr means success; the entry is then
        ' appended as key id, "~" and signature. GetAllSignFIO and SignDel read the key id back
        ' from before the "~".
        If GetSignToStr(sTmp, key, sSign) = 0 Then           '
            Me.Sign = Trim(Me.Sign) & key.OwnerGetKEYID(True)
            Me.Sign &= "~" & sSign
            bRet = True
        Else
            MSGError(L_ERR & " выработки " & L_ECP & " ", "", True)
        End If
        SignAdd = bRet
    End Function
    '
    Public Function SignDel(ByVal key As clsKey) As Boolean
        ' удалить из документа подпись
        Dim wT() As String
        Dim res As String = ""
        Dim semp As String
        Dim bRet As Boolean = False
        ' Rebuilds Sign from the entries whose key id matches neither form of the key's id,
        ' compared case-insensitively, with each kept entry followed by a line break. Returns True
        ' when at least one entry was dropped, or when there were no signatures at all.
        If Len(Me.Sign.Trim) > 0 Then
            ReDim wT(0)
            ParseNext(wT, Me.Sign, vbCrLf)
            For i As Short = 1 To wT.Length - 1
                If wT(i).Trim.Length = 0 Then
                    Continue For
                End If
                semp = wT(i).Split("~")(0)
                If String.Compare(semp, key.OwnerGetKEYID(False), True, Globalization.CultureInfo.InvariantCulture) = 0 Or String.Compare(semp, key.OwnerGetKEYID(True), True, Globalization.CultureInfo.InvariantCulture) = 0 Then
                    ' исключить
                    bRet = True
                Else
                    ' дальнейшее добавить
                    res &= wT(i) & vbCrLf
                End If
            Next
            '
            Me.Sign = res
        Else
            bRet = True
        End If

        SignDel = bRet

    End Function
    '
    Public Function isNewFormat() As Boolean
        isNewFormat = False
        ' True when the operation date is later than a fixed cutoff date.
        If OperDate > #5/31/2003# Then isNewFormat = True
    End Function
    '
    Public Sub PrintDocFR(Optional ByVal isGroup As Boolean = False, Optional ByVal isForm As Boolean = True)
        ' исходная Sub - спрашивает при 1 печати и для группы - "Вы желаете выполнить печать на форме?"
        Dim rp As clsReport
        Dim sTemplate As String
        Dim rs As DbDataReader
        Dim doc As FastReport.Report
        Dim PictureObject1 As FastReport.PictureObject
        Dim stampname As String = "stamp"
        Dim hStamp As IntPtr
        Dim bIsHasUIN As Boolean

        Dim doc_type As DOCS_TYPES
        Dim sbufDOP As String = ""
        Dim nstr As Integer
        Dim ss As String
        bIsHasUIN = False

        ' Picks the report template from the document type. Types that set bIsHasUIN also get the
        ' UIN parameter from F22. If the report library fails to load, the method shows a message
        ' and ends before anything is printed.
        doc_type = getDocTypeID(TDOC)
        hStamp = CType(0, IntPtr)

        Dim a14 As Boolean = True
        Try
            rp = New clsReport
            If Not rp.LoadReportsLIB() Then
                MSGError("Проблемы с библиотекой отчетов " & vbCrLf & rp.GetError & vbCrLf & "Печать невозможна", "ПЕЧАТ", False)
                rp = Nothing
                Exit Sub
            End If

            Select Case doc_type
                Case DOCS_TYPES.DOC_T
                    sTemplate = "pt"
                    bIsHasUIN = True
                Case DOCS_TYPES.DOC_PO
                    sTemplate = "pl"
                    bIsHasUIN = True
                Case DOCS_TYPES.DOC_PT
                    sTemplate = "pp"
                    bIsHasUIN = True
                Case DOCS_TYPES.DOC_PP
                    sTemplate = "pp"
                    bIsHasUIN = True
                Case DOCS_TYPES.DOC_IP
                    sTemplate = "ip"
                    bIsHasUIN = True
                Case DOCS_TYPES.DOC_OB
                    ' OB documents dated after a fixed cutoff use the newer template. Only that
                    ' template receives FIO, which is the first "¦" part of the purpose.
                    If DateDiff(DateInterval.Day, #11/1/2014#, DPLAT) > 0 Then
                        sTemplate = "ob14"
                    Else
                        sTemplate = "ob"
                        a14 = False
                    End If
                Case DOCS_TYPES.DOC_BO
                    sTemplate = "bo"
                Case Else
                    sTemplate = "pp"
            End Select

            doc = rp.getFRX(sTemplate & ".frx")   ' обертка

            If Not doc Is Nothing Then

                doc.SetParameterValue("SPLAT", SummaCB(SPLAT) & vbCrLf)      ' сумма прописью
                doc.SetParameterValue("SPLATS", NumStr(SPLAT, True) & vbCrLf)
                doc.SetParameterValue("DPLAT", DPLAT.ToLongDateString & vbCrLf)

                If Trim(TDOC) = "ОБ" Then
                    ' An OB number is printed only once the status has moved past sent.
                    If Docstat > G_STATUS_DOC.GB_D_SENT Then
                        doc.SetParameterValue("NPLAT", NPLAT & vbCrLf)
                    End If
                    Dim tmP() = {""}
                    Dim ni As Integer
                    Dim i2, i3 As Short
                    ' Splatm holds lines that each start with a two-character code followed by an
                    ' amount. Only the first four are printed, as SK0–SK3 and SUM0–SUM3, and a
                    ' line of two characters or fewer prints empty. The amount's separator is
                    ' replaced by "-" as in SummaCB: if ShowCurrency gives "12 345.60", the
                    ' printed value is "12 345-60".
                    ni = ParseNext(tmP, Splatm, vbCrLf)         ' подготовим
                    For i As Short = 1 To ni
                        If i <= 4 Then
                            sbufDOP = tmP(i)
                            If Len(sbufDOP) > 2 Then
                                doc.SetParameterValue("SK" & (i - 1), Left(sbufDOP, 2) & vbCrLf)
                                sbufDOP = ShowCurrency(Str2Curr(Mid(sbufDOP, 3)))
                                Mid(sbufDOP, Len(sbufDOP) - 2) = "-"
                                doc.SetParameterValue("SUM" & (i - 1), sbufDOP & vbCrLf)
                            Else
                                doc.SetParameterValue("SK" & (i - 1), vbCrLf)
                                doc.SetParameterValue("SUM" & (i - 1), vbCrLf)
                            End If
                        End If
                    Next
                    Dim saT() As String = Nazn.Split("¦")
                    ' The purpose is split on "¦". With three or more parts the last part is
                    ' printed; otherwise the whole text is printed.
                    If saT.Length > 2 Then
                        doc.SetParameterValue("NAZN", saT(saT.Length - 1) & vbCrLf)
                    Else
                        doc.SetParameterValue("NAZN", Nazn & vbCrLf)
                    End If
                    If a14 Then
                        doc.SetParameterValue("FIO", saT(0))
                    End If

                    Dim iT As Short
                    doc.SetParameterValue("OKATOA", ClientUS.OKATO & vbCrLf)
                    doc.SetParameterValue("DPLAT", DPLAT.ToLongDateString & vbCrLf)
                    sbufDOP = ""
                    For i3 = 1 To 100
                        sbufDOP = sbufDOP & " ="
                    Next

                    doc.SetParameterValue("SPLATS", NumStr(SPLAT, False) & sbufDOP & vbCrLf)
                    nstr = 0
                    If SPLAT > 0 Then
                        ' Kopecks come from Str, which always writes a dot: 1234.5 gives "
                        ' 1234.5", so the text after the dot is "5", padded to "50". An amount
                        ' without a fraction, or one that is zero or negative, prints "00".
                        nstr = InStr(1, Str(SPLAT), ".")
                    End If

                    ss = IIf(nstr > 0, Mid(Str(SPLAT), nstr + 1), "00")
                    If Not IsNumeric(ss) Then ss = "00"
                    ss = ss & IIf(ss.Length < 2, "0", "")
                    doc.SetParameterValue("KOP", ss & vbCrLf)

                Else
                    doc.SetParameterValue("NPLAT", TDocStr(TDOC).ToUpper & " № " & NPLAT & vbCrLf)
                    doc.SetParameterValue("NAZN", Nazn & vbCrLf)
                End If
                doc.SetParameterValue("TPLAT", VidPlatega() & vbCrLf)
                With a
                    doc.SetParameterValue("INNA", .INN & vbCrLf)
                    doc.SetParameterValue("KPPA", .KPP & vbCrLf)
                    doc.SetParameterValue("NAMEA", .Name & vbCrLf)
                    doc.SetParameterValue("RSCHA", .RSCH & vbCrLf)
                    doc.SetParameterValue("BICA", .Bank.BIC & vbCrLf)
                    doc.SetParameterValue("KSCHA", .Bank.KSCH & vbCrLf)
                    doc.SetParameterValue("BNAMEA", .Bank.Name & vbCrLf)
                End With
                With b
                    doc.SetParameterValue("INNB", .INN & vbCrLf)
                    doc.SetParameterValue("KPPB", .KPP & vbCrLf)
                    doc.SetParameterValue("NAMEB", .Name & vbCrLf)
                    doc.SetParameterValue("RSCHB", .RSCH & vbCrLf)
                    doc.SetParameterValue("BICB", .Bank.BIC & vbCrLf)
                    doc.SetParameterValue("KSCHB", .Bank.KSCH & vbCrLf)
                    doc.SetParameterValue("BNAMEB", .Bank.Name & vbCrLf)
                End With
                With nalog
                    doc.SetParameterValue("F101", .F101 & vbCrLf)
                    doc.SetParameterValue("F104", .F104 & vbCrLf)
                    doc.SetParameterValue("F105", .F105 & vbCrLf)
                    doc.SetParameterValue("F106", .F106 & vbCrLf)
                    doc.SetParameterValue("F107", .F107 & vbCrLf)
                    doc.SetParameterValue("F108", .F108 & vbCrLf)
                    doc.SetParameterValue("F109", .F109 & vbCrLf)
                    doc.SetParameterValue("F110", .F110 & vbCrLf)
                    If bIsHasUIN Then doc.SetParameterValue("UIN", .F22 & vbCrLf)
                End With
                doc.SetParameterValue("VIDOP", GetFullStr(TDOC, "VIDOP") & vbCrLf)
                doc.SetParameterValue("PRIORITY", Priority & vbCrLf)
                ' Bank processing details and the stamp are added only for documents in the
                ' received statuses, with both dates past the sentinel and with Ucoddoc, Ispolnit
                ' and tPlat filled. The inner date tests repeat part of this condition.
                If (Docstat >= G_STATUS_DOC.GB_D_RECEIVED And Docstat <= G_STATUS_DOC.GB_D_RECEIVEDTY) And ((Post_Plat > #1/1/1000#) And (Spis_Plat > #1/1/1000#) And (Len(Ucoddoc) > 0 And Len(Ispolnit) > 0 And Len(tPlat) > 0)) Then
                    ' дата поступления документа в банк.
                    If Post_Plat > #1/1/1000# Then
                        doc.SetParameterValue("Post_Plat", DateFormat(Post_Plat) & vbCrLf)
                    End If

                    ' дата списания денежных средств со счета плательщика.
                    If Spis_Plat > #1/1/1000# Then
                        doc.SetParameterValue("Spis_Plat", DateFormat(Spis_Plat) & vbCrLf)
                    End If

                    doc.SetParameterValue("PROV", "Проведено банком  " & DateFormat(OperDate) & vbCrLf)
                    If Len(Ispolnit) > 0 Then
                        doc.SetParameterValue("PROVD", "Ответственный исполнитель" & vbCrLf)
                        doc.SetParameterValue("PROVI", Ispolnit & vbCrLf)
                    End If

                    If doc_type = DOCS_TYPES.DOC_BO Then
                        If SPLATV <> 0 Then
                            doc.SetParameterValue("SPlatv", SummaCB(SPLATV))
                        Else
                            doc.SetParameterValue("SPlatv", "")
                        End If
                    End If

                    '       добавление печати
                    ' 20051117
                    Dim bm1 As Bitmap = My.Resources.ResourceManager.GetObject(stampname)
                    ' The stamp Bitmap is loaded from the resources named "stamp" and placed into
                    ' the report object of the same name. The GDI handle created here is released
                    ' after printing through DeleteObject.
                    hStamp = bm1.GetHbitmap()

                    PictureObject1 = doc.FindObject(stampname)
                    PictureObject1.Image = bm1
                End If
                '       конец добавления печати
                If isGroup Then
                    ' When printing a group, the preview is shown only if the preview option is
                    ' on. A single document is also previewed when isForm is set; otherwise it
                    ' goes straight to the printer without a dialog.
                    If opt.IsPrintPreview Then
                        doc.PrintSettings.ShowDialog = True
                        doc.Show(True)
                    Else
                        doc.PrintSettings.ShowDialog = False
                        doc.Prepare()
                        doc.Print()
                    End If

                Else
                    If isForm Or opt.IsPrintPreview Then
                        doc.PrintSettings.ShowDialog = True
                        doc.Show(True)
                    Else
                        doc.PrintSettings.ShowDialog = False
                        doc.Prepare()
                        doc.Print()
                    End If

                End If

            Else
                MSGError(rp.GetError, "ПЕЧАТ", False)
            End If

            If hStamp <> CType(0, IntPtr) Then DeleteObject(hStamp)
        Catch ex As Exception
            MSGError(L_ERR & " печати " & L_DOC & "а" & vbCrLf & _
                     "№" & NPLAT & "  " & SummaCB(SPLAT) & vbCrLf & _
                     ex.Message, "ПЕЧАТ", False)
        Finally
            PictureObject1 = Nothing
            ' The report is disposed whether printing succeeded or not; errors are shown together
            ' with the document number and amount.
            If Not doc Is Nothing Then doc.Dispose()
            doc = Nothing
            rp = Nothing
        End Try
    End Sub
    '
    Public Function CheckImport(ByRef err_list As String, ByRef myBank As clsBank) As D_Err_level
        Dim tmpS As String = "" 'report strings
        Dim tmpD As Decimal = 0
        CheckImport = D_Err_level.D_Err_misc

        err_list = ""

        ' проверим - может назначение сильно длинное? 20071207
        '
        ' ТЕПЕРЬ проверки:

        Try

            ' The payer bank is overwritten from myBank, so the imported payer bank details match
            ' the given bank. Payee BIC and account must parse as numbers with Decimal.TryParse;
            ' each failure is critical.
            If String.Compare(a.Bank.BIC, myBank.BIC) <> 0 Then a.Bank.BIC = myBank.BIC                    ' поскольку у меня только 1 счет
            If String.Compare(a.Bank.Name, myBank.Name, True) <> 0 Then a.Bank.Name = myBank.Name              ' и только 1 банк
            If String.Compare(a.Bank.KSCH, myBank.KSCH) <> 0 Then a.Bank.KSCH = myBank.KSCH
            If Not Decimal.TryParse(b.Bank.BIC, tmpD) Then
                Call set_erro(err_list, 13, "БИК получателя")
                CheckImport = D_Err_level.D_Err_critical
            End If
            If Not Decimal.TryParse(b.RSCH, tmpD) Then
                Call set_erro(err_list, 13, "Счет получателя")
                CheckImport = D_Err_level.D_Err_critical
            End If
            ' A payee correspondent account that does not parse is accepted when the last three
            ' BIC digits parse to 9 or less, and is critical otherwise. A BIC ending "000" passes
            ' with an empty correspondent account; one ending "123" fails.
            If Not Decimal.TryParse(b.Bank.KSCH, tmpD) Then
                Dim iT As Integer = 0
                If (tmpD <= 0) Then
                    Integer.TryParse(Right(b.Bank.BIC, 3), iT)
                    If iT > 9 Then
                        Call set_erro(err_list, 13, "КоррСчет получателя")
                        CheckImport = D_Err_level.D_Err_critical
                    End If
                End If
            End If

            ' A non-numeric number, a date that IsDate rejects and a missing purpose add messages
            ' without changing the level.
            If Not Decimal.TryParse(NPLAT, tmpD) Then
                Call set_erro(err_list, 13, "Номер " & L_DOC & "а")
            End If


            If Not IsDate(DPLAT) Then
                Call set_erro(err_list, 1, "Дата " & L_DOC & "а")
            End If
            ' The length limits (210 for the purpose, 160 for each name) are checked only when a
            ' purpose exists. An over-long value is critical.
            If Nazn.Length = 0 Then
                Call set_erro(err_list, 12)
            Else
                If Nazn.Length > 210 Then
                    Call set_erro(err_list, 15)
                    CheckImport = D_Err_level.D_Err_critical
                End If

                If a.Name.Length > 160 Then
                    Call set_erro(err_list, 11, , " в поле: ПЛАТЕЛЬЩИК")
                    CheckImport = D_Err_level.D_Err_critical
                End If
                If b.Name.Length > 160 Then
                    Call set_erro(err_list, 11, , " в поле: ПОЛУЧАТЕЛЬ")
                    CheckImport = D_Err_level.D_Err_critical
                End If

                ' "|", "~" and "\" are replaced in the purpose before the character check. "|"
                ' separates fields in ToMessage and in Export for signing, and "~" separates key
                ' id from signature in Sign.
                Nazn = Nazn.Replace("|", "I")
                Nazn = Nazn.Replace("~", "-")
                Nazn = Nazn.Replace("\", "/")
                CheckTrueSymbols(Nazn, tmpS, True)
                If tmpS.Length > 0 Then
                    Call set_erro(err_list, 13, UCase("в поле 'назначение платежа'") & vbCrLf & tmpS)
                End If

            End If

            ' Bad characters in the tax fields only add messages and do not change the level.
            CheckTrueSymbols(nalog.F101, tmpS, False)
            If tmpS.Length > 0 Then
                Call set_erro(err_list, 13, UCase("в поле 'Статус составителя'") & vbCrLf & tmpS)
            End If
            CheckTrueSymbols(nalog.F104, tmpS, False)
            If tmpS.Length > 0 Then
                Call set_erro(err_list, 13, UCase("в поле 'КБК'") & vbCrLf & tmpS)
            End If
            CheckTrueSymbols(nalog.F105, tmpS, False)
            If tmpS.Length > 0 Then
                Call set_erro(err_list, 13, UCase("в поле 'ОКАТО'") & vbCrLf & tmpS)
            End If
            CheckTrueSymbols(nalog.F106, tmpS, False)
            If tmpS.Length > 0 Then
                Call set_erro(err_list, 13, UCase("в поле 'Основание платежа'") & vbCrLf & tmpS)
            End If
            CheckTrueSymbols(nalog.F107, tmpS, False)
            If tmpS.Length > 0 Then
                Call set_erro(err_list, 13, UCase("в поле 'Налоговый период'") & vbCrLf & tmpS)
            End If
            CheckTrueSymbols(nalog.F108, tmpS, False)
            If tmpS.Length > 0 Then
                Call set_erro(err_list, 13, UCase("в поле 'Номер налогового " & L_DOC & "а'") & vbCrLf & tmpS)
            End If
            CheckTrueSymbols(nalog.F109, tmpS, False)
            If tmpS.Length > 0 Then
                Call set_erro(err_list, 13, UCase("в поле 'Показатель даты " & L_DOC & "а'") & vbCrLf & tmpS)
            End If
            CheckTrueSymbols(nalog.F110, tmpS, False)
            If tmpS.Length > 0 Then
                Call set_erro(err_list, 13, UCase("в поле 'Тип платежа'") & vbCrLf & tmpS)
            End If
            CheckTrueSymbols(nalog.F22, tmpS, False)
            If tmpS.Length > 0 Then
                Call set_erro(err_list, 13, UCase("в поле 'Уникальный идентификатор начисления'") & vbCrLf & tmpS)
            End If
            ' A Spis_Plat year from 2000 up to the current year adds message 17, which says the
            ' debit date is already filled, and is critical.
            If Spis_Plat.Year > 1999 And Spis_Plat.Year <= Today.Year Then
                Call set_erro(err_list, 17)
                CheckImport = D_Err_level.D_Err_critical
            End If

            ' The full check runs only when the import checks produced no messages. It runs in
            ' import mode, so an entrepreneur's bad KPP is replaced. Its level is folded in with
            ' *= and its messages are stored in Errors.
            If err_list.Length = 0 Then
                CheckImport *= check(err_list, True)
                Errors = err_list
            End If
        Catch ex As Exception
            MessageBox.Show(MethodBase.GetCurrentMethod().ToString() & " - " & ex.Message, L_ERR, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Function
    '
    Public Function Export(ByVal idx As Short, Optional ByVal bExportToSign As Boolean = False) As String
        ' The separator comes from the export options for format idx, or is "|" when exporting for
        ' signing. Fields 1 to 11 (amount, number, date, second amount, type text, tPlat,
        ' priority, DpolT, purpose, status text, delivery method) sit where FromStrok reads them.
        Dim RAZ As String = opt.getRazd(idx)
        If bExportToSign Then RAZ = "|"
        Export = ShowCurrency(SPLAT).Trim
        Export &= RAZ & NPLAT & RAZ & Date2Text(DPLAT) & RAZ & ShowCurrency(SPLATV).Trim & RAZ & TDocStr(TDOC) & RAZ & tPlat & RAZ & _
               Priority.ToString & RAZ & Date2Text(DpolT) & RAZ & Nazn & RAZ & _
               GetFullStr(Docstat, "DOCSTAT") & RAZ & Pochta
        ' No separator is added between PutCorrAB(b) and the operation date, nor after
        ' nalog.ToStr. The positions of all later fields therefore depend on what those helpers
        ' return.
        Export &= RAZ & PutCorrAB(a, RAZ)
        Export &= PutCorrAB(b, RAZ)
        '
        Export &= Date2Text(OperDate)
        Export &= "" & RAZ & a.KPP
        Export &= "" & RAZ & b.KPP
        Export &= "" & RAZ & nalog.ToStr(RAZ, False)
        Export &= Date2Text(Spis_Plat)
        Export &= "" & RAZ & Date2Text(Post_Plat)
        Export &= "" & RAZ & nalog.F22

        ' Signatures are added only when exporting for signing. They are Base64-encoded, so their
        ' line breaks and "~" cannot split the line; FromStrok decodes them from field 38.
        If bExportToSign Then
            Export &= "" & RAZ & clsBase64.Encode(Sign)
        End If

        Export &= vbCrLf
    End Function
    '
    '
    Public Function ToDB(ByVal isImport As Boolean, Optional ByRef isADD As String = "", Optional ByVal bSelectNewID As Boolean = True) As Short
        Dim bRet As Boolean = False
        Dim sStr As String
        Dim rs As DbDataReader = Nothing
        Dim tmp_doc As G_STATUS_DOC
        Dim isBak As Boolean

        ' пришла пачка документов. как их запихнуть в базу?
        Try
            ' When Ucoddoc is set and a row with the same value exists, that row's id is taken and
            ' it is updated. When no such row exists, the id and duplicate logic below decides.
            If Len(Ucoddoc) > 0 Then
                rs = db.dbSelect("select * from platd where ucoddoc='" & Replace(Ucoddoc, "'", "''") & "'", True)
                If rs.HasRows Then
                    rs.Read()
                    Int32.TryParse(rs("IDDoc").ToString, IDPlatd)
                    rs.Close()
                    bRet = UpdateFields()
                Else
                    rs.Close()
                End If
            Else        ' 
                ' A document in a received status without Ucoddoc is logged as an error and not
                ' saved, and the method returns 0.
                Select Case Docstat
                    Case G_STATUS_DOC.GB_D_RECEIVED, G_STATUS_DOC.GB_D_RECEIVEDT, G_STATUS_DOC.GB_D_RECEIVEDTY
                        LogEvent("ОШИБКА", Uword(L_DOC) & " (" & TDOC & ") №" & NPLAT & ", сумма=" & SPLAT & ", дата: " & DPLAT & " (проведен с UCODDOC=0)")
                        Exit Function
                End Select
            End If
            If Not bRet Then          ' могли в первой записи вставить 34 поля и вернуть False
                If IDPlatd = 0 Then     ' скорее всего это по Ucoddoc
                    ' 20071220 проверим - если похожий документ уже есть в базе
                    If isDuble(rs) Then
                        ' isDuble has left the matching rows open in rs, and the first row's
                        ' status decides whether the stored document may change.
                        rs.Read()
                        Short.TryParse(rs("docstat").ToString, tmp_doc)
                        ' isADD tells an import caller what happened. "+" means a new row, "=" an
                        ' updated duplicate, and "~" a duplicate left alone because its stored
                        ' status is above 1.
                        If isImport Then
                            If tmp_doc > 1 Then
                                isADD = "~"
                            Else
                                IDPlatd = rs("IDDoc")
                                bRet = UpdateFields()
                                If bRet Then isADD = "="
                            End If
                        Else
                            ' Outside import, the duplicates are scanned for one with the same
                            ' Ucoddoc. If one is found UpdateFields runs in update mode, otherwise
                            ' a new row is inserted. Nothing is written when isBackStatus says the
                            ' stored status must be kept.
                            isBak = False
                            Do
                                If rs("Ucoddoc") = Ucoddoc Then
                                    isBak = True
                                    Exit Do
                                End If
                            Loop While rs.Read
                            If Not isBackStatus(tmp_doc) Then
                                If isBak Then
                                    bRet = UpdateFields()
                                Else
                                    bRet = UpdateFields(True, bSelectNewID)
                                End If
                            End If
                        End If
                    Else
                        bRet = UpdateFields(True, bSelectNewID)
                        If isImport And err_save.Length < 1 Then
                            isADD = "+"
                        End If
                    End If
                Else
                    ' With a known IDPlatd the row is read by id. A missing row is inserted,
                    ' unless a duplicate holds a status that must be kept. A row without Ucoddoc
                    ' is updated, or a new row is inserted when its status must be kept. A row
                    ' with the same Ucoddoc is updated when a duplicate by content exists and
                    ' inserted afresh otherwise, or always inserted afresh when its status must be
                    ' kept. A different Ucoddoc always leads to an insert.
                    rs = db.dbSelect("select * from platd where iddoc=" & IDPlatd, True)
                    If Not rs.HasRows Then
                        If isDuble(rs) Then
                            rs.Read()
                            Short.TryParse(rs("docstat").ToString, tmp_doc)
                            If Not isBackStatus(tmp_doc) Then
                                bRet = UpdateFields(True, bSelectNewID)
                            End If
                        Else
                            bRet = UpdateFields(True, bSelectNewID)
                        End If
                    Else
                        rs.Read()
                        Short.TryParse(rs("docstat").ToString, tmp_doc)

                        sStr = rs("Ucoddoc").ToString
                        If sStr.Trim.Length < 1 Then
                            If Not isBackStatus(tmp_doc) Then
                                bRet = UpdateFields()
                            Else
                                bRet = UpdateFields(True, bSelectNewID)
                            End If
                        Else
                            ' 20050307
                            If sStr = Ucoddoc Then
                                If Not isBackStatus(tmp_doc) Then
                                    isBak = Not isDuble(rs)
                                    bRet = UpdateFields(isBak)
                                Else 'Уехал в банк дубль
                                    bRet = UpdateFields(True, bSelectNewID)
                                End If
                            Else
                                bRet = UpdateFields(True, bSelectNewID)
                            End If
                        End If
                    End If
                End If
                rs.Close()
            End If
            ' After a successful save of an error-free PP document, both parties are also saved
            ' through clsCorr.ToDB.
            If bRet AndAlso getDocTypeID(TDOC) = DOCS_TYPES.DOC_PP AndAlso Errors.Trim.Length = 0 Then
                a.ToDB(False)
                b.ToDB(False)
            End If
            ' Returns 1 on success and 0 otherwise, including after an exception has been shown to
            ' the user.
            ToDB = IIf(bRet, 1, 0)

        Catch ex As Exception
            MessageBox.Show(MethodBase.GetCurrentMethod().ToString() & " - " & ex.Message, L_ERR, MessageBoxButtons.OK, MessageBoxIcon.Error)
            ToDB = 0
        End Try

    End Function
    '
    Public Function IsMeDoc() As Boolean
        With Me
            ' True when the payer is the client: the same INN, an account ClientUS recognises and
            ' the fixed BIC.
            If .a.INN = ClientUS.INN And ClientUS.FindRSCH(.a.RSCH) And .a.Bank.BIC = "045773756" Then
                IsMeDoc = True
            Else
                IsMeDoc = False
            End If
        End With

    End Function
    '
    Public Function ToMessage() As String
        Dim sTmp As String
        With Me
            ' Builds one record with fields separated by "|" and ended by "}". "}" in the purpose
            ' and the signatures becomes Chr(135), and "|" in the signatures becomes Chr(31), so
            ' those texts cannot end the record early.
            sTmp = .Nazn.Replace("}", Chr(135))
            ToMessage = .NPLAT & "|"
            ToMessage &= Date2Text(.DPLAT) & "|"
            ToMessage &= Currency2Text(.SPLAT) & "|"
            ToMessage &= Currency2Text(.SPLATV) & "|"
            ToMessage &= .TDOC & "|"
            ToMessage &= .tPlat & "|"
            ToMessage &= .Priority.ToString & "|"
            ToMessage &= Date2Text(.DpolT) & "|"
            ToMessage &= sTmp & "|"
            ' The status goes out as its number, not as the text that Export writes.
            ToMessage &= CInt(.Docstat).ToString & "|"
            ToMessage &= .Ucoddoc & "|"
            ToMessage &= .Pochta & "|"
            ToMessage &= .Splatm & "|"
            ToMessage &= Currency2Text(.Ost) & "|"
            ToMessage &= PutCorrAB(.a, "|")
            ToMessage &= PutCorrAB(.b, "|")
            ToMessage &= .Errors & "|"
            ToMessage &= CStr(.IDPlatd) & "|"
            '
            ToMessage &= .Ispolnit & "|"
            ToMessage &= Date2Text(.OperDate) & "|"
            sTmp = .Sign.Replace("}", Chr(135))
            sTmp = sTmp.Replace("|", Chr(31))
            ToMessage &= sTmp & "|"

            ToMessage &= .a.KPP & "|"
            ToMessage &= .b.KPP & "|"
            With .nalog
                ToMessage &= .ToStr("|", True) & "|"
            End With
            ' The two processing dates come in the opposite order to Export: Post_Plat first, then
            ' Spis_Plat.
            ToMessage &= Date2Text(.Post_Plat) & "|"
            ToMessage &= Date2Text(.Spis_Plat) & "|"
            ToMessage &= nalog.F22 & "|"
            '
            ToMessage &= Me.HASH & "}"
            '
        End With
        '
    End Function
    '
    '
    '
#Region "Вспомогательные процедуры"
    Private Function UpdateFields(Optional ByVal isNew As Boolean = False, Optional ByVal bSelectNewID As Boolean = True) As Boolean
        Dim av As New Generic.Dictionary(Of String, Object)
        Dim sSQL As String
        Dim rs As DbDataReader
        '
        Dim str As String
        Dim tmpPlat As Int32

        ' Collects a column/value pair for every stored field, cutting text to the widths held in
        ' this class, then inserts or updates the platd row. The WHERE clause is built first, from
        ' IDPlatd as it is now.
        Dim sWHERE As String = " where iddoc = " & IDPlatd.ToString
        err_save = ""
        av.Add("idcln", ClientUS.idClient)
        av.Add("splat", SPLAT)
        av.Add("NPlat", Right(RTrim(NPLAT), lnNPLAT))
        av.Add("DPlat", DPLAT)
        av.Add("SPlatV", SPLATV)
        av.Add("TDoc", Left(TDOC, 2))
        av.Add("TPlat", Left(tPlat, 10))
        av.Add("Priority", Priority)
        av.Add("Dpolt", DpolT)
        av.Add("Nazn", Left(Nazn, lnNazn))
        av.Add("Docstat", Left(CInt(Docstat).ToString, 10))
        av.Add("Ucoddoc", Left(Ucoddoc, 15))
        ' Pochta is stored as one lower-case letter taken from the getter's word, e.g. "э" for
        ' "электронно". A value the getter maps to " " is stored as " ".
        av.Add("Pochta", LCase(Left(Pochta, 1)))
        av.Add("Splatm", Left(Splatm, 255))
        av.Add("Ost", Ost)
        corr_upd_f(a, "a", av)
        corr_upd_f(b, "b", av)
        av.Add("Errors", Trim(Errors))
        av.Add("operdate", OperDate)
        av.Add("Ispolnit", Left(Ispolnit, 20))
        ' An empty Sign is stored as a single space.
        av.Add("signd", IIf(Len(Sign) > 0, Sign, " "))
        av.Add("f101", Left(nalog.F101, lnF101))
        av.Add("f104", Left(nalog.F104, lnF104))
        av.Add("f105", Left(nalog.F105, lnF105))
        av.Add("f106", Left(nalog.F106, lnF106))
        av.Add("f107", Left(nalog.F107, lnF107))
        av.Add("f108", Left(nalog.F108, lnF108))
        av.Add("f109", Left(nalog.F109, lnF109))
        av.Add("f110", Left(nalog.F110, lnF110))
        av.Add("post_plat", Post_Plat)
        av.Add("spis_plat", Spis_Plat)
        av.Add("f22", Left(nalog.F22, lnF22))
        av.Add("hash", Left(HASH, lnHASH))

        If isNew Then
            ' On insert a short random marker goes into docfrom. "'" and "\" are replaced with "_"
            ' because the marker is later embedded in a quoted SQL literal.
            docfrom = getTempKey(5)
            docfrom = Replace(docfrom, "'", "_")
            docfrom = Replace(docfrom, "\", "_")
            av.Add("docfrom", docfrom)

            UpdateFields = db.dbAddNew("platd", av, True)
            If UpdateFields Then
                ' The new iddoc is read back through the docfrom marker only when bSelectNewID is
                ' set; otherwise IDPlatd keeps its previous value.
                If bSelectNewID Then
                    ' 20060707 по докфром надо получить IDDoc
                    rs = db.dbSelect("select iddoc from platd where docfrom='" & docfrom & "'", True)
                    Try
                        If rs.HasRows Then
                            rs.Read()
                            Int32.TryParse(rs("IDDoc").ToString, IDPlatd)
                        End If
                        rs.Close()
                    Finally
                        If rs IsNot Nothing Then
                            rs.Dispose()
                        End If
                    End Try
                End If
            End If
        Else
            UpdateFields = db.dbUpdate("platd", av, sWHERE)
        End If
        ' DoEvents lets the window process pending messages after each save.
        System.Windows.Forms.Application.DoEvents()
    End Function
    '
    Private Function getTempKey(Optional ByVal lenght As Integer = 5) As String
        ' отсортируем секунды
        Dim mySec As Integer = System.DateTime.Now.Millisecond()
        ' расчет уникального номера в базе 
        Dim myKey As String = CType(getUnixTime(2011), String)
        ' Turns the digits of getUnixTime(2011) into characters, three digits at a time from the
        ' right. Each group plus the carry from the previous one is reduced by 254 until it is at
        ' most 254, the number of subtractions becomes the next carry, and 0 maps to a space.
        ' Collection stops once lenght - 1 characters exist or the digits run out. A character
        ' from the current millisecond is then appended and the rightmost lenght characters are
        ' kept.
        Dim Idx As Int16 = myKey.Length - 3
        Dim n3 As Int16 = 3

        Dim nnn, extra, i As Int16

        getTempKey = ""
        ' With key "100200" and 40 ms, "200" gives Chr(200) and "100" gives Chr(100), "d". The
        ' digits then run out and 40 adds "(", so the result is Chr(200) & "d(", shorter than
        ' lenght. A first group of "789" gives 789 - 3×254 = 27, so Chr(27) with a carry of 3 into
        ' the next group.
        For i = 0 To myKey.Length \ n3
            If Int16.TryParse(myKey.Substring(Idx, n3), nnn) Then
                nnn += extra
                extra = 0

                While nnn > 254
                    nnn -= 254
                    extra += 1
                End While

                getTempKey &= Chr(IIf(nnn = 0, 32, nnn))
            End If

            If getTempKey.Length >= lenght - 1 Then
                Exit For
            Else
                Idx -= 3
                If Idx < 0 Then
                    n3 += Idx
                    Idx = 0
                    If n3 < 1 Then
                        If extra > 0 Then getTempKey &= Chr(32 + extra)
                        Exit For
                    End If
                End If
            End If
        Next
        ' Milliseconds above 254 are divided by 4 (999 becomes 249), and values below 32 are
        ' raised by 33. The last character is therefore always Chr(32) or higher.
        mySec = IIf(mySec > 254, mySec \ 4, mySec)
        If mySec < 32 Then mySec += 33
        getTempKey = Right(getTempKey & Chr(mySec), lenght)

    End Function
    '
    Private Function corr_from(ByRef corr As clsCorr, ByVal liter As String, ByVal fld As DbDataReader) As Boolean
        Try
            With corr
                ' Reads one party from columns named with the suffix "a" or "b", such as inna and
                ' bica for the payer. corr_upd_f writes the same column names.
                .INN = "" & fld("inn" & liter).ToString
                .KPP = "" & fld("kpp" & liter).ToString
                .RSCH = fld("rsch" & liter).ToString
                .Name = "" & fld("name" & liter).ToString
                With .Bank
                    .BIC = fld("bic" & liter).ToString
                    .KSCH = "" & fld("ksch" & liter).ToString
                    .Name = fld("bname" & liter).ToString

                End With
            End With
            Return True
        Catch ex As Exception
            MessageBox.Show(MethodBase.GetCurrentMethod().ToString() & ex.Message, L_ERR, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function
    '
    Private Function corr_upd_f(ByRef corr As clsCorr, ByVal liter As String, ByRef d As Generic.Dictionary(Of String, Object)) As Boolean
        Dim bRet As Boolean
        Dim str As String
        With corr
            ' Adds one party's columns with the suffix liter, cutting INN to 12, KPP to 9, both
            ' accounts to 20 and BIC to 9 characters. The name is stored whole, and the bank name
            ' comes from GetBankName.
            d.Add("inn" & liter, Left(.INN, 12))
            d.Add("kpp" & liter, Left(.KPP, 9))
            d.Add("rsch" & liter, Left(.RSCH, 20))
            d.Add("name" & liter, .Name)
            With .Bank
                d.Add("bic" & liter, Left(.BIC, 9))
                d.Add("ksch" & liter, Left(.KSCH, 20))
                str = .GetBankName
                d.Add("bname" & liter, str)

            End With
        End With
    End Function
    '
    Private Function SummaCB(ByVal sum As Decimal) As String
        ' Formats with two decimals, then replaces the separator with "-". 1234.5 becomes
        ' "1234.50" and then "1234-50", because position Len - 2 is the separator.
        SummaCB = Format(sum, "###########0.00")
        Mid(SummaCB, Len(SummaCB) - 2) = "-"
    End Function
    '
    Private Function isBackStatus(ByVal status_doc As G_STATUS_DOC) As Boolean
        '
        Dim bRet As Boolean = True
        ' Compares the stored status status_doc with the incoming Docstat. True means saving would
        ' move the document back, and ToDB then leaves the stored row alone or writes a new one.
        ' Equal statuses and an incoming cancel are never blocked; a stored received or KART
        ' status blocks every other incoming status.
        If status_doc = Docstat Then
            bRet = False
        Else
            If Docstat = G_STATUS_DOC.GB_D_CANCEL Then
                bRet = False
            Else
                Dim bBufCheckCondition As Boolean = Docstat < status_doc
                Select Case status_doc
                ' A stored SENT blocks only earlier statuses other than ERR and NO_ERR. A stored
                ' NO_ERR blocks incoming statuses below the received ones except ERR. A stored
                ' SIGN blocks only an earlier NO_ERR, and any other stored status blocks nothing.
                Case G_STATUS_DOC.GB_D_RECEIVED, G_STATUS_DOC.GB_D_RECEIVEDT, G_STATUS_DOC.GB_D_RECEIVEDTY, G_STATUS_DOC.GB_D_KART
                    ' nothing
                Case G_STATUS_DOC.GB_D_SENT
                    ' bbufcheckcondition - существующий статус должен быть раньше своего
                    If bBufCheckCondition And Docstat <> G_STATUS_DOC.GB_D_ERR And Docstat <> G_STATUS_DOC.GB_D_NO_ERR Then
                        ' nothing
                    Else
                        bRet = False
                    End If
                Case G_STATUS_DOC.GB_D_NO_ERR
                    If Docstat < G_STATUS_DOC.GB_D_RECEIVED And Docstat <> G_STATUS_DOC.GB_D_ERR Then
                    Else
                        bRet = False
                    End If
                Case G_STATUS_DOC.GB_D_SIGN
                    ' если SIGN - то кроме NO_ERR быть не может
                    If bBufCheckCondition And Docstat = G_STATUS_DOC.GB_D_NO_ERR Then
                    Else
                        bRet = False
                    End If

                Case Else
                    bRet = False

                End Select
            End If
        End If
        Return bRet
    End Function
    '
    Private Function isDuble(ByRef rs As DbDataReader) As Boolean
        '
        Dim sSQL As String
        Dim bRet As Boolean = False

        ' Finds rows with the same amount, date, number, both INNs and both accounts, doubling
        ' quotes in the text values. The reader comes back open through rs, before its first row,
        ' so callers Read it and close it themselves.
        sSQL = "select * from platd where splat=" & NumSQL(SPLAT) & " and " & DateSQL(DPLAT, "dplat", True)

        rs = db.dbSelect(sSQL & " and NPLAT='" & Replace(NPLAT, "'", "''") & "' and INNA='" & Replace(a.INN, "'", "''") & "' and INNB='" & Replace(b.INN, "'", "''") & _
                                "' and RSCHA='" & Replace(a.RSCH, "'", "''") & "' and RSCHB='" & Replace(b.RSCH, "'", "''") & "'", True)

        If rs.HasRows Then
            bRet = True
        End If
        Return bRet
    End Function
    '
    Private Function checkKPP(ByVal skpp As String, Optional ByVal isIP As Boolean = False) As Boolean
        Dim iKPP As Integer = -1
        Dim tmpr As String = ""
        Dim reg_code As String = ""

        checkKPP = False
        Try
            ' After trimming, a KPP must parse as an Integer, and then one of three forms passes.
            ' Nine digits pass; so do eight digits after a leading zero ("012345678" gives
            ' 12345678 and region "01"); and "0" exactly passes when isIP is set. Letters,
            ' negative values, "000000000", more than nine digits or any exception give False.
            skpp = skpp.Trim
            If Integer.TryParse(skpp, iKPP) Then
                If iKPP = 0 Then
                    If isIP AndAlso skpp.Length > 0 Then
                        tmpr = "0"
                    End If
                Else
                    tmpr = IIf(iKPP > 0, iKPP.ToString, "")
                    If skpp.Length > 2 Then reg_code = skpp.Substring(0, 2)
                End If
            End If

            If skpp.Length > 0 AndAlso tmpr.Length > 0 Then
                Select Case tmpr.Length
                    Case 1
                        checkKPP = (skpp = "0")    '  если КПП у ИП 0 - корректно.
                    Case 9
                        checkKPP = True
                    Case 8
                        If Integer.Parse(reg_code) < 10 Then checkKPP = True
                End Select
            End If

        Catch ex As Exception

        End Try
       
    End Function
#End Region
    '
#Region "ЭЦП при работе на клиенте"
    Friend Shared Function DoSign(ByVal tmpObj As clsPlatd, Optional ByRef pKey As clsKey = Nothing, Optional ByVal frm As frmPlatDoc = Nothing) As Boolean
        Dim fsg As frmSign
        Dim sTmp() As String

        ' Only payment orders ("П" after trimming) can be signed. While the capped count is below
        ' MAX_SIGN_DOC, a key is taken from pKey or chosen in frmSign. pKey is ByRef, so the
        ' chosen key goes back to the caller and can be passed in again to skip the dialog.
        If tmpObj.TDOC.Trim <> "П" Then
            MessageBox.Show("Подписать можно только платёжное поручение!", "Тип документа", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If
        Dim key As clsKey = Nothing
        If Not IsNothing(pKey) Then key = pKey
        If tmpObj.GetSignCount < ClientUS.MAX_SIGN_DOC Then
            If IsNothing(key) Then
                fsg = New frmSign
                With fsg
                    .GetKey4AddSign(tmpObj.Sign)
                    key = .SelectedKey
                    pKey = key
                End With
            End If
            If Not key Is Nothing Then
                ' A signer's key from the base holds its public part only: the pair is read from the key media.
                If Not key.KeysInited Then
                    If Not InitSignClient(ClientUS.idClient, key.idSign) Then Return False
                    key = Keys.Item(ClientUS.idClient, key.idSign) : pKey = key
                End If
                ' After a successful signature the errors are cleared and an ERR status returns to
                ' saved. If this signature completes the set and the option to add the client
                ' signature afterwards is on, the client signature is added at once and the status
                ' becomes SIGN. A failure there is only shown to the user; the method still
                ' returns True.
                If tmpObj.SignAdd(key) Then
                    GenerateEvent("ЭПДОК", Uword(L_DOC) & " №" & tmpObj.NPLAT & " от " & tmpObj.DPLAT & _
                        " на сумму=" & Trim(ShowCurrency(tmpObj.SPLAT, Len("### ### ### ##0.00"))).Replace(",", ".") & " " & L_PODP & "ан ЭЦП id=" & key.OwnerGetKEYID(True))
                    tmpObj.Errors = ""
                    If tmpObj.Docstat = G_STATUS_DOC.GB_D_ERR Then tmpObj.Docstat = G_STATUS_DOC.GB_D_SAVE  '20081104                    

                    ' 20160805
                    If tmpObj.GetSignCount = ClientUS.MAX_SIGN_DOC AndAlso opt.AddEPAfterEPDop Then
                        If SignEPClient(tmpObj) Then
                            GenerateEvent("ЭПДОК", Uword(L_DOC) & " №" & tmpObj.NPLAT & " от " & tmpObj.DPLAT & _
                                " на сумму=" & Trim(ShowCurrency(tmpObj.SPLAT, Len("### ### ### ##0.00"))).Replace(",", ".") & " " & L_PODP & "ан ЭП клиента")
                            tmpObj.Docstat = G_STATUS_DOC.GB_D_SIGN
                        Else
                            MessageBox.Show("Ошибка подписывания документа при помощи ЭП клиента", "Ошибка подписи", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        End If
                        If Not IsNothing(frm) Then
                            frm.SaveAndExit()
                        End If
                    End If

                    ' The form is saved and closed when the set is complete or the options ask to
                    ' close after signing; otherwise it stays open for the next signature, with OK
                    ' enabled.
                    If tmpObj.GetSignCount = ClientUS.MAX_SIGN_DOC Or opt.DocExitSignDoc Then
                        If Not IsNothing(frm) Then
                            frm.SaveAndExit()
                        End If
                    Else
                        If Not IsNothing(frm) Then
                            With frm
                                .f_show(False)
                                .cmdOK.Enabled = True
                                .cmdCancel.Text = "Отмена"
                            End With
                        End If
                    End If
                Else
                    Return False
                End If
            Else
                ' Reached when no key was selected; the message reports how many signatures exist
                ' and how many the bank requires.
                sTmp = {"Недостаточно ", tmpObj.GetSignCount, " " & L_PODP & "ей под " & L_DOC & "ом!" & vbCrLf & _
                  "Для отправки в " & L_BANK & " необходимо " & L_PODP & "ей " & ClientUS.MAX_SIGN_DOC & _
                  "." & vbCrLf & vbCrLf & "Пожалуйста, поставьте недостающие " & L_PODP & "и."}
                MessageBox.Show(String.Concat(sTmp), "Не готов для передачи в " & L_BANK & "", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                If Not IsNothing(frm) Then frm.cmdOK.Enabled = True
                Return False
            End If
        Else
            ' можно закрыть таким документ
            tmpObj.Errors = ""
            ' With the set already complete, only the client signature is added. Success sets
            ' status SIGN and saves the form; failure returns False, with the errors already
            ' cleared.
            If SignEPClient(tmpObj) Then
                GenerateEvent("ЭПДОК", Uword(L_DOC) & " №" & tmpObj.NPLAT & " от " & tmpObj.DPLAT & _
                    " на сумму=" & Trim(ShowCurrency(tmpObj.SPLAT, Len("### ### ### ##0.00"))).Replace(",", ".") & " " & L_PODP & "ан ЭП клиента")
                tmpObj.Docstat = G_STATUS_DOC.GB_D_SIGN
            Else
                Return False
            End If
            If Not IsNothing(frm) Then
                frm.SaveAndExit()
            End If
        End If
        Return True
    End Function
    '
    Public Shared Function DoDeSign(ByVal tmpObj As clsPlatd, Optional ByRef pKey As clsKey = Nothing, Optional ByVal frm As frmPlatDoc = Nothing) As Boolean
        Dim fsg As frmSign
        If tmpObj.TDOC.Trim <> "П" Then
            MessageBox.Show("Снять подпись можно только у платёжного поручения!", "Тип документа", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If
        Dim key As clsKey = Nothing
        If Not IsNothing(pKey) Then key = pKey
        '--------------------------------------------------------------
        If Not (tmpObj.Docstat >= G_STATUS_DOC.GB_D_RECEIVED Or tmpObj.Docstat = G_STATUS_DOC.GB_D_NO_ERR Or tmpObj.Docstat = G_STATUS_DOC.GB_D_CANCEL) Then
            If tmpObj.Docstat = G_STATUS_DOC.GB_D_SIGN AndAlso tmpObj.GetSignCount = ClientUS.MAX_SIGN_DOC Then
                ' удалять эп клиента
                If DeSignEPClient(tmpObj) Then
                    GenerateEvent("ЭПДОК", "Удалена ЭП клиента - " & L_DOC & " №" & tmpObj.NPLAT & " от " & tmpObj.DPLAT & _
                        " на сумму=" & ShowCurrency(tmpObj.SPLAT, Len("### ### ### ##0.00")).Trim.Replace(",", "."))

                    tmpObj.Docstat = G_STATUS_DOC.GB_D_SAVE

                    ' 20160808 
                    ' возможно документ незавершен - удалена ЭП клиента
                    If tmpObj.GetSignCount > 0 AndAlso opt.AddEPAfterEPDop Then
                        ' форму не покидаем - снимаются остальные подписи
                    Else
                        If Not IsNothing(frm) Then
                            ' 20160808 - проверим - а можно ли его покинуть?
                            If opt.DocExitSignDoc Then
                                frm.SaveAndExit()
                            Else
                                frm.f_show(False)
                            End If
                        End If
                        Return True
                    End If
                Else
                    Return False
                End If

            End If
            ' Ordinary signatures are removed one key at a time, with the key taken from pKey or
            ' chosen in frmSign. Success clears the errors and resets the status to saved.
            If tmpObj.GetSignCount > 0 Then
                If IsNothing(key) Then
                    fsg = New frmSign
                    With fsg
                        .GetKey4DelSign(tmpObj.Sign)
                        key = .SelectedKey
                        pKey = key
                    End With
                End If
                If Not key Is Nothing Then
                    If tmpObj.SignDel(key) Then
                        GenerateEvent("ЭПДОК", "Удалена ЭЦП id=" & key.OwnerGetKEYID(True) & " - " & L_DOC & " №" & tmpObj.NPLAT & " от " & tmpObj.DPLAT & _
                            " на сумму=" & ShowCurrency(tmpObj.SPLAT, Len("### ### ### ##0.00")).Trim.Replace(",", "."))
                        tmpObj.Errors = ""
                        tmpObj.Docstat = G_STATUS_DOC.GB_D_SAVE
                        ' 
                        If Not IsNothing(frm) Then
                            frm.cmdOK.Enabled = True
                            frm.cmdCancel.Text = "Отмена"
                            If opt.DocExitSignDoc Then
                                frm.SaveAndExit()
                            Else
                                frm.f_show(False)
                            End If
                        End If
                        DoDeSign = True
                    Else
                        DoDeSign = False
                    End If
                Else
                    DoDeSign = False
                End If
                '
            Else
                DoDeSign = False
            End If
            '
        Else
            DoDeSign = False
        End If
    End Function
    '
    Friend Shared Function SignEPClient(ByVal tmpObj As clsPlatd) As Boolean
        ' подписываем   ЭП клиента
        Dim bRet As Boolean = False

        Dim key As clsKey
        If tmpObj.TDOC.Trim <> "П" Then
            MessageBox.Show("Подписать можно только платёжное поручение!", "Тип документа", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        ' The client key comes from InitKeysClient. If none is returned, or it is not initialised,
        ' nothing is signed and the result is False.
        key = InitKeysClient(ClientUS.idClient, True)
        If key Is Nothing Then
            Return False
        Else
            If key.KeysInited Then
                bRet = tmpObj.SignAdd(key)
                Return bRet     ' ЭП клиента подписали - 
            Else
                Return False
            End If
        End If
    End Function
    '
    Friend Shared Function DeSignEPClient(ByVal tmpObj As clsPlatd) As Boolean
        '
        Dim bRet As Boolean = False
        Dim key As clsKey

        If tmpObj.TDOC.Trim <> "П" Then
            MessageBox.Show("Снять подпись можно только у платёжного поручения!", "Тип документа", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        ' Removes the client signature through SignDel with the key InitKeysClient returns, so
        ' every entry carrying that key's id is dropped.
        key = InitKeysClient(ClientUS.idClient, True)
        If key Is Nothing Then
            Return False
        Else
            If key.KeysInited Then
                bRet = tmpObj.SignDel(key)
                Return bRet     ' ЭП клиента снята
            Else
                Return False
            End If

        End If
    End Function
#End Region
End Class
