''' <summary>
''' Holds one signing key for a client along with its owner description strings, and gets key dates,
''' key id, display name and client id by slicing those strings. Setting either owner property
''' reparses the date after its last ':' into a start date and an end date 366 days later.
''' Private-owner dates and public-owner dates are kept in separate field pairs. clsKeysCollection
''' loads such keys from the usersign table for the current client. It also filters keys against a
''' signature text whose CRLF-separated entries begin with a key id before '~'.
''' </summary>
Public Class clsKey
    Private mPRIVATE_KEY As String = "", mOwnerPRI As String = ""
    Private mPUBLIC_KEY As String = "", mOwnerPUB As String = ""
    Private mIDClient As Integer = 0, mIDSIGN As Integer = 0
    ''' <summary>
    ''' Written only by SetResult, which filters the value, and by _Erase.
    ''' </summary>
    Private mReadKeyResult As G_KEYS_READ_RESULT
    ''' <summary>
    ''' The B pair below holds the public-owner dates and this pair holds the private-owner ones.
    ''' All four start at the same placeholder date, and setDateKeysFromOwner restores it before
    ''' parsing.
    ''' </summary>
    Private mKeyDateStart As Date = #1/1/1000#, mKeyDateEnd As Date = #1/1/1000#
    Private mKeyDateStartB As Date = #1/1/1000#, mKeyDateEndB As Date = #1/1/1000#
    Private mSignature As String = "", mIDkey As String = ""
    Private mCryptKey As Boolean = False

    Public Property PUBLIC_KEY() As String
        Get
            PUBLIC_KEY = mPUBLIC_KEY
        End Get
        Set(ByVal Value As String)
            ' Empty values are ignored, so a key cannot be blanked through this setter; only
            ' _Erase clears it.
            If Len(Value) > 0 Then
                mPUBLIC_KEY = Value
            End If
        End Set
    End Property
    Public Property PRIVATE_KEY() As String
        Get
            PRIVATE_KEY = mPRIVATE_KEY
        End Get
        Set(ByVal Value As String)
            If Len(Value) > 0 Then
                mPRIVATE_KEY = Value
            End If
        End Set
    End Property
    Public Property idClient() As Integer
        Get
            idClient = mIDClient
        End Get
        Set(ByVal value As Integer)
            mIDClient = value
        End Set
    End Property
    Public Property idKey() As String
        Get
            idKey = mIDkey
        End Get
        Set(ByVal value As String)
            mIDkey = value
        End Set
    End Property
    Public ReadOnly Property KeysInited() As Boolean
        Get
            KeysInited = (Len(mPUBLIC_KEY) > 0) And (Len(mPRIVATE_KEY) > 0)
        End Get
    End Property
    Public Property OwnerPUBLIC_KEY() As String
        Get
            OwnerPUBLIC_KEY = mOwnerPUB
        End Get
        Set(ByVal Value As String)
            If Len(Value) > 0 Then
                mOwnerPUB = Value
                ' Fills the B (public-owner) date pair from this text.
                setDateKeysFromOwner(Value, False)
            End If
        End Set
    End Property
    Public Property OwnerPRIVATE_KEY() As String
        Get
            OwnerPRIVATE_KEY = mOwnerPRI
        End Get
        Set(ByVal Value As String)
            If Len(Value) > 0 Then
                mOwnerPRI = Value
                setDateKeysFromOwner(Value, True)
            End If
        End Set
    End Property
    Public Property idSign() As Integer
        Get
            idSign = mIDSIGN
        End Get
        Set(ByVal value As Integer)
            mIDSIGN = value
        End Set
    End Property
    Public Function ReadResult() As G_KEYS_READ_RESULT
        ReadResult = mReadKeyResult
    End Function
    Public Function SetResult(ByVal result As G_KEYS_READ_RESULT, Optional ByVal isCrypt As Boolean = False) As Boolean
        mCryptKey = isCrypt
        ' Values from G_KEYS_READ_OK upward and values below G_KEYS_READ_CRYPTOAPI_ERR are stored.
        ' Anything in between is rejected and the previous result is kept, while the crypt flag
        ' above is updated either way.
        If result >= G_KEYS_READ_RESULT.G_KEYS_READ_OK Or result < G_KEYS_READ_RESULT.G_KEYS_READ_CRYPTOAPI_ERR Then
            mReadKeyResult = result
            SetResult = True
        Else
            SetResult = False
        End If
    End Function
    Public Function IsKeyCrypt() As Boolean
        IsKeyCrypt = mCryptKey
    End Function
    Public Function IsKeyActive() As Boolean
        IsKeyActive = False
        ' A key with no private owner text is never active. Otherwise it is active only while
        ' today is strictly before the end date; on the end day the difference is 0, so the result
        ' is False.
        If mOwnerPRI.Length = 0 Then Exit Function
        IsKeyActive = DateDiff(DateInterval.Day, mKeyDateEnd, Today) < 0
    End Function
    ''' <summary>
    ''' isPrivate picks the private-owner pair; False picks the public-owner (B) pair.
    ''' </summary>
    Public Function KeyDate(Optional ByVal isPrivate As Boolean = True) As Date
        KeyDate = IIf(isPrivate, mKeyDateStart, mKeyDateStartB)
    End Function
    Public Function KeyDateEnd(Optional ByVal isPrivate As Boolean = True) As Date
        KeyDateEnd = IIf(isPrivate, mKeyDateEnd, mKeyDateEndB)
    End Function
    Public Function OwnerGetFIO(Optional ByVal isPrivate As Boolean = False) As String
        Dim pos1 As Integer, pos2 As Integer
        OwnerGetFIO = ""
        ' Returns the text between the first ':' and the first ','. For example, 'K... id=7: Name,
        ' rest' gives ' Name' with its leading space kept. It returns empty when either character
        ' is missing.
        pos1 = InStr(IIf(isPrivate, mOwnerPRI, mOwnerPUB), ":") + 1
        If pos1 > 1 Then
            pos2 = InStr(IIf(isPrivate, mOwnerPRI, mOwnerPUB), ",")
            If pos2 > 0 Then OwnerGetFIO = Mid(IIf(isPrivate, mOwnerPRI, mOwnerPUB), pos1, pos2 - pos1)
        End If
    End Function
    Public Function GetFIOandDate(Optional ByVal isPrivate As Boolean = False) As String
        Dim spos As Integer
        GetFIOandDate = ""
        spos = InStr(IIf(isPrivate, mOwnerPRI, mOwnerPUB), ":") + 1
        If spos > 1 Then GetFIOandDate = Mid(IIf(isPrivate, mOwnerPRI, mOwnerPUB), spos)
    End Function
    Public Function OwnerGetKEYID(Optional ByVal isPrivate As Boolean = False) As String
        ' The key id is the 8 characters starting at position 2, skipping the first character.
        ' Shorter owner text yields fewer characters.
        OwnerGetKEYID = Mid(IIf(isPrivate, mOwnerPRI, mOwnerPUB), 2, 8)
    End Function
    Public Function OwnerGetKEYDate(Optional ByVal isPrivate As Boolean = True) As String
        OwnerGetKEYDate = IIf(isPrivate, mKeyDateStart.ToShortDateString, mKeyDateStartB.ToShortDateString)
    End Function
    Public Function OwnerGetKEYIdCln(Optional ByVal isPrivate As Boolean = False) As Integer
        Dim spos As Integer, epos As Integer, strbuf As String

        OwnerGetKEYIdCln = -1
        ' Searching from position 2, takes the trimmed text between the first '=' and the first
        ' ':'. For example, 'Kabc id=42: Name' yields '42' and returns 42. Non-numeric text
        ' returns -1. Numeric text that is not an integer, such as '1.5', returns 0, because
        ' TryParse writes 0 on failure.
        spos = InStr(2, IIf(isPrivate, mOwnerPRI, mOwnerPUB), "=") + 1
        If spos > 1 Then
            epos = InStr(IIf(isPrivate, mOwnerPRI, mOwnerPUB), ":")
            If epos > 0 Then
                strbuf = Trim(Mid(IIf(isPrivate, mOwnerPRI, mOwnerPUB), spos, epos - spos))
                ' Private owner text holds a second '=' inside that piece, and only the part after
                ' it is parsed.
                If isPrivate Then
                    spos = InStr(2, strbuf, "=")
                    If spos > 1 Then
                        strbuf = Mid(strbuf, spos + 1)
                    End If
                End If
                If IsNumeric(strbuf) Then
                    Integer.TryParse(strbuf, OwnerGetKEYIdCln)
                End If
            End If
        End If
    End Function
    Public Function SetSignature(ByVal val As String) As Boolean
        mSignature = val
        Return True
    End Function
    Public Function HexSignature() As String
        ' Returns the stored text as given; no hex conversion happens here.
        If mSignature.Length > 0 Then
            Return mSignature
        Else
            Return ""
        End If
    End Function
    Public Sub NewKey()
        ' Only the private-owner pair is set; the public pair keeps what its owner text gave it.
        mKeyDateStart = Now()
        mKeyDateEnd = mKeyDateStart.AddDays(366)
    End Sub
    ''' <summary>
    ''' Clears key material, owner text, signature and key id, and marks the read result as
    ''' user-cancelled. Dates, client id, sign id and the crypt flag keep their values.
    ''' </summary>
    Public Sub _Erase()
        mPRIVATE_KEY = ""
        mPUBLIC_KEY = ""
        mOwnerPRI = ""
        mOwnerPUB = ""
        mSignature = ""
        mIDkey = ""

        mReadKeyResult = G_KEYS_READ_RESULT.G_KEYS_READ_USER_CANCEL
    End Sub
    '---------------------------------------------------------------------------------------
    ' Method   : setDateKeysFromOwner
    ' DateTime : 03.11.2014 11:23
    ' Purpose  : Из OwnerStr получаем даты ключей  (_PUB false)
    '---------------------------------------------------------------------------------------
    '
    Private Sub setDateKeysFromOwner(ByRef owner As String, ByVal isPrivate As Boolean)
        ' Dates are reset first, so owner text without a readable date leaves the placeholder
        ' rather than the dates of a previous owner.
        If isPrivate Then
            mKeyDateStart = #1/1/1000#
            mKeyDateEnd = #1/1/1000#
        Else
            mKeyDateStartB = #1/1/1000#
            mKeyDateEndB = #1/1/1000#
        End If
        ' The date is the first space-delimited word after the last ':'. A date that is the final
        ' word, with no space after it, is not read, because the space index must be above 0.
        Dim nDot As Integer = owner.LastIndexOfAny(":")
        If nDot >= 0 Then
            Dim str As String = owner.Substring(nDot + 1).Trim()
            nDot = str.IndexOf(" ")
            If nDot > 0 Then
                str = str.Substring(0, nDot)
                ' IsDate and the implicit string-to-Date conversion follow the current culture.
                If IsDate(str) Then
                    If isPrivate Then
                        mKeyDateStart = str
                        mKeyDateEnd = mKeyDateStart.AddDays(366)
                    Else
                        mKeyDateStartB = str
                        mKeyDateEndB = mKeyDateStartB.AddDays(366)
                    End If
                End If
            End If
        End If
    End Sub
End Class

Public Class clsKeysCollection
    Inherits Collections.ObjectModel.Collection(Of clsKey)

    ''' <summary>
    ''' Appends, without clearing, one key per usersign row of the current client that has a
    ''' non-empty public key, in id_sign order. Calling it twice on one collection adds every key
    ''' twice.
    ''' </summary>
    Public Sub GetKeysDB()
        Dim key As clsKey, sOwner As String, sKey As String, s As String
        Dim rs As Common.DbDataReader = db.dbSelect("select * from usersign where sign_pub>'' and idcln=" & ClientUS.idClient & _
                                                    " order by id_sign", True)
        If rs.HasRows Then
            While rs.Read
                sKey = "" & rs("sign_pub")
                If sKey.Trim.Length > 0 Then
                    sOwner = "" & rs("sign_owner")
                    key = New clsKey
                    key.PUBLIC_KEY = sKey
                    ' The owner text must be set before OwnerGetKEYID, which slices it; setting it
                    ' also fills the public-owner dates.
                    key.OwnerPUBLIC_KEY = sOwner
                    s = key.OwnerGetKEYID()
                    key.idKey = s
                    key.idSign = rs("id_sign")
                    Me.Add(key)
                End If
            End While
        End If
        rs.Close()
        rs = Nothing
    End Sub

    ''' <summary>
    ''' Builds a fresh collection on each call, so results never accumulate across calls.
    ''' </summary>
    Public Shared Function GetKeys() As clsKeysCollection
        Dim res As New clsKeysCollection
        res.GetKeysDB()
        Return res
    End Function
    ''' <summary>
    ''' Keeps the client's keys whose id is not among the entry ids of sSign.
    ''' </summary>
    Public shared Function GetKeys4AddSign(byval sSign as string) as clsKeysCollection
        dim mKeys as clsKeysCollection = GetKeys()
        Dim res As New clsKeysCollection
        dim s as string, key as clsKey
        for each key in mKeys
            s = key.OwnerGetKEYID()
            if not IsInSign(sSign, s) then res.Add(key)
        next
        return res
    End function
    ''' <summary>
    ''' For each CRLF entry of sSign, finds the current client's usersign row whose sign_keyid
    ''' equals the entry's first '~' field. Only the first matching row is used, entries without a
    ''' row are skipped, and the output follows sSign order. These keys carry owner text and id but
    ''' no key material.
    ''' </summary>
    Public Shared Function GetKey4DelSign(ByVal sSign As String) As clsKeysCollection
        Dim key As clsKey, sOwner As String, sKey As String
        Dim res As New clsKeysCollection, pos As Integer = 0
        Dim rs As Common.DbDataReader
        If Len(sSign) > 0 Then
            Dim s As String = modString.Substr(sSign, vbCrLf, pos)
            Do While Len(s) > 0
                Dim Buf As String = modString.Substr(s, "~", 0)
                ' Single quotes are doubled so the id stays inside the SQL string literal.
                rs = db.dbSelect("select sign_owner, id_sign, sign_keyid from usersign where sign_keyid='" & _
                        Replace(Buf, "'", "''") & _
                        "' and idcln=" & ClientUS.idClient, True)
                If rs.HasRows Then
                    rs.Read()
                    sOwner = "" & rs("sign_owner")
                    sKey = rs("sign_keyid")
                    key = New clsKey
                    key.OwnerPUBLIC_KEY = sOwner
                    key.idKey = sKey
                    res.Add(key)
                End If
                rs.Close()
                pos += 1
                s = modString.Substr(sSign, vbCrLf, pos)
            Loop
        End If
        rs = Nothing

        Return res
    End Function

    ''' <summary>
    ''' Returns True when any entry's first '~' field equals sIDKey. Otherwise it falls through to
    ''' the default False, including when sSign is empty. Scanning stops at the first piece of zero
    ''' length.
    ''' </summary>
    Public Shared Function IsInSign(sSign As String, sIDKey As String) As Boolean
        Dim sKey As String, idx As Int16 = 0
        If Len(sSign) > 0 Then
            sKey = modString.SubStr(sSign, vbCrLf, idx)
            Do While Len(sKey) > 0
                If sIDKey = modString.SubStr(sKey, "~", 0) Then
                    Return True
                End If
                idx += 1
                sKey = modString.SubStr(sSign, vbCrLf, idx)
            Loop
        End If
    End Function
    ''' <summary>
    ''' Set difference by idKey: keeps keys of mKeys1 whose idKey is absent from mKeys2, in mKeys1
    ''' order, and keeps duplicates within mKeys1. The nested loops cost one pass of mKeys2 for each
    ''' key.
    ''' </summary>
    Public Shared Function GetMinus(ByVal mKeys1 As clsKeysCollection, ByVal mKeys2 As clsKeysCollection) As clsKeysCollection
        Dim mFind As Boolean = False, res As New clsKeysCollection
        For Each key1 As clsKey In mKeys1
            mFind = False
            For Each key2 As clsKey In mKeys2
                If key2.idKey = key1.idKey Then
                    mFind = True
                    Exit For
                End If
            Next
            If Not mFind Then res.Add(key1)
        Next
        Return res
    End Function
End Class
