' Stand-in for System.Management (WMI), which Mono does not implement: compiled into BClient.
' Answers the one query BClient makes (Win32_NetworkAdapterConfiguration WHERE IPEnabled = True)
' with the MAC addresses of this machine's network interfaces that are up and have an IP address.
Imports System.Net.NetworkInformation

Namespace Global.System.Management

    Public Class ManagementObjectSearcher
        Private mQuery As String

        Public Sub New(ByVal queryString As String)
            mQuery = queryString
        End Sub

        Public Function [Get]() As ManagementObjectCollection
            Dim col As New ManagementObjectCollection
            For Each ni As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces()
                If ni.OperationalStatus <> OperationalStatus.Up OrElse ni.NetworkInterfaceType = NetworkInterfaceType.Loopback Then Continue For
                If ni.GetIPProperties().UnicastAddresses.Count = 0 Then Continue For
                Dim b() As Byte = ni.GetPhysicalAddress().GetAddressBytes()
                If b.Length = 0 Then Continue For
                Dim mo As New ManagementObject
                mo.Properties("MACAddress") = String.Join(":", Array.ConvertAll(b, Function(x) x.ToString("X2")))
                col.Add(mo)
            Next
            Return col
        End Function

        Public Sub Dispose()
            mQuery = Nothing
        End Sub
    End Class

    Public Class ManagementObjectCollection
        Inherits Collections.Generic.List(Of ManagementObject)

        Public Sub Dispose()
            Clear()
        End Sub
    End Class

    Public Class ManagementObject
        Friend Properties As New Collections.Generic.Dictionary(Of String, Object)

        Default Public ReadOnly Property Item(ByVal propertyName As String) As Object
            Get
                Return Properties(propertyName)
            End Get
        End Property

        Public Sub Dispose()
            Properties.Clear()
        End Sub
    End Class
End Namespace
