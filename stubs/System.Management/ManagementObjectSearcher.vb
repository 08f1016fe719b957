' Stand-in for the framework library System.Management (WMI), which Mono does not implement. It knows one
' USB key: the folder named by the environment variable CYMELIO_USBKEY, reported as a removable USB disk
' (Win32_DiskDrive) with one partition (Win32_DiskPartition) holding one FAT32 logical disk
' (Win32_LogicalDisk) whose Name is the folder's path and whose VolumeName is the folder's name (upper
' case, at most 11 characters), and as the Win32_Volume of that DriveLetter. Its Dismount ejects the key:
' from then on this process no longer reports it. With the variable CYMELIO_USBKEY_RAW set (not empty) the
' key is unformatted: its logical disk and volume have the FileSystem null, as WMI reports a raw partition.
' Queries: "SELECT * FROM Win32_DiskDrive|Win32_Volume [WHERE p=v AND p LIKE 'x%' ...]" and
' "ASSOCIATORS OF {class.DeviceID='id'} WHERE ..."; others throw.
Imports System.Text.RegularExpressions

Public Class ManagementObject
    Friend ReadOnly ClassName As String
    Friend ReadOnly Parent As ManagementObject
    Private ReadOnly m_Props As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

    ' props: name, value, name, value, ...
    Friend Sub New(className As String, parent As ManagementObject, ParamArray props() As Object)
        Me.ClassName = className
        Me.Parent = parent
        For i As Integer = 0 To props.Length - 1 Step 2
            m_Props(CStr(props(i))) = props(i + 1)
        Next
    End Sub

    Default Public ReadOnly Property Item(propertyName As String) As Object
        Get
            Return m_Props(propertyName)
        End Get
    End Property

    ' Win32_Volume.Dismount(Force, Permanent); 0 = done.
    Public Function InvokeMethod(methodName As String, args As Object()) As Object
        If ClassName <> "Win32_Volume" OrElse methodName <> "Dismount" Then Throw New NotSupportedException(ClassName & "." & methodName)
        ManagementObjectSearcher.Ejected.Add(CStr(Me("DriveLetter")))
        Return 0UI
    End Function
End Class

Public Class ManagementObjectCollection
    Inherits List(Of ManagementObject)
End Class

Public Class ObjectQuery
    Public Property QueryString As String
End Class

Public Class ManagementObjectSearcher
    Friend Shared Ejected As New HashSet(Of String)

    Public ReadOnly Property Query As New ObjectQuery

    Public Sub New(queryString As String)
        Query.QueryString = queryString
    End Sub

    ' The key's objects, none when the setting is empty, the folder is missing or the key was ejected.
    Private Shared Function KeyObjects() As List(Of ManagementObject)
        Dim l As New List(Of ManagementObject)
        Dim dir As String = (Environment.GetEnvironmentVariable("CYMELIO_USBKEY") & "").TrimEnd("/"c)
        If dir = "" OrElse Not IO.Directory.Exists(dir) OrElse Ejected.Contains(dir) Then Return l
        Dim fs As String = If(Environment.GetEnvironmentVariable("CYMELIO_USBKEY_RAW") <> "", Nothing, "FAT32")
        Dim label As String = IO.Path.GetFileName(dir).ToUpper
        If label.Length > 11 Then label = label.Substring(0, 11)
        Dim disk As New ManagementObject("Win32_DiskDrive", Nothing, "DeviceID", dir, "InterfaceType", "USB", "MediaLoaded", True, "MediaType", "Removable media")
        Dim part As New ManagementObject("Win32_DiskPartition", disk, "DeviceID", dir)
        l.AddRange({disk, part, New ManagementObject("Win32_LogicalDisk", part, "DeviceID", dir, "Name", dir, "VolumeName", label, "FileSystem", fs),
                    New ManagementObject("Win32_Volume", Nothing, "DriveLetter", dir, "Label", label, "FileSystem", fs)})
        Return l
    End Function

    Public Function [Get]() As ManagementObjectCollection
        Dim r As New ManagementObjectCollection
        Dim q As String = Query.QueryString
        Dim m As Match = Regex.Match(q, "^ASSOCIATORS OF \{(\w+)\.DeviceID='([^']*)'\}", RegexOptions.IgnoreCase)
        If m.Success Then
            r.AddRange(KeyObjects.Where(Function(o) o.Parent IsNot Nothing AndAlso o.Parent.ClassName = m.Groups(1).Value AndAlso CStr(o.Parent("DeviceID")) = m.Groups(2).Value))
            Return r
        End If
        m = Regex.Match(q, "^SELECT \* FROM (Win32_DiskDrive|Win32_Volume)(?: WHERE (.+))?$", RegexOptions.IgnoreCase)
        If Not m.Success Then Throw New NotSupportedException(q)
        For Each o As ManagementObject In KeyObjects()
            If o.ClassName <> m.Groups(1).Value Then Continue For
            Dim ok As Boolean = True
            For Each cond As String In Regex.Split(m.Groups(2).Value, " AND ", RegexOptions.IgnoreCase)
                Dim c As Match = Regex.Match(cond, "^\s*(\w+)\s*(=|LIKE)\s*'?([^']*)'?\s*$", RegexOptions.IgnoreCase)
                If Not c.Success Then Continue For
                Dim v As String = CStr(o(c.Groups(1).Value))
                If c.Groups(2).Value = "=" Then
                    ok = ok AndAlso String.Equals(v, c.Groups(3).Value, StringComparison.OrdinalIgnoreCase)
                Else
                    ok = ok AndAlso Regex.IsMatch(v, "^" & Regex.Escape(c.Groups(3).Value).Replace("%", ".*") & "$", RegexOptions.IgnoreCase)
                End If
            Next
            If ok Then r.Add(o)
        Next
        Return r
    End Function
End Class
