Namespace VMInstruments

    ''' <summary>
    ''' A version as the devices and the version texts give it: SwVersion is major * 10 + minor and
    ''' SwRevision the date word in the device layout (GetFmtVersion / GetFmtRevision). Texts that are
    ''' not versions ("", "Error", "B.L.") give 0. Versions order by SwVersion, then by date.
    ''' </summary>
    Public Class DeviceVersion
        Public SwVersion As UInt16
        Public SwRevision As UInt16
        Public sVersion As String = ""

        Public Sub New()
        End Sub

        Public Sub New(ByVal sVer As String)
            sVersion = If(sVer, "")
            SwVersion = GetFmtVersion(sVersion)
            SwRevision = GetFmtRevision(sVersion)
        End Sub

        Private Shared Function Compare(ByVal a As DeviceVersion, ByVal b As DeviceVersion) As Integer
            If a.SwVersion <> b.SwVersion Then Return a.SwVersion.CompareTo(b.SwVersion)
            Return GetFmtRevision(a.SwRevision).CompareTo(GetFmtRevision(b.SwRevision))
        End Function

        Public Shared Operator >(ByVal a As DeviceVersion, ByVal b As DeviceVersion) As Boolean
            Return Compare(a, b) > 0
        End Operator
        Public Shared Operator <(ByVal a As DeviceVersion, ByVal b As DeviceVersion) As Boolean
            Return Compare(a, b) < 0
        End Operator
        Public Shared Operator >=(ByVal a As DeviceVersion, ByVal b As DeviceVersion) As Boolean
            Return Compare(a, b) >= 0
        End Operator
        Public Shared Operator <=(ByVal a As DeviceVersion, ByVal b As DeviceVersion) As Boolean
            Return Compare(a, b) <= 0
        End Operator
        Public Shared Operator =(ByVal a As DeviceVersion, ByVal b As DeviceVersion) As Boolean
            Return Compare(a, b) = 0
        End Operator
        Public Shared Operator <>(ByVal a As DeviceVersion, ByVal b As DeviceVersion) As Boolean
            Return Compare(a, b) <> 0
        End Operator

        Public Overrides Function ToString() As String
            Return sVersion
        End Function
    End Class

    ''' <summary>
    ''' Progress of a memory read or write: Progress from 0 to below 1, Key the instrument's key.
    ''' </summary>
    Public Class EventProgressArgs
        Inherits EventArgs
        Public ReadOnly Progress As Single
        Public ReadOnly Key As String

        Public Sub New(ByVal progress As Single, ByVal key As String)
            Me.Progress = progress
            Me.Key = key
        End Sub
    End Class

End Namespace
