' ****************************************************
' IPAddressControls
' ****************************************************
Partial Class IPAddressControl

    Public Sub New()
        InitializeComponent()
    End Sub
    Protected Overrides ReadOnly Property CreateParams() As System.Windows.Forms.CreateParams
        Get
            Dim cpr As CreateParams = MyBase.CreateParams
            ' Creates the native Windows IP address control, so that window class handles entry of
            ' the four fields.
            cpr.ClassName = "SysIPAddress32"
            Return cpr
        End Get
    End Property
    Public Overrides Property Font() As Drawing.Font
        Get
            Return MyBase.Font
        End Get
        Set(ByVal value As Drawing.Font)
            ' Stores a copy, so the control's font does not rest on the caller's instance.
            MyBase.Font = CType(value.Clone, Drawing.Font)
        End Set
    End Property
    Protected Overrides Function IsInputKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
        ' Left and Right reach the control instead of moving focus.
        Return MyBase.IsInputKey(keyData) OrElse keyData = Keys.Left OrElse keyData = Keys.Right
    End Function
End Class
