''' <summary>
''' Sets the form's window icon from the Balance resource when it loads.
''' </summary>
Public NotInheritable Class frmSplash
    Private Sub Form_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.Icon = My.Resources.Balance
    End Sub
End Class
