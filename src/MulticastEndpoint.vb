Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' One UDP socket of MulticastSample: bound to bindAddress:port with address reuse, member of each
''' multicast group of multicastJoinList on each interface of localInterfaceList. A unicast entry
''' of multicastJoinList is only a destination: it is not joined.
''' </summary>
Friend Class MulticastEndpoint
    Public bindAddress As IPAddress = IPAddress.Any
    Public localInterfaceList As New List(Of IPAddress)
    Public multicastJoinList As New List(Of IPAddress)
    Public Created As Boolean = False
    Public localport As Integer
    Public dataBuffer() As Byte
    Public mcastSocket As Socket

    Public Sub Create(ByVal port As Integer, ByVal bufferSize As Integer)
        mcastSocket = New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)
        mcastSocket.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
        mcastSocket.Bind(New IPEndPoint(bindAddress, port))
        For Each grp As IPAddress In multicastJoinList
            If (grp.GetAddressBytes()(0) And &HF0) = &HE0 Then
                For Each itf As IPAddress In localInterfaceList
                    mcastSocket.SetSocketOption(SocketOptionLevel.IP, SocketOptionName.AddMembership, New MulticastOption(grp, itf))
                Next
            End If
        Next
        localport = port
        ReDim dataBuffer(bufferSize - 1)
        Created = True
    End Sub

    ''' <summary>
    ''' The interface multicast frames leave from.
    ''' </summary>
    Public Sub SetSendInterface(ByVal itf As IPAddress)
        mcastSocket.SetSocketOption(SocketOptionLevel.IP, SocketOptionName.MulticastInterface, itf.GetAddressBytes())
    End Sub
End Class
