<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRestore
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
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

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmRestore))
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdKO = New System.Windows.Forms.Button()
        Me.lblFile = New System.Windows.Forms.Label()
        Me.pnlOptions = New System.Windows.Forms.Panel()
        Me.chkWheel = New System.Windows.Forms.CheckBox()
        Me.chkOptions = New System.Windows.Forms.CheckBox()
        Me.chkSetup = New System.Windows.Forms.CheckBox()
        Me.chkCalib = New System.Windows.Forms.CheckBox()
        Me.chkWork = New System.Windows.Forms.CheckBox()
        Me.pnlLogin = New System.Windows.Forms.Panel()
        Me.lblUser = New System.Windows.Forms.Label()
        Me.lblUserE = New System.Windows.Forms.Label()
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
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.LblServiceVer = New System.Windows.Forms.Label()
        Me.ToolTipRestore = New System.Windows.Forms.ToolTip(Me.components)
        Me.lstStrums = New CymeLio.ctrlCustomList()
        Me.pnlOptions.SuspendLayout()
        Me.pnlLogin.SuspendLayout()
        Me.pnlCommands.SuspendLayout()
        Me.pnlKeys.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdOK
        '
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        resources.ApplyResources(Me.cmdOK, "cmdOK")
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdKO
        '
        Me.cmdKO.DialogResult = System.Windows.Forms.DialogResult.Cancel
        resources.ApplyResources(Me.cmdKO, "cmdKO")
        Me.cmdKO.Name = "cmdKO"
        Me.cmdKO.UseVisualStyleBackColor = True
        '
        'lblFile
        '
        Me.lblFile.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        resources.ApplyResources(Me.lblFile, "lblFile")
        Me.lblFile.ForeColor = System.Drawing.Color.Blue
        Me.lblFile.Name = "lblFile"
        '
        'pnlOptions
        '
        Me.pnlOptions.Controls.Add(Me.chkWheel)
        Me.pnlOptions.Controls.Add(Me.chkOptions)
        Me.pnlOptions.Controls.Add(Me.chkSetup)
        Me.pnlOptions.Controls.Add(Me.chkCalib)
        Me.pnlOptions.Controls.Add(Me.chkWork)
        Me.pnlOptions.Controls.Add(Me.pnlLogin)
        resources.ApplyResources(Me.pnlOptions, "pnlOptions")
        Me.pnlOptions.Name = "pnlOptions"
        '
        'chkWheel
        '
        resources.ApplyResources(Me.chkWheel, "chkWheel")
        Me.chkWheel.Name = "chkWheel"
        Me.chkWheel.UseVisualStyleBackColor = True
        '
        'chkOptions
        '
        resources.ApplyResources(Me.chkOptions, "chkOptions")
        Me.chkOptions.Name = "chkOptions"
        Me.chkOptions.UseVisualStyleBackColor = True
        '
        'chkSetup
        '
        resources.ApplyResources(Me.chkSetup, "chkSetup")
        Me.chkSetup.Name = "chkSetup"
        Me.chkSetup.UseVisualStyleBackColor = True
        '
        'chkCalib
        '
        resources.ApplyResources(Me.chkCalib, "chkCalib")
        Me.chkCalib.Name = "chkCalib"
        Me.chkCalib.UseVisualStyleBackColor = True
        '
        'chkWork
        '
        resources.ApplyResources(Me.chkWork, "chkWork")
        Me.chkWork.Name = "chkWork"
        Me.chkWork.UseVisualStyleBackColor = True
        '
        'pnlLogin
        '
        Me.pnlLogin.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlLogin.Controls.Add(Me.lblUser)
        Me.pnlLogin.Controls.Add(Me.lblUserE)
        resources.ApplyResources(Me.pnlLogin, "pnlLogin")
        Me.pnlLogin.Name = "pnlLogin"
        '
        'lblUser
        '
        resources.ApplyResources(Me.lblUser, "lblUser")
        Me.lblUser.Name = "lblUser"
        '
        'lblUserE
        '
        resources.ApplyResources(Me.lblUserE, "lblUserE")
        Me.lblUserE.Name = "lblUserE"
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
        'TableLayoutPanel1
        '
        resources.ApplyResources(Me.TableLayoutPanel1, "TableLayoutPanel1")
        Me.TableLayoutPanel1.Controls.Add(Me.LblServiceVer, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.lblFile, 0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        '
        'LblServiceVer
        '
        Me.LblServiceVer.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        resources.ApplyResources(Me.LblServiceVer, "LblServiceVer")
        Me.LblServiceVer.ForeColor = System.Drawing.Color.Blue
        Me.LblServiceVer.Name = "LblServiceVer"
        Me.ToolTipRestore.SetToolTip(Me.LblServiceVer, resources.GetString("LblServiceVer.ToolTip"))
        '
        'lstStrums
        '
        Me.lstStrums.BackColor = System.Drawing.SystemColors.Window
        Me.lstStrums.BackgroundAlpha = 85
        Me.lstStrums.BackgroundImage = My.Resources.Resources.Logo_e_Balance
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
        'frmRestore
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Controls.Add(Me.pnlKeys)
        Me.Controls.Add(Me.pnlCommands)
        Me.Controls.Add(Me.lstStrums)
        Me.Controls.Add(Me.pnlOptions)
        Me.Controls.Add(Me.cmdKO)
        Me.Controls.Add(Me.cmdOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmRestore"
        Me.pnlOptions.ResumeLayout(False)
        Me.pnlOptions.PerformLayout()
        Me.pnlLogin.ResumeLayout(False)
        Me.pnlCommands.ResumeLayout(False)
        Me.pnlKeys.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdOK As Button
    Friend WithEvents cmdKO As Button
    Friend WithEvents lblFile As Label
    Friend WithEvents pnlOptions As Panel
    Friend WithEvents chkWork As CheckBox
    Friend WithEvents chkWheel As CheckBox
    Friend WithEvents chkOptions As CheckBox
    Friend WithEvents chkSetup As CheckBox
    Friend WithEvents chkCalib As CheckBox
    Friend WithEvents lstStrums As ctrlCustomList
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
    Friend WithEvents pnlLogin As Panel
    Friend WithEvents lblUser As Label
    Friend WithEvents lblUserE As Label
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents LblServiceVer As Label
    Friend WithEvents ToolTipRestore As ToolTip
End Class
