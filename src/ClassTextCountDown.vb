' Shows a countdown on any object that exposes Text and ForeColor properties, such as a Windows
' Forms control. On each timer tick it appends a separator, the remaining count and a unit to the
' text the object had at construction. The properties are reached by reflection, so the object
' needs no common base type. Each tick raises onTickEvent, whose handlers can cancel the text
' update, then writes the text and decrements the count. When the count reaches zero it stops and
' raises onStopEvent. The timer period is always one unit of the chosen interval type.
Imports System.Windows.Forms
Imports System.Drawing

Public Class ClassTextCountDown
    Enum eTypeInterval As Integer
        Minutes = 0
        Seconds = 1
        MilliSeconds = 2
    End Enum


    ''' <summary>
    ''' A Windows Forms timer raises Tick on the UI thread, so the tick handler can set control
    ''' properties directly.
    ''' </summary>
    Private WithEvents timer As New Timer
    Dim m_CountDown As Integer = 0
    Dim m_TypeInterval As eTypeInterval = eTypeInterval.Seconds
    Private m_separator As String = " .. "
    Private m_Message As Object
    Private m_MessageOriginal As String = ""
    Private m_wparams As Object

    Event onStopEvent(sender As Object, message As String, wparam As Object)
    Event onStartEvent(sender As Object, message As String, wparam As Object)
    Event onTickEvent(sender As Object, message As Object, wparam As Object, ByRef cancel As Boolean)

    Sub New(Message As Object, CountDown As Integer, Optional Interval As eTypeInterval = eTypeInterval.Seconds, Optional wparams As Object = Nothing)
        timer.Enabled = False
        TypeInterval = Interval
        m_CountDown = CountDown
        m_wparams = wparams
        m_Message = Message
        ' Message must expose a readable Text property; its current value becomes the base text
        ' for every tick.
        m_MessageOriginal = ObjectProperty("Text")

    End Sub
    Private Property ObjectProperty(NameProperty As String) As Object
        Get
            ' A property name the object lacks makes GetProperty return Nothing, so the call that
            ' follows throws NullReferenceException.
            Return m_Message.GetType.GetProperty(NameProperty).GetValue(m_Message, Nothing)
        End Get
        Set(ByVal value As Object)
            m_Message.GetType.GetProperty(NameProperty).SetValue(m_Message, value, Nothing)
        End Set
    End Property

    Property TypeInterval As eTypeInterval
        Get
            Return m_TypeInterval
        End Get
        Set(ByVal value As eTypeInterval)
            m_TypeInterval = value
            ' Changing the unit resets the period to one unit of it and overwrites any earlier
            ' Interval value, so set TypeInterval before Interval.
            Interval = 1
        End Set
    End Property

    ReadOnly Property Status As Boolean
        Get
            Return timer.Enabled
        End Get
    End Property

    Public Property Interval As Integer
        Get
            Dim iValue As Integer = 0
            Select Case m_TypeInterval
                ' The division yields a Double that is rounded on assignment, so 90000 ms read in
                ' minutes gives 1.5, which rounds to 2.
                Case eTypeInterval.Minutes : iValue = timer.Interval / 60 / 1000
                Case eTypeInterval.Seconds : iValue = timer.Interval / 1000
                Case eTypeInterval.MilliSeconds : iValue = timer.Interval

            End Select
            Return iValue
        End Get

        Set(ByVal value As Integer)
            Dim iValue As Integer = 0
            Select Case m_TypeInterval
                ' A value of 2 in minutes sets the timer to 120000 ms.
                Case eTypeInterval.Minutes : iValue = value * 60 * 1000
                Case eTypeInterval.Seconds : iValue = value * 1000
                Case eTypeInterval.MilliSeconds : iValue = value

            End Select
            timer.Interval = iValue
        End Set
    End Property

    Public Property CountDown As Integer
        Get
            Return m_CountDown
        End Get
        Set(ByVal value As Integer)
            m_CountDown = value
        End Set
    End Property

    ''' <summary>
    ''' Start does not restore CountDown; after a finished run, set it again, or the next tick shows
    ''' 0 and stops.
    ''' </summary>
    Public Sub Start()
        timer.Enabled = True
        ' Start handlers receive the original text, as stop handlers do.
        RaiseEvent onStartEvent(Me, m_MessageOriginal, m_wparams)

    End Sub

    Public Sub [Stop]()
        timer.Enabled = False
        RaiseEvent onStopEvent(Me, m_MessageOriginal, m_wparams)
    End Sub

    Public Property Color As Color
        Get
            Return ObjectProperty("ForeColor")
        End Get

        Set(ByVal value As Color)
            ObjectProperty("ForeColor") = value
        End Set
    End Property

    Public Property Text As String
        Get
            Return m_MessageOriginal
        End Get
        Set(value As String)
            m_MessageOriginal = value
            ' The new base text is written at once, and later ticks append the count to it.
            ObjectProperty("Text") = m_MessageOriginal
        End Set
    End Property

    Property separator As String
        Get
            Return m_separator
        End Get
        Set(value As String)
            m_separator = value
        End Set
    End Property

    Private Sub timer_Tick(sender As Object, e As EventArgs) Handles timer.Tick
        Dim cancel As Boolean = False
        Dim msgTime As String = "sec."
        ' Handlers receive the target object, not its text. Setting cancel to True keeps their own
        ' text, but the count still decreases.
        RaiseEvent onTickEvent(Me, m_Message, m_wparams, cancel)

        Select Case m_TypeInterval
            Case eTypeInterval.MilliSeconds : msgTime = "msec."
            Case eTypeInterval.Seconds : msgTime = "sec."
            Case eTypeInterval.Minutes : msgTime = "min."
        End Select

        If Not cancel Then
            Try
                ' With base text "Wait", separator " .. ", a count of 5 and seconds, this gives
                ' "Wait .. 5sec.".
                ObjectProperty("Text") = String.Format("{0}{2}{1}{3}", m_MessageOriginal, m_CountDown, m_separator, msgTime)
            Catch ex As Exception
                Debug.Print("TextCountDown: Oggetto non supportato!!!")
            End Try
        End If
        ' The count decrements after it is shown, so starting at 3 shows 3, 2 and 1, then stops;
        ' Stop leaves the last text in place.
        m_CountDown -= 1
        If m_CountDown <= 0 Then
            [Stop]()
        End If
    End Sub

End Class
