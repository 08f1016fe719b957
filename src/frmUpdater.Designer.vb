<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmUpdater
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmUpdater))
        Me.lblFile = New System.Windows.Forms.Label()
        Me.lstStrums = New CymeLio.ctrlCustomListCheck()
        Me.pnlCommands = New System.Windows.Forms.Panel()
        Me.cmdF5 = New System.Windows.Forms.Button()
        Me.cmdF4 = New System.Windows.Forms.Button()
        Me.cmdF3 = New System.Windows.Forms.Button()
        Me.cmdF8 = New System.Windows.Forms.Button()
        Me.cmdF7 = New System.Windows.Forms.Button()
        Me.cmdF2 = New System.Windows.Forms.Button()
        Me.cmdF1 = New System.Windows.Forms.Button()
        Me.cmdF6 = New System.Windows.Forms.Button()
        Me.pnlKeys = New System.Windows.Forms.Panel()
        Me.lblF8 = New System.Windows.Forms.Label()
        Me.lblF7 = New System.Windows.Forms.Label()
        Me.lblF6 = New System.Windows.Forms.Label()
        Me.lblF5 = New System.Windows.Forms.Label()
        Me.lblF4 = New System.Windows.Forms.Label()
        Me.lblF3 = New System.Windows.Forms.Label()
        Me.lblF2 = New System.Windows.Forms.Label()
        Me.lblF1 = New System.Windows.Forms.Label()
        Me.chkAllowDownversioning = New System.Windows.Forms.CheckBox()
        Me.cntxInstances = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmiI1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiI2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiI3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiI4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.pnlPoll = New System.Windows.Forms.Panel()
        Me.lblPollCounter = New System.Windows.Forms.Label()
        Me.lblPollFWValid = New System.Windows.Forms.Label()
        Me.lblPollAnswer = New System.Windows.Forms.Label()
        Me.tmrPoll = New System.Windows.Forms.Timer(Me.components)
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.lblUser = New System.Windows.Forms.Label()
        Me.pbProgress = New wyDay.Controls.Windows7ProgressBar()
        Me.lblNoInstrumentSelected = New System.Windows.Forms.Label()
        Me.ttUpdater = New System.Windows.Forms.ToolTip(Me.components)
        Me.pnlCommands.SuspendLayout()
        Me.pnlKeys.SuspendLayout()
        Me.cntxInstances.SuspendLayout()
        Me.pnlPoll.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblFile
        '
        Me.lblFile.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        resources.ApplyResources(Me.lblFile, "lblFile")
        Me.lblFile.ForeColor = System.Drawing.Color.Blue
        Me.lblFile.Name = "lblFile"
        '
        'lstStrums
        '
        Me.lstStrums.BackColor = System.Drawing.SystemColors.Window
        Me.lstStrums.BackgroundAlpha = 85
        Me.lstStrums.BackgroundImage = resources.GetObject("lstStrums.BackgroundImage")
        Me.lstStrums.BackgroundImageResize = True
        Me.lstStrums.BackgroundImageTiled = True
        Me.lstStrums.Busy = False
        Me.lstStrums.CheckBoxes = True
        Me.lstStrums.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.lstStrums, "lstStrums")
        Me.lstStrums.FullRowSelect = True
        Me.lstStrums.GridLines = True
        Me.lstStrums.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lstStrums.HideSelection = False
        Me.lstStrums.Name = "lstStrums"
        Me.lstStrums.ProgressValue = 0.0!
        Me.lstStrums.ShowItemToolTips = True
        Me.lstStrums.UseCompatibleStateImageBehavior = False
        Me.lstStrums.View = System.Windows.Forms.View.Details
        '
        'pnlCommands
        '
        Me.pnlCommands.Controls.Add(Me.cmdF5)
        Me.pnlCommands.Controls.Add(Me.cmdF4)
        Me.pnlCommands.Controls.Add(Me.cmdF3)
        Me.pnlCommands.Controls.Add(Me.cmdF8)
        Me.pnlCommands.Controls.Add(Me.cmdF7)
        Me.pnlCommands.Controls.Add(Me.cmdF2)
        Me.pnlCommands.Controls.Add(Me.cmdF1)
        Me.pnlCommands.Controls.Add(Me.cmdF6)
        resources.ApplyResources(Me.pnlCommands, "pnlCommands")
        Me.pnlCommands.Name = "pnlCommands"
        '
        'cmdF5
        '
        resources.ApplyResources(Me.cmdF5, "cmdF5")
        Me.cmdF5.Name = "cmdF5"
        Me.cmdF5.UseVisualStyleBackColor = True
        '
        'cmdF4
        '
        resources.ApplyResources(Me.cmdF4, "cmdF4")
        Me.cmdF4.Name = "cmdF4"
        Me.cmdF4.UseVisualStyleBackColor = True
        '
        'cmdF3
        '
        resources.ApplyResources(Me.cmdF3, "cmdF3")
        Me.cmdF3.Name = "cmdF3"
        Me.cmdF3.UseVisualStyleBackColor = True
        '
        'cmdF8
        '
        resources.ApplyResources(Me.cmdF8, "cmdF8")
        Me.cmdF8.Name = "cmdF8"
        Me.cmdF8.UseVisualStyleBackColor = True
        '
        'cmdF7
        '
        resources.ApplyResources(Me.cmdF7, "cmdF7")
        Me.cmdF7.Name = "cmdF7"
        Me.cmdF7.UseVisualStyleBackColor = True
        '
        'cmdF2
        '
        Me.cmdF2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        resources.ApplyResources(Me.cmdF2, "cmdF2")
        Me.cmdF2.Name = "cmdF2"
        Me.cmdF2.UseVisualStyleBackColor = True
        '
        'cmdF1
        '
        Me.cmdF1.DialogResult = System.Windows.Forms.DialogResult.OK
        resources.ApplyResources(Me.cmdF1, "cmdF1")
        Me.cmdF1.Name = "cmdF1"
        Me.cmdF1.UseVisualStyleBackColor = True
        '
        'cmdF6
        '
        resources.ApplyResources(Me.cmdF6, "cmdF6")
        Me.cmdF6.Name = "cmdF6"
        Me.cmdF6.UseVisualStyleBackColor = True
        '
        'pnlKeys
        '
        Me.pnlKeys.BackColor = System.Drawing.Color.Transparent
        Me.pnlKeys.Controls.Add(Me.lblF8)
        Me.pnlKeys.Controls.Add(Me.lblF7)
        Me.pnlKeys.Controls.Add(Me.lblF6)
        Me.pnlKeys.Controls.Add(Me.lblF5)
        Me.pnlKeys.Controls.Add(Me.lblF4)
        Me.pnlKeys.Controls.Add(Me.lblF3)
        Me.pnlKeys.Controls.Add(Me.lblF2)
        Me.pnlKeys.Controls.Add(Me.lblF1)
        resources.ApplyResources(Me.pnlKeys, "pnlKeys")
        Me.pnlKeys.Name = "pnlKeys"
        '
        'lblF8
        '
        resources.ApplyResources(Me.lblF8, "lblF8")
        Me.lblF8.Name = "lblF8"
        '
        'lblF7
        '
        resources.ApplyResources(Me.lblF7, "lblF7")
        Me.lblF7.Name = "lblF7"
        '
        'lblF6
        '
        Me.lblF6.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.lblF6, "lblF6")
        Me.lblF6.Name = "lblF6"
        '
        'lblF5
        '
        Me.lblF5.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.lblF5, "lblF5")
        Me.lblF5.Name = "lblF5"
        '
        'lblF4
        '
        Me.lblF4.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.lblF4, "lblF4")
        Me.lblF4.Name = "lblF4"
        '
        'lblF3
        '
        Me.lblF3.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.lblF3, "lblF3")
        Me.lblF3.Name = "lblF3"
        '
        'lblF2
        '
        Me.lblF2.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.lblF2, "lblF2")
        Me.lblF2.Name = "lblF2"
        '
        'lblF1
        '
        resources.ApplyResources(Me.lblF1, "lblF1")
        Me.lblF1.Name = "lblF1"
        '
        'chkAllowDownversioning
        '
        resources.ApplyResources(Me.chkAllowDownversioning, "chkAllowDownversioning")
        Me.chkAllowDownversioning.Name = "chkAllowDownversioning"
        Me.chkAllowDownversioning.UseVisualStyleBackColor = True
        '
        'cntxInstances
        '
        Me.cntxInstances.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiI1, Me.tsmiI2, Me.tsmiI3, Me.tsmiI4})
        Me.cntxInstances.Name = "cntxInstances"
        resources.ApplyResources(Me.cntxInstances, "cntxInstances")
        '
        'tsmiI1
        '
        Me.tsmiI1.Checked = True
        Me.tsmiI1.CheckState = System.Windows.Forms.CheckState.Checked
        Me.tsmiI1.Name = "tsmiI1"
        resources.ApplyResources(Me.tsmiI1, "tsmiI1")
        '
        'tsmiI2
        '
        Me.tsmiI2.Name = "tsmiI2"
        resources.ApplyResources(Me.tsmiI2, "tsmiI2")
        '
        'tsmiI3
        '
        Me.tsmiI3.Name = "tsmiI3"
        resources.ApplyResources(Me.tsmiI3, "tsmiI3")
        '
        'tsmiI4
        '
        Me.tsmiI4.Name = "tsmiI4"
        resources.ApplyResources(Me.tsmiI4, "tsmiI4")
        '
        'pnlPoll
        '
        Me.pnlPoll.Controls.Add(Me.lblPollCounter)
        Me.pnlPoll.Controls.Add(Me.lblPollFWValid)
        Me.pnlPoll.Controls.Add(Me.lblPollAnswer)
        resources.ApplyResources(Me.pnlPoll, "pnlPoll")
        Me.pnlPoll.Name = "pnlPoll"
        '
        'lblPollCounter
        '
        resources.ApplyResources(Me.lblPollCounter, "lblPollCounter")
        Me.lblPollCounter.Name = "lblPollCounter"
        '
        'lblPollFWValid
        '
        Me.lblPollFWValid.BackColor = System.Drawing.SystemColors.Control
        Me.lblPollFWValid.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        resources.ApplyResources(Me.lblPollFWValid, "lblPollFWValid")
        Me.lblPollFWValid.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPollFWValid.Name = "lblPollFWValid"
        '
        'lblPollAnswer
        '
        Me.lblPollAnswer.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        resources.ApplyResources(Me.lblPollAnswer, "lblPollAnswer")
        Me.lblPollAnswer.Name = "lblPollAnswer"
        '
        'tmrPoll
        '
        Me.tmrPoll.Interval = 250
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.lblUser)
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Name = "Panel1"
        '
        'lblUser
        '
        resources.ApplyResources(Me.lblUser, "lblUser")
        Me.lblUser.Name = "lblUser"
        '
        'pbProgress
        '
        Me.pbProgress.ContainerControl = Me
        resources.ApplyResources(Me.pbProgress, "pbProgress")
        Me.pbProgress.Name = "pbProgress"
        Me.pbProgress.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        '
        'lblNoInstrumentSelected
        '
        resources.ApplyResources(Me.lblNoInstrumentSelected, "lblNoInstrumentSelected")
        Me.lblNoInstrumentSelected.BackColor = System.Drawing.Color.Firebrick
        Me.lblNoInstrumentSelected.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblNoInstrumentSelected.ForeColor = System.Drawing.Color.White
        Me.lblNoInstrumentSelected.Name = "lblNoInstrumentSelected"
        '
        'frmUpdater
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.Controls.Add(Me.lblNoInstrumentSelected)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.pnlPoll)
        Me.Controls.Add(Me.chkAllowDownversioning)
        Me.Controls.Add(Me.pnlKeys)
        Me.Controls.Add(Me.pnlCommands)
        Me.Controls.Add(Me.lstStrums)
        Me.Controls.Add(Me.lblFile)
        Me.Controls.Add(Me.pbProgress)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmUpdater"
        Me.pnlCommands.ResumeLayout(False)
        Me.pnlKeys.ResumeLayout(False)
        Me.cntxInstances.ResumeLayout(False)
        Me.pnlPoll.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblFile As System.Windows.Forms.Label
    Friend WithEvents lstStrums As ctrlCustomListCheck
    Friend WithEvents pnlCommands As System.Windows.Forms.Panel
    Friend WithEvents cmdF5 As System.Windows.Forms.Button
    Friend WithEvents cmdF4 As System.Windows.Forms.Button
    Friend WithEvents cmdF3 As System.Windows.Forms.Button
    Friend WithEvents cmdF8 As System.Windows.Forms.Button
    Friend WithEvents cmdF7 As System.Windows.Forms.Button
    Friend WithEvents cmdF2 As System.Windows.Forms.Button
    Friend WithEvents cmdF1 As System.Windows.Forms.Button
    Friend WithEvents cmdF6 As System.Windows.Forms.Button
    Friend WithEvents pnlKeys As System.Windows.Forms.Panel
    Friend WithEvents lblF8 As System.Windows.Forms.Label
    Friend WithEvents lblF7 As System.Windows.Forms.Label
    Friend WithEvents lblF6 As System.Windows.Forms.Label
    Friend WithEvents lblF5 As System.Windows.Forms.Label
    Friend WithEvents lblF4 As System.Windows.Forms.Label
    Friend WithEvents lblF3 As System.Windows.Forms.Label
    Friend WithEvents lblF2 As System.Windows.Forms.Label
    Friend WithEvents lblF1 As System.Windows.Forms.Label
    Friend WithEvents chkAllowDownversioning As System.Windows.Forms.CheckBox
    Friend WithEvents cntxInstances As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents tsmiI1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiI2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiI3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiI4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents pnlPoll As System.Windows.Forms.Panel
    Friend WithEvents lblPollFWValid As System.Windows.Forms.Label
    Friend WithEvents lblPollAnswer As System.Windows.Forms.Label
    Friend WithEvents lblPollCounter As System.Windows.Forms.Label
    Friend WithEvents tmrPoll As System.Windows.Forms.Timer
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents lblUser As Label
    Friend WithEvents pbProgress As wyDay.Controls.Windows7ProgressBar
    Friend WithEvents lblNoInstrumentSelected As Label
    Friend WithEvents ttUpdater As ToolTip
End Class
