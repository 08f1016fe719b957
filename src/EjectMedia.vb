Imports System.Management
''' <summary>
''' Safe removal of a removable drive: its volume is dismounted through WMI (Win32_Volume.Dismount).
''' </summary>
Friend Class EjectMedia
    Public Shared Function EjectDisk(ByVal drive As String) As Boolean
        Try
            Dim letter As String = drive.TrimEnd("\"c, "/"c)
            For Each vol As ManagementObject In New ManagementObjectSearcher("SELECT * FROM Win32_Volume WHERE DriveLetter='" & letter & "'").Get
                Return CUInt(vol.InvokeMethod("Dismount", New Object() {True, False})) = 0
            Next
        Catch ex As Exception
            LogEvent(String.Format("Eject {0}: {1}", drive, ex.Message), EventLogEntryType.Error)
        End Try
        Return False
    End Function
End Class
