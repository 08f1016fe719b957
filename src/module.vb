''' <summary>
''' Standard sender and event-args signature for events declared with this delegate.
''' </summary>
Public Delegate Sub CommandReceivedEventHandler(sender As Object, e As CommandReceivedEventArgs)

''' <summary>
''' Arguments of a received command.
''' </summary>
Public Class CommandReceivedEventArgs
    Inherits EventArgs
End Class
