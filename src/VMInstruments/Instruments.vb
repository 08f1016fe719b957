' Keeps a catalogue of known instruments and the instruments actually found on a connected system,
' and moves their memory images to and from backup files. CreateCollection builds the fixed
' catalogue in m_Strums. Scan probes each catalogue entry through the VMSystem and adds responders
' to m_Devices, while the ClientCfg setter and GetClient add client stations found by
' GetScadaClient. SaveBckFile gathers the valid backups of the selected instruments and calls
' SaveFile. RestoreSelection reads a file through LoadFile into m_FilS and stores a restore mask
' that MergeBckFile later uses to combine a device's current memory with the file image.
' Instrument events are re-raised as one OnInstrumentsEvent, so a single handler sees all
' progress.
Imports CymeLio.VMInstruments.Instrument

Namespace VMInstruments
''' <summary>
''' One instance holds its VMSystem, the catalogue, the found devices, and the selection, backup and
''' file collections. LoadFile and SaveFile share the stream, header and footer fields, so they must
''' not run at the same time on one instance.
''' </summary>
Public Class Instruments
    ''' <summary>
    ''' IsBootloader treats versions at or above this value as bootloader versions: 2999 is not one,
    ''' 3000 is.
    ''' </summary>
    Private Const BOOTLOADER_START_VERSION As Integer = 3000
    ''' <summary>
    ''' Header version of the oldest file layout, which has no footer; LoadFile skips the footer
    ''' read for it.
    ''' </summary>
    Private Const BS_BCK_VER_100 As Integer = 100

    ''' <summary>
    ''' Fixed catalogue of every instrument slot the program knows, rebuilt by CreateCollection.
    ''' Scan walks it, and Devices returns a filtered copy of it while disconnected.
    ''' </summary>
    Private m_Strums As List(Of Instrument)
    Private m_CurrentInstrument As Instrument
    ''' <summary>
    ''' Instruments with a valid backup, gathered by SaveBckFile from the selection before each
    ''' save.
    ''' </summary>
    Private m_BckS As List(Of Instrument)
    ''' <summary>
    ''' Instruments the user selected, keyed by an integer; SaveBckFile visits them in that key
    ''' order.
    ''' </summary>
    Private m_SelS As SortedList(Of Integer, Instrument)
    ''' <summary>
    ''' Instruments read from the last backup file, keyed by Instrument.Key. LoadFile replaces the
    ''' list on each call and keeps only the first record for a key.
    ''' </summary>
    Private m_FilS As SortedList(Of String, Instrument)
    ''' <summary>
    ''' Instruments that answered Scan or GetClient; Devices returns this list itself while a
    ''' connection is open.
    ''' </summary>
    Private m_Devices As New List(Of Instrument)

    ''' <summary>
    ''' Client configuration; assigning it through ClientCfg starts client discovery at once.
    ''' </summary>
    Private m_CliCfg As stc_CliCfg
    ''' <summary>
    ''' Restore dialog kept for the instance's lifetime; its RestDev and MskRestore results are read
    ''' after it closes.
    ''' </summary>
    Private m_FrmRst As frmRestore
    ''' <summary>
    ''' VMSystem passed to every Instrument this class creates and used for scans, client reads and
    ''' file-type decisions.
    ''' </summary>
    Private m_VmSys As VMSystem

    ''' <summary>
    ''' Stream shared by LoadFile and SaveFile; each call opens, uses and closes it.
    ''' </summary>
    Private m_FS As System.IO.FileStream
    ''' <summary>
    ''' Header of the last file read or written; HeadFileMode reads its version back.
    ''' </summary>
    Private m_Hd As stc_file_hd
    ''' <summary>
    ''' Footer of the last file read or written; ServiceVer builds its version from it.
    ''' </summary>
    Private m_Ft As stc_file_footer

    ''' <summary>
    ''' Restore option mask passed to the merge routine. It is set from the restore dialog and gains
    ''' BCK_MSK_FORCE when a supervisor accepts a warning.
    ''' </summary>
    Private m_RstMode As UShort

    ''' <summary>
    ''' The sMsg payload depends on eAct: a message string for found, error and name events, an
    ''' Int32 memory length for backup and verify starts, an eBck_Result for stops, restore start
    ''' and scan start and finish, and EventProgressArgs for progress.
    ''' </summary>
    Public Event OnInstrumentsEvent(ByRef cStrum As Instrument, ByVal eAct As eInstrEvt, ByVal sMsg As Object)
    ''' <summary>
    ''' Scan raises this for unplugged, service and bus errors; a handler sets Cancel to True to
    ''' stop the scan loop.
    ''' </summary>
    Public Event OnGlobalError(ByRef cStrum As Instrument, ByVal eAct As eBck_Result, ByRef Cancel As Boolean)

    ''' <summary>
    ''' File header length: a 2-byte version, a 12-byte identifier and a 2-byte record count, parsed
    ''' by LoadFile at offsets 0, 2 and 14.
    ''' </summary>
    Private BCK_FIL_HD_LEN As UShort = 16
    ''' <summary>
    ''' Length of the record header that comes before each instrument's memory image in the file;
    ''' SaveFile shows the field layout.
    ''' </summary>
    Private BCK_FIL_HDFIL_LEN As UShort = 34
    Friend Shared ReadOnly OldInstruments As InstrType() = {InstrType.BA, InstrType.CN, InstrType.ML, InstrType.PA21, InstrType.PA23}

    ''' <summary>
    ''' Delegate types with the same signatures as the two events above.
    ''' </summary>
    Public Delegate Sub InstrumentsEvent(ByRef cStrum As Instrument, ByVal eAct As eInstrEvt, ByVal sMsg As Object)
    Public Delegate Sub GlobalError(ByRef cStrum As Instrument, ByVal eAct As eBck_Result, ByRef Cancel As Boolean)

    ''' <summary>
    ''' Identifier written into the 12-byte header slot. Both strings are 11 characters, so
    ''' SaveFile's ReDim Preserve pads them with one zero byte.
    ''' </summary>
    Private ReadOnly Property BS_BCK_ID_() As String
        Get
            Dim sId As String = "VM25 Backup"
            Select Case SystemTypeSelected
                Case eSystemType.VM15
                    sId = "VM15 Backup"
            End Select
            Return sId
        End Get
    End Property

    ''' <summary>
    ''' Header version written by SaveFile: 15 for a VM15 system and 110 otherwise. HeadFileMode
    ''' maps these two values back to a system type, and LoadFile compares against this value when
    ''' deciding whether to accept a VM15 file.
    ''' </summary>
    Private ReadOnly Property BS_BCK_VER() As UShort
        Get
            Dim bVer As Byte = 110
            Select Case SystemTypeSelected
                Case eSystemType.VM15
                    bVer = 15
            End Select
            Return bVer
        End Get
    End Property

    ''' <summary>
    ''' Returns the client station behind an instrument, or the instrument itself when the lookup
    ''' yields Nothing. Ids of 252 and above are always queried as OCX clients.
    ''' </summary>
    Friend Shared Function RetriveScadaClient(ByVal Dev As Instrument, ByVal VMsys As VMSystem, ByRef eAck As eBck_Result) As Instrument
        Dim cTmp As Instrument
        If Not (Dev.IdClient < 252) Then
            cTmp = GetScadaClient(Dev.IdClient, eClientType.OCX, VMsys, eAck)
        Else
            ' For lower ids the client type is the instrument type minus 20. CByte throws
            ' OverflowException if that difference falls outside 0 to 255.
            cTmp = GetScadaClient(Dev.IdClient, CByte(Dev.Type - 20), VMsys, eAck)

        End If
        If Not cTmp Is Nothing Then
            Return cTmp
        Else
            Return Dev
        End If
    End Function

    ''' <summary>
    ''' Queries one client station and builds an Instrument for it, or returns Nothing. Up to five
    ''' attempts each read a 4-byte version and revision at offset 0, the memory length at offset 4,
    ''' and then a 2-byte EE version. An attempt with a nonzero version and a good header read ends
    ''' the loop. Otherwise the instrument keeps zero versions and the loop waits 300 ms before the
    ''' next attempt. After five misses the zero-version instrument is still returned.
    ''' </summary>
    Friend Shared Function GetScadaClient(ByVal Id As Byte, ByVal Type As eClientType, ByVal VmSys As VMSystem, ByRef eAck As eBck_Result) As Instrument
        Const RETRY_CLIENT                  As Integer = 5
        Dim bBuff(3)                        As Byte
        Dim iLenBytes(3)                    As Byte
        Dim iEEVer(1)                       As Byte
        Dim iAdd                            As Byte
        Dim iLen                            As UInteger
        Dim stStrum                         As stc_strm
        Dim bValid                          As Boolean
        Dim iSwVer                          As UInt16
        Dim iSwRev                          As UInt16

        Dim ltmp                            As Instrument = Nothing
        Dim bMyErr                          As Boolean

        ' Starts as unknown, so with type None, where SelectClient is skipped, the OK check below
        ' fails and the function returns Nothing without reading.
        eAck = eBck_Result.eBck_R_Ukw
        stStrum = New stc_strm

        bValid = False
        bMyErr = False
        If Not VmSys Is Nothing Then
            If Not Type = eClientType.None Then
                eAck = VmSys.SelectClient(Id)
            End If
            If eAck = eBck_Result.OK Then
                ' Each attempt builds a new Instrument, so a later successful attempt replaces the
                ' zero-version one left by an earlier miss.
                For Retry = 1 To RETRY_CLIENT
                    ' Reset on each attempt, so only the current attempt's header read decides
                    ' whether its version is used.
                    bMyErr = False
                    Try
                        Select Case Type
                        Case eClientType.None
                            ' NOP
                        Case eClientType.Panel
                            ' Panel and VMLink clients get a 500 ms pause before each read; HMI
                            ' and OCX clients are read at once.
                            System.Threading.Thread.Sleep(500)
                            eAck = VmSys.ClientData_Rd(Id, 1, 0, 4, bBuff)
                            If eAck = eBck_Result.OK Then
                                ' Panel and VMLink report their length in 2 bytes, read as UInt16;
                                ' HMI and OCX below use 4 bytes and UInt32. In both cases the
                                ' bytes pass through SwapByte before BitConverter reads them.
                                eAck = VmSys.ClientData_Rd(Id, 1, 4, 2, iLenBytes)
                                VMSystem.SwapByte(iLenBytes, 0, 2)
                                iLen = BitConverter.ToUInt16(iLenBytes, 0)
                            Else
                                iLen = 0
                                ' A failed header read zeroes the length and marks the attempt as
                                ' failed, but the Instrument is still built so the retry branch
                                ' below can run.
                                bMyErr = True
                            End If

                            stStrum.VisDescr = String.Format(My.Resources.sPAN, Id)
                            stStrum.Descr = String.Format(My.Resources.sPAN, Id)
                            stStrum.Sigla = "PA"
                            stStrum.Type = InstrType.PA
                            bValid = True
                        Case eClientType.VMLink
                            System.Threading.Thread.Sleep(500)
                            eAck = VmSys.ClientData_Rd(Id, 1, 0, 4, bBuff)
                            If eAck = eBck_Result.OK Then
                                eAck = VmSys.ClientData_Rd(Id, 1, 4, 2, iLenBytes)
                                VMSystem.SwapByte(iLenBytes, 0, 2)
                                iLen = BitConverter.ToUInt16(iLenBytes, 0)
                            Else
                                iLen = 0
                                bMyErr = True
                            End If
                            stStrum.VisDescr = String.Format(My.Resources.sVMLink, Id)
                            stStrum.Descr = String.Format(My.Resources.sVMLink, Id)
                            stStrum.Sigla = "VL"
                            stStrum.Type = InstrType.VL
                            bValid = True
                        Case eClientType.HMI
                            eAck = VmSys.ClientData_Rd(Id, 1, 0, 4, bBuff)
                            If eAck = eBck_Result.OK Then
                                ' Read Len
                                eAck = VmSys.ClientData_Rd(Id, 1, 4, 4, iLenBytes)
                                VMSystem.SwapByte(iLenBytes, 0, 4)
                                iLen = BitConverter.ToUInt32(iLenBytes, 0)
                            Else
                                iLen = 0
                                bMyErr = True
                            End If
                            stStrum.VisDescr = String.Format(My.Resources.sHMI, Id)
                            stStrum.Descr = String.Format(My.Resources.sHMI, Id)
                            stStrum.Sigla = "PC"
                            stStrum.Type = InstrType.PC
                            bValid = True
                        Case eClientType.OCX
                            eAck = VmSys.ClientData_Rd(Id, 1, 0, 4, bBuff)
                            If eAck = eBck_Result.OK Then
                                ' Read Len
                                eAck = VmSys.ClientData_Rd(Id, 1, 4, 4, iLenBytes)
                                VMSystem.SwapByte(iLenBytes, 0, 4)
                                iLen = BitConverter.ToUInt32(iLenBytes, 0)
                            Else
                                iLen = 0
                                bMyErr = True
                            End If
                            stStrum.VisDescr = String.Format(My.Resources.sOCX, Id) & CStr(Id)
                            stStrum.Descr = String.Format(My.Resources.sOCX, Id)
                            stStrum.Sigla = "PC"
                            stStrum.Type = InstrType.PC
                            bValid = True

                        End Select
                        ' Every client instrument gets the same fixed layout: no bus addresses or
                        ' enable mask, the version location at table 1 and parameter 0 with Npar
                        ' 4, and system type Client. Idx takes iAdd, which is 0 in this function.
                        If bValid Then
                            stStrum.Enb = 255
                            stStrum.Idx = iAdd
                            stStrum.Num = Id
                            stStrum.EE_Size = iLen
                            stStrum.AddrM = 0
                            stStrum.AddrC = 0
                            stStrum.EnbMsk = 0

                            stStrum.Hmi.Id = Id

                            stStrum.Ver.Tab = 1
                            stStrum.Ver.Par = 0
                            stStrum.Ver.Npar = 4
                            stStrum.SystemType = eSystemType.Client

                            ltmp = New Instrument(VmSys, stStrum)
                            If eAck = eBck_Result.OK Then
                                ' The EE version comes from two bytes of the slave EEPROM at
                                ' address 0. It is read only if the header reads left eAck at OK.
                                eAck = VmSys.SCADA_SlaveEEP_RD(0, 0, 2, iEEVer)
                            End If
                            If eAck = eBck_Result.OK Then
                                ' bBuff holds the version in bytes 0-1 and the revision in bytes
                                ' 2-3, each pair passed through SwapByte before conversion.
                                VMSystem.SwapByte(bBuff, 0, 2)
                                iSwVer = BitConverter.ToUInt16(bBuff, 0)
                                VMSystem.SwapByte(bBuff, 2, 2)
                                iSwRev = BitConverter.ToUInt16(bBuff, 2)
                            End If
                            ' A zero version or a failed header read sends the attempt to the
                            ' retry branch below.
                            If iSwVer > 0 And Not bMyErr Then
                                ltmp.Version(False) = GetFmtVersion(iSwVer, iSwRev)
                                VmSys.SystemType(False) = ltmp.SystemType
                                If VmSys.SystemType(False) = ltmp.SystemType Then
                                    LogEvent(String.Format("Client Found: {0} {1}", [Enum].Parse(GetType(eClientType), Type), Id), EventLogEntryType.Information)

                                    ' The EE version text is the first byte as a character, a
                                    ' dash, and the second byte as a number: bytes 65 and 3 give
                                    ' A-3.
                                    ltmp.EEVersion(False) = Chr(iEEVer(0)) & "-" & iEEVer(1).ToString
                                    VmSys.SystemType(False) = ltmp.SystemType
                                    LogEvent(String.Format("Client {0} {1} v{2}", [Enum].Parse(GetType(eClientType), Type), Id, ltmp.Version(False)), EventLogEntryType.Information)
                                    LogEvent(String.Format("Client {0} {1} EE Version: {2}", [Enum].Parse(GetType(eClientType), Type), Id, ltmp.EEVersion(False)), EventLogEntryType.Information)

                                    Exit For
                                Else
                                    LogEvent(String.Format("Client Not Supported: {0} {1} " & "[{2}]", [Enum].Parse(GetType(eClientType), Type), Id, ltmp.SystemType.ToString), EventLogEntryType.Information)
                                    ltmp.Disconnect()
                                    ltmp = Nothing
                                    Exit For
                                End If
                            Else
                                ' Placeholder versions keep the instrument displayable if every
                                ' attempt fails; the 300 ms pause spaces out the attempts.
                                ltmp.Version(False) = GetFmtVersion(0, 0)
                                ltmp.EEVersion(False) = "0-0"
                                System.Threading.Thread.Sleep(300)
                                Debug.Print("Retry Get Client Version #{0}", Retry)
                            End If
                        End If
                    Catch ex As Exception
                        ' An exception ends the attempts, and whatever ltmp holds at that point,
                        ' possibly Nothing, is returned.
                        LogEvent(ex)
                        Exit For
                    End Try
                Next
                Return ltmp
            Else
                Return Nothing
            End If
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Returns True for versions of 3000 and above: 3001 is a bootloader version and 210 is not.
    ''' </summary>
    Public Shared Function IsBootloader(ByVal version As UInt16) As Boolean
        If version >= BOOTLOADER_START_VERSION Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Decodes a 4-byte version block: bytes 0-1 are the software version and bytes 2-3 the
    ''' revision, each passed through SwapByte before BitConverter reads it. A version above
    ''' Short.MaxValue replaces only the formatted text with Error; SwVersion and SwRevision keep
    ''' the raw values. For example, 32768 gives Error, while 32767 is formatted normally.
    ''' </summary>
    Public Shared Function DecodeVersion(Buff As Byte()) As DeviceVersion
        Dim version As New DeviceVersion
        VMSystem.SwapByte(Buff, 0, 2)
        version.SwVersion = BitConverter.ToUInt16(Buff, 0)
        VMSystem.SwapByte(Buff, 2, 2)
        version.SwRevision = BitConverter.ToUInt16(Buff, 2)
        version.sVersion = GetFmtVersion(version.SwVersion, version.SwRevision)

        If version.SwVersion > Short.MaxValue Then
            version.sVersion = "Error"
        End If
        Return version
    End Function

    ''' <summary>
    ''' Vm is stored before CreateCollection because every catalogue Instrument is created with it.
    ''' Empty selection, backup and file collections follow, plus one restore dialog reused for all
    ''' restores.
    ''' </summary>
    Friend Sub New(Vm As VMSystem)
        m_VmSys = Vm
        CreateCollection()
        m_SelS = New SortedList(Of Integer, Instrument)
        m_BckS = New List(Of Instrument)
        m_FilS = New SortedList(Of String, Instrument)

        m_FrmRst = New frmRestore

    End Sub

    ''' <summary>
    ''' ask number of strum in collection
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend ReadOnly Property Count() As Integer
        Get
            ' Counts the catalogue entries visible for the connected system type. The result is
            ' all 27 when the type is VM25 or UnKnown, the five VM15 entries when it is VM15, and
            ' 0 when there is no VMSystem.
            If m_VmSys IsNot Nothing Then
                Dim iCount As Integer = 0
                For Each cTmp As Instrument In m_Strums
                    If cTmp.SystemType = m_VmSys.SystemType Or m_VmSys.SystemType = eSystemType.UnKnown Or m_VmSys.SystemType = eSystemType.VM25 Then
                        iCount += 1
                    End If
                Next
                Return iCount
            Else
                Return 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' Replaceable list; SaveBckFile overwrites it with a fresh list on every save.
    ''' </summary>
    Friend Property ColStrumBcks() As List(Of Instrument)
        Get
            Return m_BckS
        End Get
        Set(ByVal Value As List(Of Instrument))
            m_BckS = Value
        End Set
    End Property

    Friend ReadOnly Property ColStrumFils() As SortedList(Of String, Instrument)
        Get
            Return m_FilS
        End Get
    End Property


    ''' <summary>
    ''' Returns Nothing for an index past the end; a negative index reaches the List indexer and
    ''' throws ArgumentOutOfRangeException. Devices is evaluated twice here, and while disconnected
    ''' each evaluation builds a new filtered list.
    ''' </summary>
    Default Public ReadOnly Property Device(index As Integer) As Instrument
        Get
            If index < Devices.Count Then
                Return Devices()(index)
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Case-insensitive lookup: the requested key is trimmed, but instrument keys are compared
    ''' untrimmed. A Nothing key throws inside the lambda, and the Catch turns that into Nothing.
    ''' </summary>
    Default Public ReadOnly Property Device(skey As String) As Instrument
        Get
            Dim ltmp As Instrument
            Try
                ltmp = Devices.Find(Function(dev) dev.Key.ToUpper = skey.ToUpper.Trim)
            Catch ex As Exception
                ltmp = Nothing
            End Try
            Return ltmp
        End Get
    End Property

    ''' <summary>
    ''' While a VMSystem exists but is not connected, returns a new list filtered from the
    ''' catalogue. With SysType given, only exact matches are returned; otherwise entries of the
    ''' VMSystem's type are returned, or every entry when that type is VM25 or UnKnown. When
    ''' connected, or with no VMSystem, it returns the live m_Devices list, so changing the result
    ''' changes the found-device list.
    ''' </summary>
    Public ReadOnly Property Devices(Optional SysType As eSystemType = eSystemType.UnKnown) As List(Of Instrument)
        Get
            If (m_VmSys IsNot Nothing) AndAlso Not m_VmSys.IsConnected Then
                Dim tmpDev As New List(Of Instrument)
                For Each cTmp As Instrument In m_Strums
                    ' For example, Devices(eSystemType.VM15) while disconnected returns the five
                    ' VM15 catalogue entries.
                    If SysType <> eSystemType.UnKnown Then
                        If cTmp.SystemType = SysType Then
                            tmpDev.Add(cTmp)
                        End If
                    Else
                        If cTmp.SystemType = m_VmSys.SystemType Or m_VmSys.SystemType = eSystemType.UnKnown Or m_VmSys.SystemType = eSystemType.VM25 Then
                            tmpDev.Add(cTmp)
                        End If
                    End If
                Next
                Return tmpDev
            Else
                Return m_Devices
            End If
        End Get
    End Property

    ''' <summary>
    ''' Linear search of the selection by exact, case-sensitive key; returns Nothing when no
    ''' selected instrument has that key.
    ''' </summary>
    Friend ReadOnly Property SelectedStrums(KeyInstr As String) As Instrument
        Get
            Dim ltmp As Instrument = Nothing
            For Each i As Instrument In m_SelS.Values
                If i.Key = KeyInstr Then
                    ltmp = i
                    Exit For
                End If
            Next
            Return ltmp
        End Get
    End Property
    Friend ReadOnly Property SelectedStrums() As SortedList(Of Integer, Instrument)
        Get
            Return m_SelS
        End Get
    End Property

    ''' <summary>
    ''' Maps the version in the last file header to a system type. 110, 120 and anything from 110 up
    ''' give VM25, 15 gives VM15, and everything else, including the oldest layout's 100, gives
    ''' UnKnown.
    ''' </summary>
    Public ReadOnly Property HeadFileMode() As eSystemType
        Get
            Select Case m_Hd.PrgVer
                Case 110, 120 : Return eSystemType.VM25
                Case 15 : Return eSystemType.VM15
            End Select
            If (m_Hd.PrgVer >= 110) Then
                Return eSystemType.VM25
            End If
            Return eSystemType.UnKnown
        End Get
    End Property

    ''' <summary>
    ''' Splits the footer's service version into decimal digits: 123 gives major 12 and minor 3,
    ''' with build and revision taken as stored. SaveFile stores major and minor concatenated, so
    ''' 1.2 is written as 12 and read back as 1.2. A two-digit minor does not round-trip this way.
    ''' </summary>
    Public ReadOnly Property ServiceVer() As Version
        Get
            Dim iMinor As Integer
            Dim iMajor As Integer
            iMinor = m_Ft.ServiceVer Mod 10
            iMajor = m_Ft.ServiceVer \ 10
            Return New Version(iMajor, iMinor, m_Ft.ServiceBuild, m_Ft.ServiceRevision)
        End Get
    End Property

    ''' <summary>
    ''' The setter is Friend, so only code in this assembly changes the current instrument; this
    ''' class only stores it.
    ''' </summary>
    Public Property CurrentInstrument() As Instrument
        Get
            Return m_CurrentInstrument
        End Get
        Friend Set(ByVal iVal As Instrument)
            m_CurrentInstrument = iVal
        End Set
    End Property
    ''' <summary>
    ''' Assigning the configuration probes each of the first nCli client definitions at once,
    ''' skipping Service entries, so m_VmSys must already be set. GetClient adds each client it
    ''' finds to m_Devices.
    ''' </summary>
    Friend Property ClientCfg() As stc_CliCfg
        Get
            Return m_CliCfg
        End Get
        Set(ByVal Value As stc_CliCfg)
            Dim i As Integer

            m_CliCfg = Value
            For i = 0 To m_CliCfg.nCli - 1
                If Not m_CliCfg.Def(i).Type = eClientType.Service Then
                    ' The client is selected here and again inside GetScadaClient.
                    m_VmSys.SelectClient(m_CliCfg.Def(i).Id)
                    GetClient(m_CliCfg.Def(i).Id, m_CliCfg.Def(i).Type)
                End If
            Next
        End Set
    End Property
    ''' <summary>
    ''' Probes one client and registers it. A found client raises DevScanning, gets its data events
    ''' wired to this class, joins m_Devices, and then raises DevFound with the message for eAck. A
    ''' missing client, or a failure while probing, raises DevError carrying ErrInst, a placeholder
    ''' built from the type and id.
    ''' </summary>
    Private Sub GetClient(ByVal Id As Byte, ByVal Type As Byte)
        Dim ltmp As Instrument
        Dim eAck As eBck_Result = eBck_Result.OK
        Try
            Dim ErrInst = New Instrument(Type, Id)

            Try
                ltmp = GetScadaClient(Id, Type, m_VmSys, eAck)
                If Not ltmp Is Nothing Then
                    RaiseEvent OnInstrumentsEvent(ltmp, eInstrEvt.DevScanning, "")

                    ' Handlers are attached before the instrument joins m_Devices, so any later
                    ' backup or restore on it reports through OnInstrumentsEvent.
                    Try
                        AddHandler ltmp.StartBackupData, AddressOf onStartBackupData
                        AddHandler ltmp.StopBackupData, AddressOf onStopBackupData
                        AddHandler ltmp.StartRestoreData, AddressOf onStartRestoreData
                        AddHandler ltmp.StopRestoreData, AddressOf onStopRestoreData
                        AddHandler ltmp.StartVerifyData, AddressOf onStartVerifyData
                        AddHandler ltmp.StopVerifyData, AddressOf onStopVerifyData
                        AddHandler ltmp.ProgressReadWriteData, AddressOf onProgressReadWriteData
                        AddHandler ltmp.onChangeDisplayInfo, AddressOf ChangeDisplayInfoDevice

                        m_Devices.Add(ltmp)

                        RaiseEvent OnInstrumentsEvent(ltmp, eInstrEvt.DevFound, GetErrMsg(eAck, eContext.search))
                    Catch iex As Exception
                        RaiseEvent OnInstrumentsEvent(ltmp, eInstrEvt.DevError, GetErrMsg(eBck_Result.InvalidDevice, eContext.search))
                    End Try
                Else
                    RaiseEvent OnInstrumentsEvent(ErrInst, eInstrEvt.DevError, "")
                End If
            Catch iex As Exception
                RaiseEvent OnInstrumentsEvent(ErrInst, eInstrEvt.DevError, "")
                LogEvent(iex)
            End Try
        Catch ex As Exception
            LogEvent(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Raises DevChangeName with the instrument passed in, whether or not m_Devices holds one with
    ''' the same key.
    ''' </summary>
    Public Sub OnChangeDeviceName(dev As Instrument)
        Dim tmpDev = m_Devices.Find(Function(d) d.Key = dev.Key)
        If Not tmpDev Is Nothing Then
            tmpDev = dev
        End If
        RaiseEvent OnInstrumentsEvent(dev, eInstrEvt.DevChangeName, "")
    End Sub
    ''' <summary>
    ''' Raises DevChangeVersion with the instrument passed in, whether or not m_Devices holds one
    ''' with the same key.
    ''' </summary>
    Public Sub OnChangeDeviceVersion(dev As Instrument)
        Dim tmpDev = m_Devices.Find(Function(d) d.Key = dev.Key)
        If Not tmpDev Is Nothing Then
            tmpDev = dev
        End If
        RaiseEvent OnInstrumentsEvent(dev, eInstrEvt.DevChangeVersion, "")
    End Sub
    ''' <summary>
    ''' Forwards an instrument's display-info change using the event kind the instrument supplied.
    ''' </summary>
    Private Sub ChangeDisplayInfoDevice(sender As Object, typeEvent As eInstrEvt)
        RaiseEvent OnInstrumentsEvent(sender, typeEvent, "")
    End Sub
    ''' <summary>
    ''' Rebuilds the catalogue, disconnecting its old instruments, and empties the found, selected,
    ''' backup and file collections. m_Devices is cleared in place, so a list obtained earlier from
    ''' Devices becomes empty; the other collections are replaced with new objects.
    ''' </summary>
    Public Sub ResetCollections()
        CreateCollection()
        m_Devices.Clear()
        m_SelS = New SortedList(Of Integer, Instrument)
        m_BckS = New List(Of Instrument)
        m_FilS = New SortedList(Of String, Instrument)
    End Sub

    ''' <summary>
    ''' Builds the fixed catalogue of 27 instruments in m_Strums from a table of 101 stc_strm slots.
    ''' For each family, the bus addresses and enable masks are first written into the slots
    ''' starting at iAdd, using iIdx. A loop then fills the remaining fields of those same slots and
    ''' advances iAdd.
    ''' </summary>
    Private Sub CreateCollection()
        Dim ltmp As Instrument
        Dim iAdd As Integer = 0
        Dim iIdx As Integer = 0

        Dim stConfig(100) As stc_strm

        ' Existing instruments are disconnected and their version strings cleared before the list
        ' is replaced, so anything still holding them sees them disconnected and blank.
        If Not m_Strums Is Nothing Then
            For Each cStrum As Instrument In m_Strums
                cStrum.Disconnect()
                cStrum.Version(False) = ""
                cStrum.EEVersion(False) = ""
            Next
        End If

        m_Strums = New List(Of Instrument)

        'Next instr
        '    Descr = Visual Descr
        '    Sigla = Sigla Visual
        '    Type  = Type del Guppo Comandi
        '    Num   = Numero della '1-2-3-4-5 o valore per compatibilita'
        '    Ver   = Posizione sul banco
        '           .Tab  = Numero della Tabella File YAS
        '           .Par  = Numero del Parametro
        '           .Npar = dimensionde Valore espresso in Word

        'Etichetta Comando Miscellaneo Start
        iIdx = iAdd
        ' Address block for the first family: slots 0 to 4, the same slots the BN loop below
        ' fills.
        stConfig(iIdx).AddrM = 26
        stConfig(iIdx).AddrC = 240
        stConfig(iIdx).EnbMsk = 4194304

        'Etichetta Comando Miscellaneo Stop
        iIdx += 1
        stConfig(iIdx).AddrM = 27
        stConfig(iIdx).AddrC = 8
        stConfig(iIdx).EnbMsk = 8388608

        'Etichetta Comando Miscellaneo Azzera
        iIdx += 1
        stConfig(iIdx).AddrM = 28
        stConfig(iIdx).AddrC = 56
        stConfig(iIdx).EnbMsk = 16777216

        'Etichetta Comando Miscellaneo Azzera
        iIdx += 1
        stConfig(iIdx).AddrM = 29
        stConfig(iIdx).AddrC = 72
        stConfig(iIdx).EnbMsk = 33554432

        'Etichetta Comando Miscellaneo CicloN
        iIdx += 1
        stConfig(iIdx).AddrM = 30
        stConfig(iIdx).AddrC = 104
        stConfig(iIdx).EnbMsk = 65536

        ' Five BN slots, 0 to 4. The first four are VM25 with numbers 1 to 4; the fifth is the
        ' single VM15 instrument, with number 1. Every family of five below follows this pattern,
        ' and iAdd is 5 after this loop.
        For i = 1 To 5
            stConfig(iAdd).Enb = 255
            stConfig(iAdd).Idx = CByte(iAdd)
            stConfig(iAdd).Sigla = "BN"
            stConfig(iAdd).Type = InstrType.BN
            If i <= 4 Then
                stConfig(iAdd).SystemType = eSystemType.VM25
                stConfig(iAdd).Num = CByte(i)
                stConfig(iAdd).VisDescr = My.Resources.sBN & " " & CStr(i)
                stConfig(iAdd).Descr = "NolEq " & CStr(i)
            Else
                stConfig(iAdd).SystemType = eSystemType.VM15
                stConfig(iAdd).Num = CByte(1)
                stConfig(iAdd).VisDescr = My.Resources.sBN
                stConfig(iAdd).Descr = My.Resources.sBN
            End If

            stConfig(iAdd).Hmi.Id = 0

            ' Each location is a table, parameter and Npar triple; Valid, or FWType_Valid for the
            ' two firmware-type locations, marks whether the location applies to this family.
            stConfig(iAdd).Ver.Valid = True
            stConfig(iAdd).Ver.Tab = 0
            stConfig(iAdd).Ver.Par = 0
            stConfig(iAdd).Ver.Npar = 4

            stConfig(iAdd).VerBoot.Valid = True
            stConfig(iAdd).VerBoot.Tab = 0
            stConfig(iAdd).VerBoot.Par = 46
            stConfig(iAdd).VerBoot.Npar = 4

            stConfig(iAdd).VerFPGA.Valid = False

            stConfig(iAdd).FWType_Valid = True
            stConfig(iAdd).BLFWType.Tab = 0
            stConfig(iAdd).BLFWType.Par = 51
            stConfig(iAdd).BLFWType.Npar = 1
            stConfig(iAdd).BLFWTypeValidVer = "30120.210419"

            stConfig(iAdd).APPFWType.Tab = 0
            stConfig(iAdd).APPFWType.Par = 99
            stConfig(iAdd).APPFWType.Npar = 1
            stConfig(iAdd).APPFWTypeValidVer = "120.210511"

            ' Ten-element array with only indexes 5 to 8 set; the other elements stay Nothing.
            stConfig(iAdd).SiglaFWType = New String(9) {}
            stConfig(iAdd).SiglaFWType(5) = "BN"
            stConfig(iAdd).SiglaFWType(6) = "BN"
            stConfig(iAdd).SiglaFWType(7) = "BN"
            stConfig(iAdd).SiglaFWType(8) = "BN"

            stConfig(iAdd).EE_Size = 4096
            stConfig(iAdd).EEUpdateStatus.Valid = True
            stConfig(iAdd).EEUpdateStatus.Tab = 0
            stConfig(iAdd).EEUpdateStatus.Par = 44
            stConfig(iAdd).EEUpdateStatus.Npar = 2

            iAdd += 1
        Next i
        'Etichetta Diagnostica EPWR
        iIdx = iAdd
        ' LG has only two address entries, slots 5 and 6, matching its two-pass loop.
        stConfig(iIdx).AddrM = 96
        stConfig(iIdx).AddrC = 152
        stConfig(iIdx).EnbMsk = 1048576

        'Etichetta Diagnostica BCDNBL'
        iIdx += 1
        stConfig(iIdx).AddrM = 97
        stConfig(iIdx).AddrC = 168
        stConfig(iIdx).EnbMsk = 2097152

        ' Both LG slots are VM25, so the catalogue has no VM15 LG entry; iAdd is 7 after this
        ' loop.
        For i = 1 To 2
            stConfig(iAdd).Enb = 255
            stConfig(iAdd).Idx = CByte(iAdd)
            stConfig(iAdd).Sigla = "LG"
            stConfig(iAdd).Type = InstrType.LG
            stConfig(iAdd).SystemType = eSystemType.VM25
            stConfig(iAdd).Num = CByte(i)
            stConfig(iAdd).VisDescr = My.Resources.sLG & " " & CStr(i)
            stConfig(iAdd).Descr = "Gauge " & CStr(i)

            stConfig(iAdd).Hmi.Id = 0

            stConfig(iAdd).Ver.Valid = True
            stConfig(iAdd).Ver.Tab = 0
            stConfig(iAdd).Ver.Par = 21
            stConfig(iAdd).Ver.Npar = 4

            stConfig(iAdd).VerBoot.Valid = True
            stConfig(iAdd).VerBoot.Tab = 0
            stConfig(iAdd).VerBoot.Par = 46
            stConfig(iAdd).VerBoot.Npar = 4

            stConfig(iAdd).VerFPGA.Valid = False

            stConfig(iAdd).FWType_Valid = False

            stConfig(iAdd).EE_Size = 4096
            stConfig(iAdd).EEUpdateStatus.Valid = True
            stConfig(iAdd).EEUpdateStatus.Tab = 0
            stConfig(iAdd).EEUpdateStatus.Par = 44
            stConfig(iAdd).EEUpdateStatus.Npar = 2

            iAdd += 1
        Next i

        'Etichetta Analogici Start
        iIdx = iAdd
        ' The analog family uses slots 7 to 11. These entries also set AddrCe, with AddrC fixed at
        ' 255.
        stConfig(iIdx).AddrM = 32
        stConfig(iIdx).AddrC = 255
        stConfig(iIdx).EnbMsk = 4
        stConfig(iIdx).AddrCe = 49

        'Etichetta Analogici Stop
        iIdx += 1
        stConfig(iIdx).AddrM = 33
        stConfig(iIdx).AddrC = 255
        stConfig(iIdx).EnbMsk = 8
        stConfig(iIdx).AddrCe = 50

        'Etichetta Analogici Clear
        iIdx += 1
        stConfig(iIdx).AddrM = 34
        stConfig(iIdx).AddrC = 255
        stConfig(iIdx).EnbMsk = 524288
        stConfig(iIdx).AddrCe = 51

        'Etichetta Analogici Cold
        iIdx += 1
        stConfig(iIdx).AddrM = 35
        stConfig(iIdx).AddrC = 255
        stConfig(iIdx).EnbMsk = 67108864
        stConfig(iIdx).AddrCe = 52

        'Etichetta Analogici Desorb
        iIdx += 1
        stConfig(iIdx).AddrM = 36
        stConfig(iIdx).AddrC = 255
        ' The UI suffix is needed because 2147483648 is larger than Integer.MaxValue.
        stConfig(iIdx).EnbMsk = 2147483648UI
        stConfig(iIdx).AddrCe = 53

        ' This family has an EE size of 12288, against 4096 for BN and LG.
        For i = 1 To 5
            stConfig(iAdd).Enb = 255
            stConfig(iAdd).Idx = CByte(iAdd)
            stConfig(iAdd).Sigla = "AG"
            stConfig(iAdd).Type = InstrType.AG
            If i <= 4 Then
                stConfig(iAdd).SystemType = eSystemType.VM25
                stConfig(iAdd).Num = CByte(i)
                stConfig(iAdd).VisDescr = My.Resources.sAG & " " & CStr(i)
                stConfig(iAdd).Descr = "Gauge " & CStr(i)
            Else
                stConfig(iAdd).SystemType = eSystemType.VM15
                stConfig(iAdd).Num = CByte(1)
                stConfig(iAdd).VisDescr = My.Resources.sAG
                stConfig(iAdd).Descr = "Gauge "
            End If

            stConfig(iAdd).Hmi.Id = 0

            stConfig(iAdd).Ver.Valid = True
            stConfig(iAdd).Ver.Tab = 0
            stConfig(iAdd).Ver.Par = 21
            stConfig(iAdd).Ver.Npar = 4

            stConfig(iAdd).VerBoot.Valid = True
            stConfig(iAdd).VerBoot.Tab = 0
            stConfig(iAdd).VerBoot.Par = 46
            stConfig(iAdd).VerBoot.Npar = 4

            stConfig(iAdd).VerFPGA.Valid = False

            stConfig(iAdd).FWType_Valid = False

            stConfig(iAdd).EE_Size = 12288
            stConfig(iAdd).EEUpdateStatus.Valid = True
            stConfig(iAdd).EEUpdateStatus.Tab = 0
            stConfig(iAdd).EEUpdateStatus.Par = 44
            stConfig(iAdd).EEUpdateStatus.Npar = 2
            iAdd += 1
        Next i

        'Etichetta Nano Start
        iIdx = iAdd
        ' The nano family uses slots 12 to 16, again with AddrCe set and AddrC at 255.
        stConfig(iIdx).AddrM = 40
        stConfig(iIdx).AddrC = 255
        stConfig(iIdx).EnbMsk = 2048
        stConfig(iIdx).AddrCe = 64

        'Etichetta Nano Stop
        iIdx += 1
        stConfig(iIdx).AddrM = 41
        stConfig(iIdx).AddrC = 255
        stConfig(iIdx).EnbMsk = 4096
        stConfig(iIdx).AddrCe = 65

        'Etichetta Nano Clear
        iIdx += 1
        stConfig(iIdx).AddrM = 42
        stConfig(iIdx).AddrC = 255
        stConfig(iIdx).EnbMsk = 8192
        stConfig(iIdx).AddrCe = 66

        'Etichetta Nano Cold
        iIdx += 1
        stConfig(iIdx).AddrM = 43
        stConfig(iIdx).AddrC = 255
        stConfig(iIdx).EnbMsk = 16384
        stConfig(iIdx).AddrCe = 67

        'Etichetta Nano Desorb
        iIdx += 1
        stConfig(iIdx).AddrM = 44
        stConfig(iIdx).AddrC = 255
        stConfig(iIdx).EnbMsk = 32768
        stConfig(iIdx).AddrCe = 68

        ' NG and TD are the two families with an FPGA version location: parameter 8 here and
        ' parameter 4 for TD.
        For i = 1 To 5
            stConfig(iAdd).Enb = 255
            stConfig(iAdd).Idx = CByte(iAdd)
            stConfig(iAdd).Sigla = "NG"
            stConfig(iAdd).Type = InstrType.NG
            If i <= 4 Then
                stConfig(iAdd).SystemType = eSystemType.VM25
                stConfig(iAdd).Num = CByte(i)
                stConfig(iAdd).VisDescr = My.Resources.sNG & " " & CStr(i)
                stConfig(iAdd).Descr = "Gauge " & CStr(i)
            Else
                stConfig(iAdd).SystemType = eSystemType.VM15
                stConfig(iAdd).Num = CByte(1)
                stConfig(iAdd).VisDescr = My.Resources.sNG
                stConfig(iAdd).Descr = "Gauge "
            End If
            stConfig(iAdd).Hmi.Id = 0

            stConfig(iAdd).Ver.Valid = True
            stConfig(iAdd).Ver.Tab = 0
            stConfig(iAdd).Ver.Par = 21
            stConfig(iAdd).Ver.Npar = 4

            stConfig(iAdd).VerBoot.Valid = True
            stConfig(iAdd).VerBoot.Tab = 0
            stConfig(iAdd).VerBoot.Par = 46
            stConfig(iAdd).VerBoot.Npar = 4

            stConfig(iAdd).VerFPGA.Valid = True
            stConfig(iAdd).VerFPGA.Tab = 0
            stConfig(iAdd).VerFPGA.Par = 8
            stConfig(iAdd).VerFPGA.Npar = 2

            stConfig(iAdd).FWType_Valid = False

            stConfig(iAdd).EE_Size = 29932
            stConfig(iAdd).EEUpdateStatus.Valid = True
            stConfig(iAdd).EEUpdateStatus.Tab = 0
            stConfig(iAdd).EEUpdateStatus.Par = 44
            stConfig(iAdd).EEUpdateStatus.Npar = 2
            iAdd += 1
        Next i

        'Etichetta Termocoppia start
        iIdx = iAdd
        ' The TD family uses slots 17 to 21.
        stConfig(iIdx).AddrM = 56
        stConfig(iIdx).AddrC = 144
        stConfig(iIdx).EnbMsk = 64

        'Etichetta Termocoppia Stop
        iIdx += 1
        stConfig(iIdx).AddrM = 57
        stConfig(iIdx).AddrC = 160
        stConfig(iIdx).EnbMsk = 128

        'Etichetta Termocoppia Clear
        iIdx += 1
        stConfig(iIdx).AddrM = 58
        stConfig(iIdx).AddrC = 184
        stConfig(iIdx).EnbMsk = 256

        'Etichetta Termocoppia Cold
        iIdx += 1
        stConfig(iIdx).AddrM = 59
        stConfig(iIdx).AddrC = 200
        stConfig(iIdx).EnbMsk = 512

        'Etichetta Termocoppia Desorb
        iIdx += 1
        stConfig(iIdx).AddrM = 60
        stConfig(iIdx).AddrC = 88
        stConfig(iIdx).EnbMsk = 262144

        ' TD reads its boot version and update status from parameters 230 and 228 instead of 46
        ' and 44.
        For i = 1 To 5
            stConfig(iAdd).Enb = 255
            stConfig(iAdd).Idx = CByte(iAdd)
            stConfig(iAdd).Sigla = "TD"
            stConfig(iAdd).Type = InstrType.TD
            If i <= 4 Then
                stConfig(iAdd).SystemType = eSystemType.VM25
                stConfig(iAdd).Num = CByte(i)
                stConfig(iAdd).VisDescr = My.Resources.sTD & " " & CStr(i)
                stConfig(iAdd).Descr = My.Resources.sTD & " " & CStr(i)
            Else
                stConfig(iAdd).SystemType = eSystemType.VM15
                stConfig(iAdd).Num = CByte(1)
                stConfig(iAdd).VisDescr = My.Resources.sTD
                stConfig(iAdd).Descr = My.Resources.sTD
            End If
            stConfig(iAdd).Hmi.Id = 0

            stConfig(iAdd).Ver.Valid = True
            stConfig(iAdd).Ver.Tab = 0
            stConfig(iAdd).Ver.Par = 0
            stConfig(iAdd).Ver.Npar = 4

            stConfig(iAdd).VerBoot.Valid = True
            stConfig(iAdd).VerBoot.Tab = 0
            stConfig(iAdd).VerBoot.Par = 230
            stConfig(iAdd).VerBoot.Npar = 4

            stConfig(iAdd).VerFPGA.Valid = True
            stConfig(iAdd).VerFPGA.Tab = 0
            stConfig(iAdd).VerFPGA.Par = 4
            stConfig(iAdd).VerFPGA.Npar = 2

            stConfig(iAdd).FWType_Valid = False

            stConfig(iAdd).EE_Size = 8192
            stConfig(iAdd).EEUpdateStatus.Valid = True
            stConfig(iAdd).EEUpdateStatus.Tab = 0
            stConfig(iAdd).EEUpdateStatus.Par = 228
            stConfig(iAdd).EEUpdateStatus.Npar = 2
            iAdd += 1
        Next i
        'Etichetta Miniconvectron Start
        iIdx = iAdd
        ' The MN family uses slots 22 to 26, the last ones used; iAdd is 27 after this loop.
        stConfig(iIdx).AddrM = 113
        stConfig(iIdx).AddrC = 208
        stConfig(iIdx).EnbMsk = 134217728

        'Etichetta Miniconvectron Stop
        iIdx += 1
        stConfig(iIdx).AddrM = 114
        stConfig(iIdx).AddrC = 224
        stConfig(iIdx).EnbMsk = 268435456

        'Etichetta Mini Clear
        iIdx += 1
        stConfig(iIdx).AddrM = 115
        stConfig(iIdx).AddrC = 120
        stConfig(iIdx).EnbMsk = 536870912

        'Etichetta Mini Cold
        iIdx += 1
        stConfig(iIdx).AddrM = 116
        stConfig(iIdx).AddrC = 176
        stConfig(iIdx).EnbMsk = 1073741824

        'Etichetta Mini Desorb
        iIdx += 1
        stConfig(iIdx).AddrM = 117
        stConfig(iIdx).AddrC = 64
        stConfig(iIdx).EnbMsk = 131072

        ' MN uses parameters 6, 12 and 10 for its version, boot version and update status, and an
        ' EE size of 256.
        For i = 1 To 5
            stConfig(iAdd).Enb = 255
            stConfig(iAdd).Idx = CByte(iAdd)
            stConfig(iAdd).Sigla = "MN"
            stConfig(iAdd).Type = InstrType.MN
            If i <= 4 Then
                stConfig(iAdd).SystemType = eSystemType.VM25
                stConfig(iAdd).Num = CByte(i)
                stConfig(iAdd).VisDescr = My.Resources.sMN & " " & CStr(i)
                stConfig(iAdd).Descr = My.Resources.sMN & " " & CStr(i)
            Else
                stConfig(iAdd).SystemType = eSystemType.VM15
                stConfig(iAdd).Num = CByte(1)
                stConfig(iAdd).VisDescr = My.Resources.sMN
                stConfig(iAdd).Descr = My.Resources.sMN
            End If

            stConfig(iAdd).Hmi.Id = 0

            stConfig(iAdd).Ver.Valid = True
            stConfig(iAdd).Ver.Tab = 0
            stConfig(iAdd).Ver.Par = 6
            stConfig(iAdd).Ver.Npar = 4

            stConfig(iAdd).VerBoot.Valid = True
            stConfig(iAdd).VerBoot.Tab = 0
            stConfig(iAdd).VerBoot.Par = 12
            stConfig(iAdd).VerBoot.Npar = 4

            stConfig(iAdd).VerFPGA.Valid = False

            stConfig(iAdd).FWType_Valid = False

            stConfig(iAdd).EE_Size = 256
            stConfig(iAdd).EEUpdateStatus.Valid = True
            stConfig(iAdd).EEUpdateStatus.Tab = 0
            stConfig(iAdd).EEUpdateStatus.Par = 10
            stConfig(iAdd).EEUpdateStatus.Npar = 2
            iAdd += 1
        Next i

        ' The list is already new and empty at this point.
        m_Strums.Clear()
        ' Only slots 0 to iAdd-1, here 0 to 26, become instruments; the other 74 table slots are
        ' not used. Each instrument gets the data event handlers so its progress reaches
        ' OnInstrumentsEvent.
        For iIdx = 0 To iAdd - 1
            ltmp = New Instrument(m_VmSys, stConfig(iIdx))
            AddHandler ltmp.StartBackupData, AddressOf onStartBackupData
            AddHandler ltmp.StopBackupData, AddressOf onStopBackupData
            AddHandler ltmp.StartRestoreData, AddressOf onStartRestoreData
            AddHandler ltmp.StopRestoreData, AddressOf onStopRestoreData
            AddHandler ltmp.StartVerifyData, AddressOf onStartVerifyData
            AddHandler ltmp.StopVerifyData, AddressOf onStopVerifyData
            AddHandler ltmp.ProgressReadWriteData, AddressOf onProgressReadWriteData

            m_Strums.Add(ltmp)

            LogEvent(String.Format("Config {0} Instrument {1} - [{2}]", ltmp.Sigla, ltmp.Description, ltmp.SystemType.ToString), EventLogEntryType.Information)
        Next
    End Sub

    ''' <summary>
    ''' Each handler below re-raises one Instrument event as OnInstrumentsEvent, with the matching
    ''' eInstrEvt and the original argument as payload.
    ''' </summary>
    Private Sub onStartBackupData(sender As Object, MemLength As Int32)
        RaiseEvent OnInstrumentsEvent(sender, eInstrEvt.DevStartBackup, MemLength)
    End Sub
    Private Sub onStopBackupData(sender As Object, Errors As eBck_Result)
        RaiseEvent OnInstrumentsEvent(sender, eInstrEvt.DevStopBackup, Errors)
    End Sub
    Private Sub onStartVerifyData(sender As Object, MemLength As Int32)
        RaiseEvent OnInstrumentsEvent(sender, eInstrEvt.DevStartVerify, MemLength)
    End Sub
    Private Sub onStopVerifyData(sender As Object, Errors As eBck_Result)
        RaiseEvent OnInstrumentsEvent(sender, eInstrEvt.DevStopVerify, Errors)
    End Sub
    Private Sub onStopRestoreData(sender As Object, Errors As eBck_Result)
        RaiseEvent OnInstrumentsEvent(sender, eInstrEvt.DevStopRestore, Errors)
    End Sub
    Private Sub onStartRestoreData(sender As Object, Errors As eBck_Result)
        RaiseEvent OnInstrumentsEvent(sender, eInstrEvt.DevStartRestore, Errors)
    End Sub
    Private Sub onProgressReadWriteData(sender As Object, e As EventProgressArgs)
        RaiseEvent OnInstrumentsEvent(sender, eInstrEvt.DevProgressReadWrite, e)
    End Sub

    ''' <summary>
    ''' Probes each non-client catalogue entry of one system type and collects the ones that respond
    ''' in m_Devices; UnKnown is treated as VM25. The loop stops early on ReqAbort, a lost
    ''' connection, or a Cancel set by an OnGlobalError handler. Polling restarts only if the
    ''' connection is still up. DevScanFinished is raised after the Try block, so listeners also get
    ''' it after a caught exception.
    ''' </summary>
    Public Sub Scan(ByVal System As eSystemType)
        Dim eAck As eBck_Result
        Dim cDev As Instrument = Nothing
        Try
            If System = eSystemType.UnKnown Then
                System = eSystemType.VM25
            End If

            RaiseEvent OnInstrumentsEvent(Nothing, eInstrEvt.DevScanStarted, eBck_Result.OK)
            For Each cTmp As Instrument In m_Strums
                ' Clients are skipped here; they are found through ClientCfg instead.
                If Not cTmp.IsClient And cTmp.SystemType = System Then
                    If ReqAbort OrElse Not m_VmSys.IsConnected Then
                        Exit For
                    End If
                    cDev = cTmp

                    AddHandler cDev.onChangeDisplayInfo, AddressOf ChangeDisplayInfoDevice

                    RaiseEvent OnInstrumentsEvent(cDev, eInstrEvt.DevScanning, "")
                    ' The enable mask set in CreateCollection selects which device the system
                    ' probes.
                    eAck = m_VmSys.DeviceScan(cDev.EnableMask)
                    Select Case eAck
                        Case eBck_Result.OK
                            LogEvent(String.Format("Device Found: {0}", cDev.Description), EventLogEntryType.Information)

                            ' A device that answers the probe is added only if Connect leaves
                            ' GetLastError at OK; otherwise DevError is raised with the
                            ' search-context message.
                            cDev.Connect()

                            eAck = cDev.GetLastError
                            If eAck <> eBck_Result.OK Then
                                RaiseEvent OnInstrumentsEvent(cDev, eInstrEvt.DevError, GetErrMsg(eAck, eContext.search))
                            Else
                                RaiseEvent OnInstrumentsEvent(cDev, eInstrEvt.DevFound, "")
                                m_Devices.Add(cDev)
                            End If
                        Case eBck_Result.DevNotFound
                            RaiseEvent OnInstrumentsEvent(cDev, eInstrEvt.DevNotFound, "")
                        Case eBck_Result.AckUnplug, eBck_Result.AckService, eBck_Result.AckErr485
                            ' bCancel is passed ByRef to the handler; setting it to True ends the
                            ' scan of the remaining devices.
                            Dim bCancel As Boolean = False
                            RaiseEvent OnGlobalError(cDev, eAck, bCancel)
                            If bCancel Then
                                Exit For
                            End If
                        Case Else
                            RaiseEvent OnInstrumentsEvent(cDev, eInstrEvt.DevError, GetErrMsg(eAck, eContext.search))
                    End Select
                End If
            Next
            If m_VmSys.IsConnected Then
                m_VmSys.StartPolling(0, False, True)
            End If
        Catch ex As Exception
            ' An exception is reported against the device being probed; if no device had been
            ' reached yet, no error event is raised.
            If Not cDev Is Nothing Then
                RaiseEvent OnInstrumentsEvent(cDev, eInstrEvt.DevError, GetErrMsg(eBck_Result.eBck_R_Ukw, eContext.search))
            End If
        End Try
        RaiseEvent OnInstrumentsEvent(Nothing, eInstrEvt.DevScanFinished, eBck_Result.OK)

    End Sub

    ''' <summary>
    ''' carica un file Back in alfa
    ''' </summary>
    ''' <param name="sPath">path del file</param>
    ''' <remarks></remarks>
    Private Function LoadFile(sPath As String) As ePFM_Result
        ' Reads a backup file into m_FilS and the header and footer fields. It returns PFM_OK,
        ' PFM_ERRVER for a VM15 file on another system, or PFM_ERFILE for any exception. Client
        ' records become new client instruments, while other records are paired with devices of
        ' the same type from Devices. The result therefore depends on what Devices returns at the
        ' time of the call.
        Dim stConfig As stc_strm
        Dim bBck() As Byte = {}
        Dim uEn As New System.Text.UTF8Encoding
        Dim i As Integer
        Dim j As Integer
        Dim cDev As Instrument
        Dim cTmp As Instrument
        Dim RestoreDevice As Instrument
        Dim eTyp As InstrType
        Dim bNum As Byte
        Dim iSwRev As UInt16
        Dim iSwVer As UInt16
        Dim sKey As String
        Dim sVers As String
        Dim sEEVer As String
        Dim lLen As UInteger
        Dim bPrg() As Byte = {}
        Dim eAck As ePFM_Result = ePFM_Result.PFM_ERFILE

        ' The previous file's instruments are discarded before the file is opened, so a failed
        ' load leaves m_FilS empty or partly filled.
        m_FilS = New SortedList(Of String, Instrument)
        Try
            m_FS = New System.IO.FileStream(sPath, IO.FileMode.Open, IO.FileAccess.Read)
            eAck = ePFM_Result.PFM_OK
            ReDim bBck(BCK_FIL_HD_LEN - 1)
            m_FS.Read(bBck, 0, BCK_FIL_HD_LEN)
            m_Hd.PrgVer = BitConverter.ToUInt16(bBck, 0)
            m_Hd.PrgID = uEn.GetString(bBck, 2, 12)
            m_Hd.nStrm = BitConverter.ToUInt16(bBck, 14)

            ' Rejects a VM15-format file when the selected system is not VM15: with VM25 selected,
            ' PrgVer 15 differs from BS_BCK_VER 110. On a VM15 system BS_BCK_VER is 15, so the
            ' file passes.
            If m_Hd.PrgVer = 15 And Not SystemTypeSelected = eSystemType.VM15 And Not m_Hd.PrgVer = BS_BCK_VER Then
                eAck = ePFM_Result.PFM_ERRVER
                LogEvent(String.Format("Incompatible File Version: {0}", sPath), EventLogEntryType.Information)
            Else
                Select Case m_Hd.PrgVer
                    ' The oldest layout has no footer, so default footer values are used and
                    ' reading jumps straight to the records. The stream is already at offset 16
                    ' after the header read, so no seek is needed.
                    Case BS_BCK_VER_100
                        m_Ft.ServiceVer = 0
                        m_Ft.ServiceBuild = 0
                        m_Ft.ServiceRevision = 0
                        m_Ft.ServiceDescription = "VM25 Service v1x.x"
                        GoTo ExecuteStream
                End Select


                ' The footer is the last 42 bytes: three 4-byte numbers for service version, build
                ' and revision, each read by its low 2 bytes, followed by a 30-byte description,
                ' matching what SaveFile writes.
                Dim sz = 42
                ReDim bBck(sz - 1)
                m_FS.Seek(m_FS.Length - sz, IO.SeekOrigin.Begin)
                m_FS.Read(bBck, 0, sz)

                m_Ft.ServiceVer = BitConverter.ToUInt16(bBck, 0)
                ' Footer values are used only when the version is below 65535 and either above 110
                ' or exactly 15; otherwise the footer is reset and labelled unknown.
                If m_Ft.ServiceVer < UInt16.MaxValue AndAlso
                    (m_Ft.ServiceVer > 110 Or m_Ft.ServiceVer = 15) Then
                    m_Ft.ServiceBuild = BitConverter.ToUInt16(bBck, 4)
                    m_Ft.ServiceRevision = BitConverter.ToUInt16(bBck, 8)
                    m_Ft.ServiceDescription = uEn.GetString(bBck, 12, 30)
                Else
                    m_Ft.ServiceVer = 0
                    m_Ft.ServiceBuild = 0
                    m_Ft.ServiceRevision = 0
                    m_Ft.ServiceDescription = "VM25 Service Unknown"
                End If
                LogEvent(String.Format("Backup Executed by {0}", m_Ft.ServiceDescription), EventLogEntryType.Information)
                ' Returns to just after the header, since the footer read left the stream at the
                ' end of the file.
                m_FS.Seek(BCK_FIL_HD_LEN, IO.SeekOrigin.Begin)

ExecuteStream:
                j = 0

                ' Each record is a 34-byte header followed by lLen bytes of memory image. The
                ' header holds the key at 0-15, type at 18, number at 21, revision at 22, version
                ' at 24, the EE version number and letter at 26 and 27, and the length at 30.
                For i = 0 To m_Hd.nStrm - 1
                    ReDim bBck(BCK_FIL_HDFIL_LEN - 1)
                    m_FS.Read(bBck, 0, BCK_FIL_HDFIL_LEN)
                    sKey = uEn.GetString(bBck, 0, 16)
                    eTyp = BitConverter.ToUInt16(bBck, 18)
                    bNum = bBck(21)
                    iSwRev = BitConverter.ToUInt16(bBck, 22)
                    iSwVer = BitConverter.ToUInt16(bBck, 24)
                    lLen = BitConverter.ToUInt32(bBck, 30)
                    ' A length greater than the bytes left throws EndOfStreamException, which the
                    ' Catch turns into PFM_ERFILE.
                    If lLen > m_FS.Length - m_FS.Position Then
                        Throw New System.IO.EndOfStreamException(String.Format("Record length {0} exceeds file size: {1}", lLen, sPath))
                    End If
                    ' Same EE version format as in GetScadaClient: the letter from byte 27, a
                    ' dash, and the number from byte 26.
                    sEEVer = (Chr(bBck(27))) & "-" & bBck(26).ToString
                    sVers = GetFmtVersion(iSwVer, iSwRev)
                    ' A zero length gives an empty buffer, since ReDim to an upper bound of -1
                    ' creates an empty array.
                    ReDim bPrg(lLen - 1)
                    m_FS.Read(bPrg, 0, lLen)
                    ' Client records are rebuilt from the file alone, with the same client layout
                    ' as GetScadaClient. PC numbers from 252 up get the OCX text and lower numbers
                    ' the HMI text.
                    If eTyp = InstrType.PA Or eTyp = InstrType.PC Or eTyp = InstrType.VL Then

                        stConfig.Enb = 255
                        stConfig.Idx = CByte(j)
                        stConfig.Num = bNum
                        stConfig.EE_Size = lLen
                        stConfig.AddrM = 0
                        stConfig.AddrC = 0
                        stConfig.EnbMsk = 0

                        stConfig.Hmi.Id = bNum

                        stConfig.Ver.Tab = 1
                        stConfig.Ver.Par = 0
                        stConfig.Ver.Npar = 4
                        stConfig.Type = eTyp
                        If eTyp = InstrType.PA Then
                            stConfig.VisDescr = String.Format(My.Resources.sPAN, bNum)
                            stConfig.Descr = String.Format(My.Resources.sPAN, bNum)
                            stConfig.Sigla = "PA"
                        ElseIf eTyp = InstrType.VL Then
                            stConfig.VisDescr = String.Format(My.Resources.sVMLink, bNum)
                            stConfig.Descr = String.Format(My.Resources.sVMLink, bNum)
                            stConfig.Sigla = "VL"
                        Else
                            If bNum >= 252 Then
                                stConfig.VisDescr = String.Format(My.Resources.sOCX, bNum)
                                stConfig.Descr = String.Format(My.Resources.sOCX, bNum)
                                stConfig.Sigla = "PC"
                            Else
                                stConfig.VisDescr = String.Format(My.Resources.sHMI, bNum)
                                stConfig.Descr = String.Format(My.Resources.sHMI, bNum)
                                stConfig.Sigla = "PC"
                            End If
                        End If
                        ' File clients take the connected system's type, because the record has no
                        ' system-type field.
                        stConfig.SystemType = m_VmSys.SystemType
                        j += 1
                        cDev = New Instrument(m_VmSys, stConfig)
                        cDev.Version(False) = sVers
                        cDev.EEVersion(False) = sEEVer
                        cDev.Bck_FilBuffer = bPrg
                        ' Only the first record with a given key is kept; later ones are logged as
                        ' duplicates.
                        If Not m_FilS.ContainsKey(cDev.Key) Then
                            m_FilS.Add(cDev.Key, cDev)
                        Else
                            LogEvent(String.Format("Duplicate instrument {0} - {1} System", cDev.Key, cDev.SystemType), EventLogEntryType.Warning)
                        End If
                    Else
                        ' First pass: a device of the same type and number supplies addresses,
                        ' mask, descriptions and version location, while the file supplies the
                        ' versions and image. Only the first match is used.
                        For Each cTmp In Devices(m_VmSys.SystemType).ToArray
                            If cTmp.Type = eTyp And cTmp.Num = bNum Then
                                stConfig.Enb = 255
                                stConfig.Idx = CByte(j)
                                stConfig.Num = CByte(cTmp.Num)
                                stConfig.EE_Size = cTmp.EE_Size
                                stConfig.AddrM = cTmp.Address
                                stConfig.AddrC = cTmp.CNAddress
                                stConfig.EnbMsk = cTmp.EnableMask
                                stConfig.Descr = cTmp.Description
                                stConfig.Sigla = cTmp.Sigla
                                stConfig.Type = cTmp.Type
                                stConfig.VisDescr = cTmp.VisDescr
                                stConfig.Hmi.Id = 0

                                stConfig.Ver = cTmp.VerPar
                                ' Non-client file instruments are also given the connected
                                ' system's type, whatever type the matched device has.
                                stConfig.SystemType = m_VmSys.SystemType

                                j += 1
                                cDev = New Instrument(m_VmSys, stConfig)

                                cDev.Version(False) = sVers
                                cDev.EEVersion(False) = sEEVer
                                cDev.Bck_FilBuffer = bPrg
                                If Not m_FilS.ContainsKey(cDev.Key) Then
                                    m_FilS.Add(cDev.Key, cDev)
                                End If
                                Exit For
                            End If
                        Next cTmp

                        ' Aggiunge gli strumenti di tipo NN (nn in funzione del file)
                        For Each cTmp In Devices(m_VmSys.SystemType).ToArray
                            If cTmp.Type = eTyp Then
                                stConfig.Enb = 255
                                stConfig.Idx = CByte(j)
                                stConfig.Num = bNum
                                stConfig.EE_Size = lLen
                                stConfig.AddrM = cTmp.Address
                                stConfig.AddrC = cTmp.CNAddress
                                stConfig.EnbMsk = cTmp.EnableMask
                                stConfig.Descr = cTmp.Description
                                stConfig.Sigla = cTmp.Sigla
                                stConfig.Type = cTmp.Type
                                stConfig.VisDescr = cTmp.VisDescr
                                stConfig.Hmi.Id = 0
                                stConfig.Ver = cTmp.VerPar
                                stConfig.SystemType = m_VmSys.SystemType
                                cDev = New Instrument(m_VmSys, stConfig)
                                cDev.Version(False) = sVers
                                cDev.EEVersion(False) = sEEVer
                                cDev.Bck_FilBuffer = bPrg
                                ' Aggiunge gli strumenti da file con indirizzo del disp connesso
                                stConfig.Enb = 255
                                stConfig.Idx = CByte(j)
                                stConfig.Num = CByte(cTmp.Num)
                                stConfig.EE_Size = cTmp.EE_Size
                                stConfig.AddrM = cTmp.Address
                                stConfig.AddrC = cTmp.CNAddress
                                stConfig.EnbMsk = cTmp.EnableMask
                                stConfig.Descr = cTmp.Description
                                stConfig.Sigla = cTmp.Sigla
                                stConfig.Type = cTmp.Type
                                stConfig.VisDescr = cTmp.VisDescr
                                stConfig.Hmi.Id = 0

                                stConfig.Ver = cTmp.VerPar
                                stConfig.SystemType = m_VmSys.SystemType
                                j += 1
                                RestoreDevice = New Instrument(m_VmSys, stConfig)
                                RestoreDevice.Version(False) = sVers
                                RestoreDevice.EEVersion(False) = sEEVer
                                RestoreDevice.Bck_FilBuffer = bPrg
                                If Not m_FilS.ContainsKey(RestoreDevice.Key) Then

                                    If Not m_FilS.ContainsKey(cDev.Key) Then
                                        m_FilS.Add(cDev.Key, cDev)
                                    End If
                                End If
                                Exit For
                            End If
                        Next cTmp

                    End If
                Next i
                LogEvent(String.Format("File Opened: {0}", sPath), EventLogEntryType.Information)
            End If

        Catch ex As Exception
            eAck = ePFM_Result.PFM_ERFILE
            ' Exceptions are logged only when running as a service; the caller sees only
            ' PFM_ERFILE.
            If m_VmSys.IsService Then
                LogEvent(ex)
            End If
        Finally
            ' Closes the stream on every path, including the PFM_ERRVER one.
            If Not m_FS Is Nothing Then
                m_FS.Close()
                m_FS.Dispose()
            End If
        End Try
        Return eAck
    End Function
    ''' <summary>
    ''' Turns a restore result code into a message prefixed with the instrument key.
    ''' BCK_ERR_WNPREVER and BCK_ERR_BADUVER are warnings: for a supervisor they open an OK/Cancel
    ''' box, and OK adds BCK_MSK_FORCE to m_RstMode and returns True so the caller retries with
    ''' force. Every other case raises DevFilError and returns False; a supervisor who cancels gets
    ''' the event with an empty message.
    ''' </summary>
    Private Function CheckRestoreErrorCode(ByVal ResultCode As modGenerale.eRestoreErrorCode, cDev As Instrument) As Boolean
        Dim ltmp As Boolean = False
        Dim strMsg As String = ""
        Dim IsWarning As Boolean = False
        Select Case ResultCode
            Case modGenerale.eRestoreErrorCode.BCK_ERR_BADID : strMsg = My.Resources.sErrorUnknownEepromId
            Case modGenerale.eRestoreErrorCode.BCK_ERR_BADVER : strMsg = My.Resources.sErrorUnknownEepromVer
            Case modGenerale.eRestoreErrorCode.BCK_ERR_BADSIZE : strMsg = My.Resources.sErrorUnknownEepromSize
            Case modGenerale.eRestoreErrorCode.BCK_ERR_NOMATCHID : strMsg = My.Resources.sErrorIdNotMatch
            Case modGenerale.eRestoreErrorCode.BCK_ERR_WNPREVER
                strMsg = My.Resources.sWarningProceedRestoringOlderVersion
                IsWarning = True
            Case modGenerale.eRestoreErrorCode.BCK_ERR_BADRESTVER : strMsg = My.Resources.sErrorWrongVersionDstSrc
            Case modGenerale.eRestoreErrorCode.BCK_ERR_BADUVER
                strMsg = My.Resources.sErrorWrongVersionUserLevel
                IsWarning = True

            Case modGenerale.eRestoreErrorCode.BCK_ERR_NOFULL
                strMsg = My.Resources.sWarningSelectFullRestore
            ' Unknown codes reuse the unknown-EEPROM-version text.
            Case Else : strMsg = My.Resources.sErrorUnknownEepromVer
        End Select
        strMsg = cDev.Key & " - " & strMsg
        ' Warnings reach a non-supervisor as plain DevFilError events with the message, with no
        ' chance to force.
        If IsSupervisor And IsWarning Then
            If MsgBox(strMsg, MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
                m_RstMode = (m_RstMode Or BCK_MSK_FORCE)
                Return True
            Else
                RaiseEvent OnInstrumentsEvent(cDev, eInstrEvt.DevFilError, "")
            End If
        Else
            RaiseEvent OnInstrumentsEvent(cDev, eInstrEvt.DevFilError, strMsg)

        End If
        Return ltmp
    End Function
    ''' <summary>
    ''' Fills cSel.Bck_RstBuffer with the data to restore from the file instrument cBck and returns
    ''' True on success. HMI and OCX clients take the file image directly, after EE id and version
    ''' checks. Other instruments of the same type send the device's current image, the file image
    ''' and m_RstMode to BckDll_GetRestoreData and keep its merged result. m_RstMode must be set
    ''' first, as RestoreSelection does.
    ''' </summary>
    Friend Function MergeBckFile(sPath As String, cSel As Instrument, cBck As Instrument) As Boolean
        Dim iRet As Short
        Dim stDat_Hd As modGenerale.stc_dll_hd
        Dim stEE_Hd As modGenerale.stc_dll_hd
        Dim iEEPrgBcksize As UInt16 = 0
        Dim pBuff As IntPtr
        Dim pBuffTmp As IntPtr
        Dim bReportOK As Boolean = False
        Dim bResultRetry As Boolean = False
        Dim bError As Boolean = True
        ' The mask is logged in binary, padded to 16 digits: 5 becomes 0000000000000101.
        Dim sMask As String = Convert.ToString(m_RstMode, 2)
        sMask = sMask.PadLeft(16, "0"c)
        LogEvent(String.Format("Restore With Options: {0} ({1})", sMask, m_RstMode), EventLogEntryType.Information)
        If cBck.Rst_Valid Then
            If (cBck.IsClient AndAlso (cBck.ClientType = eClientType.HMI Or cBck.ClientType = eClientType.OCX)) Then
                ' Starts True, so matching EE ids and versions go straight to the copy.
                bResultRetry = True
                ' The EE version text is read as letter, dash, number: the first character is the
                ' id and the text from index 2 is the version. A-3 against B-3 fails the id check,
                ' and A-3 against A-4 fails the version check.
                If Not cSel(False).StartsWith(cBck(False).Substring(0, 1)) Then
                    LogEvent(String.Format("Restore HMI {0} Error: [{3}] ,Size Old: {1}, Size New: {2}", cSel.IdClient, cSel.EE_Size, cBck.EE_Size, modGenerale.eRestoreErrorCode.BCK_ERR_NOMATCHID), EventLogEntryType.Information)
                    bResultRetry = CheckRestoreErrorCode(modGenerale.eRestoreErrorCode.BCK_ERR_NOMATCHID, cBck)
                ElseIf Not cSel(False).Substring(2) = cBck(False).Substring(2) Then
                    LogEvent(String.Format("Restore HMI {0} Error: [{3}] ,Size Old: {1}, Size New: {2}", cSel.IdClient, cSel.EE_Size, cBck.EE_Size, modGenerale.eRestoreErrorCode.BCK_ERR_BADVER), EventLogEntryType.Information)
                    bResultRetry = CheckRestoreErrorCode(modGenerale.eRestoreErrorCode.BCK_ERR_BADVER, cBck)

                End If
                If bResultRetry Then
                    LogEvent(String.Format("Restore HMI {0} Size Old: {1}, Size New: {2}", cSel.IdClient, cSel.EE_Size, cBck.EE_Size), EventLogEntryType.Information)
                    LogEvent(String.Format("Restore Version EEProm {0}", cBck(False)), EventLogEntryType.Information)
                    ' The restore buffer is sized to the file instrument's EE size, so the file
                    ' buffer must hold at least that many bytes for Array.Copy.
                    ReDim Preserve cSel.Bck_RstBuffer(cBck.EE_Size - 1)
                    Array.Copy(cBck.Bck_FilBuffer, cSel.Bck_RstBuffer, cBck.EE_Size)

                    RaiseEvent OnInstrumentsEvent(cSel, eInstrEvt.DevFilMerge, "")
                    bError = False
                Else
                    bError = True
                End If
            ElseIf cSel.Type = cBck.Type Then
                stDat_Hd = New modGenerale.stc_dll_hd
                stEE_Hd = New modGenerale.stc_dll_hd
                LogEvent(String.Format("Restore Instrument {0}-{1} with EEprom Version {2}", cSel.Description, cSel.Num, cSel(False)), EventLogEntryType.Information)

                ' Versions above 0x7FFF are stored as the low byte of their negative: 0xFFFE gives
                ' 2. At or below 0x7FFF, the low byte of the version.
                If cSel.SwVer > &H7FFFUS Then
                    stDat_Hd.SwVer = CByte(-cSel.SwVer And &HFF)
                Else
                    stDat_Hd.SwVer = CByte(cSel.SwVer And &HFF)
                End If

                ' EEid is the character code of the version letter and EEver the number after the
                ' dash: A-3 gives 65 and 3.
                stDat_Hd.EEid = Asc(Mid(cSel(False), 1, 1))
                stDat_Hd.EEver = CByte(Val(Mid(cSel(False), 3, cSel(False).Length - 2)))
                ' The working size comes from GetEEPromSize, using the type, the byte-sized
                ' version, the EE version and the default size; both unmanaged buffers use this
                ' size.
                iEEPrgBcksize = modGenerale.GetEEPromSize(cSel.Type, stDat_Hd.SwVer, cSel(False), cSel.EE_SizeDefault)
                pBuff = Runtime.InteropServices.Marshal.AllocCoTaskMem(iEEPrgBcksize)
                stDat_Hd.DataLen = iEEPrgBcksize
                ' The device's own image must cover the working size; otherwise BCK_ERR_BADSIZE is
                ' reported, the buffer is freed, and the merge is skipped.
                If cSel.Bck_BckBuffer.Length < stDat_Hd.DataLen Then
                    LogEvent(String.Format("Device {0} {1} Memory is too less [{2}]/[{3}]", cSel.VisDescr, cSel.Num, cSel.Bck_BckBuffer.Length, stDat_Hd.DataLen), EventLogEntryType.Error)
                    CheckRestoreErrorCode(modGenerale.eRestoreErrorCode.BCK_ERR_BADSIZE, cSel)
                    Runtime.InteropServices.Marshal.FreeCoTaskMem(pBuff)
                    bError = True
                Else
                    Runtime.InteropServices.Marshal.Copy(cSel.Bck_BckBuffer, 0, pBuff, stDat_Hd.DataLen)
                    bError = False
                End If
                If Not bError Then
                    Try
                        stDat_Hd.pEE = pBuff
                        stEE_Hd.SwVer = CByte(cBck.SwVer And &HFF)
                        stEE_Hd.EEid = Asc(Mid(cBck(False), 1, 1))
                        stEE_Hd.EEver = CByte(Val(Mid(cBck(False), 3, cBck(False).Length - 2)))

                        ' Copies are clamped to the working size, so a longer managed buffer
                        ' cannot write past the unmanaged one. A shorter file image leaves the
                        ' rest of pBuffTmp uninitialized, as AllocCoTaskMem does not clear memory.
                        pBuffTmp = Runtime.InteropServices.Marshal.AllocCoTaskMem(iEEPrgBcksize)
                        Runtime.InteropServices.Marshal.Copy(cSel.Bck_BckBuffer, 0, pBuff, Math.Min(cSel.Bck_BckBuffer.Length, stDat_Hd.DataLen))
                        Runtime.InteropServices.Marshal.Copy(cBck.Bck_FilBuffer, 0, pBuffTmp, Math.Min(cBck.Bck_FilBuffer.Length, stDat_Hd.DataLen))
                        stEE_Hd.pEE = pBuffTmp
                        stEE_Hd.DataLen = stDat_Hd.DataLen
                        ' Repeats the merge while CheckRestoreErrorCode returns True. That happens
                        ' only after a supervisor accepts a warning and BCK_MSK_FORCE has been
                        ' added to m_RstMode; any other failure ends the loop.
                        Do
                            bResultRetry = False
                            iRet = modGenerale.BckDll_GetRestoreData(CUShort(cBck.Type), m_RstMode, stDat_Hd, stEE_Hd) '0 = nessun errore 1= errore cEE 2= dev diversa da cOLD

                            ' Listeners are told of the merge before the result is copied out of
                            ' unmanaged memory.
                            If iRet = 0 Then
                                RaiseEvent OnInstrumentsEvent(cSel, eInstrEvt.DevFilMerge, "")
                                bReportOK = True
                                bError = False
                            Else
                                bResultRetry = CheckRestoreErrorCode(iRet, cBck)
                            End If
                        Loop While bResultRetry

                        ' On success the merged image in stDat_Hd.pEE becomes the restore data:
                        ' the full working size for PC instruments, otherwise the smaller of
                        ' EE_Size and the working size. For example, EE_Size 12288 with a working
                        ' size of 8192 copies 8192 bytes. cSel and cBck then share one array.
                        If bReportOK Then
                            ' Patch da cambiare a FW Integrati
                            If cBck.Type = InstrType.PC Then

                                ReDim cBck.Bck_RstBuffer(stDat_Hd.DataLen - 1)
                                Runtime.InteropServices.Marshal.Copy(stDat_Hd.pEE, cBck.Bck_RstBuffer, 0, stDat_Hd.DataLen)
                                cSel.Bck_RstBuffer = cBck.Bck_RstBuffer
                            Else
                                Dim sz As Integer = CInt(IIf(cBck.EE_Size > stDat_Hd.DataLen, stDat_Hd.DataLen, cBck.EE_Size))
                                ReDim cBck.Bck_RstBuffer(sz - 1)
                                Runtime.InteropServices.Marshal.Copy(stDat_Hd.pEE, cBck.Bck_RstBuffer, 0, sz)

                                cSel.Bck_RstBuffer = cBck.Bck_RstBuffer
                            End If
                            bError = False
                        Else
                            ' oss. 03/02/2015 Modificata documentazione DllHerc
                            ' ripristino disabilitato se Update disabilitato (cRst.Iwb 1=ok 0=no), quindi EencDec non effettua piu' il copy
                            cBck.Bck_RstBuffer = cBck.Bck_RstBuffer
                            ' After a failed merge, the restore buffer falls back to the file
                            ' image, trimmed when the file instrument's EE_Size is smaller, and
                            ' the function returns False.
                            cSel.Bck_RstBuffer = cBck.Bck_FilBuffer
                            If cBck.Type <> InstrType.PC AndAlso cBck.EE_Size < cSel.Bck_RstBuffer.Length Then
                                ReDim Preserve cBck.Bck_RstBuffer(cBck.EE_Size - 1)
                                ReDim Preserve cSel.Bck_RstBuffer(cSel.EE_Size - 1)

                            ElseIf cBck.Type <> InstrType.PC Then
                                ReDim Preserve cBck.Bck_RstBuffer(cBck.Bck_RstBuffer.Length - 1)
                                ReDim Preserve cSel.Bck_RstBuffer(cSel.Bck_RstBuffer.Length - 1)
                            End If
                            LogEvent(String.Format("Merge Restore Failed."), EventLogEntryType.Error)
                            bError = True
                        End If
                    Catch ex As Exception
                        LogEvent(ex)
                        bError = True
                    Finally
                        ' Both buffers are freed on every path through the Try. FreeCoTaskMem
                        ' ignores a zero pointer, which pBuffTmp still holds if an exception came
                        ' before it was allocated.
                        Runtime.InteropServices.Marshal.FreeCoTaskMem(pBuffTmp)
                        Runtime.InteropServices.Marshal.FreeCoTaskMem(pBuff)
                    End Try
                End If
            Else
                LogEvent(String.Format("Restore Type not valid."), EventLogEntryType.Error)
            End If
        Else
            LogEvent(String.Format("Restore not valid."), EventLogEntryType.Error)
        End If
        Return Not bError
    End Function

    ''' <summary>
    ''' Function request info from a backup file
    ''' </summary>
    Public Function GetFileStrumInfo(sPath As String, ByRef errDetail As ePFM_Result) As Boolean
        ' An empty path returns False without touching errDetail; otherwise errDetail receives
        ' LoadFile's result, and True means PFM_OK.
        Dim ret As Boolean = False

        If sPath <> String.Empty Then
            errDetail = LoadFile(sPath)
            If errDetail = ePFM_Result.PFM_OK Then
                ret = True
            End If
        End If
        Return ret
    End Function

    ''' <summary>
    ''' funzione di restore su file select con riempimento context selected
    ''' </summary>
    Public Function RestoreSelection(sPath As String,
                                     lChecked As ListView.CheckedListViewItemCollection,
                                     Results As SortedList(Of Instrument, Instrument),
                                     ByRef errDetail As ePFM_Result) As Boolean
        ' Loads the file and shows its name and service version in the restore dialog. On OK, adds
        ' each chosen device-to-file pair to Results and stores the dialog's restore mask for
        ' MergeBckFile. Cancel or a load failure returns False and leaves Results and m_RstMode
        ' unchanged.
        Dim ret As Boolean = False
        If GetFileStrumInfo(sPath, errDetail) Then
            m_FrmRst.lblFile.Text = sPath
            m_FrmRst.LblServiceVer.Text = "v" & GetHumanReadableVersion(ServiceVer)
            If m_FrmRst.ShowDialog(lChecked, Nothing) = Windows.Forms.DialogResult.OK Then
                ret = True
                ' Pairs are copied one by one; SortedList.Add throws ArgumentException if a key is
                ' already present in Results.
                For Each item In m_FrmRst.RestDev
                    Results.Add(item.Key, item.Value)
                Next
                m_RstMode = m_FrmRst.MskRestore
            End If
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Salva un file Back in alfa
    ''' </summary>
    ''' <param name="sPath">Path del file</param>
    ''' <returns>Ritorna OK se il file e' stato salvato</returns>
    Private Function SaveFile(sPath As String) As ePFM_Result
        ' Writes the backup file: a 16-byte header, one record per instrument in
        ' cDevsStrums.ColStrumBcks, and a 42-byte footer, the layout LoadFile reads. An empty path
        ' gives PFM_NOPATH and a file that cannot be created gives PFM_ERFILE. Exceptions raised
        ' while writing are not caught here and reach the caller.
        Dim eAck As ePFM_Result
        Dim uEn As New System.Text.UTF8Encoding
        Dim bByte() As Byte
        Dim cStrum As Instrument
        Dim iNome As UInt16
        Dim i As Integer
        Dim ltmp As UInt16
        Dim Builder As System.Text.StringBuilder

        If sPath = String.Empty Then
            eAck = ePFM_Result.PFM_NOPATH
        Else
            Try
                m_FS = New System.IO.FileStream(sPath, IO.FileMode.Create, IO.FileAccess.Write)
            Catch ex As Exception
                LogEvent(ex)
                Return ePFM_Result.PFM_ERFILE
            End Try
            m_Hd.PrgVer = BS_BCK_VER
            m_Hd.PrgID = BS_BCK_ID_

            bByte = BitConverter.GetBytes(m_Hd.PrgVer)
            m_FS.Write(bByte, 0, bByte.Length)

            bByte = uEn.GetBytes(m_Hd.PrgID)
            ' The identifier is fixed at 12 bytes: shorter text is padded with zero bytes and
            ' longer text is cut.
            ReDim Preserve bByte(11)
            m_FS.Write(bByte, 0, bByte.Length)

            ' The count comes from the same list the loop writes, so the header count and the
            ' number of records agree.
            m_Hd.nStrm = CUShort(cDevsStrums.ColStrumBcks.Count)
            bByte = BitConverter.GetBytes(m_Hd.nStrm)
            m_FS.Write(bByte, 0, bByte.Length)

            For Each cStrum In cDevsStrums.ColStrumBcks
                ' Each record starts with the description in 16 bytes: shorter text is
                ' space-padded from its encoded length, and longer text is cut to 16 bytes. Bytes
                ' 16-17 that follow are zero.
                bByte = uEn.GetBytes(cStrum.Description)
                iNome = CUShort(bByte.Length)
                ReDim Preserve bByte(15)
                For i = iNome To bByte.Length - 1
                    bByte(i) = &H20
                Next i
                m_FS.Write(bByte, 0, bByte.Length)

                bByte = New Byte() {0, 0}
                m_FS.Write(bByte, 0, bByte.Length)

                ' The type is written as 2 bytes at offset 18, and the address and number as one
                ' byte each at 20 and 21, matching LoadFile's reads. CByte throws if either value
                ' exceeds 255.
                bByte = BitConverter.GetBytes(CShort(cStrum.Type))
                m_FS.Write(bByte, 0, bByte.Length)

                bByte = BitConverter.GetBytes(CByte(cStrum.Address))
                m_FS.Write(bByte, 0, 1)

                bByte = BitConverter.GetBytes(CByte(cStrum.Num))
                m_FS.Write(bByte, 0, 1)

                ' Revision, then version, at offsets 22 and 24, where LoadFile reads them.
                bByte = BitConverter.GetBytes(cStrum.SwRev)
                m_FS.Write(bByte, 0, bByte.Length)

                bByte = BitConverter.GetBytes(cStrum.SwVer)
                m_FS.Write(bByte, 0, bByte.Length)
                ' The EE version is packed into a UShort as the letter code times 256 plus the
                ' number; written little-endian, the number lands at offset 26 and the letter at
                ' 27. A-3 gives 65 * 256 + 3 = 16643.
                ltmp = Asc(Mid(cStrum(False), 1, 1))
                ltmp = CUShort(ltmp << 8)
                ltmp = CUShort(ltmp + Val(Mid(cStrum(False), 3, cStrum(False).Length - 2)))
                bByte = BitConverter.GetBytes(ltmp)
                m_FS.Write(bByte, 0, bByte.Length)

                ' A constant 1 at offsets 28-29, which LoadFile does not read.
                bByte = BitConverter.GetBytes(CUShort(1))
                m_FS.Write(bByte, 0, bByte.Length)

                ' The length at offset 30 must equal the image written next, because LoadFile
                ' reads exactly that many bytes before the next record.
                bByte = BitConverter.GetBytes(cStrum.EE_Size)
                m_FS.Write(bByte, 0, bByte.Length)
                m_FS.Write(cStrum.Bck_BckBuffer, 0, cStrum.Bck_BckBuffer.Length)
            Next

            ' Major and minor are joined as text before conversion: version 1.2 is stored as 12,
            ' which ServiceVer splits back into 1 and 2.
            m_Ft.ServiceVer = CUShort(ServiceVersion.Major & ServiceVersion.Minor)
            m_Ft.ServiceRevision = CUShort(ServiceVersion.Revision)
            m_Ft.ServiceBuild = CUShort(ServiceVersion.Build)
            ' The description is space-padded to the builder's 30-character capacity, so together
            ' with the three 4-byte numbers the footer totals 42 bytes.
            Builder = New System.Text.StringBuilder(ServiceVersion.ToString(), 30)
            For xx As Integer = Builder.Length To Builder.Capacity - 1
                Builder.Append(" ")
            Next
            m_Ft.ServiceDescription = Builder.ToString
            bByte = BitConverter.GetBytes(CUInt(m_Ft.ServiceVer))
            m_FS.Write(bByte, 0, bByte.Length)

            bByte = BitConverter.GetBytes(CUInt(m_Ft.ServiceBuild))
            m_FS.Write(bByte, 0, bByte.Length)

            bByte = BitConverter.GetBytes(CUInt(m_Ft.ServiceRevision))
            m_FS.Write(bByte, 0, bByte.Length)

            bByte = uEn.GetBytes(m_Ft.ServiceDescription)
            m_FS.Write(bByte, 0, bByte.Length)

            m_FS.Close()
            m_FS.Dispose()
            eAck = ePFM_Result.PFM_OK
            LogEvent(String.Format("File Saved: {0}", sPath), EventLogEntryType.Information)
        End If
        Return eAck
    End Function

    ''' <summary>
    ''' System type used for file names and the header version: the VMSystem's type, or the first
    ''' found device's type when there is no VMSystem.
    ''' </summary>
    Private ReadOnly Property SystemTypeSelected() As eSystemType
        Get
            If m_VmSys Is Nothing AndAlso m_Devices.Count > 0 Then
                Return m_Devices(0).SystemType
            Else
                Return m_VmSys.SystemType
            End If
        End Get
    End Property
    ''' <summary>
    ''' Salva tutti gli instrument bck
    '''  in caso di path non definito legge il path dal file
    ''' </summary>
    ''' <param name="sPath">path opzioanle di save</param>
    ''' <returns>ritorna vero se salva corretto</returns>
    Friend Function SaveBckFile(Optional sPath As String = "") As Boolean
        ' Collects the selected instruments that have a valid backup, in selection-key order, into
        ' m_BckS and saves them. Without a path, the file goes to Backup.bck15 for a VM15 system
        ' or Backup.bck otherwise, relative to the current directory. A failure is logged with its
        ' result code and returns False.
        Dim eAck As ePFM_Result = ePFM_Result.PFM_ERFILE
        m_BckS = New List(Of Instrument)

        For Each i As Instrument In m_SelS.Values
            If i.Bck_Valid Then
                m_BckS.Add(i)
            End If
        Next
        If sPath = "" Then
            Select Case SystemTypeSelected
                Case eSystemType.VM15
                    eAck = SaveFile("Backup.bck15")

                Case Else
                    eAck = SaveFile("Backup.bck")
            End Select
        Else
            eAck = SaveFile(sPath)

        End If

        If Not eAck = ePFM_Result.PFM_OK Then
            LogEvent(String.Format("""{1}"" File Backup Saving: {0}", eAck, sPath), EventLogEntryType.Error)
        End If
        Return eAck = ePFM_Result.PFM_OK
    End Function

    ''' <summary>
    ''' Turns an instrument key into a sort number. The code of each system-id and sigla character
    ''' is added, and the total is shifted left by 3 for clients, 5 for MN and 4 otherwise; then the
    ''' number is added. PA3 gives ((80 &lt;&lt; 3) + 65) &lt;&lt; 3 + 3 = 5643 and BN1 gives ((66
    ''' &lt;&lt; 4) + 78) &lt;&lt; 4 + 1 = 18145, so clients sort first among short keys. Keys under
    ''' 3 characters return -1.
    ''' </summary>
    Public Shared Function GetOrder(ByVal sKey As String) As Long
        Dim lRet As Long = 0

        Dim sIdSys As String
        Dim sSigla As String
        Dim sNum As String
        sKey = sKey.Trim
        If sKey.Length < 3 Then
            lRet = -1
        Else
            sIdSys = ""

            ' Keys of 7 or more characters are read as a 4-character system id, a 2-character
            ' sigla and a number; shorter keys as sigla and number only.
            If sKey.Length >= 7 Then
                sSigla = sKey.Substring(4, 2).ToUpper
                sNum = sKey.Substring(6).Trim
                sIdSys = sKey.Substring(0, 4).ToUpper
            Else
                sSigla = sKey.Substring(0, 2).ToUpper
                sNum = sKey.Substring(2).Trim
            End If
            For Each ch As Char In (sIdSys & sSigla).ToCharArray
                lRet += Asc(ch)
                If (sSigla = "PC") OrElse (sSigla = "PA") OrElse (sSigla = "VL") Then ' e' un client
                    lRet <<= 3
                ElseIf sSigla = "MN" Then
                    lRet <<= 5
                Else
                    lRet <<= 4
                End If
            Next

            ' CLng needs the rest of the key to be numeric; any other text throws, and the
            ' comparers below do not catch the exception.
            lRet += CLng(sNum)
            Debug.Print("Order {0} {3} Sys {2}: {1}", sSigla, lRet, sIdSys, sNum)
        End If
        Return lRet
    End Function

#Region "Comparer Classes"
    ''' <summary>
    ''' Orders any items by GetOrder of their ToString text; Nothing on either side counts as equal.
    ''' </summary>
    Public Class DevicesComparer(Of t)
        Implements IComparer(Of t)

        Public Sub New()
        End Sub

        Public Function Compare(x As t, y As t) As Integer Implements IComparer(Of t).Compare
            Dim listItemX As Object = x
            Dim listItemy As Object = y

            Dim returnValue As Integer = -1
            If listItemX Is Nothing Or listItemy Is Nothing Then
                returnValue = 0
            ElseIf Instruments.GetOrder(listItemX.ToString()) < Instruments.GetOrder(listItemy.ToString()) Then
                returnValue = -1
            ElseIf Instruments.GetOrder(listItemX.ToString()) > Instruments.GetOrder(listItemy.ToString()) Then
                returnValue = 1
            Else
                returnValue = 0
            End If

            Return returnValue
        End Function
    End Class

    ''' <summary>
    ''' Orders ListView items by GetOrder of their Tag, converted to a string; an item without a Tag
    ''' compares equal to anything.
    ''' </summary>
    Public Class DevicesListComparer
        Implements IComparer

        Private col As Integer
        Private order As SortOrder

        ''' <summary>
        ''' Defaults to column 0, ascending.
        ''' </summary>
        Public Sub New()
            col = 0
            order = SortOrder.Ascending
        End Sub

        Public Sub New(column As Integer, ByVal order As SortOrder)
            col = column
            Me.order = order
        End Sub

        Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
            Dim listItemX As ListViewItem = CType(x, ListViewItem)
            Dim listItemy As ListViewItem = CType(y, ListViewItem)

            Dim returnValue As Integer = -1
            If listItemX.Tag Is Nothing Or listItemy.Tag Is Nothing Then
                returnValue = 0
            ElseIf Instruments.GetOrder(listItemX.Tag) < Instruments.GetOrder(listItemy.Tag) Then
                returnValue = -1
            ElseIf Instruments.GetOrder(listItemX.Tag) > Instruments.GetOrder(listItemy.Tag) Then
                returnValue = 1
            Else
                returnValue = 0
            End If
            Return returnValue
        End Function
    End Class
#End Region

End Class
End Namespace
