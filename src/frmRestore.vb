''' <summary>
''' Lets the user pair the devices checked in the caller's list with the instruments in
''' cDevsStrums.ColStrumFils, which the messages treat as the backup's contents, and choose which
''' data categories to restore. ShowDialog must run first because it fills m_SelDev, which Load
''' reads to build m_RestDev (selected device to backup instrument). UpdateRestoreEnabled redraws
''' the list from both dictionaries and enables controls. The checkboxes keep m_RstMsk in step, and
''' the caller reads RestDev and MskRestore after the dialog closes.
''' </summary>
Public Class frmRestore

    ''' <summary>
    ''' Bitmask of BCK_MSK_* flags, one bit per checkbox. It is zeroed on each Load, so the restore
    ''' button stays disabled until at least one category is checked.
    ''' </summary>
    Private m_RstMsk As UInt16
    Dim m_Loaded As Boolean
    Dim m_Error As Boolean

    ''' <summary>
    ''' Devices checked by the caller, keyed by Instrument.Key. ShowDialog rebuilds it before every
    ''' showing.
    ''' </summary>
    Dim m_SelDev As New Dictionary(Of String, VMInstruments.Instrument)
    ''' <summary>
    ''' Pairing of each selected device (key) with the backup instrument whose data it will receive
    ''' (value). A selected device with no entry is left out of the restore.
    ''' </summary>
    Dim m_RestDev As New Dictionary(Of VMInstruments.Instrument, VMInstruments.Instrument)
    ''' <summary>
    ''' Quello che è successo sugli strumenti che verranno maccati all'apertura del restore
    ''' </summary>
    Friend ReadOnly Property MskRestore As UInt16
        Get
            Return m_RstMsk
        End Get
    End Property

    ''' <summary>
    ''' Returns the live dictionary, so the caller sees every change made through the context menu.
    ''' </summary>
    Public ReadOnly Property RestDev As Dictionary(Of VMInstruments.Instrument, VMInstruments.Instrument)
        Get
            Return m_RestDev
        End Get
    End Property


    Private Sub frmRestore_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        ' Runs each time the form regains focus, for example after the password dialog.
        ' User-dependent enablement is therefore recomputed from IsSupervisor.
        DpyUserModeInfo(lblUser)
        InitChkBoxs()
        UpdateRestoreEnabled()
    End Sub

    Private Sub frmRestore_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' Clearing the flag stops Move from dragging the main form while the next showing is still
        ' loading.
        m_Loaded = False
    End Sub

    Public Shadows Function ShowDialog(ByVal ListItems As ListView.CheckedListViewItemCollection, Optional owner As System.Windows.Forms.IWin32Window = Nothing) As System.Windows.Forms.DialogResult

        ' Each checked item's Tag is resolved through cDevsStrums. Dictionary.Add throws if two
        ' checked items resolve to the same Key.
        m_SelDev.Clear()
        Dim cSelDev As VMInstruments.Instrument
        For Each iLI As ListViewItem In ListItems
            cSelDev = cDevsStrums(iLI.Tag)
            m_SelDev.Add(cSelDev.Key, cSelDev)
        Next
        Return MyBase.ShowDialog(owner)

    End Function

    Private Sub frmRestore_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.F1
                If cmdF1.Enabled Then cmdF1.PerformClick()
            Case Keys.F2
                If cmdF2.Enabled Then cmdF2_Click(sender, Nothing)
            Case Keys.F3
            Case Keys.F4
            Case Keys.F5
            Case Keys.F6
            Case Keys.F7
            Case Keys.F8
                If cmdF8.Enabled Then cmdF8_Click(sender, Nothing)
        End Select

    End Sub

    Private Sub frmRestore_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Dim sDevNotInZip As New List(Of String)
        Dim sDevNotFound As New List(Of String)
        Dim sDevPaired As New List(Of String)

        ResizeFontControls(Me)

        Me.Icon = frmMain.Icon

        InitListView(lstStrums, False)
        ' Inserting at index 4 moves the column that was there to index 5, which is then
        ' relabelled as the backup EE column. UpdateRestoreEnabled fills the six columns by these
        ' indexes.
        lstStrums.Columns.Insert(4, "Bck " & My.Resources.sColumnVersion, 100, HorizontalAlignment.Right)
        lstStrums.CheckBoxes = False
        lstStrums.Columns(0).Width = 285
        lstStrums.Columns(5).Text = "Bck " & My.Resources.sColumnEE
        lstStrums.Columns(5).TextAlign = HorizontalAlignment.Right
        lstStrums.Columns(5).Width = 60

        m_RstMsk = 0
        InitChkBoxs()

        ' Immagini Pulsanti Grandi
        cmdF1.Text = String.Empty
        cmdF2.Text = String.Empty
        cmdF8.Text = String.Empty

        ConfigureObject(g_cTT2, cmdF1, eHMI_Img.GRD_V, "", False, g_ShowToolTips)
        ConfigureObject(g_cTT2, cmdF2, eHMI_Img.GRD_X, "", False, g_ShowToolTips)
        ConfigureObject(g_cTT2, cmdF8, eHMI_Img.GRD_R, "", False, g_ShowToolTips)

        Me.Text = g_Caption
        ' These two stay disabled until UpdateRestoreEnabled finds a selected device type that
        ' allows them.
        chkWheel.Enabled = False
        chkCalib.Enabled = False

        lstStrums.Items.Clear()
        m_RestDev.Clear() ' Non necessario perchè viene elaborato al caricamento
        m_Error = False

        ' Pairs every backup instrument with at most one selected device. Any exception while
        ' pairing puts the instrument on the not-compatible list and sets m_Error. One such case
        ' is Add on a selected device that is already paired.
        For Each cDev As VMInstruments.Instrument In cDevsStrums.ColStrumFils.Values
            cDev.Rst_Valid = True
            Try
                Dim cDevBckFind As VMInstruments.Instrument = Nothing
                ' Prima cerca massima corrispondenza Type, Sigla, Num
                For Each de As KeyValuePair(Of String, VMInstruments.Instrument) In m_SelDev
                    If de.Value.Key = cDev.Key Then
                        cDevBckFind = de.Value
                        Exit For
                    End If
                Next

                ' Se non caricato cerca la prima corrispondenza di Type tra i selezionati.
                If ( _
                    cDevBckFind Is Nothing _
                    And cVMSys.SystemType(False) <> VMInstruments.eSystemType.VM15 _
                    ) Then
                    For Each de As KeyValuePair(Of String, VMInstruments.Instrument) In m_SelDev
                        ' A candidate must have the same Type and be still unpaired. Its own Sigla
                        ' plus Num must also not be in the backup, because otherwise it has an
                        ' exact match of its own.
                        If de.Value.Type = cDev.Type _
                            And Not m_RestDev.ContainsKey(de.Value) _
                            And Not (cDevsStrums.ColStrumFils.ContainsKey(String.Concat(de.Value.Sigla, CStr(de.Value.Num)))) Then

                            ' Answering No moves on to the next candidate of the same Type. So one
                            ' backup instrument can prompt several times.
                            If PrettyMessageBox(Me, String.Format(My.Resources.sRestoreDifferentBoardNumRequest, de.Value.Key, cDev.Key), Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Yes Then
                                LogEvent(String.Format("Select Restore {1} on Device {0}", de.Value.Key, cDev.Key), EventLogEntryType.Warning)
                                cDevBckFind = de.Value
                                Exit For
                            End If
                        End If
                    Next
                End If

                If cDevBckFind IsNot Nothing Then
                    m_RestDev.Add(cDevBckFind, cDev)
                    ' Paired devices are left out of the missing-device warning below.
                    sDevPaired.Add(cDevBckFind.Key)
                End If
            Catch ex As Exception
                sDevNotFound.Add(cDev.VisDescr)
                m_Error = True
            End Try
        Next

        ' Only when at least one pairing was made, each unpaired selected device whose Key is
        ' missing from the backup is reported. If the lookup fails, the device goes on the
        ' not-in-backup list.
        If sDevPaired.Count > 0 Then
            For Each de As KeyValuePair(Of String, VMInstruments.Instrument) In m_SelDev
                If Not sDevPaired.Contains(de.Key) Then

                    Dim cDev As VMInstruments.Instrument
                    Try
                        cDev = cDevsStrums.ColStrumFils(de.Key)
                    Catch ex As Exception
                        sDevNotInZip.Add(de.Value.VisDescr)
                    End Try
                End If
            Next
        End If

        If sDevNotInZip.Count > 0 Then
            PrettyMessageBox(Me, String.Format(My.Resources.sRestoreSelectedDeviceNotInBackupFile, String.Join(", ", sDevNotInZip.ToArray())), Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If

        If sDevNotFound.Count > 0 Then
            ' Equal counts mean that no backup instrument could be processed, which gives an
            ' error. A partial failure gives only a warning, and only if the setting allows it.
            If sDevNotFound.Count = cDevsStrums.ColStrumFils.Count Then
                PrettyMessageBox(Me, String.Format(My.Resources.sRestoreNoCompatibleDevices, String.Join(", ", sDevNotFound.ToArray())), Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                If (My.Settings.ShowNotCompatibleDevicesMessage) Then
                    PrettyMessageBox(Me, String.Format(My.Resources.sRestoreSomeNotCompatibleDevices, String.Join(", ", sDevNotFound.ToArray())), Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            End If
        End If

        UpdateRestoreEnabled()
        m_Loaded = True

    End Sub

    Private Sub cmdF1_Click(sender As Object, e As EventArgs) Handles cmdF1.Click

    End Sub

    Private Sub cmdF2_Click(sender As Object, e As EventArgs) Handles cmdF2.Click
        Me.Close()
    End Sub

    Private Sub InitChkBoxs()
        ' Setting Checked here fires the CheckedChanged handlers, which rebuild the same bits, so
        ' the mask and the boxes stay consistent.
        chkOptions.Enabled = IsSupervisor
        ' UpdateRestoreEnabled enables calibration for a supervisor when the devices allow it.
        chkCalib.Enabled = False

        ' Example: with a mask of BCK_MSK_WORK Or BCK_MSK_STUP, only chkWork and chkSetup come out
        ' checked.
        chkWork.Checked = (m_RstMsk And BCK_MSK_WORK) <> 0
        chkWheel.Checked = (m_RstMsk And BCK_MSK_EQCM) <> 0
        chkOptions.Checked = (m_RstMsk And BCK_MSK_OPZ) <> 0
        chkSetup.Checked = (m_RstMsk And BCK_MSK_STUP) <> 0
        chkCalib.Checked = (m_RstMsk And BCK_MSK_TART) <> 0
    End Sub

    Private Sub UpdateRestoreEnabled()
        ' Each selected device gets a row keyed by its Key, which is created once with five empty
        ' subitems. Later calls only update it.
        For Each de As KeyValuePair(Of String, VMInstruments.Instrument) In m_SelDev
            Dim iLI As ListViewItem
            If lstStrums.Items.ContainsKey(de.Key) Then
                iLI = lstStrums.Items(de.Key)
            Else
                iLI = lstStrums.Items.Add(de.Key, de.Value.VisDescr, 0)
                iLI.UseItemStyleForSubItems = False
                iLI.SubItems.Add("")
                iLI.SubItems.Add("")
                iLI.SubItems.Add("")
                iLI.SubItems.Add("")
                iLI.SubItems.Add("")
            End If

            If m_RestDev.ContainsKey(de.Value) Then
                Dim KVP As KeyValuePair(Of VMInstruments.Instrument, VMInstruments.Instrument) = New KeyValuePair(Of VMInstruments.Instrument, VMInstruments.Instrument)(de.Value, m_RestDev(de.Value))
                ' The Tag always holds a KeyValuePair of the selected device and its backup
                ' instrument, which is Nothing when unpaired. The context menu reads this Tag.
                iLI.Tag = KVP
                ' Client devices are compared by IdClient and the others by Num. A difference adds
                ' the backup board's id or number as a suffix. Example: a selected Num of 2 paired
                ' with a backup Num of 3 shows the suffix with 3.
                If KVP.Key.IsClient And Not KVP.Key.IdClient = KVP.Value.IdClient Then
                    iLI.SubItems(0).Text = String.Format("{0}{1}", KVP.Key.VisDescr, String.Format(My.Resources.sRestoreDifferentBoardAnnotationSuffix, KVP.Value.IdClient))
                ElseIf (Not KVP.Key.IsClient) And Not KVP.Key.Num = KVP.Value.Num Then
                    iLI.SubItems(0).Text = String.Format("{0}{1}", KVP.Key.VisDescr, String.Format(My.Resources.sRestoreDifferentBoardAnnotationSuffix, KVP.Value.Num))
                Else
                    iLI.SubItems(0).Text = String.Format("{0}", KVP.Key.VisDescr)
                End If
            Else
                Dim iCount As Integer = 0
                ' Counts paired backup instruments with the same Sigla. If there are none, the
                ' backup seems to lack this device ("not Found"). Otherwise a matching one exists
                ' but is assigned elsewhere ("not Selection").
                For Each k In m_RestDev.Values
                    If k.Sigla = de.Value.Sigla Then iCount += 1
                Next
                If iCount = 0 Then
                    iLI.Text = String.Format("{0} (not Found)", de.Value.VisDescr)
                Else
                    iLI.Text = String.Format("{0} (not Selection)", de.Value.VisDescr)
                End If
                iLI.Tag = New KeyValuePair(Of VMInstruments.Instrument, VMInstruments.Instrument)(de.Value, Nothing)

            End If

            iLI.SubItems(1).Text = de.Value.Sigla
            iLI.SubItems(2).Text = de.Value.Version(False)
            ' Tag.value is read late-bound. The backup columns are filled only when a backup
            ' instrument is paired.
            If iLI.Tag IsNot Nothing AndAlso TypeOf iLI.Tag Is KeyValuePair(Of VMInstruments.Instrument, VMInstruments.Instrument) AndAlso iLI.Tag.value IsNot Nothing Then
                iLI.SubItems(4).Text = CType(iLI.Tag.value, VMInstruments.Instrument).Version(False)
                iLI.SubItems(5).Text = CType(iLI.Tag.value, VMInstruments.Instrument)(False)
            Else
                iLI.SubItems(4).Text = ""
                iLI.SubItems(5).Text = ""
            End If
            iLI.SubItems(3).Text = de.Value(False)
            ' Calibration can be enabled by any one supervisor-visible device whose type is not
            ' PA, PC or VL. Nothing in this loop disables it again.
            If IsSupervisor _
                AndAlso (de.Value.Type <> VMInstruments.InstrType.PA) _
                AndAlso (de.Value.Type <> VMInstruments.InstrType.PC) _
                AndAlso (de.Value.Type <> VMInstruments.InstrType.VL) Then
                chkCalib.Enabled = True
            End If
            If de.Value.Type = VMInstruments.InstrType.BA Then
                chkWheel.Enabled = True
                chkWheel.Visible = True
            End If
        Next

        ' Example: with a mask of 0, or with no rows, the restore button stays disabled.
        cmdF1.Enabled = (m_RstMsk <> 0) And (lstStrums.Items.Count > 0)


    End Sub

    Private Sub lstStrums_MouseUp(sender As Object, e As MouseEventArgs) Handles lstStrums.MouseUp
        Dim cMenu As New ContextMenuStrip
        Dim iLI As ListViewItem = lstStrums.GetItemAt(e.Location.X, e.Location.Y)

        ' Only a single right-click by a supervisor on a row opens the pairing menu.
        If iLI IsNot Nothing And IsSupervisor And e.Button = Windows.Forms.MouseButtons.Right And e.Clicks = 1 Then

            Dim KVP As KeyValuePair(Of VMInstruments.Instrument, VMInstruments.Instrument) = iLI.Tag

            Dim iMI As ToolStripMenuItem
            iMI = cMenu.Items.Add("None", Nothing, AddressOf MenuChangeBck)
            ' Each menu Tag is {selected device, current backup, candidate}. A Nothing candidate
            ' means "None", which removes the pairing.
            iMI.Tag = New VMInstruments.Instrument() {KVP.Key, Nothing, Nothing}
            iMI.Checked = True
            cMenu.Items.Add(New ToolStripSeparator)

            For Each de As VMInstruments.Instrument In cDevsStrums.ColStrumFils.Values
                ' Only backup instruments of the same Type are offered. The current pairing gets
                ' the check mark instead of "None".
                If KVP.Key.Type = de.Type Then
                    Dim iMIDev As ToolStripMenuItem = cMenu.Items.Add(de.VisDescr, Nothing, AddressOf MenuChangeBck)
                    iMIDev.Tag = New VMInstruments.Instrument() {KVP.Key, KVP.Value, de}
                    If iLI.Tag IsNot Nothing AndAlso KVP.Value IsNot Nothing AndAlso KVP.Value.Key = de.Key Then
                        iMIDev.Checked = True
                        iMI.Checked = False
                    Else
                        iMIDev.Checked = False
                    End If
                End If
            Next

            cMenu.Show(lstStrums, e.Location)
        End If
    End Sub

    Private Sub MenuChangeBck(sender As Object, e As EventArgs)
        Dim cMenu As ToolStripMenuItem = sender
        Dim Tmp() As VMInstruments.Instrument = cMenu.Tag

        If Tmp(2) IsNot Nothing Then
            ' Replaces any existing pairing or adds a new one for the selected device.
            m_RestDev(Tmp(0)) = Tmp(2)
        Else
            m_RestDev.Remove(Tmp(0))
        End If

        UpdateRestoreEnabled()
    End Sub

    Private Sub chkWork_CheckedChanged(sender As Object, e As EventArgs) Handles chkWork.CheckedChanged
        If chkWork.Checked Then
            m_RstMsk = m_RstMsk Or BCK_MSK_WORK
        Else
            ' Clearing uses And Not so that the other category bits are kept.
            m_RstMsk = m_RstMsk And (Not BCK_MSK_WORK)
        End If
        UpdateRestoreEnabled()
    End Sub

    Private Sub chkSetup_CheckedChanged(sender As Object, e As EventArgs) Handles chkSetup.CheckedChanged
        If chkSetup.Checked Then
            m_RstMsk = m_RstMsk Or BCK_MSK_STUP
        Else
            m_RstMsk = m_RstMsk And (Not BCK_MSK_STUP)
        End If
        UpdateRestoreEnabled()
    End Sub

    Private Sub chkCalib_CheckedChanged(sender As Object, e As EventArgs) Handles chkCalib.CheckedChanged
        If chkCalib.Checked Then
            m_RstMsk = m_RstMsk Or BCK_MSK_TART
        Else
            m_RstMsk = m_RstMsk And (Not BCK_MSK_TART)
        End If
        UpdateRestoreEnabled()
    End Sub

    Private Sub chkOptions_CheckedChanged(sender As Object, e As EventArgs) Handles chkOptions.CheckedChanged
        If chkOptions.Checked Then
            m_RstMsk = m_RstMsk Or BCK_MSK_OPZ
        Else
            m_RstMsk = m_RstMsk And (Not BCK_MSK_OPZ)
        End If
        UpdateRestoreEnabled()
    End Sub

    Private Sub chkWheel_CheckedChanged(sender As Object, e As EventArgs) Handles chkWheel.CheckedChanged
        If chkWheel.Checked Then
            m_RstMsk = m_RstMsk Or BCK_MSK_EQCM
        Else
            m_RstMsk = m_RstMsk And (Not BCK_MSK_EQCM)
        End If
        UpdateRestoreEnabled()
    End Sub

    Private Sub frmRestore_Move(sender As Object, e As EventArgs) Handles Me.Move
        ' Keeps the main form aligned with this dialog, but only after Load has finished.
        If m_Loaded Then frmMain.Location = Me.Location
    End Sub

    Private Sub cmdF8_Click(sender As Object, e As EventArgs) Handles cmdF8.Click
        ' The dialog is modal over this form. Returning from it reactivates the form, which
        ' refreshes the supervisor-dependent controls.
        frmPassword.ShowDialog(Me)
    End Sub
End Class
