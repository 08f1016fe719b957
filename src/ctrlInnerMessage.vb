''' <summary>
''' Shows a notice panel centred inside a given parent control, with a message and an icon chosen by
''' message type, and can remove itself after a countdown. ShowMsg stores the parent, the parameter
''' and the countdown display flag, adds the panel to the parent, centres it and starts the timer.
''' Each one-second tick updates the text and lowers the count until Close runs. Close detaches the
''' panel from the parent and raises onFinishCounter with the stored text and parameter; disposing
''' the panel also runs Close. Colour and font changes are passed on to the inner label and icon.
''' </summary>
Public Class ctrlInnerMessage
    Public Enum eTypeMessage
        InfoIco = 0
        QuestionIco = 1
        WarningIco = 2
        ErrorIcon = 3
        ''' <summary>
        ''' Info and ErrInit are aliases that share the values of InfoIco and ErrorIcon, so they
        ''' select the same icons.
        ''' </summary>
        Info = InfoIco
        ErrInit = ErrorIcon
    End Enum
    ''' <summary>
    ''' Passes the panel's current size, so repeated calls keep whatever size was last set.
    ''' </summary>
    Public Sub ShowMsg(ByVal ctrParent As Control, Optional sMsg As String = Nothing, Optional type As eTypeMessage = -1, Optional CoundDown As Integer = 0, Optional parameter As Object = Nothing, Optional ShowCountDown As Boolean = True)
        ShowMsg(ctrParent, Me.Size, sMsg, type, CoundDown, parameter, ShowCountDown)
    End Sub
    ''' <summary>
    ''' A type of -1 keeps the current icon, and a null message keeps the current text. A CoundDown
    ''' of zero or less leaves the countdown as it was.
    ''' </summary>
    Public Sub ShowMsg(ByVal ctrParent As Control, sizeMsg As Size, Optional sMsg As String = Nothing, Optional type As eTypeMessage = -1, Optional CoundDown As Integer = 0, Optional parameter As Object = Nothing, Optional ShowCountDown As Boolean = True)
        m_control = ctrParent
        m_parameter = parameter
        m_ShowCountDown = ShowCountDown
        'aggiungo il messaggio al form
        If sMsg IsNot Nothing Then Me.Text = sMsg
        If Not type = -1 Then
            ' Cleared first, so the type's icon is drawn again even when the type is the same.
            m_TypeMsg = -1
            Me.TypeMessage = type
        End If
        m_control.Controls.Add(Me)
        Me.Size = sizeMsg
        ' The division gives a Double that is rounded to even when assigned: a parent 801 wide and
        ' a panel 300 wide give 250.5, which is stored as 250.
        Me.Left = (ctrParent.Width - Me.Width) / 2
        Me.Top = (ctrParent.Height - Me.Height) / 2
        If CoundDown > 0 Then Me.CountDown = CoundDown
        Me.ButtonClose.Visible = m_EnableClose
        Me.Show()
        ' Lets pending window messages run so the notice is painted before the caller goes on.
        My.Application.DoEvents()
    End Sub

    Public Sub Close()
        Hide()
        tCountDown.Enabled = False
        If m_control IsNot Nothing Then
            m_control.Controls.Remove(Me)
            m_control = Nothing
        End If
        ' Raised on every Close, whether it comes from the timer, a caller or disposal, with the
        ' text as set rather than the countdown text the timer displays.
        RaiseEvent onFinishCounter(Me, m_text, m_parameter)
    End Sub
    Event onFinishCounter(sender As Object, message As String, parameter As Object)

    Private Sub ctrlInnerMessage_BackColorChanged(sender As Object, e As EventArgs) Handles Me.BackColorChanged
        Me.Msg.BackColor = Me.BackColor
        Me.m_Icon.BackColor = Me.BackColor
        ' The icon is rendered against the back colour, so the type is cleared and then reassigned
        ' to make the setter draw the icon again.
        Dim type As eTypeMessage = m_TypeMsg
        m_TypeMsg = -1
        TypeMessage = type
    End Sub

    Private Sub ctrlInnerMessage_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        Close()
    End Sub

    Private Sub ctrlInnerMessage_FontChanged(sender As Object, e As EventArgs) Handles Me.FontChanged
        Me.Msg.Font = Me.Font
    End Sub

    Private Sub ctrlInnerMessage_ForeColorChanged(sender As Object, e As EventArgs) Handles Me.ForeColorChanged
        Me.Msg.ForeColor = Me.ForeColor
    End Sub

    Public Property Icon As Icon
        Get
            Return m_Icon.Icon
        End Get
        Set(value As Icon)
            m_Icon.Icon = value
        End Set
    End Property
    Private WithEvents tCountDown As Windows.Forms.Timer

    Dim m_text As String
    Dim m_control As Control
    Public Overrides Property Text As String
        Get
            Return m_text
        End Get
        Set(value As String)
            m_text = value
            Me.Msg.Text = m_text
        End Set
    End Property

    Dim m_CountDown As Integer = 0
    Public Property CountDown As Integer
        Get
            Return m_CountDown
        End Get
        Set(value As Integer)
            ' A positive value starts the one-second timer; zero or a negative value stops it
            ' without closing the panel.
            m_CountDown = value
            If m_CountDown > 0 Then
                tCountDown.Enabled = True
            Else
                tCountDown.Enabled = False
            End If
        End Set
    End Property

    Dim m_TypeMsg As eTypeMessage = -1
    Public Property TypeMessage As eTypeMessage
        Get
            Return m_TypeMsg
        End Get
        Set(value As eTypeMessage)
            ' Equal values skip the redraw, so callers that need a fresh icon set m_TypeMsg to -1
            ' first. Any value outside the four icon types, including -1, shows the blank icon.
            If Not value = m_TypeMsg Then
                m_TypeMsg = value
                Select Case m_TypeMsg
                    Case eTypeMessage.InfoIco
                        Me.Icon = GetResourceIcon(eHMI_Img.Srv_Information, New Size(48, 48), Me.BackColor)
                    Case eTypeMessage.QuestionIco
                        Me.Icon = GetResourceIcon(eHMI_Img.Srv_Question, New Size(48, 48), Me.BackColor)
                    Case eTypeMessage.WarningIco
                        Me.Icon = GetResourceIcon(eHMI_Img.Srv_Warning, New Size(48, 48), Me.BackColor)
                    Case eTypeMessage.ErrorIcon
                        Me.Icon = GetResourceIcon(eHMI_Img.Srv_Error, New Size(48, 48), Me.BackColor)
                    Case Else
                        Me.Icon = My.Resources.Blank
                End Select
            End If
        End Set
    End Property

    Dim m_ShowCountDown As Boolean = True

    Private Sub ctrlInnerMessage_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ' Centres the notice again, but only while it is attached to a parent, keeping its
        ' parameter and countdown display.
        If Me.m_control IsNot Nothing Then ShowMsg(m_control, parameter:=m_parameter, ShowCountDown:=m_ShowCountDown)
    End Sub

    Public Property AlignMsg As System.Drawing.ContentAlignment
        Get
            Return Msg.TextAlign
        End Get
        Set(value As System.Drawing.ContentAlignment)
            Msg.TextAlign = value
        End Set
    End Property
    Sub New()

        ' Chiamata richiesta dalla finestra di progettazione.
        InitializeComponent()
        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        m_control = Me.ParentForm
        Me.TypeMessage = eTypeMessage.InfoIco
        tCountDown = New Windows.Forms.Timer
        tCountDown.Enabled = False
        ' One tick per second, matching the seconds shown in the countdown text.
        tCountDown.Interval = 1000
        Me.Hide()
    End Sub

    Dim m_parameter As Object = Nothing

    ''' <summary>
    ''' Clicks on the inner label or the icon are raised as clicks of the panel itself.
    ''' </summary>
    Private Sub m_Click(sender As Object, e As EventArgs) Handles Msg.Click, m_Icon.Click
        Me.OnClick(e)
    End Sub

    Private Sub m_DoubleClick(sender As Object, e As EventArgs) Handles Msg.DoubleClick, m_Icon.DoubleClick
        Me.OnDoubleClick(e)
    End Sub

    ''' <summary>
    ''' With CountDown 3, the ticks show wait 3, 2 and 1 sec. The fourth tick finds the count at
    ''' zero and closes the panel, about four seconds after the start.
    ''' </summary>
    Private Sub tCountDown_Tick(sender As Object, e As EventArgs) Handles tCountDown.Tick
        If m_CountDown > 0 Then
            If m_ShowCountDown Then Me.Msg.Text = String.Format("{0}{2}wait {1} sec.", m_text, m_CountDown, vbNewLine)
            m_CountDown -= 1
        Else
            tCountDown.Enabled = False
            Close()
        End If
    End Sub
    ''' <summary>
    ''' Read by ShowMsg to decide whether ButtonClose is visible.
    ''' </summary>
    Dim m_EnableClose As Boolean = False
End Class
