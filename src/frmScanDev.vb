' Finds devices on the local networks by UDP multicast and lists them one row per device, so the
' operator can signal or reconfigure the VM Link units. The constructor collects the host's IPv4
' addresses and sets up one listener and one sender on the shared MulticastSample object MC. F1
' clears the list, applies the chosen networks, starts the listener and calls Sender. Each reply
' raised as onNewDevice is moved to the form's thread and dropped if its first MAC is already
' known; otherwise it is stored in m_aDevice and added as a row, so row index and array index
' match. Selection, the context menu and the F-keys act on that index, and the setup dialog's
' NewParameters event sends name and configuration back through MC.
Imports System.Net
Imports System.Net.NetworkInformation
Imports System.Net.Sockets
Imports System.Management

Public Class frmScanDev
    ''' <summary>
    ''' Codes of a port's ip_mode field, turned into text in AddDevice; any code outside 0 to 3
    ''' leaves the cell empty.
    ''' </summary>
    Private Const IP_MODE_OFF As Integer = 0
    Private Const IP_MODE_DHCP As Integer = 1
    Private Const IP_MODE_STATIC As Integer = 2
    Private Const IP_MODE_DHCP_SERVER As Integer = 3

    'Nomi delle colonne
    Private Const COL_DVCNAME As Integer = 0
    ''' <summary>
    ''' Each column index is used both to insert the header and to fill the row array in AddDevice,
    ''' so the indices must stay 0 to COL_LAST without gaps, and a new column also needs COL_LAST
    ''' raised.
    ''' </summary>
    Private Const COL_HW_TYPE As Integer = 1
    Private Const COL_PRIETH As Integer = 2
    Private Const COL_MAC_ADD_1 As Integer = 3
    Private Const COL_IP_ADDR_1 As Integer = 4
    Private Const COL_NET_1 As Integer = 5
    Private Const COL_GATE_1 As Integer = 6
    Private Const COL_IP_MODE_1 As Integer = 7
    Private Const COL_MAC_ADD_2 As Integer = 8
    Private Const COL_IP_ADDR_2 As Integer = 9
    Private Const COL_NET_2 As Integer = 10
    Private Const COL_GATE_2 As Integer = 11
    Private Const COL_IP_MODE_2 As Integer = 12
    Private Const COL_BRIDGED As Integer = 13
    Private Const COL_CPORT As Integer = 14
    Private Const COL_BAUDRATE As Integer = 15
    Private Const COL_REMOTE As Integer = 16
    ''' <summary>
    ''' Highest column index, which sizes the row array in AddDevice.
    ''' </summary>
    Private Const COL_LAST As Integer = 16

    ''' <summary>
    ''' Default groups, used when the VMLink section of the ini file gives no Group1 or Group2.
    ''' </summary>
    Private Const MULTICAST_GROUP_ETH0 As String = "224.0.0.20"
    Private Const MULTICAST_GROUP_ETH1 As String = "224.0.0.21"

    Private WithEvents MC As New MulticastSample
    ''' <summary>
    ''' Index of the row last selected or right-clicked; it also indexes m_aDevice, because rows and
    ''' array entries are added together.
    ''' </summary>
    Private m_iSelectedIdx As Integer
    Private WithEvents m_frmConfigVMLink As New frmConfigVMLink
    Private m_aDevice() As stc_ResponseFrame
    ''' <summary>
    ''' True while m_aDevice holds only the blank slot left by cmdF1, so the first reply fills slot
    ''' 0 instead of growing the array.
    ''' </summary>
    Dim m_bFirst As Boolean = True
    ''' <summary>
    ''' Local IPv4 addresses, used for binding and joining on every interface and to fill the
    ''' network checklist.
    ''' </summary>
    Private m_IP(0) As String
    ''' <summary>
    ''' Keeps InitMulticast from creating the sockets a second time.
    ''' </summary>
    Private m_bCreated As Boolean = False
    ''' <summary>
    ''' One flag per entry of m_IP, handed to MC to tell it which networks to take replies from.
    ''' </summary>
    Private m_bSelectedNet() As Boolean

    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Try
            With lstDev
                .Columns.Insert(COL_DVCNAME, "Device Name", 95, HorizontalAlignment.Left)
                .Columns.Insert(COL_HW_TYPE, "HW type", 50, HorizontalAlignment.Left)
                .Columns.Insert(COL_PRIETH, "Primary Eth", 75, HorizontalAlignment.Left)
                .Columns.Insert(COL_MAC_ADD_1, "Eth1: MAC Address", 120, HorizontalAlignment.Left)
                .Columns.Insert(COL_IP_ADDR_1, "Eth1: IP Address", 95, HorizontalAlignment.Left)
                .Columns.Insert(COL_NET_1, "Eth1: Netmask", 90, HorizontalAlignment.Left)
                .Columns.Insert(COL_GATE_1, "Eth1: Gateway", 90, HorizontalAlignment.Left)
                .Columns.Insert(COL_IP_MODE_1, "Eth1: IP Mode", 85, HorizontalAlignment.Left)
                .Columns.Insert(COL_MAC_ADD_2, "Eth2: MAC Address", 120, HorizontalAlignment.Left)
                .Columns.Insert(COL_IP_ADDR_2, "Eth2: IP Address", 95, HorizontalAlignment.Left)
                .Columns.Insert(COL_NET_2, "Eth2: Netmask", 90, HorizontalAlignment.Left)
                .Columns.Insert(COL_GATE_2, "Eth2: Gateway", 90, HorizontalAlignment.Left)
                .Columns.Insert(COL_IP_MODE_2, "Eth2: IP Mode", 85, HorizontalAlignment.Left)
                .Columns.Insert(COL_BRIDGED, "Bridged", 50, HorizontalAlignment.Left)
                .Columns.Insert(COL_CPORT, "CPort", 50, HorizontalAlignment.Left)
                .Columns.Insert(COL_BAUDRATE, "Baud Rate", 65, HorizontalAlignment.Left)
                .Columns.Insert(COL_REMOTE, "Node type", 65, HorizontalAlignment.Left)
                .OwnerDraw = True
                .View = View.Details
                .LabelEdit = False
                'Si vuole le colonne riordinabili
                .AllowColumnReorder = True
                .CheckBoxes = False
                .FullRowSelect = True
                .GridLines = True

                .Font = New Font("Arial", 8)

            End With

            m_IP = New String(0) {}

            ' Each IPv4 address grows the array by one and lands in the new last slot. With two
            ' addresses, the first ReDim keeps length 1 and fills slot 0; the second gives length
            ' 2 and fills slot 1. IPv6 addresses are skipped, and with no IPv4 address the single
            ' slot stays unset.
            Dim cont As Integer = 0
            For Each address As IPAddress In System.Net.Dns.GetHostEntry(Dns.GetHostName).AddressList
                If (address.AddressFamily = Sockets.AddressFamily.InterNetwork) Then
                    ReDim Preserve m_IP(cont)
                    cont += 1
                    m_IP(m_IP.Length - 1) = address.ToString()
                End If
            Next address

            ' One address needs no choice, so the label replaces the checklist.
            If m_IP.Length = 1 Then
                ckboxIPAddr.Visible = False
                lblIP_Addr.Visible = True
                lblIP_Addr.Text = m_IP(0)
            End If

            ' Runs after m_IP is filled, because both sockets bind and join on those addresses.
            InitMulticast()
        Catch ex As Exception
            LogEvent(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Sets up MC's listener and then its sender, once per form instance.
    ''' </summary>
    Private Sub InitMulticast()
        'Inizializzazione Multicast Eth1
        If m_bCreated = False Then

            Dim aGroups(1) As String
            aGroups(0) = cIni.GetString("VMLink", "Group1", MULTICAST_GROUP_ETH0)
            aGroups(1) = cIni.GetString("VMLink", "Group2", MULTICAST_GROUP_ETH1)

            'di Ascolto
            MC.IP_Bind = m_IP
            MC.IP_JoinGroup = m_IP
            MC.MulticastGroup = aGroups
            ' MC keeps a single set of settings, so each group of properties must be set right
            ' before the Create call that uses it. The listener gets port 33334 and size 257, the
            ' sender port 33333 and size 250.
            MC.Port = "33334"
            MC.Size = "257"
            MC.CreateListener()

            'di Invio
            MC.IP_Bind = m_IP
            MC.IP_JoinGroup = m_IP
            MC.MulticastGroup = aGroups
            MC.Port = "33333"
            MC.Size = "250"
            MC.CreateSender()

            m_bCreated = True

        End If

    End Sub

    Private Sub NewDevice(ByVal Device As stc_ResponseFrame) Handles MC.onNewDevice
        ' Replies come on the listener's thread; m_aDevice is kept on the form's thread, where
        ' cmdF1 resets it, so the rows stay in step with it.
        If Me.InvokeRequired Then
            Me.BeginInvoke(New Delegate_ListViewItem_Add(AddressOf NewDevice), Device)
            Return
        End If

        ' m_aDevice must already be allocated by cmdF1 before a reply is handled here.
        Dim Cont As Integer = 0
        Dim bTrovato As Boolean = False

        bTrovato = False

        'Ricerco il dispositivo
        For Cont = 0 To m_aDevice.Length - 1
            ' An unfilled slot, such as the blank one cmdF1 leaves, has no eth array and is
            ' skipped; devices are told apart by the MAC address of their first port.
            If m_aDevice(Cont).eth Is Nothing Then
            Else
                If m_aDevice(Cont).eth(0).sMacAddres = Device.eth(0).sMacAddres Then bTrovato = True
            End If
        Next

        If bTrovato = False Then

            ' After cmdF1 the array has one blank slot. The first new device fills slot 0; the
            ' next one runs ReDim Preserve to length 2 and fills slot 1, and so on, so slot n
            ' matches list row n.
            If m_bFirst = False Then ReDim Preserve m_aDevice(m_aDevice.Length)

            'Cfg Dev ETH1
            MC.CloneResponse(m_aDevice(m_aDevice.Length - 1), Device)

            m_bFirst = False

            ' Called here on the form's thread, so AddDevice adds the row directly.
            AddDevice(Device)

        End If

    End Sub

    ''' <summary>
    ''' Signature used by both NewDevice and AddDevice to re-queue themselves on the form's thread.
    ''' </summary>
    Public Delegate Sub Delegate_ListViewItem_Add(ByVal Item As stc_ResponseFrame)
    ''' <summary>
    ''' Turns a reply's numeric codes into the texts of one list row and appends it; a code with no
    ''' matching case leaves its cell empty.
    ''' </summary>
    Private Sub AddDevice(ByVal Device As stc_ResponseFrame)
        If Me.InvokeRequired Then
            ' NewDevice calls it on the form's thread; from any other thread the row is queued to
            ' the form's thread.
            Me.BeginInvoke(New Delegate_ListViewItem_Add(AddressOf AddDevice), Device)
        Else '' must in main thread of controls

            ' COL_LAST is the highest column index, so this array has 17 slots, 0 to 16, one per
            ' column.
            Dim aItem(COL_LAST) As String

            'Name
            aItem(COL_DVCNAME) = Device.device_name

            ' Only hardware types 3 and 5 are named; for any other type both the type cell and the
            ' primary port cell stay empty.
            Select Case Device.hw_type
                'Hw001 = HW_PAN
                Case 3
                    aItem(COL_HW_TYPE) = "Pan"

                    Select Case Device.primary_eth
                        Case 0 : aItem(COL_PRIETH) = "Eth1"
                        Case 1 : aItem(COL_PRIETH) = "Eth2"
                    End Select

                    'Hw002 = HW_LINK
                Case 5
                    aItem(COL_HW_TYPE) = "VM Link"

                    Select Case Device.primary_eth
                        Case 0 : aItem(COL_PRIETH) = "A3 - Eth1"
                        Case 1 : aItem(COL_PRIETH) = "A4 - Eth2"
                    End Select
            End Select

            'eth[1]
            aItem(COL_MAC_ADD_1) = Device.eth(0).sMacAddres
            ' Port 1 is eth(0) and port 2 is eth(1), so the reply must carry both entries.
            aItem(COL_IP_ADDR_1) = Device.eth(0).ipaddr
            aItem(COL_NET_1) = Device.eth(0).netmask
            aItem(COL_GATE_1) = Device.eth(0).gateway
            Select Case Device.eth(0).ip_mode
                Case IP_MODE_OFF : aItem(COL_IP_MODE_1) = "OFF"
                Case IP_MODE_DHCP : aItem(COL_IP_MODE_1) = "DHCP"
                Case IP_MODE_STATIC : aItem(COL_IP_MODE_1) = "Static"
                Case IP_MODE_DHCP_SERVER : aItem(COL_IP_MODE_1) = "DHCP server"
            End Select

            'eth[2]
            aItem(COL_MAC_ADD_2) = Device.eth(1).sMacAddres
            aItem(COL_IP_ADDR_2) = Device.eth(1).ipaddr
            aItem(COL_NET_2) = Device.eth(1).netmask
            aItem(COL_GATE_2) = Device.eth(1).gateway
            Select Case Device.eth(1).ip_mode
                Case IP_MODE_OFF : aItem(COL_IP_MODE_2) = "OFF"
                Case IP_MODE_DHCP : aItem(COL_IP_MODE_2) = "DHCP"
                Case IP_MODE_STATIC : aItem(COL_IP_MODE_2) = "Static"
                Case IP_MODE_DHCP_SERVER : aItem(COL_IP_MODE_2) = "DHCP server"
            End Select

            Select Case Device.bridged
                Case 0 : aItem(COL_BRIDGED) = "OFF"
                Case 1 : aItem(COL_BRIDGED) = "ON"
            End Select
            ' The port number is shown as is, with no lookup.
            aItem(COL_CPORT) = Device.cport.ToString

            ' proto_baud is an index from 0 to 4 into the listed rates; for example 2 shows 38400.
            Select Case Device.proto_baud
                Case 0 : aItem(COL_BAUDRATE) = "9600"
                Case 1 : aItem(COL_BAUDRATE) = "19200"
                Case 2 : aItem(COL_BAUDRATE) = "38400"
                Case 3 : aItem(COL_BAUDRATE) = "57600"
                Case 4 : aItem(COL_BAUDRATE) = "115200"
            End Select

            Select Case Device.remote
                Case 0 : aItem(COL_REMOTE) = "Local"
                Case 1 : aItem(COL_REMOTE) = "Remote"
            End Select

            'Insert into the list
            lstDev.Items.Add(New ListViewItem(aItem))

            ''Aggiornamento ListView
            Application.DoEvents()

        End If

    End Sub

    ''' <summary>
    ''' Starts a new search: it resets the stored devices, refreshes the network choice and empties
    ''' the list before listening and sending.
    ''' </summary>
    Private Sub cmdF1_Click(sender As Object, e As EventArgs) Handles cmdF1.Click
        ' Leaves one blank slot and sets m_bFirst, so NewDevice fills slot 0 first; clearing the
        ' list below keeps rows and array in step.
        ReDim m_aDevice(0)
        m_bFirst = True

        'Verifico se l'operatore deve scegliereil network da
        'Cui ricevere i dati
        If m_IP.Length = ckboxIPAddr.Items.Count Then
            ' Load fills the checklist only when there are several addresses, one item per entry
            ' of m_IP. In that case the check states are read again, so MC follows the operator's
            ' current choice.
            ReDim m_bSelectedNet(ckboxIPAddr.Items.Count - 1)
            For IdNet As Integer = 0 To ckboxIPAddr.Items.Count - 1
                If ckboxIPAddr.GetItemCheckState(IdNet) = CheckState.Checked Then
                    m_bSelectedNet(IdNet) = True
                Else
                    m_bSelectedNet(IdNet) = False
                End If
            Next

            MC.SelectedNet = m_bSelectedNet
        End If

        ' Cleared before listening starts, so no reply from this search is removed together with
        ' the old rows.
        lstDev.Items.Clear()
        MC.StartListener()
        MC.Sender()
    End Sub

    ''' <summary>
    ''' OwnerDraw is on, so headers are painted here: a gray fill with bold text, left-aligned and
    ''' vertically centred.
    ''' </summary>
    Private Sub lstDev_DrawColumnHeader(sender As Object, e As DrawListViewColumnHeaderEventArgs) Handles lstDev.DrawColumnHeader
        Dim format As StringFormat = New StringFormat()
        format.Alignment = StringAlignment.Near
        format.LineAlignment = StringAlignment.Center

        e.DrawBackground()
        e.Graphics.FillRectangle(Brushes.Gainsboro, e.Bounds)
        ' Font and format are created for each header paint and disposed at its end.
        Dim font As Font = New Font("Arial", 8, FontStyle.Bold)

        e.Graphics.DrawString(e.Header.Text, font, Brushes.Black, e.Bounds, format)
        font.Dispose()
        format.Dispose()

    End Sub

    Private Sub lstDev_MouseUp(sender As Object, e As MouseEventArgs) Handles lstDev.MouseUp
        If e.Button = MouseButtons.Right Then
            If lstDev.SelectedItems IsNot Nothing AndAlso lstDev.SelectedItems.Count > 0 Then
                ' A right-click acts only when it falls on the focused row while a row is
                ' selected.
                If lstDev.FocusedItem.Bounds.Contains(e.Location) Then

                    m_iSelectedIdx = lstDev.FocusedItem.Index

                    ' Only VM Link units (type 5) get the context menu.
                    If m_aDevice(m_iSelectedIdx).hw_type = 5 Then
                        MnuDev.Show(Cursor.Position)
                    End If
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' F1 to F8 act as the matching buttons; a disabled button is skipped, so a key can't run a
    ''' command that is turned off.
    ''' </summary>
    Private Sub frmScanDev_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.F1
                If cmdF1.Enabled = True Then
                    cmdF1.PerformClick()
                End If
            Case Keys.F2
                If cmdF2.Enabled = True Then
                    cmdF2.PerformClick()
                End If
            Case Keys.F3
                If cmdF3.Enabled = True Then
                    cmdF3.PerformClick()
                End If
            Case Keys.F4
                If cmdF4.Enabled = True Then
                    cmdF4.PerformClick()
                End If
            Case Keys.F5
                If cmdF5.Enabled = True Then
                    cmdF5.PerformClick()
                End If
            Case Keys.F6
                If cmdF6.Enabled = True Then
                    cmdF6.PerformClick()
                End If
            Case Keys.F7
                If cmdF7.Enabled = True Then
                    cmdF7.PerformClick()
                End If
            Case Keys.F8
                If cmdF8.Enabled = True Then
                    cmdF8.PerformClick()
                End If
        End Select

    End Sub
    Private Sub SignalToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SignalToolStripMenuItem.Click
        ' The subitem index stays COL_MAC_ADD_1 even when the user reorders columns, since
        ' reordering changes only the display. The value 1 turns the signal on and 0 turns it off.
        MC.Signal(lstDev.Items(m_iSelectedIdx).SubItems(COL_MAC_ADD_1).Text, 1)

    End Sub

    Private Sub SignalOffStripMenu_Click(sender As Object, e As EventArgs) Handles SignalOffStripMenu.Click
        MC.Signal(lstDev.Items(m_iSelectedIdx).SubItems(COL_MAC_ADD_1).Text, 0)

    End Sub

    Private Sub ConfigStripMenu_Click(sender As Object, e As EventArgs) Handles ConfigStripMenu.Click

        ' A new dialog is made each time, and assigning the WithEvents field moves the
        ' NewParameters handler to it. It is shown modally on the stored reply of the selected
        ' device.
        m_frmConfigVMLink = New frmConfigVMLink
        m_frmConfigVMLink.VMLink_Param = m_aDevice(m_iSelectedIdx)

        m_frmConfigVMLink.ShowDialog()

    End Sub

    Private Sub m_frmConfigVMLink_NewParameters(ByVal Param As stc_ResponseFrame) Handles m_frmConfigVMLink.NewParameters
        ' The new name is sent before the configuration.
        MC.SetName(Param)
        MC.SetCfg(Param)

    End Sub

    ''' <summary>
    ''' Sets the caption, icon and button states, then fills the network choice and hands it to MC.
    ''' </summary>
    Private Sub frmScanDev_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Me.Text = g_Caption
        Me.Icon = frmMain.Icon

        cmdF1.Enabled = True
        cmdF2.Enabled = True
        ' Setup and signal buttons stay off until a VM Link row is selected; F6 to F8 are enabled
        ' nowhere in this form.
        cmdF3.Enabled = False
        cmdF4.Enabled = False
        cmdF5.Enabled = False
        cmdF6.Enabled = False
        cmdF7.Enabled = False
        cmdF8.Enabled = False

        Debug.Print("scandev load")
        ConfigureObject(g_cTT, cmdF1, eHMI_Img.IMG_CON, "", False, g_ShowToolTips)
        ConfigureObject(g_cTT, cmdF2, eHMI_Img.IMG_DISC, "", False, g_ShowToolTips)
        ConfigureObject(g_cTT, cmdF3, eHMI_Img.IMG_CONFIG, "", False, g_ShowToolTips)
        ConfigureObject(g_cTT, cmdF4, eHMI_Img.IMG_SIGNAL1, "", False, g_ShowToolTips)
        ConfigureObject(g_cTT, cmdF5, eHMI_Img.IMG_SIGNAL2, "", False, g_ShowToolTips)
        ' The command images are blank: the buttons say what they do, as in frmMain.
        cmdF1.Text = "Search" : cmdF2.Text = "Stop" : cmdF3.Text = "Setup" : cmdF4.Text = "Signal ON" : cmdF5.Text = "Signal OFF"


        ' With several addresses every network starts checked; cmdF1 reads the checks again before
        ' each search.
        If m_IP.Length > 1 Then
            ckboxIPAddr.Visible = True

            ReDim m_bSelectedNet(m_IP.Length - 1)

            ckboxIPAddr.Items.Clear()
            For IdNet As Integer = 0 To m_IP.Length - 1
                ckboxIPAddr.Items.Insert(IdNet, m_IP(IdNet))
                ckboxIPAddr.SetItemChecked(IdNet, True)
                ckboxIPAddr.SetItemCheckState(IdNet, CheckState.Checked)
            Next

            MC.SelectedNet = m_bSelectedNet
        Else
            ' With a single network, that network is always selected.
            ReDim m_bSelectedNet(0)
            m_bSelectedNet(0) = True
            ckboxIPAddr.Visible = False
            lblIP_Addr.Visible = True
            lblIP_Addr.Text = m_IP(0)
            MC.SelectedNet = m_bSelectedNet
        End If

    End Sub

    Private Sub cmdF2_Click(sender As Object, e As EventArgs) Handles cmdF2.Click
        ' Stops receiving replies; rows already listed stay.
        MC.StopListener()
    End Sub

    Private Sub cmdF3_Click(sender As Object, e As EventArgs) Handles cmdF3.Click
        ' Same as the Setup menu entry: a fresh modal dialog on the selected device.
        m_frmConfigVMLink = New frmConfigVMLink
        m_frmConfigVMLink.VMLink_Param = m_aDevice(m_iSelectedIdx)

        m_frmConfigVMLink.ShowDialog()
    End Sub

    Private Sub cmdF4_Click(sender As Object, e As EventArgs) Handles cmdF4.Click
        MC.Signal(lstDev.Items(m_iSelectedIdx).SubItems(COL_MAC_ADD_1).Text, 1)
    End Sub

    Private Sub cmdF5_Click(sender As Object, e As EventArgs) Handles cmdF5.Click
        MC.Signal(lstDev.Items(m_iSelectedIdx).SubItems(COL_MAC_ADD_1).Text, 0)

    End Sub

    Private Sub lstDev_ItemSelectionChanged(sender As Object, e As ListViewItemSelectionChangedEventArgs) Handles lstDev.ItemSelectionChanged
        ' This event also fires when an item loses selection, carrying that item's index; the
        ' buttons follow the device type found at that index.
        m_iSelectedIdx = e.ItemIndex

        If m_aDevice(m_iSelectedIdx).hw_type = 5 Then
            cmdF3.Enabled = True
            cmdF4.Enabled = True
            cmdF5.Enabled = True
        Else
            cmdF3.Enabled = False
            cmdF4.Enabled = False
            cmdF5.Enabled = False
        End If
    End Sub

    Private Sub frmScanDev_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Stops listening as the form closes, so no more replies arrive for it.
        MC.StopListener()
    End Sub
End Class
