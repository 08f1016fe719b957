<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmConfigVMLink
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
        Me.tlpParams = New System.Windows.Forms.TableLayoutPanel()
        Me.txtName = New System.Windows.Forms.TextBox()
        Me.lblMac1 = New System.Windows.Forms.Label()
        Me.lblMac2 = New System.Windows.Forms.Label()
        Me.cmbMode1 = New System.Windows.Forms.ComboBox()
        Me.cmbMode2 = New System.Windows.Forms.ComboBox()
        Me.ipAddr1 = New CymeLio.IPAddressControl()
        Me.ipAddr2 = New CymeLio.IPAddressControl()
        Me.ipMask1 = New CymeLio.IPAddressControl()
        Me.ipMask2 = New CymeLio.IPAddressControl()
        Me.ipGw1 = New CymeLio.IPAddressControl()
        Me.ipGw2 = New CymeLio.IPAddressControl()
        Me.chkBridged = New System.Windows.Forms.CheckBox()
        Me.cmbPrimary = New System.Windows.Forms.ComboBox()
        Me.txtCPort = New CymeLio.NumericTextBox()
        Me.cmbBaud = New System.Windows.Forms.ComboBox()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.tlpParams.SuspendLayout()
        Me.SuspendLayout()
        '
        'tlpParams: captions in column 0 (added in New), Eth1 in column 1, Eth2 in column 2
        '
        Me.tlpParams.ColumnCount = 3
        Me.tlpParams.RowCount = 11
        Me.tlpParams.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 110.0!))
        Me.tlpParams.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 150.0!))
        Me.tlpParams.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 150.0!))
        Me.tlpParams.Location = New System.Drawing.Point(8, 8)
        Me.tlpParams.AutoSize = True
        Me.tlpParams.Name = "tlpParams"
        Me.tlpParams.Controls.Add(Me.txtName, 1, 0)
        Me.tlpParams.SetColumnSpan(Me.txtName, 2)
        Me.tlpParams.Controls.Add(Me.lblMac1, 1, 2)
        Me.tlpParams.Controls.Add(Me.lblMac2, 2, 2)
        Me.tlpParams.Controls.Add(Me.cmbMode1, 1, 3)
        Me.tlpParams.Controls.Add(Me.cmbMode2, 2, 3)
        Me.tlpParams.Controls.Add(Me.ipAddr1, 1, 4)
        Me.tlpParams.Controls.Add(Me.ipAddr2, 2, 4)
        Me.tlpParams.Controls.Add(Me.ipMask1, 1, 5)
        Me.tlpParams.Controls.Add(Me.ipMask2, 2, 5)
        Me.tlpParams.Controls.Add(Me.ipGw1, 1, 6)
        Me.tlpParams.Controls.Add(Me.ipGw2, 2, 6)
        Me.tlpParams.Controls.Add(Me.chkBridged, 1, 7)
        Me.tlpParams.Controls.Add(Me.cmbPrimary, 1, 8)
        Me.tlpParams.Controls.Add(Me.txtCPort, 1, 9)
        Me.tlpParams.Controls.Add(Me.cmbBaud, 1, 10)
        Me.txtName.Width = 296
        Me.txtName.MaxLength = 200
        Me.txtName.Name = "txtName"
        Me.lblMac1.AutoSize = True
        Me.lblMac1.Name = "lblMac1"
        Me.lblMac2.AutoSize = True
        Me.lblMac2.Name = "lblMac2"
        Me.cmbMode1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbMode1.Items.AddRange(New Object() {"OFF", "DHCP", "Static", "DHCP server"})
        Me.cmbMode1.Name = "cmbMode1"
        Me.cmbMode2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbMode2.Items.AddRange(New Object() {"OFF", "DHCP", "Static", "DHCP server"})
        Me.cmbMode2.Name = "cmbMode2"
        Me.ipAddr1.Name = "ipAddr1"
        Me.ipAddr2.Name = "ipAddr2"
        Me.ipMask1.Name = "ipMask1"
        Me.ipMask2.Name = "ipMask2"
        Me.ipGw1.Name = "ipGw1"
        Me.ipGw2.Name = "ipGw2"
        Me.chkBridged.Text = "ON"
        Me.chkBridged.Name = "chkBridged"
        Me.cmbPrimary.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPrimary.Items.AddRange(New Object() {"A3 - Eth1", "A4 - Eth2"})
        Me.cmbPrimary.Name = "cmbPrimary"
        Me.txtCPort.AllowDecimal = False
        Me.txtCPort.AllowNegative = False
        Me.txtCPort.MaxLength = 5
        Me.txtCPort.Name = "txtCPort"
        Me.cmbBaud.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbBaud.Items.AddRange(New Object() {"9600", "19200", "38400", "57600", "115200"})
        Me.cmbBaud.Name = "cmbBaud"
        '
        'cmdOK, cmdCancel
        '
        Me.cmdOK.Location = New System.Drawing.Point(256, 336)
        Me.cmdOK.Size = New System.Drawing.Size(80, 28)
        Me.cmdOK.Text = "OK"
        Me.cmdOK.Name = "cmdOK"
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(344, 336)
        Me.cmdCancel.Size = New System.Drawing.Size(80, 28)
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.Name = "cmdCancel"
        '
        'frmConfigVMLink
        '
        Me.AcceptButton = Me.cmdOK
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(432, 372)
        Me.Controls.Add(Me.tlpParams)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "VMLink setup"
        Me.Name = "frmConfigVMLink"
        Me.tlpParams.ResumeLayout(False)
        Me.tlpParams.PerformLayout()
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents tlpParams As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents lblMac1 As System.Windows.Forms.Label
    Friend WithEvents lblMac2 As System.Windows.Forms.Label
    Friend WithEvents cmbMode1 As System.Windows.Forms.ComboBox
    Friend WithEvents cmbMode2 As System.Windows.Forms.ComboBox
    Friend WithEvents ipAddr1 As CymeLio.IPAddressControl
    Friend WithEvents ipAddr2 As CymeLio.IPAddressControl
    Friend WithEvents ipMask1 As CymeLio.IPAddressControl
    Friend WithEvents ipMask2 As CymeLio.IPAddressControl
    Friend WithEvents ipGw1 As CymeLio.IPAddressControl
    Friend WithEvents ipGw2 As CymeLio.IPAddressControl
    Friend WithEvents chkBridged As System.Windows.Forms.CheckBox
    Friend WithEvents cmbPrimary As System.Windows.Forms.ComboBox
    Friend WithEvents txtCPort As CymeLio.NumericTextBox
    Friend WithEvents cmbBaud As System.Windows.Forms.ComboBox
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
End Class
