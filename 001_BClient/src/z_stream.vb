Imports System.Runtime.InteropServices

''' <summary>
''' zlib's z_stream as the platform's zlib lays it out: pointers and uLong are pointer-sized (LP64),
''' uInt and int are 32-bit. modZip pins it and hands its address to deflate/inflate.
''' </summary>
<StructLayout(LayoutKind.Sequential)>
Public Class z_stream
    Public next_in As IntPtr
    Public avail_in As Integer
    Public total_in As UIntPtr
    Public next_out As IntPtr
    Public avail_out As Integer
    Public total_out As UIntPtr
    Public msg As IntPtr
    Public state As IntPtr
    Public zalloc As IntPtr
    Public zfree As IntPtr
    Public opaque As IntPtr
    Public data_type As Integer
    Public adler As UIntPtr
    Public reserved As UIntPtr
End Class
