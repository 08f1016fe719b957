Imports CymeLio.VMInstruments
Imports wyDay.Controls

''' <summary>
''' Main window: the list of the instruments and panels of the connected system and the command bar.
''' The other forms and modUpdate use its default instance.
''' </summary>
Public Class frmMain

    ''' <summary>
    ''' The operation running, which decides the commands enabled.
    ''' </summary>
    Public Enum eBck_Action
        ''' <summary>
        ''' Only eBck_Idle enables the commands other than Abort in UpdateCommandsBar; every other
        ''' value means an operation is running.
        ''' </summary>
        eBck_Idle
        eBck_Scan
        eBck_Backup
        eBck_Restore
        eBck_Update
    End Enum

    ''' <summary>
    ''' Set only by SetCommandsForOp. UpdateCommandsBar, Abort, the Update command and the event
    ''' handlers read it to decide what to do.
    ''' </summary>
    Private m_Op As eBck_Action = eBck_Action.eBck_Idle
    ''' <summary>
    ''' The list's bottom edge as laid out at load. Returning to idle stretches the list back down
    ''' to it, undoing any height change made while an update showed pnlInfoFW.
    ''' </summary>
    Private m_ListBottom As Integer
    ''' <summary>
    ''' WithEvents fields: once they are assigned in Load, the Handles clauses of the event handlers
    ''' below receive the events of the shared system and instruments objects.
    ''' </summary>
    Private WithEvents m_VMSys As VMSystem
    Private WithEvents m_Strums As Instruments
    ''' <summary>
    ''' The in-window message shown now, or Nothing. There is at most one, because each new message
    ''' replaces it.
    ''' </summary>
    Private m_InnerMsg As ctrlInnerMessage

#Region "Form"
    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Text = g_Caption
        Icon = My.Resources.Balance
        LoadSettings()
        m_VMSys = cVMSys
        m_Strums = cDevsStrums
        AddHandler modGenerale.onChangeMode, AddressOf OnChangeMode
        InitListView(lstStrums, True)
        ' Captured after InitListView and before any operation changes the list's height.
        m_ListBottom = lstStrums.Bottom
        Dim imgs As eHMI_Img() = {eHMI_Img.Srv_Connect, eHMI_Img.Srv_KO, eHMI_Img.Srv_Backup, eHMI_Img.Srv_Restore, eHMI_Img.Srv_Fw_Up,
                                  eHMI_Img.Srv_Viewer, eHMI_Img.Srv_Find, eHMI_Img.Srv_Setup, eHMI_Img.Srv_User, eHMI_Img.Srv_Information}
        Dim captions As String() = {"Connect", "Abort", "Backup", "Restore", "Update", "Viewer", "VMLink", "Setup", "Login", "Info"}
        For i As Integer = 0 To imgs.Length - 1
            ' Buttons are found by name, so the i-th image and caption go to cmdF(i+1). For
            ' example, index 2 gives cmdF3, "Backup", which the F3 key also presses through
            ' KeyDown.
            Dim cmd As Control = pnlCommands.Controls("cmdF" & (i + 1))
            cmd.Text = captions(i)
            ConfigureObject(g_cTT, cmd, imgs(i), "", False, g_ShowToolTips)
        Next
        DpyUserModeInfo(lblUser)
        ' Starts idle, which sets the enabled state of every command for the current connection
        ' state.
        SetCommandsForOp(eBck_Action.eBck_Idle)
        MessageBarUpdate()
    End Sub

    Private Sub frmMain_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        SaveSettings()
        ' Closing the window also closes an open connection.
        If cVMSys.IsConnected Then cVMSys.CloseConnection()
    End Sub

    Private Sub frmMain_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' F1 to F10 map to cmdF1 to cmdF10 by offset: Keys.F4 - Keys.F1 + 1 = 4 gives cmdF4.
        If e.KeyCode >= Keys.F1 AndAlso e.KeyCode <= Keys.F10 Then
            Dim cmd As Button = pnlCommands.Controls("cmdF" & (e.KeyCode - Keys.F1 + 1))
            ' A disabled command is not run, but the key is still marked handled.
            If cmd.Enabled Then cmd.PerformClick()
            e.Handled = True
        End If
    End Sub

    Private Sub OnChangeMode(ServiceMode As Boolean, DebugMode As Boolean)
        DpyUserModeInfo(lblUser)
        UpdateCommandsBar()
    End Sub

    Private Sub tmrBlinkText_Tick(sender As Object, e As EventArgs) Handles tmrBlinkText.Tick
        ' Each tick flips the colour between red and normal text, so the label blinks while the
        ' timer runs. Going idle stops the timer.
        lblUpdatePhaseDescri.ForeColor = If(lblUpdatePhaseDescri.ForeColor = Color.Red, SystemColors.ControlText, Color.Red)
    End Sub
#End Region

#Region "Commands bar"
    ''' <summary>
    ''' Enables the commands for the operation: all of them when idle, only Abort while one runs.
    ''' Back to idle it undoes what an update left on the window.
    ''' </summary>
    Public Sub SetCommandsForOp(ByVal op As eBck_Action)
        m_Op = op
        If op = eBck_Action.eBck_Idle Then
            ' Only the idle branch turns the shared MasterEnableButton switch on. It is turned
            ' back on here whatever turned it off.
            MasterEnableButton.ButtonsEnabled = True
            pnlInfoFW.Visible = False
            tmrBlinkText.Enabled = False
            ' Restores the list to the height recorded at load.
            lstStrums.Height = m_ListBottom - lstStrums.Top
            lstStrums.Cursor = Cursors.Default
            Cursor = Cursors.Default
        Else
            ' A running operation shows the wait cursor. The idle branch puts back the default
            ' cursor.
            Cursor = Cursors.WaitCursor
        End If
        UpdateCommandsBar()
    End Sub

    Public Sub UpdateCommandsBar()
        Dim idle As Boolean = (m_Op = eBck_Action.eBck_Idle)
        ' connected is False while any operation runs, so Backup, Restore and Update stay disabled
        ' then, even with the connection open.
        Dim connected As Boolean = idle AndAlso cVMSys.IsConnected
        ' The first button follows the connection state: its image and caption switch between
        ' Connect and Disconnect, whatever the operation.
        ConfigureObject(g_cTT, cmdF1, If(cVMSys.IsConnected, eHMI_Img.Srv_Disconnect, eHMI_Img.Srv_Connect), "", False, g_ShowToolTips)
        cmdF1.Text = If(cVMSys.IsConnected, "Disconnect", "Connect")
        cmdF1.Enabled = idle
        ' Abort is enabled exactly when an operation runs.
        cmdF2.Enabled = Not idle
        ' Backup needs at least one checked row, and Restore follows the same rule.
        cmdF3.Enabled = connected AndAlso lstStrums.CheckedItems.Count > 0
        cmdF4.Enabled = cmdF3.Enabled
        cmdF5.Enabled = connected
        cmdF6.Enabled = idle
        cmdF7.Enabled = idle
        ' The system type can be set only while disconnected.
        cmdF8.Enabled = idle AndAlso Not cVMSys.IsConnected
        cmdF9.Enabled = idle
        cmdF10.Enabled = idle
    End Sub

    ''' <summary>
    ''' The message bar: the host connected to, or that there is no connection.
    ''' </summary>
    Public Sub MessageBarUpdate()
        If cVMSys.IsConnected Then
            ' sConnected has one placeholder, which receives "host:port".
            lblMessage.Text = String.Format(My.Resources.sConnected, g_TCP_IP__ & ":" & g_CmdPort_)
        Else
            lblMessage.Text = My.Resources.sDisconnected
        End If
    End Sub

    Private Sub cmdF1_Click(sender As Object, e As EventArgs) Handles cmdF1.Click
        ' One button both connects and disconnects, depending on the current state.
        If cVMSys.IsConnected Then
            ConnectionClose()
        Else
            ConnectionScan(False)
        End If
    End Sub

    Private Sub cmdF2_Click(sender As Object, e As EventArgs) Handles cmdF2.Click
        ' During an update the abort goes to modUpdate. Otherwise the global abort flag is set and
        ' each selected instrument is told to stop.
        If m_Op = eBck_Action.eBck_Update Then
            modUpdate.AbortUpdate()
        Else
            modGenerale.Abort()
            For Each I As Instrument In cDevsStrums.SelectedStrums.Values
                I.Abort()
            Next
        End If
    End Sub

    Private Sub cmdF3_Click(sender As Object, e As EventArgs) Handles cmdF3.Click
        ' The devices are read first. If any read fails or is aborted, no file dialog is shown.
        If Not BackupSelected() Then
            PrettyMessageBox(Me, My.Resources.sBackupKO, Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        Using dlg As New SaveFileDialog
            dlg.Filter = If(cVMSys.SystemType = eSystemType.VM15, My.Resources.sBackupFileDialogFilterVM15, My.Resources.sBackupFileDialogFilterVM25)
            dlg.InitialDirectory = Application.StartupPath & My.Settings.FOLDER_BACKUP
            If dlg.ShowDialog(Me) <> DialogResult.OK Then Return
            ' The file is written from the data that BackupSelected has just read.
            If cDevsStrums.SaveBckFile(dlg.FileName) Then
                PrettyMessageBox(Me, My.Resources.sBackupSavedOk & vbCrLf & dlg.FileName, Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                PrettyMessageBox(Me, My.Resources.sBackupFileKo, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Reads the memory of each checked instrument, one at a time; True when every read succeeded.
    ''' </summary>
    Friend Function BackupSelected() As Boolean
        ' The selection is rebuilt from the rows checked at this moment.
        FillSelectedStrums()
        SetCommandsForOp(eBck_Action.eBck_Backup)
        ' Clears an abort left by an earlier operation, so ReqAbort reflects only this run.
        ResetAbort()
        ' With no checked instruments, the result is False.
        Dim bOk As Boolean = cDevsStrums.SelectedStrums.Count > 0
        For Each I As Instrument In cDevsStrums.SelectedStrums.Values
            I.Bck_Backup()
            ' Bck_Backup starts the read. WaitAction holds here until the instrument is no longer
            ' busy, so instruments are read one after another.
            WaitAction(I)
            ' A failed read makes the result False, but the loop still goes on to the remaining
            ' instruments.
            bOk = bOk AndAlso I.Bck_Valid
            ' Abort is checked after each instrument, so the current read finishes before the loop
            ' stops.
            If ReqAbort Then Exit For
        Next
        SetCommandsForOp(eBck_Action.eBck_Idle)
        ' An aborted run reports False even if every read it made succeeded.
        Return bOk AndAlso Not ReqAbort
    End Function

    Private Sub WaitAction(ByVal I As Instrument)
        ' On the UI thread, GUIUtils.Sleep pumps messages, so the window and the Abort button keep
        ' answering while the instrument is polled every 50 ms.
        Do While I.ActionBusy
            GUIUtils.Sleep(50)
        Loop
        ' One more pump lets status updates queued by the event handlers run before the caller
        ' reads the result.
        Application.DoEvents()
    End Sub

    Private Sub cmdF4_Click(sender As Object, e As EventArgs) Handles cmdF4.Click
        Using dlg As New OpenFileDialog
            dlg.Filter = If(cVMSys.SystemType = eSystemType.VM15, My.Resources.sLoadBckFileDialogFilterVM15, My.Resources.sLoadBckFileDialogFilterVM25)
            dlg.InitialDirectory = Application.StartupPath & My.Settings.FOLDER_BACKUP
            If dlg.ShowDialog(Me) = DialogResult.OK Then RestoreFromFile(dlg.FileName)
        End Using
    End Sub

    ''' <summary>
    ''' Restores the checked instruments from the file: frmRestore pairs them with the file's entries;
    ''' each device is read, merged with its entry, written and verified.
    ''' </summary>
    Friend Function RestoreFromFile(ByVal sPath As String) As Boolean
        ' Keys are the checked instruments. Each value is the file entry paired with that
        ' instrument, or Nothing when there is no pairing.
        Dim results As New SortedList(Of Instrument, Instrument)
        Dim err As ePFM_Result = ePFM_Result.PFM_OK
        If Not cDevsStrums.RestoreSelection(sPath, lstStrums.CheckedItems, results, err) Then
            ' A False result with err still PFM_OK shows no message here.
            If err <> ePFM_Result.PFM_OK Then PrettyMessageBox(Me, My.Resources.sErrorFileVersion & " (" & err.ToString & ")", Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If
        SetCommandsForOp(eBck_Action.eBck_Restore)
        ResetAbort()
        ' An empty pairing gives False.
        Dim bOk As Boolean = results.Count > 0
        For Each pair As KeyValuePair(Of Instrument, Instrument) In results
            Dim cSel As Instrument = pair.Key
            ' An unpaired instrument is skipped without changing the result.
            If pair.Value Is Nothing Then Continue For
            ' The device is read first, so MergeBckFile has its current memory to combine with the
            ' file entry before anything is written.
            cSel.Bck_Backup()
            WaitAction(cSel)
            If Not cSel.Bck_Valid OrElse Not cDevsStrums.MergeBckFile(sPath, cSel, pair.Value) Then
                SetRowStatus(cSel, My.Resources.sMergeError, Color.Red)
                bOk = False
                Continue For
            End If
            cSel.Bck_Restore(eBck_RestoreMode.eBck_Md_All)
            WaitAction(cSel)
            ' A failed write skips the read-back and verify for this instrument.
            If cSel.GetLastError <> eBck_Result.OK Then
                bOk = False
                Continue For
            End If
            ' Reads the device again after the write. Bck_Verify compares it and returns an
            ' address in errAdr, shown as four hex digits; for example, 42 is shown as 0x002A.
            cSel.Bck_Backup(True)
            WaitAction(cSel)
            Dim errAdr As Integer
            If cSel.Bck_Verify(errAdr) = eBck_Result.OK Then
                SetRowStatus(cSel, My.Resources.sRestoreOk, Color.Green)
            Else
                SetRowStatus(cSel, My.Resources.sVerifyErrorMsg & " 0x" & errAdr.ToString("X4"), Color.Red)
                bOk = False
            End If
            If ReqAbort Then Exit For
        Next
        SetCommandsForOp(eBck_Action.eBck_Idle)
        ' Unlike BackupSelected, restore shows its own summary message.
        PrettyMessageBox(Me, If(bOk, My.Resources.sRestoreOk, My.Resources.sRestoreNotOk), Text, MessageBoxButtons.OK, If(bOk, MessageBoxIcon.Information, MessageBoxIcon.Warning))
        Return bOk
    End Function

    Private Sub cmdF5_Click(sender As Object, e As EventArgs) Handles cmdF5.Click
        FillSelectedStrums()
        ' The update state is set before the run starts, so Abort is routed to modUpdate.
        SetCommandsForOp(eBck_Action.eBck_Update)
        Try
            modUpdate.UpdateFirmware()
        Finally
            ' A run that goes on (on its timer) sets Idle when it ends (modUpdate.RestoreUIAfterUpdate).
            If m_Op = eBck_Action.eBck_Update AndAlso Not modUpdate.IsUpdateInProgress Then SetCommandsForOp(eBck_Action.eBck_Idle)
        End Try
    End Sub

    Private Sub cmdF8_Click(sender As Object, e As EventArgs) Handles cmdF8.Click
        Dim labels As String() = {"AUTO", "VM15", "VM25"}
        Dim values As Object() = {eSystemType.UnKnown, eSystemType.VM15, eSystemType.VM25}
        ' CObj boxes the value, so IndexOf over the Object array compares by value. A type that is
        ' not among the three gives -1.
        Dim cur As Integer = Array.IndexOf(values, CObj(cVMSys.SystemType(False)))
        Dim sel As Object = SelectCombo(Me, My.Resources.sTooltipSetup, My.Resources.sDescriptionSelectionSystem, labels, values, cur, Nothing)
        ' A Nothing result from SelectCombo leaves the system type and the settings unchanged.
        If sel IsNot Nothing Then
            ' UnKnown is the value behind the "AUTO" label.
            cVMSys.SystemType(True) = CType(sel, eSystemType)
            SaveSettings()
        End If
    End Sub

    Private Sub cmdF9_Click(sender As Object, e As EventArgs) Handles cmdF9.Click
        Using frm As New frmPassword
            frm.ShowDialog(Me)
        End Using
    End Sub

    Private Sub cmdF10_Click(sender As Object, e As EventArgs) Handles cmdF10.Click
        ' {1} is the line break placed between each part of the text.
        Dim sInfo As String = String.Format("{0}{1}Build {2}{1}Backup Dll v{3}{1}Analysis Dll v{4}", g_Caption, vbCrLf, HumanReadableVersionBuild, g_BackupDllVersion, g_AnalysisDllVersion)
        Dim docs As List(Of String) = DocFileNames
        For Each sDoc As String In docs
            sInfo &= vbCrLf & IO.Path.GetFileName(sDoc)
        Next
        ' When documentation files exist, OK opens each of them and Cancel only closes the box.
        If docs.Count > 0 Then
            If PrettyMessageBox(Me, sInfo, My.Resources.sTooltipInfo, MessageBoxButtons.OKCancel, MessageBoxIcon.Information) = DialogResult.OK Then
                For Each sDoc As String In docs
                    modViewer.ShellOpen(sDoc)
                Next
            End If
        Else
            PrettyMessageBox(Me, sInfo, My.Resources.sTooltipInfo, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    Private Sub cmdF6_Click(sender As Object, e As EventArgs) Handles cmdF6.Click
        modViewer.Viewer(cVMSys.SystemType, Me)
    End Sub

    ' The default instance is kept between searches, and with it the sockets its New opened.
    Private Sub cmdF7_Click(sender As Object, e As EventArgs) Handles cmdF7.Click
        frmScanDev.ShowDialog(Me)
    End Sub
#End Region

#Region "Connection"
    ''' <summary>
    ''' Opens the connection to the host and port of the settings, reads the panels and HMIs and
    ''' scans the bus; each instrument found becomes a row of the list.
    ''' </summary>
    Public Sub ConnectionScan(ByVal PanelUpdated As Boolean)
        ' The whole scan runs in the scan state. Finally returns to idle and refreshes the message
        ' bar even after an exception.
        SetCommandsForOp(eBck_Action.eBck_Scan)
        ResetAbort()
        Try
            ' Rows are cleared first. During Scan, the DevFound and DevError events add them back.
            lstStrums.Items.Clear()
            lblMessage.Text = My.Resources.sSearchingInProgress
            ' A connection is opened only if none is open, so a rescan reuses the current one.
            If Not cVMSys.IsConnected Then cVMSys.OpenConnection(g_TCP_IP__, g_CmdPort_)
            If cVMSys.IsConnected Then
                ' The collections are reset before the client configuration is loaded and the bus
                ' is scanned.
                cDevsStrums.ResetCollections()
                cDevsStrums.ClientCfg = cVMSys.LoadClientCfg()
                cDevsStrums.Scan(cVMSys.SystemType)
            Else
                PrettyMessageBox(Me, String.Format(My.Resources.sErrorScadaConnection, g_TCP_IP__ & ":" & g_CmdPort_), Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch ex As Exception
            ' Exceptions are logged, not shown to the user.
            LogEvent(ex)
        Finally
            SetCommandsForOp(eBck_Action.eBck_Idle)
            MessageBarUpdate()
        End Try
    End Sub

    Public Sub ConnectionClose()
        cVMSys.CloseConnection()
        lstStrums.Items.Clear()
        ' Clearing the selection stops later operations from using instruments of the closed
        ' connection.
        cDevsStrums.SelectedStrums.Clear()
        UpdateCommandsBar()
        MessageBarUpdate()
    End Sub

    ''' <summary>
    ''' Reads one instrument's versions again into its row.
    ''' </summary>
    Public Sub DeviceReloadVersion(ByVal key As String)
        Dim I As Instrument = cDevsStrums(key)
        If I Is Nothing Then Return
        I.Version(True) = I.Version(True)
        I.EEVersion(True) = I.EEVersion(True)
        ' AddInstrument finds the existing row by key and rewrites its version cells.
        AddInstrument(I)
    End Sub

    ''' <summary>
    ''' The row of the instrument, added or refreshed: device, id, version, EE version, status.
    ''' </summary>
    Public Function AddInstrument(ByVal I As Instrument) As ListViewItem
        Dim item As ListViewItem
        ' Rows are keyed by Instrument.Key, so calling again updates the row instead of adding a
        ' duplicate.
        If lstStrums.Items.ContainsKey(I.Key) Then
            item = lstStrums.Items(I.Key)
        Else
            ' A cell is added for each column from LST_COL_ID_ to LST_COL_STS, so the SubItems
            ' indexes used below and in SetRowStatus exist.
            item = New CustDrawListViews.SelectVisibleCheckboxListViewItem(I.VisDescr)
            item.Name = I.Key
            item.Tag = I.Key
            ' Turned off so SetRowStatus can colour only the status cell.
            item.UseItemStyleForSubItems = False
            For n As Integer = LST_COL_ID_ To LST_COL_STS
                item.SubItems.Add("")
            Next
            lstStrums.Items.Add(item)
        End If
        ' Clients show IdClient in the id column; other instruments show Num.
        item.SubItems(LST_COL_ID_).Text = CStr(If(I.IsClient, I.IdClient, I.Num))
        item.SubItems(LST_COL_VER).Text = I.Version(False)
        item.SubItems(LST_COL_EE_).Text = I.EEVersion(False)
        Return item
    End Function

    Private Sub SetRowStatus(ByVal I As Instrument, ByVal sText As String, ByVal clr As Color)
        ' An unknown instrument, or one without a row, leaves the list unchanged.
        If I Is Nothing OrElse Not lstStrums.Items.ContainsKey(I.Key) Then Return
        With lstStrums.Items(I.Key).SubItems(LST_COL_STS)
            .Text = sText
            .ForeColor = clr
        End With
    End Sub

    ''' <summary>
    ''' The checked rows become the selected instruments that backup and update read.
    ''' </summary>
    Private Sub FillSelectedStrums()
        cDevsStrums.SelectedStrums.Clear()
        For Each item As ListViewItem In lstStrums.CheckedItems
            Dim I As Instrument = cDevsStrums(CStr(item.Tag))
            ' The selection is keyed by the row's index in the list.
            If I IsNot Nothing Then cDevsStrums.SelectedStrums.Add(item.Index, I)
        Next
    End Sub

    Private Sub lstStrums_ItemChecked(sender As Object, e As ItemCheckedEventArgs) Handles lstStrums.ItemChecked
        ' Checking rows while an operation runs leaves the commands unchanged.
        If m_Op = eBck_Action.eBck_Idle Then UpdateCommandsBar()
    End Sub
#End Region

#Region "Instruments and system events"
    Private Sub m_Strums_OnInstrumentsEvent(ByRef cStrum As Instrument, eAct As eInstrEvt, sMsg As Object) Handles m_Strums.OnInstrumentsEvent
        ' The event can arrive on another thread, so it is replayed on the UI thread without
        ' waiting. A ByRef parameter cannot be used inside a lambda, so cStrum is first copied
        ' into a local.
        If InvokeRequired Then
            Dim I As Instrument = cStrum
            BeginInvoke(New Action(Sub() m_Strums_OnInstrumentsEvent(I, eAct, sMsg)))
            Return
        End If
        Select Case eAct
            Case eInstrEvt.DevScanning
                lblMessage.Text = My.Resources.sSearchingInProgress & " " & cStrum.VisDescr
            Case eInstrEvt.DevFound
                AddInstrument(cStrum)
                SetRowStatus(cStrum, My.Resources.sReadOk, Color.Green)
            Case eInstrEvt.DevError, eInstrEvt.DevFilError
                ' An event with no instrument changes no row.
                If cStrum IsNot Nothing Then
                    ' A client that is not found or not of the system type is left out.
                    If eAct = eInstrEvt.DevError AndAlso Not cStrum.IsClient Then AddInstrument(cStrum)
                    SetRowStatus(cStrum, CStr(sMsg), Color.Red)
                End If
            Case eInstrEvt.DevChangeVersion
                AddInstrument(cStrum)
            Case eInstrEvt.DevStartBackup
                SetRowStatus(cStrum, My.Resources.sBackupInProg, SystemColors.ControlText)
            Case eInstrEvt.DevStartVerify
                SetRowStatus(cStrum, My.Resources.sVerifyInProgress, SystemColors.ControlText)
            Case eInstrEvt.DevStartRestore
                SetRowStatus(cStrum, My.Resources.sRestoreInProgress, SystemColors.ControlText)
            Case eInstrEvt.DevProgressReadWrite
                Dim p As EventProgressArgs = sMsg
                ' Progress 0.5 shows "50 %". The format rounds to a whole percent.
                SetRowStatus(cStrum, String.Format("{0:0} %", p.Progress * 100), SystemColors.ControlText)
            Case eInstrEvt.DevStopBackup
                ' For the stop events, sMsg carries the eBck_Result of the operation.
                If CType(sMsg, eBck_Result) = eBck_Result.OK Then
                    SetRowStatus(cStrum, My.Resources.sBackupOk, Color.Green)
                Else
                    SetRowStatus(cStrum, My.Resources.sBackupKO & " " & GetErrMsg(sMsg, eContext.backup), Color.Red)
                End If
            Case eInstrEvt.DevStopRestore
                If CType(sMsg, eBck_Result) = eBck_Result.OK Then
                    SetRowStatus(cStrum, My.Resources.sRestoreOk, Color.Green)
                Else
                    SetRowStatus(cStrum, My.Resources.sRestoreNotOk & " " & GetErrMsg(sMsg, eContext.restore), Color.Red)
                End If
            Case eInstrEvt.DevScanFinished
                MessageBarUpdate()
        End Select
    End Sub

    Private Sub m_Strums_OnGlobalError(ByRef cStrum As Instrument, eAct As eBck_Result, ByRef Cancel As Boolean) Handles m_Strums.OnGlobalError
        ' Choosing Cancel sets Cancel to True, and the raiser reads the choice back through the
        ' ByRef parameter.
        Cancel = PrettyMessageBox(Me, GetErrMsg(eAct, eContext.search), Text, MessageBoxButtons.OKCancel, MessageBoxIcon.Warning) = DialogResult.Cancel
    End Sub

    Private Sub m_VMSys_OnScadaConnect(sender As Object) Handles m_VMSys.OnScadaConnect, m_VMSys.OnScadaDisconnect
        If InvokeRequired Then
            ' The call is replayed on the UI thread without waiting for it.
            BeginInvoke(New Action(Of Object)(AddressOf m_VMSys_OnScadaConnect), sender)
            Return
        End If
        ' While an operation runs, only the message bar is refreshed; the command states stay as
        ' the operation set them.
        If m_Op = eBck_Action.eBck_Idle Then UpdateCommandsBar()
        MessageBarUpdate()
    End Sub

    Private Sub m_VMSys_OnScadaStatus(sender As Object, Status As VMSystem.eScadaStatus) Handles m_VMSys.OnScadaStatus
        ' Any status change refreshes the window the same way as connecting or disconnecting.
        m_VMSys_OnScadaConnect(sender)
    End Sub

    Private Sub m_VMSys_OnScadaMessageEvent(sender As Object, e As VMSystem.EventScadaMsgArgs) Handles m_VMSys.OnScadaMessageEvent
        If InvokeRequired Then
            ' Invoke waits, so the message is shown before the raiser continues.
            Invoke(New Action(Sub() m_VMSys_OnScadaMessageEvent(sender, e)))
            Return
        End If
        ' The previous message is removed and disposed before a new one is shown.
        If m_InnerMsg IsNot Nothing Then
            Controls.Remove(m_InnerMsg)
            m_InnerMsg.Dispose()
            m_InnerMsg = Nothing
        End If
        ' Any result other than OK only clears the current message.
        If e.Result = DialogResult.OK Then
            m_InnerMsg = New ctrlInnerMessage
            Controls.Add(m_InnerMsg)
            m_InnerMsg.BringToFront()
            m_InnerMsg.ShowMsg(lstStrums, e.Message, e.eType, e.CountDown)
        End If
    End Sub

    Private Sub m_VMSys_OnScadaEvent(sender As Object, e As VMSystem.EventScadaArgs) Handles m_VMSys.OnScadaEvent
        If InvokeRequired Then
            ' Invoke waits, so e.Result is already set when the raiser reads it.
            Invoke(New Action(Sub() m_VMSys_OnScadaEvent(sender, e)))
            Return
        End If
        e.Result = PrettyMessageBox(Me, e.Message, Text, e.Buttons, MessageBoxIcon.Question)
    End Sub
#End Region

End Class
