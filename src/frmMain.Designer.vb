<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.lstStrums = New CymeLio.ctrlCustomListCheck()
        Me.pnlInfoFW = New System.Windows.Forms.Panel()
        Me.picWarning = New System.Windows.Forms.PictureBox()
        Me.lblUpdatePhaseDescri = New System.Windows.Forms.Label()
        Me.pbGlobalProgress = New wyDay.Controls.Windows7ProgressBar()
        Me.tmrBlinkText = New System.Windows.Forms.Timer(Me.components)
        Me.pnlLogin = New System.Windows.Forms.Panel()
        Me.lblUser = New System.Windows.Forms.Label()
        Me.lblMessage = New System.Windows.Forms.Label()
        Me.pnlCommands = New System.Windows.Forms.Panel()
        Me.pnlKeys = New System.Windows.Forms.Panel()
        Me.cmdF1 = New CymeLio.MasterEnableButton()
        Me.cmdF2 = New CymeLio.MasterEnableButton()
        Me.cmdF3 = New CymeLio.MasterEnableButton()
        Me.cmdF4 = New CymeLio.MasterEnableButton()
        Me.cmdF5 = New CymeLio.MasterEnableButton()
        Me.cmdF6 = New CymeLio.MasterEnableButton()
        Me.cmdF7 = New CymeLio.MasterEnableButton()
        Me.cmdF8 = New CymeLio.MasterEnableButton()
        Me.cmdF9 = New CymeLio.MasterEnableButton()
        Me.cmdF10 = New CymeLio.MasterEnableButton()
        Me.pnlInfoFW.SuspendLayout()
        CType(Me.picWarning, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlLogin.SuspendLayout()
        Me.pnlCommands.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlLogin
        '
        Me.pnlLogin.Controls.Add(Me.lblUser)
        Me.pnlLogin.Controls.Add(Me.lblMessage)
        Me.pnlLogin.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlLogin.Height = 28
        Me.pnlLogin.Name = "pnlLogin"
        Me.lblUser.Dock = System.Windows.Forms.DockStyle.Right
        Me.lblUser.Width = 160
        Me.lblUser.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblUser.Name = "lblUser"
        Me.lblMessage.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblMessage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblMessage.Name = "lblMessage"
        '
        'lstStrums
        '
        Me.lstStrums.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lstStrums.Location = New System.Drawing.Point(8, 32)
        Me.lstStrums.Size = New System.Drawing.Size(768, 400)
        Me.lstStrums.FullRowSelect = True
        Me.lstStrums.HideSelection = False
        Me.lstStrums.Name = "lstStrums"
        '
        'pnlInfoFW
        '
        Me.pnlInfoFW.Anchor = CType(System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.pnlInfoFW.Controls.Add(Me.picWarning)
        Me.pnlInfoFW.Controls.Add(Me.lblUpdatePhaseDescri)
        Me.pnlInfoFW.Controls.Add(Me.pbGlobalProgress)
        Me.pnlInfoFW.Location = New System.Drawing.Point(8, 372)
        Me.pnlInfoFW.Size = New System.Drawing.Size(768, 60)
        Me.pnlInfoFW.Name = "pnlInfoFW"
        Me.pnlInfoFW.Visible = False
        Me.picWarning.Location = New System.Drawing.Point(4, 6)
        Me.picWarning.Size = New System.Drawing.Size(48, 48)
        Me.picWarning.Name = "picWarning"
        Me.lblUpdatePhaseDescri.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lblUpdatePhaseDescri.Location = New System.Drawing.Point(60, 4)
        Me.lblUpdatePhaseDescri.Size = New System.Drawing.Size(700, 24)
        Me.lblUpdatePhaseDescri.Name = "lblUpdatePhaseDescri"
        Me.pbGlobalProgress.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.pbGlobalProgress.ContainerControl = Me
        Me.pbGlobalProgress.Location = New System.Drawing.Point(60, 32)
        Me.pbGlobalProgress.Size = New System.Drawing.Size(700, 20)
        Me.pbGlobalProgress.Name = "pbGlobalProgress"
        '
        'tmrBlinkText
        '
        Me.tmrBlinkText.Interval = 500
        '
        'pnlCommands
        '
        Me.pnlCommands.Controls.AddRange(New System.Windows.Forms.Control() {Me.cmdF1, Me.cmdF2, Me.cmdF3, Me.cmdF4, Me.cmdF5, Me.cmdF6, Me.cmdF7, Me.cmdF8, Me.cmdF9, Me.cmdF10})
        Me.pnlCommands.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlCommands.Height = 64
        Me.pnlCommands.Name = "pnlCommands"
        Me.pnlKeys.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlKeys.Height = 18
        Me.pnlKeys.Name = "pnlKeys"
        Dim cmds As MasterEnableButton() = {Me.cmdF1, Me.cmdF2, Me.cmdF3, Me.cmdF4, Me.cmdF5, Me.cmdF6, Me.cmdF7, Me.cmdF8, Me.cmdF9, Me.cmdF10}
        For i As Integer = 0 To cmds.Length - 1
            cmds(i).Name = "cmdF" & (i + 1)
            cmds(i).Location = New System.Drawing.Point(8 + i * 77, 4)
            cmds(i).Size = New System.Drawing.Size(72, 56)
            cmds(i).TabIndex = i
            cmds(i).UseVisualStyleBackColor = True
            Dim lbl As New System.Windows.Forms.Label With {.Name = "lblF" & (i + 1), .Text = "F" & (i + 1),
                .Location = New System.Drawing.Point(8 + i * 77, 0), .Size = New System.Drawing.Size(72, 18),
                .TextAlign = System.Drawing.ContentAlignment.MiddleCenter}
            Me.pnlKeys.Controls.Add(lbl)
        Next
        '
        'frmMain
        '
        Me.ClientSize = New System.Drawing.Size(784, 520)
        Me.Controls.Add(Me.lstStrums)
        Me.Controls.Add(Me.pnlInfoFW)
        Me.Controls.Add(Me.pnlLogin)
        Me.Controls.Add(Me.pnlKeys)
        Me.Controls.Add(Me.pnlCommands)
        Me.KeyPreview = True
        Me.MinimumSize = New System.Drawing.Size(800, 400)
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.pnlInfoFW.ResumeLayout(False)
        CType(Me.picWarning, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlLogin.ResumeLayout(False)
        Me.pnlCommands.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents lstStrums As CymeLio.ctrlCustomListCheck
    Friend WithEvents pnlInfoFW As System.Windows.Forms.Panel
    Friend WithEvents picWarning As System.Windows.Forms.PictureBox
    Friend WithEvents lblUpdatePhaseDescri As System.Windows.Forms.Label
    Friend WithEvents pbGlobalProgress As wyDay.Controls.Windows7ProgressBar
    Friend WithEvents tmrBlinkText As System.Windows.Forms.Timer
    Friend WithEvents pnlLogin As System.Windows.Forms.Panel
    Friend WithEvents lblUser As System.Windows.Forms.Label
    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents pnlCommands As System.Windows.Forms.Panel
    Friend WithEvents pnlKeys As System.Windows.Forms.Panel
    Friend WithEvents cmdF1 As CymeLio.MasterEnableButton
    Friend WithEvents cmdF2 As CymeLio.MasterEnableButton
    Friend WithEvents cmdF3 As CymeLio.MasterEnableButton
    Friend WithEvents cmdF4 As CymeLio.MasterEnableButton
    Friend WithEvents cmdF5 As CymeLio.MasterEnableButton
    Friend WithEvents cmdF6 As CymeLio.MasterEnableButton
    Friend WithEvents cmdF7 As CymeLio.MasterEnableButton
    Friend WithEvents cmdF8 As CymeLio.MasterEnableButton
    Friend WithEvents cmdF9 As CymeLio.MasterEnableButton
    Friend WithEvents cmdF10 As CymeLio.MasterEnableButton
End Class
