Imports System.Text.RegularExpressions
Imports System.Net.Sockets

''' <summary>
''' classe che verifica ogni secondo se il indirizzo ip è raggiungibile
''' </summary>
''' <remarks></remarks>
Public Class ClassAliveIPAddress : Implements IDisposable
    ''' <summary>
    ''' Evento che notifica gl' stati del presidio
    ''' </summary>
    ''' <param name="sender">Oggetto ClassAliveIPAddress</param>
    ''' <param name="info">Argomenti che rappresentano gl' stato del presidio</param>
    ''' <remarks></remarks>
    Delegate Sub ChangeStateEventHandler(ByVal sender As Object, ByVal info As DetailsArgs)
    ''' <summary>
    ''' Evento che notifica la RICONNESSIONE del device
    ''' </summary>
    ''' <param name="sender">Oggetto ClassAliveIPAddress</param>
    ''' <param name="info">Argomenti che rappresentano gl' stato del presidio</param>
    ''' <remarks></remarks>
    Delegate Sub ReConnectionEventHandler(ByVal sender As Object, ByVal info As DetailsArgs)
    ''' <summary>
    ''' Evento che notifica la PERDITA della connessione del device
    ''' </summary>
    ''' <param name="sender">Oggetto ClassAliveIPAddress</param>
    ''' <param name="info">Argomenti che rappresentano gl' stato del presidio</param>
    ''' <remarks></remarks>
    Delegate Sub LostConnectionEventHandler(ByVal sender As Object, ByVal info As DetailsArgs)
    ''' <summary>
    ''' Evento che notifica la SCADENZA della connessione del device, i secondi della scadenza sono passati dal parametro TimeOut
    ''' </summary>
    ''' <param name="sender">Oggetto ClassAliveIPAddress</param>
    ''' <param name="info">Argomenti che rappresentano gl' stato del presidio</param>
    ''' <remarks></remarks>
    Delegate Sub TimeOutConnectionEventHandler(ByVal sender As Object, ByVal info As DetailsArgs)
    ''' <summary>
    ''' Evento che notifica il cambiamento dell'indirizzo ip
    ''' </summary>
    ''' <param name="sender">Oggetto AliveIPAddress</param>
    ''' <param name="info">Argomenti che rappresentano gl' stato del presidio</param>
    ''' <remarks></remarks>
    Delegate Sub ChangeIPEventHandler(ByVal sender As Object, ByVal info As DetailsArgs)
    Delegate Sub OnChangeStateEventHandler(ByVal sender As Object, ByVal state As eStatusConnection)

    Shadows Event OnChangeState As OnChangeStateEventHandler
    ''' <summary>
    ''' Evento che notifica la RICONNESSIONE del device
    ''' </summary>
    ''' <param name="sender">Oggetto ClassAliveIPAddress</param>
    ''' <param name="IPAddr">Argomenti che rappresentano gl' stato del presidio</param>
    ''' <remarks></remarks>
    Delegate Sub OnReConnectionEventHandler(ByVal sender As Object, ByVal IPAddr As String, ByVal Port As Integer)
    Public Event OnReConnection As OnReConnectionEventHandler
    ''' <summary>
    ''' Evento che notifica la PERDITA della connessione del device
    ''' </summary>
    ''' <param name="sender">Oggetto ClassAliveIPAddress</param>
    ''' <param name="IPAddr">Argomenti che rappresentano gl' stato del presidio</param>
    ''' <remarks></remarks>
    Delegate Sub OnLostConnectionEventHandler(ByVal sender As Object, ByVal IPAddr As String, ByVal Port As Integer)

    Public Event OnLostConnection As OnLostConnectionEventHandler
    ''' <summary>
    ''' Evento che notifica la SCADENZA della connessione del device, i secondi della scadenza sono passati dal parametro TimeOut
    ''' </summary>
    ''' <param name="sender">Oggetto ClassAliveIPAddress</param>
    ''' <param name="IPAddr">Argomenti che rappresentano gl' stato del presidio</param>
    ''' <remarks></remarks>
    Delegate Sub OnTimeOutConnectionEventHandler(ByVal sender As Object, ByVal IPAddr As String, ByVal Port As Integer)
    Public Event OnTimeOutConnection As OnTimeOutConnectionEventHandler
    ''' <summary>
    ''' Evento che notifica il cambiamento dell'indirizzo ip
    ''' </summary>
    ''' <param name="sender">Oggetto AliveIPAddress</param>
    ''' <param name="old_Address">Indirizzo ip prima del cambiamento</param>
    ''' <param name="new_address">Indirizzo ip dopo il cambiamento</param>
    ''' <remarks></remarks>
    Delegate Sub OnChangeIpEventHandler(ByVal sender As Object, ByVal old_Address As String, ByVal new_address As String, ByVal port As Integer)
    Public Event OnChangeIp As OnChangeIpEventHandler

    Private WithEvents m_timerAlive As System.Threading.Timer
    Private m_ipAddress As String
    Private m_portAddress As Integer

    Private m_Ports As New List(Of PortStatus)
    ''' <summary>
    ''' Seconds, kept when the constructor gets no positive TimeOut. Connected and Alive restart the
    ''' count on every tick, so it measures only time spent in other states.
    ''' </summary>
    Private m_timeout As Long = 300 'default 5 min
    Private m_startTimer As Date = Now
    Private m_StopPending As Boolean = False
    ''' <summary>
    ''' True from the start of a probe until its callback has updated the state; the tick does not
    ''' start another probe while it is set.
    ''' </summary>
    Private m_ConnectionPending As Boolean = False
    Private m_MacAddress As String = ""
    Private m_last_state As eStatusConnection = eStatusConnection.UnKnown
    Private m_socket As Net.Sockets.TcpClient
    ''' <summary>
    ''' stati della connessione
    ''' </summary>
    ''' <remarks></remarks>
    Enum eStatusConnection
        UnKnown
        Connected
        Disconnected
        Alive
        Lost
        TimeOut
    End Enum
    ''' <summary>
    ''' contenitore dell'informazioni dell'host 
    ''' </summary>
    ''' <remarks></remarks>
    Private Class PortStatus
        Public PortNumber As Integer = 0
        Public Online As Boolean = False
        Public Sub New(ByVal Port As Integer)
            PortNumber = Port
        End Sub
    End Class


    Public Class DetailsArgs : Inherits EventArgs
        Private m_state As eStatusConnection
        Private m_ip As String
        Private m_port As String
        Private m_Mac As String

        Public Sub New(ByVal state As eStatusConnection, ByVal ip As String, ByVal port As Integer, ByVal Mac As String)

            m_state = state
            m_ip = ip
            m_port = port
            m_Mac = Mac

        End Sub
        Public ReadOnly Property IP As String
            Get
                Return m_ip
            End Get
        End Property
        Public ReadOnly Property Ports As Integer
            Get
                Return m_port
            End Get
        End Property
        Public ReadOnly Property Port As Integer
            Get
                Return m_port
            End Get
        End Property
        Public ReadOnly Property MAC As String
            Get
                Return m_Mac
            End Get
        End Property
        ''' <summary>
        ''' stato del presidio
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property State As eStatusConnection
            Get
                Return m_state
            End Get
        End Property
    End Class


    ''' <summary>
    ''' Controlla se è disponibile porta aperta su un indirizzo ip
    ''' </summary>
    ''' <param name="IPAddr">Indirizzo da presidiare</param>
    ''' <param name="Ports">Porta da presidiare</param>
    ''' <param name="StartNow">Si vuole che il presidio inizi subito o che venga fatto in seguito?</param>
    ''' <param name="TimeOut">Secondi dopo i quali viene fatta scattare la scadenza del presidio di raggiungibilità</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal IPAddr As String, ByVal Ports() As Integer, Optional ByVal StartNow As Boolean = False, Optional ByVal TimeOut As Long = 0)
        ' Ports(0) becomes the default probe port and the port reported by the events; an empty
        ' array throws here.
        init(IPAddr, Ports(0), StartNow, TimeOut)
        For Each portNumber As Integer In Ports
            m_Ports.Add(New PortStatus(portNumber))
        Next
    End Sub

    ''' <summary>
    ''' Controlla se è disponibile porta aperta su un indirizzo ip
    ''' </summary>
    ''' <param name="IPAddr">Indirizzo da presidiare</param>
    ''' <param name="port">Porta da presidiare</param>
    ''' <param name="StartNow">Si vuole che il presidio inizi subito o che venga fatto in seguito?</param>
    ''' <param name="TimeOut">Secondi dopo i quali viene fatta scattare la scadenza del presidio di raggiungibilità</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal IPAddr As String, ByVal Port As Integer, Optional ByVal StartNow As Boolean = False, Optional ByVal TimeOut As Long = 0)
        init(IPAddr, Port, StartNow, TimeOut)
        m_Ports.Add(New PortStatus(Port))
    End Sub

    Private Sub init(ByVal IPAddr As String, ByVal Port As Integer, Optional ByVal StartNow As Boolean = False, Optional ByVal TimeOut As Long = 0)


        ' Zero or negative keeps the 300-second default.
        If TimeOut > 0 Then m_timeout = TimeOut
        If Not IPAddressValid(IPAddr) Then
            ' Anything that is not a dotted IPv4 string is resolved by DNS and the first IPv4
            ' address is kept; a name with no IPv4 address makes Find return Nothing and ToString
            ' throw.
            IPAddr = Net.Dns.GetHostEntry(IPAddr).AddressList.ToList.Find(Function(ip As Net.IPAddress) As Boolean
                                                                              Return ip.AddressFamily = AddressFamily.InterNetwork
                                                                          End Function).ToString()
        End If
        m_ipAddress = IPAddr
        m_portAddress = Port

        If StartNow Then CheckConnection()

    End Sub

    ''' <summary>
    ''' controllo attraverso il metodo BeginConnect della classe TcpClient
    ''' </summary>
    ''' <param name="port">specificare una variabile port per sovrascrivere le porte di default</param>
    ''' <remarks></remarks>
    Private Sub CheckConnection(Optional ByVal port As Integer = -1)

        ' -1 means the default port given to the constructor or set through the Port property.
        port = IIf(port <> -1, port, m_portAddress)

        m_ConnectionPending = True
        m_socket = New Net.Sockets.TcpClient()

        ' The port travels in AsyncState so the callback knows which PortStatus to update.
        m_socket.BeginConnect(m_ipAddress, port, New AsyncCallback(AddressOf ConnectedCallback), port)

    End Sub
    ''' <summary>
    ''' Expects an even number of hex characters with no separators, e.g. "001A2B3C4D5E" becomes
    ''' "00:1A:2B:3C:4D:5E"; a colon follows every pair but the last. Testing i = 0 first keeps a
    ''' two-character input from reaching Mod by zero.
    ''' </summary>
    Public Shared Function MACFormat(ByVal Mac As String) As String
        Dim sMac As New System.Text.StringBuilder("")
        For i As Integer = 0 To Mac.Length - 1 Step 2
            sMac.Append(Mac.Substring(i, 2))
            If i = 0 OrElse i Mod (Mac.Length - 2) <> 0 Then sMac.Append(":")
        Next
        Return sMac.ToString()
    End Function

    Private Sub ConnectedCallback(ByVal res As IAsyncResult)
        Dim newState As eStatusConnection = eStatusConnection.UnKnown
        Dim port As Integer = res.AsyncState
        Try
            ' EndConnect throws when the connection is refused or fails, and the outer Catch turns
            ' that into Disconnected.
            m_socket.EndConnect(res)

            If m_socket.Connected Then
                m_Ports.Find(Function(p As PortStatus) p.PortNumber = port).Online = True
                newState = eStatusConnection.Connected
                m_socket.Close()

                ' The MAC is learned only from a successful connection, and only with it can the
                ' tick follow an IP change later.
                If m_MacAddress = "" Then
                    Try
                        Dim arpList = ARP.List()
                        If arpList.Exists(Function(cl) cl.IP = m_ipAddress) Then
                            m_MacAddress = arpList.Find(Function(cl) cl.IP = m_ipAddress).MAC
                        End If
                    Catch ex As Exception

                    End Try

                End If

                ' Another offline port is probed before the state is updated; Return skips both
                ' the state change and the timer, which the chained probe's callback handles.
                ' Connected is therefore reached only when no other port is marked offline.
                For Each px As PortStatus In m_Ports.FindAll(Function(p) Not p.Online And Not p.PortNumber = port)
                    CheckConnection(px.PortNumber)
                    Return
                Next
            Else
                m_Ports.Find(Function(p As PortStatus) p.PortNumber = port).Online = False

                ' A failed port likewise hands over to a port still marked online, so Disconnected
                ' is reported only when no other port is online.
                For Each px As PortStatus In m_Ports.FindAll(Function(p) p.Online And Not p.PortNumber = port)
                    CheckConnection(px.PortNumber)
                    Return
                Next
                newState = eStatusConnection.Disconnected
            End If
        Catch ex As Exception
            newState = eStatusConnection.Disconnected
            m_socket.Close()
        End Try


        ' Connected after Lost becomes Alive so a reconnection differs from the first connection;
        ' TimeOut is never changed by probe results.
        Select Case newState
            Case eStatusConnection.Connected : Select Case m_stateConnection
                                                   Case eStatusConnection.UnKnown, eStatusConnection.Disconnected
                                                       m_stateConnection = eStatusConnection.Connected
                                                   Case eStatusConnection.Lost
                                                       m_stateConnection = eStatusConnection.Alive
                                               End Select

            ' A drop from Connected or Alive is Lost; a failure before any connection is
            ' Disconnected.
            Case eStatusConnection.Disconnected : Select Case m_stateConnection
                                                      Case eStatusConnection.Alive, eStatusConnection.Connected
                                                          m_stateConnection = eStatusConnection.Lost
                                                      Case eStatusConnection.UnKnown
                                                          m_stateConnection = eStatusConnection.Disconnected
                                                  End Select
        End Select

        m_ConnectionPending = False

        ' One-shot timer, recreated after every probe, so a tick never overlaps a probe; with
        ' m_StopPending set no further tick is scheduled.
        ' The lock keeps Stop and Dispose from slipping between the test and the new timer.
        SyncLock m_Ports
            If Not m_StopPending Then m_timerAlive = New Threading.Timer(AddressOf m_timerAlive_Tick, Nothing, 500, Threading.Timeout.Infinite)
        End SyncLock


    End Sub

    ''' <summary>
    ''' Only Alive, Lost and TimeOut have their own events; Connected, Disconnected and UnKnown are
    ''' seen only through OnChangeState.
    ''' </summary>
    Private Sub EventFilter(ByVal sender As Object, ByVal state As eStatusConnection) Handles Me.OnChangeState
        Select Case state
            Case eStatusConnection.Alive : RaiseEvent OnReConnection(Me, m_ipAddress, m_portAddress)
            Case eStatusConnection.Lost : RaiseEvent OnLostConnection(Me, m_ipAddress, m_portAddress)
            Case eStatusConnection.TimeOut : RaiseEvent OnTimeOutConnection(Me, m_ipAddress, m_portAddress)
        End Select
    End Sub
    Private m_stateConnection As eStatusConnection = eStatusConnection.UnKnown

    Private Sub m_timerAlive_Tick(ByVal stateInfo As Object)
        ' Connected never times out; any other state does once m_startTimer is more than m_timeout
        ' seconds old.
        If Not m_stateConnection = eStatusConnection.Connected Then
            If DateDiff(DateInterval.Second, m_startTimer, Now) > m_timeout Then
                m_stateConnection = eStatusConnection.TimeOut
            End If
        End If

        ' Each state change restarts the count, and Connected or Alive keep restarting it, so the
        ' timeout measures time spent continuously in other states.
        If Not m_last_state = m_stateConnection Then
            m_last_state = m_stateConnection
            m_startTimer = Now()
            RaiseEvent OnChangeState(Me, m_stateConnection)
        ElseIf m_stateConnection = eStatusConnection.Connected Or m_stateConnection = eStatusConnection.Alive Then
            m_startTimer = Now
        End If

        ' After 60% of the timeout (180 s with the default 300) in Disconnected or Lost, the ARP
        ' table is searched for the known MAC under a different IP.
        If DateDiff(DateInterval.Second, m_startTimer, Now) > m_timeout * 0.6 Then
            If Not m_MacAddress = "" Then
                If m_stateConnection = eStatusConnection.Disconnected Or m_stateConnection = eStatusConnection.Lost Then
                    Try
                        ' When no such entry exists Find returns Nothing and reading IP throws,
                        ' which the Catch treats as no change.
                        Dim NewIp = ARP.List().Find(Function(cl) (cl.MAC = m_MacAddress) And (Not cl.IP = m_ipAddress)).IP
                        If Not NewIp = m_ipAddress Then
                            ' Restarting the count gives the new address a full timeout before
                            ' TimeOut.
                            m_startTimer = Now
                            ' Raised before m_ipAddress changes, so handlers still read the old
                            ' address from the object.
                            RaiseEvent OnChangeIp(Me, m_ipAddress, NewIp, m_portAddress)
                            m_ipAddress = NewIp
                        End If
                    Catch ex As Exception
                        Debug.Print("IP {0} Non Variato!", m_ipAddress)
                    End Try
                End If
            End If
        End If

        ' TimeOut ends polling: no probe is started and the timer is disposed (OnTimeOutConnection
        ' came through EventFilter with the change to TimeOut). While a probe is pending no second
        ' one is started.
        If Not m_stateConnection = eStatusConnection.TimeOut AndAlso Not m_ConnectionPending Then
            CheckConnection()
        ElseIf m_stateConnection = eStatusConnection.TimeOut Then
            m_timerAlive.Dispose()
        End If


    End Sub

    Public Sub Start()
        ' Cleared before the probe, so its callback schedules the next tick after a Stop.
        m_StopPending = False
        CheckConnection()
    End Sub
    ''' <summary>
    ''' riavvia il contatore
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Reset()
        m_startTimer = Now()
    End Sub
    ''' <summary>
    ''' Blocca il presidio
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub [Stop]()
        ' UnKnown raises OnChangeState but none of the filtered events; m_StopPending keeps a
        ' pending probe's callback from scheduling a new tick.
        m_stateConnection = eStatusConnection.UnKnown
        RaiseEvent OnChangeState(Me, m_stateConnection)
        SyncLock m_Ports
            m_StopPending = True
            If m_timerAlive IsNot Nothing Then m_timerAlive.Dispose()
        End SyncLock
    End Sub


    ''' <summary>
    ''' restituisce lo stato di connessione
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property State As eStatusConnection
        Get
            Return m_stateConnection
        End Get
    End Property

    ''' <summary>
    ''' tipo intero che indica in secondi il raggiungimento del timeout
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property TimeOut As Integer
        Get
            Return m_timeout
        End Get
        Set(ByVal Value As Integer)
            ' Changing the timeout also restarts the count.
            m_timeout = Value
            m_startTimer = Now()
        End Set
    End Property

    ''' <summary>
    ''' restituisce l'indirizzo fisico dell'oggetto
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property MacAddress As String
        Get
            Return m_MacAddress
        End Get
    End Property

    ''' <summary>
    ''' Restituisce l'indirizzo su cui sta lavorando la classe
    ''' </summary>
    ''' <value></value>
    ''' <returns>Stringa rappresentante l'indirizzo ip</returns>
    ''' <remarks></remarks>
    Public Property IPAddress As String
        Get
            Return m_ipAddress
        End Get
        Set(ByVal value As String)
            ' Clearing the MAC stops ARP following until a successful connection to the new
            ' address learns it again.
            m_MacAddress = ""
            m_ipAddress = value
        End Set
    End Property
    ''' <summary>
    ''' Restituisce la porta su cui sta lavorando la classe
    ''' </summary>
    ''' <value></value>
    ''' <returns>intero</returns>
    ''' <remarks></remarks>
    Public Property Port As Integer
        Get
            Return m_portAddress
        End Get
        Set(ByVal value As Integer)
            ' A port not watched yet takes the place of the old default port in m_Ports, which the
            ' probe callback looks up.
            If Not m_Ports.Exists(Function(p) p.PortNumber = value) Then m_Ports(m_Ports.FindIndex(Function(p) p.PortNumber = m_portAddress)) = New PortStatus(value)
            m_portAddress = value
        End Set
    End Property

#Region "IDisposable Support"
    Private disposedValue As Boolean = False ' Per rilevare chiamate ridondanti

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' Set before disposing so a probe callback still in flight does not create a new
                ' timer.
                SyncLock m_Ports
                    m_StopPending = True
                    If m_timerAlive IsNot Nothing Then m_timerAlive.Dispose()
                End SyncLock
            End If

        End If
        Me.disposedValue = True
    End Sub

    ' Questo codice è aggiunto da Visual Basic per implementare in modo corretto il modello Disposable.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Non modificare questo codice. Inserire il codice di pulitura in Dispose(ByVal disposing As Boolean).
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    Public Shared Function IPAddressValid(ByVal Address As String) As Boolean
        ' Matches dotted IPv4 with octets 0-255 without leading zeros, optionally followed by
        ' :port 0-65535; a null Address throws from IsMatch.
        Dim Expression As New Regex("^(?:(?:2[0-4]\d|25[0-5]|1\d{2}|[1-9]?\d)\.){3}(?:2[0-4]\d|25[0-5]|1\d{2}|[1-9]?\d)(?:\:(?:\d|[1-9]\d{1,3}|[1-5]\d{4}|6[0-4]\d{3}|65[0-4]\d{2}|655[0-2]\d|6553[0-5]))?$", RegexOptions.IgnoreCase)
        Return Expression.IsMatch(Address)
    End Function

End Class
