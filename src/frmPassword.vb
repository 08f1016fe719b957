''' <summary>
''' Login dialog that sets the global IsDebug and IsSupervisor flags from the typed password. On
''' load it shows a random six-digit code and derives a one-time password from it. Like the fixed
''' service password, that one-time password grants supervisor rights without debug. Pressing Enter
''' checks the password and closes the dialog; OK only checks it.
''' </summary>
Public Class frmPassword
    Dim r As Byte
    Dim sCode As String, sPwd_ As String

    Public Sub New()
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0F, 96.0F)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        InitializeComponent()
    End Sub

    Private Sub txtPassword_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPassword.KeyPress
        If e.KeyChar = vbCr Then ExamPwd() : Me.Close()
    End Sub

    Private Sub ExamPwd()
        ' Any other text clears both flags, so a wrong entry also drops rights granted earlier.
        If txtPassword.Text = My.Settings.PASSWORD_DEBUG Then
            IsDebug = True
            IsSupervisor = True
            LogEvent("Login Debug", EventLogEntryType.Information)
        ElseIf txtPassword.Text = My.Settings.PASSWORD_SERVICE Or txtPassword.Text = sPwd_ Then
            IsDebug = False
            IsSupervisor = True
            LogEvent("Login Superuser", EventLogEntryType.Information)
        Else
            IsDebug = False
            IsSupervisor = False
        End If
    End Sub

    Private Sub frmPassword_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim [sByte](0 To 5) As Byte, vEnc(0 To 5) As SByte, vDec(0 To 5) As SByte
        Dim rnd As New Random
        Dim lCode As UInteger
        Dim utf As Text.UTF8Encoding
        Dim wChar() As Byte

        txtPassword.Text = ""
        ResizeFontControls(Me)

        Randomize()
        lCode = CUInt(rnd.Next)
        ' Mod 10^6 keeps the value within 0–999999 and the format pads it with zeros, so the code
        ' is always six ASCII digits, giving six bytes below.
        sCode = (lCode Mod CULng(10 ^ 6)).ToString("000000")

        utf = New Text.UTF8Encoding
        wChar = utf.GetBytes(sCode.ToCharArray(), 0, 6)

        For ls1 As UInt16 = 0 To CUShort(wChar.Length - 1)
            vDec(ls1) = CSByte(wChar(ls1))
        Next
        ' Each password character is the absolute difference of two code digits' character codes.
        ' That value is 0–9 and is turned back into its digit character, so sPwd_ is also six
        ' digits.
        [sByte](0) = CByte(Asc(CStr(Math.Abs(vDec(0) - vDec(2)))))
        [sByte](1) = CByte(Asc(CStr(Math.Abs(vDec(1) - vDec(3)))))
        [sByte](2) = CByte(Asc(CStr(Math.Abs(vDec(5) - vDec(4)))))

        [sByte](3) = CByte(Asc(CStr(Math.Abs(vDec(4) - vDec(2)))))
        [sByte](4) = CByte(Asc(CStr(Math.Abs(vDec(3) - vDec(0)))))
        [sByte](5) = CByte(Asc(CStr(Math.Abs(vDec(1) - vDec(5)))))

        sPwd_ = utf.GetString([sByte], 0, 6)


        ' A user already in supervisor mode is shown a prompt instead of a code.
        If (IsSupervisor) Then lblCode.Text = My.Resources.sPressOkEnterUserMode Else lblCode.Text = My.Resources.sPasswordTypeCode &  sCode
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ExamPwd()

    End Sub

    Private Sub cmdKO_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKO.Click
        Me.Close()
    End Sub

    Private Sub frmPassword_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        txtPassword.Focus()
    End Sub
End Class
