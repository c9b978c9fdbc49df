' Wraps a native key library, ClientKey.DLL, to read RSA key files, encrypt and decrypt byte
' buffers, sign and verify strings, and print key fingerprints. It also finds key files on disk
' and keeps them in the shared keys cache. Callers get a clsKey through InitKeysClient or
' InitSign, which run ReadKeysFromDisk and then ReadKey for the public and private files. The
' buffer and sign functions then copy that clsKey's key strings to unmanaged memory and call the
' library. Most native calls get their output lengths through a pinned var_block: the code adds
' Marshal.OffsetOf of one field to the pinned base address and passes the result as an int pointer
' that the library writes into.
Imports System.Text
Imports System.Runtime.InteropServices
Imports System.IO

Module modKey

    ''' <summary>
    ''' Status codes returned by the library functions. The callers here test only for 0 (success)
    ''' and, in ReadKey, for G_CRYPT_SIGN_NOT_OK, which on a private-key read marks the key as
    ''' private-key-not-found.
    ''' </summary>
    Public Const G_CRYPT_SUCCESS As Short = 0
    Public Const G_CRYPT_FAILURE As Short = 1
    Public Const G_CRYPT_SIGN_NOT_OK As Short = 2
    Public Const G_CRYPT_CONTEXT_NOT_OK As Short = 3
    Public Const G_CRYPT_KEY_SIGN_NOT_OK As Short = 4
    Public Const G_CRYPT_KEY_SECRET_NOT_OK As Short = 5
    Public Const G_CRYPT_DEST_OPEN_NOT_OK As Short = 6
    Public Const G_CRYPT_DEST_WRITE_NOT_OK As Short = 7
    Public Const G_CRYPT_SOURCE_OPEN_NOT_OK As Short = 8
    Public Const G_CRYPT_OWNER_NOT_OK As Short = 9
    Public Const G_CRYPT_SOURCE_TOO_SMALL As Short = 10
    Public Const G_CRYPT_KEYS_NOT_READ As Short = 100

    ''' <summary>
    ''' VB array bounds are inclusive, so ReDim buf(G_CRYPT_MAX_BUFFER) gives 1025 bytes; ReadKey
    ''' and GetKeySignFromFile hand buffers of that size to the library without passing the size.
    ''' </summary>
    Public Const G_CRYPT_MAX_BUFFER As Short = 1024 'максимальный размер буфера - для ключа, подписи

    Public Const G_CRYPT_MAX_OWNER As Short = 255 'максимальный размер буфера для информации о владельце ключа
    Public Const G_CRYPT_MAX_SIGNATURA As Short = 255 'максимальный размер буфера для данных, передаваемых при вызове функции
    Public Const G_CRYPT_MAX_SIGN As Short = 255 'максимальный размер буфера для подписи

    ''' <summary>
    ''' ReadKey sends K_PUBLIC and K_PUB_SIGN to ReadPublicKey and the other two values to
    ''' ReadPrivateKey; ReadKeysFromDisk picks the _SIGN values when it reads document-signing keys.
    ''' </summary>
    Public Enum KEY_TYPE As Short
        K_PUBLIC = 0 'open
        K_PRIVATE = 1 'private
        K_PUB_SIGN = 2 'open sign
        K_PRI_SIGN = 3 'private sign
    End Enum

    ''' <summary>
    ''' Every argument is a raw pointer: the file name as an ANSI string, the key and owner buffers,
    ''' and LenKey, LenOwner and id as pointers to 32-bit ints that the library fills; ReadKey
    ''' points them into a pinned var_block.
    ''' </summary>
    Public Declare Function ReadPublicKey Lib "ClientKey.DLL" _
                             (ByVal FileSource As IntPtr, ByVal BufferKey As IntPtr, ByVal LenKey As IntPtr, _
                             ByVal OwnerBuff As IntPtr, ByVal LenOwner As IntPtr, ByVal id As IntPtr) As Integer

    Public Declare Function ReadPrivateKey Lib "ClientKey.DLL" _
                             (ByVal FileSource As IntPtr, ByVal BufferKey As IntPtr, ByVal LenKey As IntPtr, _
                             ByVal OwnerBuff As IntPtr, ByVal LenOwner As IntPtr, ByVal id As IntPtr) As Integer

    ''' <summary>
    ''' The _b buffer variants take the source pointer and its byte count, a destination pointer,
    ''' and a pointer to an int that receives the output length, then both key strings with their
    ''' lengths and an owner string; no destination capacity is passed, so callers size the
    ''' destination generously.
    ''' </summary>
    Public Declare Function CodeRsaBuf_b Lib "ClientKey.DLL" Alias "CodeRsaBuf_b" (ByVal BuffSource As IntPtr, ByVal LenBuffSource As Integer, ByVal BuffDest As IntPtr, ByVal LenBuffDest As IntPtr, _
                                     ByVal BufferKeyPrivate As IntPtr, ByVal LenKeyPrivate As Integer, ByVal BufferKeyPublic As IntPtr, ByVal LenKeyPublic As Integer, _
                                     ByVal OwnerBuff As IntPtr) As Integer

    Public Declare Function DecodeRsaBuf_b Lib "ClientKey.DLL" Alias "DecodeRsaBuf_b" (ByVal BuffSource As IntPtr, ByVal LenBuffSource As Integer, ByVal BuffDest As IntPtr, ByVal LenBuffDest As IntPtr, _
                                     ByVal BufferKeyPrivate As IntPtr, ByVal LenKeyPrivate As Integer, ByVal BufferKeyPublic As IntPtr, ByVal LenKeyPublic As Integer, _
                                     ByVal OwnerBuff As IntPtr) As Integer

    Public Declare Function CodeRsaBuf Lib "ClientKey.DLL" _
                             (ByVal FileSource As IntPtr, ByVal BufferKeyPrivate As IntPtr, ByVal LenKeyPrivate As IntPtr, _
                             ByVal BufferKeyPublic As IntPtr, ByVal LenKeyPublic As IntPtr, ByVal FileCode As IntPtr, ByVal OwnerPublic As IntPtr) As Integer

    ''' <summary>
    ''' A Declare without Ansi or Unicode marshals its String arguments as ANSI, and the ByRef
    ''' Integer arguments go as pointers the library can write.
    ''' </summary>
    Public Declare Function CodeRsa Lib "ClientKey.DLL" _
                             (ByVal FileSource As String, ByVal SecretKey As String, ByVal PublicKey As String, _
                             ByVal FileCode As String, ByVal OwnerBuff As String, ByRef LenOwner As Integer, ByRef id As Integer) As Integer

    Public Declare Function DecodeRsa Lib "ClientKey.DLL" _
                             (ByVal FileSource As String, ByVal SecretKey As String, ByVal PublicKey As String, _
                             ByVal FileCode As String, ByVal OwnerBuff As String, ByRef LenOwner As Integer, ByRef id As Integer) As Integer

    Public Declare Function DecodeRsaBuf Lib "ClientKey.DLL" _
                             (ByVal FileSource As String, ByVal BufferKeyPrivate As String, ByVal LenKeyPrivate As Integer, ByVal BufferKeyPublic As String, ByVal LenKeyPublic As Integer, ByVal FileCode As String, ByVal OwnerPrivate As String) As Integer

    ''' <summary>
    ''' GetKeySignFromFile uses PrintKeyToFile to read a key file and get its fingerprint, owner
    ''' text, owner length and id; GetKeySignFromBuff uses PrintKeyFromBuff to get the fingerprint
    ''' of key text held in memory.
    ''' </summary>
    Public Declare Function PrintKeyToFile Lib "ClientKey.DLL" _
                             (ByVal FileSource As IntPtr, ByVal BufferKey As IntPtr, ByVal OwnerBuff As IntPtr, ByVal LenOwner As IntPtr, ByVal id As IntPtr) As Integer
    Public Declare Function PrintKeyFromBuff Lib "ClientKey.DLL" _
                             (ByVal BufferKeyPublic As IntPtr, ByVal BufferKey As IntPtr) As Integer

    ''' <summary>
    ''' SignRsaBuf follows the pointer style of the _b functions; DesignRsaBuf takes managed Byte()
    ''' arrays, which the marshaler passes as pointers to their contents for the length of the call.
    ''' </summary>
    Public Declare Function SignRsaBuf Lib "ClientKey.DLL" _
                             (ByVal BuffSource As IntPtr, ByVal LenBuffSource As Integer, ByVal BuffDest As IntPtr, ByVal LenBuffDest As IntPtr, _
                             ByVal BufferKeyPrivate As IntPtr, ByVal LenKeyPrivate As Integer) As Integer

    Public Declare Function DesignRsaBuf Lib "ClientKey.DLL" _
                             (ByVal BuffSource As Byte(), ByVal LenBuffSource As Integer, ByVal buffSign As Byte(), ByVal LenBuffSign As Integer, _
                             ByVal BufferKeyPublic As Byte(), ByVal LenKeyPublic As Integer) As Integer

    ''' <summary>
    ''' Holds the out-parameters the library writes. With Sequential layout, Pack 1 and seven U4
    ''' fields, the offsets are LenKey 0, LenKeyP 4, LenSource 8, LenDest 12, LenOwner 16, idClient
    ''' 20, idKey 24. The type must stay blittable, because GCHandle.Alloc with Pinned throws
    ''' otherwise, and callers locate fields by name through Marshal.OffsetOf.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Class var_block
        <MarshalAs(UnmanagedType.U4)> Public LenKey As Integer 'for key
        <MarshalAs(UnmanagedType.U4)> Public LenKeyP As Integer
        <MarshalAs(UnmanagedType.U4)> Public LenSource As Integer 'for crypt - decrypt
        <MarshalAs(UnmanagedType.U4)> Public LenDest As Integer
        <MarshalAs(UnmanagedType.U4)> Public LenOwner As Integer
        <MarshalAs(UnmanagedType.U4)> Public idClient As Integer
        <MarshalAs(UnmanagedType.U4)> Public idKey As Integer
    End Class

    ''' <summary>
    ''' Reads one key file into key: PUBLIC_KEY and OwnerPUBLIC_KEY for public types, PRIVATE_KEY
    ''' and OwnerPRIVATE_KEY for private types. It returns True only when the library returns 0 and
    ''' both the owner length and the key length are above zero, and it sets idClient to the id the
    ''' library wrote. Any exception is swallowed and gives False.
    ''' </summary>
    Public Function ReadKey(ByVal kType As KEY_TYPE, ByRef idClient As Integer, _
                            ByVal fName As String, ByRef key As clsKey) As Boolean
        Dim handleKeyResult As GCHandle, handleOwner As GCHandle, handleResult As GCHandle
        Dim fileSource As IntPtr, lenPtr As Long
        Dim ptrKey As IntPtr, ptrKeyP As IntPtr, ptrOwner As IntPtr, ptrLenOwner As IntPtr, ptrID As IntPtr
        Dim keyResult() As Byte, owner() As Byte, ret As Boolean
        Dim res As var_block = New var_block
        Dim iresult As Integer

        ret = False
        Try
            ' Both buffers hold 1025 bytes; the library writes the key text and the owner text
            ' into them.
            ReDim keyResult(G_CRYPT_MAX_BUFFER)
            ReDim owner(G_CRYPT_MAX_BUFFER)

            ' The handle names are crossed: handleOwner pins keyResult and handleResult pins
            ' owner. All three handles are freed in Finally, so the naming does not affect
            ' cleanup.
            handleOwner = GCHandle.Alloc(keyResult, GCHandleType.Pinned) : ptrKey = handleOwner.AddrOfPinnedObject
            handleResult = GCHandle.Alloc(owner, GCHandleType.Pinned) : ptrOwner = handleResult.AddrOfPinnedObject
            handleKeyResult = GCHandle.Alloc(res, GCHandleType.Pinned)
            ' The pinned address is taken as a 64-bit integer plus a field offset, so this
            ' arithmetic holds on a 64-bit process.
            lenPtr = handleKeyResult.AddrOfPinnedObject.ToInt64
            ' ptrLenOwner points at LenKey (offset 0) and goes in the key-length slot, ptrKeyP
            ' points at LenOwner (offset 16) and goes in the owner-length slot, and ptrID points
            ' at idClient (offset 20). After the call, res.LenKey and res.LenOwner therefore hold
            ' what the library wrote.
            ptrLenOwner = New IntPtr(lenPtr + Marshal.OffsetOf(res.GetType, "LenKey").ToInt32)
            ptrKeyP = New IntPtr(lenPtr + Marshal.OffsetOf(res.GetType, "LenOwner").ToInt32)
            ptrID = New IntPtr(lenPtr + Marshal.OffsetOf(res.GetType, "idClient").ToInt32)
            ' The ANSI copy of the file name is freed in Finally; if an exception occurs earlier,
            ' fileSource is still IntPtr.Zero, which FreeHGlobal ignores.
            fileSource = Marshal.StringToHGlobalAnsi(fName)
            ' Changes the current directory of the whole process, so a relative fName resolves
            ' against pathWork.
            Directory.SetCurrentDirectory(pathWork)

            If (kType = KEY_TYPE.K_PUBLIC) Or (kType = KEY_TYPE.K_PUB_SIGN) Then
                iresult = ReadPublicKey(fileSource, ptrKey, ptrLenOwner, ptrOwner, ptrKeyP, ptrID)
            Else
                iresult = ReadPrivateKey(fileSource, ptrKey, ptrLenOwner, ptrOwner, ptrKeyP, ptrID)
                ' Status 2 from a private read is recorded on the key as
                ' G_KEYS_READ_NOT_FOUND_PRIVATE; ReadKeysFromDisk later checks key.ReadResult to
                ' decide whether to show the wrong-password message.
                If iresult = G_CRYPT_SIGN_NOT_OK Then key.SetResult(G_KEYS_READ_RESULT.G_KEYS_READ_NOT_FOUND_PRIVATE, True)
            End If

            ' The key bytes are decoded as code page 1251 and the owner bytes as 866, each cut to
            ' the length the library reported; with LenKey 300 and LenOwner 80, the key string is
            ' the first 300 bytes of keyResult. A reported length above 1025 makes GetString
            ' throw, which is caught and gives False.
            If iresult = 0 And res.LenOwner > 0 Then
                If (kType = KEY_TYPE.K_PUBLIC) Or (kType = KEY_TYPE.K_PUB_SIGN) Then
                    key.PUBLIC_KEY = System.Text.Encoding.GetEncoding(1251).GetString(keyResult, 0, res.LenKey)
                    key.OwnerPUBLIC_KEY = System.Text.Encoding.GetEncoding(866).GetString(owner, 0, res.LenOwner)
                Else
                    key.PRIVATE_KEY = System.Text.Encoding.GetEncoding(1251).GetString(keyResult, 0, res.LenKey)
                    key.OwnerPRIVATE_KEY = System.Text.Encoding.GetEncoding(866).GetString(owner, 0, res.LenOwner)
                End If
                idClient = res.idClient
                ' The key strings are already assigned at this point, so a zero LenKey still
                ' stores an empty key string while the function returns False.
                ret = res.LenKey > 0
            End If
        Catch ex As Exception
        Finally
            ' Replaces the locals with one-element arrays; the pinned originals stay reachable
            ' through their handles until they are freed below.
            ReDim keyResult(0) : ReDim owner(0)
            Marshal.FreeHGlobal(fileSource)
            If handleOwner.IsAllocated Then handleOwner.Free()
            If handleResult.IsAllocated Then handleResult.Free()
            If handleKeyResult.IsAllocated Then handleKeyResult.Free()
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Encrypts the first lenSource bytes of SourceForCode with the keys of client idClient, loaded
    ''' through InitKeysClient, and returns the ciphertext in sCryptBuff as a 1251-decoded string.
    ''' result is -1 when the keys are missing or not read OK; otherwise it holds the library
    ''' status. The function returns True only for status 0 with a non-empty output.
    ''' </summary>
    Public Function CryptBuffClientID(ByRef SourceForCode As Byte(), lenSource As Integer, ByRef sCryptBuff As String, ByVal idClient As Integer, ByRef result As Integer, Optional bReadPubBankElseClient As Boolean = True) As Boolean
        Dim handleSource As GCHandle, handleDest As GCHandle, handleResult As GCHandle, handleClear As GCHandle
        Dim ptrOwnerOut As IntPtr, ptrKey As IntPtr, ptrKeyPublic As IntPtr
        Dim lenPtr As Long
        Dim cryptBuff As Byte()
        Dim ret As Boolean = False
        Dim varBlock As var_block = New var_block
        Dim ptrSource As IntPtr, ptrDest As IntPtr, ptrLenResult As IntPtr, ptrLenOwner As IntPtr
        Dim key As clsKey
        result = -1

        Try
            key = InitKeysClient(idClient, bReadPubBankElseClient)
            If key Is Nothing Then Exit Try
            If Not key.KeysInited Then Exit Try
            If key.ReadResult <> G_KEYS_READ_RESULT.G_KEYS_READ_OK Then Exit Try

            ' The output buffer holds lenSource*30+1 bytes, for example 3001 bytes for 100 input
            ' bytes; the library receives only its address and reports the real length through
            ' LenDest.
            ReDim cryptBuff(lenSource * 30)
            ' The lengths passed with the key strings are the managed strings' character counts.
            ptrKey = Marshal.StringToHGlobalAnsi(key.PRIVATE_KEY)
            ptrKeyPublic = Marshal.StringToHGlobalAnsi(key.PUBLIC_KEY)
            ' Encryption passes the owner text of the private key; the decrypt functions pass the
            ' owner text of the public key.
            ptrOwnerOut = Marshal.StringToHGlobalAnsi(key.OwnerPRIVATE_KEY)

            ' Here handleClear pins the plaintext source and handleSource pins the output buffer.
            handleClear = GCHandle.Alloc(SourceForCode, GCHandleType.Pinned)
            ptrSource = handleClear.AddrOfPinnedObject
            handleSource = GCHandle.Alloc(cryptBuff, GCHandleType.Pinned)
            ptrDest = handleSource.AddrOfPinnedObject
            handleResult = GCHandle.Alloc(varBlock, GCHandleType.Pinned)
            lenPtr = handleResult.AddrOfPinnedObject.ToInt64
            ' ptrLenResult points at var_block.LenDest (offset 12), where the library writes the
            ' output length.
            ptrLenResult = New IntPtr(lenPtr + Marshal.OffsetOf(varBlock.GetType, "LenDest").ToInt32)

            result = CodeRsaBuf_b(ptrSource, lenSource, _
                             ptrDest, ptrLenResult, ptrKey, key.PRIVATE_KEY.Length, _
                             ptrKeyPublic, key.PUBLIC_KEY.Length, ptrOwnerOut)

            If result = 0 And varBlock.LenDest > 0 Then
                ' Only the first LenDest bytes become the string; the rest of the 30× buffer is
                ' ignored.
                sCryptBuff = System.Text.Encoding.GetEncoding(1251).GetString(cryptBuff, 0, varBlock.LenDest)
                ret = True
            End If

        Catch ex As Exception

        Finally
            ' When a key check exits early, the three pointers are still IntPtr.Zero, which
            ' FreeHGlobal ignores.
            ReDim cryptBuff(0)
            Marshal.FreeHGlobal(ptrKey)
            Marshal.FreeHGlobal(ptrKeyPublic)
            Marshal.FreeHGlobal(ptrOwnerOut)
            If handleClear.IsAllocated Then handleClear.Free()
            If handleSource.IsAllocated Then handleSource.Free()
            If handleResult.IsAllocated Then handleResult.Free()
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Decrypts all of SourceForDecode (its full Length, not a count supplied by the caller) with
    ''' client idClient's keys. DestForDecode is replaced by a new array of Length*30+1 bytes, and
    ''' LenDestBuff receives how many of those bytes are plaintext. result is set to -1 only when no
    ''' key object is returned; a key that is not inited or not read OK leaves result as the caller
    ''' passed it.
    ''' </summary>
    Public Function DeCryptBuffer(ByRef SourceForDecode As Byte(), ByRef DestForDecode As Byte(), ByRef LenDestBuff As Integer, ByVal idClient As Integer, ByRef result As Integer, Optional bReadPubBankElseClient As Boolean = True) As Boolean
        Dim handleSource As GCHandle, handleResult As GCHandle, handleClear As GCHandle
        Dim ptrOwner As IntPtr, ptrKey As IntPtr, ptrKeyPub As IntPtr
        Dim lenPtr As Long, ret As Boolean = False, lenSource As Integer
        Dim varBlock As var_block = New var_block
        Dim ptrSource As IntPtr, ptrDest As IntPtr, ptrLenResult As IntPtr
        Dim key As clsKey

        Try

            key = InitKeysClient(idClient, bReadPubBankElseClient)
            If key Is Nothing Then
                result = -1
                Exit Try
            End If

            If Not key.KeysInited Then Exit Try
            If key.ReadResult <> G_KEYS_READ_RESULT.G_KEYS_READ_OK Then Exit Try
            ptrKey = Marshal.StringToHGlobalAnsi(key.PRIVATE_KEY)
            ptrKeyPub = Marshal.StringToHGlobalAnsi(key.PUBLIC_KEY)
            ptrOwner = Marshal.StringToHGlobalAnsi(key.OwnerPUBLIC_KEY)

            lenSource = SourceForDecode.Length
            ' ReDim without Preserve replaces the caller's array through the ByRef parameter, so
            ' any array the caller passed in is discarded.
            ReDim DestForDecode(lenSource * 30)

            handleSource = GCHandle.Alloc(SourceForDecode, GCHandleType.Pinned)
            ptrSource = handleSource.AddrOfPinnedObject
            handleClear = GCHandle.Alloc(DestForDecode, GCHandleType.Pinned)
            ptrDest = handleClear.AddrOfPinnedObject
            handleResult = GCHandle.Alloc(varBlock, GCHandleType.Pinned)
            lenPtr = handleResult.AddrOfPinnedObject.ToInt64
            ptrLenResult = New IntPtr(lenPtr + Marshal.OffsetOf(varBlock.GetType, "LenDest").ToInt32)

            result = DecodeRsaBuf_b(ptrSource, lenSource, _
                             ptrDest, ptrLenResult, ptrKey, key.PRIVATE_KEY.Length, _
                             ptrKeyPub, key.PUBLIC_KEY.Length, ptrOwner)

            ' Callers must read only the first LenDestBuff bytes of DestForDecode; the remaining
            ' bytes are zero padding from the ReDim.
            If result = 0 And varBlock.LenDest > 0 Then
                LenDestBuff = varBlock.LenDest
                ret = True
            End If

        Catch ex As Exception

        Finally
            If ptrKey <> IntPtr.Zero Then Marshal.FreeHGlobal(ptrKey)
            If ptrKeyPub <> IntPtr.Zero Then Marshal.FreeHGlobal(ptrKeyPub)
            If ptrOwner <> IntPtr.Zero Then Marshal.FreeHGlobal(ptrOwner)
            If handleSource.IsAllocated Then handleSource.Free()
            If handleClear.IsAllocated Then handleClear.Free()
            If handleResult.IsAllocated Then handleResult.Free()
        End Try

        Return ret
    End Function

    ''' <summary>
    ''' Works like CryptBuffClientID but uses the clsKey supplied by the caller, with no disk read
    ''' or cache lookup. A key that is Nothing, not inited, or not read OK returns False with result
    ''' -1.
    ''' </summary>
    Public Function CryptBuffByKey(ByRef SourceForCode As Byte(), lenSource As Integer, ByRef sCryptBuff As String, mKey As clsKey, ByRef result As Integer) As Boolean
        Dim handleSource As GCHandle, handleDest As GCHandle, handleResult As GCHandle, handleClear As GCHandle
        Dim ptrOwnerOut As IntPtr, ptrKey As IntPtr, ptrKeyPublic As IntPtr
        Dim lenPtr As Long
        Dim cryptBuff As Byte()
        Dim ret As Boolean = False
        Dim varBlock As var_block = New var_block
        Dim ptrSource As IntPtr, ptrDest As IntPtr, ptrLenResult As IntPtr, ptrLenOwner As IntPtr
        Dim key As clsKey
        result = -1

        Try
            key = mKey
            If key Is Nothing Then Exit Try
            If Not key.KeysInited Then Exit Try
            If key.ReadResult <> G_KEYS_READ_RESULT.G_KEYS_READ_OK Then Exit Try

            ReDim cryptBuff(lenSource * 30)
            ptrKey = Marshal.StringToHGlobalAnsi(key.PRIVATE_KEY)
            ptrKeyPublic = Marshal.StringToHGlobalAnsi(key.PUBLIC_KEY)
            ptrOwnerOut = Marshal.StringToHGlobalAnsi(key.OwnerPRIVATE_KEY)

            handleClear = GCHandle.Alloc(SourceForCode, GCHandleType.Pinned)
            ptrSource = handleClear.AddrOfPinnedObject
            handleSource = GCHandle.Alloc(cryptBuff, GCHandleType.Pinned)
            ptrDest = handleSource.AddrOfPinnedObject
            handleResult = GCHandle.Alloc(varBlock, GCHandleType.Pinned)
            lenPtr = handleResult.AddrOfPinnedObject.ToInt64
            ptrLenResult = New IntPtr(lenPtr + Marshal.OffsetOf(varBlock.GetType, "LenDest").ToInt32)

            result = CodeRsaBuf_b(ptrSource, lenSource, _
                             ptrDest, ptrLenResult, ptrKey, key.PRIVATE_KEY.Length, _
                             ptrKeyPublic, key.PUBLIC_KEY.Length, ptrOwnerOut)

            If result = 0 And varBlock.LenDest > 0 Then
                sCryptBuff = System.Text.Encoding.GetEncoding(1251).GetString(cryptBuff, 0, varBlock.LenDest)
                ret = True
            End If

        Catch ex As Exception

        Finally
            ReDim cryptBuff(0)
            Marshal.FreeHGlobal(ptrKey)
            Marshal.FreeHGlobal(ptrKeyPublic)
            Marshal.FreeHGlobal(ptrOwnerOut)
            If handleClear.IsAllocated Then handleClear.Free()
            If handleSource.IsAllocated Then handleSource.Free()
            If handleResult.IsAllocated Then handleResult.Free()
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Works like DeCryptBuffer but uses the clsKey supplied by the caller. As there, result
    ''' becomes -1 only when mKey is Nothing.
    ''' </summary>
    Public Function DeCryptBuffByKey(ByRef SourceForDecode As Byte(), ByRef DestForDecode As Byte(), ByRef LenDestBuff As Integer, mKey As clsKey, ByRef result As Integer) As Boolean
        Dim handleSource As GCHandle, handleResult As GCHandle, handleClear As GCHandle
        Dim ptrOwner As IntPtr, ptrKey As IntPtr, ptrKeyPub As IntPtr
        Dim lenPtr As Long, ret As Boolean = False, lenSource As Integer
        Dim varBlock As var_block = New var_block
        Dim ptrSource As IntPtr, ptrDest As IntPtr, ptrLenResult As IntPtr
        Dim key As clsKey

        Try

            key = mKey
            If key Is Nothing Then
                result = -1
                Exit Try
            End If

            If Not key.KeysInited Then Exit Try
            If key.ReadResult <> G_KEYS_READ_RESULT.G_KEYS_READ_OK Then Exit Try
            ptrKey = Marshal.StringToHGlobalAnsi(key.PRIVATE_KEY)
            ptrKeyPub = Marshal.StringToHGlobalAnsi(key.PUBLIC_KEY)
            ptrOwner = Marshal.StringToHGlobalAnsi(key.OwnerPUBLIC_KEY)

            lenSource = SourceForDecode.Length
            ReDim DestForDecode(lenSource * 30)

            handleSource = GCHandle.Alloc(SourceForDecode, GCHandleType.Pinned)
            ptrSource = handleSource.AddrOfPinnedObject
            handleClear = GCHandle.Alloc(DestForDecode, GCHandleType.Pinned)
            ptrDest = handleClear.AddrOfPinnedObject
            handleResult = GCHandle.Alloc(varBlock, GCHandleType.Pinned)
            lenPtr = handleResult.AddrOfPinnedObject.ToInt64
            ptrLenResult = New IntPtr(lenPtr + Marshal.OffsetOf(varBlock.GetType, "LenDest").ToInt32)

            result = DecodeRsaBuf_b(ptrSource, lenSource, _
                             ptrDest, ptrLenResult, ptrKey, key.PRIVATE_KEY.Length, _
                             ptrKeyPub, key.PUBLIC_KEY.Length, ptrOwner)

            If result = 0 And varBlock.LenDest > 0 Then
                LenDestBuff = varBlock.LenDest
                ret = True
            End If

        Catch ex As Exception

        Finally
            If ptrKey <> IntPtr.Zero Then Marshal.FreeHGlobal(ptrKey)
            If ptrKeyPub <> IntPtr.Zero Then Marshal.FreeHGlobal(ptrKeyPub)
            If ptrOwner <> IntPtr.Zero Then Marshal.FreeHGlobal(ptrOwner)
            If handleSource.IsAllocated Then handleSource.Free()
            If handleClear.IsAllocated Then handleClear.Free()
            If handleResult.IsAllocated Then handleResult.Free()
        End Try

        Return ret
    End Function

    ''' <summary>
    ''' Reads the key file fname through PrintKeyToFile, stores the fingerprint, OwnerPUBLIC_KEY and
    ''' idClient on ckey, and returns the fingerprint, grouped by SignConvert when flagConvert is
    ''' True. It returns "" for an empty name, a non-zero status, a zero owner length, an id of 0 or
    ''' less, or an exception. A Nothing ckey is replaced by a new clsKey that the caller receives
    ''' through ByRef.
    ''' </summary>
    Public Function GetKeySignFromFile(ByRef fname As String, ByRef ckey As clsKey, _
    Optional ByVal flagConvert As Boolean = True) As String
        Dim fileSource As IntPtr, lenPtr As Long
        Dim ptrKey As IntPtr, ptrKeyP As IntPtr, ptrOwner As IntPtr, ptrLenOwner As IntPtr, ptrID As IntPtr
        Dim keyResult() As Byte, owner() As Byte
        Dim res As var_block = New var_block
        Dim handleOwner As GCHandle, handleResult As GCHandle, handleKeyResult As GCHandle
        Dim iresult As Integer
        Dim sign As String = ""

        If fname.Length = 0 Then Return sign
        Try
            If ckey Is Nothing Then ckey = New clsKey

            ReDim keyResult(G_CRYPT_MAX_BUFFER)
            ReDim owner(G_CRYPT_MAX_BUFFER)
            fileSource = Marshal.StringToHGlobalAnsi(fname)
            handleResult = GCHandle.Alloc(keyResult, GCHandleType.Pinned) : ptrKey = handleResult.AddrOfPinnedObject
            handleOwner = GCHandle.Alloc(owner, GCHandleType.Pinned) : ptrOwner = handleOwner.AddrOfPinnedObject
            handleKeyResult = GCHandle.Alloc(res, GCHandleType.Pinned)
            lenPtr = handleKeyResult.AddrOfPinnedObject.ToInt64
            ' In this call the owner length is written to LenDest (offset 12) and the id to
            ' idClient (offset 20); the success test below reads those same two fields.
            ptrLenOwner = New IntPtr(lenPtr + Marshal.OffsetOf(res.GetType, "LenDest").ToInt32)
            ptrID = New IntPtr(lenPtr + Marshal.OffsetOf(res.GetType, "idClient").ToInt32)

            iresult = PrintKeyToFile(fileSource, ptrKey, ptrOwner, ptrLenOwner, ptrID)

            If iresult = 0 And res.LenDest > 0 And res.idClient > 0 Then
                ' The whole 1025-byte buffer is decoded and the NULs are then removed and the
                ' result trimmed; a 40-character fingerprint followed by zero bytes becomes a
                ' 40-character string.
                sign = System.Text.Encoding.GetEncoding(1251).GetString(keyResult, 0, keyResult.Length)
                sign = sign.Replace(Chr(0), "").Trim
                ckey.SetSignature(sign)
                ckey.OwnerPUBLIC_KEY = System.Text.Encoding.GetEncoding(866).GetString(owner, 0, res.LenDest)
                ckey.idClient = res.idClient
                If flagConvert Then sign = SignConvert(sign)
            End If
        Catch ex As Exception
        Finally
            If fileSource <> IntPtr.Zero Then Marshal.FreeHGlobal(fileSource)
            If handleResult.IsAllocated Then handleResult.Free()
            If handleOwner.IsAllocated Then handleOwner.Free()
            If handleKeyResult.IsAllocated Then handleKeyResult.Free()
        End Try
        Return sign
    End Function

    ''' <summary>
    ''' Formats a fingerprint as space-separated pairs of characters with "- " after every fourth
    ''' pair except the last. "0102030405" becomes "01 02 03 04 - 05", and "01020304" becomes "01 02
    ''' 03 04" with no trailing dash. Sign is ByRef, so the truncation at a NUL also changes the
    ''' caller's string.
    ''' </summary>
    Public Function SignConvert(ByRef Sign As String) As String
        Dim i As Short = Sign.IndexOf(Chr(0)), num1 As Short = 0, res As String = ""
        ' Keeps the first i − 1 characters, so the character just before the first NUL is dropped
        ' as well; "ABCD" followed by a NUL becomes "ABC".
        If i > 0 Then Sign = Sign.Substring(0, i - 1)
        If Sign.Length < 1 Then Return ""
        For i = 1 To Sign.Length Step 2
            res += Mid(Sign, i, 2) + " "
            num1 += 1
            If num1 > 3 Then
                num1 = 0
                ' For 8 characters the fourth pair starts at i = 7, and 7 < 7 is False, so no dash
                ' follows the final group.
                res &= IIf(i < Sign.Length - 1, "- ", "")
            End If
        Next
        ' res always ends with the space added after the last pair, so LastIndexOf(" ") equals the
        ' trimmed length and the Substring keeps the whole trimmed text: "01 02 03 04 - 05 " (17
        ' characters) gives 16 characters.
        Return res.Trim.Substring(0, res.LastIndexOf(" "))
    End Function

    ''' <summary>
    ''' Reverses SignConvert by removing every space and dash, so "01 02 03 04 - 05" becomes
    ''' "0102030405".
    ''' </summary>
    Public Function SignRecover(Sign As String) As String
        Dim res As String, temp As String
        temp = Sign.Replace(" ", "")
        temp = temp.Replace("-", "")
        res = temp
        Return res
    End Function

    ''' <summary>
    ''' Computes the fingerprint of key text held in memory rather than in a file; it returns "" for
    ''' Nothing or empty input and, by default, the grouped form from SignConvert.
    ''' </summary>
    Public Function GetKeySign(key As String, Optional ByVal flagConvert As Boolean = True) As String
        Dim kres As String
        Dim i As Short
        If String.IsNullOrEmpty(key) Then Return ""

        kres = GetKeySignFromBuff(key)
        i = kres.IndexOf(Chr(0))
        ' The library ends the fingerprint with a line end before the NULs; i - 1 drops it too.
        If i > 0 Then kres = kres.Substring(0, i - 1)
        GetKeySign = kres
        If flagConvert Then GetKeySign = SignConvert(kres)
    End Function

    ''' <summary>
    ''' The output buffer holds key.Length+1 bytes, and the whole buffer is decoded, so the returned
    ''' string keeps its trailing NUL characters; GetKeySign cuts at the first NUL. The function
    ''' returns "" on a non-zero status or an exception.
    ''' </summary>
    Public Function GetKeySignFromBuff(ByRef key As String) As String
        Dim fileSource As IntPtr, lenPtr As Integer
        Dim ptrKey As IntPtr
        Dim keyResult() As Byte
        Dim handleResult As GCHandle
        Dim iresult As Integer
        Dim str As String = ""


        Try
            fileSource = Marshal.StringToHGlobalAnsi(key)
            ReDim keyResult(key.Length)
            handleResult = GCHandle.Alloc(keyResult, GCHandleType.Pinned) : ptrKey = handleResult.AddrOfPinnedObject
            iresult = PrintKeyFromBuff(fileSource, ptrKey)
            If iresult = 0 Then
                str = System.Text.Encoding.GetEncoding(1251).GetString(keyResult, 0, keyResult.Length)
            End If
        Catch ex As Exception
        Finally
            ReDim keyResult(0)
            Marshal.FreeHGlobal(fileSource)
            If handleResult.IsAllocated Then handleResult.Free()
        End Try
        Return str
    End Function

    ''' <summary>
    ''' With bReadPubBankElseClient True, it reuses the cached key for (idClient, 0) or creates one
    ''' and adds it to keys; with False, it always builds a fresh key that is never cached. In both
    ''' cases ReadKeysFromDisk runs, and it returns OK at once for keys that are already inited. A
    ''' newly created key is cached even when the read fails, so callers must check KeysInited and
    ''' ReadResult.
    ''' </summary>
    Public Function InitKeysClient(idClient As Integer, Optional bReadPubBankElseClient As Boolean = True) As clsKey
        Dim key As clsKey, newKey As Boolean = False
        key = Nothing
        If bReadPubBankElseClient Then
            If keys.KeysClientInited(idClient, 0) Then key = keys.Item(idClient, 0)
        End If
        If key Is Nothing Then
            key = New clsKey
            key.idClient = idClient
            newKey = True
        End If
        key.SetResult(ReadKeysFromDisk(key, False, bReadPubBankElseClient), False)
        If bReadPubBankElseClient Then
            If newKey Then keys.Add(key)
        End If
        Return key
    End Function

    ''' <summary>
    ''' Gets or creates the cache entry for (idClient, idSign) and reads its signing key pair. A new
    ''' entry is added before reading, so it stays in keys even when InitSign fails; the function
    ''' returns True only for G_KEYS_READ_OK.
    ''' </summary>
    Public Function InitSignClient(idClient As Integer, idSign As Integer) As Boolean
        Dim key As clsKey
        If keys.KeysClientInited(idClient, idSign) Then
            key = keys.Item(idClient, idSign)
        Else
            key = New clsKey
            key.idClient = idClient
            key.idSign = idSign
            keys.Add(key)
        End If
        InitSignClient = IIf(InitSign(key) = G_KEYS_READ_RESULT.G_KEYS_READ_OK, True, False)
        key = Nothing
    End Function

    ''' <summary>
    ''' Reads the signing key pair with the default bReadPubBankElseClient; for signing keys, both
    ''' naming branches produce the same "PUB" prefix anyway.
    ''' </summary>
    Public Function InitSign(ByRef key As clsKey) As G_KEYS_READ_RESULT
        InitSign = ReadKeysFromDisk(key, True)
    End Function

    ''' <summary>
    ''' Locates and reads the public and private key files for key and returns a G_KEYS_READ_RESULT,
    ''' which is USER_CANCEL unless every step succeeds. It searches the stored path (GetPathKey),
    ''' then SearchKeysInComp, then the opt path, then SearchKeysInComp again, and finally asks the
    ''' user. Both keys must belong to ClientUS.idClient. On success it checks key dates, updates
    ''' disk warnings, and saves the folder when it differs from the stored one.
    ''' </summary>
    Public Function ReadKeysFromDisk(ByRef key As clsKey, Optional ByVal isSignKey As Boolean = False, Optional ByVal bReadPubBankElseClient As Boolean = True) As G_KEYS_READ_RESULT
        Dim f, res, temp, temp2, tempPriv, found As String, b, isAsk As Boolean, id As Integer
        Dim result As G_KEYS_READ_RESULT
        f = "" : res = "" : temp = "" : found = "" : id = 0 : result = G_KEYS_READ_RESULT.G_KEYS_READ_USER_CANCEL
        If key Is Nothing Then Return result
        ' Keys that are already inited are not read again; this is what makes repeated
        ' InitKeysClient calls cheap for cached keys.
        If key.KeysInited Then Return G_KEYS_READ_RESULT.G_KEYS_READ_OK
        Try
            ' temp keeps the stored path; it is compared with the final folder to decide whether
            ' to save that folder.
            temp = GetPathKey(isSignKey)
            If temp.Length = 0 Then
                f = IIf(isSignKey, opt.sKeyPathDoc, opt.sKeyPath)
            Else
                f = temp
            End If
            ' res is used only as the client's display name in the dialogs below.
            If key.idClient = ClientUS.idClient Then
                res = ClientUS.ClientName
            Else
                res = GetClientName(key.idClient)
                If res.Length = 0 Then
                    res = " " + L_CLIENT + "а" + " № " + key.idClient.ToString
                End If
            End If

            temp2 = ""
            If bReadPubBankElseClient Then
                ' For idClient 1234 the public file is "PUBLIC_B.1234" (or "PUBLIC_K.1234" when
                ' bReadPubBankElseClient is False); for a signing key with idSign 5 it is
                ' "PUB_S005.1234", since Left(…, 3) gives "PUB" in both branches.
                temp2 = IIf(isSignKey, Left("PUBLIC_B.", 3) + "_S" + (Format(key.idSign, "000")) + "." + CStr(key.idClient), "PUBLIC_B." + CStr(key.idClient))
            Else
                temp2 = IIf(isSignKey, Left("PUBLIC_K.", 3) + "_S" + (Format(key.idSign, "000")) + "." + CStr(key.idClient), "PUBLIC_K." + CStr(key.idClient))
            End If

            ' The private file is "PRIVAT_K.1234", or "PRI_S005.1234" for signing key 5.
            tempPriv = IIf(isSignKey, Left("PRIVAT_K.", 3) + "_S" + (Format(key.idSign, "000")) + "." + CStr(key.idClient), "PRIVAT_K." + CStr(key.idClient))
            ' f is joined to the file names by plain concatenation, so every folder used here must
            ' end with a directory separator; b is True only when both files exist.
            b = File.Exists(f + temp2) And File.Exists(f + tempPriv)
            If Not b Then
                ' The search looks only for the public file name, so the private file is checked
                ' again in the folder it returns.
                found = SearchKeysInComp(f, temp2)
                If found.Length > 0 Then
                    f = found
                    b = File.Exists(f + temp2) And File.Exists(f + tempPriv)
                Else
                    ' Falls back to the folder saved in opt when the stored path and the search
                    ' both fail.
                    f = IIf(isSignKey, opt.sKeyPathDoc, opt.sKeyPath)
                    b = File.Exists(f + temp2) And File.Exists(f + tempPriv)
                    If Not b Then
                        found = SearchKeysInComp(f, temp2)
                        If found.Length > 0 Then
                            f = found
                            b = File.Exists(f + temp2) And File.Exists(f + tempPriv)
                        End If
                    End If
                End If
            End If
            If Not b Then
                ' Choosing No leaves result at USER_CANCEL.
                If (DialogResult.No = MessageBox.Show("Внимание!" + vbCrLf + L_ERR _
                    + " при чтении " & L_KEY & "ей " & L_ECP & IIf(isSignKey, "" + L_DOC + "ов:", ":") _
                    + vbCrLf + vbCrLf + res + vbCrLf + vbCrLf _
                    + Uword(L_KEY) & "и считываются из: " & f & vbCrLf + vbCrLf + "Продолжить чтение " + L_KEY + "ей " + L_ECP + "?", "Чтение " & L_KEY & "ей " & L_ECP & " " & CStr(key.idClient) & " " & L_CLIENT & "а " & IIf(isSignKey, ", " + L_PODP + "ь " & key.idSign, ""), MessageBoxButtons.YesNo, MessageBoxIcon.Question)) Then
                    Exit Try
                End If

                ' Lets the user pick a folder, starting from f; an empty choice cancels.
                f = chkPath(GetFolderAPI( _
                "Выберите " & L_FLSH + "ь с " + L_KEY + "ами " + L_ECP + " " + key.idClient.ToString + " " _
                + L_CLIENT & "а " + IIf(isSignKey, ", " + L_PODP + "ь " & key.idSign, "") + vbCrLf + res, f))

                If f.Length = 0 Then Exit Try

                ' If the chosen folder lacks either file, it is still saved to opt and SetPathKey,
                ' so the next call starts there, and the function returns USER_CANCEL.
                If Not (File.Exists(f + temp2) And File.Exists(f + tempPriv)) Then
                    If isSignKey Then opt.sKeyPathDoc = f Else opt.sKeyPath = f
                    SetPathKey(f, isSignKey)
                    MessageBox.Show(L_KEY + "и не считаны !", "Предупреждение", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Try
                End If
            End If

            Directory.SetCurrentDirectory(pathWork)
            ' The public key is read first; its owner id must equal ClientUS.idClient, otherwise
            ' the key is erased and the private read is skipped through AndAlso.
            If ReadKey(IIf(isSignKey, KEY_TYPE.K_PUB_SIGN, KEY_TYPE.K_PUBLIC), id, f + temp2, key) Then
                If ClientUS.idClient <> key.OwnerGetKEYIdCln(False) Then
                    MessageBox.Show("Неверный " & L_KEY & " " & L_PROV _
                     & "и " & L_ECP & " " + L_BANK + "а", L_ERR, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    key._Erase()
                    b = False
                Else
                    b = True
                End If

                If b AndAlso ReadKey(IIf(isSignKey, KEY_TYPE.K_PRI_SIGN, KEY_TYPE.K_PRIVATE), id, f + tempPriv, key) Then
                    If ClientUS.idClient <> key.OwnerGetKEYIdCln(True) Then
                        MessageBox.Show("Неверный " & L_KEY & " " & L_ECP _
                         , L_ERR, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        key._Erase()
                        b = False
                    Else
                        b = True
                    End If
                    ' A key dated 400 days before today triggers the warning (400 > 363), but the
                    ' result remains OK.
                    If b And (DateDiff(DateInterval.Day, key.KeyDate(True), Date.Today) > 363) Then
                        MessageBox.Show("Внимание!" + vbCrLf + "Ваш " & L_KEY _
                        + " " + L_ECP + " действует до " + Format(key.KeyDateEnd(True), "dd.MM.yyyy г.") _
                        & vbCrLf + vbCrLf + "Просим срочно создать новые " & L_KEY + "и!", "Срок действия " & L_KEY + "ей " + L_ECP + " - 1 год", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If


                    If b Then
                        result = G_KEYS_READ_RESULT.G_KEYS_READ_OK
                        ' The date comparison between the two keys runs only for encryption keys,
                        ' not for signing keys.
                        If Not isSignKey Then chkKeysDates(key)
                        ' IsDiskOK decides whether the path warning for this key kind is added or
                        ' removed.
                        If Not IsDiskOK(f) Then
                            AddWarning(IIf(isSignKey, WARN_PATH_SKEYS, WARN_PATH_KEYS))
                        Else
                            DelWarning(IIf(isSignKey, WARN_PATH_SKEYS, WARN_PATH_KEYS))
                        End If
                    End If
                    ' The folder is saved whenever the private read succeeded, even if the owner
                    ' check just set b to False, and also when temp was empty and f came from opt
                    ' or the search.
                    If (f <> temp) Then
                        SetPathKey(f, isSignKey)
                        If isSignKey Then opt.sKeyPathDoc = f Else opt.sKeyPath = f
                    End If
                Else
                    ' This branch also runs when the public key failed the owner check; the
                    ' password message appears only when the private read left ReadResult not OK
                    ' and the key is encrypted.
                    If (Not key.ReadResult = G_KEYS_READ_RESULT.G_KEYS_READ_OK And key.IsKeyCrypt) Then _
                    MessageBox.Show("Неверный пароль " & L_KEY + "а " + L_ECP + " ", L_ERR, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
            Else
                ' The message mentions the bank when the public file name starts with "public_b".
                MessageBox.Show("Ошибка чтения открытого ключа " & IIf(temp2.ToLower.StartsWith("public_b"), "Банка ", "") & "из: " + vbCrLf + f + temp2, "Ошибка чтения ключа" + IIf(temp2.ToLower.StartsWith("public_b"), " Банка", ""), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If

        Catch ex As Exception
            ' Any exception is reported through MSGError and the read counts as cancelled.
            MSGError(System.Reflection.MethodBase.GetCurrentMethod.ToString + " - " + ex.Message, "", True)
            result = G_KEYS_READ_RESULT.G_KEYS_READ_USER_CANCEL
        End Try
        Return result
    End Function

    Public Sub CryptFileClientID(fName As String, idClient As Long, ByRef result As Long)

    End Sub

    Public Sub DeCryptFileClientID(fName As String, idClient As Long, ByRef result As Long)

    End Sub

    ''' <summary>
    ''' Creates a throwaway clsKey so that its owner-text parsing can be applied to an arbitrary
    ''' owner string.
    ''' </summary>
    Public Function OwnerGetFIO(ByRef owner As String) As String
        Dim key As clsKey
        Dim fio As String
        key = New clsKey
        key.OwnerPRIVATE_KEY = owner
        fio = key.OwnerGetFIO(True)
        key = Nothing
        Return fio
    End Function

    Public Function OwnerGetKEYDate(owner As String) As String
        Dim temp As String, d As Integer, dn As Integer, temp2 As String
        temp = Uword(L_DTA) + "а " + L_DTCREA & "я:"
        ' InStr is 1-based and returns 0 when the label is missing, so then d = Len(temp), the
        ' test fails and "" is returned.
        temp2 = "" : d = InStr(owner, temp) + Len(temp)
        If d > Len(temp) Then
            dn = Len(owner) - 3
            ' Skips one character after the label and drops the last three characters of owner:
            ' for a 12-character label at position 5 in a 40-character owner, d = 17, dn = 37, and
            ' Mid takes characters 18 to 37.
            temp2 = Mid(owner, d + 1, dn - d)
        End If
        Return temp2
    End Function

    ''' <summary>
    ''' Signs SourceForCode with ckey's private key and puts the signature in DestStr as a 1251
    ''' string. The return value is the library status, or 1 if an exception occurs before the call;
    ''' DestStr is left unchanged unless the status is 0 and the signature length is above zero.
    ''' </summary>
    Public Function GetSignToStr(ByRef SourceForCode As String, ByRef ckey As clsKey, ByRef DestStr As String) As Integer
        Dim handleSource As GCHandle, handleDest As GCHandle, handleResult As GCHandle

        Dim ptrKey As IntPtr
        Dim lenPtr As Long
        Dim varBlock As var_block = New var_block
        Dim cryptBuff() As Byte
        Dim iresult As Integer = 1
        Dim ptrSource As IntPtr, ptrDest As IntPtr, ptrLenResult As IntPtr

        ' The signature buffer holds SourceForCode.Length*30+1 bytes.
        ReDim cryptBuff(SourceForCode.Length * 30)

        Try
            ' The 1251 bytes are signed, as GetDeSignToStr checks them (Mono's ANSI marshaling is UTF-8).
            Dim bSource As Byte() = System.Text.Encoding.GetEncoding(1251).GetBytes(SourceForCode)
            ' Only bSource.Length bytes are copied; SignRsaBuf receives SourceForCode.Length as
            ' the count, which equals that byte count because 1251 is a single-byte code page.
            ptrSource = Marshal.AllocHGlobal(bSource.Length + 1) : Marshal.Copy(bSource, 0, ptrSource, bSource.Length)
            ptrKey = Marshal.StringToHGlobalAnsi(ckey.PRIVATE_KEY)

            handleSource = GCHandle.Alloc(cryptBuff, GCHandleType.Pinned)
            ptrDest = handleSource.AddrOfPinnedObject
            handleResult = GCHandle.Alloc(varBlock, GCHandleType.Pinned)
            lenPtr = handleResult.AddrOfPinnedObject.ToInt64
            ptrLenResult = New IntPtr(lenPtr + Marshal.OffsetOf(varBlock.GetType, "LenDest").ToInt32)

            iresult = SignRsaBuf(ptrSource, SourceForCode.Length, _
                             ptrDest, ptrLenResult, ptrKey, ckey.PRIVATE_KEY.Length)

            If iresult = 0 And varBlock.LenDest > 0 Then
                DestStr = System.Text.Encoding.GetEncoding(1251).GetString(cryptBuff, 0, varBlock.LenDest)
                iresult = 0
            End If
        Catch ex As Exception

        Finally
            ReDim cryptBuff(0)
            Marshal.FreeHGlobal(ptrSource)
            Marshal.FreeHGlobal(ptrKey)
            If handleSource.IsAllocated Then handleSource.Free()
            If handleResult.IsAllocated Then handleResult.Free()
        End Try
        Return iresult
    End Function

    ''' <summary>
    ''' Checks signature DestStr against SourceForCode with ckey's public key and returns the
    ''' DesignRsaBuf status, or 1 if an exception occurs before the call. DestStr is only read. The
    ''' call receives freshly encoded 1251 byte arrays of the data, the signature and the public
    ''' key, not the unmanaged copies made in the Try block.
    ''' </summary>
    Public Function GetDeSignToStr(ByRef SourceForCode As String, ByRef ckey As clsKey, ByRef DestStr As String) As Integer
        Dim handleSource As GCHandle, handleDest As GCHandle, handleResult As GCHandle

        Dim ptrKey As IntPtr, ptrKeyPublic As IntPtr, ptrOwner As IntPtr
        Dim lenPtr As Long
        ' Encoded before the Try, so an exception from GetBytes reaches the caller instead of
        ' giving 1.
        Dim byteSource As Byte() = System.Text.Encoding.GetEncoding(1251).GetBytes(SourceForCode)
        Dim varBlock As var_block = New var_block
        Dim cryptBuff() As Byte
        Dim iresult As Integer = 1
        Dim ptrSource As IntPtr, ptrDest As IntPtr, ptrLenResult As IntPtr

        ReDim cryptBuff(SourceForCode.Length * 30)

        Try
            ptrSource = Marshal.StringToHGlobalAnsi(SourceForCode)
            ptrKeyPublic = Marshal.StringToHGlobalAnsi(ckey.PUBLIC_KEY)

            handleSource = GCHandle.Alloc(cryptBuff, GCHandleType.Pinned)
            ptrDest = handleSource.AddrOfPinnedObject
            handleResult = GCHandle.Alloc(varBlock, GCHandleType.Pinned)
            lenPtr = handleResult.AddrOfPinnedObject.ToInt64
            ptrLenResult = New IntPtr(lenPtr + Marshal.OffsetOf(varBlock.GetType, "LenDest").ToInt32)

            Dim lenSource As Integer, lenDest As Integer
            ' Len returns 0 for Nothing; for 1251 text these character counts equal the byte
            ' counts of the arrays passed.
            lenSource = Len(SourceForCode) : lenDest = Len(DestStr)

            iresult = DesignRsaBuf(byteSource, lenSource, _
                            System.Text.Encoding.GetEncoding(1251).GetBytes(DestStr), lenDest, System.Text.Encoding.GetEncoding(1251).GetBytes(ckey.PUBLIC_KEY), Len(ckey.PUBLIC_KEY))

        Catch ex As Exception

        Finally
            ReDim cryptBuff(0)
            Marshal.FreeHGlobal(ptrSource)
            Marshal.FreeHGlobal(ptrKeyPublic)
            If handleSource.IsAllocated Then handleSource.Free()
            If handleResult.IsAllocated Then handleResult.Free()
        End Try
        Return iresult
    End Function

    ''' <summary>
    ''' Compares KeyDate(True) (d0) with KeyDate(False) (d1). It returns 3 when ckey is Nothing or
    ''' not inited, 0 when the dates are at most 62 days apart, 2 when d0 is more than 62 days after
    ''' d1, and 1 when d1 is more than 62 days after d0. For example, d1 = 1 Jan and d0 = 1 Apr
    ''' gives 90 days, so 2.
    ''' </summary>
    Public Function chkKeysDates(ByRef ckey As clsKey, Optional isShow As Boolean = False) As Short
        Dim days As Long, d0 As Date, d1 As Date, mess As String
        chkKeysDates = 3
        Try
            If ckey Is Nothing Then Exit Function
            If Not ckey.KeysInited Then Exit Function
            d0 = ckey.KeyDate(True) : d1 = ckey.KeyDate(False)
            ' DateDiff(Day, d1, d0) is d0 minus d1 in days, so it is positive when d0 is the later
            ' date.
            days = DateDiff(DateInterval.Day, d1, d0)
            mess = "" : chkKeysDates = 0
            If days > 0 Then
                ' In a single-line If, every colon-separated statement after Then, including the
                ' continued line, runs only when the condition holds.
                If days > 62 Then chkKeysDates = 2 : _
                    d1 = d1 : mess = L_BANK & "а "
            Else
                ' Setting d1 to d0 makes the message show the client-side date for result 1.
                If (-1 * days) > 62 Then chkKeysDates = 1 : _
                    mess = Uword(L_CLIENT) & "а " : d1 = d0
            End If
            If (chkKeysDates > 0) Then
                ' Warning 0 is added for results 1 and 2 and cleared for 0, whether or not isShow
                ' asks for the message box.
                AddWarning(0)
                If isShow Then
                    mess = "Дата " + L_KEY + "а " & L_ECP & " " + mess + " - " + Format(d1, "dd.MM.yyyy г.") + vbCrLf + _
                    " не соответствует дате " + L_KEY + "а " + L_ECP & " " & IIf(chkKeysDates = 2, Uword(L_CLIENT), L_BANK) & "а"
                    MessageBox.Show(mess + vbCrLf + vbCrLf + "Замените старые " & L_KEY + "и " + L_ECP & " новыми !!!", "Внимание!", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            Else : DelWarning(0)
            End If
        Catch ex As Exception
        End Try
    End Function

End Module
