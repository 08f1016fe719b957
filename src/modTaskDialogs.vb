''' <summary>
''' Message boxes of the program: a small modal dialog with the text, the icon and the buttons of
''' MessageBoxButtons, returning the DialogResult of the button pressed. The overload with a shown
''' handler lets the caller enable or press the first button while the box is open.
''' </summary>
Public Module modTaskDialogs

    Public Delegate Sub MessageBoxShownEventHandler(ByVal sender As Object, ByVal e As MessageBoxShownEventArgs)

    Public Function PrettyMessageBox(ByVal text As String, ByVal caption As String, ByVal buttons As MessageBoxButtons, ByVal icon As MessageBoxIcon) As DialogResult
        Return PrettyMessageBox(Nothing, text, caption, buttons, icon, Nothing)
    End Function

    Public Function PrettyMessageBox(ByVal owner As IWin32Window, ByVal text As String, ByVal caption As String, ByVal buttons As MessageBoxButtons, ByVal icon As MessageBoxIcon) As DialogResult
        Return PrettyMessageBox(owner, text, caption, buttons, icon, Nothing)
    End Function

    Public Function PrettyMessageBox(ByVal owner As IWin32Window, ByVal text As String, ByVal caption As String, ByVal buttons As MessageBoxButtons, ByVal icon As MessageBoxIcon, ByVal shown As MessageBoxShownEventHandler) As DialogResult
        Dim ctl As Control = TryCast(owner, Control)
        If ctl IsNot Nothing AndAlso ctl.InvokeRequired Then
            Return CType(ctl.Invoke(New Func(Of DialogResult)(Function() PrettyMessageBox(owner, text, caption, buttons, icon, shown))), DialogResult)
        End If
        Using frm As New Form, lbl As New Label, pic As New PictureBox
            frm.Text = caption
            frm.FormBorderStyle = FormBorderStyle.FixedDialog
            frm.MinimizeBox = False
            frm.MaximizeBox = False
            frm.ShowInTaskbar = (owner Is Nothing)
            frm.StartPosition = If(owner Is Nothing, FormStartPosition.CenterScreen, FormStartPosition.CenterParent)
            pic.SizeMode = PictureBoxSizeMode.AutoSize
            pic.Location = New Point(12, 12)
            Select Case icon
                Case MessageBoxIcon.Error : pic.Image = SystemIcons.Error.ToBitmap
                Case MessageBoxIcon.Warning : pic.Image = SystemIcons.Warning.ToBitmap
                Case MessageBoxIcon.Question : pic.Image = SystemIcons.Question.ToBitmap
                Case MessageBoxIcon.Information : pic.Image = SystemIcons.Information.ToBitmap
            End Select
            lbl.AutoSize = True
            ' Under Mono, GDI+ text fits its measure; TextRenderer's cuts the line's underscores off.
            lbl.UseCompatibleTextRendering = True
            lbl.MaximumSize = New Size(480, 0)
            lbl.Text = text
            lbl.Location = New Point(If(pic.Image Is Nothing, 12, 60), 16)
            Dim results As DialogResult()
            Select Case buttons
                Case MessageBoxButtons.OKCancel : results = {DialogResult.OK, DialogResult.Cancel}
                Case MessageBoxButtons.AbortRetryIgnore : results = {DialogResult.Abort, DialogResult.Retry, DialogResult.Ignore}
                Case MessageBoxButtons.YesNoCancel : results = {DialogResult.Yes, DialogResult.No, DialogResult.Cancel}
                Case MessageBoxButtons.YesNo : results = {DialogResult.Yes, DialogResult.No}
                Case MessageBoxButtons.RetryCancel : results = {DialogResult.Retry, DialogResult.Cancel}
                Case Else : results = {DialogResult.OK}
            End Select
            ' The buttons stand in a row at the bottom right, the first on the left.
            Dim textSize As Size = lbl.GetPreferredSize(New Size(480, 0))
            ' The label keeps this size: once shown, Mono's AutoSize measures fewer lines than it draws.
            lbl.AutoSize = False
            lbl.Size = textSize
            Dim top As Integer = Math.Max(textSize.Height, 32) + 28
            Dim width As Integer = Math.Max(lbl.Left + textSize.Width, 81 * results.Length) + 12
            Dim btns As New List(Of Button)
            For i As Integer = 0 To results.Length - 1
                btns.Add(New Button With {.Text = results(i).ToString, .DialogResult = results(i), .Size = New Size(75, 25),
                                          .Location = New Point(width - 81 * (results.Length - i), top)})
            Next
            frm.ClientSize = New Size(width + 6, top + 37)
            frm.Controls.AddRange(New Control() {pic, lbl})
            frm.Controls.AddRange(btns.ToArray)
            frm.AcceptButton = btns(0)
            If results.Contains(DialogResult.Cancel) Then frm.CancelButton = btns(results.ToList.IndexOf(DialogResult.Cancel))
            If shown IsNot Nothing Then
                AddHandler frm.Shown, Sub() shown(frm, New MessageBoxShownEventArgs(frm, btns))
            End If
            Return frm.ShowDialog(owner)
        End Using
    End Function
End Module

''' <summary>
''' The open box of PrettyMessageBox: its first button can be enabled or pressed from any thread;
''' once the box is closed these do nothing.
''' </summary>
Public Class MessageBoxShownEventArgs
    Inherits EventArgs

    Public Enum eChooseButtons
        first = 0
        second = 1
        third = 2
    End Enum

    Private ReadOnly m_Form As Form
    Private ReadOnly m_Buttons As List(Of Button)

    Public Sub New(ByVal frm As Form, ByVal buttons As List(Of Button))
        m_Form = frm
        m_Buttons = buttons
    End Sub

    Private Sub OnForm(ByVal a As Action)
        If m_Form.IsDisposed OrElse Not m_Form.IsHandleCreated Then Return
        If m_Form.InvokeRequired Then m_Form.BeginInvoke(a) Else a()
    End Sub

    Public WriteOnly Property FirstButtonEnabled As Boolean
        Set(value As Boolean)
            OnForm(Sub() m_Buttons(0).Enabled = value)
        End Set
    End Property

    Public Sub PressButton(ByVal button As eChooseButtons)
        If button < m_Buttons.Count Then OnForm(Sub() m_Buttons(button).PerformClick())
    End Sub
End Class
