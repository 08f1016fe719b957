' Builds and runs the firmware update selection dialog: Load pairs each package firmware with each
' matching selected instrument and adds one list row per pair, coloured and pre-checked by
' comparing versions and checking requisites. Update (F1) copies the checked rows, plus rows
' hidden from non-supervisors, into cSels, which the SelectedFirmwares, Item and
' ExistInstrumentFirmware members then read for the caller. The F7 path writes the selected row's
' firmware onto a removable USB drive, and Cancel can abort that write while m_USBKeyCreation is
' set. A thread-pool timer polls one instrument's firmware validity into shared fields, and the UI
' timer tmrPoll copies those fields into labels.
Imports CustDrawListViews

Public Class frmUpdater
    ''' <summary>
    ''' Poll period for m_PollTimer once StartQueryStatusPolling has started it; the first poll
    ''' fires after 100 ms.
    ''' </summary>
    Const QUERYSTATUS_PERIOD_MS As Integer = 2000

    ''' <summary>
    ''' Instance number picked from the cntxInstances menu; it starts at 1 and is shown on cmdF4.
    ''' </summary>
    Public SelectedInstance As Integer = 1
    ''' <summary>
    ''' One list row's pairing of a connected instrument with one package firmware; each row's Tag
    ''' holds one.
    ''' </summary>
    Class FwSelected
        Public Instr As VMInstruments.Instrument
        Public Fw As Firmware

        Public Sub New(ByVal i As VMInstruments.Instrument, ByVal f As Firmware)
            Instr = i
            Fw = f
        End Sub
    End Class

    Dim cSels As List(Of FwSelected)
    Dim m_Loaded As Boolean

    ''' <summary>
    ''' Instrument whose Address and EnableMask are polled; StartQueryStatusPolling and
    ''' QueryStatusPoll read it without a Nothing check, so it must be set first.
    ''' </summary>
    Dim m_SingleInstrument As VMInstruments.Instrument
    ''' <summary>
    ''' Poll results are written by QueryStatusPoll on a thread-pool thread inside SyncLock
    ''' m_PollTimer and read by tmrPoll_Tick on the UI thread.
    ''' </summary>
    Dim m_PollCount As UInt32
    Dim m_PollOk As UInt32
    Dim m_PollLastAnswer As Boolean
    Dim m_PollLastValid As Boolean
    Dim m_PollTimer As Threading.Timer
    ''' <summary>
    ''' Once a DeviceScan succeeds it is not repeated; while it is False each poll retries the scan
    ''' before querying.
    ''' </summary>
    Dim m_DeviceScanResult As Boolean

    ''' <summary>
    ''' Root folder passed to MakeUsbKey, chosen in Load from the system type: VM15 uses its own
    ''' setting and every other type uses the VM25 one.
    ''' </summary>
    Dim m_VMRoot_Folder As String
    ''' <summary>
    ''' True only while OnDriveSelected is writing a USB key; cmdF2 clears it to cancel, and the
    ''' catch block reads it to tell a cancel from a write error.
    ''' </summary>
    Friend m_USBKeyCreation As Boolean

    ''' <summary>
    ''' Keyed by firmware key, so a firmware checked for two instruments is listed once. cSels is
    ''' created in Load and filled only by cmdF1, so this reads the last confirmed selection.
    ''' </summary>
    Public ReadOnly Property SelectedFirmwares As Dictionary(Of String, Firmware)
        Get
            Dim dRet As New Dictionary(Of String, Firmware)
            For Each sel As FwSelected In cSels
                ' Indexer assignment rather than Add, so the same firmware key from a later
                ' selection overwrites the earlier one instead of throwing.
                dRet(sel.Fw.Key) = sel.Fw
            Next
            Return dRet
        End Get
    End Property
    ''' <summary>
    ''' Selections for one instrument key only, keyed by firmware key.
    ''' </summary>
    Public ReadOnly Property SelectedFirmwares(ByVal KeyIstrument As String) As Dictionary(Of String, Firmware)
        Get
            Dim dRet As New Dictionary(Of String, Firmware)
            For Each sel As FwSelected In cSels
                If sel.Instr.Key = KeyIstrument Then
                    ' Add throws ArgumentException if one instrument has two selections with the
                    ' same firmware key.
                    dRet.Add(sel.Fw.Key, sel.Fw)
                End If
            Next
            Return dRet
        End Get
    End Property

    ''' <summary>
    ''' The firmwares selected for that instrument, or Nothing when the package has none for it.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal KeyIstrument As String) As Dictionary(Of String, Firmware)
        Get
            ' The instrument is looked up in cDevsStrums by key; the package must hold at least
            ' one firmware whose Instrument equals its Sigla.
            Dim instr As VMInstruments.Instrument = cDevsStrums(KeyIstrument)
            If instr Is Nothing OrElse Not AvailableFirmwares.Exists(Function(f) f.Instrument = instr.Sigla) Then Return Nothing
            Return SelectedFirmwares(KeyIstrument)
        End Get
    End Property

    ''' <summary>
    ''' Reflects the checkbox directly; Load clears it for non-supervisors, so it can be True only
    ''' at supervisor level.
    ''' </summary>
    Public ReadOnly Property AllowDownversioning() As Boolean
        Get
            Return chkAllowDownversioning.Checked
        End Get
    End Property
    ''' <summary>
    ''' Returns the Instrument associated to SingleInstrumentFirmware. If SingleInstance is True <b>AND</b> this proerty is Nothing, <br/>
    ''' updater is configured to fiupdate the firmware of an instrument not physically connected to the VM
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property SingleInstrument As VMInstruments.Instrument
        Get
            Return m_SingleInstrument
        End Get
    End Property
    ''' <summary>
    ''' The instrument (Sigla, e.g. "MN") of the selected row's firmware. Returns "" when no row is
    ''' selected.
    ''' </summary>
    Private ReadOnly Property SelectedInstrumentName As String
        Get
            If lstStrums.SelectedIndices.Count > 0 Then
                Return CType(lstStrums.SelectedItems(0).Tag, FwSelected).Fw.Instrument

            End If
            Return ""
        End Get
    End Property
    ''' <summary>
    ''' Clears m_Loaded so frmMain stops following Move events until Load sets it again; the label
    ''' changes only when a file name is given.
    ''' </summary>
    Public Overloads Sub Reset(Optional ByVal FileName As String = "")
        m_Loaded = False

        If FileName <> "" Then
            lblFile.Text = String.Format(My.Resources.sAvailableFirmwaresInPackage, IO.Path.GetFileName(FileName))
        End If

    End Sub

    Private Sub frmUpdater_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        ' The main form is hidden while this dialog is active and shown again in FormClosed.
        frmMain.Visible = False
    End Sub

    Private Sub frmUpdater_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' Cleared before disposing so a Move during shutdown no longer repositions frmMain.
        m_Loaded = False
        Try
            ' Disposing stops further QueryStatusPoll callbacks; a failure is only logged, so the
            ' main form is still made visible.
            m_PollTimer.Dispose()
        Catch ex As Exception
            LogEvent(ex, "")
        End Try
        frmMain.Visible = True
    End Sub

    ''' <summary>
    ''' Also runs again from chkAllowDownversioning_Click, so the list is rebuilt from scratch each
    ''' time; cSels is recreated empty, which drops earlier selections.
    ''' </summary>
    Private Sub frmUpdater_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim sGroupKey As String = ""

        lstStrums.BackgroundImage = My.Resources.Logo_e_Balance
        lstStrums.BackgroundImageResize = True
        lstStrums.BackgroundAlpha = 85

        ResizeFontControls(Me)
        DpyUserModeInfo(Me.lblUser)

        ' Pumps pending messages so the font and user-info changes are drawn before the longer
        ' list build.
        My.Application.DoEvents()
        Icon = frmMain.Icon
        Select Case cVMSys.SystemType
            Case VMInstruments.eSystemType.VM15
                m_VMRoot_Folder = My.Settings.FOLDER_VM15_ROOT
            Case Else
                m_VMRoot_Folder = My.Settings.FOLDER_VM25_ROOT
        End Select

        ' Due time and period of -1 create the timer stopped; StartQueryStatusPolling starts it
        ' with Change.
        m_PollTimer = New Threading.Timer(New Threading.TimerCallback(AddressOf QueryStatusPoll), Nothing, -1, -1)

        cSels = New List(Of FwSelected)

        lstStrums.CheckBoxes = True
        lstStrums.MultiSelect = False
        lstStrums.View = View.Details
        lstStrums.Columns.Clear()
        ' Column order here must match the order in which sub-items are added below: device,
        ' description, FW ID, new version, current version, estimated time, hash.
        lstStrums.Columns.Add(My.Resources.sDeviceColumnDescription, 62, HorizontalAlignment.Left)
        lstStrums.Columns.Add(My.Resources.sDescriptionColumnDescription, 120, HorizontalAlignment.Left)
        ' FW ID and HASH are added with a key so they can be found by name when their widths are
        ' zeroed for non-supervisors.
        lstStrums.Columns.Add("FW ID", "FW ID", 50, HorizontalAlignment.Center, "")
        lstStrums.Columns.Add(My.Resources.sNewVersionColumnDescription, 90, HorizontalAlignment.Right)
        lstStrums.Columns.Add(My.Resources.sCurrentVersionColumnDescription, 100, HorizontalAlignment.Right)
        lstStrums.Columns.Add(My.Resources.sEstimTimeColumnDescription, 75, HorizontalAlignment.Right)
        lstStrums.Columns.Add("HASH", "HASH", 106, HorizontalAlignment.Left, "")
        cmdF1.Text = "Update"

        cmdF2.Text = "Cancel"
        cmdF7.Text = "USB key"
        cmdF8.Text = "Login"

        ConfigureObject(g_cTT2, cmdF1, eHMI_Img.ImgUpdate, "", False, g_ShowToolTips)
        ConfigureObject(g_cTT2, cmdF2, eHMI_Img.ImgCancel, "", False, g_ShowToolTips)
        ConfigureObject(g_cTT2, cmdF8, eHMI_Img.ImgKey, "", False, g_ShowToolTips)
        ConfigureObject(g_cTT2, cmdF7, eHMI_Img.Srv_UsbKey, "", False, g_ShowToolTips)
        ' Enabled by lstStrums_ItemSelectionChanged for a row of a MakeUsbKey instrument.
        cmdF7.Enabled = False

        ' Downgrading is a supervisor-only option, so a lower user level always rebuilds with it
        ' off and locked.
        If Not IsSupervisor Then
            chkAllowDownversioning.Checked = False
        End If
        chkAllowDownversioning.Enabled = IsSupervisor

        ' The warning label shows only when no instrument is selected, in which case no rows are
        ' built.
        lblNoInstrumentSelected.Visible = cDevsStrums.SelectedStrums.Count = 0

        lstStrums.Items.Clear()
        ' Each firmware has its own Try, so an exception for one firmware shows a message and is
        ' logged while the other firmwares still get rows.
        For Each Fw As Firmware In AvailableFirmwares
            Try

                Dim sSelectedInstrumentVersion As String = My.Resources.sNotSelected
                Dim bValidFw As Boolean = False
                Dim sExtraInfo As String = ""
                Dim instr As VMInstruments.Instrument = Nothing

                ' One row is built per matching instrument, so a firmware for a Sigla with two
                ' selected instruments gives two rows.
                For Each c As VMInstruments.Instrument In cDevsStrums.SelectedStrums.Values
                    Dim bOkType As Boolean
                    ' FPGA and bootloader IDs fit any instrument of the right Sigla. Other IDs must equal
                    ' getFwType when the instrument reports a type, and are accepted as is when it
                    ' doesn't.
                    Select Case Fw.FirmwareId
                        Case FirmwareIds.FPGA, FirmwareIds.Bootloader
                            bOkType = True
                        Case Else
                            If c.FWType_isEnable Then
                                If c.getFwType = Fw.FirmwareId Then
                                    bOkType = True ' Firmware needed for this instrument
                                Else
                                    bOkType = False
                                End If
                            Else
                                bOkType = True 'Most probably old ROM
                            End If
                    End Select
                    ' A row needs the same Sigla, an accepted firmware type and, for PA and VL
                    ' only, a compatible display. For example an IMX6 firmware fits only an isIMX6
                    ' instrument, ALL fits any non-IMX6 display, UnKnown fits any display, and
                    ' other values need an exact Display match.
                    If c.Sigla = Fw.Instrument Then
                        If bOkType Then
                            If Not (c.Sigla = "PA" OrElse c.Sigla = "VL") OrElse (c.Display = Fw.Display _
                                                                                     Or Fw.Display = VMInstruments.eDeviceType.UnKnown _
                                                                                     Or (Fw.Display = VMInstruments.eDeviceType.IMX6 And c.isIMX6) _
                                                                                     Or (Fw.Display = VMInstruments.eDeviceType.ALL And Not c.Display = VMInstruments.eDeviceType.IMX6)) Then
                                bValidFw = True

                                ' A unit in bootloader mode has no readable application version,
                                ' so "?" is shown; later that value keeps its checkbox enabled.
                                If c.IsBootloader Then
                                    sSelectedInstrumentVersion = "?"
                                Else
                                    sSelectedInstrumentVersion = c.Version(False)
                                End If
                                ' instr keeps the last matched instrument and is used for the
                                ' FPGA, bootloader and requisite versions below.
                                instr = c
                                ' Network client instruments get their IP and MAC address as the
                                ' row tooltip.
                                If c.IsClient Then
                                    sExtraInfo = My.Resources.sIpAddressTooltipUpdater &
                                                 c.IPAddress.ToString &
                                                    My.Resources.sMacAddressTooltipUpdater & c.MACAddressString
                                End If
                            End If
                        End If
                    End If
                    If bValidFw Then
                        ' A new group starts only when the Sigla differs from the previous row's,
                        ' and each row joins the group added last, so rows of one Sigla share a
                        ' group only when their firmwares are consecutive.
                        If sGroupKey <> Fw.Instrument Then
                            lstStrums.Groups.Add(Fw.Instrument, My.Resources.sInstrument & " " & Fw.Instrument).Tag = Fw.Key
                        End If
                        Dim sInstrName As String
                        ' Supervisors see the client ID and display type for PA and VL and the
                        ' instrument number for others; other users see the client ID for PA and
                        ' VL and the number for others, with no display type.
                        If IsSupervisor Then
                            If (c.Sigla = "PA" OrElse c.Sigla = "VL") Then
                                sInstrName = String.Format("{0} #{1} [{2}]", Fw.Instrument, c.IdClient, c.Display)
                            Else
                                sInstrName = String.Format("{0} #{1}", Fw.Instrument, c.Num)
                            End If
                        Else
                            sInstrName = String.Format("{0} #{1}", Fw.Instrument, IIf(c.Sigla = "PA" OrElse c.Sigla = "VL", c.IdClient, c.Num))
                        End If
                        ' This list item type allows each row's checkbox to be hidden or disabled
                        ' on its own, which the hide and requisite rules below rely on.
                        Dim lItem As New SelectVisibleCheckboxListViewItem(sInstrName)
                        lstStrums.Items.Add(lItem)
                        lItem.Group = lstStrums.Groups(lstStrums.Groups.Count - 1)
                        ' Needed so the per-sub-item ForeColor settings below take effect instead
                        ' of the row's style.
                        lItem.UseItemStyleForSubItems = False
                        lItem.Tag = New FwSelected(c, Fw)
                        lItem.ToolTipText = sExtraInfo
                        lItem.ShowCheckBox = True

                        If IsSupervisor And (c.Sigla = "PA" Or c.Sigla = "VL") Then
                            ' Falls back to the file name without extension when the firmware has
                            ' no description.
                            lItem.SubItems.Add(String.Format("{0}, Type:{1}", IIf(Fw.Description = "", IO.Path.GetFileNameWithoutExtension(Fw.FileName), Fw.Description).ToString, Fw.Display))
                        Else
                            If IsSupervisor Then
                                lItem.SubItems.Add(String.Format("{0}", IIf(Fw.Description = "", IO.Path.GetFileNameWithoutExtension(Fw.FileName), Fw.Description).ToString))
                            Else
                                lItem.SubItems.Add(String.Format("{0}", IIf(Fw.Description = "", IO.Path.GetFileNameWithoutExtension(Fw.FileName), Fw.Description).ToString))
                            End If
                        End If
                        lItem.SubItems.Add(Fw.FirmwareId.ToString)
                        Dim newVersionItem As ListViewItem.ListViewSubItem
                        newVersionItem = lItem.SubItems.Add(Fw.Version)

                        ' Left at its default for firmware IDs with no readable current version,
                        ' so the comparisons below run against that default.
                        Dim thisVersion As New VMInstruments.DeviceVersion
                        Dim selectedVersion As New VMInstruments.DeviceVersion(Fw.Version)


                        ' The current-version column depends on what the firmware replaces: the
                        ' application version for main, alt1 and software IDs, the FPGA version,
                        ' or the bootloader version. An FPGA version whose SwVersion is 0 is shown
                        ' as "?".
                        Select Case Fw.FirmwareId
                            Case FirmwareIds.MainFirmware, FirmwareIds.Alt1Firmware, FirmwareIds.MainSoftware
                                lItem.SubItems.Add(sSelectedInstrumentVersion)
                                thisVersion = New VMInstruments.DeviceVersion(c.Version(False))
                            Case FirmwareIds.FPGA
                                If instr IsNot Nothing Then
                                    Dim CurrentFpgaVersion As New VMInstruments.DeviceVersion(instr.FPGAVersion)
                                    thisVersion = CurrentFpgaVersion
                                    If CurrentFpgaVersion.SwVersion = 0 Then
                                        lItem.SubItems.Add("?")
                                    Else
                                        lItem.SubItems.Add(CurrentFpgaVersion.SwVersion.ToString)
                                    End If
                                Else
                                    lItem.SubItems.Add("?")
                                End If
                            Case FirmwareIds.Bootloader
                                'Bootloader updating instruction
                                If instr IsNot Nothing Then
                                    lItem.SubItems.Add(instr.BootloaderVersion)
                                    thisVersion = New VMInstruments.DeviceVersion(instr.BootloaderVersion)
                                Else
                                    lItem.SubItems.Add("?")
                                End If

                            Case Else
                                lItem.SubItems.Add("")
                        End Select
                        ' Rows are coloured and pre-checked by the first matching rule: gray for
                        ' an unknown version; red when forced, when a forced downgrade is below
                        ' the current version, or when a priority firmware is newer; blue when
                        ' newer, or when a non-bootloader firmware targets a unit in bootloader
                        ' mode; green and unchecked when equal. Example: package 2.0 over
                        ' installed 1.5 gives blue and checked. A lower version with no force flag
                        ' matches no rule and keeps the defaults.
                        If sSelectedInstrumentVersion = My.Resources.sNotSelectedUpdater Then
                            newVersionItem.ForeColor = Color.Gray
                            lItem.ToolTipText = My.Resources.sVersionUnknown
                            lItem.Checked = True
                        ElseIf (Fw.ForceUpdate Or (Fw.ForceDowngrade And thisVersion > selectedVersion)) Or (Fw.Priority And selectedVersion > thisVersion) Then
                            newVersionItem.ForeColor = Color.Red
                            lItem.ToolTipText = My.Resources.sVersionForced
                            lItem.Checked = True
                        ElseIf selectedVersion > thisVersion Or (Not Fw.FirmwareId = VMInstruments.eNode.Bootloader And c.IsBootloader) Then
                            newVersionItem.ForeColor = Color.Blue
                            lItem.ToolTipText = My.Resources.sVersionUpdate
                            lItem.Checked = True
                        ElseIf selectedVersion = thisVersion Then
                            newVersionItem.ForeColor = Color.Green
                            lItem.ToolTipText = My.Resources.sVersionUpdated
                            lItem.Checked = False
                        End If

                        ' Example: package 1.4 over installed 1.5 leaves the checkbox locked
                        ' unless a supervisor has enabled downgrading; an equal or higher version
                        ' or an unknown "?" version is always selectable.
                        If selectedVersion >= thisVersion Or sSelectedInstrumentVersion = "?" Then
                            lItem.CheckBoxEnabled = True
                        ElseIf IsSupervisor And chkAllowDownversioning.Checked Then
                            lItem.CheckBoxEnabled = True
                        Else
                            lItem.CheckBoxEnabled = False
                        End If


                        ' At least one minute is shown; Math.Round rounds midpoints to even, so
                        ' 0.3 min shows "1 min", 2.6 shows "3 min" and 2.5 shows "2 min".
                        lItem.SubItems.Add(Math.Round(Math.Max(1, Fw.EstimatedUpdateTime.TotalMinutes)) & " min")

                        lItem.SubItems.Add(Fw.Hash.ToUpper)

                        ' Hidden firmwares are taken off the list for non-supervisors but kept in
                        ' HideForUserFirmwares, and cmdF1 adds all of them to the selection, so
                        ' they are still updated without being shown.
                        If Fw.HideForUser And Not IsSupervisor Then
                            lItem.ForeColor = Color.Transparent
                            lItem.ShowCheckBox = False
                            For Each subItm As ListViewItem.ListViewSubItem In lItem.SubItems
                                subItm.ForeColor = Color.Transparent
                            Next
                            lItem.Remove()
                            HideForUserFirmwares.Add(lItem)
                        End If
                        ' Overwrites any tooltip set above for priority firmwares.
                        If Fw.Priority Then
                            lItem.ToolTipText = "First Update Forced"
                        End If
                        ' Each requisite first gets the actual version it is compared against,
                        ' read from the matched instrument, the system, this program or the backup
                        ' DLL; CheckRequisite then evaluates them all.
                        If Fw.Requisites.Count > 0 Then
                            For Each req As KeyValuePair(Of String, Firmware.Requisite) In Fw.RequisitesVar
                                Select Case req.Key.ToUpper
                                    Case "VBOOT"
                                        req.Value.Version = New VMInstruments.DeviceVersion(instr.BootloaderVersion) 'BootloaderVersion
                                    Case "VFW"
                                        req.Value.Version = New VMInstruments.DeviceVersion(instr.Version(False)) 'FirmwareVersion
                                    Case "VFPGA"
                                        req.Value.Version = New VMInstruments.DeviceVersion(instr.FPGAVersion) 'FPGAVersion
                                    Case "VSCADA"
                                        req.Value.Version = cVMSys.ScadaVersion(True)
                                    Case "VSERVICE"
                                        req.Value.Version = New VMInstruments.DeviceVersion(HumanReadableVersion)
                                    Case "VBCK"
                                        req.Value.Version = New VMInstruments.DeviceVersion(g_BackupDllVersion)
                                End Select
                            Next
                            If Not Fw.CheckRequisite Then
                                lItem.ToolTipText = My.Resources.sRequisiteNotMet
                                For Each req As KeyValuePair(Of String, Firmware.Requisite) In Fw.RequisitesVar
                                    ' Only requisites that failed and have a known actual version
                                    ' are described in the tooltip and logged as a warning.
                                    If Not req.Value.OK And req.Value.Version IsNot Nothing Then
                                        lItem.ToolTipText &= String.Format(My.Resources.sRequisite, req.Value.Version.sVersion, GetResourceString("s" & req.Key), vbCrLf, Fw.Instrument, Fw.Description, req.Value.Op, req.Value.Need.sVersion)
                                        LogEvent(String.Format("{2} version {1} {0} is not correct! Need {3} {4}", req.Value.Version.sVersion, GetResourceString("s" & req.Key), Fw.Instrument, req.Value.Op, req.Value.Need.sVersion), EventLogEntryType.Warning)
                                    End If
                                Next
                                LogEvent(String.Format("Need {0}", Join(Fw.Requisites.ToArray, "")), EventLogEntryType.Warning)
                                ' A non-supervisor is warned and the row is unchecked and locked;
                                ' a supervisor sees it in coral but may still select it.
                                If Not IsSupervisor Then
                                    PrettyMessageBox(Me, lItem.ToolTipText, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                    lItem.CheckBoxEnabled = False
                                    lItem.Checked = False
                                Else
                                    lItem.ForeColor = Color.Coral
                                    For Each subItm As ListViewItem.ListViewSubItem In lItem.SubItems
                                        subItm.ForeColor = Color.Coral
                                    Next
                                End If
                            End If
                        End If


                        ' Remembered so the next matching row of the same Sigla reuses the current
                        ' group, and bValidFw is reset for the next instrument.
                        sGroupKey = Fw.Instrument
                        bValidFw = False
                    End If
                Next
            Catch ex As Exception
                PrettyMessageBox(My.Resources.sUnexpectedErrorUpdater, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
                LogEvent(ex, "")
            End Try
        Next

        ' Sorting runs after all rows and groups are added, so the comparer orders the final rows.
        lstStrums.ListViewItemSorter = New ctrlCustomListCheck.ListViewStrumComparer
        lstStrums.Sorting = SortOrder.Ascending
        lstStrums.Sort()
        autoResizeColumns(lstStrums)
        ' Hidden by zero width, not removed, so sub-item positions stay the same for every user
        ' level; after the resize, which would widen them again.
        If Not IsSupervisor Then
            lstStrums.Columns("HASH").Width = 0
            lstStrums.Columns("FW ID").Width = 0
        End If
        ' Set last so frmMain follows Move events only after the list is fully built.
        m_Loaded = True
    End Sub

    ''' <summary>
    ''' First sizes every column to its header, then widens any column still narrower than its
    ''' header text measured in the list font plus 2 pixels; measuring errors are ignored and that
    ''' column keeps its width.
    ''' </summary>
    Private Sub autoResizeColumns(ByVal lv As ListView)
        lv.AutoResizeColumns(ColumnHeaderAutoResizeStyle.HeaderSize)
        Dim cchs As ListView.ColumnHeaderCollection = lv.Columns
        For i As Integer = 0 To cchs.Count - 1
            Try
                Dim w As Integer = TextRenderer.MeasureText(cchs(i).Text, lv.Font).Width +
                    2
                If w > cchs(i).Width Then
                    cchs(i).Width = w
                End If
            Catch ex As Exception
            End Try
        Next
    End Sub

    ''' <summary>
    ''' KeyPreview is on, so F-keys reach the form whatever control has focus. F3 to F6 are ignored.
    ''' </summary>
    Private Sub frmUpdater_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.F1
                cmdF1.PerformClick()
            Case Keys.F2
                cmdF2.PerformClick()
            Case Keys.F3
            Case Keys.F4
            Case Keys.F5
            Case Keys.F6
            Case Keys.F7
                cmdF7.PerformClick()
            Case Keys.F8
                cmdF8.PerformClick()
        End Select
    End Sub

    ''' <summary>
    ''' Rebuilds cSels from the checked rows plus every hidden firmware, replacing any earlier
    ''' selection; the button's own DialogResult then closes the modal dialog.
    ''' </summary>
    Private Sub cmdF1_Click(sender As Object, e As EventArgs) Handles cmdF1.Click
        cSels.Clear()
        For Each itm As ListViewItem In lstStrums.CheckedItems
            cSels.Add(CType(itm.Tag, FwSelected))
        Next
        For Each itm As ListViewItem In HideForUserFirmwares
            cSels.Add(CType(itm.Tag, FwSelected))
        Next
        Me.DialogResult = cmdF1.DialogResult
    End Sub


    Private Sub cmdF2_Click(sender As Object, e As EventArgs) Handles cmdF2.Click
        ' While a USB key is being written, Cancel stops the pending SCADA method and sets
        ' DialogResult to None, so the form stays open and OnDriveSelected can restore its
        ' controls.
        If m_USBKeyCreation Then
            ScadaObject.CancelLastPendingMethod()
            m_USBKeyCreation = False
            Me.DialogResult = Windows.Forms.DialogResult.None

        Else
            Me.DialogResult = cmdF2.DialogResult
        End If
    End Sub

    Private Sub lstStrums_ItemChecked(sender As Object, e As ItemCheckedEventArgs) Handles lstStrums.ItemChecked
        Static m_Loaded As Boolean

        ' Update stays enabled only while at least one row is checked.
        cmdF1.Enabled = lstStrums.CheckedItems.Count > 0
        DpyUserModeInfo(lblUser)
        m_Loaded = False
    End Sub

    ''' <summary>
    ''' While loaded, the hidden main form is kept at this dialog's position.
    ''' </summary>
    Private Sub frmUpdater_Move(sender As Object, e As EventArgs) Handles Me.Move
        If m_Loaded Then
            frmMain.Location = Me.Location
        End If
    End Sub
    ''' <summary>
    ''' True when cSels holds any firmware for the given instrument key, i.e. after cmdF1 has
    ''' confirmed a selection for it.
    ''' </summary>
    Public Function ExistInstrumentFirmware(ByVal Key As String) As Boolean
        For Each sel As FwSelected In cSels
            If sel.Instr.Key = Key Then Return True
        Next
        Return False
    End Function
    ''' <summary>
    ''' Requires m_SingleInstrument to be set. It clears the poll labels, scans the instrument once,
    ''' then starts the UI timer that draws results and the thread-pool timer that gathers them.
    ''' </summary>
    Private Sub StartQueryStatusPolling()
        Me.Cursor = Cursors.WaitCursor
        lblPollAnswer.Text = ""
        lblPollAnswer.BackColor = SystemColors.Control
        lblPollAnswer.ForeColor = SystemColors.ControlText
        lblPollFWValid.Text = ""
        lblPollFWValid.BackColor = SystemColors.Control
        lblPollFWValid.ForeColor = SystemColors.ControlText
        lblPollCounter.Text = ""
        cmdF1.Enabled = True
        cmdF4.Enabled = False
        Application.DoEvents()
        m_PollCount = 0
        m_PollOk = 0
        ' The scan result is stored so QueryStatusPoll skips rescanning once it has succeeded.
        m_DeviceScanResult = cVMSys.DeviceScan(SingleInstrument.EnableMask) = eBck_Result.OK
        tmrPoll.Enabled = True
        m_PollTimer.Change(100, QUERYSTATUS_PERIOD_MS)
        Me.Cursor = Cursors.Default
    End Sub
    Private Sub StopQueryStatusPolling(Optional ByVal Clean As Boolean = True)
        ' The timer is stopped before waiting so no new callback starts after the wait below.
        m_PollTimer.Change(-1, -1)
        Me.Cursor = Cursors.WaitCursor
        cmdF4.Enabled = False
        Application.DoEvents()
        ' An empty SyncLock waits until any QueryStatusPoll already inside its lock has finished,
        ' so StopPolling never runs during a query.
        SyncLock m_PollTimer
        End SyncLock
        tmrPoll.Enabled = False
        cVMSys.StopPolling(0, False)


        Me.Cursor = Cursors.Default
        cmdF4.Enabled = True
        ' Update is re-enabled only if cSels already holds a confirmed selection.
        cmdF1.Enabled = cSels.Count > 0
        ' With the default Clean=True the polled instrument is forgotten, so polling must be given
        ' a new one before it restarts.
        If Clean Then m_SingleInstrument = Nothing
    End Sub
    ''' <summary>
    ''' Each menu item's text is its instance number, so converting the text gives the instance;
    ''' only the item at position SelectedInstance-1 stays checked.
    ''' </summary>
    Private Sub mnuInstance_Click(sender As Object, e As EventArgs) Handles tsmiI1.Click, tsmiI2.Click, tsmiI3.Click, tsmiI4.Click
        SelectedInstance = Convert.ToInt32(DirectCast(sender, ToolStripMenuItem).Text)
        cmdF4.Text = My.Resources.sInstanceNumber & SelectedInstance
        For i As Integer = 0 To cntxInstances.Items.Count - 1
            DirectCast(cntxInstances.Items(i), ToolStripMenuItem).Checked = (i + 1 = SelectedInstance)
        Next
    End Sub

    Private Sub lstStrums_ItemSelectionChanged(sender As Object, e As ListViewItemSelectionChangedEventArgs) Handles lstStrums.ItemSelectionChanged
        ' With no row selected the name is "", so both buttons depend on how the support checks
        ' treat an empty Sigla.
        cmdF6.Enabled = ReflashWizard.IsInstrumentSupported(SelectedInstrumentName)
        cmdF7.Enabled = MakeUsbKey.SupportedInstruments.Contains(SelectedInstrumentName)
    End Sub

    ''' <summary>
    ''' A menu of the removable USB drives; only FAT ones can be chosen. A choice writes the selected
    ''' row's firmware onto that drive (OnDriveSelected).
    ''' </summary>
    Private Sub cmdF7_Click(sender As Object, e As EventArgs) Handles cmdF7.Click
        Dim disks As SortedDictionary(Of String, DiskUtils.cUSBKey) = DiskUtils.RemovableFatUSBDisks
        If disks.Count = 0 Then
            PrettyMessageBox(Me, My.Resources.sUsbKeyNotFound, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        Dim mnu As New ContextMenuStrip
        For Each d As KeyValuePair(Of String, DiskUtils.cUSBKey) In disks
            ' The drive key is stored in the Tag, where OnDriveSelected reads it back; drives
            ' whose OK flag is False are listed but disabled.
            Dim itm As ToolStripItem = mnu.Items.Add(String.Format("{0} [{1}] {2}", d.Key, d.Value.Label, d.Value.Type), Nothing, AddressOf OnDriveSelected)
            itm.Tag = d.Key
            itm.Enabled = d.Value.OK
        Next
        ' The menu opens upward from the button's top-left corner.
        mnu.Show(cmdF7, New Point(0, 0), ToolStripDropDownDirection.AboveRight)
    End Sub

    ''' <summary>
    ''' Runs on the UI thread and only reads the fields QueryStatusPoll writes, so labels change
    ''' only on its ticks.
    ''' </summary>
    Private Sub tmrPoll_Tick(sender As Object, e As EventArgs) Handles tmrPoll.Tick
        If m_PollLastAnswer Then
            lblPollAnswer.Text = My.Resources.sAnswered
            lblPollAnswer.BackColor = Color.LightGreen
            lblPollAnswer.ForeColor = Color.DarkGreen
        Else
            lblPollAnswer.Text = My.Resources.sNoAnswer
            lblPollAnswer.BackColor = Color.Salmon
            lblPollAnswer.ForeColor = Color.Maroon
        End If
        If m_PollLastValid Then
            lblPollFWValid.Text = My.Resources.sValidFw
            lblPollFWValid.BackColor = Color.LightGreen
            lblPollFWValid.ForeColor = Color.DarkGreen
        Else
            lblPollFWValid.Text = My.Resources.sInvalidFW
            lblPollFWValid.BackColor = Color.Salmon
            lblPollFWValid.ForeColor = Color.Maroon
        End If

        ' Shows answered polls over total polls, e.g. "3/5" after five polls with three answers.
        lblPollCounter.Text = String.Format("{0}/{1}", m_PollOk, m_PollCount)

    End Sub
    ''' <summary>
    ''' Runs on a thread-pool thread. The static flag drops a tick that arrives while the previous
    ''' one is still running, and the lock lets StopQueryStatusPolling wait for a running query.
    ''' </summary>
    Private Sub QueryStatusPoll(ByVal state As Object)
        Static bQueryRunning As Boolean

        If bQueryRunning Then Exit Sub
        Try
            bQueryRunning = True
            SyncLock m_PollTimer
                If Not m_DeviceScanResult Then
                    m_DeviceScanResult = cVMSys.DeviceScan(SingleInstrument.EnableMask) = eBck_Result.OK
                End If
                If m_DeviceScanResult Then
                    ' QueryFirmwareValid returns whether the instrument answered and sets
                    ' m_PollLastValid through its ByRef argument.
                    m_PollLastAnswer = ScadaObject.QueryFirmwareValid(SingleInstrument.Address, m_PollLastValid)
                    If m_PollLastAnswer Then
                        m_PollOk += 1
                    End If
                End If
                ' Counted on every pass, even when the scan failed or there was no answer, so the
                ' counter shows the ratio of answered polls.
                m_PollCount += 1
            End SyncLock
        Catch ex As Exception
            Debug.Print(ex.Message)
            LogEvent(ex, "")
        Finally
            ' Cleared in Finally so an exception does not block all later polls.
            bQueryRunning = False
        End Try
    End Sub

    Private Sub cmdF8_Click(sender As Object, e As EventArgs) Handles cmdF8.Click
        ' The levels are captured before the password dialog so a change of supervisor or debug
        ' mode can be detected.
        Dim wasSup As Boolean = IsSupervisor
        Dim wasDbg As Boolean = IsDebug

        frmPassword.ShowDialog(Me)
        DpyUserModeInfo(lblUser)
        If wasSup <> IsSupervisor OrElse wasDbg <> IsDebug Then
            ' Rows, columns and checkboxes were built for the old level, so the dialog closes with
            ' Abort instead of showing them.
            Me.DialogResult = Windows.Forms.DialogResult.Abort
        End If
    End Sub

    ''' <summary>
    ''' Needs a selected row, since SelectedItems(0) throws when nothing is selected. Its firmware
    ''' is written onto the drive of the menu item.
    ''' </summary>
    Public Sub OnDriveSelected(sender As Object, e As EventArgs)
        Dim curDrive As String = DirectCast(sender, ToolStripItem).Tag.ToString
        Dim curFw As Firmware = CType(Me.lstStrums.SelectedItems(0).Tag, FwSelected).Fw
        ' The enabled state of each button is saved so the Finally block restores it exactly after
        ' the write.
        Dim wasCtrlEnabled As Boolean = cmdF1.Enabled
        Dim wasCancelEnabled As Boolean = cmdF2.Enabled
        Dim wasCmdF6Enabled As Boolean = cmdF6.Enabled
        Dim wasCmdF7Enabled As Boolean = cmdF7.Enabled
        Dim wasCmdF8Enabled As Boolean = cmdF8.Enabled

        ' On a USB-key connection type, a firmware larger than 2097152 bytes (2 MiB) asks first,
        ' and answering No writes nothing.
        If (g_ConnType = eSerialCom.eUSBKeyAlt Or g_ConnType = eSerialCom.eUSBKey) AndAlso (CLng(curFw.Size) > 2097152L) Then
            If PrettyMessageBox(Me, My.Resources.sUsbKeySlowCreationMsg, Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then Exit Sub
        End If
        Cursor = Cursors.WaitCursor
        Try

            ' Set before the write so cmdF2 can cancel it; the list and the other commands are
            ' locked meanwhile, and ControlBox is hidden so the form cannot be closed.
            m_USBKeyCreation = True

            cmdF1.Enabled = False
            cmdF2.Enabled = True
            cmdF6.Enabled = False
            cmdF7.Enabled = False
            cmdF8.Enabled = False
            Me.ControlBox = False
            lstStrums.Enabled = False

            pbProgress.Visible = True
            pbProgress.Value = 0
            pbProgress.ShowInTaskbar = True
            pbProgress.BringToFront()
            ' Lets the disabled controls and the progress bar be drawn before the blocking write
            ' starts.
            Application.DoEvents()

            ' Create returns extra text for the success message; non-empty text is framed by line
            ' breaks before it is inserted.
            Dim Res As String = (New MakeUsbKey(Me, m_VMRoot_Folder)).Create(SelectedInstrumentName, curDrive, curFw)
            pbProgress.Value = 100
            If Res <> "" Then
                Res = vbCrLf & Res & vbCrLf
            End If
            If PrettyMessageBox(Me,
                                String.Format(My.Resources.sUsbKeyWrittenOk, curDrive, Res),
                                Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Information) = Windows.Forms.DialogResult.Yes Then
                ' The drive is ejected only if the user answers Yes, and the removal message
                ' appears only when the eject succeeds.
                If EjectMedia.EjectDisk(curDrive) Then
                    PrettyMessageBox(Me, My.Resources.sUsbKeySafelyRemovable,
                                     My.Resources.sUsbKeyEjectCompleted, MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If
        Catch ex As Exception
            pbProgress.State = wyDay.Controls.ProgressBarState.Error
            ' cmdF2 clears the flag on cancel, so False here means the exception came from a user
            ' cancel, not a write error.
            If Not m_USBKeyCreation Then
                PrettyMessageBox(Me, My.Resources.sActionCancelled, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Else
                PrettyMessageBox(Me, String.Format(My.Resources.sUsbKeyFwWriteError, curDrive), Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
            LogEvent(ex, "OnDriveSelected: [" & m_USBKeyCreation & "] ")
        Finally
            ' Every change made for the write is undone whatever the outcome, including clearing
            ' m_USBKeyCreation.
            cmdF1.Enabled = wasCtrlEnabled
            cmdF2.Enabled = wasCancelEnabled
            cmdF6.Enabled = wasCmdF6Enabled
            cmdF7.Enabled = wasCmdF7Enabled
            cmdF8.Enabled = wasCmdF8Enabled
            Me.ControlBox = True
            lstStrums.Enabled = True
            pbProgress.Visible = False
            pbProgress.Value = 0
            pbProgress.State = wyDay.Controls.ProgressBarState.Normal
            pbProgress.ShowInTaskbar = False
            m_USBKeyCreation = False
            Me.Cursor = Cursors.Default

        End Try


    End Sub

    Private Sub chkAllowDownversioning_Click(sender As Object, e As EventArgs) Handles chkAllowDownversioning.Click
        ' The restore warning appears at most once per process, since the flag is Shared across
        ' all instances.
        If chkAllowDownversioning.Checked And Not DownversioningMessageAlreadyShown Then
            PrettyMessageBox(Me, My.Resources.sMakeRestoreBeforeDowngrading, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            DownversioningMessageAlreadyShown = True
        End If
        ' Load is rerun so each row's checkbox enabling reflects the new downgrade setting.
        frmUpdater_Load(Me, New EventArgs)
    End Sub

    Private Sub cmdF6_Click(sender As Object, e As EventArgs) Handles cmdF6.Click
        ' The reflash wizard runs for the Sigla of the selected row; cmdF6 is enabled only for
        ' supported instruments.
        Dim rw As New ReflashWizard(Me)
        rw.Run(SelectedInstrumentName)
    End Sub

    Private Shared DownversioningMessageAlreadyShown As Boolean

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub pnlPoll_Paint(sender As Object, e As PaintEventArgs) Handles pnlPoll.Paint

    End Sub
End Class
