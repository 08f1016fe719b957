''' <summary>
''' Standard sender and event-args signature for events declared with this delegate.
''' </summary>
Public Delegate Sub CommandReceivedEventHandler(sender As Object, e As CommandReceivedEventArgs)
