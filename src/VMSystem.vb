#Region "Imports"

Imports CymeLio.VMInstruments
Imports System.ComponentModel
Imports System.ComponentModel.ComponentResourceManager
Imports System.Runtime.InteropServices.ComTypes
Imports System.Runtime.Remoting
Imports System.Threading
Imports System.Xml.Serialization
Imports System.IO
Imports System.Net.Sockets
Imports System.Net
Imports System.Management

#End Region ' Imports

''' <summary>
''' Connects the HMI to a SCADA process over TCP, launching that process locally when needed, and
''' exchanges framed binary commands with it. OpenConnection sets up the command socket in
''' m_tcpClient, registers an HMI ID and starts a one-second timer that raises OnScadaDisconnect
''' when the link drops; CloseConnection undoes all of this and may stop the SCADA process. Each
''' request/reply goes through ScadaDataExchange, which sends a payload framed by ScadaPrepCmd
''' (short "FCMD" header) or ScadaPrepECmd (extended header with a 16-bit length) and waits in
''' BufferRead for an "RSPT" or "ERS" reply whose checksum BufferDecode checks. The first payload
''' byte of every reply is an eBck_Result status, so callers copy data from index 1. When
''' OpenTcpListenerCnn starts it, a background worker on a second socket (port + 1) updates the
''' service, backup and rack flags from SCADA notifications.
''' </summary>
Public Class VMSystem
    Implements IDisposable

#Region "Structure Scada"

#Region "scada headder"
    'Vm2x Scada protocol commands
    Public Const SCADA_CCMD_SCAN As Byte = &H53        ' ASCII 'S'
    Public Const SCADA_CCMD_FORCESCAN As Byte = &H46   ' ASCII 'F'
    Public Const SCADA_CCMD_SELPOLL As Byte = &H50     ' ASCII 'P'
    Public Const SCADA_CCMD_RD As Byte = &H52          ' ASCII 'R'
    Public Const SCADA_CCMD_WR As Byte = &H57          ' ASCII 'W'
    Public Const SCADA_CCMD_RESTART As Byte = &H43     ' ASCII 'C'
    Public Const SCADA_CCMD_QUIT As Byte = &H51        ' ASCII 'Q'
    Public Const SCADA_CCMD_FORCEQUIT As Byte = &H5A   ' ASCII 'Z'
    Public Const SCADA_CCMD_SETID As Byte = &H49       ' ASCII 'I'

    Public Const SCADA_CCMD_MLKR As Byte = &H4A        ' ASCII 'J' 
    Public Const SCADA_CCMD_CLOSE As Byte = &H63       ' ASCII 'c'
    Public Const SCADA_CCMD_OPEN As Byte = &H6F        ' ASCII 'o'

    Public Const SCADA_CCMD_CNGP As Byte = &H55        ' ASCII 'U' Change page for disable access to command manual device or parameters
    Public Const SCADA_CCMD_VERS As Byte = &H76        ' ASCII 'v' Read Scada vervion
    Public Const SCADA_CCMD_BCK As Byte = &H62         ' ASCII 'b' Set Back up mode
    Public Const SCADA_CCMD_EXITBCK As Byte = &H71     ' ASCII 'q' Exit Back up mode
    Public Const SCADA_CCMD_GETCLI As Byte = &H40      ' ASCII '@' Get Client List
    ''' <summary>
    ''' Used by ClientData_Rd and ClientData_Wr, which follow the command byte with the client ID
    ''' and a direction byte: 2 for a read, 1 for a write.
    ''' </summary>
    Public Const SCADA_CCMD_RDCNCLI As Byte = &H83     ' Scada read tab/parameters connection client data 
    Public Const SCADA_CCMD_WRCNCLI As Byte = &H84     ' Scada write tab/parameters connection client data

    ''' <summary>
    ''' These service commands travel in the extended frame: ScadaSendeCmd sends '1' and '2' with no
    ''' reply read, and the EEP read/write methods send '3' and '4'.
    ''' </summary>
    Public Const SCADA_CECMD_BCKS As Byte = &H31       ' ASCII '1' Service mode on
    Public Const SCADA_CECMD_BCKE As Byte = &H32       ' ASCII '2' Service mode off
    Public Const SCADA_CECMD_BCKR As Byte = &H33       ' ASCII '3' Read EEP
    Public Const SCADA_CECMD_BCKW As Byte = &H34       ' ASCII '4' Write EEP

    Public Const SCADA_BCMD_SETID As Byte = &H49       ' ASCII 'I' 

    Public Const SCADA_CCMD_ASKEYB As String = "A"      ' Abilita a tastiera
    Public Const SCADA_CCMD_MANENB As String = "X"      ' Attiva la Man Key
    Public Const SCADA_CCMD_CRZENB As String = "K"      ' Attiva la Crz Key
    Public Const SCADA_CCMD_MPENB As String = "M"       ' Attiva la Mp Key 
    Public Const SCADA_CCMD_CANWR As String = "L"       ' Cancella ritardo di aziona esegui 

    Public Const SCADA_CCMD_ESCMAN As String = "x"      ' Disattiva la Man Key
    Public Const SCADA_CCMD_ESCCRZ As String = "k"      ' Disattiva la Crz Key
    Public Const SCADA_CCMD_ESCMP As String = "m"       ' Disattiva la Mp Key
    Public Const SCADA_CCMD_ESCWR As String = "l"       ' Cancella ritardo di aziona esegui
    'eventi bc
    ' Vm2x Scada protocol commands
    Public Const SCADA_SCMD_SETID As Byte = &H49       ' ASCII 'I'
    Public Const SCADA_SCMD_CHK As Byte = &H43         ' ASCII 'C' Check Scada connection
    Public Const SCADA_SCMD_RD As Byte = &H52          ' ASCII 'R'
    Public Const SCADA_SCMD_WR As Byte = &H57          ' ASCII 'W'
    ''' <summary>
    ''' Extended-frame table/parameter read and write, built by SCADA_SlaveRdE and SCADA_SlaveWrE
    ''' with 16-bit big-endian fields.
    ''' </summary>
    Public Const SCADA_SCMD_ERD As Byte = &HE1
    Public Const SCADA_SCMD_EWR As Byte = &HE2
    ''' <summary>
    ''' SCADA_SlaveWR sends this in place of SCADA_SCMD_WR when UseAsyncWrite is True.
    ''' </summary>
    Public Const SCADA_SCMD_WRASYNC As Byte = &H54     ' ASCII 'T'
    Public Const SCADA_SCMD_TSTWREXED As Byte = &H45   ' ASCII 'E' test if exist async write command

    Public Const SCADA_SCMD_SWSYNC As Byte = &H59      ' ASCII 'Y' Notify (Slave) back-up status for sync
    Friend Const SCADA_SCCMD_STATUS As Byte = &H53     ' ASCII 'S' Notify (Slave) scada status

    Friend Const SCADA_SCMDTA_RDFFT As Byte = &H31     ' ASCII '1' Richiesta del file storico
    Friend Const SCADA_SCMDTA_ENDFFT As Byte = &H32    ' ASCII '2' Notifica completamento lettura file storico

    Friend Const SCADA_SCMDNL_STATUSPA As Byte = &H31  ' ASCII '1' Notify (Slave) scada status
    Friend Const SCADA_SCMDNL_STATUSPb As Byte = &H32  ' ASCII '2' Notify (Slave) scada status

    Friend Const SCADA_SCMDGC_STATUS As Byte = &H53    ' ASCII 'S' Notify (Slave) scada status

    'Vm2x Scada protocol commands
    Public Const SCADA_LISTENER_HMIDATA As Byte = &H42         ' ASCII 'B' Messaggio ricognizione password
    Public Const SCADA_LISTENER_PAGE As Byte = &H50            ' ASCII 'P' Aggiornamento cambio pagina
    Public Const SCADA_LISTENER_PARCNCMD As Byte = &H54        ' ASCII 'T' Aggiorna comando da remoto        

    Public Const SCADA_LISTENER_BCKDATARQST As Byte = &H74     ' ASCII 't' Richiesta dello stato Back-Up

    ''' <summary>
    ''' Recive_message compares the first payload byte of a notification with these codes to set or
    ''' clear m_IsService_, m_IsUnplug_B and m_IsInBackup.
    ''' </summary>
    Public Const SCADA_LISTENER_SERVICE_E As Byte = &H53       ' ASCII 'S' Scada in service Enabled
    Public Const SCADA_LISTENER_SERVICE_O As Byte = &H73       ' ASCII 's' Scada in service Disabled

    Public Const SCADA_LISTENER_UNPLUGGED As Byte = &H55      ' ASCII 'U' Rack unplugged
    Public Const SCADA_LISTENER_CONNECTED As Byte = &H75      ' ASCII 'u' Rack plugged

    Public Const SCADA_LISTENER_BACKUP__E As Byte = &H45      ' ASCII 'E' Scada in Back-up online mode
    Public Const SCADA_LISTENER_BACKUP__O As Byte = &H65      ' ASCII 'e' Scada out of Back-up online mode

    ''' <summary>
    ''' m_bw_ProgressChanged compares these codes with the worker's ProgressPercentage.
    ''' </summary>
    Private Const SCADA_4001_DISCONNECT As Integer = &H0       ' ASCII &0 Disconnect client
    Private Const SCADA_4001_KEEP_ALIVE As Integer = &H1       ' ASCII &1 Keep Alive client
    Private Const SCADA_4001_BROADCAST As Integer = &H2        ' ASCII &2 Broadcast message to all clients
    Private Const SCADA_4001_ERROR As Integer = &H3            ' ASCII &3 Error message

    ''' <summary>
    ''' The same header letters are also held one byte each in ByteF..ByteT, which the framing and
    ''' scanning code writes and matches.
    ''' </summary>
    Friend Const SCADA_FCMD As String = "FCMD"                 ' Header of Scada client->server command 
    Friend Const SCADA_RSPT As String = "RSPT"                 ' Header of Scada serve->client response
    ''' <summary>
    ''' Six header bytes (four tag bytes, length, checksum) come before the payload, so payload data
    ''' always starts at index 6. It also serves as an array bound when sizing commands: in
    ''' SCADA_SlaveEEP_RD, SCADA_OVERHEAD + 4 gives 11 bytes, which is the command, a 2-byte
    ''' address, a 4-byte offset and a 4-byte count.
    ''' </summary>
    Friend Const SCADA_OVERHEAD As Integer = 6                 ' Dimensione header del pacchetto    
    Public Const PARAM_SYSTABLE As String = "SYSTEM"           ' Nome dela tabella dei parametri di sistema
    Public Const PARAM_PASSWD As String = "PASSWORD"           ' Nome del parametro di HMI/Operator

    ''' <summary>
    ''' Tell BufferDecode where the length and checksum are: TYPE_RESP for the one-byte-length
    ''' "RSPT" header, TYPE_ERS_ for the two-byte-length "ERS" header.
    ''' </summary>
    Private Const TYPE_RESP As Integer = 1
    Private Const TYPE_ERS_ As Integer = 2

    ''' <summary>
    ''' ASCII letter codes: F, C, M, D build the short request tag, E, C, M the extended request
    ''' tag, and R, S, P, T are matched when scanning replies.
    ''' </summary>
    Private Shared ByteF As Byte = 70
    Private Shared ByteC As Byte = 67
    Private Shared ByteM As Byte = 77
    Private Shared ByteD As Byte = 68
    Private Shared ByteE As Byte = 69
    Private Shared ByteR As Byte = 82
    Private Shared ByteS As Byte = 83
    Private Shared ByteP As Byte = 80
    Private Shared ByteT As Byte = 84
    ''' <summary>
    ''' aPow2(n) equals 2^n; GetMaskShift8 tests bits 0 to 7 in that order.
    ''' </summary>
    Private Shared aPow2() As Byte = {1, 2, 4, 8, 16, 32, 64, 128}

#End Region '

#End Region ' Structure Scada

#Region "Event"

#Region "delegate"

    Public Delegate Sub GenericHandlerObject(ByVal sender As Object)

    ''' <summary>
    ''' Carries a SCADA prompt to OnScadaEvent handlers and brings the chosen DialogResult back:
    ''' CheckServiceBusy reads Result after raising the event and closes the connection unless it is
    ''' OK.
    ''' </summary>
    Public Class EventScadaArgs
        Inherits EventArgs

        ''' <summary>
        ''' Starts as No, so if no handler sets Result the raiser sees a non-OK answer.
        ''' </summary>
        Private m_resultDialog As DialogResult = Windows.Forms.DialogResult.No
        Private m_eError As eBck_Result = eBck_Result.eBck_R_Ukw  'type of msg 

        Private m_Buttons As MessageBoxButtons = MessageBoxButtons.OK ' buttons in msg

        Private m_Message As String = "" ' Message From scada

        Public Sub New(eError As eBck_Result, Message As String, Buttons As MessageBoxButtons)
            Me.m_Message = Message
            Me.m_eError = eError
            Me.m_Buttons = Buttons
        End Sub

        Public ReadOnly Property Buttons As MessageBoxButtons
            Get
                Return m_Buttons
            End Get
        End Property

        Public ReadOnly Property eError As eBck_Result
            Get
                Return m_eError
            End Get
        End Property

        Public ReadOnly Property Message As String
            Get
                Return m_Message
            End Get
        End Property

        Public Property Result As System.Windows.Forms.DialogResult
            Get
                Return m_resultDialog
            End Get
            Set(value As System.Windows.Forms.DialogResult)
                m_resultDialog = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Message for OnScadaMessageEvent; OpenConnection uses it for startup progress and errors,
    ''' with CountDown as an optional timeout value (4 for the missing serial port).
    ''' </summary>
    Public Class EventScadaMsgArgs
        Inherits EventArgs

        Private m_resultDialog As DialogResult = Windows.Forms.DialogResult.No
        Private m_typeMessage As ctrlInnerMessage.eTypeMessage = &HFF 'tipo di messaggio 
        Private m_Message As String = "" ' messaggio
        Private m_CountDown As Integer = 0  ' timeout

        ''' <summary>
        ''' resut is only copied into the field; setting Result later changes the field, not the
        ''' caller's variable.
        ''' </summary>
        Public Sub New(eTypeMessage As ctrlInnerMessage.eTypeMessage, Message As String, ByRef resut As System.Windows.Forms.DialogResult, Optional CountDown As Integer = 0)
            Me.m_Message = Message
            Me.m_resultDialog = resut
            Me.m_typeMessage = eTypeMessage
            Me.m_CountDown = CountDown
        End Sub

        Public ReadOnly Property CountDown As Integer
            Get
                Return m_CountDown
            End Get
        End Property

        Public ReadOnly Property eType As ctrlInnerMessage.eTypeMessage
            Get
                Return m_typeMessage
            End Get
        End Property

        Public ReadOnly Property Message As String
            Get
                Return m_Message
            End Get
        End Property

        Public Property Result As System.Windows.Forms.DialogResult
            Get
                Return m_resultDialog
            End Get
            Set(value As System.Windows.Forms.DialogResult)
                m_resultDialog = value
            End Set
        End Property

    End Class

#End Region ' delegate

#Region "Event Scada"

    Public Event OnScadaEvent(ByVal sender As Object, ByVal e As EventScadaArgs)
    Public Event OnScadaStatus(ByVal sender As Object, ByVal Status As eScadaStatus)

    Public Event OnScadaMessageEvent(ByVal sender As Object, ByVal e As EventScadaMsgArgs)
    Public Event OnScadaDisconnect(ByVal sender As Object)
    Public Event OnScadaConnect(ByVal sender As Object)

    Public Event OnSupervisor(ByVal sender As Object, ByVal isSupervisor As Boolean)
    Public Event OnChangeProperty(ByVal sender As Object, ByVal NameProperty As String, ByVal oldValue As Object, ByVal newValue As Object)

    Public Event OnConnect(ByVal sender As Object)
    Public Event OnDisconnect(ByVal sender As Object)

#End Region ' Event Scada

#End Region ' Event

#Region "Variable and property's"

#Region "Variabili"

    ''' <summary>
    ''' Values reported through OnScadaStatus: Connected after OpenConnection succeeds, Service
    ''' after Bck_Enter, idle after Bck_Exit.
    ''' </summary>
    Public Enum eScadaStatus
        idle
        Service
        Connected
    End Enum

    ''' <summary>
    ''' OpenConnection stores the raw SendHMIId result here, so during the local retry loop it can
    ''' briefly hold -1 or 0; CloseConnection resets it to 0.
    ''' </summary>
    Private m_HMICode As Integer = 0
    Private m_HostName As String = String.Empty
    Private m_HostPort As Integer = 0
    Private m_ComPort As String = String.Empty
    Private m_BaudRate As Integer = 9600

    Private m_ScadaVersion As New DeviceVersion

    ''' <summary>
    ''' State flags come from three sources: reply codes in AcknowledgeStatus, listener
    ''' notifications in Recive_message, and the service-mode calls. CloseConnection and the
    ''' disconnect handler clear them.
    ''' </summary>
    Private m_IsInBackup As Boolean = False
    Private m_IsService_ As Boolean = False
    Private m_IsUnplug_B As Boolean
    Private m_IsUnplug_S As Boolean
    Private m_RS485Error As Boolean
    ''' <summary>
    ''' True only when this instance started the SCADA process itself; CloseConnection then
    ''' terminates that process by name.
    ''' </summary>
    Private m_LoadScada As Boolean = False

    ''' <summary>
    ''' Last client list from LoadClientCfg; a request that fails without an exception leaves it
    ''' unchanged.
    ''' </summary>
    Private m_Clients As stc_CliCfg

    Private m_SelectedIDClient As Integer = 0
    Private m_Supervisor As Boolean = False

    ''' <summary>
    ''' Command socket for every request/reply method; OpenTcpCmdConn replaces it with a new
    ''' instance before each connect attempt.
    ''' </summary>
    Private m_tcpClient As TcpClient
    Private m_Err__ As eBck_Result

#End Region ' Variables

#Region " Scada off line properties"

    Public ReadOnly Property LocalScada As Boolean
        Get
            Return m_LoadScada
        End Get
    End Property

#End Region ' Scada off line properties

#Region "Property VMS Specific"

    ''' <summary>
    ''' The setter clamps to 0..80, e.g. -3 becomes 0 and 95 becomes 80. OpenConnection writes the
    ''' field directly and skips this clamp.
    ''' </summary>
    Public Property HMI_IdCode As Integer

        Get
            Return m_HMICode
        End Get

        Set(value As Integer)
            If (value < 0) Then
                value = 0
            End If

            If (value > 80) Then
                value = 80
            End If

            Me.m_HMICode = value
        End Set

    End Property

    ''' <summary>
    ''' OnSupervisor is raised on every assignment, even when the value does not change.
    ''' </summary>
    Public Property Supervisor As Boolean
        Get
            Return m_Supervisor
        End Get
        Set(value As Boolean)
            m_Supervisor = value
            RaiseEvent OnSupervisor(Me, m_Supervisor)
        End Set
    End Property

    Public Property HostName As String
        Get
            Return m_HostName
        End Get
        Set(value As String)
            m_HostName = value
        End Set
    End Property

    Public ReadOnly Property Clients As stc_CliCfg
        Get

            Return m_Clients
        End Get

    End Property

#End Region ' Property VMS Specific

#Region "Scada Property"

    ''' <summary>
    ''' With Force True (the default) each read sends a request. With Force False the cached version
    ''' is reused unless the last read failed ("Error") or never happened (""). When not connected,
    ''' the cached value is returned as is.
    ''' </summary>
    Public ReadOnly Property ScadaVersion(Optional Force As Boolean = True) As DeviceVersion
        Get
            If (IsConnected AndAlso (Force Or m_ScadaVersion.sVersion = "Error" Or m_ScadaVersion.sVersion = "")) Then
                Dim aRet() As Byte = {0, 0, 0, 0}
                ' The version comes from 4 bytes at table 0, parameter 0 of client 0.
                Dim ret As eBck_Result = Me.ClientData_Rd(0, 0, 0, 4, aRet)

                If (ret = eBck_Result.OK) Then
                    m_ScadaVersion = Instruments.DecodeVersion(aRet)

                Else
                    m_ScadaVersion.sVersion = "Error"
                End If

            End If

            Return m_ScadaVersion
        End Get
    End Property

    Public Property HostPort As Integer
        Get
            Return m_HostPort
        End Get
        Set(value As Integer)
            m_HostPort = value
        End Set
    End Property

    Public Property COMPort As String
        Get
            Return m_ComPort
        End Get
        Set(value As String)
            m_ComPort = value
        End Set
    End Property

    Public Property COMBaud As Integer
        Get
            Return m_BaudRate
        End Get
        Set(value As Integer)
            m_BaudRate = value
        End Set
    End Property

    ''' <summary>
    ''' Returns Nothing unless the command socket is connected to an IP endpoint.
    ''' </summary>
    Public ReadOnly Property ScadaIP As IPAddress
        Get
            If (Not m_tcpClient Is Nothing) Then
                If (m_tcpClient.Connected) Then
                    If (TypeOf (m_tcpClient.Client.RemoteEndPoint) Is IPEndPoint) Then
                        Return CType(m_tcpClient.Client.RemoteEndPoint, IPEndPoint).Address
                    End If
                End If

            End If
            Return Nothing

        End Get
    End Property

#End Region ' Scada Property

#End Region ' Variable e property's 

#Region "binding delegate to property"
    ''' <summary>
    ''' Runs m_bw_DoWork to receive listener notifications; setting m_cancel ends its loop.
    ''' </summary>
    Private WithEvents m_bw As New BackgroundWorker

    ''' <summary>
    ''' Shared between the UI thread and the worker: set True to end m_bw_DoWork, and reset to False
    ''' just before RunWorkerAsync.
    ''' </summary>
    Private m_cancel As Boolean = False
    ''' <summary>
    ''' Second connection, opened to HostPort + 1 by OpenTcpListenerCnn, on which SCADA pushes
    ''' notifications.
    ''' </summary>
    Private m_tcpListenerClient As New TcpClient(AddressFamily.InterNetwork)
    Private m_tcpListenerStream As NetworkStream

    ''' <summary>
    ''' Created after a successful connect with a 1000 ms interval; each Tick checks IsConnected.
    ''' </summary>
    Private WithEvents m_tCheckTcp As ClassTimerThreading
    Private WithEvents m_procScada As Process
    Private m_scadaProcID As Integer

    ''' <summary>
    ''' Starts UnKnown; the SystemType setter accepts only the first value unless forced.
    ''' </summary>
    Private m_SystemType As eSystemType = eSystemType.UnKnown
    Private m_MlnMask As UInt32 = 0 ' initialize with no multi client

    Private m_XmlArray(10240) As Byte
    Private disposedValue As Boolean = False

    ''' <summary>
    ''' ole32 entry point used to get the Running Object Table, which OpenConnection searches for an
    ''' open Vm2xScada solution.
    ''' </summary>
    Private Declare Function CreateBindCtx Lib "ole32.dll" (ByVal reserved As Integer, ByRef ppbc As IBindCtx) As Integer

#End Region ' binding delegate to property

#Region "New and Dispose"

    Public Sub New()
        MyBase.New()

        Init()
    End Sub

    ''' <summary>
    ''' Creates an unconnected client so that code testing m_tcpClient.Connected before
    ''' OpenConnection finds an object.
    ''' </summary>
    Private Sub Init()

        Try
            m_tcpClient = New TcpClient(AddressFamily.InterNetwork)
            m_SystemType = eSystemType.UnKnown


        Catch ex As Exception
            DebugAssert(Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' CloseConnection(True) either sends a force-quit to a SCADA this instance did not start or
    ''' terminates the one it did start; only then is the object marked disposed.
    ''' </summary>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Me.CloseConnection(True)
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Protected Overridable Overloads Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If
        Me.disposedValue = True
    End Sub

    ''' <summary>
    ''' Each matching process gets 2 s to exit on its own, then a close-window request and another 2
    ''' s, then Kill, so a stuck process costs up to about 4 s.
    ''' </summary>
    Private Shared Sub TerminateProcessByName(exename As String)
        For Each proc As Process In Process.GetProcessesByName(exename)
            If Not proc.WaitForExit(2000) Then
                proc.CloseMainWindow()
                If Not proc.WaitForExit(2000) Then
                    proc.Kill()
                End If
            End If
        Next
    End Sub

#End Region ' New and Dispose

#Region "Open Connection"

    ''' <summary>
    ''' Reuses a socket that is already connected. Otherwise it builds a new one with NoDelay, so
    ''' small command frames go out at once, and waits up to 10000 ms for the asynchronous connect.
    ''' EndConnect runs only if the wait signals, so a timeout leaves Connected False and returns
    ''' False without throwing. Keep-alive is set only after a successful connect.
    ''' </summary>
    Private Function OpenTcpCmdConn() As Boolean
        Dim bRes As Boolean = False

        If Not m_tcpClient.Connected Then
            m_tcpClient = New TcpClient(AddressFamily.InterNetwork)
            m_tcpClient.NoDelay = True

            Dim ar As IAsyncResult = m_tcpClient.BeginConnect(HostName, HostPort, Nothing, Nothing)

            If GUIUtils.WaitOne(ar.AsyncWaitHandle, 10000, 0, 0) Then
                m_tcpClient.EndConnect(ar)
            End If
        End If

        bRes = m_tcpClient.Connected

        If bRes Then
            SocketUtils.SetKeepAlive(m_tcpClient, 20)
        End If

        Return bRes
    End Function

    ''' <summary>
    ''' For a local host with CheckScada, it first tries to log in to an already running SCADA,
    ''' moving the port up by 100 after each negative ID reply, up to 5 tries. If that fails, it
    ''' starts SCADA (through an open debugger solution, otherwise by launching VM2xScada.exe) and
    ''' connects. For a remote host it connects directly. A connection that is still live at the end
    ''' raises OnScadaConnect and OnScadaStatus(Connected) and starts the link check timer.
    ''' </summary>
    Public Sub OpenConnection(Optional hostName As String = Nothing, Optional port As Integer = Nothing, Optional CheckScada As Boolean = True, Optional NoComPort As Boolean = False)

        Dim btmp(0) As Byte


        Dim nIdTry As Integer = 0

        Try

            ' Arguments override the stored settings only when given; the default port (Nothing)
            ' is 0, so the port must be positive to apply.
            If (hostName <> String.Empty) Then
                m_HostName = hostName
            End If
            If (port > 0) Then
                m_HostPort = port
            End If

            Dim bInitError As Boolean

            m_LoadScada = False


            ' CheckScada ends False whenever this method must still send the ID later (remote
            ' host, or SCADA just started here); it stays True only when the loop below already
            ' logged in.
            If CheckScada Then
                If m_HostName.ToUpper() = "LOCALHOST" Then

                    Try
                        ' try to open connection
                        While (1)
                            OpenTcpCmdConn()

                            If (Me.m_tcpClient.Connected) Then

                                ' The local login uses a 5000 ms reply timeout; a result of 0
                                ' means SCADA answered Busy, and a negative result means no usable
                                ' reply.
                                m_HMICode = SendHMIId(m_tcpClient, SCADA_CCMD_SETID, 5000)

                                If (m_HMICode = 0) Then ' skip , we find myelf with a back_up connection
                                    CheckServiceBusy(eBck_Result.Busy)
                                    Return
                                ElseIf (m_HMICode < 0) Then
                                    ' scada engaged from other istance
                                    m_HostPort += 100
                                    ' Example: starting at port 5000, five failures try 5000,
                                    ' 5100, 5200, 5300 and 5400, then give up with m_HostPort at
                                    ' 5500; each retry before the last logs the old and new port.
                                    nIdTry += 1
                                    bInitError = True
                                    m_tcpClient.Close()


                                    If nIdTry >= 5 Then
                                        LogEvent(My.Resources.sErrorScadaPortBusy, EventLogEntryType.Error)
                                        Return
                                    Else
                                        LogEvent(String.Format(My.Resources.sErrorScadaPortChanged, m_HostPort - 100, m_HostPort), EventLogEntryType.Warning)
                                    End If

                                    ' Both unplug flags are cleared before the next attempt.
                                    Me.m_IsUnplug_S = False
                                    Me.m_IsUnplug_B = False

                                Else
                                    bInitError = False
                                    Exit While
                                End If

                            Else
                                bInitError = True

                            End If

                        End While


                    Catch ex As Exception
                        bInitError = True

                    End Try

                    ' bInitError True means no working login to an existing SCADA, so one is
                    ' started here.
                    If bInitError Then

                        RaiseEvent OnScadaMessageEvent(Me, New EventScadaMsgArgs(ctrlInnerMessage.eTypeMessage.Info, My.Resources.sScadaStartingUp, Windows.Forms.DialogResult.OK))

                        ' inizializza Vm2xScada.exe
                        Try

                            Try
                                Dim sScadaPath As String = ""

                                Dim bindCtx As IBindCtx = Nothing
                                Dim rot As IRunningObjectTable = Nothing
                                Dim enumMoniker As IEnumMoniker = Nothing
                                Dim moniker(0) As IMoniker

                                ' Walks the Running Object Table for a moniker whose display name
                                ' ends in Vm2xScada.sln, and the last match wins. Any exception in
                                ' this block, including from GetObject or the build call, falls to
                                ' the catch that launches the executable directly.
                                CreateBindCtx(0, bindCtx)
                                bindCtx.GetRunningObjectTable(rot)
                                rot.EnumRunning(enumMoniker)

                                While (enumMoniker.Next(1, moniker, IntPtr.Zero) = 0)
                                    Dim ret As String = ""
                                    moniker(0).GetDisplayName(bindCtx, Nothing, ret)
                                    If ret.EndsWith("Vm2xScada.sln", StringComparison.CurrentCultureIgnoreCase) Then
                                        sScadaPath = ret
                                    End If

                                End While

                                ' se in modalità debug gestisce la compilazione di ScadaSolution
                                Dim ScadaApp = Microsoft.VisualBasic.Interaction.GetObject(sScadaPath)
                                ScadaApp.SolutionBuild.Debug()

                                Dim mc As ManagementObjectSearcher
                                Dim nteProc As Integer
                                Dim nteMilliseconds As Integer

                                ' Polls WMI for a Vm2xScada.exe process, pausing about 2.1 s
                                ' between queries (21 × 100 ms, with DoEvents so the UI keeps
                                ' handling messages), and loops until at least one process exists.
                                Do

                                    mc = New ManagementObjectSearcher("SELECT * FROM Win32_Process WHERE Name='Vm2xScada.exe'")
                                    nteProc = mc.Get().Count

                                    For nteMilliseconds = 0 To 20
                                        System.Threading.Thread.Sleep(100)
                                        Application.DoEvents()
                                    Next

                                Loop While (nteProc = 0)

                                CheckScada = False
                                LogEvent(String.Format("Start Project Scada ""{0}"" on Port {1}, Proc ID {2}", mc.Query.QueryString, Me.m_ComPort, m_scadaProcID), EventLogEntryType.Information)

                            Catch ex As Exception
                                Debug.Print("Exception: " & ex.Message)

                                Dim sCmd As String = ""

                                ' The executable starts only when NoComPort is set or one system
                                ' serial port name, upper-cased, equals m_ComPort. Otherwise an
                                ' ErrInit message is raised and the method ends.
                                If (NoComPort) OrElse (Array.Exists(IO.Ports.SerialPort.GetPortNames, Function(c) c.ToUpper = Me.m_ComPort)) Then ' is COM Inside system 

                                    ' Example: COM3 at 9600 baud with HostPort 5000 gives the
                                    ' arguments -sp="COM3 9600,8,n,1" -cp=5000.
                                    sCmd = " -sp="
                                    sCmd &= """" & Me.m_ComPort                                           '  com number
                                    sCmd &= Space(1) & CInt(m_BaudRate) & ",8,n,1"
                                    sCmd &= """"
                                    sCmd &= Space(1) & "-cp=" & Me.HostPort

                                    ' The current directory is switched to the Scada subfolder so
                                    ' the relative executable name resolves, then restored.
                                    FileIO.FileSystem.CurrentDirectory = System.Windows.Forms.Application.StartupPath & "\Scada\"

                                    m_scadaProcID = Shell("VM2xScada.exe " & sCmd, AppWinStyle.MinimizedNoFocus, True, 3000)

                                    FileIO.FileSystem.CurrentDirectory = System.Windows.Forms.Application.StartupPath

                                    CheckScada = False
                                    LogEvent(String.Format("Start Local Scada ""{0}"" on Port {1}, Proc ID {2}", sCmd, Me.m_ComPort, m_scadaProcID), EventLogEntryType.Information)
                                Else
                                    LogEvent(String.Format("COM Port [{0}] not found!", Me.m_ComPort), EventLogEntryType.Error)
                                    m_LoadScada = False

                                    RaiseEvent OnScadaMessageEvent(Me, New EventScadaMsgArgs(ctrlInnerMessage.eTypeMessage.ErrInit, "Serial Port not found!", Windows.Forms.DialogResult.OK, 4))
                                    Exit Sub

                                End If

                            End Try

                            ' Both start paths reach here; m_LoadScada marks the process as
                            ' started by this instance, and a 1 s pause comes before connecting.
                            m_LoadScada = True
                            GUIUtils.Sleep(1000)
                        Catch ex As Exception
                            LogEvent(ex, "")
                            m_LoadScada = False
                            Exit Sub
                        End Try

                        ' Raised after startup with empty text and Cancel, following the earlier
                        ' Info message about starting.
                        RaiseEvent OnScadaMessageEvent(Me, New EventScadaMsgArgs(ctrlInnerMessage.eTypeMessage.Info, "", System.Windows.Forms.DialogResult.Cancel, 0))

                    Else
                        m_LoadScada = False  ' not lauch scada here
                        ' nothing scada already start 
                    End If


                Else
                    CheckScada = False

                End If

            End If

            Try


                ' Second phase: open or reuse the command socket, then act on the login result.
                If (OpenTcpCmdConn()) Then

                    If Not CheckScada Then

                        ' Uses the default 2000 ms reply timeout.
                        Dim n As Integer = SendHMIId()

                        If (n > 0) Then
                            m_HMICode = n
                        End If

                        ' CheckServiceBusy decides whether the connection is kept.
                        If (n = 0) Then
                            CheckServiceBusy(eBck_Result.Busy) ' allow to connect but service MODE is bussy from other user 

                        ElseIf (n < 0) Then
                            ' problem or other error excetp busy service

                            CloseConnection()
                            Return
                        End If

                    ElseIf (m_HMICode > 50) Then

                        ' errore Server engaged
                        CheckServiceBusy(eBck_Result.BadID)

                    ElseIf (m_HMICode > 0) Then

                        LogEvent(String.Format(My.Resources.sConnected, HostName), EventLogEntryType.Information)

                    Else
                        ' errore di connessione
                        ' chiudo la connessione 
                        CloseConnection()

                        Return

                    End If

                Else
                    ' errore di connessione
                    ' chiudo la connessione 
                    CloseConnection()

                    Return

                End If
            Catch ex As Exception

                LogEvent(ex, "")

                Me.m_cancel = True
                CloseConnection()
            End Try


        Catch ex As Exception
            LogEvent(ex, "")

            Me.m_cancel = True

            CloseConnection()
        End Try

        ' Runs only on a live link, so failure paths above that already closed the socket raise no
        ' connect events; any old check timer is disposed before a new one is created.
        If (Me.IsConnected) Then

            If Not m_tCheckTcp Is Nothing Then
                m_tCheckTcp.Dispose()
            End If

            RaiseEvent OnScadaConnect(Me)
            RaiseEvent OnScadaStatus(Me, eScadaStatus.Connected)

            m_tCheckTcp = New ClassTimerThreading(False)
            m_tCheckTcp.Interval = 1000
            m_tCheckTcp.Enabled = True

        End If

    End Sub

    ''' <summary>
    ''' Raises OnScadaEvent with an OK-only prompt for Busy, or an OK/Cancel prompt otherwise.
    ''' Unless the handler sets Result to OK, it records Busy in m_Err__ and closes the connection.
    ''' </summary>
    Private Sub CheckServiceBusy(err As eBck_Result)
        Dim e As EventScadaArgs

        If err = eBck_Result.Busy Then
            e = New EventScadaArgs(err, String.Format(My.Resources.sServiceModeBusy, m_HostName), MessageBoxButtons.OK)

        Else
            e = New EventScadaArgs(err, String.Format(My.Resources.sServiceModeBusy & " " & My.Resources.sServiceContinue, m_HostName), MessageBoxButtons.OKCancel)
        End If
        RaiseEvent OnScadaEvent(Me, e)

        If e.Result <> Windows.Forms.DialogResult.OK Then
            m_Err__ = eBck_Result.Busy
            CloseConnection() ' Sarano chiusi dopo l'uscita dalla service MODE
        End If
    End Sub

    ''' <summary>
    ''' Uses the command socket with the SETID command, a 2000 ms timeout, the Service client type
    ''' and ID 0.
    ''' </summary>
    Public Function SendHMIId() As Integer
        Return SendHMIId(m_tcpClient)
    End Function

    ''' <summary>
    ''' Sends a three-byte payload [cmd, HMIID, ClientType]. The two-byte reply buffer makes
    ''' BufferRead accept only a reply of length 2, whose byte 1 is the assigned ID. Returns -1 on
    ''' failure, 0 when SCADA answers Busy, otherwise the ID.
    ''' </summary>
    Friend Function SendHMIId(tcp As TcpClient, Optional cmd As Byte = SCADA_CCMD_SETID, Optional ReceiveTimeOut As Integer = 2000, Optional ClientType As Byte = eClientType.Service, Optional HMIID As Integer = 0) As Integer
        Dim hmicode As Integer = -1
        Dim ackres As eBck_Result = eBck_Result.eBck_R_Ukw
        Dim btmp(1) As Byte
        Dim cmdbuf(2) As Byte
        Dim stream As NetworkStream = Nothing

        stream = tcp.GetStream

        Try
            cmdbuf(0) = cmd
            cmdbuf(1) = HMIID
            cmdbuf(2) = ClientType
            cmdbuf = Me.ScadaPrepCmd(cmdbuf)

            LogEvent(String.Format("Login ID to {0}, send: {1}", m_HostName, m_HMICode), EventLogEntryType.Information)

            ackres = Me.ScadaDataExchange(tcp, cmdbuf, btmp, ReceiveTimeOut, True)

            If ackres = eBck_Result.OK Then
                If (ackres = 0) Then
                    hmicode = btmp(1)
                Else
                    m_IsUnplug_S = True

                End If

            ElseIf (ackres = eBck_Result.Busy) Then
                LogEvent(String.Format("Connection Busy, SCADA {0} - {1}", Me.m_HostName, ackres), EventLogEntryType.Warning)

                hmicode = 0 ' pochè non va a buon fine la cpnnessione della service macchina il client puo in ogni caso entrare in sola lettura 

            Else
                LogEvent(String.Format("Error Connection to SCADA {0} - {1}", Me.m_HostName, ackres), EventLogEntryType.Error)
                m_IsUnplug_S = True
            End If

        Catch ex As Exception
            LogEvent(ex, "")
            Debug.Print(ex.ToString)
        Finally
            ' Leaves the socket non-blocking even if the exchange throws.
            tcp.Client.Blocking = False
        End Try

        Return hmicode

    End Function

#End Region ' Open Connection

#Region "Close Connection"

    ''' <summary>
    ''' Connected only holds the last known state, so the socket is also polled. Poll(100 µs,
    ''' SelectRead) being true with no bytes available means the peer closed it. The first of up to
    ''' five polls that does not show this makes the result True; five such readings in a row give
    ''' False.
    ''' </summary>
    Public ReadOnly Property IsConnected As Boolean
        Get
            Dim bRes As Boolean = False
            Try

                If Not (m_tcpClient Is Nothing) AndAlso (m_tcpClient.Client Is Nothing) = False AndAlso (m_tcpClient.Client.Connected) Then
                    ' poll 5
                    For n = 1 To 5
                        If Not (m_tcpClient.Client.Poll(100, SelectMode.SelectRead) And m_tcpClient.Client.Available = 0) Then
                            bRes = True
                            Exit For
                        End If
                    Next

                Else
                    bRes = False
                End If
            Catch ex As Exception
                LogEvent(ex, "")
                bRes = False
            End Try

            Return bRes

        End Get
    End Property

    ''' <summary>
    ''' Re-entry guard: a nested call while a close is in progress returns at once.
    ''' </summary>
    Private m_Closing As Boolean

    Public Sub CloseConnection(Optional ForceCloseScada As Boolean = False)
        If (m_Closing) Then
            Return
        End If

        m_Closing = True

        ' Leaves service mode while the command socket still works, before tearing the link down.
        If (Me.IsService) Then
            Bck_Exit()
        End If

        Thread.Sleep(200)
        Try

            ' Iterates a snapshot copy of the device list.
            For Each dev As Instrument In cDevsStrums.Devices().ToArray
                dev.Disconnect()
            Next
        Catch ex As Exception
            LogEvent(ex, "")
            Debug.Print(ex.ToString)
        End Try

        Try
            m_tCheckTcp.Dispose()
        Catch ex1 As Exception

        End Try
        ' chiude scada 
        If ForceCloseScada And Not m_LoadScada Then
            ' Dispose passes ForceCloseScada True. For a SCADA this instance did not start, only
            ' the force-quit command is sent; for one it did start, the command is followed by
            ' terminating the process by name.
            ScadaSendCmd(SCADA_CCMD_FORCEQUIT)
            LogEvent(String.Format("Forcing Close Scada [{0}] Process ... ", Me.m_HostName), EventLogEntryType.Warning)
        ElseIf m_LoadScada Then
            ScadaSendCmd(SCADA_CCMD_FORCEQUIT)
            Try
                LogEvent("Close Scada Process ... ", EventLogEntryType.Information)

                TerminateProcessByName("Vm2xScada")

            Catch ex As Exception
                LogEvent(ex, "")
                Debug.Print(ex.ToString)
            End Try
        End If

        Try

            ' m_cancel is set before each check, and the loop waits in 100 ms steps until the
            ' worker has left its loop.
            Do
                m_cancel = True
                Application.DoEvents()
                GUIUtils.Sleep(100)
            Loop While m_bw.IsBusy

        Catch ex As Exception

        End Try

        Try

            If ((m_tcpListenerClient Is Nothing = False) AndAlso (m_tcpListenerClient.Connected)) Then
                m_tcpListenerClient.Close()
            End If
        Catch ex As Exception

        End Try

        Try

            If ((m_tcpClient Is Nothing = False)) AndAlso (m_tcpClient.Connected) Then
                m_tcpClient.Close()
            End If
            ' The state flags are reset even when the socket was already closed.
            m_IsUnplug_S = True
            m_IsInBackup = False
            m_IsService_ = False
            m_HMICode = 0

        Catch ex As Exception
            LogEvent(ex, "")
            Debug.Print(ex.ToString)
        End Try

        LogEvent(String.Format("Close Connection {0}", My.Application.Info.AssemblyName), EventLogEntryType.Information)

        m_Closing = False

        ' This also runs VMSystem_OnScadaDisconnect in this class, which clears the backup and
        ' service flags and the selected client.
        RaiseEvent OnScadaDisconnect(Me)

    End Sub

#End Region ' Close Connection 

#Region "Generic Command"

    ''' <summary>
    ''' Sends one command byte plus optional data in the extended frame without reading a reply.
    ''' Returns whether the write was issued; any exception gives False.
    ''' </summary>
    Public Function ScadaSendeCmd(ByVal iCmd As Byte, Optional buff() As Byte = Nothing) As Boolean

        Dim bytTemp() As Byte = {}

        Try

            If (buff Is Nothing) Then
                Array.Resize(bytTemp, 1)

            Else
                Array.Resize(bytTemp, buff.Length + 1)
                Array.ConstrainedCopy(buff, 0, bytTemp, 1, buff.Length)

            End If

            bytTemp(0) = iCmd
            bytTemp = ScadaPrepECmd(bytTemp)

            Return BufferWrite(m_tcpClient, bytTemp, 2000)

        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Same as ScadaSendeCmd but with the short frame, so the command plus data must fit in 255
    ''' bytes. A longer payload makes ScadaPrepCmd return an empty frame, and the call returns
    ''' False.
    ''' </summary>
    Public Function ScadaSendCmd(ByVal iCmd As Byte, Optional buff() As Byte = Nothing) As Boolean

        Dim bytTemp() As Byte = {}

        Try

            If (buff Is Nothing) Then
                Array.Resize(bytTemp, 1)

            Else
                Array.Resize(bytTemp, buff.Length + 1)
                Array.ConstrainedCopy(buff, 0, bytTemp, 1, buff.Length)

            End If

            bytTemp(0) = iCmd
            bytTemp = ScadaPrepCmd(bytTemp)

            Return BufferWrite(m_tcpClient, bytTemp, 2000)

        Catch ex As Exception
            Return False
        End Try

    End Function

#End Region ' Generic Command 

#Region "Scada"

    ''' <summary>
    ''' Asks SCADA to scan the instruments in EnableMask. Returns OK if the returned mask shares at
    ''' least one bit with the request, DevNotFound if it shares none, or the exchange error.
    ''' Example: EnableMask 0x5 with a reply mask of 0x4 gives 0x4 And 0x5 = 0x4, so OK.
    ''' </summary>
    Public Function DeviceScan(ByVal EnableMask As UInt32) As eBck_Result

        Dim bTmpSnd() As Byte

        Dim bBuff() As Byte
        Dim buff() As Byte = {}

        Dim ackres As eBck_Result = eBck_Result.ScadaUnplug

        Try

            If (Me.IsConnected) Then
                Try
                    ' Request payload: 'S' followed by the 32-bit mask in big-endian order, 5
                    ' bytes in all (ReDim to bBuff.Length gives indexes 0..4).
                    bBuff = BitConverter.GetBytes(EnableMask)
                    ReDim bTmpSnd(bBuff.Length)

                    bTmpSnd(0) = SCADA_CCMD_SCAN
                    SwapByte(bBuff, 0, 4)


                    Array.Copy(bBuff, 0, bTmpSnd, 1, bBuff.Length)
                    bBuff = ScadaPrepCmd(bTmpSnd)

                    ackres = ScadaDataExchange(m_tcpClient, bBuff, buff)

                    If ackres = eBck_Result.OK Then

                        ' The reply holds the status in byte 0 and the mask in bytes 1..4, swapped
                        ' back before conversion.
                        SwapByte(buff, 1, 4)

                        If (BitConverter.ToUInt32(buff, 1) And EnableMask) Then
                            ackres = eBck_Result.OK

                        Else
                            ackres = eBck_Result.DevNotFound

                        End If

                    End If

                Catch ex As Exception
                    LogEvent(ex, "")
                    DebugAssert(Nothing)
                    ackres = eBck_Result.BadMsg

                Finally
                    m_tcpClient.Client.Blocking = False

                End Try

            End If

        Catch ex As Exception
            LogEvent(ex, "")
            DebugAssert(Nothing)

        End Try

        Return ackres
    End Function

    ''' <summary>
    ''' Reply layout: byte 0 status, byte 1 count n, then n pairs (Id, Type). On success the new
    ''' list replaces m_Clients; a failed status returns the previous list unchanged; an exception
    ''' zeroes the count and clears the entries.
    ''' </summary>
    Public Function LoadClientCfg() As stc_CliCfg
        Dim bTrmBuf(0) As Byte
        Dim bTrx() As Byte
        Dim bRcv() As Byte = {}

        Dim iTmp As UShort
        Dim iTmpSrc As UShort
        Dim ackres As eBck_Result = eBck_Result.eBck_R_Ukw

        Try

            bTrmBuf(0) = SCADA_CCMD_GETCLI
            bTrx = ScadaPrepCmd(bTrmBuf)

            ackres = ScadaDataExchange(m_tcpClient, bTrx, bRcv)

            ' Rejects a reply too short for its declared count before any indexing: n = 3 needs at
            ' least 8 bytes, with the pairs at 2-3, 4-5 and 6-7.
            If ackres = eBck_Result.OK AndAlso (bRcv Is Nothing OrElse bRcv.Length < 2 OrElse bRcv.Length < 2 + 2 * CInt(bRcv(1))) Then
                ackres = eBck_Result.BadMsg
                LogEvent(String.Format("Client list response length mismatch: {0}", If(bRcv Is Nothing, 0, bRcv.Length)), EventLogEntryType.Error)
            End If

            If ackres = eBck_Result.OK Then

                Dim cli As stc_CliCfg

                cli = New stc_CliCfg
                cli.Ack = ackres
                cli.nCli = bRcv(1)

                ' With n = 0 the bound is -1, which gives an empty Def array.
                ReDim cli.Def((cli.nCli - 1))

                iTmpSrc = 2
                For iTmp = 0 To (cli.Def.Length - 1)
                    cli.Def(iTmp).Id = bRcv(2 * iTmp + 2)
                    cli.Def(iTmp).Type = bRcv(2 * iTmp + 3)
                Next

                m_Clients = cli

            End If


        Catch ex As Exception
            LogEvent(ex, "")
            m_Clients.Ack = ackres
            m_Clients.nCli = 0
            If m_Clients.Def IsNot Nothing Then
                Array.Clear(m_Clients.Def, 0, m_Clients.Def.Length)
            End If
        Finally
            m_tcpClient.Client.Blocking = False
        End Try

        Return m_Clients

    End Function

    ''' <summary>
    ''' Short-frame read of nByte bytes: payload [R, Adr+Tab, CNPar, nByte], where address and table
    ''' are added into one byte. Any reply length is accepted; on OK the data after the status byte
    ''' is copied, so Buff must already hold nByte bytes. Any exception gives BadMsg.
    ''' </summary>
    Public Shared Function SCADA_SlaveRD(tcp As TcpClient, Adr As Byte, Tab As Byte, CNPar As Byte, nByte As Byte, ByRef Buff() As Byte) As eBck_Result
        Dim ackres As eBck_Result = eBck_Result.Busy
        Try

            Dim bTmp(3) As Byte
            Dim bRcv() As Byte = {}
            Dim iTmp As Integer = 0

            bTmp(0) = SCADA_SCMD_RD
            bTmp(1) = Adr + Tab
            bTmp(2) = CNPar
            bTmp(3) = nByte

            bTmp = ScadaPrepCmd(bTmp)
            ackres = ScadaDataExchange(tcp, bTmp, bRcv)

            If (ackres = eBck_Result.OK) Then Array.Copy(bRcv, 1, Buff, 0, nByte)
                     
        Catch ex As Exception
            ackres = eBck_Result.BadMsg
        End Try

        Return ackres

    End Function

    ''' <summary>
    ''' Extended-frame write: [0xE2, table, parameter, size, data], each 16-bit field big-endian, 7
    ''' + buff.Length bytes in all. Size is sent as given, separately from buff.Length.
    ''' </summary>
    Public Shared Function SCADA_SlaveWrE(tcp As TcpClient, ByVal CNTab As UShort, ByVal CNPar As UShort, ByVal Size As UShort, buff() As Byte, Optional UseAsyncWrite As Boolean = False) As eBck_Result
        Dim aTmpCmd(buff.Length + SCADA_OVERHEAD) As Byte
        Dim aTmpRcv() As Byte = {}

        Dim ackres As eBck_Result = eBck_Result.Busy

        Try

            aTmpCmd(0) = SCADA_SCMD_EWR
            Array.Copy(BitConverter.GetBytes(CNTab), 0, aTmpCmd, 1, 2)
            SwapByte(aTmpCmd, 1, 2)

            Array.Copy(BitConverter.GetBytes(CNPar), 0, aTmpCmd, 3, 2)
            SwapByte(aTmpCmd, 3, 2)

            Array.Copy(BitConverter.GetBytes(Size), 0, aTmpCmd, 5, 2)
            SwapByte(aTmpCmd, 5, 2)

            Array.Copy(buff, 0, aTmpCmd, 7, buff.Length)

            aTmpCmd = ScadaPrepECmd(aTmpCmd)
            ackres = ScadaDataExchange(tcp, aTmpCmd, aTmpRcv)

            If (ackres = eBck_Result.OK) Then

            End If

        Catch ex As Exception
            LogEvent(ex, "")
            DebugAssert(Nothing)
            ackres = eBck_Result.eBck_R_Ukw
        End Try

        Return ackres

    End Function

    ''' <summary>
    ''' Short-frame write: [W or T, Adr+Tab, CNPar, size, data], buff.Length + 4 bytes in all.
    ''' </summary>
    Public Shared Function SCADA_SlaveWR(tcp As TcpClient, ByVal Adr As Byte, ByVal Tab As Byte, ByVal CNPar As Byte, ByVal size As Byte, buff() As Byte, Optional UseAsyncWrite As Boolean = False) As eBck_Result
        Dim aTmpCmd(buff.Length + SCADA_OVERHEAD - 3) As Byte
        Dim aTmpRcv() As Byte = {}

        Dim ackres As eBck_Result = eBck_Result.Busy

        Try

            aTmpCmd(1) = Adr + Tab
            aTmpCmd(2) = CNPar
            aTmpCmd(3) = size


            If UseAsyncWrite Then
                aTmpCmd(0) = SCADA_SCMD_WRASYNC

            Else
                aTmpCmd(0) = SCADA_SCMD_WR

            End If

            Array.Copy(buff, 0, aTmpCmd, 4, buff.Length)

            aTmpCmd = ScadaPrepCmd(aTmpCmd)
            ackres = ScadaDataExchange(tcp, aTmpCmd, aTmpRcv)

            If (ackres = eBck_Result.OK) Then

            End If

        Catch ex As Exception
            LogEvent(ex, "")
            DebugAssert(Nothing)
            ackres = eBck_Result.eBck_R_Ukw
        End Try

        Return ackres

    End Function

    ''' <summary>
    ''' Writes nByte bytes to EEP at Addr/Ofst with service command '4'. The payload is 11 + nByte
    ''' bytes: command, 16-bit address, 32-bit offset and 32-bit count, all big-endian, then the
    ''' data. The one-byte receive buffer means only a status-only reply of length 1 is accepted,
    ''' within 10000 ms.
    ''' </summary>
    Public Function SCADA_SlaveEEP_WR(ByVal Addr As UInt16, ByVal Ofst As UInt32, ByVal nByte As UInt32, ByRef Buff() As Byte) As eBck_Result

        Try

            Dim bTmpCmd() As Byte = {}
            Dim bTmpRes(0) As Byte


            ReDim bTmpCmd(10 + nByte)
            bTmpCmd(0) = SCADA_CECMD_BCKW ' SCADA WR EEP 
            Array.Copy(BitConverter.GetBytes(Addr), 0, bTmpCmd, 1, 2)
            SwapByte(bTmpCmd, 1, 2)

            Array.Copy(BitConverter.GetBytes(Ofst), 0, bTmpCmd, 3, 4)
            SwapByte(bTmpCmd, 3, 4)

            Array.Copy(BitConverter.GetBytes(nByte), 0, bTmpCmd, 7, 4)
            SwapByte(bTmpCmd, 7, 4)

            Array.Copy(Buff, 0L, bTmpCmd, 11L, nByte)

            bTmpCmd = ScadaPrepECmd(bTmpCmd)
            Return Me.ScadaDataExchange(m_tcpClient, bTmpCmd, bTmpRes, 10000)

        Catch ex As Exception
            LogEvent(ex, "")
            Return eBck_Result.eBck_R_Ukw

        Finally

        End Try

    End Function

    ''' <summary>
    ''' EEP read with command '3'; the 11-byte request carries no data. The receive buffer has nByte
    ''' + 1 elements, so only a reply of exactly that length is accepted: nByte 16 expects 17, a
    ''' status plus 16 data bytes. Waits up to 15000 ms.
    ''' </summary>
    Public Function SCADA_SlaveEEP_RD(ByVal Addr As UInt16, ByVal Ofst As UInt32, ByVal nByte As UInt32, ByRef Buff() As Byte) As eBck_Result

        Try

            Dim bTmpCmd(SCADA_OVERHEAD + 4) As Byte
            Dim bTmpRcv(nByte) As Byte


            bTmpCmd(0) = SCADA_CECMD_BCKR ' SCADA RD EEP 
            Array.Copy(BitConverter.GetBytes(Addr), 0, bTmpCmd, 1, 2)
            SwapByte(bTmpCmd, 1, 2)

            Array.Copy(BitConverter.GetBytes(Ofst), 0, bTmpCmd, 3, 4)
            SwapByte(bTmpCmd, 3, 4)

            Array.Copy(BitConverter.GetBytes(nByte), 0, bTmpCmd, 7, 4)
            SwapByte(bTmpCmd, 7, 4)

            bTmpCmd = ScadaPrepECmd(bTmpCmd)

            Dim ackres As eBck_Result = Me.ScadaDataExchange(m_tcpClient, bTmpCmd, bTmpRcv, 15000)


            If (ackres = eBck_Result.OK) Then
                Array.Copy(bTmpRcv, 1L, Buff, 0L, nByte)

            End If

            Return ackres

        Catch ex As Exception
            LogEvent(ex, "")
            Return eBck_Result.eBck_R_Ukw

        Finally

        End Try

    End Function
    ''' <summary>
    ''' Extended-frame read: [0xE1, table, parameter, length], each 16-bit big-endian, 7 bytes. bRes
    ''' starts empty, so any reply length is accepted; on OK, iLen bytes after the status are copied
    ''' into Buff.
    ''' </summary>
    Public Shared Function SCADA_SlaveRdE(tcp As TcpClient, ByVal iTab As UShort, ByVal iPar As UShort, ByVal iLen As UShort, ByRef Buff() As Byte) As eBck_Result
        Dim bTmpCmd(SCADA_OVERHEAD) As Byte
        Dim bRes() As Byte = {}

        Dim ackres As eBck_Result = eBck_Result.Busy

        Try

            bTmpCmd(0) = SCADA_SCMD_ERD
            Array.Copy(BitConverter.GetBytes(iTab), 0, bTmpCmd, 1, 2)
            SwapByte(bTmpCmd, 1, 2)

            Array.Copy(BitConverter.GetBytes(iPar), 0, bTmpCmd, 3, 2)
            SwapByte(bTmpCmd, 3, 2)

            Array.Copy(BitConverter.GetBytes(iLen), 0, bTmpCmd, 5, 2)
            SwapByte(bTmpCmd, 5, 2)

            bTmpCmd = ScadaPrepECmd(bTmpCmd)

            ackres = ScadaDataExchange(tcp, bTmpCmd, bRes)


            If (ackres = eBck_Result.OK) Then
                Array.Copy(bRes, 1, Buff, 0, iLen)

            End If


        Catch ex As Exception
            LogEvent(ex, "")
            ackres = eBck_Result.eBck_R_Ukw

        End Try
        Return ackres

    End Function

    ''' <summary>
    ''' Test response status and flag instrument connection
    ''' </summary>
    ''' <param name="Ack"></param>
    ''' <remarks></remarks>
    Private Sub AcknowledgeStatus(Ack As eBck_Result)
        ' A non-zero status sets the matching connection flag; a zero (OK) status clears only the
        ' RS485 error flag and leaves the others as they are.
        If (Ack) Then

            Select Case Ack

                Case eBck_Result.AckRxTmOut

                    m_IsUnplug_S = True

                Case eBck_Result.AckBackup
                    m_IsInBackup = True

                Case eBck_Result.AckService
                    m_IsService_ = True

                Case eBck_Result.AckUnplug
                    m_IsUnplug_B = True

                Case eBck_Result.AckErr485
                    m_RS485Error = True

                Case Else

            End Select

        Else
            m_RS485Error = False

        End If

    End Sub

    ''' <summary>
    ''' Reads nByte bytes of client IdCli's table/parameter data through SCADA. Payload [0x83,
    ''' IdCli, 2, CNTab, CNPar, nByte]; any reply length is accepted, and the data after the status
    ''' byte is copied into Buff.
    ''' </summary>
    Public Function ClientData_Rd(ByVal IdCli As Byte, ByVal CNTab As Byte, ByVal CNPar As Byte, ByVal nByte As Byte, ByRef Buff() As Byte) As eBck_Result
        Dim bTmpCmd(5) As Byte
        Dim bRes() As Byte = {}

        Dim ackres As eBck_Result

        Try
            bTmpCmd(0) = SCADA_CCMD_RDCNCLI
            bTmpCmd(1) = IdCli
            bTmpCmd(2) = &H2
            bTmpCmd(3) = CNTab
            bTmpCmd(4) = CNPar
            bTmpCmd(5) = nByte

            bTmpCmd = ScadaPrepCmd(bTmpCmd)
            ackres = ScadaDataExchange(m_tcpClient, bTmpCmd, bRes)

            If (ackres = eBck_Result.OK) Then
                Array.Copy(bRes, 1, Buff, 0, nByte)

            End If

            Return ackres

        Catch ex As Exception
            LogEvent(ex, "")
            DebugAssert(Nothing)
            Return eBck_Result.eBck_R_Ukw

        Finally
            m_tcpClient.Client.Blocking = False

        End Try

    End Function

    ''' <summary>
    ''' Write counterpart: [0x84, IdCli, 1, CNTab, CNPar, nByte, data], 6 + nByte bytes, with a
    ''' 10000 ms reply timeout.
    ''' </summary>
    Public Function ClientData_Wr(ByVal IdCli As Byte, ByVal CNTab As Byte, ByVal CNPar As Byte, ByVal nByte As Byte, ByRef Buff() As Byte) As eBck_Result
        Dim bTmpCmd() As Byte = {}
        Dim bRes() As Byte = {}

        Try
            ReDim bTmpCmd(5 + nByte)

            bTmpCmd(0) = SCADA_CCMD_WRCNCLI
            bTmpCmd(1) = IdCli
            bTmpCmd(2) = &H1
            bTmpCmd(3) = CNTab
            bTmpCmd(4) = CNPar
            bTmpCmd(5) = nByte
            Array.Copy(Buff, 0, bTmpCmd, 6, nByte)

            bTmpCmd = ScadaPrepCmd(bTmpCmd)
            Return ScadaDataExchange(m_tcpClient, bTmpCmd, bRes, 10000)

        Catch ex As Exception
            LogEvent(ex, "")
            DebugAssert(Nothing)
            Return eBck_Result.eBck_R_Ukw

        Finally
            Try
                m_tcpClient.Client.Blocking = False

            Catch
            End Try

        End Try

    End Function

    ''' <summary>
    ''' The write timeout is set on each call, so it follows each caller's value.
    ''' </summary>
    Private Shared Sub BufferWrite(stream As NetworkStream, Buff() As Byte, iTimeOut As Integer)

        stream.WriteTimeout = iTimeOut
        stream.Write(Buff, 0, Buff.Length)

    End Sub

    ''' <summary>
    ''' Writes only when the client reports connected and there is at least one byte; returns
    ''' whether it wrote.
    ''' </summary>
    Private Shared Function BufferWrite(tcp As TcpClient, Buff() As Byte, iTimeOut As Integer) As Boolean

        If tcp.Connected And Buff IsNot Nothing AndAlso Buff.Length > 0 Then
            BufferWrite(tcp.GetStream, Buff, iTimeOut)
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Scada Data echange with reply timeout control 
    ''' </summary>
    ''' <param name="tcp"></param>
    ''' <param name="aBufTx"></param>
    ''' <param name="aBufRx"></param>
    ''' <param name="iTmOutRx"></param> 
    ''' <param name="AckCheck"></param> 
    ''' <returns>Acknowledge result, timeout or scada unplugged</returns>
    ''' <remarks>Max timeout to read response</remarks>
    Private Shared Function ScadaDataExchange(tcp As TcpClient, ByRef aBufTx() As Byte, ByRef aBufRx() As Byte, Optional iTmOutRx As Integer = 5000, Optional AckCheck As Boolean = True) As eBck_Result
        ' The status stays eBck_R_Ukw if an exception ends the exchange, for example when a reply
        ' with a bad checksum decodes to an empty buffer and reading aBufRx(0) throws.
        Dim ackres As eBck_Result = eBck_Result.eBck_R_Ukw
        Dim stream As NetworkStream


        If (tcp.Connected) AndAlso (tcp.Client.Connected) Then

            ' Locking on the client serialises exchanges from different threads, so one caller
            ' cannot read another caller's reply.
            SyncLock (tcp)
                ' Blocking mode is on only for the exchange; non-blocking is restored after the
                ' Try block on every path.
                tcp.Client.Blocking = True
                stream = tcp.GetStream
                stream.ReadTimeout = iTmOutRx

                Try
                    ' clear buffer byte
                    BufferFlush(stream, tcp)

                    ' Stale bytes from earlier replies or notifications are flushed just before
                    ' the write, so the frame read next belongs to this request.
                    BufferWrite(stream, aBufTx, iTmOutRx)

                    ' aBufRx.Length is the expected payload length: a pre-sized buffer needs an
                    ' exact-length match, an empty one accepts any. The decoded payload replaces
                    ' aBufRx.
                    If (BufferRead(aBufRx, aBufRx.Length, stream, tcp)) Then
                        ackres = aBufRx(0)

                        ' Any non-zero status logs both frames in hex; the command character comes
                        ' from byte 6, the first payload byte in either frame type.
                        If (ackres) Then
                            Dim msgError As New System.Text.StringBuilder
                            Dim msgAck As New System.Text.StringBuilder

                            Dim cmdByte As String = Chr(aBufTx(6))

                            For Each b As Byte In aBufTx
                                msgError.Append(b.ToString("X2") & " ")

                            Next
                            For Each b As Byte In aBufRx
                                msgAck.Append(b.ToString("X2") & " ")
                            Next

                            LogEvent(String.Format("Error CMD [{1}] --> [{0}]", msgError.ToString, cmdByte), EventLogEntryType.Error)
                            LogEvent(String.Format("Error CMD [{1}]<-- [{0}]", msgAck.ToString, ackres.ToString), EventLogEntryType.Error)

                        End If

                    Else
                        ' No matching frame arrived before the read timeout.
                        ackres = eBck_Result.RxTimeout
                    End If

                Catch ex As Exception
                    LogEvent(ex, "")
                    BufferFlush(stream, tcp)

                End Try
                tcp.Client.Blocking = False
            End SyncLock

        Else
            ackres = eBck_Result.ScadaUnplug  ' poco prima della connessione, la connessione non è persa , probabilmente ho sofferto un reset dello scada 

        End If

        Return ackres

    End Function

#Region "SelPoll - start polling instruments"

#Region ""
    ''' <summary>
    ''' Last mask SCADA accepted through StartPolling or StopPolling.
    ''' </summary>
    Public ReadOnly Property PollMask As UInt32
        Get
            Return m_lastInstrMsk
        End Get
    End Property

    ''' <summary>
    ''' Sends 'P' plus the 32-bit mask in big-endian order; the reply must be 2 bytes long. Returns
    ''' ScadaUnplug when the client is not connected.
    ''' </summary>
    Public Shared Function ScadaSelPolling(tcp As TcpClient, ByRef iPollMsk As UInt32) As eBck_Result

        Dim ackres As eBck_Result = eBck_Result.ScadaUnplug
        If (tcp.Connected) Then

            Dim bTmpCmd(4) As Byte
            Dim bBitMsk(1) As Byte

            Try

                bTmpCmd(0) = SCADA_CCMD_SELPOLL
                Array.Copy(BitConverter.GetBytes(iPollMsk), 0, bTmpCmd, 1, 4)
                SwapByte(bTmpCmd, 1, 4)


                bTmpCmd = ScadaPrepCmd(bTmpCmd)
                ackres = ScadaDataExchange(tcp, bTmpCmd, bBitMsk)

            Catch ex As Exception
                DebugAssert(Nothing)

            End Try

        End If

        Return ackres

    End Function

    ''' <summary>
    ''' Removes bits from the polled set. The multi-client bits in m_MlnMask are always added to the
    ''' current set and are removed as well only when bDisMln is True. Example: current 0b1011,
    ''' m_MlnMask 0 and iDevMsk 0b0010 give 0b1011 And Not 0b0010 = 0b1001. The default iDevMsk, all
    ''' ones, stops every instrument. The stored mask changes only on an OK reply.
    ''' </summary>
    Public Function StopPolling(Optional iDevMsk As UInt32 = UInt32.MaxValue, Optional bDisMln As Boolean = False) As Boolean

        Dim bTmpCmd(4) As Byte
        Dim bRcv(2) As Byte
        Dim ackres As eBck_Result = eBck_Result.ScadaUnplug

        If (Me.IsConnected) Then
            Try

                If (bDisMln) Then
                    iDevMsk = iDevMsk Or m_MlnMask
                End If


                Me.m_lastInstrMsk = m_lastInstrMsk Or m_MlnMask


                iDevMsk = m_lastInstrMsk And Not iDevMsk

                ackres = ScadaSelPolling(Me.m_tcpClient, iDevMsk)
                If ackres = eBck_Result.OK Then
                    m_lastInstrMsk = iDevMsk
                    LogEvent(String.Format("Stop Polling Mask: 0x{0}", iDevMsk.ToString("X")), EventLogEntryType.Information)
                End If
            Catch ex As Exception
                LogEvent(ex, "")

            End Try
        End If

        Return ackres = eBck_Result.OK

    End Function


    ''' <summary>
    ''' Adds instruments to polling. With bRstMsk True (the default) the previous mask is dropped
    ''' and the request replaces it. With False it is OR-ed in, e.g. current 0b0001 plus 0b0100
    ''' gives 0b0101. bEnbMln also adds the m_MlnMask bits.
    ''' </summary>
    Public Function StartPolling(iDevMsk As UInt32, Optional bEnbMln As Boolean = False, Optional bRstMsk As Boolean = True) As Boolean
        Dim ackres As eBck_Result = eBck_Result.ScadaUnplug

        If (Me.IsConnected) Then
            Try

                If (bRstMsk) Then
                    m_lastInstrMsk = 0
                End If

                If (bEnbMln) Then
                    iDevMsk = iDevMsk Or m_MlnMask
                End If

                iDevMsk = iDevMsk Or m_lastInstrMsk

                ackres = ScadaSelPolling(Me.m_tcpClient, iDevMsk)
                If ackres = eBck_Result.OK Then
                    m_lastInstrMsk = iDevMsk
                    LogEvent(String.Format("Start Polling Mask: 0x{0}", iDevMsk.ToString("X")), EventLogEntryType.Information)
                End If
            Catch ex As Exception
                DebugAssert(Nothing)
            End Try

        End If

        Return ackres = eBck_Result.OK
    End Function

#End Region ' Start polling
#End Region

    ''' <summary>
    ''' Polling mask in effect; StartPolling and StopPolling both derive the next mask from it.
    ''' </summary>
    Private m_lastInstrMsk As UInt32
    ''' <summary>
    ''' Makes IdClient the selected client stored at client 0, table 0, parameter 101. The current
    ''' value is read first and written only if it differs, so repeating the same ID sends no write;
    ''' both written bytes hold the ID. The calls go through cVMSys, not Me.
    ''' </summary>
    Public Function SelectClient(IdClient As Byte) As eBck_Result
        Dim buffer(4) As Byte
        Dim ret((2 - 1)) As Byte

        Dim ackres As eBck_Result = eBck_Result.ScadaUnplug

        If (Me.IsConnected) Then

            ackres = cVMSys.ClientData_Rd(0, 0, 101, 2, ret)

            If (ackres = eBck_Result.OK) Then m_SelectedIDClient = ret(0)

            If (m_SelectedIDClient <> IdClient) Then
                LogEvent(String.Format("Select Client ID: {0}", IdClient), EventLogEntryType.Information)

                ret(0) = IdClient
                ret(1) = IdClient
                ackres = cVMSys.ClientData_Wr(0, 0, 101, 2, ret)

                If (ackres = eBck_Result.OK) Then m_SelectedIDClient = IdClient
            End If
        Else
            LogEvent(String.Format("Error Select Client ID: {0}", IdClient), EventLogEntryType.Error)
        End If


        Return ackres
    End Function



    ''' <summary>
    ''' The setter applies only when Force is True or the type is still UnKnown, so the first type
    ''' set stays. Client is replaced by VM25, and OnChangeProperty is raised with the old and new
    ''' values before the field changes.
    ''' </summary>
    Public Property SystemType(Optional Force As Boolean = False) As eSystemType
        Get
            Return Me.m_SystemType
        End Get
        Set(value As eSystemType)
            If (Force OrElse m_SystemType = eSystemType.UnKnown) Then
                If (value = eSystemType.Client) Then
                    LogEvent("Error Retrive System Type by Client", EventLogEntryType.Error)
                    LogEvent("System Type Forced VM25", EventLogEntryType.Warning)
                    value = eSystemType.VM25
                End If

                RaiseEvent OnChangeProperty(Me, "SystemType", m_SystemType, value)
                m_SystemType = value
            End If

        End Set
    End Property


#End Region ' Scada

#Region "Exchange data scada"

    ''' <summary>
    ''' Get Back-Up
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsInBackup As Boolean
        Get
            ' Set by Bck_Enter, an AckBackup status and listener code 'E'; cleared by Bck_Exit,
            ' listener code 'e', CloseConnection and the disconnect handler.
            Return m_IsInBackup
        End Get
    End Property

    ''' <summary>
    ''' CloseConnection checks this to decide whether to leave service mode before closing.
    ''' </summary>
    Public ReadOnly Property IsService As Boolean
        Get
            Return m_IsService_
        End Get
    End Property

    Public ReadOnly Property IsUnplug As Boolean
        Get
            Return m_IsUnplug_S
        End Get
    End Property

    Public ReadOnly Property RackUnplug As Boolean
        Get
            Return m_IsUnplug_B
        End Get
    End Property

    Public ReadOnly Property RS485Error As Boolean
        Get
            Return m_RS485Error
        End Get
    End Property

#End Region 'Gestione instruments service

#Region "Service MODE functions"

    ''' <summary>
    ''' Sends service-mode-on with no reply read. If the write goes out, it sets the backup flag,
    ''' raises OnScadaStatus(Service) and waits 1 s. Nothing happens when not connected.
    ''' </summary>
    Public Sub Bck_Enter()

        Dim bTmpCmd(4) As Byte
        Dim bTmpRep(255) As Byte

        If (Me.IsConnected) Then

            Try

                If (ScadaSendeCmd(SCADA_CECMD_BCKS)) Then
                    LogEvent("Service MODE ON", EventLogEntryType.Information)
                    m_IsInBackup = True
                    RaiseEvent OnScadaStatus(Me, eScadaStatus.Service)
                    GUIUtils.Sleep(1000)
                End If


            Catch ex As Exception
                LogEvent(ex, "")
                LogEvent(String.Format("Service MODE: {0}", ex.Message), EventLogEntryType.Error)
                DebugAssert(Nothing)

            Finally
                m_tcpClient.Client.Blocking = False

            End Try
        End If

    End Sub

    ''' <summary>
    ''' Leaves and re-enters service mode with 250 ms pauses between the steps.
    ''' </summary>
    Public Sub RefreshServiceMode()
        Bck_Exit()
        GUIUtils.Sleep(250)
        Bck_Enter()
        GUIUtils.Sleep(250)
        My.Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Counterpart of Bck_Enter using command '2', with no pause after it.
    ''' </summary>
    Public Sub Bck_Exit()

        Dim bTmpCmd(4) As Byte
        Dim bTmpRep(255) As Byte

        If (Me.IsConnected) Then

            Try

                If (ScadaSendeCmd(SCADA_CECMD_BCKE)) Then
                    m_IsInBackup = False
                    LogEvent("Service MODE OFF", EventLogEntryType.Information)
                    RaiseEvent OnScadaStatus(Me, eScadaStatus.idle)
                End If


            Catch ex As Exception
                LogEvent(ex, "")
                Debug.Print(ex.ToString)
                LogEvent(String.Format("Service MODE: {0}", ex.Message), EventLogEntryType.Error)

            Finally
                m_tcpClient.Client.Blocking = False

            End Try
        End If

    End Sub
#End Region ' Service MODE functions

#Region "Static Functions"

    ''' <summary>
    ''' Reverses length bytes in place from startIndex; length 0 means the whole buffer. Callers use
    ''' it to turn BitConverter's host order into the big-endian wire order and back: on a
    ''' little-endian host, GetBytes(5UI) is {05,00,00,00}, and swapping 4 bytes gives
    ''' {00,00,00,05}.
    ''' </summary>
    Public Shared Sub SwapByte(ByRef buff() As Byte, Optional ByVal startIndex As Integer = 0, Optional ByVal length As Integer = 0)
        Dim bTemp() As Byte

        If (length = 0) Then
            length = buff.Length
        End If

        If (length < 1) Then
            Return
        End If


        ' A start index outside the buffer leaves it unchanged.
        If (startIndex > buff.Length - 1) Or (startIndex < 0) Then
            Return

        End If

        ReDim bTemp(length - 1)
        Array.Copy(buff, startIndex, bTemp, 0, length)
        For iTmp = 0 To bTemp.Length - 1
            buff(startIndex + iTmp) = bTemp(length - 1 - iTmp)
        Next

    End Sub

    ''' <summary>
    ''' Builds a short frame: "FCMD", one length byte, a checksum, then the payload from index 6.
    ''' The checksum is computed while the tag and checksum bytes are still zero, so it covers only
    ''' the length and payload. For payload {0x53}: length 1, and (1 + 0x53 = 0x54) Xor 0xFF gives
    ''' checksum 0xAB. Payloads over 255 bytes fail CByte and return an empty array.
    ''' </summary>
    Public Shared Function ScadaPrepCmd(ByRef Buff() As Byte) As Byte()

        Dim bTmpCmd() As Byte = {}

        Try

            ReDim bTmpCmd(Buff.Length + 5)

            bTmpCmd(4) = CByte(Buff.Length)
            Array.Copy(Buff, 0, bTmpCmd, 6, Buff.Length)

            bTmpCmd(5) = ChkSumCalc(bTmpCmd)

            bTmpCmd(0) = ByteF
            bTmpCmd(1) = ByteC
            bTmpCmd(2) = ByteM
            bTmpCmd(3) = ByteD

        Catch ex As Exception
            ReDim bTmpCmd(-1)
            LogEvent(ex, "")
            Debug.Print(ex.ToString)
        End Try

        Return bTmpCmd

    End Function

    ''' <summary>
    ''' Extended frame: "ECM", a 16-bit big-endian length at bytes 3-4, the checksum at 5, the
    ''' payload from 6. The tag is written after the checksum, so the checksum covers the two length
    ''' bytes and the payload.
    ''' </summary>
    Public Shared Function ScadaPrepECmd(ByRef Buff() As Byte) As Byte()

        Dim bTmpCmd() As Byte = {}

        Try

            ReDim bTmpCmd(Buff.Length + 5)
            Dim len As UInt16 = Buff.Length

            Array.Copy(BitConverter.GetBytes(len), 0, bTmpCmd, 3, 2)
            SwapByte(bTmpCmd, 3, 2)

            Array.Copy(Buff, 0, bTmpCmd, 6, Buff.Length)

            bTmpCmd(5) = ChkSumCalc(bTmpCmd)
            bTmpCmd(0) = ByteE
            bTmpCmd(1) = ByteC
            bTmpCmd(2) = ByteM

        Catch ex As Exception
            ReDim bTmpCmd(-1)
            LogEvent(ex, "")
            Debug.Print(ex.ToString)
        End Try

        Return bTmpCmd

    End Function

    ''' <summary>
    ''' Reads and drops everything currently available; any exception is ignored.
    ''' </summary>
    Public Shared Sub BufferFlush(ByRef cStream As NetworkStream, ByRef cClient As TcpClient)
        Dim bTmpRes() As Byte = {}

        'local client disconnect
        'server client disconnect 
        'mai fatto un client connect
        Try
            If (cClient.Available <> 0) Then
                ReDim bTmpRes(cClient.Available)
                cStream.Read(bTmpRes, 0, bTmpRes.Length)
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Scans the stream one byte at a time for a reply tag and skips anything else. "RSPT" is
    ''' followed by a one-byte length; "ERS" by a two-byte big-endian length that is swapped in
    ''' place. If Size &gt; 0, a header counts only when its length equals Size, otherwise scanning
    ''' goes on; if Size is 0, the header length is taken and written back to Size. Then Size + 1
    ''' bytes (checksum and payload) are read at index 5, and BufferDecode replaces Buff.
    ''' </summary>
    Public Shared Function BufferRead(ByRef Buff() As Byte, ByRef Size As Short, ByRef tcpStream As NetworkStream, ByRef tcpClient As TcpClient) As Boolean
        Dim bTmp() As Byte = {}

        Dim bLoop As Boolean = True
        Dim bRetVal As Boolean = False
        Const LEN_OVERHEAD As Integer = 6

        Dim lenBuff As Short
        Dim bTypeheadder As Boolean = False

        Dim typeResp As Integer
        Dim tmWAit As New cTimer

        Try

            If (Size > 0) Then
                ReDim bTmp(Size + LEN_OVERHEAD - 1)
            Else
                ReDim bTmp(255)
            End If

            tmWAit.TmSet(tcpStream.ReadTimeout)


            While (bLoop)

                ' With no data waiting, the loop keeps calling DoEvents until the timer set from
                ' ReadTimeout expires, then returns False.
                If (tcpStream.DataAvailable) Then

                    If tcpStream.Read(bTmp, 0, 1) > 0 Then

                        If bTmp(0) = ByteR Then

                            bTmp(1) = tcpStream.ReadByte()

                            If bTmp(1) = ByteS Then
                                bTmp(2) = tcpStream.ReadByte()

                                If bTmp(2) = ByteP Then
                                    bTmp(3) = tcpStream.ReadByte()

                                    If bTmp(3) = ByteT Then

                                        ' size analisi
                                        bTmp(4) = tcpStream.ReadByte()
                                        lenBuff = bTmp(4)
                                        typeResp = TYPE_RESP
                                        bTypeheadder = True

                                    End If
                                End If
                            End If

                        ElseIf bTmp(0) = ByteE Then

                            bTmp(1) = tcpStream.ReadByte() ' second byte 
                            If bTmp(1) = ByteR Then
                                bTmp(2) = tcpStream.ReadByte()  ' thirt byte

                                If bTmp(2) = ByteS Then

                                    tcpStream.Read(bTmp, 3, 2)
                                    SwapByte(bTmp, 3, 2)
                                    lenBuff = BitConverter.ToInt16(bTmp, 3)
                                    typeResp = TYPE_ERS_
                                    bTypeheadder = True

                                End If
                            End If
                        End If

                        If bTypeheadder Then

                            If Size > 0 Then
                                If lenBuff = CType(Size, Integer) Then
                                    tcpStream.Read(bTmp, 5, Size + 1)
                                    Buff = BufferDecode(bTmp, typeResp)
                                    bLoop = False
                                    bRetVal = True
                                End If
                            Else
                                If (lenBuff > 0) Then
                                    Size = lenBuff
                                    ReDim Preserve bTmp(lenBuff + LEN_OVERHEAD - 1)

                                    tcpStream.Read(bTmp, 5, Size + 1)
                                    Buff = BufferDecode(bTmp, typeResp)
                                    bLoop = False
                                    bRetVal = True
                                End If

                            End If

                        End If

                    End If
                Else

                    If Not tmWAit.TmTst Then
                        bLoop = False

                    Else
                        Application.DoEvents()
                    End If

                End If

            End While


        Catch ex As Exception
            LogEvent(ex, "")
            ReDim Buff(-1)
        End Try

        Return bRetVal

    End Function

    ''' <summary>
    ''' Checks and strips a frame. For TYPE_RESP the checksum covers bytes 4..(5 + wLen): length,
    ''' checksum and payload. For TYPE_ERS_ it covers bytes 3..(5 + wLen), which adds the second
    ''' length byte. A valid frame yields the wLen payload bytes from index 6; a checksum failure
    ''' yields an empty array.
    ''' </summary>
    Private Shared Function BufferDecode(ByRef Buff() As Byte, iType As Integer) As Byte()

        Dim bTmpRes() As Byte = {}
        Dim bTmp() As Byte = {}
        Dim wLen As Short
        Dim bCmd As Byte

        Try

            If (iType = TYPE_RESP) Then

                wLen = CType(Buff(4), Short)
                bCmd = Buff(5)

                ReDim bTmp(wLen + 2)
                Array.Copy(Buff, 4, bTmp, 0, wLen + 2)
            Else

                ' The length reads in host order because BufferRead already swapped bytes 3-4.
                wLen = BitConverter.ToInt16(Buff, 3)
                bCmd = Buff(5)

                ReDim bTmp(wLen + 3)
                Array.Copy(Buff, 3, bTmp, 0, wLen + 3)

            End If

            If ChkSumTest(bTmp) Then
                ReDim bTmpRes(wLen - 1)
                Array.Copy(Buff, 6, bTmpRes, 0, wLen)

            Else
                ' ACK Checksum error

            End If

        Catch ex As Exception
            ' ACK Time out
            ReDim bTmpRes(-1)
            LogEvent(ex, "")
            DebugAssert(Nothing)
        End Try

        Return bTmpRes

    End Function

    ''' <summary>
    ''' In a correct frame the covered bytes, checksum included, sum to a value ending in 0xFF, so
    ''' ChkSumCalc returns 0; e.g. 1 + 0x53 + 0xAB = 0xFF.
    ''' </summary>
    Private Shared Function ChkSumTest(ByRef Buff() As Byte) As Boolean
        Return ChkSumCalc(Buff) = 0

    End Function

    ''' <summary>
    ''' Adds all bytes and returns the inverted low byte of the sum.
    ''' </summary>
    Private Shared Function ChkSumCalc(ByRef Buff() As Byte) As Byte
        Dim iSum As UInteger = 0

        For iTmp As Integer = 0 To Buff.Length - 1
            iSum = iSum + Buff(iTmp)

        Next
        Return CType(((iSum Xor 255UL) And 255UL), Byte)

    End Function

    ''' <summary>
    ''' Returns the index of the lowest set bit, e.g. 0x0C gives 2; both 0 and 0x01 give 0.
    ''' </summary>
    Friend Shared Function GetMaskShift8(bitmask As Byte) As Byte
        Dim iTmp As Byte = 0
        If (bitmask > 0) Then
            For n = 0 To 7
                If (bitmask And aPow2(n)) Then
                    iTmp = CType(n, Byte)
                    Exit For
                End If
            Next
        End If

        Return iTmp
    End Function
#End Region ' Static Functions 

#Region "Function private class"

    ''' <summary>
    ''' Opens the notification connection on HostPort + 1 with a 4000 ms read timeout. It waits for
    ''' any previous worker to stop by setting m_cancel, then clears the flag and starts the worker.
    ''' Returns False if the connection fails.
    ''' </summary>
    Private Function OpenTcpListenerCnn() As Boolean

        Try
            m_tcpListenerClient = New TcpClient(AddressFamily.InterNetwork)
            m_tcpListenerClient.NoDelay = True
            m_tcpListenerClient.Connect(m_HostName, m_HostPort + 1)

            m_tcpListenerStream = m_tcpListenerClient.GetStream
            m_tcpListenerStream.ReadTimeout = 4000

            Try

                m_cancel = True
                Do
                    Application.DoEvents()
                    Thread.Sleep(100)
                Loop While m_bw.IsBusy
            Catch ex As Exception

            End Try

            m_cancel = False
            m_bw.RunWorkerAsync()

            Return True
        Catch ex As Exception
            LogEvent(ex, "")

            Return False

        End Try
    End Function

    ''' <summary>
    ''' Reads one notification of any length (Size 0) and sets the state flags from its first
    ''' payload byte; other codes are only printed.
    ''' </summary>
    Private Function Recive_message() As stc_BroadcastMsg

        Dim bTmp() As Byte = {}
        Dim bTmpRcv(255) As Byte
        Dim bTmpBroadcast As stc_BroadcastMsg

        bTmpBroadcast = New stc_BroadcastMsg

        Try

            Dim bRes As Boolean
            Dim i As Short = 0

            bRes = BufferRead(bTmp, i, m_tcpListenerStream, m_tcpListenerClient)

            If (bRes) Then
                Select Case bTmp(0)
                    Case SCADA_LISTENER_SERVICE_E

                        m_IsService_ = True

                    Case SCADA_LISTENER_SERVICE_O

                        m_IsService_ = False
                    Case SCADA_LISTENER_UNPLUGGED

                        m_IsUnplug_B = True

                    Case SCADA_LISTENER_CONNECTED

                        m_IsUnplug_B = False

                    Case SCADA_LISTENER_BACKUP__E

                        m_IsInBackup = True

                    Case SCADA_LISTENER_BACKUP__O

                        m_IsInBackup = False

                    Case Else
                        Debug.Print("ACK: {0}", Chr(bTmp(0)))

                End Select

            End If

        Catch ex As Exception
            LogEvent(ex, "")
            Debug.Print(ex.ToString)
        End Try


        Return bTmpBroadcast

    End Function

    ''' <summary>
    ''' Checks the listener socket every 50 ms until m_cancel is set, reading one notification when
    ''' bytes are waiting and reporting it with progress value 0.
    ''' </summary>
    Private Sub m_bw_DoWork(sender As Object, e As DoWorkEventArgs) Handles m_bw.DoWork

        Try

            While (1)

                If m_cancel Then
                    Exit While
                End If

                ' Available does not block, so Recive_message runs only once a notification has at
                ' least begun to arrive.
                If (m_tcpListenerClient.Available > 0) Then
                    Dim m As stc_BroadcastMsg = Recive_message()

                    If (m.Buff IsNot Nothing) Then
                        m_bw.ReportProgress(0, m)
                    End If
                End If

                Thread.Sleep(50)
            End While

        Catch ex As Exception
            LogEvent(ex, "")
            Debug.Print(ex.ToString)
        End Try


    End Sub

    ''' <summary>
    ''' The progress value is matched against the SCADA_4001 codes: error and disconnect close the
    ''' connection, keep-alive does nothing, a broadcast page message raises OnScadaEvent, and any
    ''' other value beeps.
    ''' </summary>
    Private Sub m_bw_ProgressChanged(sender As Object, e As ProgressChangedEventArgs) Handles m_bw.ProgressChanged
        Try

            Select Case e.ProgressPercentage

                Case SCADA_4001_ERROR
                    m_IsUnplug_S = True
                    CloseConnection()

                Case SCADA_4001_DISCONNECT
                    m_IsUnplug_S = True
                    CloseConnection()

                Case SCADA_4001_KEEP_ALIVE
                Case SCADA_4001_BROADCAST
                    If e.UserState IsNot Nothing Then
                        Dim m As stc_BroadcastMsg = e.UserState

                        If m.MsgType = SCADA_LISTENER_PAGE Then
                            RaiseEvent OnScadaEvent(m.InstrType, CType(IIf(m.Buff IsNot Nothing, System.Text.Encoding.ASCII.GetString(m.Buff), String.Empty), EventScadaArgs))
                        End If
                    End If

                Case Else
                    Beep()

            End Select

        Catch ex As Exception
            LogEvent(ex, "")
            Debug.Print(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Once a second: if the link is gone, the timer disposes itself and raises OnScadaDisconnect
    ''' without closing the sockets.
    ''' </summary>
    Private Sub tCheckTcp_Tick(sender As Object, e As EventArgs) Handles m_tCheckTcp.Tick

        If Not (IsConnected) Then

            m_tCheckTcp.Dispose()
            RaiseEvent OnScadaDisconnect(Me)
        End If

    End Sub

    ''' <summary>
    ''' Releases the process object once the process exits.
    ''' </summary>
    Private Sub m_procScada_Exited(sender As Object, e As EventArgs) Handles m_procScada.Exited

        m_procScada.Dispose()
        m_procScada = Nothing

    End Sub


    ''' <summary>
    ''' Handles this instance's own OnScadaDisconnect, so every raise, from CloseConnection or from
    ''' the link check, clears the backup and service flags and the selected client ID.
    ''' </summary>
    Private Sub VMSystem_OnScadaDisconnect(sender As Object) Handles Me.OnScadaDisconnect
        Dim _scada As VMSystem = CType(sender, VMSystem)
        Me.m_IsInBackup = False
        Me.m_IsService_ = False

        LogEvent(String.Format("Scada {0}:{1} Connection lost.", _scada.HostName, _scada.HostPort), EventLogEntryType.Warning)
        Me.m_SelectedIDClient = 0

    End Sub


#End Region ' Function private class

End Class
