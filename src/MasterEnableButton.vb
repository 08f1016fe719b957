''' <summary>
''' A command button with a shared master switch: while ButtonsEnabled is False every such button is
''' disabled; its own Enabled value comes back when the switch is turned on again.
''' </summary>
Public Class MasterEnableButton
    Inherits Button

    Private Shared m_ButtonsEnabled As Boolean = True
    Private Shared ReadOnly m_Buttons As New List(Of WeakReference)
    Private m_Enabled As Boolean = True

    Public Sub New()
        SyncLock m_Buttons
            m_Buttons.Add(New WeakReference(Me))
        End SyncLock
    End Sub

    Public Shared Property ButtonsEnabled As Boolean
        Get
            Return m_ButtonsEnabled
        End Get
        Set(value As Boolean)
            m_ButtonsEnabled = value
            SyncLock m_Buttons
                m_Buttons.RemoveAll(Function(w) Not w.IsAlive)
                For Each w As WeakReference In m_Buttons
                    CType(w.Target, MasterEnableButton)?.Apply()
                Next
            End SyncLock
        End Set
    End Property

    Public Shadows Property Enabled As Boolean
        Get
            Return m_Enabled
        End Get
        Set(value As Boolean)
            m_Enabled = value
            Apply()
        End Set
    End Property

    Private Sub Apply()
        If IsDisposed Then Return
        If InvokeRequired Then
            BeginInvoke(New MethodInvoker(AddressOf Apply))
        Else
            MyBase.Enabled = m_Enabled AndAlso m_ButtonsEnabled
        End If
    End Sub
End Class
