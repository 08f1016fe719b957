<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmScanDev
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmScanDev))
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
        Me.cntxInstances = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmiI1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiI2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiI3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiI4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.tmrPoll = New System.Windows.Forms.Timer(Me.components)
        Me.pbProgress = New wyDay.Controls.Windows7ProgressBar()
        Me.ttUpdater = New System.Windows.Forms.ToolTip(Me.components)
        Me.MnuDev = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.SignalToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SignalOffStripMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.ConfigStripMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lblIP_Addr = New System.Windows.Forms.Label()
        Me.ckboxIPAddr = New System.Windows.Forms.CheckedListBox()
        Me.lstDev = New CymeLio.ctrlCustomListCheck()
        Me.pnlCommands.SuspendLayout()
        Me.pnlKeys.SuspendLayout()
        Me.cntxInstances.SuspendLayout()
        Me.MnuDev.SuspendLayout()
        Me.SuspendLayout()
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
        resources.ApplyResources(Me.cmdF2, "cmdF2")
        Me.cmdF2.Name = "cmdF2"
        Me.cmdF2.UseVisualStyleBackColor = True
        '
        'cmdF1
        '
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
        'tmrPoll
        '
        Me.tmrPoll.Interval = 250
        '
        'pbProgress
        '
        Me.pbProgress.ContainerControl = Me
        resources.ApplyResources(Me.pbProgress, "pbProgress")
        Me.pbProgress.Name = "pbProgress"
        Me.pbProgress.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        '
        'MnuDev
        '
        Me.MnuDev.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SignalToolStripMenuItem, Me.SignalOffStripMenu, Me.ConfigStripMenu})
        Me.MnuDev.Name = "MnuDev"
        resources.ApplyResources(Me.MnuDev, "MnuDev")
        '
        'SignalToolStripMenuItem
        '
        Me.SignalToolStripMenuItem.Name = "SignalToolStripMenuItem"
        resources.ApplyResources(Me.SignalToolStripMenuItem, "SignalToolStripMenuItem")
        '
        'SignalOffStripMenu
        '
        Me.SignalOffStripMenu.Name = "SignalOffStripMenu"
        resources.ApplyResources(Me.SignalOffStripMenu, "SignalOffStripMenu")
        '
        'ConfigStripMenu
        '
        Me.ConfigStripMenu.Name = "ConfigStripMenu"
        resources.ApplyResources(Me.ConfigStripMenu, "ConfigStripMenu")
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'lblIP_Addr
        '
        resources.ApplyResources(Me.lblIP_Addr, "lblIP_Addr")
        Me.lblIP_Addr.Name = "lblIP_Addr"
        '
        'ckboxIPAddr
        '
        resources.ApplyResources(Me.ckboxIPAddr, "ckboxIPAddr")
        Me.ckboxIPAddr.FormattingEnabled = True
        Me.ckboxIPAddr.Name = "ckboxIPAddr"
        '
        'lstDev
        '
        Me.lstDev.BackColor = System.Drawing.SystemColors.Window
        Me.lstDev.BackgroundAlpha = CType(85, Byte)
        Me.lstDev.BackgroundImage = resources.GetObject("lstDev.BackgroundImage")
        Me.lstDev.BackgroundImageResize = True
        Me.lstDev.BackgroundImageTiled = True
        Me.lstDev.Busy = False
        Me.lstDev.CheckBoxes = True
        Me.lstDev.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.lstDev, "lstDev")
        Me.lstDev.FullRowSelect = True
        Me.lstDev.GridLines = True
        Me.lstDev.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lstDev.HideSelection = False
        Me.lstDev.MultiSelect = False
        Me.lstDev.Name = "lstDev"
        Me.lstDev.ProgressValue = 0!
        Me.lstDev.ShowItemToolTips = True
        Me.lstDev.UseCompatibleStateImageBehavior = False
        Me.lstDev.View = System.Windows.Forms.View.Details
        '
        'frmScanDev
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.Controls.Add(Me.ckboxIPAddr)
        Me.Controls.Add(Me.lblIP_Addr)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.lstDev)
        Me.Controls.Add(Me.pnlKeys)
        Me.Controls.Add(Me.pnlCommands)
        Me.Controls.Add(Me.pbProgress)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmScanDev"
        Me.pnlCommands.ResumeLayout(False)
        Me.pnlKeys.ResumeLayout(False)
        Me.cntxInstances.ResumeLayout(False)
        Me.MnuDev.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents pnlCommands As Panel
    Friend WithEvents cmdF5 As Button
    Friend WithEvents cmdF4 As Button
    Friend WithEvents cmdF3 As Button
    Friend WithEvents cmdF8 As Button
    Friend WithEvents cmdF7 As Button
    Friend WithEvents cmdF2 As Button
    Friend WithEvents cmdF1 As Button
    Friend WithEvents cmdF6 As Button
    Friend WithEvents pnlKeys As Panel
    Friend WithEvents lblF8 As Label
    Friend WithEvents lblF7 As Label
    Friend WithEvents lblF6 As Label
    Friend WithEvents lblF5 As Label
    Friend WithEvents lblF4 As Label
    Friend WithEvents lblF3 As Label
    Friend WithEvents lblF2 As Label
    Friend WithEvents lblF1 As Label
    Friend WithEvents cntxInstances As ContextMenuStrip
    Friend WithEvents tsmiI1 As ToolStripMenuItem
    Friend WithEvents tsmiI2 As ToolStripMenuItem
    Friend WithEvents tsmiI3 As ToolStripMenuItem
    Friend WithEvents tsmiI4 As ToolStripMenuItem
    Friend WithEvents tmrPoll As Timer
    Friend WithEvents pbProgress As wyDay.Controls.Windows7ProgressBar
    Friend WithEvents ttUpdater As ToolTip
    Friend WithEvents lstDev As CymeLio.ctrlCustomListCheck
    Friend WithEvents MnuDev As ContextMenuStrip
    Friend WithEvents SignalToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents SignalOffStripMenu As ToolStripMenuItem
    Friend WithEvents ConfigStripMenu As ToolStripMenuItem
    Friend WithEvents lblIP_Addr As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents ckboxIPAddr As CheckedListBox
End Class
