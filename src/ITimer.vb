' Declares a timer contract with a Tick event, using the usual sender and EventArgs signature, and
' read-write Enabled and Interval properties. Code written against ITimer can then work with any
' class that implements these three members.
Imports System.Threading

''-------------------------------------------------------------------------------------------------
''-------------------------------------------------------------------------------------------------
''-------------------------------------------------------------------------------------------------
Public Interface ITimer

    Event Tick(ByVal sender As Object, ByVal e As EventArgs)
    '----------------------------------------------
    Property Enabled As Boolean
    Property Interval() As Integer
    '----------------------------------------------

End Interface
''-------------------------------------------------------------------------------------------------
''-------------------------------------------------------------------------------------------------
''-----------------------------------------------------------------------------------------------
