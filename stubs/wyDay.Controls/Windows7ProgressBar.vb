' Stand-in for the outside library wyDay.Controls (Windows7ProgressBar): a ProgressBar whose colour
' shows its State. There is no Windows taskbar here, so ShowInTaskbar and ContainerControl are only kept.
Imports System.Drawing
Imports System.Windows.Forms

Public Enum ProgressBarState
    Normal
    Paused
    [Error]
End Enum

Public Class Windows7ProgressBar
    Inherits ProgressBar

    Private m_State As ProgressBarState = ProgressBarState.Normal

    Public Sub New()
        ForeColor = Color.LimeGreen
    End Sub

    Public Property State As ProgressBarState
        Get
            Return m_State
        End Get
        Set(value As ProgressBarState)
            m_State = value
            Select Case value
                Case ProgressBarState.Paused : ForeColor = Color.Gold
                Case ProgressBarState.Error : ForeColor = Color.Red
                Case Else : ForeColor = Color.LimeGreen
            End Select
        End Set
    End Property

    Public Property ShowInTaskbar As Boolean

    Public Property ContainerControl As ContainerControl
End Class
