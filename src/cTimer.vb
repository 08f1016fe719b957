''' <summary>
''' Millisecond stopwatch: TmStart or TmSet restarts it, TmRead gives the elapsed time, and TmTst
''' stays True until the limit set by TmSet passes.
''' </summary>
Public Class cTimer
Private tStart As DateTime
Private iTime As ULong
Private tsStart As TimeSpan

Public Sub TmStart()
   tStart = Now
   tsStart = New TimeSpan(tStart.Ticks)
End Sub

Public Sub TmSet(ByVal iTm As UInteger)
   tStart = Now
   iTime = iTm
End Sub

Public Function TmTst() As Boolean
    Return (DateAndTime.Now - tStart).TotalMilliseconds <= iTime
End Function

Public Function TmRead() As ULong
    Return CULng((Now - tStart).TotalMilliseconds())
End Function

End Class
