''' <summary>
''' Discovers and configures networked devices over UDP multicast. Callers first fill the address,
''' port and size properties, then call CreateListener and CreateSender to build one receive
''' endpoint and one send endpoint per local interface. After that they send request frames and
''' start a background receive loop. Every outgoing frame is a zeroed 250-byte buffer that opens
''' with an 8-byte header (4-byte magic, 2-byte id, 2-byte length of 242), followed by a frame-type
''' byte and type-specific fields; Sender, Signal, SetCfg and SetName each send one frame per
''' selected interface and per joined group. The receive loop polls each selected interface with an
''' 800 ms timeout, decodes each 257-byte reply into a stc_ResponseFrame and raises onNewDevice.
''' IP_JoinGroup, IP_Bind and SelectedNet are indexed in parallel, and MulticastGroup must hold at
''' least two addresses.
''' </summary>
Friend Class MulticastSample

    ''' <summary>
    ''' Magic value written as the first four bytes of Sender and Signal frames and read back into
    ''' FrameVM on receive; BitConverter writes it in the machine's byte order.
    ''' </summary>
    Public Const MULTICAST_FRAME_VM As UInt32 = &HFC947823UI
    Public Const MULTICAST_FRAME_ID As UInt16 = &H101
    ''' <summary>
    ''' Every outgoing buffer is 250 (&amp;HFA) bytes long; its length field carries 250 - 8 = 242,
    ''' the count of bytes after the header.
    ''' </summary>
    Public Const MULTICAST_SEND_LEN As UInt16 = &HFA
    ''' <summary>
    ''' The receive loop decodes only datagrams of exactly 257 (&amp;H101) bytes; the last field it
    ''' reads, a 200-byte name at offset 56, ends at offset 255.
    ''' </summary>
    Public Const MULTICAST_RECIVE_LEN As UInt16 = &H101
    ''' <summary>
    ''' The header is a 4-byte magic, a 2-byte id and a 2-byte length; the receive parser also uses
    ''' this value to step from the id field to the length field (4 + 8 - 6 = 6).
    ''' </summary>
    Public Const MULTICAST_HEAD_LEN As UInt16 = &H8

    ''' <summary>
    ''' Frame-type values go into the byte at offset 8. Search (0) is never written explicitly:
    ''' Sender leaves offset 8 at the zero left by ReDim.
    ''' </summary>
    Public Const MULTICAST_FRAME_TYPE_SET_CFG As Integer = 1
    Public Const MULTICAST_FRAME_TYPE_SIGNAL As Integer = 2
    Public Const MULTICAST_FRAME_TYPE_SEARCH As Integer = 0
    Public Const MULTICAST_FRAME_TYPE_SET_NAME As Integer = 3

    Public Const IP_MODE_OFF As Integer = 0
    Public Const IP_MODE_DHCP As Integer = 1
    Public Const IP_MODE_STATIC As Integer = 2
    Public Const IP_MODE_DHCP_SERVER As Integer = 3

    ''' <summary>
    ''' Values for the apply byte at offset 42; Signal, SetCfg and SetName all write ETH0 there.
    ''' </summary>
    Public Const MULTICAST_APPLY_ETH0 As Integer = 0
    Public Const MULTICAST_APPLY_ETH1 As Integer = 1
    Public Const MULTICAST_APPLY_ETH_BOTH As Integer = 2

    ''' <summary>
    ''' One entry per local interface. Its length sets how many listener and sender endpoints are
    ''' built and how many entries every loop walks, so IP_Bind and SelectedNet must be at least as
    ''' long.
    ''' </summary>
    Private m_IP_JoinGroup() As String
    Private m_IP_Bind() As String
    ''' <summary>
    ''' Only indices 0 and 1 are read: each endpoint joins both groups, and the send methods address
    ''' both.
    ''' </summary>
    Private m_MulticastGroup() As String

    Private m_Port As String
    Private m_Size As String
    Private m_Text As String
    Private m_Count As String
    ''' <summary>
    ''' Selects, by index, which interfaces send and listen; the worker thread reads it afresh on
    ''' every pass, so changes take effect on the next pass.
    ''' </summary>
    Private m_bSelectedNet() As Boolean
    ''' <summary>
    ''' Receive endpoints built by CreateListener and polled by m_bw_DoWork.
    ''' </summary>
    Private mcastEndpoint_List() As MulticastEndpoint
    ''' <summary>
    ''' Send endpoints built by CreateSender; each send method rebuilds the endpoint's dataBuffer
    ''' before every SendTo.
    ''' </summary>
    Private mcastEndpoint_Send() As MulticastEndpoint
    ''' <summary>
    ''' True while a worker is running; it stops StartListener from starting a second loop and makes
    ''' StopListener a no-op when nothing runs.
    ''' </summary>
    Private m_bStartListener As Boolean = False

    Private m_lstDev() As stc_ResponseFrame

    Property IP_JoinGroup As String()
        Get
            Return m_IP_JoinGroup
        End Get
        Set(ByVal value As String())
            m_IP_JoinGroup = value
        End Set
    End Property

    Property IP_Bind As String()
        Get
            Return m_IP_Bind
        End Get
        Set(ByVal value As String())
            m_IP_Bind = value
        End Set
    End Property

    Property MulticastGroup As String()
        Get
            Return m_MulticastGroup
        End Get
        Set(ByVal value As String())
            m_MulticastGroup = value
        End Set
    End Property

    ''' <summary>
    ''' Parsed as an Integer by the Create methods; the send methods address each group on the
    ''' endpoint's localport.
    ''' </summary>
    Property Port() As String
        Get
            Return m_Port
        End Get
        Set(ByVal value As String)
            m_Port = value
        End Set
    End Property

    ''' <summary>
    ''' Parsed with Convert.ToInt32 and passed to each endpoint's Create; a non-numeric value throws
    ''' FormatException out of CreateListener or CreateSender.
    ''' </summary>
    Property Size() As String
        Get
            Return m_Size
        End Get
        Set(ByVal value As String)
            m_Size = value
        End Set
    End Property

    Property Text() As String
        Get
            Return m_Text
        End Get
        Set(ByVal value As String)
            m_Text = value
        End Set
    End Property

    Property Count() As String
        Get
            Return m_Count
        End Get
        Set(ByVal value As String)
            m_Count = value
        End Set
    End Property

    Property SelectedNet As Boolean()
        Get
            Return m_bSelectedNet
        End Get
        Set(ByVal value As Boolean())
            m_bSelectedNet = value
        End Set
    End Property

    ''' <summary>
    ''' The event fires on the BackgroundWorker thread, not the caller's, so handlers that touch UI
    ''' controls must marshal back to the UI thread.
    ''' </summary>
    Public Delegate Sub onNewDeviceEventHandler(ByVal Device As stc_ResponseFrame)
    Public Event onNewDevice As onNewDeviceEventHandler

    ''' <summary>
    ''' Builds one receive endpoint per IP_JoinGroup entry. Each is bound to the matching IP_Bind
    ''' address, uses the JoinGroup address as its local interface and joins MulticastGroup(0) and
    ''' (1). It must run before StartListener, because the worker reads mcastEndpoint_List.
    ''' </summary>
    Public Sub CreateListener()
        Dim iSize As Integer

        ReDim mcastEndpoint_List(m_IP_JoinGroup.Length - 1)
        For i = 0 To m_IP_JoinGroup.Length - 1
            mcastEndpoint_List(i) = Nothing
            mcastEndpoint_List(i) = New MulticastEndpoint
            iSize = MULTICAST_RECIVE_LEN

            'Listener
            mcastEndpoint_List(i).bindAddress = Net.IPAddress.Parse(m_IP_Bind(i))
            mcastEndpoint_List(i).localInterfaceList.Add(Net.IPAddress.Parse(m_IP_JoinGroup(i)))
            mcastEndpoint_List(i).multicastJoinList.Add(Net.IPAddress.Parse(m_MulticastGroup(0)))
            mcastEndpoint_List(i).multicastJoinList.Add(Net.IPAddress.Parse(m_MulticastGroup(1)))

            ' Round trip String to Integer to String: it throws FormatException for non-numeric
            ' input and writes the normalized digits back through Port, so " 5000" becomes "5000".
            Port = Convert.ToInt32(m_Port)
            iSize = Convert.ToInt32(m_Size)
            If (Not mcastEndpoint_List(i).Created) Then
                mcastEndpoint_List(i).Create(Port, iSize)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Same construction as CreateListener, but into a separate array, so sending and receiving use
    ''' different endpoints; the send methods read localport and localInterfaceList(0) from these.
    ''' </summary>
    Public Sub CreateSender()
        Dim iSize As Integer

        ReDim mcastEndpoint_Send(m_IP_JoinGroup.Length - 1)
        For i = 0 To m_IP_JoinGroup.Length - 1
            iSize = MULTICAST_SEND_LEN
            mcastEndpoint_Send(i) = Nothing
            mcastEndpoint_Send(i) = New MulticastEndpoint

            'Sender
            mcastEndpoint_Send(i).bindAddress = Net.IPAddress.Parse(m_IP_Bind(i))
            mcastEndpoint_Send(i).localInterfaceList.Add(Net.IPAddress.Parse(m_IP_JoinGroup(i)))
            mcastEndpoint_Send(i).multicastJoinList.Add(Net.IPAddress.Parse(m_MulticastGroup(0)))
            mcastEndpoint_Send(i).multicastJoinList.Add(Net.IPAddress.Parse(m_MulticastGroup(1)))

            Port = Convert.ToInt32(m_Port)
            iSize = Convert.ToInt32(m_Size)
            If (Not mcastEndpoint_Send(i).Created) Then
                mcastEndpoint_Send(i).Create(Port, iSize)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Empties m_lstDev and, unless a worker is already running, starts a new BackgroundWorker.
    ''' Because m_bw is declared WithEvents, assigning the new instance attaches m_bw_DoWork through
    ''' its Handles clause.
    ''' </summary>
    Public Sub StartListener()
        ReDim m_lstDev(-1)
        If m_bStartListener = False Then
            m_bw = New System.ComponentModel.BackgroundWorker
            m_bw.WorkerSupportsCancellation = True

            m_bw.RunWorkerAsync()
            m_bStartListener = True
        End If
    End Sub


    ''' <summary>
    ''' CancelAsync only sets CancellationPending. The loop sees it at the top of its next pass,
    ''' which can take up to 800 ms per selected interface while ReceiveFrom waits. Dispose does not
    ''' end that thread, and clearing the flag at once lets StartListener start a new worker before
    ''' the old pass finishes.
    ''' </summary>
    Public Sub StopListener()
        If m_bStartListener = True Then
            m_bw.CancelAsync()
            m_bw.Dispose()
            m_bStartListener = False
        End If
    End Sub

    ''' <summary>
    ''' Sends a search request: for each selected interface and each joined group it sends a
    ''' 250-byte frame holding only the header, so the type byte at offset 8 stays zero. Replies
    ''' arrive through the listener. A SocketException skips only that destination; any other
    ''' exception ends the whole call silently in the outer Try.
    ''' </summary>
    Public Sub Sender()
        Try
            Dim remoteEndpoint As Net.IPEndPoint
            Dim index As Integer

            For i = 0 To m_IP_JoinGroup.Length - 1
                If (m_bSelectedNet(i)) Then
                    For j = 0 To mcastEndpoint_Send(i).multicastJoinList.Count - 1
                        ' The destination is the group address with the endpoint's own localport,
                        ' so frames go to the same port number the endpoint uses.
                        remoteEndpoint = New Net.IPEndPoint(mcastEndpoint_Send(i).multicastJoinList.Item(j), mcastEndpoint_Send(i).localport)

                        index = 0
                        ' Sets the outgoing multicast interface to the endpoint's first local
                        ' interface, so the datagram leaves through that network even when several
                        ' are up.
                        mcastEndpoint_Send(i).SetSendInterface(mcastEndpoint_Send(i).localInterfaceList.Item(0))
                        Try
                            ' ReDim without Preserve allocates a zeroed 250-byte buffer for every
                            ' destination, so every byte not written below goes out as zero.
                            ReDim mcastEndpoint_Send(i).dataBuffer(MULTICAST_SEND_LEN - 1)

                            'FrameId
                            Array.Copy(BitConverter.GetBytes(MULTICAST_FRAME_VM), 0, mcastEndpoint_Send(i).dataBuffer, index, 4)
                            index = index + 4

                            'Id
                            Array.Copy(BitConverter.GetBytes(MULTICAST_FRAME_ID), 0, mcastEndpoint_Send(i).dataBuffer, index, 2)
                            index = index + 2

                            'Frame Len
                            Array.Copy(BitConverter.GetBytes(MULTICAST_SEND_LEN - MULTICAST_HEAD_LEN), 0, mcastEndpoint_Send(i).dataBuffer, index, 2)
                            index = index + 2

                            mcastEndpoint_Send(i).mcastSocket.SendTo(mcastEndpoint_Send(i).dataBuffer, remoteEndpoint)
                        Catch ex As System.Net.Sockets.SocketException
                        End Try
                    Next
                End If
            Next
        Catch ex As Exception
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Sends a type-2 frame to the device whose MAC is given as six colon-separated hex parts, such
    ''' as "0:1A:2B:C:4D:5E", the form the receive loop builds. Layout: header at 0-7, type at 8,
    ''' SignalMode at 9, zeros at 10-41, apply byte at 42 and MAC at 43-48. Only SocketException is
    ''' caught, so a MAC with fewer than six parts, a non-hex part or a SignalMode outside 0-255
    ''' throws out of Signal.
    ''' </summary>
    Public Sub Signal(ByVal MacAddress As String, ByVal SignalMode As Integer)

        For i = 0 To m_IP_JoinGroup.Length - 1
            If (m_bSelectedNet(i)) Then
                For j = 0 To mcastEndpoint_Send(i).multicastJoinList.Count - 1
                    Dim remoteEndpoint As Net.IPEndPoint
                    Dim index As Integer
                    Dim macString() As String


                    remoteEndpoint = New Net.IPEndPoint(mcastEndpoint_Send(i).multicastJoinList.Item(j), mcastEndpoint_Send(i).localport)
                    index = 0
                    mcastEndpoint_Send(i).SetSendInterface(mcastEndpoint_Send(i).localInterfaceList.Item(0))
                    Try
                        ReDim mcastEndpoint_Send(i).dataBuffer(MULTICAST_SEND_LEN - 1)

                        'FrameId
                        Array.Copy(BitConverter.GetBytes(MULTICAST_FRAME_VM), 0, mcastEndpoint_Send(i).dataBuffer, index, 4)
                        index = index + 4

                        'Id
                        Array.Copy(BitConverter.GetBytes(MULTICAST_FRAME_ID), 0, mcastEndpoint_Send(i).dataBuffer, index, 2)
                        index = index + 2

                        'Frame Len
                        Array.Copy(BitConverter.GetBytes(MULTICAST_SEND_LEN - MULTICAST_HEAD_LEN), 0, mcastEndpoint_Send(i).dataBuffer, index, 2)
                        index = index + 2

                        'SignalMode
                        mcastEndpoint_Send(i).dataBuffer(index) = MULTICAST_FRAME_TYPE_SIGNAL
                        index = index + 1

                        'Network selected
                        mcastEndpoint_Send(i).dataBuffer(index) = SignalMode
                        ' Skipping 33 from offset 9 lands on 42. That is where SetCfg puts its
                        ' apply byte when the frame carries two interfaces (9 + 2 × 13 + 7 = 42).
                        index = index + 33

                        'Ethernet
                        mcastEndpoint_Send(i).dataBuffer(index) = MULTICAST_APPLY_ETH0
                        index = index + 1

                        'Mac Address
                        macString = Split(MacAddress, ":")
                        For m = 0 To 5
                            mcastEndpoint_Send(i).dataBuffer(index) = Byte.Parse(macString(m), System.Globalization.NumberStyles.HexNumber)
                            index = index + 1
                        Next

                        mcastEndpoint_Send(i).mcastSocket.SendTo(mcastEndpoint_Send(i).dataBuffer, remoteEndpoint)
                    Catch ex As System.Net.Sockets.SocketException
                    End Try
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Copies every field of sToCopy into sDest and gives sDest a new eth array, so later edits to
    ''' sDest's eth entries leave the source unchanged. Each mac_address array is still shared by
    ''' reference. sToCopy.eth must not be Nothing, because its Length is read.
    ''' </summary>
    Public Sub CloneResponse(ByRef sDest As stc_ResponseFrame, ByVal sToCopy As stc_ResponseFrame)
        sDest.FrameVM = sToCopy.FrameVM
        sDest.FrameLen = sToCopy.FrameLen
        sDest.Id = sToCopy.Id
        sDest.blink_on = sToCopy.blink_on
        sDest.bridged = sToCopy.bridged
        sDest.cport = sToCopy.cport
        sDest.device_name = sToCopy.device_name
        sDest.frame_type = sToCopy.frame_type
        sDest.hw_type = sToCopy.hw_type
        sDest.primary_eth = sToCopy.primary_eth
        sDest.proto_baud = sToCopy.proto_baud
        sDest.proto_port = sToCopy.proto_port
        sDest.remote = sToCopy.remote
        ReDim sDest.eth(sToCopy.eth.Length - 1)
        For i = 0 To sDest.eth.Length - 1
            sDest.eth(i).gateway = sToCopy.eth(i).gateway
            sDest.eth(i).ipaddr = sToCopy.eth(i).ipaddr
            sDest.eth(i).ip_mode = sToCopy.eth(i).ip_mode
            sDest.eth(i).mac_address = sToCopy.eth(i).mac_address
            sDest.eth(i).netmask = sToCopy.eth(i).netmask
            sDest.eth(i).sMacAddres = sToCopy.eth(i).sMacAddres
        Next

    End Sub

    ''' <summary>
    ''' Sends a type-1 frame built from Param. The header magic and id come from Param, so a frame
    ''' built from a received response repeats the values that device sent. Then, for each eth
    ''' entry, come 13 bytes (mode, address, netmask, gateway), followed by bridged, primary, a
    ''' fixed byte 2, cport, proto port, baud, the ETH0 apply byte, eth(0)'s MAC and the UTF-8
    ''' device name. With two eth entries the name starts at offset 49, leaving room for 201 bytes.
    ''' </summary>
    Public Sub SetCfg(ByVal Param As stc_ResponseFrame)
        For i = 0 To m_IP_JoinGroup.Length - 1
            If (m_bSelectedNet(i)) Then
                For j = 0 To mcastEndpoint_Send(i).multicastJoinList.Count - 1
                    Dim remoteEndpoint As Net.IPEndPoint
                    Dim index As Integer
                    Dim macString() As String
                    Dim bDevName() As Byte
                    Dim encoder As New System.Text.UTF8Encoding

                    remoteEndpoint = New Net.IPEndPoint(mcastEndpoint_Send(i).multicastJoinList.Item(j), mcastEndpoint_Send(i).localport)
                    index = 0
                    mcastEndpoint_Send(i).SetSendInterface(mcastEndpoint_Send(i).localInterfaceList.Item(0))
                    Try
                        ReDim mcastEndpoint_Send(i).dataBuffer(MULTICAST_SEND_LEN - 1)

                        'FrameId
                        Array.Copy(BitConverter.GetBytes(Param.FrameVM), 0, mcastEndpoint_Send(i).dataBuffer, index, 4)
                        index = index + 4

                        'Id
                        Array.Copy(BitConverter.GetBytes(Param.Id), 0, mcastEndpoint_Send(i).dataBuffer, index, 2)
                        index = index + 2

                        'Frame Len
                        Array.Copy(BitConverter.GetBytes(MULTICAST_SEND_LEN - MULTICAST_HEAD_LEN), 0, mcastEndpoint_Send(i).dataBuffer, index, 2)
                        index = index + 2

                        'FrameType
                        mcastEndpoint_Send(i).dataBuffer(index) = MULTICAST_FRAME_TYPE_SET_CFG
                        index = index + 1

                        'Ethernet0
                        For k = 0 To Param.eth.Length - 1
                            mcastEndpoint_Send(i).dataBuffer(index) = Param.eth(k).ip_mode
                            index = index + 1

                            Array.Copy(Net.IPAddress.Parse(Param.eth(k).ipaddr).GetAddressBytes, 0, mcastEndpoint_Send(i).dataBuffer, index, 4)
                            index = index + 4

                            Array.Copy(Net.IPAddress.Parse(Param.eth(k).netmask).GetAddressBytes, 0, mcastEndpoint_Send(i).dataBuffer, index, 4)
                            index = index + 4

                            Array.Copy(Net.IPAddress.Parse(Param.eth(k).gateway).GetAddressBytes, 0, mcastEndpoint_Send(i).dataBuffer, index, 4)
                            index = index + 4
                        Next

                        'Bridged
                        mcastEndpoint_Send(i).dataBuffer(index) = Param.bridged
                        index = index + 1

                        'PrimaryEth
                        mcastEndpoint_Send(i).dataBuffer(index) = Param.primary_eth
                        index = index + 1

                        'netbetwork type
                        mcastEndpoint_Send(i).dataBuffer(index) = &H2
                        index = index + 1

                        'cPort
                        Array.Copy(BitConverter.GetBytes(Param.cport), 0, mcastEndpoint_Send(i).dataBuffer, index, 2)
                        index = index + 2

                        'Port
                        mcastEndpoint_Send(i).dataBuffer(index) = Param.proto_port
                        index = index + 1

                        'Baund
                        mcastEndpoint_Send(i).dataBuffer(index) = Param.proto_baud
                        index = index + 1

                        'Ethernet
                        mcastEndpoint_Send(i).dataBuffer(index) = MULTICAST_APPLY_ETH0
                        index = index + 1

                        'Mac Address
                        macString = Split(Param.eth(0).sMacAddres, ":")
                        For m = 0 To 5
                            mcastEndpoint_Send(i).dataBuffer(index) = Byte.Parse(macString(m), System.Globalization.NumberStyles.HexNumber)
                            index = index + 1
                        Next

                        bDevName = encoder.GetBytes(Param.device_name)
                        ' A name over 201 UTF-8 bytes does not fit after offset 49, so Array.Copy
                        ' throws ArgumentException, which is not caught here.
                        Array.Copy(bDevName, 0, mcastEndpoint_Send(i).dataBuffer, index, bDevName.Length)

                        ' Sounds once per destination, just before each send.
                        Beep()
                        mcastEndpoint_Send(i).mcastSocket.SendTo(mcastEndpoint_Send(i).dataBuffer, remoteEndpoint)
                    Catch ex As System.Net.Sockets.SocketException
                    End Try
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Uses the same byte layout as SetCfg with frame type 3, so the frame carries the full set of
    ''' configuration fields along with the name; unlike SetCfg, it also beeps when a send fails.
    ''' </summary>
    Public Sub SetName(ByVal Param As stc_ResponseFrame)
        For i = 0 To m_IP_JoinGroup.Length - 1
            If (m_bSelectedNet(i)) Then
                For j = 0 To mcastEndpoint_Send(i).multicastJoinList.Count - 1
                    Dim remoteEndpoint As Net.IPEndPoint
                    Dim index As Integer
                    Dim macString() As String
                    Dim bDevName() As Byte
                    Dim encoder As New System.Text.UTF8Encoding

                    remoteEndpoint = New Net.IPEndPoint(mcastEndpoint_Send(i).multicastJoinList.Item(j), mcastEndpoint_Send(i).localport)
                    index = 0
                    mcastEndpoint_Send(i).SetSendInterface(mcastEndpoint_Send(i).localInterfaceList.Item(0))
                    Try
                        ReDim mcastEndpoint_Send(i).dataBuffer(MULTICAST_SEND_LEN - 1)

                        'FrameId
                        Array.Copy(BitConverter.GetBytes(Param.FrameVM), 0, mcastEndpoint_Send(i).dataBuffer, index, 4)
                        index = index + 4

                        'Id
                        Array.Copy(BitConverter.GetBytes(Param.Id), 0, mcastEndpoint_Send(i).dataBuffer, index, 2)
                        index = index + 2

                        'Frame Len
                        Array.Copy(BitConverter.GetBytes(MULTICAST_SEND_LEN - MULTICAST_HEAD_LEN), 0, mcastEndpoint_Send(i).dataBuffer, index, 2)
                        index = index + 2

                        'FrameType
                        mcastEndpoint_Send(i).dataBuffer(index) = MULTICAST_FRAME_TYPE_SET_NAME
                        index = index + 1

                        'Ethernet0
                        For k = 0 To Param.eth.Length - 1
                            mcastEndpoint_Send(i).dataBuffer(index) = Param.eth(k).ip_mode
                            index = index + 1

                            Array.Copy(Net.IPAddress.Parse(Param.eth(k).ipaddr).GetAddressBytes, 0, mcastEndpoint_Send(i).dataBuffer, index, 4)
                            index = index + 4

                            Array.Copy(Net.IPAddress.Parse(Param.eth(k).netmask).GetAddressBytes, 0, mcastEndpoint_Send(i).dataBuffer, index, 4)
                            index = index + 4

                            Array.Copy(Net.IPAddress.Parse(Param.eth(k).gateway).GetAddressBytes, 0, mcastEndpoint_Send(i).dataBuffer, index, 4)
                            index = index + 4
                        Next

                        'Bridged
                        mcastEndpoint_Send(i).dataBuffer(index) = Param.bridged
                        index = index + 1

                        'PrimaryEth
                        mcastEndpoint_Send(i).dataBuffer(index) = Param.primary_eth
                        index = index + 1

                        'netbetwork type
                        mcastEndpoint_Send(i).dataBuffer(index) = &H2
                        index = index + 1

                        'cPort
                        Array.Copy(BitConverter.GetBytes(Param.cport), 0, mcastEndpoint_Send(i).dataBuffer, index, 2)
                        index = index + 2

                        'Port
                        mcastEndpoint_Send(i).dataBuffer(index) = Param.proto_port
                        index = index + 1

                        'Baund
                        mcastEndpoint_Send(i).dataBuffer(index) = Param.proto_baud
                        index = index + 1

                        'Ethernet
                        mcastEndpoint_Send(i).dataBuffer(index) = MULTICAST_APPLY_ETH0
                        index = index + 1

                        'Mac Address
                        macString = Split(Param.eth(0).sMacAddres, ":")
                        For m = 0 To 5
                            mcastEndpoint_Send(i).dataBuffer(index) = Byte.Parse(macString(m), System.Globalization.NumberStyles.HexNumber)
                            index = index + 1
                        Next

                        bDevName = encoder.GetBytes(Param.device_name)
                        Array.Copy(bDevName, 0, mcastEndpoint_Send(i).dataBuffer, index, bDevName.Length)
                        Beep()
                        mcastEndpoint_Send(i).mcastSocket.SendTo(mcastEndpoint_Send(i).dataBuffer, remoteEndpoint)
                    Catch ex As System.Net.Sockets.SocketException
                        Beep()
                    End Try
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Replaced on each StartListener; WithEvents moves the DoWork handler to whichever instance is
    ''' current.
    ''' </summary>
    Private WithEvents m_bw As System.ComponentModel.BackgroundWorker

    ''' <summary>
    ''' Polls the selected receive endpoints in turn until cancellation is requested. Each
    ''' ReceiveFrom waits up to 800 ms, and a timeout arrives as a SocketException, which is printed
    ''' before the loop moves to the next interface. Only SocketException is caught, so any other
    ''' error, such as a missing listener array, ends the worker.
    ''' </summary>
    Private Sub m_bw_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles m_bw.DoWork
        Dim stcResponse As stc_ResponseFrame

        ' Two interface slots with six MAC bytes each, matching the two blocks the parser reads.
        ReDim stcResponse.eth(1)
        ReDim stcResponse.eth(0).mac_address(5)
        ReDim stcResponse.eth(1).mac_address(5)

        ' The worker's own flag: after StopListener and StartListener m_bw is the next worker.
        While Not CType(sender, System.ComponentModel.BackgroundWorker).CancellationPending
            Dim RecvCount As Integer
            For i = 0 To m_IP_JoinGroup.Length - 1
                If (m_bSelectedNet(i)) Then
                    Try
                        Dim localEndpoint As New Net.IPEndPoint(mcastEndpoint_List(i).localInterfaceList.Item(0), 0)
                        Dim FromEP As Net.EndPoint = localEndpoint
                        Dim index As Integer = 0

                        ' Resetting to Nothing and then allocating new eth and MAC arrays on every
                        ' pass means a frame already passed to onNewDevice keeps its own arrays
                        ' and is not overwritten by the next datagram.
                        stcResponse = Nothing
                        ReDim stcResponse.eth(1)
                        ReDim stcResponse.eth(0).mac_address(5)
                        ReDim stcResponse.eth(1).mac_address(5)
                        mcastEndpoint_List(i).mcastSocket.ReceiveTimeout = 800
                        ' ReDim without Preserve, at the same length, zeroes the buffer before
                        ' each receive, so no bytes from an earlier datagram remain.
                        ReDim mcastEndpoint_List(i).dataBuffer(mcastEndpoint_List(i).dataBuffer.Length - 1)
                        RecvCount = mcastEndpoint_List(i).mcastSocket.ReceiveFrom(mcastEndpoint_List(i).dataBuffer, FromEP)
                        ' Datagrams of any other length are dropped without notice.
                        If (RecvCount = MULTICAST_RECIVE_LEN) Then
                            localEndpoint = CType(FromEP, Net.IPEndPoint)
                            Dim b(mcastEndpoint_List(i).dataBuffer.Length - 1) As Byte

                            'Document
                            Array.Copy(mcastEndpoint_List(i).dataBuffer, b, mcastEndpoint_List(i).dataBuffer.Length - 1)

                            'Id
                            stcResponse.FrameVM = BitConverter.ToUInt32(b, index)
                            index = index + 4

                            'Frame_Id
                            stcResponse.Id = BitConverter.ToUInt16(b, index)
                            ' Advances by 8 - 6 = 2, from offset 4 to offset 6, where the length
                            ' field sits.
                            index = index + MULTICAST_HEAD_LEN - 6

                            'Frame Len
                            stcResponse.FrameLen = BitConverter.ToUInt16(b, index)
                            index = index + 2

                            'FrameType
                            stcResponse.frame_type = b(index)
                            index = index + 1

                            'Ethernet0
                            Dim ip As UInt32
                            ' Each interface block is 19 bytes (mode 1, address 4, netmask 4,
                            ' gateway 4, MAC 6), so the two blocks span offsets 9 to 46 and the
                            ' fields after them start at 47.
                            For j = 0 To 1
                                stcResponse.eth(j).ip_mode = b(index)
                                index = index + 1

                                ip = BitConverter.ToUInt32(b, index)
                                stcResponse.eth(j).ipaddr = (New Net.IPAddress(BitConverter.GetBytes(ip))).ToString
                                index = index + 4

                                ip = BitConverter.ToUInt32(b, index)
                                stcResponse.eth(j).netmask = (New Net.IPAddress(BitConverter.GetBytes(ip))).ToString
                                index = index + 4

                                ip = BitConverter.ToUInt32(b, index)
                                stcResponse.eth(j).gateway = (New Net.IPAddress(BitConverter.GetBytes(ip))).ToString
                                index = index + 4

                                'Ethernet0Mac
                                stcResponse.eth(j).sMacAddres = ""
                                For i2 = 0 To 5
                                    stcResponse.eth(j).mac_address(i2) = b(index)
                                    If (i2 = 5) Then
                                        ' Hex does not pad, so bytes 00 1A 0C give "0:1A:C";
                                        ' Signal, SetCfg and SetName parse this form back with
                                        ' Byte.Parse.
                                        stcResponse.eth(j).sMacAddres += Hex(stcResponse.eth(j).mac_address(i2))
                                    Else
                                        stcResponse.eth(j).sMacAddres += Hex(stcResponse.eth(j).mac_address(i2)) & ":"
                                    End If
                                    index = index + 1
                                Next
                            Next

                            'Bridged
                            stcResponse.bridged = b(index)
                            index = index + 1

                            'PrimaryEth
                            stcResponse.primary_eth = b(index)
                            index = index + 1

                            'HwType
                            stcResponse.hw_type = b(index)
                            index = index + 1

                            'remote
                            stcResponse.remote = b(index)
                            index = index + 1

                            ' Two bytes at offsets 51-52, read in BitConverter order.
                            stcResponse.cport = BitConverter.ToUInt16(b, index)
                            index = index + 2

                            stcResponse.proto_port = b(index)
                            index = index + 1

                            stcResponse.proto_baud = b(index)
                            index = index + 1

                            stcResponse.blink_on = b(index)
                            index = index + 1

                            'Comment
                            stcResponse.device_name = System.Text.Encoding.UTF8.GetString(b, index, 200)

                            ' Sounds once for each decoded reply.
                            Beep()

                            ' One event for each accepted datagram, with no duplicate check, so a
                            ' device heard on both groups or on several interfaces is reported
                            ' more than once.
                            RaiseEvent onNewDevice(stcResponse)
                        End If

                    Catch ex As System.Net.Sockets.SocketException
                        Debug.Print(ex.Message)
                    End Try
                End If
            Next
        End While
        ' Marks the run as cancelled, so RunWorkerCompleted reports Cancelled after a normal stop.
        e.Cancel = True
    End Sub
End Class
