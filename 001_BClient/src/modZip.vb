Option Strict On
Option Explicit On 

Imports System.Runtime.InteropServices

''' <summary>
''' Wraps a native zlib-style library through P/Invoke. Zlib_Initialize must run first to fill
''' Z_version. Compress2 and Decompress2 then stream a code page 1251 string through fixed
''' 32000-byte pinned buffers. The helper functions pack Integers into little-endian bytes by way of
''' hex text.
''' </summary>
Module modZip
    '-----------------------------------------------
    'set of parameters for compressing
    'makes stream acceptable for TCP transfer
    'in text form
    Public Const Z_NO_FLUSH As Short = 0

    Public Const Z_FINISH As Short = 4

    Public Const Z_OK As Short = 0

    ''' <summary>
    ''' deflate and inflate return this once the stream is complete; the loops below treat any
    ''' result other than Z_OK as the end, and the callers count any non-negative result as success.
    ''' </summary>
    Public Const Z_STREAM_END As Short = 1

    Public Const Z_NULL As Short = 0


    'codes for storing compresed messages
    Public Const ID_TEXT_IN_ZIP As Short = 10

    Public Const ID_TEXT_ONLY As Short = 13

    Public Const ID_TEXT_IN_STRUCT_ZIP As Short = 11

    'limiter for compressed message length
    Public Const MaxLen_OutText As Short = 20000

    ''' <summary>
    ''' These are the staging buffer sizes; NextLoad2 and NextSave2 hard-code the same 32000, so
    ''' changing these constants alone would put them out of step with the avail_out arithmetic.
    ''' </summary>
    Private Const input_length As Short = 32000

    Private Const output_length As Short = 32000

    ''' <summary>
    ''' Marshaled size of z_stream, passed as the structure size to deflateInit_ and inflateInit_ so
    ''' the native side can check the layout.
    ''' </summary>
    Public ReadOnly Z_LEN As Integer = Marshal.SizeOf(GetType(z_stream))

    ''' <summary>
    ''' Version bytes passed by address to the init calls; Zlib_Initialize replaces this array and
    ''' must run before any compression or decompression.
    ''' </summary>
    Public Z_version(6) As Byte

    ''' <summary>
    ''' Each entry point receives the address of a pinned z_stream; the Init_ variants also take the
    ''' address of the version bytes and Z_LEN.
    ''' </summary>
    Public Declare Function deflateInit_ Lib "ClientZip.dll" (ByVal Zstr As IntPtr, ByVal level As Int32, _
    ByVal version As IntPtr, ByVal z_size As Int32) As Int32
    Public Declare Function deflate Lib "ClientZip.dll" (ByVal Zstr As IntPtr, ByVal flush As Int32) As Int32
    Public Declare Function deflateEnd Lib "ClientZip.dll" (ByVal Zstr As IntPtr) As Int32
    Public Declare Function inflateInit_ Lib "ClientZip.dll" (ByVal Zstr As IntPtr, ByVal version As IntPtr, ByVal z_size As Int32) As Int32
    Public Declare Function inflate Lib "ClientZip.dll" (ByVal Zstr As IntPtr, ByVal flush As Int32) As Int32
    Public Declare Function inflateEnd Lib "ClientZip.dll" (ByVal Zstr As IntPtr) As Int32

    '------------------------------------------------------------------------------------------------
    'converts Long to Byte array from idx position of array
    Public Sub ConversLongToByte(ByVal l As Integer, ByRef idx As Integer, ByRef buf() As Byte)
        Dim s_wr As String, i As Integer
        ' Writes the four little-endian bytes of l into buf(idx) onward and moves idx four places
        ' further on, so buf needs room through idx+3; for 258 it stores 02, 01, 00, 00.
        s_wr = WriteLongToString(l)
        For i = 1 To Len(s_wr) Step 2
            buf(idx) = HexToByte(Mid$(s_wr, i, 2))
            idx += 1
        Next

    End Sub
    ''' <summary>
    ''' Returns eight uppercase hex digits, padded with zeros; negative values come out in two's
    ''' complement, so -1 gives FFFFFFFF.
    ''' </summary>
    Public Function ToHex(ByVal l As Integer) As String
        Dim sTmp As String
        sTmp = Hex(l)
        ToHex = Right$("00000000" & sTmp, 8)
    End Function


    Public Function WriteLongToString(ByVal l As Integer) As String
        Dim i As Integer
        Dim s As String
        Dim LenS As Integer
        Dim sTmp As String
        Dim sret As String

        Try
            s = ToHex(l)
            LenS = Len(s)
            sTmp = ""
            ' Walks the digit pairs from the end (positions 7, 5, 3, 1), which reverses the byte
            ' order: 258 becomes 00000102 and then 02010000.
            For i = LenS - 1 To 1 Step -2
                sTmp = sTmp & Mid$(s, i, 2)
            Next i
            sret = sTmp
        Catch ex As Exception
            sret = ""
        End Try

        WriteLongToString = sret

    End Function
    'converts 2 hex byte with value
    'like 0F, 1A ... to the one byte
    Public Function HexToByte(ByVal shex As String) As Byte
        ' Turns two hex characters into one byte: the first becomes the high nibble sf and the
        ' second the low nibble os, so 1A gives 1*16+10=26.
        Dim sr As Short, i As Integer, s As String, sf As Short, os As Short

        i = 1
        Do
            s = Mid$(shex, i, 1)
            Select Case s
                Case "A"
                    sr = 10
                Case "B"
                    sr = 11
                Case "C"
                    sr = 12
                Case "D"
                    sr = 13
                Case "E"
                    sr = 14
                Case "F"
                    sr = 15
                Case Else
                    ' Only uppercase A to F are matched here; any other non-digit, lowercase
                    ' included, makes TryParse fail and counts as 0, and a missing second
                    ' character also reads as 0, so F alone gives 240.
                    Short.TryParse(s, sr)
            End Select
            If i = 1 Then
                sf = sr
            Else
                os = sr
            End If

            ' An empty string stops after the first pass with both nibbles at zero.
            If Len(shex) < 1 Then
                os = 0
                Exit Do
            End If
            i = i + 1
            If i > 2 Then Exit Do
        Loop
        HexToByte = CByte(sf * 16 + os)
    End Function
    'returns Long from 4 bytes in array
    Public Function GetLong(ByRef b() As Byte, ByVal idx As Integer) As Long
        Dim i As Integer, sr As String, slong As Long
        Dim s As String
        s = ""
        slong = 0
        ' Reads the four bytes from idx+3 down to idx and builds big-endian hex text, the reverse
        ' of ConversLongToByte: the bytes 02 01 00 00 give &H00000102, which is 258.
        For i = 3 To 0 Step -1
            sr = Hex(b(idx + i))
            If Len(sr) < 2 Then
                sr = "0" & sr
            End If
            s = s & sr
        Next
        s = "&H" & s
        slong = CLng(s)
        Dim LongResult As Long
        If Long.TryParse(s, LongResult) Then
            slong = LongResult
        End If


        GetLong = slong
    End Function


    Public Function PackDebug(ByRef sin As String) As String
        Dim ibyte As Integer, day As Integer
        Dim sout As String

        ' Each character code is XORed with a key that starts at today's day of the month and
        ' rises by one per character, wrapping from 31 back to 1; on day 30 the keys run 30, 31,
        ' 1, 2, so the output depends on the date it was made.
        day = System.DateTime.Today().Day
        sout = ""
        For ibyte = 1 To Len(sin)
            sout = sout & Chr(Asc(Mid$(sin, ibyte, 1)) Xor day)
            day = day + 1
            If day > 31 Then day = 1
        Next

        Return sout

    End Function
    '------------------------------------------------------------------------
    'initialyze version of zlib
    '------------------------------------------------------------------------
    Public Sub Zlib_Initialize()
        ' Fills Z_version with the bytes of the version text, using the system default code page.
        Z_version = System.Text.Encoding.Default.GetBytes("1.1.2")
    End Sub

    'call alternative with GCHandle
    '
    Public Function Compress2(ByRef s_in As String, ByRef s_out As String, ByVal level As Int32, _
    ByRef s_count As Integer) As Boolean
        ' Deflates s_in into s_out at the given level and returns True when the last deflate
        ' result is non-negative; s_count receives the number of compressed bytes, and an
        ' exception leaves the result False.
        Dim res As Boolean
        Dim zz As IntPtr, zz_d As IntPtr
        Dim hr As Int32, lr As Int32
        Dim b_in() As Byte, b_out() As Byte
        Dim ptr_ref As Integer
        Dim c_ins() As Byte, c_outs() As Byte
        Dim z As New z_stream
        Dim gchIn As GCHandle = New GCHandle(), gchOut As GCHandle = New GCHandle(), _
        gchzl As GCHandle = New GCHandle(), gchz As GCHandle = New GCHandle()
        Try
            Compress2 = False
            'variables for compresser
            ReDim b_in(s_in.Length)
            ReDim b_out(s_in.Length + 100)
            ReDim c_outs(output_length) : ReDim c_ins(input_length)
            ' The input is encoded with code page 1251, and the output is decoded with the same
            ' page so that the compressed bytes can travel as a string.
            b_in = System.Text.Encoding.GetEncoding(1251).GetBytes(s_in)
            ' All four objects are pinned so the native code can keep their addresses between
            ' calls; here c_outs (through gchOut) stages the input and c_ins (through gchIn)
            ' receives the output.
            gchz = GCHandle.Alloc(z, GCHandleType.Pinned)
            gchzl = GCHandle.Alloc(Z_version, GCHandleType.Pinned)
            gchOut = GCHandle.Alloc(c_outs, GCHandleType.Pinned)
            gchIn = GCHandle.Alloc(c_ins, GCHandleType.Pinned)

            z.zalloc = IntPtr.Zero
            z.opaque = IntPtr.Zero
            z.zfree = IntPtr.Zero
            z.avail_in = 0

            lr = Z_LEN
            z.avail_out = output_length
            z.next_out = gchIn.AddrOfPinnedObject

            zz = gchzl.AddrOfPinnedObject
            zz_d = gchz.AddrOfPinnedObject

            ' If init fails, the function exits still returning False, and the Finally block
            ' releases the handles.
            hr = deflateInit_(zz_d, level, zz, lr)

            If hr <> Z_OK Then
                Exit Function
            End If

            ptr_ref = 0 : s_count = 0

            res = True
            Do
                ' Feeds at most 32000 bytes per pass; an empty input string yields -1 at once and
                ' goes straight to the finishing loop.
                lr = NextLoad2(b_in, c_outs, ptr_ref)
                If lr < 0 Then Exit Do

                ' call load function from in Array to input if buffer
                z.next_in = gchOut.AddrOfPinnedObject
                z.avail_in = lr

                hr = deflate(zz_d, Z_NO_FLUSH)


                ' Whatever deflate wrote, which is 32000 minus the remaining avail_out, is
                ' appended to b_out at s_count before the output buffer is reset.
                s_count = s_count + NextSave2(c_ins, b_out, s_count, z.avail_out)
                z.avail_out = output_length
                'reinitialise output buffer
                z.next_out = gchIn.AddrOfPinnedObject

                If hr <> Z_OK Then Exit Do
            Loop While res

            'finlizing compression
            Do
                ' Z_FINISH is repeated until deflate stops returning Z_OK, which drains any output
                ' that did not fit in one buffer; Z_STREAM_END ends the loop normally.
                hr = deflate(zz_d, Z_FINISH)
                s_count = s_count + NextSave2(c_ins, b_out, s_count, z.avail_out)
                If hr <> Z_OK Then Exit Do
                z.avail_out = output_length
                z.next_out = gchIn.AddrOfPinnedObject
            Loop While res

            deflateEnd(zz_d)
            ' A negative code from the last deflate yields False and an empty s_out; deflateEnd
            ' has already run in either case.
            If hr >= 0 Then
                Compress2 = True
                s_out = System.Text.Encoding.GetEncoding(1251).GetString(b_out, 0, s_count)
            Else
                s_out = ""
            End If
        Catch ex As Exception
        Finally

            If gchz.IsAllocated Then
                gchz.Free()
            End If
            If gchzl.IsAllocated Then
                gchzl.Free()
            End If

            If gchIn.IsAllocated Then
                gchIn.Free()
            End If
            If gchOut.IsAllocated Then
                gchOut.Free()
            End If
            ReDim c_outs(0) : ReDim b_out(0) : ReDim c_ins(0) : ReDim b_in(0)
        End Try

    End Function

    ''' <summary>
    ''' Copies the next block of up to 32000 bytes from s_in at ptrcur into the start of s_out and
    ''' advances ptrcur; 70000 bytes arrive as 32000, 32000 and 6000, followed by -1.
    ''' </summary>
    Private Function NextLoad2(ByRef s_in() As Byte, ByRef s_out() As Byte, ByRef ptrcur As Integer) As Integer
        Dim ll As Integer


        NextLoad2 = -1
        If ptrcur >= s_in.Length Then Exit Function
        ll = s_in.Length - ptrcur
        If ll > 32000 Then ll = 32000
        Buffer.BlockCopy(s_in, ptrcur, s_out, 0, ll)
        ptrcur = ptrcur + ll
        NextLoad2 = ll
    End Function
    'save from OutBuff to BuffOut
    'return total saved
    Private Function NextSave2(ByRef s_in() As Byte, ByRef s_out() As Byte, ByVal start_idx As Integer, ByVal count As Integer) As Integer
        Dim lr As Integer
        ' count is the avail_out left by the native call, so 32000 minus it is the number of bytes
        ' just produced; with 31000 left, 1000 bytes are copied.
        lr = 32000 - count
        If lr > 0 Then
            ' Grows the destination to twice the needed end while keeping existing content, so
            ' repeated appends seldom reallocate.
            If start_idx + lr > s_out.Length Then ReDim Preserve s_out(2 * (start_idx + lr))
            Buffer.BlockCopy(s_in, 0, s_out, start_idx, lr)
        End If
        Return lr
    End Function

    '-----------------------------------------------------------------------
    'Function decompress stream by parts
    '
    Public Function Decompress2(ByRef s_in As String, ByRef s_out As String, ByRef s_count As Long) As Boolean
        ' Inflates s_in into s_out the same way Compress2 deflates, but with the staging roles
        ' swapped: c_ins takes each input block and c_outs receives the output. s_count is the
        ' decompressed length, and True means the last inflate result was non-negative.
        Dim res As Boolean
        Dim zz As IntPtr, zz_d As IntPtr
        Dim lr As Integer
        Dim hr As Int32
        Dim b_in() As Byte, b_out() As Byte
        Dim ptr_ref As Integer
        Dim c_ins() As Byte, c_outs() As Byte
        Dim z As New z_stream
        Dim gchIn As GCHandle = New GCHandle(), gchOut As GCHandle = New GCHandle(), _
        gchzl As GCHandle = New GCHandle(), gchz As GCHandle = New GCHandle()
        Try
            Decompress2 = False
            'variables for compresser
            ReDim b_in(s_in.Length)
            ' The starting output size is fifty times the input length; NextSave2 enlarges it when
            ' the data expands further.
            ReDim b_out(s_in.Length * 50)
            ReDim c_outs(output_length) : ReDim c_ins(input_length)
            b_in = System.Text.Encoding.GetEncoding(1251).GetBytes(s_in)
            gchz = GCHandle.Alloc(z, GCHandleType.Pinned)
            gchzl = GCHandle.Alloc(Z_version, GCHandleType.Pinned)
            gchOut = GCHandle.Alloc(c_outs, GCHandleType.Pinned)
            gchIn = GCHandle.Alloc(c_ins, GCHandleType.Pinned)

            z.zalloc = IntPtr.Zero
            z.opaque = IntPtr.Zero
            z.zfree = IntPtr.Zero
            z.avail_in = 0

            lr = Z_LEN
            z.avail_out = output_length
            z.next_out = gchOut.AddrOfPinnedObject

            zz = gchzl.AddrOfPinnedObject
            zz_d = gchz.AddrOfPinnedObject


            hr = inflateInit_(zz_d, zz, lr)

            If hr <> Z_OK Then
                Exit Function
            End If

            ptr_ref = 0 : s_count = 0

            res = True
            Do
                lr = NextLoad2(b_in, c_ins, ptr_ref)
                If lr < 0 Then Exit Do

                z.next_in = gchIn.AddrOfPinnedObject
                z.avail_in = lr

                hr = inflate(zz_d, Z_NO_FLUSH)


                ' s_count is a Long but is narrowed with CInt for indexing, so a result beyond
                ' Integer range raises an overflow that the Catch turns into a False result.
                s_count = s_count + NextSave2(c_outs, b_out, CInt(s_count), z.avail_out)
                z.avail_out = output_length
                'reinitialise output buffer
                z.next_out = gchOut.AddrOfPinnedObject

                If hr <> Z_OK Then Exit Do
            Loop While res

            'finlizing decompression (zlib 1.2 answers Z_FINISH with Z_BUF_ERROR while more than one buffer remains)
            Do
                ' With no new input, inflate keeps flushing pending output until it returns
                ' something other than Z_OK, such as Z_STREAM_END.
                hr = inflate(zz_d, Z_NO_FLUSH)
                s_count = s_count + NextSave2(c_outs, b_out, CInt(s_count), z.avail_out)
                If hr <> Z_OK Then Exit Do
                z.avail_out = output_length
                z.next_out = gchOut.AddrOfPinnedObject
            Loop While res

            inflateEnd(zz_d)
            If hr >= 0 Then
                Decompress2 = True
                s_out = System.Text.Encoding.GetEncoding(1251).GetString(b_out, 0, CInt(s_count))
            Else
                s_out = ""
            End If
        Catch ex As Exception
        Finally
            If gchz.IsAllocated Then
                gchz.Free()
            End If
            If gchzl.IsAllocated Then
                gchzl.Free()
            End If
            If gchIn.IsAllocated Then
                gchIn.Free()
            End If
            If gchOut.IsAllocated Then
                gchOut.Free()
            End If

            ReDim c_outs(0) : ReDim b_out(0) : ReDim c_ins(0) : ReDim b_in(0)
        End Try
    End Function
    '---------------------------------------------------------
    'build structure from received byte buffer
    '---------------------------------------------------------
    Private Function BulidStr(ByVal Buff() As Byte, ByVal MyType As System.Type) As Object
        Dim h_b As GCHandle, pData As Object
        ' Pins the received bytes and marshals them into a new instance of MyType; Buff must hold
        ' at least the marshaled size of that type, and the handle is freed once the copy is made.
        h_b = GCHandle.Alloc(Buff, GCHandleType.Pinned)

        pData = System.Runtime.InteropServices.Marshal.PtrToStructure(h_b.AddrOfPinnedObject, MyType)
        BulidStr = pData
        h_b.Free()
    End Function

End Module
