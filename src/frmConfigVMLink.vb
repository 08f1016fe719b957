''' <summary>
''' Setup of one VMLink found by frmScanDev: its name and network settings. VMLink_Param (a search
''' reply) must be set before ShowDialog; OK raises NewParameters with a copy of it carrying the
''' edited values, and closes.
''' </summary>
Public Class frmConfigVMLink

    Public Event NewParameters(ByVal Param As stc_ResponseFrame)

    Public Property VMLink_Param As stc_ResponseFrame

    Private m_Mode(), m_Addr(), m_Mask(), m_Gw() As Control

    Public Sub New()
        InitializeComponent()
        Dim captions() As String = {"Device Name", "", "MAC Address", "IP Mode", "IP Address", "Netmask", "Gateway", "Bridged", "Primary Eth", "CPort", "Baud Rate"}
        For r As Integer = 0 To captions.Length - 1
            tlpParams.Controls.Add(New Label With {.Text = captions(r), .AutoSize = True, .Anchor = AnchorStyles.Left}, 0, r)
        Next
        tlpParams.Controls.Add(New Label With {.Text = "Eth1", .AutoSize = True}, 1, 1)
        tlpParams.Controls.Add(New Label With {.Text = "Eth2", .AutoSize = True}, 2, 1)
        m_Mode = {cmbMode1, cmbMode2}
        m_Addr = {ipAddr1, ipAddr2}
        m_Mask = {ipMask1, ipMask2}
        m_Gw = {ipGw1, ipGw2}
    End Sub

    Private Sub frmConfigVMLink_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Icon = frmMain.Icon
        txtName.Text = VMLink_Param.device_name.TrimEnd(ChrW(0))
        lblMac1.Text = VMLink_Param.eth(0).sMacAddres
        lblMac2.Text = VMLink_Param.eth(1).sMacAddres
        For k As Integer = 0 To 1
            CType(m_Mode(k), ComboBox).SelectedIndex = VMLink_Param.eth(k).ip_mode
            m_Addr(k).Text = VMLink_Param.eth(k).ipaddr
            m_Mask(k).Text = VMLink_Param.eth(k).netmask
            m_Gw(k).Text = VMLink_Param.eth(k).gateway
        Next
        chkBridged.Checked = VMLink_Param.bridged = 1
        cmbPrimary.SelectedIndex = VMLink_Param.primary_eth
        txtCPort.Text = VMLink_Param.cport.ToString
        cmbBaud.SelectedIndex = VMLink_Param.proto_baud
    End Sub

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        ' The frames carry the addresses as IPv4 octets and the CPort in 16 bits: a value that does
        ' not fit is refused.
        If Not m_Addr.Concat(m_Mask).Concat(m_Gw).All(Function(c) Net.IPAddress.TryParse(c.Text, Nothing)) OrElse txtCPort.IntValue > UShort.MaxValue Then
            Beep()
            Return
        End If
        Dim Param As stc_ResponseFrame = VMLink_Param
        Param.eth = CType(VMLink_Param.eth.Clone, stc_eth())
        Param.device_name = txtName.Text
        For k As Integer = 0 To 1
            Param.eth(k).ip_mode = CType(m_Mode(k), ComboBox).SelectedIndex
            Param.eth(k).ipaddr = m_Addr(k).Text
            Param.eth(k).netmask = m_Mask(k).Text
            Param.eth(k).gateway = m_Gw(k).Text
        Next
        Param.bridged = If(chkBridged.Checked, 1, 0)
        Param.primary_eth = cmbPrimary.SelectedIndex
        Param.cport = txtCPort.IntValue
        Param.proto_baud = cmbBaud.SelectedIndex
        RaiseEvent NewParameters(Param)
        DialogResult = DialogResult.OK
    End Sub
End Class
