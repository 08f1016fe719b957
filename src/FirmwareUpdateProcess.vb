' Pairs one instrument with one firmware to flash and tracks the pair's position, start time and
' outcome. It shows status through a list-view sub-item and a progress bar supplied by the caller.
' Status and StatusColor read and write that sub-item directly, so no separate copy is kept.
' Processes sort by Key, which sets the order a sorted collection of them takes.
Imports CymeLio.VMInstruments
Imports System.ComponentModel
Imports System.Drawing

Public Class FirmwareUpdateProcess
    Implements IComparable(Of FirmwareUpdateProcess)

    Public Sub New(position As Integer, instr As Instrument, fw As Firmware, pb As ProgressBar, lvSubItem As ListViewItem.ListViewSubItem)
        m_position = position
        m_instr = instr
        m_fw = fw
        m_pb = pb
        m_lvStatusItem = lvSubItem
    End Sub

    Protected m_position As Integer

    Public ReadOnly Property Position As Integer
        Get
            Return m_position
        End Get
    End Property

    Protected m_instr As Instrument

    Public ReadOnly Property Instrument As Instrument
        Get
            Return m_instr
        End Get
    End Property

    Protected m_fw As Firmware

    Public ReadOnly Property Firmware As Firmware
        Get
            Return m_fw
        End Get
    End Property


    Protected m_pb As ProgressBar

    Public ReadOnly Property ProgressBar As ProgressBar
        Get
            Return m_pb
        End Get
    End Property

    Protected m_lvStatusItem As ListViewItem.ListViewSubItem

    Public Property Status As String
        Get
            Return m_lvStatusItem.Text
        End Get
        Set(value As String)
            m_lvStatusItem.Text = value
        End Set
    End Property

    Public Property StatusColor As Color
        Get
            Return m_lvStatusItem.ForeColor
        End Get
        Set(value As Color)
            m_lvStatusItem.ForeColor = value
        End Set
    End Property

    Protected m_datetimeStarted As Date

    Public Property TimeStarted As Date
        Get
            Return m_datetimeStarted
        End Get
        Set(value As Date)
            m_datetimeStarted = value
        End Set
    End Property

    ''' <summary>
    ''' The layout is: priority digit, optional "Z", two-digit position, "_", optional prefix,
    ''' two-digit firmware id. For position 3 with Priority True and no scada, a firmware of id 1
    ''' gives "003_01". A bootloader's id gets "0." in front of it, and a TD FPGA image with Order 2
    ''' gets "2+". Priority firmware ("0") sorts first, and RunsScada instruments ("Z") sort after
    ''' the others of the same priority.
    ''' </summary>
    Public ReadOnly Property Key As String
        Get
            Dim scadaStr As String = ""
            Dim bootLoaderStr As String = ""
            Dim priorityStr As String = "1"
            If Instrument.RunsScada Then
                scadaStr = "Z"
            End If
            If Firmware.FirmwareId = FirmwareIds.Bootloader Then
                bootLoaderStr = "0."
            End If
            If Instrument.Sigla = "TD" And Firmware.FirmwareId = FirmwareIds.FPGA Then
                ' TD FPGA images are ordered among themselves by Firmware.Order.
                bootLoaderStr = $"{Firmware.Order}+"
            End If
            If Firmware.Priority Then
                priorityStr = "0"
            Else
                priorityStr = "1"
            End If
            Return $"{priorityStr}{scadaStr}{Position.ToString("00")}_{bootLoaderStr}{Firmware.FirmwareId.ToString("00")}"
        End Get
    End Property

    Protected m_completed_successfully As Boolean

    Public Property Successful As Boolean
        Get
            Return m_completed_successfully
        End Get
        Set(value As Boolean)
            m_completed_successfully = value
        End Set
    End Property

    Protected m_started As Boolean

    Public Property Started As Boolean
        Get
            Return m_started
        End Get
        Set(value As Boolean)
            m_started = value
        End Set
    End Property


    ''' <summary>
    ''' Sorting by Key puts priority firmware first, then groups by position and orders the firmware
    ''' within each position.
    ''' </summary>
    Public Function CompareTo(other As FirmwareUpdateProcess) As Integer Implements IComparable(Of FirmwareUpdateProcess).CompareTo
        Return Key.CompareTo(other.Key)
    End Function

End Class
