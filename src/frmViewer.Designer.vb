<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmViewer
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
        Me.lblFile = New System.Windows.Forms.Label()
        Me.LblMode = New System.Windows.Forms.Label()
        Me.LblServiceVer = New System.Windows.Forms.Label()
        Me.lstStrums = New CymeLio.ctrlCustomListCheck()
        Me.pnlCommands = New System.Windows.Forms.Panel()
        Me.cmdF1 = New System.Windows.Forms.Button()
        Me.cmdF2 = New System.Windows.Forms.Button()
        Me.pnlKeys = New System.Windows.Forms.Panel()
        Me.lblF1 = New System.Windows.Forms.Label()
        Me.lblF2 = New System.Windows.Forms.Label()
        Me.pnlCommands.SuspendLayout()
        Me.pnlKeys.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblFile, LblMode, LblServiceVer
        '
        Me.lblFile.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblFile.ForeColor = System.Drawing.Color.Blue
        Me.lblFile.Location = New System.Drawing.Point(8, 8)
        Me.lblFile.Size = New System.Drawing.Size(744, 22)
        Me.lblFile.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblFile.Name = "lblFile"
        Me.LblMode.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblMode.ForeColor = System.Drawing.Color.Blue
        Me.LblMode.Location = New System.Drawing.Point(8, 34)
        Me.LblMode.Size = New System.Drawing.Size(590, 22)
        Me.LblMode.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LblMode.Name = "LblMode"
        Me.LblServiceVer.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblServiceVer.ForeColor = System.Drawing.Color.Blue
        Me.LblServiceVer.Location = New System.Drawing.Point(606, 34)
        Me.LblServiceVer.Size = New System.Drawing.Size(146, 22)
        Me.LblServiceVer.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.LblServiceVer.Name = "LblServiceVer"
        '
        'lstStrums
        '
        Me.lstStrums.BackgroundAlpha = 85
        Me.lstStrums.BackgroundImage = My.Resources.Resources.Logo_e_Balance
        Me.lstStrums.CheckBoxes = True
        Me.lstStrums.FullRowSelect = True
        Me.lstStrums.HideSelection = False
        Me.lstStrums.Location = New System.Drawing.Point(8, 62)
        Me.lstStrums.Size = New System.Drawing.Size(744, 280)
        Me.lstStrums.Name = "lstStrums"
        '
        'pnlCommands, pnlKeys
        '
        Me.pnlCommands.Controls.Add(Me.cmdF1)
        Me.pnlCommands.Controls.Add(Me.cmdF2)
        Me.pnlCommands.Location = New System.Drawing.Point(8, 350)
        Me.pnlCommands.Size = New System.Drawing.Size(744, 56)
        Me.pnlCommands.Name = "pnlCommands"
        Me.cmdF1.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdF1.Location = New System.Drawing.Point(0, 0)
        Me.cmdF1.Size = New System.Drawing.Size(90, 56)
        Me.cmdF1.Name = "cmdF1"
        Me.cmdF1.Text = "OK"
        Me.cmdF1.UseVisualStyleBackColor = True
        Me.cmdF2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdF2.Location = New System.Drawing.Point(93, 0)
        Me.cmdF2.Size = New System.Drawing.Size(90, 56)
        Me.cmdF2.Name = "cmdF2"
        Me.cmdF2.Text = "Cancel"
        Me.cmdF2.UseVisualStyleBackColor = True
        Me.pnlKeys.Controls.Add(Me.lblF1)
        Me.pnlKeys.Controls.Add(Me.lblF2)
        Me.pnlKeys.Location = New System.Drawing.Point(8, 408)
        Me.pnlKeys.Size = New System.Drawing.Size(744, 16)
        Me.pnlKeys.Name = "pnlKeys"
        Me.lblF1.Location = New System.Drawing.Point(0, 0)
        Me.lblF1.Size = New System.Drawing.Size(90, 16)
        Me.lblF1.Text = "F1"
        Me.lblF1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblF1.Name = "lblF1"
        Me.lblF2.Location = New System.Drawing.Point(93, 0)
        Me.lblF2.Size = New System.Drawing.Size(90, 16)
        Me.lblF2.Text = "F2"
        Me.lblF2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblF2.Name = "lblF2"
        '
        'frmViewer
        '
        Me.CancelButton = Me.cmdF2
        Me.ClientSize = New System.Drawing.Size(760, 430)
        Me.Controls.Add(Me.lblFile)
        Me.Controls.Add(Me.LblMode)
        Me.Controls.Add(Me.LblServiceVer)
        Me.Controls.Add(Me.lstStrums)
        Me.Controls.Add(Me.pnlCommands)
        Me.Controls.Add(Me.pnlKeys)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Name = "frmViewer"
        Me.pnlCommands.ResumeLayout(False)
        Me.pnlKeys.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents lblFile As System.Windows.Forms.Label
    Friend WithEvents LblMode As System.Windows.Forms.Label
    Friend WithEvents LblServiceVer As System.Windows.Forms.Label
    Friend WithEvents lstStrums As CymeLio.ctrlCustomListCheck
    Friend WithEvents pnlCommands As System.Windows.Forms.Panel
    Friend WithEvents cmdF1 As System.Windows.Forms.Button
    Friend WithEvents cmdF2 As System.Windows.Forms.Button
    Friend WithEvents pnlKeys As System.Windows.Forms.Panel
    Friend WithEvents lblF1 As System.Windows.Forms.Label
    Friend WithEvents lblF2 As System.Windows.Forms.Label
End Class
