' Lists USB removable-media disks through WMI by walking each disk to its partitions and each
' partition to its logical drives, recording each drive's label, file system and whether it is
' FAT. The public property runs this walk on a worker thread that fills a dictionary it is given,
' while the caller keeps pumping Windows Forms messages until the thread ends.
Imports System.Management
Imports System.Text.RegularExpressions
Imports System.Threading

Friend Class DiskUtils
    Public Class cUSBKey
        ''' <summary>
        ''' "?" stays only on entries built elsewhere; every entry the WMI walk adds overwrites it
        ''' with the file system name.
        ''' </summary>
        Public Type As String = "?"
        Public OK As Boolean = False
        Public Label As String = ""
    End Class

    Private Shared Sub GetRemovableFatUSBDisks(ByVal RetVal As SortedDictionary(Of String, cUSBKey))
        For Each queryObj In New ManagementObjectSearcher("SELECT * FROM Win32_DiskDrive WHERE InterfaceType='USB' AND MediaLoaded=TRUE AND MediaType LIKE 'Removable media%'").Get
            For Each queryPart In New ManagementObjectSearcher("ASSOCIATORS OF {Win32_DiskDrive.DeviceID='" & CStr(queryObj("DeviceID")) & "'} WHERE AssocClass = Win32_DiskDriveToDiskPartition").Get
                For Each queryDrive In New ManagementObjectSearcher("ASSOCIATORS OF {Win32_DiskPartition.DeviceID='" & CStr(queryPart("DeviceID")) & "'} WHERE AssocClass = Win32_LogicalDiskToPartition").Get
                    ' Control characters (codes 0 to 31) are stripped from the drive name and
                    ' label.
                    Dim name As String = Regex.Replace(CStr(queryDrive("Name")), "[\000-\037]", "")
                    Dim label As String = Regex.Replace(CStr(queryDrive("VolumeName")), "[\000-\037]", "")
                    ' OK holds when the file system name starts with "FAT", e.g. FAT32; an unformatted
                    ' partition has none and is listed with an empty type. Add throws on a repeated
                    ' drive letter.
                    Dim fileSystem As String = If(queryDrive("FileSystem"), "").ToString
                    RetVal.Add(name, New cUSBKey With {.Label = label, .OK = fileSystem.StartsWith("FAT"), .Type = fileSystem})
                Next
            Next
        Next
    End Sub

    Private Shared Sub ThreadWrapper(ByVal obj As Object)
        GetRemovableFatUSBDisks(DirectCast(obj, SortedDictionary(Of String, cUSBKey)))
    End Sub

    Public Shared ReadOnly Property RemovableFatUSBDisks() As SortedDictionary(Of String, cUSBKey)
        Get
            Dim RetVal As New SortedDictionary(Of String, cUSBKey)
            With New Thread(AddressOf ThreadWrapper)
                .Start(RetVal)
                ' Join waits at most 100 ms per pass so the UI message loop runs between waits,
                ' and the dictionary is returned only after the thread has finished filling it.
                Do Until .Join(100) = True
                    System.Windows.Forms.Application.DoEvents()
                Loop
            End With
            Return RetVal
        End Get
    End Property

End Class
