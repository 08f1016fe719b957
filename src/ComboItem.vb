''' <summary>
''' Pairs a display name with a code string. ToString returns the name, so a list control shows the
''' name while Code carries the value.
''' </summary>
Public Class ComboItem
    Private msCode As String
    Private msItem As String
    Public Sub New(ByVal sItem As String, ByVal sCode As String)
        msCode = sCode
        msItem = sItem
    End Sub
    Public Property Name() As String
        Get
            Return msItem
        End Get
        Set(value As String)
            msItem = value
        End Set
    End Property
    Public Property Code() As String
        Get
            Return msCode
        End Get
        Set(value As String)
            msCode = value
        End Set
    End Property
    Public Overrides Function ToString() As String
        Return msItem
    End Function
End Class
