''-------------------------------------------------------------------------------------------------
''-------------------------------------------------------------------------------------------------
''-------------------------------------------------------------------------------------------------
Public Module Constant

    '===========================================================================================
    '
    '   Address management
    '
    '===========================================================================================

    '-----------------------------------------------------------------------------------------------
    '   Instruments EEE address management
    '
    Public Enum AddrF

        ''' <summary>
        ''' Values are plain numbers, not bit flags: each group takes a run of consecutive values
        ''' with gaps between runs, so 0, 2 and 8 to 15, among others, match no member.
        ''' </summary>
        ADR_PAN = 1 ' PA21

        ADR_PAPC = 3 ' PC

        ADR_ML_1 = 4 ' ML-LG
        ADR_ML_2 = 5
        ADR_ML_3 = 6
        ADR_ML_4 = 7

        ADR_EQ_1 = 16 ' VM23 & VM20 EQ & CFG & REV
        ADR_EQ_2 = 17
        ADR_EQ_3 = 18
        ADR_EQ_4 = 19

        ''' <summary>
        ''' The *15 member of a group follows its _4 member, here 30 after 29; the ML, EQ, TA and GC
        ''' groups have no such member.
        ''' </summary>
        ADR_NL_1 = 26 ' VM23 NL & CFG & REV
        ADR_NL_2 = 27
        ADR_NL_3 = 28
        ADR_NL_4 = 29
        ADR_NL15 = 30

        ADR_AG_1 = 32 ' VM20 AG & CFG & REV
        ADR_AG_2 = 33
        ADR_AG_3 = 34
        ADR_AG_4 = 35
        ADR_AG15 = 36

        ADR_NG_1 = 40
        ADR_NG_2 = 41
        ADR_NG_3 = 42
        ADR_NG_4 = 43
        ADR_NG15 = 44

        ADR_TA_1 = 48 ' VM23 TA & CFG & REV & VM20 TA & CFG & REV
        ADR_TA_2 = 49
        ADR_TA_3 = 50
        ADR_TA_4 = 51

        ADR_TD_1 = 56 ' VM23 TD & CFG & REV & VM20 TD & CFG & REV
        ADR_TD_2 = 57
        ADR_TD_3 = 58
        ADR_TD_4 = 59
        ADR_TD15 = 60

        ADR_GC_1 = 96
        ADR_GC_2 = 97

        ADR_TC_1 = 112 ' TC
        ADR_MN_1 = 113 ' CN
        ADR_MN_2 = 114
        ADR_MN_3 = 115
        ADR_MN_4 = 116
        ADR_MN15 = 117

        ''' <summary>
        ''' &amp;HFF is 255, the top of the Byte range and above every other member here, the next
        ''' highest being 117.
        ''' </summary>
        ADR_N_CFG = &HFF 'reserved for Inst config

    End Enum

    '-----------------------------------------------------------------------------------------------
    '   CN EEE address management
    '
    Public Enum Addr_CN

        ''' <summary>
        ''' Every member except CN_ADDR_INV is a multiple of 8, and bit 3 splits them into two
        ''' blocks. The first block is multiples of 16 (0 to 240) and the second is 8 more than a
        ''' multiple of 16 (8 to 248). For example, 88 = &amp;H58 = 5 × 16 + 8 falls in the second
        ''' block.
        ''' </summary>
        CN_ADR_SPARE00 = 0 'spare 0

        CN_ADR_BA_1 = 16 'BN b
        CN_ADR_BA_2 = 32
        CN_ADR_MLN15 = 64
        CN_ADR_TA_1 = 80
        CN_ADR_TA_2 = 96
        CN_ADR_PAN = 112 'PA
        CN_ADR_TD_1 = 144
        CN_ADR_TD_2 = 160
        CN_ADR_MN_4 = 176
        CN_ADR_PAPC = 192 'PC
        CN_ADR_MN_1 = 208
        CN_ADR_MN_2 = 224

        CN_ADR_NL_1 = 240 'VM23 NL & CFG & REV
        CN_ADR_NL_2 = 8
        CN_ADR_BA_3 = 24
        CN_ADR_BA_4 = 40
        CN_ADR_NL_3 = 56
        CN_ADR_NL_4 = 72
        CN_ADR_TD15 = 88
        CN_ADR_NL15 = 104

        ''' <summary>
        ''' CN_ADR_TA_3 (88) and CN_ADR_TA_4 (104) take the same values as CN_ADR_TD15 and
        ''' CN_ADR_NL15, so converting 88 or 104 back to a member name cannot tell which of the two
        ''' was meant.
        ''' </summary>
        CN_ADR_TA_3 = 88
        CN_ADR_TA_4 = 104
        CN_ADR_MN_3 = 120

        CN_ADR_ML_1 = 136 ' ML-LG
        CN_ADR_GC_1 = 152
        CN_ADR_GC_2 = 168
        CN_ADR_TD_3 = 184
        CN_ADR_TD_4 = 200
        CN_ADR_ML_2 = 216
        CN_ADR_ML_3 = 232
        CN_ADR_ML_4 = 248

        CN_ADDR_INV = &HFF

    End Enum

    '-----------------------------------------------------------------------------------------------
    '   VM20 CN EEE address management
    '
    Public Enum Addr_eCN

        ''' <summary>
        ''' Most members repeat, in hex, the value of the matching Addr_CN member. For example,
        ''' &amp;H10 = 16 = CN_ADR_BA_1, eCN_ADR_PAN &amp;H70 = 112 = CN_ADR_PAN, and eCN_ADR_MLK_1
        ''' &amp;H88 = 136 = CN_ADR_ML_1.
        ''' </summary>
        eCN_ADR_EQUI_1 = &H10
        eCN_ADR_EQUI_2 = &H20

        ''' <summary>
        ''' The AG run &amp;H31 to &amp;H35 and the NG run &amp;H40 to &amp;H44 step by 1, while the
        ''' other members step by 16 within their block.
        ''' </summary>
        eCN_ADR_AG_1 = &H31
        eCN_ADR_AG_2 = &H32
        eCN_ADR_AG_3 = &H33
        eCN_ADR_AG_4 = &H34
        eCN_ADR_AG15 = &H35

        eCN_ADR_NG_1 = &H40
        eCN_ADR_NG_2 = &H41
        eCN_ADR_NG_3 = &H42
        eCN_ADR_NG_4 = &H43
        eCN_ADR_NG15 = &H44

        eCN_ADR_T_ARIA_1 = &H50 ' ARIA
        eCN_ADR_T_ARIA_2 = &H60

        eCN_ADR_PAN = &H70

        eCN_ADR_TD_1 = &H90
        eCN_ADR_TD_2 = &HA0

        eCN_ADR_MLN_4 = &HB0
        eCN_ADR_PAPC = &HC0
        eCN_ADR_MLN_1 = &HD0
        eCN_ADR_MLN_2 = &HE0
        '''''''''''''''''''''''''''''''' VM23
        eCN_ADR_NL_1 = &HF0

        eCN_ADR_NL_2 = &H8
        eCN_ADR_EQUI_3 = &H18 ' BN
        ''' <summary>
        ''' &amp;H28 (40) is shared with eCN_ADR_EQUI_4, and &amp;H58 and &amp;H68 below are each
        ''' shared by a *15 member and a T_ARIA member, so a value-to-name lookup on these numbers
        ''' is ambiguous. This value also differs from CN_ADR_NL15, which is 104.
        ''' </summary>
        eCN_ADR_NL15 = &H28
        eCN_ADR_EQUI_4 = &H28 ' BN
        eCN_ADR_NL_3 = &H38 ' ARIA
        eCN_ADR_NL_4 = &H48
        eCN_ADR_TD15 = &H58
        eCN_ADR_MN15 = &H68 ' MN

        ''''''''''''''''''''''''''''''''


        eCN_ADR_T_ARIA_3 = &H58
        eCN_ADR_T_ARIA_4 = &H68

        eCN_ADR_MLN_3 = &H78

        eCN_ADR_MLK_1 = &H88 ' LG
        eCN_ADR_GC_1 = &H98
        eCN_ADR_GC_2 = &HA8
        eCN_ADR_TD_3 = &HB8
        eCN_ADR_TD_4 = &HC8
        eCN_ADR_MLK_2 = &HD8
        eCN_ADR_MLK_3 = &HE8
        eCN_ADR_MLK_4 = &HF8

    End Enum

    ''-----------------------------------------------------------------------------------------------
    Public Enum EnMsk As UInt32

        ''' <summary>
        ''' Each member is a single bit of a 32-bit mask, so masks combine with Or and are tested
        ''' with And; for example, STRM_TD1 Or STRM_TD2 gives &amp;HC0. Bits 0, 1, 4 and 5 belong to
        ''' no member.
        ''' </summary>
        STRM_AG1 = &H4
        STRM_AG2 = &H8
        STRM_AG3 = &H80000
        STRM_AG4 = &H4000000
        ''' <summary>
        ''' The NG1 to NG4 bits (&amp;H800 to &amp;H4000) are the same bits as ML1 to ML4, so a mask
        ''' with one of them set tests true for both names.
        ''' </summary>
        STRM_NG1 = &H800
        STRM_NG2 = &H1000
        STRM_NG3 = &H2000
        STRM_NG4 = &H4000
        STRM_TD1 = &H40
        STRM_TD2 = &H80
        STRM_TD3 = &H100
        STRM_TD4 = &H200
        STRM_PAPC = &H400
        STRM_ML1 = &H800
        STRM_ML2 = &H1000
        STRM_ML3 = &H2000
        STRM_ML4 = &H4000
        ''' <summary>
        ''' STRM_EQ3 shares &amp;H8000 with STRM_NG15, and STRM_EQ4 shares &amp;H10000 with
        ''' STRM_NL15.
        ''' </summary>
        STRM_EQ3 = &H8000
        STRM_EQ4 = &H10000

        STRM_NL15 = &H10000
        STRM_MN15 = &H20000
        STRM_TD15 = &H40000
        ''' <summary>
        ''' The UI suffix keeps &amp;H80000000 as the unsigned value 2147483648; without it, the
        ''' literal is a negative Integer that does not fit this UInt32 enum.
        ''' </summary>
        STRM_AG15 = &H80000000UI
        STRM_NG15 = &H8000

        STRM_GC1 = &H100000
        STRM_GC2 = &H200000
        STRM_NL1 = &H400000
        STRM_NL2 = &H800000
        STRM_NL3 = &H1000000
        STRM_NL4 = &H2000000
        STRM_MN1 = &H8000000
        STRM_MN2 = &H10000000
        STRM_MN3 = &H20000000
        STRM_MN4 = &H40000000

    End Enum

#Region " Constant "

    '-----------------------------------------------------------------------------------------------
    '   Number of CN tables
    '
    Public Const EQ_MAX_TAB As Integer = 4 ' 4 Tabelle
    Public Const CN_OFS_EQ_GEN As Integer = 0 ' EQ General
    Public Const CN_OFS_EQ_VM20 As Integer = 1 ' EQ VM20
    Public Const CN_OFS_EQ_CFG As Integer = 2 ' EQ Codice cliente
    Public Const CN_OFS_EQ_OPZ As Integer = 3 ' EQ Revisione opzioni
    ''' <summary>
    ''' 7 is binary 0111: positions 0 to 2 are set, and position 3, the CN_OFS_EQ_OPZ offset, is
    ''' clear.
    ''' </summary>
    Public Const EQ_MSK_TAB As Integer = 7

    '-----------
    Public Const NL_MAX_TAB As Integer = 5
    Public Const CN_OFS_NL_GEN As Integer = 0
    Public Const CN_OFS_NL_P1 As Integer = 1
    Public Const CN_OFS_NL_P2 As Integer = 2
    Public Const CN_OFS_NL_CFG As Integer = 3
    Public Const CN_OFS_NL_VM20 As Integer = 4
    ''' <summary>
    ''' &amp;HF is binary 1111, setting positions 0 to 3; position 4, the CN_OFS_NL_VM20 offset, is
    ''' clear.
    ''' </summary>
    Public Const NL_MSK_TAB As Integer = &HF

    '-----------
    Public Const MI_MAX_TAB As Integer = 6
    Public Const CN_OFS_MI_GEN As Integer = 0
    Public Const CN_OFS_MI_SEZ_A As Integer = 1
    Public Const CN_OFS_MI_SEZ_B As Integer = 2
    Public Const CN_OFS_MI_VM20 As Integer = 3
    Public Const CN_OFS_MI_CFG As Integer = 4 '' MI & LG codice cliente
    Public Const CN_OFS_MI_RND As Integer = 5
    ''' <summary>
    ''' &amp;H37 is binary 110111: positions 0, 1, 2, 4 and 5 are set, and position 3, the
    ''' CN_OFS_MI_VM20 offset, is clear. LG_MSK_TAB below has the same value.
    ''' </summary>
    Public Const MI_MSK_TAB As Integer = &H37

    '-----------
    Public Const LG_MAX_TAB As Integer = 6
    Public Const CN_OFS_LG_GEN As Integer = 0
    Public Const CN_OFS_LG_SEZ_A As Integer = 1
    Public Const CN_OFS_LG_SEZ_B As Integer = 2
    Public Const CN_OFS_LG_VM20 As Integer = 3
    Public Const CN_OFS_LG_CFG As Integer = 4 '' MI & LG codice cliente
    Public Const CN_OFS_LG_RND As Integer = 5
    Public Const LG_MSK_TAB As Integer = &H37

    '-----------
    Public Const TA_MAX_TAB As Integer = 6
    Public Const CN_OFS_TA_GEN As Integer = 0
    Public Const CN_OFS_TA_SEZ_A As Integer = 1
    Public Const CN_OFS_TA_SEZ_B As Integer = 2
    Public Const CN_OFS_TA_VM20 As Integer = 3
    Public Const CN_OFS_TA_CFG As Integer = 4
    Public Const CN_OFS_TA_FFT As Integer = 5
    ''' <summary>
    ''' &amp;H17 is binary 10111: positions 0, 1, 2 and 4 are set, while 3 (CN_OFS_TA_VM20) and 5
    ''' (CN_OFS_TA_FFT) are clear.
    ''' </summary>
    Public Const TA_MSK_TAB As Integer = &H17

    '-----------
    Public Const TD_MAX_TAB As Integer = 7
    Public Const CN_OFS_TD_GEN As Integer = 0 ' codice gestione (solo id. hw)
    Public Const CN_OFS_TD_SEZ_A_C As Integer = 1
    Public Const CN_OFS_TD_SEZ_B_D As Integer = 2
    Public Const CN_OFS_TD_VM20 As Integer = 3
    Public Const CN_OFS_TD_CFG As Integer = 4 '' TD & AG & NG codice cliente
    Public Const CN_OFS_TD_FFT As Integer = 5
    Public Const CN_OFS_TD_STP As Integer = 6
    ''' <summary>
    ''' This is the same &amp;H17 as TA, so positions 3, 5 and 6 (CN_OFS_TD_VM20, CN_OFS_TD_FFT,
    ''' CN_OFS_TD_STP) are clear.
    ''' </summary>
    Public Const TD_MSK_TAB As Integer = &H17

    '-----------
    Public Const PA_MAX_TAB As Integer = 7
    Public Const CN_OFS_PA_GEN As Integer = 0
    Public Const CN_OFS_PA_GPH As Integer = 1
    Public Const CN_OFS_PA_EQ As Integer = 2
    Public Const CN_OFS_PA_TA As Integer = 3
    Public Const CN_OFS_PA_MI As Integer = 4
    Public Const CN_OFS_PA_TP As Integer = 5
    Public Const CN_OFS_PA_VM20 As Integer = 6
    ''' <summary>
    ''' Offset 7 equals PA_MAX_TAB, so a loop over 0 To PA_MAX_TAB - 1 never reaches it.
    ''' </summary>
    Public Const CN_OFS_PA_TD As Integer = 7 'Allarmi della VM23
    Public Const CN_OFS_RUN_TD As Integer = &H1F 'Non utilizzafo
    ''' <summary>
    ''' &amp;H3F is binary 111111: positions 0 to 5 are set, while 6 (the CN_OFS_PA_VM20 offset) and
    ''' 7 are clear.
    ''' </summary>
    Public Const PA_MSK_TAB As Integer = &H3F

    '-------------
    Public Const TC_MAX_TAB As Integer = 3
    Public Const CN_OFS_TC_GEN As Integer = 0
    Public Const CN_OFS_TC_VM20 As Integer = 1
    Public Const CN_OFS_TC_CFG As Integer = 2
    Public Const TC_MSK_TAB As Integer = 7

    '-------------
    Public Const TP_MAX_TAB As Integer = 7
    Public Const CN_OFS_TP_GEN As Integer = 0 ' Codice Gestione NG
    Public Const CN_OFS_TP_SEZ_A As Integer = 1 '  NG1
    Public Const CN_OFS_TP_SEZ_B As Integer = 2 ' AG1
    Public Const CN_OFS_TP_SEZ_C As Integer = 3 ' AG2
    Public Const CN_OFS_TP_VM20 As Integer = 4
    Public Const CN_OFS_TP_CFG As Integer = 5
    Public Const CN_OFS_TP_RND As Integer = 6
    ''' <summary>
    ''' &amp;H6F is binary 1101111: every position from 0 to 6 is set except 4, the CN_OFS_TP_VM20
    ''' offset.
    ''' </summary>
    Public Const TP_MSK_TAB As Integer = &H6F


    ' tabelle CN 3+2 CN_S_MN2
    Public Const CN_MAX_TAB As Integer = 3
    Public Const CN_OFS_CN_GEN As Integer = 0
    Public Const CN_OFS_CN_VM20 As Integer = 1
    Public Const CN_OFS_CN_CFG As Integer = 2
    ''' <summary>
    ''' &amp;H5 is binary 101: positions 0 and 2 are set, and 1, the CN_OFS_CN_VM20 offset, is
    ''' clear. EXP_MSK_TAB below has the same value.
    ''' </summary>
    Public Const CN_MSK_TAB As Integer = &H5

    ' tabelle EXP 3+2 CN_S_EXP
    Public Const EXP_MAX_TAB As Integer = 3
    Public Const CN_OFS_EXP_GEN As Integer = 0
    Public Const CN_OFS_EXP_VM20 As Integer = 1
    Public Const CN_OFS_EXP_CFG As Integer = 2
    Public Const EXP_MSK_TAB As Integer = &H5

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'tabelle MLK 3+2 CN_S_MLK
    Public Const MLK_MAX_TAB As Integer = 3
    Public Const CN_OFS_MLK_GEN As Integer = &H0
    Public Const CN_OFS_MLK_VM20 As Integer = &H1
    Public Const CN_OFS_MLK_CFG As Integer = &H2
    ''' <summary>
    ''' Offset 3 equals MLK_MAX_TAB, so it lies outside 0 To MLK_MAX_TAB - 1.
    ''' </summary>
    Public Const CN_OFS_MLK_EVN As Integer = &H3
    ''' <summary>
    ''' &amp;HD is binary 1101: positions 0, 2 and 3 are set, and 1, the VM20 offset, is clear.
    ''' MLN_MSK_TAB below has the same value.
    ''' </summary>
    Public Const MLK_MSK_TAB As Integer = &HD

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'tabelle MLN 2+2 CN_S_MLN
    Public Const MLN_MAX_TAB As Integer = &H2 'Eliminata tabella Pesi Ingressi Digitali
    Public Const CN_OFS_MLN_GEN As Integer = &H0
    Public Const CN_OFS_MLN_VM20 As Integer = &H1
    ''' <summary>
    ''' CN_OFS_MLN_CFG is 2, equal to MLN_MAX_TAB, so it lies outside 0 To MLN_MAX_TAB - 1.
    ''' </summary>
    Public Const CN_OFS_MLN_CFG As Integer = &H2
    Public Const MLN_MSK_TAB As Integer = &HD

    '''''''''''''''''''''''''''''''''''''''''''
    ' nessuna tabella per VM23, VM20, MLK...
    Public Const VM23_MAX_TAB As Integer = 0
    ''' <summary>
    ''' With a count of 0, a loop over 0 To VM23_MAX_TAB - 1 runs no times, and a mask of 0 has no
    ''' position set.
    ''' </summary>
    Public Const VM23_MSK_TAB As Integer = 0

    ' dimensioni dei buffer
    Public Const CN_BUF_LEN As Integer = 255

#End Region

End Module

    '/****************************************************************************************/
    '
    '  M & C Services Errors
    '
    '/****************************************************************************************/

    '/*------ Backup & Restore Errors																*/
    ''' <summary>
    ''' Client table 1 parameter that resets a panel, and the value that reboots it into firmware update.
    ''' </summary>
    Public Enum pr_TYP As Byte
        pr_xxx = 52
    End Enum
    Public Enum eReset As Byte
        eFwUppdate = 2
    End Enum
    ''' <summary>
    ''' USB key connections, beyond the VMInstruments.ConnType values.
    ''' </summary>
    Public Enum eSerialCom As Byte
        eUSBKey = 9
        eUSBKeyAlt = 10
    End Enum

    ''' <summary>
    ''' Codes cluster in three ranges: &amp;H1 to &amp;H18 with gaps, &amp;H96 to &amp;H99, and
    ''' &amp;HA0 and &amp;HA1. OK is 0, and eBck_R_Ukw takes 255, the top of the Byte range.
    ''' </summary>
    Public Enum eBck_Result As Byte
        OK = 0
        Busy = &H1
        KeyDisable = &H2
        ManDisable = &H3
        ErroreSem = &H4
        AckUnplug = &H6
        AckService = &H7
        AckBackup = &H8
        AckErr485 = &H9
        Ito = &HA
        SlvMd = &HB
        BadAdr = &HC
        BadMsg = &HF
        BadID = &H10
        AckNoPoll = &H15
        AckRxTmOut = &H16
        AckNoProto = &H17
        errBoot = &H18
        RxTimeout = &H96
        ScadaUnplug = &H97
        DevNotFound = &H98
        InvalidDevice = &H99
        eBck_R_NoBuff = &HA0
        eBck_R_ErrVfy = &HA1
        eBck_R_Ukw = &HFF
    End Enum
    ''//-------------------------------------------------------------------------------------------*/

    ''-----------------------------------------------------------------------------------------------
    Friend Enum eContext

        ''' <summary>
        ''' Friend limits this enum to its own assembly, unlike the Public enums around it.
        ''' </summary>
        none = 0
        backup = 1
        restore = 2
        verify = 3
        update = 4
        search = 5

    End Enum

    ''-----------------------------------------------------------------------------------------------
    Public Enum eModeRectangle

        Rectangle = 0
        Rounded = 1
        Circle = 2
        Triangle = 3

    End Enum
    ''-----------------------------------------------------------------------------------------------
    Public Enum eModeTextAlign

        ''' <summary>
        ''' Values are implicit and run across both groups, from left 0 to Botton 4, so one value
        ''' holds either a horizontal or a vertical choice, not both.
        ''' </summary>
        left
        middle
        right

        Top
        Botton

    End Enum
''-------------------------------------------------------------------------------------------------
''-------------------------------------------------------------------------------------------------
''-------------------------------------------------------------------------------------------------

Namespace VMInstruments

    ''' <summary>
    ''' Connection type stored as ini [Settings] Type (default 6, DpmCs).
    ''' </summary>
    Public Enum ConnType As Byte
        Local = 0
        TelnetBridge
        TelnetService
        Com
        VMStudioBridge
        VMStudioService
        DpmCs
        ''' <summary>
        ''' Implicit numbering gives 7 and 8 here, making 8 the highest ConnType, just below
        ''' eSerialCom's 9 and 10.
        ''' </summary>
        DpmFt232_vm15
        DpmFt232_vm25
    End Enum

    Public Enum eNode As UInt32
        ''' <summary>
        ''' This takes its value, 15, from FirmwareIds.Bootloader; both enums use UInt32 as their
        ''' base type.
        ''' </summary>
        Bootloader = FirmwareIds.Bootloader
    End Enum

    ''' <summary>
    ''' Firmware type id: the low four bits of the FW type byte. 2, 3, 4, 9 and 10 are handled as literals.
    ''' </summary>
    Public Enum eFwVer As Byte
        APP_MSBOOT_GENERIC_SXAPP = 0
        APP_MSAPP_GENERIC_SXAPP = 1
        APP_MSINSTX60BS_GENERIC_SXAPP = 5
        APP_MS2YK21BT_GENERIC_SXAPP = 6
        APP_MS2YK21MT_GENERIC_SXAPP = 7
        APP_MS2YK21ST_GENERIC_SXAPP = 8
        ''' <summary>
        ''' &amp;HF is 15, the largest value four bits can hold.
        ''' </summary>
        APP_ERR = &HF
    End Enum

    Public Enum eBoot_Status_Code As Byte
        BootReady = 0
        FPGAError = 1
        FwNotValid = 2
        FwNotFixed = 3
    End Enum

    Public Enum eSystemType As Byte

        ''' <summary>
        ''' A Byte left at its default 0 reads as VM25, not UnKnown; the special values sit at
        ''' &amp;HFD to &amp;HFF.
        ''' </summary>
        VM25 = 0
        VM15 = 1
        SelectByFile = &HFD
        Client = &HFE
        UnKnown = &HFF

    End Enum
    Public Enum eDeviceType As Byte

        ''' <summary>
        ''' Implicit values run from UnKnown 0 to IMX6_VL 7, so here a default 0 means UnKnown,
        ''' unlike in eSystemType.
        ''' </summary>
        UnKnown
        BW
        TFT
        ALL
        IMX6

        IMX6_VM15
        HMI_VM15

        IMX6_VL

    End Enum

    ''-----------------------------------------------------------------------------------------------
    Public Enum eClientType As Byte

        None
        Panel
        HMI
        OCX
        Service '' = 4
        VMLink

    End Enum

    ''-----------------------------------------------------------------------------------------------
    Public Enum eBck_RestoreMode

        eBck_Md_None = 0
        eBck_Md_All = 1

        eBck_Md_Debug = 99

    End Enum

    Public Enum ePFM_Result
        PFM_OK = 0
        PFM_NOPATH = 1
        PFM_ERFILE = 2
        PFM_ERRVER = 3
    End Enum

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    '-----------------------------------------------------------------------------------------------
    Public Enum eInstrEvt

        ''' <summary>
        ''' Numbering starts at 1 and counts up by one to DevScanStarted at 19. An unset variable's
        ''' 0 therefore matches no member, and inserting a member shifts every value after it.
        ''' </summary>
        DevScanning = 1
        DevFound
        DevNotFound
        DevError
        DevFilError
        DevFilMerge
        DevChangeVersion
        DevProgressReadWrite

        DevStartBackup
        DevStopBackup
        DevStartVerify
        DevStopVerify
        DevStartRestore
        DevStopRestore

        DevMergeRestore

        DevChangeName

        DevNoneAction

        DevScanFinished
        DevScanStarted

    End Enum

End Namespace
