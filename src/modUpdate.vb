' Runs firmware updates of instruments through a SCADA web service, from choosing a package file
' to restoring the UI. UpdateFirmware opens the package and unpacks its firmwares into
' AvailableFirmwares on a worker thread, shows the selector dialog and turns each chosen firmware
' into a FirmwareUpdateProcess with its own progress bar in the instrument list. StartUpdate then
' arms a polling timer. Its Tick handler reads the service's upload state and runs the sorted
' queue one entry at a time: it uploads, validates, starts, tracks progress, closes out each entry
' and waits for panels that reboot. The run state is held in module fields (UpdateProcesses,
' current_update_process, LastUpdate, AbortByUser_Pending, m_Error, m_KilledScada), so every run
' ends through StopUpdate and then RestoreUIAfterUpdate. AbortUpdate either defers the abort to
' the Tick or asks the service to abort, backed by a timeout timer.
Imports CymeLio.VMInstruments
Imports Microsoft.Win32
Imports CymeLio.ScadaSvc
Imports Ionic.Zip
Imports wyDay.Controls

Module modUpdate

  ''' <summary>
  ''' Used both as the state-machine timer interval and as the sleep between client polls in
  ''' WaitingPanel.
  ''' </summary>
  Private Const POLL_INTERVAL As Integer = 500
  ''' <summary>
  ''' Armed by AbortUpdate. If the Aborted or Idle state is never seen by the Tick handler, the
  ''' abort timer's own tick forces StopUpdate and RestoreUIAfterUpdate when this interval runs out.
  ''' </summary>
  Private Const ABORTION_TIMEOUT As Integer = 45 * 1000 'abortion self-timeout, milliseconds
  ''' <summary>
  ''' InitScadaSoap multiplies this by 1000, so the service proxy gets a 30000 ms timeout.
  ''' </summary>
  Private Const WEBMETHODS_TIMEOUT_SEC As Integer = 30 'Seconds for WebService
  ''' <summary>
  ''' Passed as the reboot timeout to the IP watcher for IMX6 clients. Integer division by 60 turns
  ''' it into the "1 minutes" shown in status texts.
  ''' </summary>
  Private Const WAIT_REBOOT_IMX_TIMEOUT_SEC As Long = 60 ' IMX, seconds
  ''' <summary>
  ''' The non-IMX6 counterpart: 300 seconds, shown to the user as "5 minutes".
  ''' </summary>
  Private Const WAIT_REBOOT_ARM_TIMEOUT_SEC As Long = 5 * 60 ' ARM, seconds

  ''' <summary>
  ''' Extension of a single firmware file. It is compared against lowercased extensions, so it must
  ''' stay lowercase.
  ''' </summary>
  Public Const BS_UPDATE_EXT As String = ".bsupd"
  ''' <summary>
  ''' Extension of a zip package of firmware files. It is matched against the lowercased extension
  ''' of entries inside compressed archives.
  ''' </summary>
  Public Const BS_PACKEGE_EXT As String = ".bspkg"
  ''' <summary>
  ''' Compressed archive extension accepted for VM25 and unknown system types; it is compared
  ''' case-insensitively through ToLower.
  ''' </summary>
  Public Const BS_COMPRESSED_EXT As String = ".BSz"
  Public Const BS15_COMPRESSED_EXT As String = ".BSz15"
  Public Const BS25_COMPRESSED_EXT As String = ".BSz25"
  Public Const UBOOT_INFFILE As String = "Boot.inf"
  Public Const UBOOT_MULTIINF As String = "Multi.inf"

  ''' <summary>
  ''' Refilled by PopulateAvailableFirmwares. It is cleared at the start of each call and again on
  ''' any parse failure, and sorted at the end.
  ''' </summary>
  Public AvailableFirmwares As New List(Of Firmware)
  ''' <summary>
  ''' Cleared together with AvailableFirmwares whenever a package is read or fails to read.
  ''' </summary>
  Public HideForUserFirmwares As New List(Of ListViewItem)

  ''' <summary>
  ''' The single service proxy shared by every call in this module. Its Url and Timeout are
  ''' refreshed by InitScadaSoap and its Url also by PopulateAvailableFirmwares.
  ''' </summary>
  Private scada As New ScadaExt
  ''' <summary>
  ''' Starting value only; InitScadaSoap overwrites it with the host port plus 2 before each update.
  ''' </summary>
  Private m_ScadaSvcTcpPort As Integer = 4002

  ''' <summary>
  ''' Set to the chosen file, and set again to the inner package path when a package is read, so the
  ''' last opened package can be offered again.
  ''' </summary>
  Public BsPkgSelected As String = "" 'to restore OpenFileDialog
  'Upgrade procedure
  Private AbortByUser_Pending As Boolean = False
  ''' <summary>
  ''' Enum casts do not check membership, so a number that converts but matches no defined member is
  ''' returned unchanged. Only a conversion that throws yields unknown.
  ''' </summary>
  Public Function GetTypeFirmware(ByVal FirmwareID As UInteger) As FirmwareIds
    Try
      Return CType(FirmwareID, FirmwareIds)
    Catch ex As Exception
      Return FirmwareIds.unknown
    End Try
  End Function

  ''' <summary>
  ''' The run queue, filled by AddFirmwaresForInstrument and sorted before StartUpdate. StopUpdate
  ''' does not clear it, so RestoreUIAfterUpdate can still read each entry's Started and Successful
  ''' flags.
  ''' </summary>
  Private UpdateProcesses As New List(Of FirmwareUpdateProcess)
  ''' <summary>
  ''' The firmware most recently uploaded and validated in this run. When the next entry's firmware
  ''' Equals it, the upload and validation are skipped.
  ''' </summary>
  Private LastUpdate As Firmware = Nothing
  ''' <summary>
  ''' -1 means nothing has started yet. The Tick increments it after closing each entry, and a value
  ''' equal to the queue count means the run is over.
  ''' </summary>
  Private current_update_process As Integer

  ''' <summary>
  ''' Owner for message boxes and for timers. The field initialisers below use its starting value,
  ''' while StartUpdate recreates the timers with whatever Parent holds at that moment.
  ''' </summary>
  Private m_controlParent As Control = frmMain

  Private WithEvents tmr_update_statemachine As New ClassTimerThreading(m_controlParent)
  Private WithEvents tmr_abort As New ClassTimerThreading(m_controlParent)

  ''' <summary>
  ''' A new watcher is created for each client update in the Tick. Its state events enable or press
  ''' the button of the killed-SCADA message box.
  ''' </summary>
  Private WithEvents pollPanel As ClassAliveIPAddress
  ''' <summary>
  ''' Captured when the killed-SCADA message box appears, so pollPanel events can later enable or
  ''' press its first button.
  ''' </summary>
  Private killedscadamsgbox As MessageBoxShownEventArgs

  ''' <summary>
  ''' Reentrancy guard for the Tick. The handler pumps messages and blocks for long periods, and
  ''' without this flag a nested tick could start a second entry.
  ''' </summary>
  Private m_InExecution As Boolean = False
  ''' <summary>
  ''' Set when an instrument that itself runs SCADA starts updating, because that update stops the
  ''' service. While it is set, a dropped connection is expected and does not end the run.
  ''' </summary>
  Private m_KilledScada As Boolean = False

  ' Motivation of last update failure
  Private Enum eUpdateError
    None = 0
    Network = 1
    Scada
    Update
    AbortByUser
  End Enum
  ''' <summary>
  ''' Cause of the last failure, set by the Tick and by the killed-SCADA dialog.
  ''' RestoreUIAfterUpdate chooses between closing the connection, reconnecting and rescanning based
  ''' on it.
  ''' </summary>
  Private m_Error As eUpdateError

  ''' <summary>
  ''' True only while the state-machine timer is enabled, that is, between StartUpdate and
  ''' StopUpdate.
  ''' </summary>
  Public ReadOnly Property IsUpdateInProgress() As Boolean
    Get
      Return tmr_update_statemachine.Enabled
    End Get
  End Property
  ''' <summary>
  ''' Built from the global host address and the current service port, so InitScadaSoap must set the
  ''' port before this is read.
  ''' </summary>
  Public Function GetScadaServiceAddress() As String
    Return "http://" + g_TCP_IP__ + ":" & m_ScadaSvcTcpPort
  End Function

  Public Property ScadaSvcTcpPort As Integer
    Get
      Return m_ScadaSvcTcpPort
    End Get
    Set(value As Integer)
      m_ScadaSvcTcpPort = value
    End Set
  End Property

  Public ReadOnly Property ScadaObject As ScadaExt
    Get
      Return scada
    End Get
  End Property

  ''' <summary>
  ''' Changing the parent affects message boxes at once. Timers pick up the new value only when the
  ''' next StartUpdate creates them.
  ''' </summary>
  Public Property Parent As Control
    Get
      Return m_controlParent
    End Get
    Set(value As Control)
      m_controlParent = value
    End Set
  End Property

  ''' <summary>
  ''' Holds every bar added to lstStrums.Controls, so that CleanProgressBars can remove all of them
  ''' at once.
  ''' </summary>
  Private progressbars As New List(Of ProgressBar)

  ''' <summary>
  ''' Reads a stored folder from the settings key under the current user, creating the key when it
  ''' is missing. If the stored path no longer exists, the function falls back to the full path of
  ''' DefaultFolder, creating that folder if needed. If that also fails, it uses the Desktop. The
  ''' key is opened read-only here.
  ''' </summary>
  Public Function GetLastDirectoryFolder(ByVal idSetting As String, ByVal DefaultFolder As String) As String
    Dim settingsNames() = My.Computer.Registry.CurrentUser.GetSubKeyNames()
    Dim aLastPath As String
    Dim regKey As RegistryKey
    If System.Array.Exists(settingsNames, Function(x As String) x = My.Settings.RegKeyName) Then
      regKey = My.Computer.Registry.CurrentUser.OpenSubKey(My.Settings.RegKeyName)
    Else
      regKey = My.Computer.Registry.CurrentUser.CreateSubKey(My.Settings.RegKeyName, RegistryKeyPermissionCheck.ReadWriteSubTree)
    End If

    ' GetValue returns DefaultFolder when the value is absent, so a first run starts in the
    ' default folder.
    aLastPath = regKey.GetValue(idSetting, DefaultFolder).ToString
    If Not System.IO.Directory.Exists(aLastPath) Then
      Try
        ' GetFullPath resolves a relative default against the process's current directory.
        aLastPath = System.IO.Path.GetFullPath(DefaultFolder)
        If Not System.IO.Directory.Exists(aLastPath) Then
          System.IO.Directory.CreateDirectory(aLastPath)
        End If
      Catch ex As Exception
        LogEvent(ex)
        aLastPath = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
      End Try
    End If
    regKey.Close()
    Return aLastPath
  End Function

  ''' <summary>
  ''' Stores a folder under idSetting. When Path is not an existing directory, the file name is cut
  ''' out, so a chosen "C:\pkgs\a.bspkg" is stored as "C:\pkgs\".
  ''' </summary>
  Public Sub SetLastDirectoryFolder(ByVal idSetting As String, ByVal Path As String)
    Dim settingsNames() = My.Computer.Registry.CurrentUser.GetSubKeyNames()
    Dim regKey As RegistryKey
    If System.Array.Exists(settingsNames, Function(x As String) x = My.Settings.RegKeyName) Then
      regKey = My.Computer.Registry.CurrentUser.OpenSubKey(My.Settings.RegKeyName, True)
    Else
      regKey = My.Computer.Registry.CurrentUser.CreateSubKey(My.Settings.RegKeyName, RegistryKeyPermissionCheck.ReadWriteSubTree)

    End If
    If Not System.IO.Directory.Exists(Path) Then
      ' Replace removes every occurrence of the file-name text from the path, not only the last
      ' segment.
      Path = Path.Replace(System.IO.Path.GetFileName(Path), "")
    End If
    regKey.SetValue(idSetting, Path)
    regKey.Close()
  End Sub

  'Open file for update process
  Public Function OpenUpdateDialog(ByVal Dialog As OpenFileDialog, ByVal ResumeFolder As Boolean, ByVal SystemType As VMInstruments.eSystemType, Optional ByVal InitFolder As String = "") As System.Windows.Forms.DialogResult

    ' With ResumeFolder, the stored "UPDATE" folder replaces InitFolder, and InitFolder is used as
    ' the default when nothing is stored yet.
    If ResumeFolder Then
      InitFolder = GetLastDirectoryFolder("UPDATE", InitFolder)
    End If
    Dialog.Title = My.Resources.sSelectUpdatePackage
    Dialog.FileName = ""
    ' The filter depends on the system type: VM15, selection by file (with a separate filter for
    ' supervisors), and the VM25 filter for every other type.
    Select Case SystemType
      Case eSystemType.VM15
        Dialog.Filter = My.Resources.sFwUpdPackageFilterVM15
      Case eSystemType.SelectByFile
        If IsSupervisor Then
          Dialog.Filter = My.Resources.sFwUpdPackageFilterByUserSupervisor
        Else
          Dialog.Filter = My.Resources.sFwUpdPackageFilterByUser
        End If
      Case Else
        Dialog.Filter = My.Resources.sFwUpdPackageFilterVM25
    End Select

    If InitFolder <> "" Then
      Dialog.InitialDirectory = InitFolder
    End If
    ' The key is opened writable so the chosen filter index can be saved. Reopening the dialog
    ' then starts on the same filter, defaulting to index 1.
    Dim regKey As RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey(My.Settings.RegKeyName, True)
    If regKey Is Nothing Then
      regKey = My.Computer.Registry.CurrentUser.CreateSubKey(My.Settings.RegKeyName, RegistryKeyPermissionCheck.ReadWriteSubTree)
    End If
    Dialog.FilterIndex = Integer.Parse(regKey.GetValue("FilterSelected", 1).ToString)
    Dim result = Dialog.ShowDialog
    ' Any result other than Cancel saves the filter and the folder of the chosen file.
    If result <> vbCancel Then
      ' Written before SetLastDirectoryFolder closes the same key, which under Mono ends this handle too.
      regKey.SetValue("FilterSelected", Dialog.FilterIndex)
      SetLastDirectoryFolder("UPDATE", System.IO.Path.GetFullPath(Dialog.FileName))
      LogEvent(String.Format("Version IonicZip v{0}", ZipFile.LibraryVersion.ToString), EventLogEntryType.Information)
    End If
    Return result
  End Function
  ''' <summary>
  ''' Strings shorter than two characters are uppercased whole; otherwise only the first character
  ''' is. Example: "main firmware" becomes "Main firmware".
  ''' </summary>
  Private Function CapitalizeFirst(s As String) As String
    If s.Length < 2 Then
      Return s.ToUpper()
    End If
    Return s.Substring(0, 1).ToUpper() + s.Substring(1)
  End Function


  ''' <summary>
  ''' Decides per firmware type whether to flash it. It returns true when downversioning is allowed,
  ''' when a forced downgrade meets a newer device, on a forced update, or when the device is older.
  ''' Instruments in bootloader mode always take main, Alt1, software and FPGA images. When the
  ''' answer is no and the device holds exactly the package version (for the bootloader, only for
  ''' supervisors), the user is asked whether to reinstall.
  ''' </summary>
  Private Function IsUpdateToBeMade(ByVal I As VMInstruments.Instrument, ByVal fw As Firmware, ByVal AllowDownversioning As Boolean) As Boolean
    Dim ret As Boolean
    Dim applyRestriction As Boolean

    Dim idMask As FirmwareIds = fw.FirmwareId
    Dim fwVer As New DeviceVersion(fw.Version)
    Select Case idMask
      Case FirmwareIds.MainFirmware, FirmwareIds.Alt1Firmware, FirmwareIds.MainSoftware
        Dim cur As New DeviceVersion(I.Version(False))
        ' Example: device 2.3 with package 2.4 gives cur < fwVer, so the update runs. Device 2.4
        ' with package 2.4 gives false, with applyRestriction set, so the Yes/No prompt decides.
        ret = (AllowDownversioning Or (fw.ForceDowngrade And cur > fwVer) OrElse fw.ForceUpdate OrElse cur < fwVer) OrElse I.IsBootloader
        applyRestriction = I.Version(False) = fw.Version
      Case FirmwareIds.FPGA
        ' FPGA versions are compared as integers, so "10" counts as newer than "9". An empty
        ' device FPGA version never counts as older.
        ret = (AllowDownversioning Or (fw.ForceDowngrade And New DeviceVersion(I.FPGAVersion) > fwVer) OrElse fw.ForceUpdate OrElse (I.FPGAVersion <> "" AndAlso CInt(I.FPGAVersion) < CInt(fw.Version))) OrElse I.IsBootloader
        applyRestriction = I.FPGAVersion = fw.Version
      Case FirmwareIds.Bootloader
        ret = (AllowDownversioning Or (fw.ForceDowngrade And New DeviceVersion(I.BootloaderVersion) > fwVer) OrElse fw.ForceUpdate OrElse (I.BootloaderVersion <> "" AndAlso New DeviceVersion(I.BootloaderVersion) < fwVer))
        ' The same-version prompt for the bootloader is offered only to supervisors; other users
        ' just skip it.
        applyRestriction = I.BootloaderVersion = fw.Version And IsSupervisor
      Case Else
        ret = True
        applyRestriction = False
    End Select
    If Not ret And applyRestriction Then
      ' The prompt names the firmware type in readable form, for example "Main firmware" from
      ' MainFirmware, and the user's Yes becomes the result.
      Return (PrettyMessageBox(m_controlParent, String.Format(My.Resources.sVersionOnInstrumentUpdated, CapitalizeFirst(HumanReadableName(idMask.ToString)), I.VisDescr), frmMain.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes)
    Else
      Return ret
    End If
  End Function

  ''' <summary>
  ''' Fully uppercase names such as "FPGA" are returned as they are. Otherwise the name is cut
  ''' before every capital after the first character and lowercased: "MainFirmware" has a capital at
  ''' index 4, giving "main " plus "firmware", that is "main firmware".
  ''' </summary>
  Private Function HumanReadableName(ByVal Name As String) As String
    Dim Ret As String
    If Name = Name.ToUpper Then
      Return Name
    End If

    Ret = ""
    Dim LastIndex As Integer = 0
    For Each m As System.Text.RegularExpressions.Match In System.Text.RegularExpressions.Regex.Matches(Name, "[A-Z]")
      If m.Index > 0 Then
        Ret += Name.Substring(LastIndex, m.Index - LastIndex).ToLower() + " "
        LastIndex = m.Index
      End If
    Next
    Ret += Name.Substring(LastIndex).ToLower
    Return Ret.TrimEnd()
  End Function

  ''' <summary>
  ''' Works in two passes over the firmware set. The first pass marks which firmwares apply and
  ''' counts them, because each progress bar's width depends on the total. The second pass lays one
  ''' bar per marked firmware side by side in the status column (subitem 4) and queues a
  ''' FirmwareUpdateProcess for it. An instrument missing from the list is added as a red, bold row
  ''' without a checkbox.
  ''' </summary>
  Public Sub AddFirmwaresForInstrument(fws As Dictionary(Of String, Firmware), I As Instrument, AllowDownVersioning As Boolean)
    Dim Found As ListViewItem.ListViewSubItem = Nothing
    Dim fw_count As Integer = 0
    Dim fw_update As Integer = 0
    Dim found_list_view As Integer = 0
    ' Dim a(n) gives n + 1 slots, indices 0 to n. Both loops count from 1 to fws.Count, so slot 0
    ' stays unused.
    Dim cur_fw_update(fws.Count) As Boolean

    If frmMain.lstStrums.Items.ContainsKey(I.Key) Then
      Found = frmMain.lstStrums.Items.Item(I.Key).SubItems.Item(4)
      found_list_view = frmMain.lstStrums.Items.Item(I.Key).Index
    End If

    Dim fw_index As Integer = 1
    For Each fw As Firmware In fws.Values
      ' IsUpdateToBeMade runs first for every firmware, so its same-version prompt can appear even
      ' for firmwares the display filter then excludes. The filter drops PA images for IMX6 on
      ' IMX6 instruments or for the instrument's own display, and VL IMX6_VL images on IMX6
      ' instruments. VL images matching the instrument's own display are kept.
      If IsUpdateToBeMade(I, fw, AllowDownVersioning) AndAlso
          (((fw.Display <> eDeviceType.UnKnown Or fw.Display <> eDeviceType.ALL) AndAlso
          Not (fw.Instrument = "PA" And fw.Display = eDeviceType.IMX6 And I.isIMX6) AndAlso
          Not (fw.Instrument = "PA" And fw.Display = I.Display) AndAlso
          Not (fw.Instrument = "VL" And fw.Display = eDeviceType.IMX6_VL And I.isIMX6)) _
          Or (fw.Instrument = "VL" And fw.Display = I.Display)) Then

        cur_fw_update(fw_index) = True
        Dim fw_ver_curr As String = ""
        Select Case CType(fw.FirmwareId, FirmwareIds)
          Case FirmwareIds.Bootloader
            fw_ver_curr = I.BootloaderVersion
          Case FirmwareIds.FPGA
            fw_ver_curr = I.FPGAVersion
          Case Else
            fw_ver_curr = I.Version(False)
        End Select

        LogEvent(String.Format("Device {0} [{1}-id{4}] - v{2} need update with v{3} ", I.Description, fw.Description, fw_ver_curr, fw.Version, fw.FirmwareId), EventLogEntryType.Information)
        fw_count += 1
      End If
      fw_index += 1
    Next


    fw_index = 1
    For Each fw As Firmware In fws.Values

      If cur_fw_update(fw_index) Then
        fw_update += 1
        Dim pbar As ProgressBar

        ' The row is created only once per call; later firmwares for the same instrument reuse
        ' Found.
        If Found Is Nothing Then
          Dim item As ListViewItem = frmMain.AddInstrument(I)
          item.ForeColor = Color.Red
          item.Font = New Font(item.Font, FontStyle.Bold)
          If TypeOf item Is CustDrawListViews.SelectVisibleCheckboxListViewItem Then
            DirectCast(item, CustDrawListViews.SelectVisibleCheckboxListViewItem).ShowCheckBox = False
          End If
          Found = item.SubItems.Item(4)
          found_list_view = item.Index
        End If

        'Display in progress bar
        Dim rect As Rectangle = Found.Bounds
        pbar = New ProgressBar
        ' The subitem rectangle shrinks by 21 px on each side and 4 px top and bottom, then moves
        ' 17 px right, leaving a margin for the row's icon area.
        rect.Inflate(-21, -4)
        rect.X = rect.X + 17
        Dim progressbarBounds As New Rectangle
        ' Bar k of n sits at k - 1 n-ths of the width, each 3 px narrower than its slot. Example:
        ' inner width 300 and three firmwares give bars at offsets 0, 100 and 200, each 97 px
        ' wide.
        progressbarBounds.X = rect.Width * (fw_update - 1) / fw_count + rect.X
        progressbarBounds.Y = rect.Y - 1
        progressbarBounds.Width = rect.Width \ fw_count - 3
        progressbarBounds.Height = rect.Height + 1

        pbar.Bounds = progressbarBounds
        pbar.Minimum = 0
        pbar.Maximum = 100
        pbar.Visible = True
        frmMain.lstStrums.Controls.Add(pbar)
        progressbars.Add(pbar)

        ' Queued with the row index, the bar and the status subitem, so the Tick can update this
        ' row; UpdateFirmware sorts the queue afterwards.
        UpdateProcesses.Add(New FirmwareUpdateProcess(found_list_view, I, fw, pbar, Found))
        ' Clears any earlier text, including an "up to date" message written for a firmware that
        ' came earlier in this same set.
        frmMain.lstStrums.Items(I.Key).SubItems(4).Text = ""

      Else
        ' "Up to date" is shown only while no entry at all is queued for this instrument.
        If Not UpdateProcesses.Exists(Function(x) x.Instrument Is I) Then ' test no pending
          frmMain.lstStrums.Items(I.Key).SubItems(4).ForeColor = Color.Green
          frmMain.lstStrums.Items(I.Key).SubItems(4).Text = My.Resources.sFwAlreadyUpToDate
        End If
      End If
      fw_index += 1
    Next
  End Sub

  ''' <summary>
  ''' Must run before any service call in an update. The service listens two ports above the host
  ''' port, and the proxy timeout is 30 s. pollPanel_OnChangeIp runs it again after an address
  ''' change.
  ''' </summary>
  Public Sub InitScadaSoap()
    ScadaSvcTcpPort = cVMSys.HostPort() + 2
    ScadaObject.Url = GetScadaServiceAddress()
    ScadaObject.Timeout = WEBMETHODS_TIMEOUT_SEC * 1000
  End Sub

  ''' <summary>
  ''' Shows the package dialog, starting in the stored folder or the configured default. Cancel is
  ''' returned at once; any other result goes on to the overload with the chosen file.
  ''' </summary>
  Public Function UpdateFirmware() As System.Windows.Forms.DialogResult
    Dim oFolder As New System.Windows.Forms.OpenFileDialog()

    Dim DlgRes = OpenUpdateDialog(oFolder, True, cVMSys.SystemType, My.Settings.FOLDER_UPDATE)
    If DlgRes = vbCancel Then Return DlgRes
    Return UpdateFirmware(oFolder.FileName)
  End Function

  ''' <summary>
  ''' The update from the package file fname: the firmware selection dialog, then the run.
  ''' </summary>
  Public Function UpdateFirmware(ByVal fname As String) As System.Windows.Forms.DialogResult
    ResetAbort()

    InitScadaSoap()

    Dim DlgResult As DialogResult
    Dim dlgFirmwareSelector As New frmUpdater()

    ' The package is parsed again and the selector shown again for every result other than OK or
    ' Cancel.
    Do
      frmMain.Cursor = System.Windows.Forms.Cursors.WaitCursor
      frmMain.lstStrums.Cursor = frmMain.Cursor
      ' Parsing runs on a worker thread while messages are pumped, so the form repaints under the
      ' wait cursor but the call still returns only when parsing ends.
      PopulateAvailableFirmwaresNonBlock(fname)
      frmMain.Cursor = System.Windows.Forms.Cursors.Default
      frmMain.lstStrums.Cursor = frmMain.Cursor

      dlgFirmwareSelector.Reset(fname)

      DlgResult = dlgFirmwareSelector.ShowDialog

      Select Case DlgResult
        Case Windows.Forms.DialogResult.Cancel
          Return DlgResult
        Case Windows.Forms.DialogResult.OK
          Exit Do
      End Select

    Loop

    'DlgResult o DialogResult.OK
    CleanProgressBars()
    PrepareUIForUpdate()
    MasterEnableButton.ButtonsEnabled = False

    UpdateProcesses.Clear()

    ' With no single instrument picked, each selected instrument gets the firmware set the
    ' selector holds for its key. Checked rows without one get a blue note: "none selected in
    ' package" when the selector has an entry for the key, otherwise "no new firmware available".
    If dlgFirmwareSelector.SingleInstrument Is Nothing Then 'all devices
      For Each I As VMInstruments.Instrument In cDevsStrums.SelectedStrums.Values
        If dlgFirmwareSelector.ExistInstrumentFirmware(I.Key) Then

          Dim firmwares As Dictionary(Of String, Firmware) = dlgFirmwareSelector(I.Key)
          AddFirmwaresForInstrument(firmwares, I, dlgFirmwareSelector.AllowDownversioning)

        Else

          If frmMain.lstStrums.Items(I.Key).Checked Then
            frmMain.lstStrums.Items(I.Key).SubItems.Item(4).ForeColor = Color.Blue  '' Message displayed if already processed.
            If dlgFirmwareSelector.Item(I.Key) IsNot Nothing Then
              frmMain.lstStrums.Items(I.Key).SubItems.Item(4).Text = My.Resources.sNoFwSelectedInPack  '' Message displayed if already processed.
            Else
              frmMain.lstStrums.Items(I.Key).SubItems.Item(4).Text = My.Resources.sNoNewFwavailableInPackage  '' Message displayed if already processed.
            End If
          End If


        End If
      Next

    Else 'go through single selection

      ' Single-instrument mode takes the selector's chosen firmwares for that one instrument.
      AddFirmwaresForInstrument(dlgFirmwareSelector.SelectedFirmwares, dlgFirmwareSelector.SingleInstrument, dlgFirmwareSelector.AllowDownversioning)

    End If
    ' Sorting uses FirmwareUpdateProcess's own ordering. The lastofkind test in the Tick relies on
    ' entries for one instrument being next to each other.
    UpdateProcesses.Sort()

    'Now do the BML UPDATE
    StartUpdate() ' In Form HMI start

    MasterEnableButton.ButtonsEnabled = True

    ' Nothing was queued, so the user is told at once and the UI is restored here.
    If UpdateProcesses.Count = 0 Then
      PrettyMessageBox(frmMain, My.Resources.sUpdateNoOperation, frmUpdater.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
      RestoreUIAfterUpdate()
    End If
    Return DlgResult
  End Function

  'Return TRUE on restart and upgrade initiated
  'Return FALSE on upgrade aborted
  Public Function AbortUpdate() As Boolean

    ' The abort is deferred only when a process is running and it is RackVM.
    ' In that case the flag is read when the process ends and again after validation. In every
    ' other case the service is asked to abort, and a 45 s timer forces cleanup if the Aborted
    ' state never arrives.
    Try
      ' The index test keeps the -1 (not started) and past-the-end values from reaching the queue.
      If current_update_process >= 0 And current_update_process < UpdateProcesses.Count AndAlso
          UpdateProcesses(current_update_process).Firmware.FirmwareId = FirmwareIds.RackVM Then
        AbortByUser_Pending = True
      Else
        scada.UpdateAbort()
        ' proceed setting a TimeOut. The process should end before this timeout triggered
        tmr_abort.Interval = ABORTION_TIMEOUT
        tmr_abort.Enabled = True
      End If
      frmMain.lblUpdatePhaseDescri.Text = My.Resources.sAbortionInProgress
    Catch ex As Exception
      PrettyMessageBox(m_controlParent, My.Resources.sUnxpectedErrorFwUpdate, frmMain.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
      LogEvent(ex)
    End Try
    ' True only when the abort was deferred. After the direct service abort this returns the
    ' current flag, which is normally false.
    Return AbortByUser_Pending
  End Function

  ''' <summary>
  ''' Identity of the panel being waited on. WaitingPanel may replace idClient when the panel comes
  ''' back with the same MAC address under a new id.
  ''' </summary>
  Private Class InfoPannel
    Public idClient As Byte
    Public MACAddress As String
    Public Sub New(ByVal ID As Byte, ByVal MacAddr As String)
      idClient = ID
      MACAddress = MacAddr
    End Sub
  End Class

  ''' <summary>
  ''' Blocks the UI thread, pumping messages, until an updated panel is back. When IPScada is given
  ''' it first reconnects to SCADA, for up to 50 s. Unless WaitDisconnect is false or an abort is
  ''' pending, it then waits for the panel to go away or for the service to finish. Finally it polls
  ''' the clients until the panel reappears, the service reports Aborted, or TimeOutPanel seconds
  ''' pass. It sets up.Successful and returns the client found, or Nothing.
  ''' </summary>
  Private Function WaitingPanel(ByVal up As FirmwareUpdateProcess, _
                                     ByVal idPanel As InfoPannel,
                                     ByVal VmSys As VMSystem,
                                     Optional ByVal TimeOutPanel As Integer = 250,
                                     Optional ByVal WaitDisconnect As Boolean = True, Optional ByVal IPScada As String = "") As VMInstruments.Instrument
    Dim PanelOK As Boolean = False
    Dim StartClient As VMInstruments.Instrument = Nothing

    'Attende in LOOP L'evento del Pannell OK
    Dim timeout_panel As DateTime = Now.AddSeconds(TimeOutPanel)
    up.ProgressBar.Visible = False
    My.Application.DoEvents()
    ' The global host address is switched to IPScada, and OpenConnection is retried in a tight
    ' loop. After 50 s without a connection the entry is marked failed and the pending service
    ' call is aborted.
    If IPScada <> "" Then
      cVMSys.CloseConnection(False)
      Dim timeout_scada As DateTime = Now.AddSeconds(50)
      If IPScada <> g_TCP_IP__ Then
        g_TCP_IP__ = IPScada
      End If
      'Attende del Scada Connesso
      Do While cVMSys.IsConnected = False
        If Now > timeout_scada Then
          up.Successful = False
          ScadaObject.Abort()
          Exit Do
        Else
          cVMSys.OpenConnection(IPScada, cVMSys.HostPort, False)
        End If
      Loop
    End If

    ' The loop ends when the SCADA connection drops, when no listed Panel client has the panel's
    ' MAC address (taken as the panel having gone down to reboot), or when the service reports
    ' Finished or Aborted.
    If WaitDisconnect And Not AbortByUser_Pending Then
      LogEvent("WaitDisconnect entra nel ciclo while e aspetta che il pannello sia connesso e lo stato sia finished o aborted", EventLogEntryType.Information)
      up.Status = My.Resources.sPanelRebooting
      Do
        Dim reconected As Boolean = False
        'Attende che periodicamente il pannello e raggiungibile e connesso al sistema in Scada
        Sleep(POLL_INTERVAL)
        If VmSys.IsConnected Then
          VmSys.LoadClientCfg()
          If Array.Exists(VmSys.Clients.Def,
                        Function(c) c.Type = eClientType.Panel) Then
            For Each scl As VMInstruments.stc_CliDesc In VmSys.Clients.Def
              If scl.Type = eClientType.Panel Then
                Dim NewCl = Instruments.GetScadaClient(scl.Id, up.Instrument.ClientType, VmSys, eBck_Result.OK)
                If NewCl IsNot Nothing AndAlso NewCl.MACAddressString = idPanel.MACAddress Then
                  reconected = True
                  Exit For
                End If
              End If
            Next
          End If
        Else
          LogEvent(String.Format("Lost Connection to SCADA {0}:{1} ... Wait Reconnection ", VmSys.HostName, VmSys.HostPort), EventLogEntryType.Warning)
          PanelOK = False
          Exit Do
        End If

        ' Not finding the MAC address is the normal sign that the panel has started rebooting.
        If Not reconected Then
          LogEvent(String.Format("Pannel id {0} with MACADDR {1} rebooting ... Wait Reconnection ", idPanel.idClient, idPanel.MACAddress), EventLogEntryType.Information)
          Exit Do
        End If

        If cVMSys.IsConnected() Then ' Se è connesso ma non e riconnesso a Scada
          If scada.GetUpdateState() = ScadaSvc.UploadState.Finished Or scada.GetUpdateState() = ScadaSvc.UploadState.Aborted Then
            LogEvent("Pannello connesso e stato Finished o Aborted: esce dal while ", EventLogEntryType.Information)
            Exit Do
          End If
        Else
          PanelOK = False
          Exit Do
        End If


      Loop While 1

      up.Status = String.Format(My.Resources.sWaitPanelRestarted, IIf(up.Instrument.isIMX6, CStr(WAIT_REBOOT_IMX_TIMEOUT_SEC \ 60) & " minutes", CStr(WAIT_REBOOT_ARM_TIMEOUT_SEC \ 60) & " minutes")) 'Modifica per VM25

    End If

    ' Each pass reloads the client configuration and walks the Panel and VMLink clients. A client
    ' with a non-zero SwVer and the same MAC address lends its id to idPanel. A client whose id
    ' then matches counts as the panel being back.
    If cVMSys.IsConnected Then ' Verifica l'aggiornamento del firmware nel caso di Scada Connesso
      Do Until scada.GetUpdateState = ScadaSvc.UploadState.Aborted Or PanelOK
        LogEvent("scada.GetUpdateState() <> UploadState.Aborted and not PanelOK", EventLogEntryType.Information)
        If VmSys.Clients.nCli > 0 AndAlso
        Array.Exists(VmSys.Clients.Def,
                      Function(c) c.Type = eClientType.Panel Or c.Type = eClientType.VMLink) Then
          If VmSys.IsInBackup Then VmSys.RefreshServiceMode()
          VmSys.LoadClientCfg()
          For Each scl As VMInstruments.stc_CliDesc In VmSys.Clients.Def
            If scl.Type = eClientType.Panel Or scl.Type = eClientType.VMLink Then
              StartClient = Instruments.GetScadaClient(scl.Id, up.Instrument.ClientType, VmSys, eBck_Result.OK)
              LogEvent("verifica che non sia cambiato l'id", EventLogEntryType.Information)
              If StartClient IsNot Nothing Then
                If StartClient.SwVer > 0 AndAlso StartClient.MACAddressString = idPanel.MACAddress Then
                  idPanel.idClient = StartClient.IdClient
                End If
                If idPanel.idClient = StartClient.IdClient Then
                  PanelOK = True
                  ' PANNELLO OK !!!
                  Dim TimeVersion As DateTime = Now.AddSeconds(5)

                  ' Spins for up to 5 s waiting for SwVer to become non-zero. On timeout it only
                  ' writes a debug line and goes on with whatever version is reported.
                  Do
                    If StartClient.SwVer = 0 Then ' Versioni non ancora lette dal pannello
                      If Now > TimeVersion Then
                        Debug.Print("Errore Recupero versione")
                        Exit Do
                      End If
                    Else
                      Exit Do
                    End If
                  Loop
                  cDevsStrums.OnChangeDeviceVersion(StartClient)
                  ' Backup mode is entered again when the system is in it, so the rest of the run
                  ' keeps the same service mode.
                  If cVMSys.IsInBackup Then cVMSys.Bck_Enter()

                  ' Exit Do here leaves the outer polling loop directly from inside the For Each.
                  Exit Do
                End If
              End If
            End If
          Next
        End If

        ' Stops polling once TimeOutPanel seconds have passed since the call began and the panel
        ' has not been found.
        If PanelOK = False AndAlso Now > timeout_panel Then
          LogEvent(String.Format("Time Out restart: {0}", up.Instrument.Description), EventLogEntryType.Warning)
          PanelOK = False
          Exit Do
        End If

        Sleep(POLL_INTERVAL)
        My.Application.DoEvents()
        VmSys.LoadClientCfg()
      Loop
    End If
    If PanelOK Then
      LogEvent(String.Format("Panel UP: {0}", up.Instrument.Description), EventLogEntryType.Information)
      ' Success needs an exact match between the version string the client reports and the
      ' firmware's version. StartClient is set whenever PanelOK is true.
      up.Successful = (StartClient.Version(False) = up.Firmware.Version)
      If up.Successful Then
        up.StatusColor = Color.Green
        up.Status = My.Resources.sUpdateCompleted
      Else
        up.StatusColor = Color.Red
        up.Status = My.Resources.sUpdateErrorVersion
      End If
    Else
      LogEvent(String.Format("Update [{1}]: {0}", up.Instrument.Description, scada.GetUpdateState()), EventLogEntryType.Error)
      up.StatusColor = Color.Red
      up.Status = String.Format(My.Resources.sPanelReconnectError, idPanel)
      up.Successful = False
    End If

    Return StartClient
  End Function

  ''' <summary>
  ''' Resets the run state and enables the state machine. The first tick sees current_update_process
  ''' = -1, closes nothing and starts entry 0.
  ''' </summary>
  Private Sub StartUpdate()
    LastUpdate = Nothing
    current_update_process = -1
    scada.UpdateAbortReset()
    AbortByUser_Pending = False
    m_Error = eUpdateError.None
    m_KilledScada = False
    ' StopUpdate disposes the timers, so each run needs new ones. Assigning a new object to a
    ' WithEvents field rewires the Handles clause to it.
    If tmr_update_statemachine IsNot Nothing Then
      tmr_update_statemachine.Dispose()
    End If
    tmr_update_statemachine = New ClassTimerThreading(m_controlParent)
    tmr_abort = New ClassTimerThreading(m_controlParent)
    tmr_update_statemachine.Interval = POLL_INTERVAL
    ' Cleared so the first tick is not skipped because of a guard left set by an earlier run.
    m_InExecution = False
    tmr_update_statemachine.Enabled = True
    LogEvent("Start Update", EventLogEntryType.Information)
    LogEvent(String.Format("Scada Status Update: {0}", scada.GetUpdateState()), EventLogEntryType.Information)
  End Sub

  ''' <summary>
  ''' Ends ticking and resets the index, the pending abort and LastUpdate. Errors while disposing
  ''' are swallowed, because this runs again at the end of RestoreUIAfterUpdate after earlier calls.
  ''' </summary>
  Private Sub StopUpdate()
    If pollPanel IsNot Nothing Then
      pollPanel.Dispose()
    End If
    tmr_update_statemachine.Enabled = False
    AbortByUser_Pending = False
    current_update_process = -1
    LastUpdate = Nothing

    Try
      tmr_update_statemachine.Dispose()
    Catch ex As Exception
    End Try
    Try
      tmr_abort.Dispose()
    Catch ex As Exception
    End Try
    LogEvent("Stop Update", EventLogEntryType.Information)

  End Sub

  ''' <summary>
  ''' Each use makes three service calls: the state, the abort cause and the last error.
  ''' </summary>
  Private ReadOnly Property AbortCauseString() As String
    Get
      Return String.Format(My.Resources.sUpdateErrorInfo,
                           scada.GetUpdateState().ToString,
                           scada.GetUpdateAbortionCause().ToString,
                           scada.GetUpdateAbortionLastError().ToString)
    End Get
  End Property

  ''' <summary>
  ''' Progress callback given to UploadFile; it writes into the bar of the running entry.
  ''' </summary>
  Private Sub UploadProgressChangedHandler(percentage As Integer)
    UpdateProcesses(current_update_process).ProgressBar.Value = percentage
  End Sub

  ' Evento di messageBoxShow attivatoper Fw update su Scada
  Private Sub ScadaKilledMsgBoxActivated(ByVal sender As Object, ByVal e As MessageBoxShownEventArgs)
    killedscadamsgbox = e
    killedscadamsgbox.FirstButtonEnabled = False
  End Sub

  ''' <summary>
  ''' Shows a modal OK/Cancel box while a panel that runs SCADA reboots, and stops the watcher once
  ''' the box closes. Cancel marks the entry as aborted by the user. OK, pressed by hand or by
  ''' pollPanel_ChangeState, goes into WaitingPanel to reconnect and check the new version.
  ''' </summary>
  Public Sub ShowScadaKilledMessage(ByVal up As FirmwareUpdateProcess)
    Dim outmess As String = String.Format(My.Resources.sWaitPanelRestarted, IIf(up.Instrument.isIMX6, CStr(WAIT_REBOOT_IMX_TIMEOUT_SEC \ 60) & " minutes", CStr(WAIT_REBOOT_ARM_TIMEOUT_SEC \ 60) & " minutes")) 'Modifica per VM25

    Dim ResDlg As DialogResult = PrettyMessageBox(m_controlParent, outmess, frmMain.Text, MessageBoxButtons.OKCancel, MessageBoxIcon.Information, AddressOf ScadaKilledMsgBoxActivated)

    pollPanel.Stop()
    If ResDlg = Windows.Forms.DialogResult.Cancel Then
      If up IsNot Nothing Then
        Dim lvDgrStrums As ListViewItem = frmMain.lstStrums.Items(up.Instrument.Key)
        If lvDgrStrums IsNot Nothing Then
          lvDgrStrums.SubItems(4).ForeColor = Color.DarkRed
          lvDgrStrums.SubItems(4).Text = My.Resources.sActionAbortedUser
          m_Error = eUpdateError.AbortByUser
          up.Successful = False
          up.Status = My.Resources.sActionAbortedUser
        End If
      Else
        LogEvent("Update Process Stopped", EventLogEntryType.Warning)
      End If
    Else
      If up Is Nothing Then
        LogEvent("Update Process lost", EventLogEntryType.Warning)
      Else
        If ResDlg = Windows.Forms.DialogResult.OK Then
          up.Status = My.Resources.sFirmwareUpdateFinalizing
          LogEvent("Wait reboot Pannel with scada", EventLogEntryType.Warning)
          ' WaitDisconnect is False because the watcher has already seen the reboot; the current
          ' host address is passed so SCADA is reconnected first.
          WaitingPanel(up, New InfoPannel(up.Instrument.IdClient, up.Instrument.MACAddressString), cVMSys, , False, g_TCP_IP__)
        End If
      End If
    End If

  End Sub

  ''' <summary>
  ''' For PA and VL instruments that run SCADA, returns True at once and sets m_KilledScada, since
  ''' the service is expected to go down. Other instruments poll the state until Started or one of
  ''' the waiting-for-acknowledge states appears. The result is False on Aborted, or after more than
  ''' 3 whole-second boundaries have passed, which is about 3 to 4 s.
  ''' </summary>
  Private Function isUpdateStarted(ByVal up As FirmwareUpdateProcess) As Boolean
    Dim timeout As DateTime = Now
    Dim starterror As Boolean = True

    If (up.Instrument.Type = InstrType.PA Or up.Instrument.Type = InstrType.VL) _
                                                                      AndAlso up.Instrument.RunsScada Then 'SCADA CASE

      m_KilledScada = True
      LogEvent(String.Format("Device {0} update started, waiting scada connection", up.Instrument.Description), EventLogEntryType.Information)
    Else
      Do
        If scada.GetUpdateState() = ScadaSvc.UploadState.Started Or scada.GetUpdateState() = ScadaSvc.UploadState.WaitingForStartAck Or scada.GetUpdateState() = ScadaSvc.UploadState.WaitingForBlockAck Then
          Exit Do
        End If


        If DateDiff(DateInterval.Second, timeout, Now) > 3 Then
          LogEvent(String.Format("Device {0} Start Process TimeOut occurred", up.Instrument.Description), EventLogEntryType.Error)
          starterror = False
          Exit Do
        End If
        If scada.GetUpdateState() = UploadState.Aborted Then
          starterror = False
          Exit Do
        End If

      Loop
      LogEvent(String.Format("Device {0} Update Started [{1}], Status: [{2}]", up.Instrument.Description, IIf(starterror, "OK", "KO"), scada.GetUpdateState()), IIf(starterror, EventLogEntryType.Information, EventLogEntryType.Error))
    End If
    Return starterror
  End Function

  ''' <summary>
  ''' One step of the update state machine, every 500 ms. It checks the connection and handles
  ''' instruments that run SCADA, then acts on the upload state. Finished, or the first tick, closes
  ''' the current entry and starts the next. Aborted and Idle end the run. WaitingForBlockAck
  ''' updates the progress and WaitingForFixReply waits for self-validation. Any other state waits,
  ''' unless the service is no longer updating. Any exception aborts the service and ends the run.
  ''' </summary>
  Private Sub tmr_update_statemachine_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmr_update_statemachine.Tick
    Static Timeout_List_Update As New TimeSpan(0, 5, 0)
    If m_InExecution Then
      Exit Sub
    Else
      m_InExecution = True
    End If
    My.Application.DoEvents()

    ' A dropped connection is fatal unless the running update was expected to stop SCADA.
    If Not cVMSys.IsConnected AndAlso Not m_KilledScada Then
      LogEvent("SCADA Connection closed!", EventLogEntryType.Error)

      StopUpdate()
      PrettyMessageBox(m_controlParent, My.Resources.sFwUpdRemoteHostDisconnected, frmMain.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
      RestoreUIAfterUpdate()
      Exit Sub
    Else
      ' With SCADA expectedly down, the transfer counts as complete. Firmware without fix support
      ' has no later validation step, so it is marked successful now.
      If Not cVMSys.IsConnected AndAlso m_KilledScada Then ' CASO SCADA DA AGGIORNARE CON ABORT DA SOSPENDRE
        Dim UpdateScadaprocess As FirmwareUpdateProcess = UpdateProcesses(current_update_process)
        UpdateScadaprocess.ProgressBar.Style = ProgressBarStyle.Continuous
        UpdateScadaprocess.ProgressBar.Value = 100
        UpdateScadaprocess.Status = UpdateScadaprocess.ProgressBar.Value & "%"
        If UpdateScadaprocess.Firmware.FixSupported = False Then 'Il processo sul tpannello e già terminato
          UpdateScadaprocess.Successful = True
        End If
      End If
    End If
    Try
      'Me could be in a Initializing or Starting state when CurrentByte is called
      Dim upstate = scada.GetUpdateState()
      Dim uptmp As FirmwareUpdateProcess = Nothing
      If current_update_process >= 0 AndAlso current_update_process < UpdateProcesses.Count Then
        uptmp = UpdateProcesses(current_update_process)
        ' For a BN instrument with more than one entry queued, Aborted is read as Finished, so the
        ' run goes on to the next entry.
        If upstate = UploadState.Aborted Then 'Gestione problem VM20BN passqggio Bootloader
          If uptmp.Instrument.Type = InstrType.BN And UpdateProcesses.Count > 1 Then
            upstate = UploadState.Finished
          End If
        End If
      End If

      ' For instruments that run SCADA, a kill (seen locally or through the client's "killscada"
      ' flag set to 1) shows the blocking reboot dialog, after which the entry is treated as
      ' Finished. Otherwise the entry may run for up to 5 minutes from TimeStarted; after that the
      ' run stops with a SCADA error.
      If uptmp IsNot Nothing AndAlso uptmp.Instrument.RunsScada Then   'SCADA CASE
        If m_KilledScada OrElse scada.GetClientFlag("killscada") = 1 Then
          MasterEnableButton.ButtonsEnabled = False
          frmMain.pbGlobalProgress.State = ProgressBarState.Paused  'YELLOW
          ShowScadaKilledMessage(uptmp)
          frmMain.pbGlobalProgress.State = ProgressBarState.Normal 'GREEN
          upstate = UploadState.Finished
        Else
          If DateTime.Now - uptmp.TimeStarted > Timeout_List_Update Then
            LogEvent(String.Format("Kill Scada Process on {0} timeout expired", uptmp.Instrument.Description), EventLogEntryType.Error)
            StopUpdate()
            m_Error = eUpdateError.Scada
            PrettyMessageBox(m_controlParent, My.Resources.sKillScadaTimeout, frmMain.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            RestoreUIAfterUpdate()
            Exit Sub
          End If
        End If
      Else

        If uptmp IsNot Nothing AndAlso (uptmp.Instrument.Sigla = "PA" Or uptmp.Instrument.Sigla = "VL") AndAlso Not uptmp.Instrument.RunsScada Then
          Beep()
        End If
      End If

      ' current_update_process = -1 is the first tick: nothing to close, so control falls through
      ' to start entry 0.
      If upstate = UploadState.Finished Or current_update_process = -1 Then

        If current_update_process = -1 Then
          Beep()
        End If

        If Not current_update_process < 0 Then

          ' The third dot-separated field of the device version is parsed as a number, and at or
          ' below the fixed threshold the tick blocks for 15 s. Example: "1.2.190700" gives
          ' 190700, which waits. A version with fewer than three fields throws, and the Catch
          ' below ends the run.
          Dim verFields() As String = uptmp.Instrument.Version(False).Split(Convert.ToChar("."))
          Dim version As Integer = Convert.ToInt32(verFields(2))
          Dim versiondefinedwork As Integer = 190827
          If version <= versiondefinedwork Then
              System.Threading.Thread.Sleep(15000)
              Beep()
          End If


          ' Un processo e terminato
          Dim UpdateProcess As FirmwareUpdateProcess = uptmp

          ' Green is set first and overwritten with red on failure. A failed PA or VL entry keeps
          ' its status text; other failures show "finalizing".
          UpdateProcess.StatusColor = Color.Green
          If UpdateProcess.Successful Then
            UpdateProcess.Status = My.Resources.sFirmwareUpdateCompleted
            LogEvent(String.Format("Update {0}, {2}, finished: {1}", uptmp.Instrument.Description, uptmp.Status, uptmp.Firmware.Description), EventLogEntryType.Information)
          Else
            If uptmp.Instrument.Type = InstrType.PA Or uptmp.Instrument.Type = InstrType.VL Then
              ' Caso scada in attesa di rinsierii 
              LogEvent(String.Format("Update {0}, {2}, finished: {1}", uptmp.Instrument.Description, uptmp.Status, uptmp.Firmware.Description), EventLogEntryType.Warning)
              UpdateProcess.StatusColor = Color.Red
            Else
              UpdateProcess.Status = My.Resources.sFirmwareUpdateFinalizing
              LogEvent(String.Format("Update {0}, {2}-id{3}, finished: {1}", uptmp.Instrument.Description, My.Resources.sFwUpdateError, uptmp.Firmware.Description, uptmp.Firmware.FirmwareId), EventLogEntryType.Error)
              UpdateProcess.StatusColor = Color.Red
            End If
          End If
          With UpdateProcess.ProgressBar
            .Style = ProgressBarStyle.Continuous
            .Value = 100
          End With
          'Chiude la ProgressBar a 100% se il firmware precedente e diverso dal corrente
          If current_update_process < (UpdateProcesses.Count - 1) AndAlso
              UpdateProcesses.Item(current_update_process + 1).Instrument.Key <> UpdateProcess.Instrument.Key Then
            For i As Integer = current_update_process To 0 Step -1
              If UpdateProcesses.Item(i).Firmware.Instrument = UpdateProcess.Firmware.Instrument Then
                UpdateProcesses.Item(i).ProgressBar.Visible = False
              Else
                Exit For
              End If
            Next
          End If


          ' PA and VL panels that do not run SCADA reboot after flashing. The tick blocks in
          ' WaitingPanel with the 250 s default before moving on.
          If (uptmp.Instrument.Sigla = "PA" Or uptmp.Instrument.Sigla = "VL") _
            AndAlso Not uptmp.Instrument.RunsScada Then

            m_KilledScada = False
            ' Wait reboot
            WaitingPanel(uptmp, New InfoPannel(uptmp.Instrument.IdClient, uptmp.Instrument.MACAddressString), cVMSys)
          End If

        End If

        ' A pending user abort is honoured here, between entries, so the entry that just finished
        ' is never cut short.
        current_update_process += 1
        If AbortByUser_Pending Then
          m_Error = eUpdateError.AbortByUser
          StopUpdate()
          PrettyMessageBox(m_controlParent, My.Resources.sUpdateAborted & vbCrLf & vbCrLf & AbortCauseString, frmMain.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
          RestoreUIAfterUpdate(True)
          Exit Sub
        End If

        If current_update_process >= UpdateProcesses.Count Then
          m_InExecution = False
          StopUpdate()
          ' Aborted is passed as true only when the user cancelled in the killed-SCADA dialog,
          ' which makes RestoreUIAfterUpdate close the connection.
          RestoreUIAfterUpdate(m_Error = eUpdateError.AbortByUser)
        Else
          Dim updateprocessProgress As FirmwareUpdateProcess = UpdateProcesses(current_update_process)
          With updateprocessProgress
            ' TimeStarted feeds the 5-minute limit checked for instruments that run SCADA.
            .TimeStarted = DateTime.Now
            .StatusColor = SystemColors.ControlText
            .Status = "=>"
            frmMain.lblUpdatePhaseDescri.Text = String.Format("[{0}/{1}] Upload of {2} with '{3}' ({4}) in progress...",
                                                             current_update_process + 1, UpdateProcesses.Count, .Instrument.VisDescr, .Firmware.Description, .Firmware.FirmwareId)
            .ProgressBar.Style = ProgressBarStyle.Continuous

            ' Equal firmware is already on the service. Example: two instruments taking the same
            ' image upload and validate it only once.
            If LastUpdate IsNot Nothing AndAlso LastUpdate.Equals(.Firmware) Then
              LogEvent(String.Format("Uploading FW {0} not need", .Firmware.Version), EventLogEntryType.Information)
            Else
              ScadaObject.UpEmptyFile(512)
              LogEvent(String.Format("Uploading new FW to {0}", .Instrument.Description), EventLogEntryType.Information)
              scada.UploadFile(.Firmware, AddressOf UploadProgressChangedHandler)
              frmMain.lblUpdatePhaseDescri.Text = String.Format("[{0}/{1}] Firmware validation in progress...", current_update_process + 1, UpdateProcesses.Count)
              ' A failed validation ends the whole run with an Update error before anything is
              ' flashed.
              If Not scada.Validate() Then
                m_Error = eUpdateError.Update
                StopUpdate()
                PrettyMessageBox(m_controlParent, My.Resources.sErrorStartUploadSession, frmMain.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                RestoreUIAfterUpdate()
                Exit Sub
              End If
              If AbortByUser_Pending Then
                m_Error = eUpdateError.AbortByUser
                StopUpdate()
                PrettyMessageBox(m_controlParent, My.Resources.sUpdateAborted & vbCrLf & vbCrLf & AbortCauseString, frmMain.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                RestoreUIAfterUpdate(True)
                Exit Sub
              End If
              LastUpdate = .Firmware
            End If
            .ProgressBar.Style = ProgressBarStyle.Marquee
            .ProgressBar.Value = 0
            Application.DoEvents()
            .Status = "0%"
          End With
          Application.DoEvents()

          With UpdateProcesses(current_update_process)
            ' Client instruments: polling is stopped and the client selected, and the started,
            ' completed and killscada flags are reset to 0, so a killscada value of 1 left from
            ' earlier cannot trigger the kill handling. A reset command then puts the client into
            ' firmware-update mode, and a watcher is armed with a 60 s or 300 s reboot timeout.
            If .Instrument.IsClient Then
              'Stop Polling client if Already Request
              cVMSys.StopPolling(0, False)
              cVMSys.SelectClient(.Instrument.IdClient)
              scada.SetClientFlag("started", 0)
              scada.SetClientFlag("completed", 0)
              scada.SetClientFlag("killscada", 0)

              ' If the reset command fails, the UI is restored and the tick returns without
              ' starting the entry.
              If cVMSys.ClientData_Wr(.Instrument.IdClient, 1, pr_TYP.pr_xxx, 1, New Byte() {eReset.eFwUppdate}) <> eBck_Result.OK Then
                RestoreUIAfterUpdate()
                Exit Sub
              End If
              pollPanel = New ClassAliveIPAddress(g_TCP_IP__, m_ScadaSvcTcpPort, True, IIf(.Instrument.isIMX6, WAIT_REBOOT_IMX_TIMEOUT_SEC, WAIT_REBOOT_ARM_TIMEOUT_SEC))
            Else

              ' Bus devices are polled with their own enable mask during the update.
              cVMSys.StartPolling(.Instrument.EnableMask, False)

            End If

          End With

          ' True when this is the queue's last entry or the next entry is for another instrument.
          ' Example: with the queue A, A, B, index 0 gives false and index 1 gives true.
          Dim lastofkind As Boolean = (current_update_process = UpdateProcesses.Count - 1) OrElse (UpdateProcesses.Item(current_update_process + 1).Instrument.Key <> UpdateProcesses.Item(current_update_process).Instrument.Key)
          ' Finds the first queued main firmware or main software entry for the same instrument,
          ' anywhere in the queue.
          Dim nextprocessAsFix = UpdateProcesses.Find(Function(x) ((x.Instrument.Key = UpdateProcesses(current_update_process).Instrument.Key) And (x.Firmware.FirmwareId = FirmwareIds.MainSoftware Or x.Firmware.FirmwareId = FirmwareIds.MainFirmware)))

          ' The fix step is requested only on the instrument's last entry, and only when its main
          ' image supports fixes.
          scada.UpdateSetFix(lastofkind AndAlso nextprocessAsFix IsNot Nothing AndAlso nextprocessAsFix.Firmware.FixSupported)
          ' Clients are addressed by client id and bus devices by their address; lastofkind tells
          ' the service whether more images for this target follow.
          scada.UpdateStart(IIf(UpdateProcesses(current_update_process).Instrument.IsClient, UpdateProcesses(current_update_process).Instrument.IdClient, UpdateProcesses(current_update_process).Instrument.Address), lastofkind)

          ' Started is read later by RestoreUIAfterUpdate to decide whether to wait, reconnect and
          ' rescan.
          UpdateProcesses(current_update_process).Started = isUpdateStarted(UpdateProcesses(current_update_process))
        End If


      ElseIf upstate = UploadState.Aborted Or upstate = UploadState.Idle Then
        'Scada aborted or not initialitated 
        m_Error = eUpdateError.Update
        frmMain.pbGlobalProgress.State = ProgressBarState.Error
        ' The abort has reached a final state, so the abort timeout is disarmed before the run is
        ' torn down here.
        tmr_abort.Enabled = False

        LogEvent(String.Format("{2} {0} - {1}", My.Resources.sUpdateAborted, AbortCauseString, uptmp.Instrument.Description), EventLogEntryType.Error)
        PrettyMessageBox(m_controlParent, My.Resources.sUpdateAborted & vbCrLf & vbCrLf & AbortCauseString, frmMain.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        With UpdateProcesses(current_update_process)
          .Status = My.Resources.sFwUpdateAborted
          .Successful = False
          .StatusColor = Color.Red
        End With
        StopUpdate()
        RestoreUIAfterUpdate()

      ElseIf upstate = UploadState.WaitingForBlockAck Then
        'Waiting for device to complete update
        Dim progress As Double = scada.GetUpdateProgressFraction()
        uptmp = UpdateProcesses(current_update_process)
        With uptmp
          .ProgressBar.Style = ProgressBarStyle.Continuous
          .ProgressBar.Value = CInt(progress * 100)
          .Status = .ProgressBar.Value & "%"
          ' Without fix support there is no later validation step, so a complete transfer already
          ' counts as success.
          If .Firmware.FixSupported = False And progress >= 1 Then 'Il processo sul tpannello e già terminato
            .Successful = True
          End If
          frmMain.pbGlobalProgress.Value = Math.Min(CInt(current_update_process * 100 / UpdateProcesses.Count + progress * 100 / UpdateProcesses.Count), 100)
          If UpdateProcesses(current_update_process).Instrument.IsClient Then
            ' Clients report text messages, while bus devices show byte counts and the last
            ' address written.
            frmMain.lblUpdatePhaseDescri.Text = String.Format(My.Resources.sUploadByteClient, current_update_process + 1, UpdateProcesses.Count, uptmp.Instrument.VisDescr, CombineClientMessages(scada.GetClientMessages()))
          Else
            frmMain.lblUpdatePhaseDescri.Text = String.Format(My.Resources.sUploadBytesDevice, current_update_process + 1, UpdateProcesses.Count, uptmp.Instrument.VisDescr, scada.GetCurrentByte(), scada.GetTotalBytes(), scada.GetUpdateLastAddress())
          End If
        End With
      ElseIf upstate = UploadState.WaitingForFixReply Then
        uptmp = UpdateProcesses(current_update_process)
        With uptmp
          .ProgressBar.Style = ProgressBarStyle.Marquee
          frmMain.lblUpdatePhaseDescri.Text = String.Format("[{0}/{1}] {2}", current_update_process + 1, UpdateProcesses.Count, My.Resources.sAwaitingFwSelfValidation)
        End With
      Else
        ' Not Device update phase types. An update that has finished since the state was read is
        ' not stopped here: the next tick reads Finished and records it.
        If Not scada.IsUpdateInProgress AndAlso scada.GetUpdateState() <> UploadState.Finished Then
          StopUpdate()
          RestoreUIAfterUpdate()
        Else
          ' States that are still running: a full progress fraction marks success. The label shows
          ' "waiting for end" for WaitingForEndAck and WaitingForQueryReply, and "starting up" for
          ' the rest.
          uptmp = UpdateProcesses(current_update_process)
          uptmp.ProgressBar.Style = ProgressBarStyle.Marquee
          If scada.GetUpdateProgressFraction() < 1 Then
            uptmp.Status = CInt(scada.GetUpdateProgressFraction() * 100) & "%"
          Else
            uptmp.Successful = True
          End If
          frmMain.lblUpdatePhaseDescri.Text = String.Format("[{0}/{1}] {2}", current_update_process + 1, UpdateProcesses.Count, IIf(upstate = UploadState.WaitingForEndAck Or upstate = UploadState.WaitingForQueryReply, My.Resources.sWaitingUpdateEnd, My.Resources.sScadaStartingUp))
        End If
      End If
    Catch ex As Exception
      ' Ticking stops first, then a service abort is tried on a best-effort basis. The message
      ' depends on whether the error came from the network.
      StopUpdate()
      Try
        ScadaObject.UpdateAbort()
      Catch exAbort As Exception
        LogEvent(exAbort)
      End Try
      frmMain.pbGlobalProgress.Value = 100
      frmMain.pbGlobalProgress.State = ProgressBarState.Error
      If TypeOf (ex) Is System.Net.WebException Then
        m_Error = eUpdateError.Network
        PrettyMessageBox(m_controlParent, My.Resources.sNetworkCommunicationError, frmMain.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
      Else
        m_Error = eUpdateError.Scada
        PrettyMessageBox(m_controlParent, My.Resources.sUpdateAbortedInternalError, frmMain.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
      End If
      LogEvent(ex)
      RestoreUIAfterUpdate()
    Finally
      ' Early Exit Sub calls inside the Try still pass through here. The disconnect exit before
      ' the Try does not, but StartUpdate clears the flag for the next run.
      m_InExecution = False
    End Try
  End Sub

  ''' <summary>
  ''' Shrinks the list to sit 4 px above the info panel, shows the global bar at 0 and clears the
  ''' status text of checked rows before any bar is placed.
  ''' </summary>
  Private Sub PrepareUIForUpdate()
    frmMain.picWarning.Image = GetResourceRecaled(eHMI_Img.Srv_Fw_Up, frmMain.picWarning.Size, frmMain.picWarning.BackColor)
    frmMain.lstStrums.Height = frmMain.pnlInfoFW.Top - frmMain.lstStrums.Top - 4
    frmMain.lstStrums.Cursor = Cursors.WaitCursor
    frmMain.pnlInfoFW.Visible = True
    frmMain.lblUpdatePhaseDescri.Text = ""
    frmMain.tmrBlinkText.Enabled = True
    frmMain.pbGlobalProgress.Visible = True
    frmMain.pbGlobalProgress.Style = ProgressBarStyle.Continuous
    frmMain.pbGlobalProgress.State = ProgressBarState.Normal
    frmMain.pbGlobalProgress.Value = 0
    frmMain.pbGlobalProgress.ShowInTaskbar = True
    frmMain.pbGlobalProgress.BringToFront()

    For Each item As ListViewItem In frmMain.lstStrums.Items
      If item.Checked Then
        item.SubItems(4).ForeColor = SystemColors.ControlText
        item.SubItems(4).Text = ""
      End If
    Next

    frmMain.cmdF2.Enabled = True
  End Sub

  ''' <summary>
  ''' Ends a run. An abort or a network error only closes the connection. Otherwise it stops
  ''' polling. After a clean or Update-error run with started entries, it reconnects (3 tries),
  ''' waits, resumes polling and waits for EEPROM completion. It then re-enters backup, shows a
  ''' summary and, unless SCADA failed, rescans or reloads versions. It always finishes with
  ''' StopUpdate and re-enables the list.
  ''' </summary>
  Private Sub RestoreUIAfterUpdate(Optional ByVal Aborted As Boolean = False)
    'Scada started automatically after reboot of VM
    frmMain.lblUpdatePhaseDescri.Text = My.Resources.sFinalizingUpdateProcess
    frmMain.pbGlobalProgress.Style = ProgressBarStyle.Marquee
    MasterEnableButton.ButtonsEnabled = False
    CleanProgressBars()
    If Aborted OrElse m_Error = eUpdateError.Network Then
      frmMain.ConnectionClose()
    Else

      cVMSys.StopPolling()

      If m_Error = eUpdateError.None OrElse m_Error = eUpdateError.Update Then
        If Not cVMSys.IsConnected Then
          cVMSys.CloseConnection(False)
          Dim Retry = 3
          While (cVMSys.IsConnected = False And Retry > 0)
            cVMSys.OpenConnection(g_TCP_IP__, g_CmdPort_, True)
            Retry -= 1
          End While
        End If

        If UpdateProcesses.Exists(Function(x) x.Started) Then
          ' The wait is 7 s, or 12 s when the last entry is RackVM.
          Dim TimeOut As Integer = 7 + IIf(UpdateProcesses.Count > 0 AndAlso UpdateProcesses(UpdateProcesses.Count - 1).Firmware.FirmwareId = FirmwareIds.RackVM, 5, 0)
          Sleep(TimeOut * 1000)

          Try
            'Se scada non è raggiungibile l'eccezione è gestita da TRY
            UpdateProcesses.ForEach(Sub(a) If Not (a.Instrument.IsClient) And a.Started Then cVMSys.StartPolling(a.Instrument.EnableMask, False))
            Dim timer As Integer
            If scada.GetUpdateState() <> ScadaSvc.UploadState.Aborted Then
              ' Loops while any successful MainSoftware entry still lacks EEPROMUpdateComplete,
              ' for timer values 0 to 5, that is at most about 6 s.
              While Not UpdateProcesses.TrueForAll(Function(x) Not (x.Successful AndAlso x.Firmware.FirmwareId = FirmwareIds.MainSoftware) OrElse x.Instrument.EEPROMUpdateComplete) AndAlso timer <= 5
                Sleep(1000)
                timer += 1
              End While
            End If
          Catch ex As Exception
            LogEvent(ex)
          End Try
        End If
      End If

      cVMSys.Bck_Enter()

      frmMain.pbGlobalProgress.Value = 0
      frmMain.pbGlobalProgress.Style = ProgressBarStyle.Continuous
      frmMain.pbGlobalProgress.ShowInTaskbar = False
      frmMain.pbGlobalProgress.Visible = False
      frmMain.lblUpdatePhaseDescri.Text = My.Resources.sUpdateCompleted


      ' A summary box appears only when at least one entry succeeded: full success or a partial
      ' warning. If none succeeded, no summary is shown.
      If UpdateProcesses.Count > 0 AndAlso UpdateProcesses.Exists(Function(x) x.Successful = True) Then
        If UpdateProcesses.TrueForAll(Function(x) x.Successful = True) Then
          PrettyMessageBox(m_controlParent, My.Resources.sUpdateCompletedSuccessfully, frmMain.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
          PrettyMessageBox(m_controlParent, My.Resources.sUpdateCompletedFailed, frmMain.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
        LogEvent(String.Format("Update Successfully: {0}/{1}", UpdateProcesses.FindAll(Function(x) x.Successful = True).Count, UpdateProcesses.Count), EventLogEntryType.Information)
      End If
      frmMain.MessageBarUpdate()
      frmMain.SetCommandsForOp(frmMain.eBck_Action.eBck_Idle)
      AbortByUser_Pending = False


      If m_Error <> eUpdateError.Scada Then
        If UpdateProcesses.Exists(Function(x) x.Started) Then
          If cVMSys.IsConnected AndAlso UpdateProcesses.TrueForAll(Function(x) x.Successful = True) Then

            frmMain.SetCommandsForOp(frmMain.eBck_Action.eBck_Scan)
            Dim nTimesReconnect As Integer = 0
            ' Up to 21 scans (counts 0 through 20), stopping once connected. The flag tells the
            ' scan that a PA or VL panel without SCADA was updated.
            Do
              If Not cVMSys.IsInBackup Then
                cVMSys.Bck_Enter()
              End If
              frmMain.ConnectionScan(UpdateProcesses.Exists(Function(x) (x.Instrument.Type = InstrType.PA Or x.Instrument.Type = InstrType.VL) And Not (x.Instrument.RunsScada)))
              nTimesReconnect += 1
            Loop While (Not cVMSys.IsConnected And nTimesReconnect <= 20)

            If Not cVMSys.IsConnected Then
              PrettyMessageBox(m_controlParent, My.Resources.sUnableToReconnectToHost, frmMain.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
          ElseIf cVMSys.IsConnected Then
            Dim Nodo_Reboot As Boolean = False
            Dim nstrmupdate As Integer = 0
            For Each up As FirmwareUpdateProcess In UpdateProcesses
              If up.Successful Then
                If Not up.Instrument.Connected Then up.Instrument.Connect()
                frmMain.DeviceReloadVersion(up.Instrument.Key)
              End If
            Next
            'TopSide Abortito da utente, probabilmente sono stati aggiornate solo alcune periferiche
            If Nodo_Reboot Then
              Sleep(My.Settings.REBOOTWAIT)
            End If
            If ScadaObject.GetUpdateAbortionCause() <> AbortCause.fwupdAbortCauseNone AndAlso
            nstrmupdate > 0 Then
              PrettyMessageBox(m_controlParent, My.Resources.sPowerDownRack, My.Resources.sTooltipFWUpgrade, MessageBoxButtons.OK, MessageBoxIcon.Stop)
            End If
            frmMain.SetCommandsForOp(frmMain.eBck_Action.eBck_Idle)

          End If

          frmMain.UpdateCommandsBar()
          frmMain.SetCommandsForOp(frmMain.eBck_Action.eBck_Idle)
          frmMain.MessageBarUpdate()
        End If
      End If

      ' The empty upload is skipped when a started entry was an instrument that runs SCADA; any
      ' error is only logged.
      If Not UpdateProcesses.Exists(Function(up) up.Instrument.RunsScada And up.Started) Then ' only if SCADA is not being updated
        Try
          ScadaObject.UpEmptyFile(512)
        Catch ex As Exception
          LogEvent(ex)
        End Try
      End If
    End If

    StopUpdate()
    frmMain.UpdateCommandsBar()
    frmMain.SetCommandsForOp(frmMain.eBck_Action.eBck_Idle)
    frmMain.MessageBarUpdate()
    frmMain.lstStrums.Enabled = True
  End Sub


  ''' <summary>
  ''' Removes every tracked bar from the list's controls and forgets them, so the next run starts
  ''' with none.
  ''' </summary>
  Private Sub CleanProgressBars()
    For Each pBar In progressbars
      frmMain.lstStrums.Controls.Remove(pBar)
    Next
    progressbars.Clear()
  End Sub

  'If IMX6 transfer only one file
  Friend ReadOnly Property DoPreValidationOnly As Boolean
    Get
      'ENABLED IF CONNECTION SCADA FROM VM (eth0)
      ' Return False ON UPDATE RSxxx --> SEND BOTH BOOT AND APP FILES 
      Return Not ((g_ConnMode = eConnMode.eConn_485 Or g_ConnMode = eConnMode.eConn_Loc) And My.Settings.SendFullFirmwareWhenScadaIsLocal)
    End Get
  End Property


  ''' <summary>
  ''' Runs the parse on a named worker thread and joins it in 100 ms slices while pumping messages.
  ''' The UI stays responsive, but the caller still waits for the parse to end.
  ''' </summary>
  Private Sub PopulateAvailableFirmwaresNonBlock(FileName As String)
    Dim workerThread As New System.Threading.Thread(AddressOf PopulateAvailableFirmwaresBackgroundWorker)
    System.Windows.Forms.Application.DoEvents()
    workerThread.Name = "PopulateAvailableFirmwaresBackgroundWorker"
    workerThread.Start(FileName)
    Do While Not workerThread.Join(100)
      Application.DoEvents()
    Loop
  End Sub
  Private Sub PopulateAvailableFirmwaresBackgroundWorker(Param As Object)
    PopulateAvailableFirmwares(CType(Param, String))
  End Sub
  ''' <summary>
  ''' Resolves the base (empty means the current directory) to a full path ending in exactly one
  ''' separator, and resolves the entry against it. The separator keeps "C:\tmp2\x" from matching
  ''' base "C:\tmp". Example: entry "..\x.bspkg" resolves outside the base and returns False.
  ''' </summary>
  Private Function IsEntryInsideFolder(ByVal BaseFolder As String, ByVal EntryName As String) As Boolean
    Dim baseDir As String = If(String.IsNullOrEmpty(BaseFolder), ".", BaseFolder)
    Dim basePath As String = System.IO.Path.GetFullPath(baseDir).TrimEnd(System.IO.Path.DirectorySeparatorChar, System.IO.Path.AltDirectorySeparatorChar) & System.IO.Path.DirectorySeparatorChar
    Dim targetPath As String = System.IO.Path.GetFullPath(System.IO.Path.Combine(baseDir, EntryName))
    Return targetPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase)
  End Function
  ''' <summary>
  ''' Clears both lists and the temp folder. A compressed archive for the current system type is
  ''' unpacked first, and FileName moves to the inner package. A single update file is then read
  ''' whole, and a package is read entry by entry. Anything else, or any error, clears the lists and
  ''' shows a message. The lists are sorted at the end.
  ''' </summary>
  Public Sub PopulateAvailableFirmwares(FileName As String)
    AvailableFirmwares.Clear()
    HideForUserFirmwares.Clear()
    BsPkgSelected = FileName
    scada.Url = GetScadaServiceAddress()
    Dim ex As Exception
    If System.IO.Directory.Exists(TempFolder) Then
      Try
        System.IO.Directory.Delete(TempFolder, True)
      Catch ex
        LogEvent(ex)
      End Try
    End If
    Try
      Dim isarchive As Boolean = False
      Select Case cVMSys.SystemType
        Case eSystemType.VM15
          ' VM15 accepts only the VM15 archive extension, VM25 and unknown types accept the two
          ' VM25-style ones, and every other type treats the file as not compressed.
          isarchive = (System.IO.Path.GetExtension(FileName).ToLower = BS15_COMPRESSED_EXT.ToLower)

        Case eSystemType.VM25, eSystemType.UnKnown
          isarchive = (System.IO.Path.GetExtension(FileName).ToLower = BS_COMPRESSED_EXT.ToLower Or System.IO.Path.GetExtension(FileName).ToLower = BS25_COMPRESSED_EXT.ToLower)
        Case Else
          isarchive = False
      End Select
      If isarchive AndAlso ZipFile.IsZipFile(FileName) Then
        ' We need to extract package first
        Using zip As ZipFile = New ZipFile(FileName)
          For Each entry_inzip As ZipEntry In zip
            If System.IO.Path.GetExtension(entry_inzip.FileName()).ToLower() = BS_PACKEGE_EXT Then
              If Not IsEntryInsideFolder(TempFolder, entry_inzip.FileName()) Then
                LogEvent(String.Format("Package entry {0} skipped: path outside extraction folder", entry_inzip.FileName()), EventLogEntryType.Warning)
                Continue For
              End If

              Try
                entry_inzip.Extract(TempFolder, ExtractExistingFileAction.OverwriteSilently)
                ' If the archive holds several packages, FileName ends on the last one extracted.
                FileName = IO.Path.Combine(TempFolder, entry_inzip.FileName())
              Catch ex
                LogEvent(ex)
                PrettyMessageBox(String.Format(My.Resources.sErrorExtract, TempFolder, FileName), "Extracing File", MessageBoxButtons.OK, MessageBoxIcon.Error)
                ' Returns without sorting; the lists stay as cleared at the start.
                Return
              End Try
            End If
          Next
        End Using
      End If
      If System.IO.Path.GetExtension(FileName).ToLower = BS_UPDATE_EXT Then
        Dim fw As New Firmware
        fw.FileName = FileName
        fw.Bitstream = IO.File.ReadAllBytes(FileName)
        ' PopulateFields decides whether the bytes form a valid firmware; invalid files are
        ' reported and skipped.
        If fw.PopulateFields Then
          AvailableFirmwares.Add(fw)
        Else
          PrettyMessageBox(String.Format(My.Resources.sErrorValidation, FileName, ""), My.Resources.sFirmwareUpdate, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
      ElseIf System.IO.Path.GetExtension(FileName).ToLower = BS_PACKEGE_EXT Then

        BsPkgSelected = FileName
        Using zip As ZipFile = New ZipFile(FileName)
          For Each entry_inzip As ZipEntry In zip
            ' Unlike the other checks, this extension match is case-sensitive, so only a lowercase
            ' entry extension is taken.
            If System.IO.Path.GetExtension(entry_inzip.FileName) = BS_UPDATE_EXT Then
              Dim fw As New Firmware
              Dim BitstreamMem As New System.IO.MemoryStream
              ' The disk copy goes to TempFolder\<package file name>D, which is also the base for
              ' the path check.
              Dim entryFolder As String = TempFolder + System.IO.Path.DirectorySeparatorChar + System.IO.Path.GetFileName(FileName) + "D"
              If Not IsEntryInsideFolder(entryFolder, entry_inzip.FileName) Then
                LogEvent(String.Format("Package entry {0} skipped: path outside extraction folder", entry_inzip.FileName), EventLogEntryType.Warning)
                Continue For
              End If

              ' Each entry is extracted twice: into memory for the Bitstream and to disk under
              ' entryFolder.
              entry_inzip.Extract(BitstreamMem)

              entry_inzip.Extract(entryFolder, ExtractExistingFileAction.OverwriteSilently)
              fw.FileName = entry_inzip.FileName
              fw.Bitstream = BitstreamMem.ToArray
              ' An exception while reading the fields is reported as a connection problem with the
              ' current host. It empties both lists and stops reading further entries.
              Try
                If fw.PopulateFields Then
                  AvailableFirmwares.Add(fw)
                Else
                  PrettyMessageBox(String.Format(My.Resources.sErrorValidation, entry_inzip.FileName, FileName), My.Resources.sFirmwareUpdate, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
              Catch ex
                PrettyMessageBox(String.Format(My.Resources.sErrorScadaConnection, g_TCP_IP__), My.Resources.sFirmwareUpdate, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                AvailableFirmwares.Clear()
                HideForUserFirmwares.Clear()
                LogEvent(ex)
                Exit For
              End Try
            End If
          Next
        End Using
      Else
        ' Other scenarios - files not applicable
        Throw New Exception("Firmware Packege not valid.")
      End If
    Catch ex
      ' A wrapped WebException gets its own message; every other error gets the generic
      ' open-package warning.
      If TypeOf ex.InnerException Is System.Net.WebException Then
        PrettyMessageBox(My.Resources.sErrorWebPermission, My.Resources.sFirmwareUpdate, MessageBoxButtons.OK, MessageBoxIcon.Error)
      Else
        PrettyMessageBox(String.Format(My.Resources.sErrorOpenPackage, vbNewLine), My.Resources.sFirmwareUpdate, MessageBoxButtons.OK, MessageBoxIcon.Warning)
      End If
      LogEvent(ex)
      If ex.InnerException IsNot Nothing Then
        LogEvent(ex.InnerException)
      End If
      AvailableFirmwares.Clear()
      HideForUserFirmwares.Clear()
    End Try
    AvailableFirmwares.Sort()
  End Sub

  ''' <summary>
  ''' Fires once the abort timeout passes without the Aborted or Idle state disarming it, and forces
  ''' the run to end.
  ''' </summary>
  Private Sub tmr_abort_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmr_abort.Tick
    tmr_update_statemachine.Enabled = False
    tmr_abort.Enabled = False
    StopUpdate()
    RestoreUIAfterUpdate()
    tmr_abort.Dispose()
  End Sub

  ''' <summary>
  ''' Switches the global host address and rebuilds the service URL, so every later service call
  ''' goes to the panel's new address.
  ''' </summary>
  Private Sub pollPanel_OnChangeIp(ByVal sender As Object, ByVal old_Address As String, ByVal new_address As String, ByVal port As Integer) Handles pollPanel.OnChangeIp
    LogEvent(String.Format("IP {0} changed, new IP: {1}, old IP: {2}", UpdateProcesses(current_update_process).Instrument.Description, new_address, old_Address), EventLogEntryType.Warning)
    g_TCP_IP__ = new_address
    ' Update parameters
    InitScadaSoap()
  End Sub

  ''' <summary>
  ''' Drives the killed-SCADA dialog from the watcher's states. TimeOut enables OK, and Connected
  ''' disables it again. Lost resets the watcher and records the loss. Alive after a recorded loss
  ''' presses OK by itself, which makes ShowScadaKilledMessage go on to WaitingPanel, and stops the
  ''' watcher.
  ''' </summary>
  Public Sub pollPanel_ChangeState(ByVal sender As Object, ByVal state As ClassAliveIPAddress.eStatusConnection) Handles pollPanel.OnChangeState
    ' A Static local keeps its value across calls and across runs.
    Static Lostconnection As Boolean = False
    If current_update_process >= 0 Then
      Dim processUP As FirmwareUpdateProcess = UpdateProcesses(current_update_process)
      Dim cliAIP As ClassAliveIPAddress = sender
      If state = ClassAliveIPAddress.eStatusConnection.Connected Then
        LogEvent(String.Format("Device {0}, Status: {1}", UpdateProcesses(current_update_process).Instrument.Description, state.ToString), EventLogEntryType.Information)
      Else
        LogEvent(String.Format("Device {0}, Status: {1}", UpdateProcesses(current_update_process).Instrument.Description, state.ToString), EventLogEntryType.Warning)
      End If
      Select Case state
        Case ClassAliveIPAddress.eStatusConnection.TimeOut
          LogEvent(String.Format("Timeout waiting Pannel {0} [{1}] update", cliAIP.IPAddress, cliAIP.MacAddress), EventLogEntryType.Warning)
          If killedscadamsgbox IsNot Nothing Then
            killedscadamsgbox.FirstButtonEnabled = True
          End If
        Case ClassAliveIPAddress.eStatusConnection.Alive
          If Lostconnection Then
            If killedscadamsgbox IsNot Nothing Then
              killedscadamsgbox.PressButton(MessageBoxShownEventArgs.eChooseButtons.first)
              killedscadamsgbox.FirstButtonEnabled = True
            End If
            cliAIP.Stop()
          End If
        Case ClassAliveIPAddress.eStatusConnection.Lost
          cliAIP.Reset()
          Lostconnection = True
        Case ClassAliveIPAddress.eStatusConnection.Connected
          If killedscadamsgbox IsNot Nothing Then
            killedscadamsgbox.FirstButtonEnabled = False
          End If
      End Select
    End If
  End Sub
  ''' <summary>
  ''' Drops messages starting with "[DEBUG]" and logs the rest. The last non-empty batch is kept, so
  ''' the label keeps its latest text when a poll brings nothing new. Returns "--" until any message
  ''' has arrived.
  ''' </summary>
  Private Function CombineClientMessages(ByVal cm As ClientMessage()) As String
    If cm IsNot Nothing Then
      Dim messages As ClientMessage() = Array.FindAll(
                                  cm,
                                  Function(x) Not x.message.StartsWith("[DEBUG]"))
      If messages.Length > 0 Then
        lastMessages = messages
        For Each m As ClientMessage In messages
          LogEvent(String.Format("UpdateClient: {0} (timestamp={1})", m.message, m.timestamp), EventLogEntryType.Information)
        Next
      End If

    End If
    If lastMessages Is Nothing OrElse lastMessages.Length = 0 Then
      Return "--"
    End If
    Return FormatClientMessage(lastMessages(lastMessages.Length - 1).message)
  End Function
  ''' <summary>
  ''' Strips a leading bracketed tag and its space, then lowercases the first letter unless the
  ''' remainder is all uppercase. Example: "[CLI] Writing flash" becomes "writing flash". The greedy
  ''' pattern removes everything up to the last "] " in the text.
  ''' </summary>
  Private Function FormatClientMessage(ByVal msg As String) As String
    Dim tmp As String = System.Text.RegularExpressions.Regex.Replace(msg, "^\[.*\] ", "")
    If msg <> "" And tmp <> tmp.ToUpper Then
      tmp = tmp.Substring(0, 1).ToLower + tmp.Substring(1)
    End If
    Return tmp
  End Function
  ''' <summary>
  ''' Module-wide, so messages from an earlier entry or run can still be shown until a new batch
  ''' arrives.
  ''' </summary>
  Private lastMessages As ClientMessage()
End Module
