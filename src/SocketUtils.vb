' Enables TCP keep-alive so a dead peer is noticed within roughly the given seconds. SetKeepAlive
' gets the probe count from KeepAliveProbes, splits the timeout into an idle time and a probe
' interval, and sends them through IOControl as bytes packed by StructToByteArray.
Imports Microsoft.Win32
Imports System.Net.Sockets
Imports System.Runtime.InteropServices

Class SocketUtils

    ''' <summary>
    ''' The field order and UInt32 sizes make up the 12-byte buffer that KeepAliveValues reads.
    ''' </summary>
    Private Structure tcp_keepalive
        Dim onoff As UInt32
        Dim keepalivetime As UInt32
        Dim keepaliveinterval As UInt32
    End Structure

    Public Shared Function StructToByteArray(Of T As Structure)(s As T) As Byte()
        Dim size = Marshal.SizeOf(GetType(T))
        Dim ptr = Marshal.AllocHGlobal(size)
        Dim data(size - 1) As Byte
        Marshal.StructureToPtr(s, ptr, False)
        Marshal.Copy(ptr, data, 0, size)
        Marshal.FreeHGlobal(ptr)
        Return data
    End Function

    '
    ' Default value is 10.
    '
    Public Shared ReadOnly Property KeepAliveProbes As Integer
        Get
            Using regkey As RegistryKey = Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\services\Tcpip\Parameters", False)
                Return regkey.GetValue("TcpMaxDataRetransmissions", 10)
            End Using
        End Get
    End Property

    Public Shared Sub SetKeepAlive(sock As Socket, timeout_secs As Integer)
        Dim probes = KeepAliveProbes
        If timeout_secs <= 0 Then
            sock.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.KeepAlive, False)
            Return
        End If

        sock.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.KeepAlive, True)
        Dim tcp As New tcp_keepalive
        tcp.onoff = 1UI
        ' Half the timeout is idle time. The probes share the other half: with 60 seconds and 10
        ' probes, time is 30000 ms and interval is 3000 ms.
        tcp.keepalivetime = CType(timeout_secs * 1000 / 2, UInteger)
        tcp.keepaliveinterval = CType(timeout_secs * 1000 / 2 / probes, UInteger)
        sock.IOControl(IOControlCode.KeepAliveValues, StructToByteArray(tcp), Nothing)
    End Sub

    Public Shared Sub SetKeepAlive(tcpclient As TcpClient, timeout_secs As Integer)
        SetKeepAlive(tcpclient.Client, timeout_secs)
    End Sub

End Class
