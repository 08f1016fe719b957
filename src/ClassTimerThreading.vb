Imports System.Runtime.InteropServices
Imports System
Imports System.Threading
Imports System.Threading.CancellationTokenSource

Imports System.Windows.Forms
Imports System.Drawing
Imports Ionic
''' <summary>
''' Ticks come from a thread-pool timer. Tick is raised through m_form's Invoke when it has a usable
''' handle, and otherwise on the pool thread.
''' </summary>
Public Class ClassTimerThreading
    Implements ITimer
    Implements IDisposable
    Private m_th As System.Threading.Timer
    Dim m_enabled As Boolean = False
    Private m_interval As Integer = 500
    Dim m_form As Form
    Dim m_interactive As Boolean = False

    Sub New(Optional ByVal interactive As Boolean = False)
        m_interactive = interactive
        If interactive Then
            m_form = New Form
            m_form.Visible = False
            m_form.ShowInTaskbar = False
            ' Reading Handle creates it on this thread, so TimerTick can Invoke the hidden form.
            Dim hWnd As IntPtr = m_form.Handle
        End If
    End Sub
    Sub New(ByVal frm As Control)
        m_interactive = False
        m_form = frm
    End Sub
    Private Sub onTick(sender As Object, e As EventArgs)
        ' Overlapping ticks are dropped rather than queued while a Tick handler is still running;
        ' the flag is taken in one step, so two pool threads cannot both pass.
        Static TickRunning As Integer
        If m_enabled AndAlso Interlocked.CompareExchange(TickRunning, 1, 0) = 0 Then
            RaiseEvent Tick(sender, e)
            TickRunning = 0
        End If

    End Sub

    Private Sub TimerTick(ByVal stateInfo As Object)
        Try
            If m_enabled AndAlso Not disposedValue Then
                If (m_form IsNot Nothing AndAlso (Not m_form.IsDisposed And Not m_form.Disposing And m_form.IsHandleCreated)) Then
                    ' Invoke blocks the pool thread until the handler finishes on the UI thread.
                    m_form.Invoke(New TickHandler(AddressOf onTick), Me, New EventArgs)
                Else
                    onTick(Me, New EventArgs)
                End If
            End If

        Catch ex As Exception
            ' Handler exceptions are only printed, and later ticks still fire.
            Debug.Print(ex.ToString)
        End Try
    End Sub
#Region "Implements ITimer"
    Public Property Enabled As Boolean Implements ITimer.Enabled
        Get
            Return m_enabled
        End Get
        Set(ByVal value As Boolean)
            If value And Not m_enabled Then
                ' m_interval is read only here. Changing Interval while enabled has no effect
                ' until the timer is disabled and enabled again.
                m_th = New System.Threading.Timer(New System.Threading.TimerCallback(AddressOf TimerTick), m_enabled, m_interval, m_interval)
            ElseIf Not value And m_enabled Then
                m_th.Dispose()
                m_th = Nothing

            End If
            m_enabled = value
        End Set
    End Property

    Public Property Interval As Integer Implements ITimer.Interval
        Get
            Return m_interval
        End Get
        Set(ByVal value As Integer)
            m_interval = value
        End Set
    End Property

    Event Tick(ByVal sender As Object, ByVal e As EventArgs) Implements ITimer.Tick
#End Region
#Region "IDisposable Support"
    Private disposedValue As Boolean ' Per rilevare chiamate ridondanti

    Delegate Sub TickHandler(ByVal sender As Object, ByVal e As System.EventArgs)
    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            Me.Enabled = False
            Try

                ' Only a form this class created is closed. A control passed in is left to its
                ' owner.
                If m_interactive Then m_form.Close()
                m_form = Nothing
            Catch ex As Exception

            End Try
        End If
        Me.disposedValue = True
    End Sub

    ' Questo codice è aggiunto da Visual Basic per implementare in modo corretto il modello Disposable.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Non modificare questo codice. Inserire il codice di pulitura in Dispose(disposing As Boolean).
        Dispose(True)
        GC.SuppressFinalize(Me)

    End Sub
#End Region
End Class
