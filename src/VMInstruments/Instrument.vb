' Models one device of the system: either a field instrument reached over its own TCP connection,
' or a client (panel, HMI, OCX, VMLink) reached through the shared cVMSys object. Most properties
' (Version, Display, IPAddress, MACAddress, EE and FPGA versions, firmware type) query the device
' on first access and cache the answer in private fields; later reads return the cached value
' until Disconnect or a ForceRead clears it. Connect opens the socket, identifies to the device
' and starts polling, then reads the version. That version read feeds IsBootloader, LoadFWType and
' the gates on SwVer used by the other reads. Backup and restore run on worker threads that move
' the EEPROM in 128-byte chunks between the device and the byte buffers, reporting through the
' events and clearing ActionBusy at the end. Instances are ordered and compared by the position
' Instruments.GetOrder gives their Key.
Imports System.Net.Sockets
Imports System.ComponentModel
Imports System.Windows.Forms

Namespace VMInstruments
''' <summary>
''' Classe rappresentante uno \Strumento VisualMESA\
''' </summary>
Public Class Instrument
    Implements IEqualityComparer(Of Instrument), IComparer, IComparable

#Region "Private Declaration"
    ''' <summary>
    ''' Only the stc_strm constructor sets this and m_VmConn; instances built with the other two
    ''' constructors leave both Nothing.
    ''' </summary>
    Dim m_VmSys As VMSystem
    ''' <summary>
    ''' Per-instrument socket to HostPort + m_AddrF. When it is Nothing, Connected catches the
    ''' failure and reports False.
    ''' </summary>
    Dim m_VmConn As VMConnection
    ''' <summary>
    ''' Set by Abort; read and reset only by the backup loop between chunks.
    ''' </summary>
    Dim m_Abort As Boolean = False
    Dim m_Enb__ As Boolean
    Dim m_Descr As String
    Dim m_Vis_D As String
    Dim m_Sigla As String
    Dim m_Type_ As InstrType
    Dim m_Index As Integer
    Dim m_Num__ As Integer
    ''' <summary>
    ''' Used both as the port offset of the connection and as the device address for the EEPROM
    ''' reads and writes.
    ''' </summary>
    Dim m_AddrF As Integer
    ''' <summary>
    ''' The value &amp;HFF selects the extended SCADA_SlaveRdE/WrE calls; any other value selects
    ''' the addressed SCADA_SlaveRD calls with this address.
    ''' </summary>
    Dim m_AddrC As Integer
    Dim m_AddrCe As Integer
    ''' <summary>
    ''' For PC-type clients, a value at or above &amp;HFC makes the client an OCX rather than an
    ''' HMI. For clients it also forms the Key.
    ''' </summary>
    Dim m_IdCli As Integer
    ''' <summary>
    ''' Polling bit mask of this instrument, ORed into or removed from the system's PollMask.
    ''' </summary>
    Dim m_EnMsk As UInt32
    Dim m_uVer_ As stc_CNTabEntry
    Dim m_VerBoot As stc_CNTabEntry
    Dim m_FWTypeValid As Boolean
    Dim m_FwTypeBL As stc_CNTabEntry
    Dim m_FwTypeBLValidVer As String
    Dim m_FwTypeAPP As stc_CNTabEntry
    Dim m_FwTypeAppValidVer As String
    ''' <summary>
    ''' &amp;HFE means no firmware type has been read yet. LoadFWType reads only while this marker
    ''' is present or when forced; it stores &amp;HFF after a failed read.
    ''' </summary>
    Dim m_FwTypeFWID As Byte = &HFE
    Dim m_SiglaFW As String = String.Empty

    Dim m_VerFPGA As stc_CNTabEntry
    Dim m_EEUpdateStatus As stc_CNTabEntry

    Dim m_Vers_ As String = String.Empty
    Dim m_VerEE As String = String.Empty
    Dim m_BLVers As String = String.Empty
    Dim m_FPGAVers As String = String.Empty

    ''' <summary>
    ''' Default EEPROM size from the configuration; m_EE_Sz is the current size and also sets the
    ''' length of m_BckBuff.
    ''' </summary>
    Dim m_EE_SzDef As UInt32
    Dim m_EE_Sz As UInt32
    Dim m_Bck_V As Boolean
    Dim m_Res_V As Boolean
    ''' <summary>
    ''' UnKnown means not yet determined. Display queries the device again on each access while the
    ''' field stays UnKnown, and Disconnect resets it.
    ''' </summary>
    Dim m_Display As eDeviceType = eDeviceType.UnKnown
    ''' <summary>
    ''' Set on the caller's thread by Bck_Backup and Bck_Restore before the worker starts, and
    ''' cleared by the worker as its last step.
    ''' </summary>
    Dim m_ActionBusy As Boolean = False
    Dim m_Err__ As eBck_Result
    Dim m_Err_Bootloader As eBoot_Status_Code = eBoot_Status_Code.BootReady
    ''' <summary>
    ''' Zero means not yet read; SwVer uses that to trigger a Version read. Display, MACAddress and
    ''' the version reads compare m_SwVer against thresholds.
    ''' </summary>
    Dim m_SwRev As UInt16
    Dim m_SwVer As UInt16
    ''' <summary>
    ''' Client means "not yet resolved"; the SystemType getter replaces it once, based on Display.
    ''' </summary>
    Dim m_SystemType As eSystemType = eSystemType.Client

    Dim m_IPAddress As Net.IPAddress
    Dim m_MACAddress As Byte()
    ''' <summary>
    ''' Buffer di Bakcup se Letto
    ''' </summary>
    Dim m_BckBuff() As Byte = {}
    ''' <summary>
    ''' Buffer Letto da File
    ''' </summary>
    Dim m_FilBuff() As Byte = {}
    ''' <summary>
    ''' Buffer di restore scritto su Strumento
    ''' </summary>
    Dim m_RstBuff() As Byte = {}
#End Region
#Region "Event"
    Public Delegate Sub StartBackupDataHandler(ByVal Sender As Object, ByVal Lenght As Integer)
    ''' <summary>
    ''' Lenght receives m_EE_Sz - 1, the last EEPROM address, not the byte count; a 256-byte EEPROM
    ''' reports 255.
    ''' </summary>
    Public Event StartBackupData(ByVal Sender As Object, ByVal Lenght As Integer)

    Public Delegate Sub StopBackupDataHandler(ByVal Sender As Object, ByVal Errors As eBck_Result)
    ''' <summary>
    ''' Carries the final m_Err__ of the backup run; OK means the backup buffer is now valid.
    ''' </summary>
    Public Event StopBackupData(ByVal Sender As Object, ByVal Errors As eBck_Result)

    Public Delegate Sub StartVerifyDataHandler(ByVal Sender As Object, ByVal Lenght As Integer)
    Public Event StartVerifyData(ByVal Sender As Object, ByVal Lenght As Integer)

    Public Delegate Sub StopVerifyDataHandler(ByVal Sender As Object, ByVal Errors As eBck_Result)
    Public Event StopVerifyData(ByVal Sender As Object, ByVal Errors As eBck_Result)

    Public Delegate Sub StartRestoreDataHandler(ByVal Sender As Object, ByVal eMode As eBck_RestoreMode)
    ''' <summary>
    ''' Raised with the requested mode before any byte is written.
    ''' </summary>
    Public Event StartRestoreData(ByVal Sender As Object, ByVal eMode As eBck_RestoreMode)

    Public Delegate Sub StopRestoreDataHandler(ByVal Sender As Object, ByVal Errors As eBck_Result)
    Public Event StopRestoreData(ByVal Sender As Object, ByVal Errors As eBck_Result)

    Public Delegate Sub ProgressReadWriteDataHandler(ByVal Sender As Object, ByVal e As EventProgressArgs)
    ''' <summary>
    ''' Raised after each chunk on the worker thread; the arguments carry the fraction already done
    ''' and the instrument Key.
    ''' </summary>
    Public Event ProgressReadWriteData(ByVal Sender As Object, ByVal e As EventProgressArgs)

    Public Delegate Sub ChangeDisplayInfoHandler(ByVal sender As Object, ByVal type As eInstrEvt)
    ''' <summary>
    ''' Raised by Display when the device-type byte renames the instrument.
    ''' </summary>
    Public Event onChangeDisplayInfo(ByVal sender As Object, ByVal type As eInstrEvt)
#End Region
#Region "Constructor"
    ''' <summary>
    ''' Client constructor: both the number and the client id take the id. The description comes
    ''' from the resource text for the type; eClientType.None leaves description, sigla and type
    ''' unset.
    ''' </summary>
    Friend Sub New(Type As eClientType, id As Byte)
        m_Num__ = id
        m_IdCli = id
        Select Case Type
            Case eClientType.Panel
                m_Vis_D = String.Format(My.Resources.sPAN, id)
                m_Descr = String.Format(My.Resources.sPAN, id)
                m_Sigla = "PA"
                m_Type_ = InstrType.PA
            Case eClientType.HMI
                m_Vis_D = String.Format(My.Resources.sHMI, id)
                m_Descr = String.Format(My.Resources.sHMI, id)
                m_Sigla = "PC"
                m_Type_ = InstrType.PC
            Case eClientType.OCX
                m_Vis_D = String.Format(My.Resources.sOCX, id)
                m_Descr = String.Format(My.Resources.sOCX, id)
                m_Sigla = "PC"
                m_Type_ = InstrType.PC
            Case eClientType.Service
                ' Service text is concatenated with the id instead of formatted, so the resource
                ' string needs no placeholder.
                m_Vis_D = My.Resources.sVSERVICE & " " & id
                m_Descr = My.Resources.sVSERVICE & " " & id
                m_Sigla = "PC"
                m_Type_ = InstrType.PC

            Case eClientType.VMLink
                m_Vis_D = String.Format(My.Resources.sVMLink, id)
                m_Descr = String.Format(My.Resources.sVMLink, id)
                m_Sigla = "VL"
                m_Type_ = InstrType.VL
            Case eClientType.None
        End Select
    End Sub

    ''' <summary>
    ''' Minimal constructor: it sets no system and no connection, so Connected reports False and the
    ''' members that use m_VmSys cannot run.
    ''' </summary>
    Friend Sub New(ByVal sSigla As String, ByVal nNum As Integer, System As eSystemType)
        m_Sigla = sSigla
        m_Num__ = nNum
        m_SystemType = System
    End Sub

    ''' <summary>
    ''' Copies the configured entry and creates the connection object, which stays unopened until
    ''' Connect. With HostPort 5000 and AddrM 3 the instrument talks to port 5003.
    ''' </summary>
    Friend Sub New(ByRef Vm As VMSystem, ByVal uStm As stc_strm)
        m_Enb__ = uStm.Enb
        m_AddrF = uStm.AddrM
        m_AddrC = uStm.AddrC
        m_AddrCe = uStm.AddrCe
        m_EnMsk = uStm.EnbMsk
        m_Num__ = uStm.Num
        m_Index = uStm.Idx
        m_Type_ = uStm.Type
        m_Descr = uStm.Descr
        m_Vis_D = uStm.VisDescr
        m_Sigla = uStm.Sigla

        m_EE_SzDef = uStm.EE_Size
        m_EE_Sz = uStm.EE_Size

        m_IdCli = uStm.Hmi.Id

        m_SystemType = uStm.SystemType

        ' Sizes the backup buffer to EE_Size bytes: 256 gives indices 0 through 255.
        ReDim m_BckBuff(m_EE_Sz - 1)

        m_FWTypeValid = uStm.FWType_Valid
        'Multi FWType
        m_FwTypeBL = uStm.BLFWType
        m_FwTypeBLValidVer = uStm.BLFWTypeValidVer
        m_FwTypeAPP = uStm.APPFWType
        m_FwTypeAppValidVer = uStm.APPFWTypeValidVer
        m_uVer_ = uStm.Ver
        m_VerBoot = uStm.VerBoot

        m_VerFPGA = uStm.VerFPGA
        m_EEUpdateStatus = uStm.EEUpdateStatus

        m_VmSys = Vm
        ' A VMConnection is created here for every configured instrument, so Connected and Connect
        ' work even before the first connection.
        m_VmConn = New VMConnection(Vm.HostName, Vm.HostPort + m_AddrF)
    End Sub
#End Region
#Region "Property"
    Friend ReadOnly Property FWType_isEnable As Boolean
        Get
            Return m_FWTypeValid
        End Get
    End Property

    Friend ReadOnly Property GetLastError As eBck_Result
        Get
            Return m_Err__
        End Get
    End Property

    Friend ReadOnly Property VMSystem As VMSystem
        Get
            Return m_VmSys
        End Get
    End Property

    Friend ReadOnly Property Bck_BckBuffer As Byte()
        Get
            Return m_BckBuff
        End Get
    End Property

    Friend Property Bck_FilBuffer As Byte()
        Get
            Return m_FilBuff
        End Get
        Set
            m_FilBuff = Value
        End Set
    End Property

    Friend Property Bck_RstBuffer As Byte()
        Get
            Return m_RstBuff
        End Get
        Set
            m_RstBuff = Value
        End Set
    End Property

    Friend ReadOnly Property EnableMask As UInt32
        Get
            Return m_EnMsk
        End Get
    End Property

    Friend ReadOnly Property Enabled As Boolean
        Get
            Return m_Enb__
        End Get
    End Property

    Friend Property Num As Integer
        Get
            Return m_Num__
        End Get
        'Non dovrebbe servire
        Set(ByVal value As Integer)
            m_Num__ = value
        End Set
    End Property

    Friend ReadOnly Property Index As Integer
        Get
            Return m_Index
        End Get
    End Property

    Friend ReadOnly Property CNAddress As Integer
        Get
            Return m_AddrC
        End Get
    End Property

    Friend ReadOnly Property Address As Integer
        Get
            Return m_AddrF
        End Get
    End Property

    ''' <summary>
    ''' Narrows the stored Integer id to Byte; ids are set from a Byte or from the configured client
    ''' id.
    ''' </summary>
    Friend ReadOnly Property IdClient As Byte
        Get
            Return m_IdCli
        End Get
    End Property

    Friend ReadOnly Property EE_SizeDefault As UInteger
        Get
            Return m_EE_SzDef
        End Get
    End Property

    Friend Property EE_Size As UInt32
        Get
            Return m_EE_Sz
        End Get
        Set(ByVal Value As UInt32)
            m_EE_Sz = Value
            ' Preserve keeps the backup bytes that still fit. Growing appends zero bytes;
            ' shrinking drops the tail.
            ReDim Preserve m_BckBuff(m_EE_Sz - 1)
        End Set
    End Property

    Friend ReadOnly Property Description As String
        Get
            Return m_Descr
        End Get
    End Property
    ''' <summary>
    ''' Descrizione visualizzabile
    ''' x i vmh15 non ho id e visu è  "VM-H PRI", "VM-H SEC"
    ''' </summary>
    Friend ReadOnly Property VisDescr As String
        Get
            ' Clients get a text built from SystemType, Type, client id and Num; non-clients
            ' return the text stored from the configuration or set by Display.
            Dim RetValue As String = ""
            If IsClient Then
                ' Reading SystemType, and Display below, can trigger a device query the first
                ' time.
                Select Case SystemType
                    Case eSystemType.VM15
                        Select Case Type
                            Case InstrType.PC
                                ' Same &HFC threshold as ClientType: PC clients at or above it are
                                ' shown as OCX.
                                If m_IdCli >= &HFC Then
                                    RetValue = String.Format(My.Resources.sOCX15, m_Num__)
                                Else
                                    ' In a VM15 system, number 1 is formatted with an empty
                                    ' string, so a single device shows no number; Num 2 shows "2".
                                    If Num > 1 Then
                                        RetValue = String.Format(My.Resources.sHMI15, m_Num__)
                                    Else
                                        RetValue = String.Format(My.Resources.sHMI15, "")
                                    End If
                                End If
                            Case InstrType.VL
                                If Num > 1 Then
                                    RetValue = String.Format(My.Resources.sVMLink, m_Num__)
                                Else
                                    RetValue = String.Format(My.Resources.sVMLink, "")
                                End If
                            Case InstrType.PA
                                If Num > 1 Then
                                    RetValue = String.Format(My.Resources.sPAN15, m_Num__)
                                Else
                                    RetValue = String.Format(My.Resources.sPAN15, "")
                                End If
                        End Select

                    Case eSystemType.VM25
                        Select Case Type
                            Case InstrType.PC
                                If m_IdCli >= &HFC Then
                                    RetValue = String.Format(My.Resources.sOCX, m_Num__)
                                Else
                                    RetValue = String.Format(My.Resources.sHMI, m_Num__)
                                End If
                            Case InstrType.PA
                                Select Case Display
                                    Case eDeviceType.IMX6
                                        RetValue = String.Format(My.Resources.sPAN, m_Num__)
                                    Case Else
                                        RetValue = String.Format(My.Resources.sPAN, m_Num__)
                                End Select
                            Case InstrType.VL
                                RetValue = String.Format(My.Resources.sVMLink, m_Num__)
                        End Select
                    Case Else
                        Select Case Type
                            Case InstrType.PC
                                If m_IdCli >= &HFC Then
                                    RetValue = String.Format(My.Resources.sOCX, m_Num__)
                                Else
                                    RetValue = String.Format(My.Resources.sHMI, m_Num__)
                                End If
                            Case InstrType.PA
                                Select Case Display
                                    Case eDeviceType.IMX6
                                        RetValue = String.Format(My.Resources.sPAN, m_Num__)
                                    Case Else
                                        RetValue = String.Format(My.Resources.sPAN, m_Num__)
                                End Select
                            Case InstrType.VL
                                RetValue = String.Format(My.Resources.sVMLink, m_Num__)
                        End Select
                End Select
                Return RetValue
            Else
                Return m_Vis_D
            End If
        End Get
    End Property
    ''' <summary>
    ''' Chiave alfabetica univoca
    ''' Per gli HMI  sigla=PC e m_Num__=Id
    ''' </summary>
    Friend ReadOnly Property Key As String
        Get
            ' Clients are keyed by sigla and client id, others by sigla and number. A panel with
            ' client id 5 gives "PA5". CompareTo, Equals and GetHashCode all rank through this
            ' Key.
            Dim RetValue As String = ""
            If IsClient Then
                RetValue = String.Format("{0}{1}", m_Sigla, m_IdCli)
            Else
                RetValue = String.Format("{0}{1}", m_Sigla, m_Num__)
            End If
            Return RetValue
        End Get
    End Property

    Friend ReadOnly Property Sigla As String
        Get
            Return m_Sigla
        End Get
    End Property

    Friend ReadOnly Property ClientType As eClientType
        Get
            Dim RetValue As eClientType = eClientType.None
            Select Case m_Type_
                ' The numeric type values 4 and 5 also map to Panel. Types that match no case,
                ' including every non-client, give None.
                Case InstrType.PA, CType(4, InstrType), CType(5, InstrType)
                    RetValue = eClientType.Panel
                Case InstrType.VL
                    RetValue = eClientType.VMLink
                Case InstrType.PC
                    ' PC-type clients with an id at or above &HFC are OCX; all others are HMI.
                    If m_IdCli >= &HFC Then
                        RetValue = eClientType.OCX
                    Else
                        RetValue = eClientType.HMI
                    End If
            End Select
            Return RetValue
        End Get
    End Property

    Friend ReadOnly Property Type As InstrType
        Get
            Return m_Type_
        End Get
    End Property

    Friend ReadOnly Property VerPar As stc_CNTabEntry
        Get
            Return m_uVer_
        End Get
    End Property

    Public ReadOnly Property SystemType As eSystemType
        Get
            ' Resolved only once. HMI_VM15 or IMX6_VM15 give VM15, and every other Display value,
            ' UnKnown included, gives VM25. After that the field no longer holds Client, so later
            ' Display results do not change it; only Version's client path overwrites it.
            If m_SystemType = eSystemType.Client Then
                Select Case Display
                    Case eDeviceType.HMI_VM15, eDeviceType.IMX6_VM15
                        m_SystemType = eSystemType.VM15
                    Case Else
                        m_SystemType = eSystemType.VM25
                End Select

            End If
            Return m_SystemType
        End Get
    End Property

    Public ReadOnly Property SwVer As UInt16
        Get
            ' Reading Version is done for its side effect of filling m_SwVer. If that read fails
            ' the value stays 0, and the next access tries again.
            If m_SwVer = 0 Then
                Dim sVer As String = Version
            End If
            Return m_SwVer
        End Get
    End Property

    Public ReadOnly Property SwRev As UInt16
        Get
            Return m_SwRev
        End Get
    End Property

    Public ReadOnly Property IsClient As Boolean
        Get
            ' True only for the PA, PC and VL instrument types; these go through cVMSys client
            ' selection instead of their own socket.
            Return m_Type_ = InstrType.PA Or m_Type_ = InstrType.PC Or m_Type_ = InstrType.VL
        End Get
    End Property

    Public Property IPAddress As Net.IPAddress
        Get
            ' Only panels and VMLinks that have no cached address query the device; a PC-sigla
            ' instrument returns whatever was set, possibly Nothing.
            If m_IPAddress Is Nothing And (Sigla = "PA" Or Sigla = "VL") Then
                Dim iData() As Byte = New Byte(3) {}
                Dim nLoop As Integer = 0
                Dim iAddress, iLen As Integer
                cVMSys.SelectClient(IdClient)
                cVMSys.ClientData_Rd(IdClient, 6, 42, 1, iData)
                ' When the byte at (6,42) is 1, the getter writes 1 to (1,51) and polls every 250
                ' ms until the device clears it. The loop makes at most 41 reads, about 10 s, and
                ' DoEvents keeps the calling message loop running meanwhile. The address is then
                ' read from (1,10); otherwise it comes from (6,43).
                If iData(0) = &H1 Then
                    cVMSys.ClientData_Wr(IdClient, 1, 51, 1, New Byte() {1})
                    Do
                        System.Threading.Thread.Sleep(250)
                        Application.DoEvents()
                        nLoop += 1
                        cVMSys.ClientData_Rd(IdClient, 1, 51, 1, iData)
                    Loop Until iData(0) = 0 Or nLoop > 40
                    iAddress = 1
                    iLen = 10
                Else
                    iAddress = 6
                    iLen = 43
                End If

                ' A failed read stores nothing, so the next read asks again.
                If cVMSys.ClientData_Rd(IdClient, iAddress, iLen, 4, iData) = eBck_Result.OK Then
                    'Serve l'inversione per via che l'Embedder è al contrario (big-Endian) ???
                    Array.Reverse(iData)
                    ' The four bytes are reversed before use, so a read of {a,b,c,d} becomes the
                    ' address d.c.b.a.
                    m_IPAddress = New System.Net.IPAddress(iData)
                End If
            ElseIf m_IPAddress Is Nothing And (Sigla = "PC") Then
            End If
            Return m_IPAddress
        End Get
        Protected Set(value As Net.IPAddress)
            m_IPAddress = value
        End Set
    End Property

    Public ReadOnly Property RunsScada() As Boolean
        Get
            ' False when the address is unknown. Reading IPAddress here can start the device query
            ' described above.
            Return IPAddress IsNot Nothing AndAlso IPAddress.Equals(cVMSys.ScadaIP)
        End Get
    End Property

    Public ReadOnly Property isIMX6() As Boolean
        Get
            ' True for any of the three IMX6 device types; like every Display read it can query
            ' the device.
            Return Display = eDeviceType.IMX6_VM15 Or Display = eDeviceType.IMX6 Or Display = eDeviceType.IMX6_VL
        End Get
    End Property

    Public ReadOnly Property Display As eDeviceType
        Get
            Dim Value(0) As Byte
            Dim nDisplayType As Byte = 255
            If m_Display = eDeviceType.UnKnown Then
                ' Panels and VMLinks need SwVer 110 and formatted revision 4656 or higher; HMI and
                ' OCX need 120 and 4660. The test reads m_SwVer directly, so the device is queried
                ' only after Version has filled it.
                If ((ClientType = eClientType.Panel Or ClientType = eClientType.VMLink) AndAlso m_SwVer >= 110 AndAlso GetFmtRevision(m_SwRev) >= 4656) Or ((ClientType = eClientType.HMI Or ClientType = eClientType.OCX) AndAlso m_SwVer >= 120 AndAlso GetFmtRevision(m_SwRev) >= 4660) Then
                    cVMSys.SelectClient(IdClient)
                    Dim Result As eBck_Result = eBck_Result.eBck_R_Ukw
                    If ClientType = eClientType.HMI Or ClientType = eClientType.OCX Then 'HMI
                        ' HMI and OCX keep the device-type byte in table 30, panels and VMLinks in
                        ' table 10, both at parameter 189.
                        Result = cVMSys.ClientData_Rd(IdClient, 30, 189, 1, Value)
                    Else
                        Result = cVMSys.ClientData_Rd(IdClient, 10, 189, 1, Value)
                    End If
                    If Result = eBck_Result.OK Then
                        ' 1 gives BW and 3 gives IMX6. 49, 4 and 5 also rename the instrument and
                        ' raise onChangeDisplayInfo. Any other successfully read value gives TFT.
                        Select Case Value(0)
                            Case 1
                                m_Display = eDeviceType.BW
                            Case 3
                                m_Display = eDeviceType.IMX6
                            Case 49 'HMI15
                                m_Display = eDeviceType.HMI_VM15
                                If ClientType = eClientType.OCX Then
                                    m_Vis_D = String.Format(My.Resources.sOCX15, IdClient)
                                    m_Descr = String.Format(My.Resources.sOCX15, IdClient)
                                Else
                                    m_Vis_D = String.Format(My.Resources.sHMI15, IdClient)
                                    m_Descr = String.Format(My.Resources.sHMI15, IdClient)
                                End If
                                RaiseEvent onChangeDisplayInfo(Me, eInstrEvt.DevChangeName)
                            Case 4 'PAN15_VM15
                                m_Display = eDeviceType.IMX6_VM15
                                m_Vis_D = String.Format(My.Resources.sPAN15, IdClient)
                                m_Descr = String.Format(My.Resources.sPAN15, IdClient)
                                RaiseEvent onChangeDisplayInfo(Me, eInstrEvt.DevChangeName)
                            Case 5
                                m_Display = eDeviceType.IMX6_VL
                                m_Vis_D = String.Format(My.Resources.sVMLink, IdClient)
                                m_Descr = String.Format(My.Resources.sVMLink, IdClient)
                                RaiseEvent onChangeDisplayInfo(Me, eInstrEvt.DevChangeName)
                            Case Else
                                m_Display = eDeviceType.TFT
                        End Select
                    Else
                        ' A failed read keeps UnKnown, so the next Display access queries again.
                        m_Display = eDeviceType.UnKnown
                    End If
                ElseIf ClientType = eClientType.Panel OrElse ClientType = eClientType.Panel Then
                    ' Only panels below the version gate take this Telnet path; HMI, OCX and
                    ' VMLink clients below the gate stay UnKnown without any query.
                    LogEvent(String.Format("Use Telnet mode to:{0}", IPAddress), EventLogEntryType.Warning)
                    ' Older panels are asked over Telnet for the DISPLAYTYPE digit in their
                    ' configuration file. The digit is taken from the last output line; no output (as
                    ' when the address is unknown) leaves it UnKnown.
                    Dim sOutput As String = GetStringByTelnet(IPAddress?.ToString, 23, " cat /hmi/Pan25.ini | grep ""#define DISPLAYTYPE"" | cut -d / -f3 | cut -d [ -f 2 | head -c 1", vbCrLf)
                    Debug.Print(sOutput)
                    ' Output "...\r\n1" splits into a last element "\n1", which Trim reduces to
                    ' "1", so the panel is TFT.
                    Dim vsArray() As String = sOutput.Trim.Split(vbCr)
                    Dim sValue As String = Left(vsArray(vsArray.Length - 1).Trim, 1)
                    If Not Byte.TryParse(sValue, nDisplayType) Then
                        nDisplayType = 255
                    End If
                    ' 0 gives BW and 1 or 2 give TFT. Anything else, including text that does not
                    ' parse (stored as 255), stays UnKnown and is queried again next time.
                    Select Case nDisplayType
                        Case 0
                            m_Display = eDeviceType.BW
                        Case 1, 2
                            m_Display = eDeviceType.TFT
                        Case Else
                            m_Display = eDeviceType.UnKnown
                    End Select
                End If

                Return m_Display
            Else
                Return m_Display
            End If
        End Get
    End Property

    Public Property MACAddress As Byte()
        Get
            ' Read once, for panels and VMLinks with SwVer 110 or higher. The result code of the
            ' read is not checked: the buffer is cached as it is after the call and not read
            ' again.
            If m_MACAddress Is Nothing And (Sigla = "PA" Or Sigla = "VL") And m_SwVer >= 110 Then
                Dim iData() As Byte = New Byte(5) {}
                cVMSys.SelectClient(IdClient)
                cVMSys.ClientData_Rd(IdClient, 1, 14, 6, iData)
                MACAddress = iData
            End If
            Return m_MACAddress
        End Get
        Protected Set(value As Byte())
            m_MACAddress = value
        End Set
    End Property

    Public ReadOnly Property MACAddressString() As String
        Get
            ' Each byte is printed as two uppercase hex digits separated by colons, so byte 10
            ' prints as "0A". The first access caches the value, so the repeated MACAddress reads
            ' do not query again.
            Return If(MACAddress Is Nothing, "", String.Format("{0:X2}:{1:X2}:{2:X2}:{3:X2}:{4:X2}:{5:X2}", Me.MACAddress(0), Me.MACAddress(1), Me.MACAddress(2), Me.MACAddress(3), Me.MACAddress(4), Me.MACAddress(5)))
        End Get
    End Property

    ''' <summary>
    ''' Default indexed property: inst(True) forwards to EE_Ver with ForceRead.
    ''' </summary>
    Default Public Property EEVersion(ForceRead As Boolean) As String
        Get
            Return EE_Ver(ForceRead)
        End Get
        Set(ByVal value As String)
            EE_Ver = value
        End Set
    End Property

    Public Property EE_Ver(Optional ForceRead As Boolean = False) As String
        Get
            Dim Value(2) As Byte
            ' Reads only for connected non-client instruments that are not in bootloader, when
            ' nothing is cached or a read is forced. The first two EEPROM bytes at address 0 give
            ' a letter and a number: {&H41, 7} becomes "A-7".
            If Connected And Not IsClient And ((m_VerEE = "" Or ForceRead) And Not IsBootloader) Then
                ReDim Value(m_uVer_.Npar)
                m_Err__ = m_VmSys.SCADA_SlaveEEP_RD(m_AddrF, 0, 2, Value)
                If m_Err__ = eBck_Result.OK Then
                    m_VerEE = Chr(Value(0)) & "-" & Value(1).ToString
                    LogEvent(String.Format("Device {1} EE Version: {0}", m_VerEE, Description), EventLogEntryType.Information)
                Else
                    ' "Err" is not empty, so it stays cached and is not read again without
                    ' ForceRead.
                    m_VerEE = "Err"
                End If
            ElseIf IsBootloader Then
                ' In bootloader the EEPROM is not read and the fixed marker is returned.
                m_VerEE = "B.L."
            End If
            Return m_VerEE
        End Get
        Set(ByVal value As String)
            m_VerEE = value
        End Set
    End Property

    Public Property Version(Optional ForceRead As Boolean = False) As String
        Get
            Try
                ' The cached text is returned unless it is empty or ForceRead is set. Clients copy
                ' their data from the matching SCADA client; field instruments read their own
                ' device.
                If m_Vers_ = "" Or ForceRead Then
                    If IsClient Then
                        Dim Inst As Instrument
                        Inst = Instruments.RetriveScadaClient(Me, m_VmSys, eBck_Result.OK)
                        If Inst IsNot Nothing AndAlso Inst IsNot Me Then
                            With Inst
                                m_SwVer = .SwVer
                                m_SwRev = .SwRev
                                m_Vers_ = .Version
                                m_SystemType = .SystemType

                                ' Goes through the EE_Size property so the backup buffer is
                                ' resized. The failure branch below sets m_EE_Sz directly and
                                ' leaves the buffer length as it was.
                                EE_Size = .EE_Size
                                m_VerEE = .EE_Ver
                            End With
                        Else
                            m_SwVer = 0
                            m_SwRev = 0
                            m_EE_Sz = 0
                            m_VerEE = "-"
                            m_Vers_ = ""
                        End If

                    ElseIf Connected Then 'Connection Scada or Not Scada
                        ' Starting from &HFFFF means that for types not in OldInstruments the >=
                        ' 90 test below always passes. Old types instead take SwVer from two bytes
                        ' at table 0, parameter 0, and read the version table only when that value
                        ' is 90 or more. An old device reading 85 keeps version text
                        ' GetFmtVersion(85, 0).
                        m_SwVer = &HFFFF
                        Dim Value() As Byte
                        If Array.IndexOf(Instruments.OldInstruments, Me.Type) <> -1 Then
                            ReDim Value(m_uVer_.Npar)
                            m_Err__ = VMSystem.SCADA_SlaveRD(m_VmConn.tcpClient, 0, 0, 0, 2, Value)
                            'swapPAR
                            VMSystem.SwapByte(Value, 0, 2)
                            m_SwVer = BitConverter.ToUInt16(Value, 0)
                            m_SwRev = 0
                            m_Vers_ = GetFmtVersion(m_SwVer, m_SwRev)
                        End If
                        If m_SwVer >= 90 Then
                            ' The version table returns Npar bytes, which
                            ' Instruments.DecodeVersion turns into version, revision and text.
                            ReDim Value(m_uVer_.Npar - 1)
                            If m_AddrC <> &HFF Then
                                m_Err__ = VMSystem.SCADA_SlaveRD(m_VmConn.tcpClient, m_AddrC, m_uVer_.Tab, m_uVer_.Par, m_uVer_.Npar, Value)
                            Else
                                m_Err__ = VMSystem.SCADA_SlaveRdE(m_VmConn.tcpClient, m_uVer_.Tab, m_uVer_.Par, m_uVer_.Npar, Value)
                            End If
                            If m_Err__ = eBck_Result.OK Then
                                Dim Vers As DeviceVersion = Instruments.DecodeVersion(Value)
                                m_SwVer = Vers.SwVersion
                                m_SwRev = Vers.SwRevision
                                m_Vers_ = Vers.sVersion
                                LogEvent(String.Format("Device {1} Version: {0}", Vers.sVersion, Description), EventLogEntryType.Information)
                                ' In bootloader the status code is the single byte right after the
                                ' version parameters, at Par + Npar. Any exception in the
                                ' conversion falls back to BootReady.
                                If IsBootloader Then
                                    'Lettura ErrCode
                                    ReDim Value(0)
                                    If m_AddrC <> &HFF Then
                                        m_Err__ = VMSystem.SCADA_SlaveRD(m_VmConn.tcpClient, m_AddrC, m_uVer_.Tab, m_uVer_.Par + m_uVer_.Npar, 1, Value)
                                    Else
                                        m_Err__ = VMSystem.SCADA_SlaveRdE(m_VmConn.tcpClient, m_uVer_.Tab, m_uVer_.Par + m_uVer_.Npar, 1, Value)
                                    End If
                                    If m_Err__ = eBck_Result.OK Then
                                        Try
                                            m_Err_Bootloader = CType(Value(0), eBoot_Status_Code)
                                        Catch ex As Exception
                                            m_Err_Bootloader = eBoot_Status_Code.BootReady
                                        End Try
                                        LogEvent(String.Format("Error Bootloader: {0}", m_Err_Bootloader.ToString), EventLogEntryType.Warning)
                                    End If
                                Else
                                    m_Err_Bootloader = eBoot_Status_Code.BootReady
                                    ' Printing FPGAVersion reads and caches the FPGA version as a
                                    ' side effect.
                                    Debug.Print(FPGAVersion)
                                End If
                                ' The firmware type is loaded from the version just read;
                                ' LoadFWType reads the device only while the &HFE marker is still
                                ' set or when forced.
                                LoadFWType(m_Vers_)
                                If m_FwTypeFWID = eFwVer.APP_MSAPP_GENERIC_SXAPP Or m_FwTypeFWID = eFwVer.APP_MSBOOT_GENERIC_SXAPP Then
                                    LogEvent(String.Format("FwID={0} => {1} ", m_FwTypeFWID, m_Sigla), EventLogEntryType.Information)
                                ElseIf m_FwTypeFWID = eFwVer.APP_MSINSTX60BS_GENERIC_SXAPP Then
                                    LogEvent(String.Format("FwID={0} => {1} ", m_FwTypeFWID, m_Sigla), EventLogEntryType.Information)
                                Else
                                    LogEvent(String.Format("FwID={0} => err ", m_FwTypeFWID), EventLogEntryType.Information)
                                End If
                            Else
                                ' The error text is not empty, so it stays cached and later reads
                                ' return it until a ForceRead.
                                m_Vers_ = My.Resources.sErrorInstruments
                                LogEvent(String.Format("Error Read Version: {0}", Description), EventLogEntryType.Error)
                            End If
                        End If
                    End If
                End If
                Return m_Vers_
            Catch ex As Exception
                LogEvent(ex, "")
                ' The exception path caches nothing new. Fields assigned before the exception keep
                ' their values, and an empty m_Vers_ makes the next read try again.
                Return String.Empty
            End Try
        End Get
        Set(ByVal value As String)
            ' Parses "major.minor.rev": SwVer = major*10 + minor, and SwRev packs three two-digit
            ' groups as low + (middle << 7) + (high << 11). "1.2.030405" gives SwVer 12 and SwRev
            ' 3 + 512 + 10240 = 10755. "1.2" fails on the third part after SwVer is already 12,
            ' and the Catch then stores the text as given.
            Dim s2Vers() As String
            Try
                s2Vers = Split(value, ".")
                If s2Vers(0) <> vbNullString Then
                    m_SwVer = s2Vers(0) * 10 + s2Vers(1)
                    m_SwRev = Mid(s2Vers(2), 1, 2)
                    m_SwRev += Mid(s2Vers(2), 3, 2) << 7
                    m_SwRev += Mid(s2Vers(2), 5, 2) << 11
                Else
                    ' An empty first part stores "0" as the version text and leaves the numbers
                    ' unchanged.
                    value = 0
                End If
                m_Vers_ = value
            Catch
                m_Vers_ = value
            End Try
        End Set
    End Property

    Public ReadOnly Property SiglaFWType As String
        Get
            Return m_SiglaFW
        End Get
    End Property

    Public ReadOnly Property BootStatusCode As eBoot_Status_Code
        Get
            Return m_Err_Bootloader
        End Get
    End Property

    Public ReadOnly Property IsBootloader As Boolean
        Get
            ' Decided from m_SwVer alone, so the answer is meaningful only after Version has
            ' filled it.
            Return Instruments.IsBootloader(m_SwVer)
        End Get
    End Property

    Public ReadOnly Property getFwType As Byte
        Get
            Return m_FwTypeFWID
        End Get
    End Property

    ''' <summary>
    ''' Reads the firmware-type byte when the marker is &amp;HFE or ForceRead is set, and only when
    ''' the FW-type entries are enabled and sVers is at least the configured minimum version. In
    ''' bootloader the byte follows the version block; in the application it sits at the APP entry.
    ''' The Select then normalizes the id and sets SiglaFWType.
    ''' </summary>
    Public Sub LoadFWType(ByVal sVers As String, Optional ByVal ForceRead As Boolean = False)
        Dim VerApp As DeviceVersion
        Dim VerBoot As DeviceVersion
        Dim Buff() As Byte
        Dim TabPar As stc_CNTabEntry
        If m_FwTypeFWID = &HFE Or ForceRead Then
            VerApp = New DeviceVersion
            VerBoot = New DeviceVersion
            Dim bReadType As Boolean = False
            If m_FWTypeValid Then
                If IsBootloader Then
                    VerBoot = New DeviceVersion(m_FwTypeBLValidVer)
                    VerApp = New DeviceVersion(sVers)
                    If VerApp >= VerBoot Then
                        TabPar = m_uVer_
                        ' The type starts after the version parameters and the status byte that
                        ' Version reads: with Par 10 and Npar 4, the version is 10 to 13, the
                        ' status is 14 and the type starts at 15.
                        TabPar.Par = m_uVer_.Par + m_uVer_.Npar + 1
                        TabPar.Npar = m_FwTypeBL.Npar
                        bReadType = True
                    End If
                Else
                    VerBoot = New DeviceVersion(m_FwTypeAppValidVer)
                    VerApp = New DeviceVersion(sVers)
                    If VerApp >= VerBoot Then
                        TabPar = m_FwTypeAPP
                        bReadType = True
                    End If
                End If
            End If
            If bReadType Then
                ReDim Buff(TabPar.Npar - 1)
                If m_AddrC <> &HFF Then
                    m_Err__ = VMSystem.SCADA_SlaveRD(m_VmConn.tcpClient, m_AddrC, TabPar.Tab, TabPar.Par, TabPar.Npar, Buff)
                Else
                    m_Err__ = VMSystem.SCADA_SlaveRdE(m_VmConn.tcpClient, TabPar.Tab, TabPar.Par, TabPar.Npar, Buff)
                End If
                If m_Err__ = eBck_Result.OK Then
                    ' Only the low nibble is kept: &H3A gives 10.
                    m_FwTypeFWID = CByte(Buff(0) And &HF)
                Else
                    m_FwTypeFWID = &HFF
                End If
            Else
                ' No read allowed, so the marker stays. The Select below then replaces it, while a
                ' failed read's &HFF is not the marker and is not retried unless forced.
                m_FwTypeFWID = &HFE
            End If
        End If
        Select Case m_FwTypeFWID
            ' &HFE and MSBOOT are normalized to MSAPP. The listed application ids copy m_Sigla
            ' into SiglaFWType, the three YK21 ids give "ni", and the remaining cases leave
            ' SiglaFWType unchanged.
            Case eFwVer.APP_MSBOOT_GENERIC_SXAPP, &HFE
                m_FwTypeFWID = eFwVer.APP_MSAPP_GENERIC_SXAPP
                m_SiglaFW = m_Sigla
            Case eFwVer.APP_MSAPP_GENERIC_SXAPP, 2, 10
                m_SiglaFW = m_Sigla
            Case eFwVer.APP_MSINSTX60BS_GENERIC_SXAPP
                m_SiglaFW = m_Sigla
            Case eFwVer.APP_MS2YK21BT_GENERIC_SXAPP, eFwVer.APP_MS2YK21MT_GENERIC_SXAPP, eFwVer.APP_MS2YK21ST_GENERIC_SXAPP
                m_SiglaFW = "ni"
            Case eFwVer.APP_ERR
            Case 3
            Case 4
            Case 9
        End Select
    End Sub

    Public Property BootloaderVersion As String
        Get
            ' In bootloader the running version is the bootloader version. Otherwise the version
            ' is read once, when the entry is valid and SwVer is 110 or higher, and an error text
            ' is cached the same way as a success.
            If IsBootloader Then
                Return Version
            Else
                If Connected And ((m_BLVers = "") And m_VerBoot.Valid And (m_SwVer >= 110)) Then
                    Dim Value(m_VerBoot.Npar) As Byte
                    If m_AddrC <> &HFF Then
                        m_Err__ = VMSystem.SCADA_SlaveRD(m_VmConn.tcpClient, m_AddrC, m_VerBoot.Tab, m_VerBoot.Par, m_VerBoot.Npar, Value)
                    Else
                        m_Err__ = VMSystem.SCADA_SlaveRdE(m_VmConn.tcpClient, m_VerBoot.Tab, m_VerBoot.Par, m_VerBoot.Npar, Value)
                    End If
                    If m_Err__ = eBck_Result.OK Then
                        m_BLVers = Instruments.DecodeVersion(Value).sVersion
                    Else
                        m_BLVers = My.Resources.sErrorInstruments
                    End If
                    ' Passes the bootloader version to LoadFWType; this has an effect only while
                    ' the &HFE marker is still set.
                    LoadFWType(m_BLVers)
                End If
                Return m_BLVers
            End If

        End Get
        Set(Value As String)
            m_BLVers = Value
        End Set
    End Property

    Public Property FPGAVersion As String
        Get
            ' Read once, when connected, not in bootloader, the entry is valid and SwVer is 110 or
            ' higher; in any other state the cached text, possibly empty, is returned.
            If Connected And Not IsBootloader Then
                If ((m_FPGAVers = "") And m_VerFPGA.Valid And m_SwVer >= 110) Then
                    Dim Value(m_VerFPGA.Npar) As Byte
                    Dim eRtn As eBck_Result
                    If m_AddrC <> &HFF Then
                        eRtn = VMSystem.SCADA_SlaveRD(m_VmConn.tcpClient, m_AddrC, m_VerFPGA.Tab, m_VerFPGA.Par, m_VerFPGA.Npar, Value)
                    Else
                        eRtn = VMSystem.SCADA_SlaveRdE(m_VmConn.tcpClient, m_VerFPGA.Tab, m_VerFPGA.Par, m_VerFPGA.Npar, Value)
                    End If
                    If eRtn = eBck_Result.OK Then
                        ' The first two bytes go through VMSystem.SwapByte before BitConverter
                        ' turns them into the number shown as text.
                        VMSystem.SwapByte(Value, 0, 2)
                        Dim FPGAVers As UInt16 = BitConverter.ToUInt16(Value, 0)
                        m_FPGAVers = FPGAVers.ToString()
                        LogEvent(String.Format("Device {1} FPGA Version: {0}", m_FPGAVers, Description), EventLogEntryType.Information)
                    Else
                        m_FPGAVers = My.Resources.sErrorInstruments
                    End If
                End If

            End If
            Return m_FPGAVers
        End Get
        Set(Value As String)
            m_FPGAVers = Value
        End Set
    End Property

    Public ReadOnly Property EEPROMStatus As UInt16
        Get
            ' Not cached: every access reads the device. 0 is returned when the preconditions fail
            ' and &HFFFF when the read fails.
            If Connected And m_EEUpdateStatus.Valid And m_SwVer >= 110 Then

                Dim eRtn As eBck_Result
                Dim Value(m_EEUpdateStatus.Npar) As Byte

                If m_AddrC <> &HFF Then
                    eRtn = VMSystem.SCADA_SlaveRD(m_VmConn.tcpClient, m_AddrC, m_EEUpdateStatus.Tab, m_EEUpdateStatus.Par, m_EEUpdateStatus.Npar, Value)
                Else
                    eRtn = VMSystem.SCADA_SlaveRdE(m_VmConn.tcpClient, m_EEUpdateStatus.Tab, m_EEUpdateStatus.Par, m_EEUpdateStatus.Npar, Value)
                End If
                ' When the device answers that it is not polled, this instrument's mask is added
                ' to the poll mask and the extended read is retried, whatever m_AddrC is.
                If eRtn = eBck_Result.AckNoPoll Then
                    m_VmSys.StartPolling(m_VmSys.PollMask Or EnableMask, False, True)
                    eRtn = VMSystem.SCADA_SlaveRdE(m_VmConn.tcpClient, m_EEUpdateStatus.Tab, m_EEUpdateStatus.Par, m_EEUpdateStatus.Npar, Value)
                End If
                If eRtn = eBck_Result.OK Then
                    VMSystem.SwapByte(Value, 0, 2)
                    Return BitConverter.ToUInt16(Value, 0)
                Else
                    Return &HFFFF
                End If
            Else
                Return 0
            End If
        End Get
    End Property

    Public ReadOnly Property EEPROMUpdateComplete As Boolean
        Get
            ' True also when EEPROMStatus returns 0 because it was not connected or the entry is
            ' not valid.
            Dim ret As Boolean = EEPROMStatus = 0 'SCADA_EEP_CILCLE_NORMAL = 1; 0 EEP Programming Complete ()
            If ret Then
                LogEvent(String.Format("EEProm status {0} is {1}", Description, IIf(ret, "OK", "ERR")), EventLogEntryType.Information)
            End If
            Return ret
        End Get
    End Property

    Public Property Bck_Valid As Boolean
        Get
            Return m_Bck_V
        End Get
        Set(ByVal Value As Boolean)
            ' Clearing validity replaces the backup buffer with a new zero-filled one of EE_Size
            ' bytes; setting True keeps the content.
            m_Bck_V = Value
            If Value = False Then
                ReDim m_BckBuff(m_EE_Sz - 1)
            End If
        End Set
    End Property

    Public Property Rst_Valid As Boolean
        Get
            Return m_Res_V
        End Get
        Set(ByVal Value As Boolean)
            m_Res_V = Value
        End Set
    End Property
#End Region
#Region " Connected Scada "
    ''' <summary>
    ''' Starts polling when any bit of EnableMask is missing from PollMask, passing EnableMask
    ''' alone. PollMask 0101b with EnableMask 0010b gives 0000b, so polling starts. Then buff.Length
    ''' bytes are written at cnTab/cnPar for CNAddress.
    ''' </summary>
    Public Function WriteData(buff() As Byte, cnTab As Byte, cnPar As Byte) As eBck_Result
        If (m_VmSys.PollMask And EnableMask) <> EnableMask Then
            m_VmSys.StartPolling(EnableMask, False, True)
        End If
        Return VMSystem.SCADA_SlaveWR(m_VmConn.tcpClient, CNAddress, cnTab, cnPar, buff.Length, buff, False)
    End Function
    ''' <summary>
    ''' Same polling check as WriteData, then an extended write that sends no CN address and takes
    ''' 16-bit table and parameter numbers.
    ''' </summary>
    Public Function WriteEdata(buff() As Byte, cnTab As UInt16, cnPar As UInt16) As eBck_Result
        If (m_VmSys.PollMask And EnableMask) <> EnableMask Then
            m_VmSys.StartPolling(EnableMask, False, True)
        End If
        Return VMSystem.SCADA_SlaveWrE(m_VmConn.tcpClient, cnTab, cnPar, buff.Length, buff, False)
    End Function

#End Region

#Region " NOT Connected Scada "
#Region "code scada"
    ''' <summary>
    ''' Holds the TcpClient and its target. NoDelay turns off send coalescing so short request
    ''' frames leave at once.
    ''' </summary>
    Private Class VMConnection
        ReadOnly Property isConnected As Boolean
            Get
                Try
                    ' TcpClient.Connected reflects the last socket operation; any exception while
                    ' reading it counts as not connected.
                    Return tcpClient.Connected
                Catch
                    Return False
                End Try
            End Get
        End Property
        Public tcpClient As TcpClient
        Public HostName As String = ""
        Public HostPort As Integer = 0
        Sub New(ByVal HostName As String, ByVal HostPort As Integer)
            tcpClient = New TcpClient(AddressFamily.InterNetwork)
            tcpClient.NoDelay = True
            Me.HostName = HostName
            Me.HostPort = HostPort
        End Sub
        Public Sub Close()
            ' Only a connected client is closed here; one that never connected is replaced by the
            ' next Connect.
            If tcpClient IsNot Nothing AndAlso tcpClient.Connected Then
                tcpClient.Close()
            End If
        End Sub
        Public Sub Connect()
            Connect(HostName, HostPort)
        End Sub
        Public Sub Connect(ByVal Host As String, ByVal Port As Integer)
            ' A TcpClient that is not connected is closed and replaced, because a closed TcpClient
            ' cannot be reused for a new connection.
            If Not tcpClient.Connected Then
                tcpClient.Close()
                tcpClient = New TcpClient(AddressFamily.InterNetwork)
                tcpClient.NoDelay = True 'x collo di bottiglia
            End If
            If tcpClient IsNot Nothing AndAlso Not tcpClient.Connected Then
                ' Connects asynchronously and waits up to 10000 ms through GUIUtils.WaitOne.
                ' EndConnect runs only when the wait returns True; it throws on a failed connect,
                ' and Instrument.Connect catches that. Without it, isConnected stays False.
                Dim iar As IAsyncResult = tcpClient.BeginConnect(Host, Port, Nothing, Nothing)
                Dim wh As System.Threading.WaitHandle = iar.AsyncWaitHandle
                If GUIUtils.WaitOne(wh, 10000, 0, 0) Then
                    tcpClient.EndConnect(iar)
                End If
            End If
        End Sub
    End Class

#End Region
    ''' <summary>
    ''' Opens the socket, identifies with SCADA_CCMD_SETID and HMI_IdCode as a Service client, and
    ''' adds this instrument to polling; this part is skipped when already connected. It then forces
    ''' a fresh version read and, when that succeeds outside bootloader, the EE version.
    ''' </summary>
    Friend Sub Connect()
        Try
            If Not Connected Then
                m_VmConn.Connect()
                m_VmSys.SendHMIId(m_VmConn.tcpClient, VMSystem.SCADA_CCMD_SETID, 2000, eClientType.Service, m_VmSys.HMI_IdCode)
                If m_VmConn.isConnected Then
                    LogEvent(String.Format("Device Connected: {0}", Description), EventLogEntryType.Information)
                Else
                    ' Errore inizializzazione Strumento
                    LogEvent(String.Format("Device Not Connected: {0}", Description), EventLogEntryType.Information)
                End If
                ' Polling is started even when the connection failed; only the log message
                ' differs.
                m_VmSys.StartPolling(EnableMask Or m_VmSys.PollMask, False, True)
            End If
            ' Runs on every call, even when already connected, and refreshes version, bootloader
            ' state and firmware type.
            Dim sVer As String = Version(True)
            If GetLastError = eBck_Result.OK And Not IsBootloader Then
                m_VerEE = EE_Ver(True)

            ElseIf IsBootloader Then
                m_VerEE = "B.L."
            Else

                ' Reached when the forced version read did not end with OK and the device is not
                ' in bootloader.
                Beep()
            End If

        Catch ex As Exception
            ' Any exception, such as a refused connection thrown by EndConnect, is recorded as
            ' ScadaUnplug for GetLastError.
            m_Err__ = eBck_Result.ScadaUnplug
            LogEvent(ex, "")
            DebugAssert(Nothing)
        End Try
    End Sub
    Public ReadOnly Property Connected As Boolean
        Get
            Dim RetValue As Boolean = False
            Try
                ' A missing connection object throws here, and that is reported as False.
                RetValue = m_VmConn.isConnected
            Catch
            End Try
            Return RetValue
        End Get

    End Property
    Public Sub Disconnect()
        Try
            If Connected Then
                ' The other instruments' bits stay: PollMask 0111b with EnableMask 0010b gives 0101b.
                VMSystem.StopPolling(EnableMask, False)
                m_VmConn.Close()
                LogEvent(String.Format("Disconnect Device: {0}", Description), EventLogEntryType.Information)
            End If
            'forzo sempre re-Load
            m_Vers_ = String.Empty
            ' Version and display type are cleared even when not connected, so the next reads
            ' query the device again; the other cached values (EE, FPGA, bootloader, IP, MAC) are
            ' kept.
            m_Display = eDeviceType.UnKnown
        Catch ex As Exception
            LogEvent(ex, "")
            DebugAssert(Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Inovca la fine di un trasferimento 
    ''' </summary>
    Public Sub Abort()
        ' Only the backup loop checks this flag; the restore loop runs to the end or to the first
        ' failed write.
        m_Abort = True
    End Sub
#Region "BACKUP"
    ''' <summary>
    ''' ActionBusy is set on the caller's thread before the worker starts, so a check right after
    ''' this call already sees True. All the events of the run are raised on the worker thread.
    ''' </summary>
    Friend Sub Bck_Backup(Optional ByVal Verify As Boolean = False)
        m_ActionBusy = True
        Dim T1 As New Threading.Thread(AddressOf thBakcupDevice)
        T1.Start(Verify)
    End Sub
    Private Sub thBakcupDevice(ByVal Verify As Boolean)
        Dim nADr As Long, nLen As UInt32
        Dim Buff() As Byte = {}
        ' Reads in 128-byte chunks: a 300-byte EEPROM gives chunks at 0 (128), 128 (128) and 256
        ' (44).
        Dim nStp As UInt32 = 128
        ReDim Buff(nStp - 1)
        m_ActionBusy = True
        ' Validity is cleared first so that a partial backup never looks valid; the abort flag is
        ' reset so an earlier Abort does not stop this run.
        m_Bck_V = False
        m_Abort = False
        ' A client must be selected on the shared system before its data can be read; a field
        ' instrument is added to polling instead.
        If IsClient Then
            m_VmSys.SelectClient(IdClient)
        Else
            cVMSys.StartPolling(EnableMask, False, True)
        End If
        System.Threading.Thread.Sleep(500)
        If Verify Then
            RaiseEvent StartVerifyData(Me, m_EE_Sz - 1)
        Else
            RaiseEvent StartBackupData(Me, m_EE_Sz - 1)
        End If
        For nADr = 0 To m_EE_Sz - 1 Step nStp
            If m_Abort Then
                ' An abort ends the run with eBck_R_Ukw, so the backup is not marked valid.
                m_Err__ = eBck_Result.eBck_R_Ukw
                m_Abort = False
                Exit For
            End If
            If nADr + nStp < m_EE_Sz Then
                nLen = nStp
            Else
                nLen = m_EE_Sz - nADr
            End If
            ' SCADA_SlaveEEP_RD fills the first nLen bytes of Buff, which are then copied to the
            ' same offset in the backup buffer.
            m_Err__ = m_VmSys.SCADA_SlaveEEP_RD(m_AddrF, nADr, nLen, Buff)
            If m_Err__ = eBck_Result.OK Then
                Array.Copy(Buff, 0, m_BckBuff, nADr, nLen)
            Else
                Exit For
            End If
            ' The fraction reduces to nADr / m_EE_Sz and is reported after each chunk: for 300
            ' bytes it gives 0, 0.427 and 0.853. It never reaches 1; the Stop event marks the end.
            RaiseEvent ProgressReadWriteData(Me, New EventProgressArgs(CSng((m_EE_Sz - (m_EE_Sz - nADr)) / m_EE_Sz), Key))
        Next
        If m_Err__ = eBck_Result.OK Then
            m_Bck_V = True
            LogEvent(String.Format("Backup OK: {0}", Description), EventLogEntryType.Information)
        Else
            LogEvent(String.Format("Backup KO [{1}]: {0}", Description, m_Err__), EventLogEntryType.Error)
        End If
        If Verify Then
            RaiseEvent StopVerifyData(Me, m_Err__)
        Else
            RaiseEvent StopBackupData(Me, m_Err__)
        End If
        ' Removes this instrument's bits from polling for clients as well as field instruments,
        ' then clears ActionBusy as the last step.
        m_VmSys.StopPolling(m_EnMsk, False)
        m_ActionBusy = False
    End Sub

    Public ReadOnly Property ActionBusy As Boolean
        Get
            Return m_ActionBusy
        End Get
    End Property

    ''' <summary>
    ''' Compares the backup buffer with the restore buffer byte by byte. On the first difference it
    ''' returns eBck_R_ErrVfy and sets errAdr to that offset; when there is none, errAdr is left
    ''' unchanged.
    ''' </summary>
    Friend Function Bck_Verify(ByRef errAdr As Integer) As eBck_Result
        Dim nADr As Integer
        Dim bDiffers As Boolean = False
        For nADr = 0 To m_EE_Sz - 1
            ' Only the shorter of EE_Size and the restore buffer is compared: a 100-byte restore
            ' buffer against a 256-byte EEPROM checks offsets 0 to 99.
            If nADr >= m_EE_Sz Or nADr >= m_RstBuff.Length Then Exit For
            If Not m_BckBuff(nADr) = m_RstBuff(nADr) Then
                Bck_Verify = eBck_Result.eBck_R_ErrVfy
                errAdr = nADr
                bDiffers = True
                Exit For
            End If
        Next
        ' OK also results when the restore buffer is empty, because nothing is compared.
        If Not bDiffers Then
            Bck_Verify = eBck_Result.OK
        End If
    End Function

    ''' <summary>
    ''' Same threading pattern as Bck_Backup: busy is set here and cleared by the worker.
    ''' </summary>
    Friend Sub Bck_Restore(ByVal eMode As eBck_RestoreMode)
        m_ActionBusy = True
        Dim T1 As New Threading.Thread(AddressOf thRestoreDevice)
        T1.Start(eMode)
    End Sub
    Private Sub thRestoreDevice(ByVal eMode As eBck_RestoreMode)
        Dim Buff() As Byte = {}
        Dim nStp As UInt32 = 128
        Dim PtrRestore() As Byte = {}
        Dim nADr, nLen As UInt32
        Dim n As eBck_Result = eBck_Result.eBck_R_Ukw
        If IsClient Then
            m_VmSys.SelectClient(IdClient)
        Else
            cVMSys.StartPolling(EnableMask, False, True)
        End If

        RaiseEvent StartRestoreData(Me, eMode)

        ' None succeeds without writing. All writes the restore buffer, but only when a backup is
        ' marked valid, and otherwise ends with eBck_R_NoBuff. Debug writes a generated pattern
        ' over the whole EEPROM.
        Select Case eMode
            Case eBck_RestoreMode.eBck_Md_None
                n = eBck_Result.OK
            Case eBck_RestoreMode.eBck_Md_All
                If m_Bck_V Then
                    PtrRestore = m_RstBuff
                Else
                    n = eBck_Result.eBck_R_NoBuff
                End If
            Case eBck_RestoreMode.eBck_Md_Debug
                ReDim PtrRestore(m_EE_Sz - 1)
                For i As Integer = 0 To PtrRestore.Length - 1
                    ' The pattern counts 0 to 255 and wraps: offset 257 holds 1.
                    PtrRestore(i) = i Mod 256
                Next
            Case Else
        End Select

        ' Only modes that left the result undecided write anything.
        If n = eBck_Result.eBck_R_Ukw Then
            ReDim Buff(nStp - 1)
            ' Chunks follow the length of the data being written, which can differ from EE_Size
            ' when the restore buffer was loaded elsewhere.
            For nADr = 0 To PtrRestore.Length - 1 Step nStp
                If nADr + nStp < PtrRestore.Length Then
                    nLen = nStp
                Else
                    nLen = PtrRestore.Length - nADr
                End If

                Array.Copy(PtrRestore, nADr, Buff, 0, nLen)
                n = m_VmSys.SCADA_SlaveEEP_WR(m_AddrF, nADr, nLen, Buff)
                ' Any non-zero result stops the loop; the failing offset is logged in hex, so 256
                ' appears as "100".
                If n Then
                    LogEvent(String.Format("Restore KO [{1}]: {0}, Byte [{2}]", Description, n, nADr.ToString("X")), EventLogEntryType.Error)
                    Exit For
                End If
                RaiseEvent ProgressReadWriteData(Me, New EventProgressArgs(CSng((PtrRestore.Length - (PtrRestore.Length - nADr)) / PtrRestore.Length), Key))
            Next
        End If
        ' The final result is stored so GetLastError reports the outcome of the restore.
        m_Err__ = n
        If n = eBck_Result.OK Then
            LogEvent(String.Format("Restore OK: {0}", Description, n), EventLogEntryType.Information)
        End If
        RaiseEvent StopRestoreData(Me, n)
        m_VmSys.StopPolling(m_EnMsk, False)
        m_ActionBusy = False
    End Sub
#End Region

#End Region


    ''' <summary>
    ''' Delegates to the CompareTo of x; DirectCast throws when x is not an Instrument.
    ''' </summary>
    Public Function [Compare](ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        Return DirectCast(x, Instrument).CompareTo(y)
    End Function

    ''' <summary>
    ''' Ascending order of Instruments.GetOrder for the two Keys; equal orders compare as 0.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
        Dim Item2 As Instrument = DirectCast(obj, Instrument)
        If Instruments.GetOrder(Item2.Key) > Instruments.GetOrder(Key) Then
            Return -1
        ElseIf Instruments.GetOrder(Item2.Key) < Instruments.GetOrder(Key) Then
            Return 1
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Two instruments are equal when their Keys have the same order, which matches GetHashCode and
    ''' CompareTo.
    ''' </summary>
    Public Overloads Function Equals(ByVal x As Instrument, ByVal y As Instrument) As Boolean Implements IEqualityComparer(Of Instrument).Equals
        Return Instruments.GetOrder(x.Key) = Instruments.GetOrder(y.Key)
    End Function

    Public Overloads Function GetHashCode(ByVal obj As Instrument) As Integer Implements IEqualityComparer(Of Instrument).GetHashCode
        ' The hash is the order itself, so equal instruments always hash alike.
        Return CInt(Instruments.GetOrder(obj.Key))
    End Function

End Class

End Namespace
