''' <summary>
''' Finds and shows a reflash wizard form by name. The instrument name is appended to a fixed
''' type-name prefix and looked up in the running assembly, so supporting an instrument means adding
''' a form class with the matching name.
''' </summary>
Friend Class ReflashWizard
    Protected F As frmUpdater

    Public Shared Function IsInstrumentSupported(InstrName As String) As Boolean
        Try
            Return Reflection.Assembly.GetExecutingAssembly().GetType("ZenriVia25Service.frmWizReflashBL_" & InstrName) IsNot Nothing
        Catch ex As Exception
            Return False
        End Try
    End Function

    Protected Shared Function GetWizardForm(InstrName As String, Optional F As Form = Nothing) As Form
        Dim wizard As Form = Nothing
        Try
            wizard = CType(Reflection.Assembly.GetExecutingAssembly().CreateInstance("ZenriVia25Service.frmWizReflashBL_" & InstrName), Form)
            ' CreateInstance returns Nothing for an unknown name. With an owner form, this becomes
            ' an exception so the user sees an error box; without one, Nothing is returned
            ' silently.
            If wizard Is Nothing And F IsNot Nothing Then Throw New Exception("wizard class not found")
        Catch ex As Exception
            If F IsNot Nothing Then
                PrettyMessageBox(F, My.Resources.sErrorLocatingAppropriateWizard, F.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                LogEvent(ex, "")
            End If
            Return Nothing
        End Try
        Return wizard
    End Function

    Public Sub New(F As frmUpdater)
        Me.F = F

    End Sub

    Public Sub Run(InstrName As String)
        Dim W As Form = GetWizardForm(InstrName, F)
        If W IsNot Nothing Then W.ShowDialog()
    End Sub

End Class
