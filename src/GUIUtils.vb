Imports System.Threading
''' <summary>
''' Waits that keep the user interface answering: on the UI thread the message loop is pumped while
''' waiting; on other threads they are plain waits.
''' </summary>
Public Module GUIUtils
    Private Const PUMP_STEP_MS As Integer = 10

    ''' <summary>
    ''' True when the handle is signalled within timeoutMs. stepMs is the pumping step (0 = 10 ms);
    ''' maxSteps stops the wait after that many steps (0 = no such limit).
    ''' </summary>
    Public Function WaitOne(ByVal h As WaitHandle, ByVal timeoutMs As Integer, ByVal stepMs As Integer, ByVal maxSteps As Integer) As Boolean
        If Not OnUIThread() Then Return h.WaitOne(timeoutMs)
        If stepMs <= 0 Then stepMs = PUMP_STEP_MS
        Dim sw As Stopwatch = Stopwatch.StartNew
        Dim n As Integer = 0
        Do
            If h.WaitOne(stepMs) Then Return True
            Application.DoEvents()
            n += 1
        Loop While sw.ElapsedMilliseconds < timeoutMs AndAlso (maxSteps <= 0 OrElse n < maxSteps)
        Return h.WaitOne(0)
    End Function

    ' The thread of the open forms. (Mono's Application.MessageLoop turns False for good once a modal
    ' dialog has closed.)
    Private Function OnUIThread() As Boolean
        Return Application.OpenForms.Count > 0 AndAlso Not Application.OpenForms(0).InvokeRequired
    End Function

    Public Sub Sleep(ByVal ms As Integer)
        If Not OnUIThread() Then
            Thread.Sleep(ms)
            Return
        End If
        Dim sw As Stopwatch = Stopwatch.StartNew
        Do While sw.ElapsedMilliseconds < ms
            Application.DoEvents()
            Thread.Sleep(Math.Min(PUMP_STEP_MS, Math.Max(0, ms - CInt(sw.ElapsedMilliseconds))))
        Loop
    End Sub
End Module
