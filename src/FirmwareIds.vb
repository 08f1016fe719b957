''' <summary>
''' Numeric firmware identifiers; VMInstruments.eNode reuses Bootloader's 15.
''' </summary>
Public Enum FirmwareIds As UInt32
    MainFirmware = 1
    FPGA = 2
    Alt1Firmware = 5
    MainSoftware = 10
    Bootloader = 15
    RackVM = 20

    unknown = &HFF
End Enum
