' Declares value types only, with no behaviour. stc_strm describes one instrument stream: its
' addresses, an enable mask, an InstrType, an stc_Hmi and several stc_CNTabEntry values for
' versions and firmware types. stc_CliCfg holds a client count and an array of stc_CliDesc entries
' typed by eClientType. stc_RequestFrame and stc_ResponseFrame each hold an array of stc_eth
' settings, and stc_BroadcastMsg pairs a message type and InstrType with a byte buffer.
Namespace VMInstruments

''-------------------------------------------------------------------------------------------------
''-------------------------------------------------------------------------------------------------
''-------------------------------------------------------------------------------------------------
    '--------------------------------------------------------------------------------
    Friend Structure stc_file_hd
        Dim PrgVer As UInt16
        Dim PrgID As String
        Dim nStrm As UInt16
    End Structure
    '--------------------------------------------------------------------------------
    Friend Structure stc_file_footer
        Dim ServiceVer As UInt16
        Dim ServiceBuild As UInt16
        Dim ServiceRevision As UInt16
        Dim ServiceDescription As String
    End Structure
    '--------------------------------------------------------------------------------
    Friend Structure stc_strm
        ''' <summary>
        ''' Array fields such as SiglaFWType start as Nothing and must be allocated before indexing.
        ''' Assigning one stc_strm to another copies the array reference, so both copies share one
        ''' array.
        ''' </summary>
        Friend Enb As Byte
        Friend IDSNome As Integer
        Friend Idx As Byte
        Friend Num As Byte
        Friend AddrM As Byte
        Friend AddrC As Byte
        ''' <summary>
        ''' Int16, unlike the Byte fields AddrM and AddrC, can also hold negative values and values
        ''' above 255.
        ''' </summary>
        Friend AddrCe As Int16
        Friend EnbMsk As UInt32
        Friend EE_Size As UInt32
        Friend Descr As String
        Friend VisDescr As String
        Friend Sigla As String
        Friend Type As InstrType
        Friend Hmi As stc_Hmi
        '-----------------------------------------------------
        Friend Ver As stc_CNTabEntry
        Friend VerBoot As stc_CNTabEntry
        Friend VerFPGA As stc_CNTabEntry

        Friend EEUpdateStatus As stc_CNTabEntry

        'codice cliente
        Friend FWType_Valid As Boolean
        Friend BLFWTypeValidVer As String
        Friend BLFWType As stc_CNTabEntry
        '
        Friend APPFWType As stc_CNTabEntry
        Friend APPFWTypeValidVer As String
        '
        Friend SiglaFWType() As String
        '---------------------
        Friend SystemType As eSystemType
        '
        '------------------
        '
    End Structure

    Friend Structure stc_Hmi
        Friend Id As Byte
    End Structure

    Friend Structure stc_CNTabEntry

        ''' <summary>
        ''' In a new or default entry, Valid is False and Tab, Par and Npar are 0.
        ''' </summary>
        Friend Valid As Boolean
        Friend Tab As Byte
        Friend Par As Byte
        Friend Npar As Byte

    End Structure

    ''' <summary>
    ''' The type is Public but its fields are Friend, so code outside this assembly can hold an
    ''' stc_CliCfg but cannot read or set Ack, nCli or Def.
    ''' </summary>
    Public Structure stc_CliCfg
        Friend Ack As Byte
        Friend nCli As Byte
        Friend Def() As stc_CliDesc
    End Structure

    Friend Structure stc_CliDesc
        Friend Id As Byte
        Friend Type As eClientType
    End Structure

#Region " Enumand "

    Public Enum InstrType

        ''' <summary>
        ''' Values are explicit, with gaps. PA21 is 4 while PA is 21, so a number in a name is not
        ''' the member's value.
        ''' </summary>
        BA = 0
        CN = 3
        PA21 = 4
        PA23 = 5
        ML = 8
        LG = 9
        BN = 10
        TD = 11
        MN = 12
        AG = 13
        NG = 14
        PA = 21
        PC = 22
        VL = 25

    End Enum

#End Region

End Namespace

Public Structure stc_eth
    Dim ip_mode As Byte
    Dim ipaddr As String
    Dim netmask As String
    Dim gateway As String
    Dim mac_address() As Byte
    Dim sMacAddres As String
End Structure

Public Structure stc_RequestFrame

    Dim FrameVM As UInt32
    Dim Id As UInt16
    Dim FrameLen As UInt16
    Dim frame_type As Byte
    Dim blink_on As Byte
    '
    Dim eth() As stc_eth
    '
    Dim bridged As Byte
    Dim primary_eth As Byte
    Dim apply_eth As Byte
    '
    Dim cport As UInt16
    Dim proto_port As Byte
    Dim proto_baud As Byte
    Dim use_device_name As Byte
    Dim dest_mac_addres() As Byte
    ''' <summary>
    ''' device_name is a Byte array here but a String in stc_ResponseFrame, so moving a name between
    ''' the two needs an explicit text encoding.
    ''' </summary>
    Dim device_name() As Byte

End Structure

Public Structure stc_ResponseFrame

    Dim FrameVM As UInt32
    Dim Id As UInt16
    Dim FrameLen As UInt16
    Dim frame_type As Byte
    '
    Dim eth() As stc_eth
    '
    Dim bridged As Byte
    Dim primary_eth As Byte
    '
    Dim hw_type As Byte
    Dim remote As Byte
    '
    Dim cport As UInt16
    Dim proto_port As Byte
    Dim proto_baud As Byte
    Dim blink_on As Byte
    '
    Dim device_name As String

End Structure

Friend Structure stc_BroadcastMsg

    Friend MsgType As Byte
    Friend InstrType As VMInstruments.InstrType
    Friend Buff() As Byte

End Structure
