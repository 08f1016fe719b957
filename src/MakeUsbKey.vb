''' <summary>
''' Prepares a removable drive for a firmware update. Create calls, by reflection, the public
''' two-letter method named after the instrument. That method writes the instrument's files to the
''' drive root and returns the instruction text to show. SupportedInstruments lists those same
''' methods, so adding one makes it both listed and callable. GenerateUSBTree instead builds a
''' folder tree under the constructor's root folder and copies a package into it. Progress goes to
''' the form's bar when a form was given, and otherwise through ProgressWorker.
''' </summary>
Friend Class MakeUsbKey
    Protected F As frmUpdater
    Protected m_FileNameBsPkg As String = ""
    Private m_VMRoot_Folder As String

    Event ProgressWorker(Perc As Double)

    Public Property FileNameBsPkg() As String
        Get
            Return m_FileNameBsPkg
        End Get
        Set(ByVal value As String)
            m_FileNameBsPkg = value
        End Set
    End Property

    ''' <summary>
    ''' Returns every public method whose name is exactly two characters long, which are the names
    ''' Create accepts; here these are MN, PA and VL. A reflection failure shows an error box and
    ''' logs it, and the names gathered so far are still returned.
    ''' </summary>
    Public Shared ReadOnly Property SupportedInstruments As IList(Of String)
        Get
            Dim l As New List(Of String)
            Try
                For Each onemethod As Reflection.MemberInfo In GetType(MakeUsbKey).GetMembers
                    If (onemethod.MemberType = Reflection.MemberTypes.Method And onemethod.Name.Length = 2) Then l.Add(onemethod.Name)
                Next
            Catch ex As Exception
                PrettyMessageBox(My.Resources.Resources.sUsbKeyBuildingError, frmMain.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                LogEvent(ex.ToString(), EventLogEntryType.Error)
            End Try
            Return l
        End Get
    End Property

    Public Sub New(F As frmUpdater, RootFolder As String)
        Me.F = F
        m_VMRoot_Folder = RootFolder
    End Sub
    Private Sub OnProgressChanged(sender As Object, Percentage As Integer)
        ' Maps the extraction percentage into the 33–99 band that follows the 33 set before
        ' extraction, e.g. 50 gives 33 + 3300 \ 100 = 66. Without a form, nothing is reported
        ' here.
        If Not F Is Nothing Then F.pbProgress.Value = 33 + Percentage * 66 \ 100
        Application.DoEvents()
    End Sub

    Public Function Create(InstrumentName As String, drivename As String, selectedFirmware As Firmware) As String
        ' create the file on the selected disk according to instrument type
        LogEvent(String.Format("Copy Fw {0} {3} v{2} to {1}", selectedFirmware.Description, drivename, selectedFirmware.Version, selectedFirmware.Instrument), EventLogEntryType.Information)
        ' An unknown instrument name makes InvokeMember throw, and exceptions from the called
        ' method arrive wrapped by reflection.
        Return CStr(GetType(MakeUsbKey).InvokeMember(InstrumentName, Reflection.BindingFlags.InvokeMethod, Nothing, Me, New Object() {drivename, selectedFirmware}))
    End Function


    Function MN(drivename As String, selectedFirmware As Firmware) As String
        ' remove the flag file (this avoids double copying of the package if a reboot occurs by chance before this flag is recreated)
        IO.File.Delete(drivename + "\DONE.INF")

        ' create BOOT.INF
        Dim bootInf As String = My.Resources.ResourceManager.GetString("BootInf_" & selectedFirmware.Key)
        Dim sFnome As String = selectedFirmware.Key + ".bin"
        ' A missing template throws before any new file is written; only DONE.INF has been removed
        ' by then.
        If bootInf Is Nothing Then Throw New Exception(My.Resources.sNoBootIniFound)
        Using sw As New IO.StreamWriter(drivename + "\" + UBOOT_INFFILE)
            ' {file} becomes KEY.bin, the name of the binary written below, so the two stay in
            ' step.
            sw.Write(bootInf.Replace("{file}", sFnome))
        End Using

        ' create MULTI.INF (so descr on boot screen vc is "firmware update", else it is "SI Update" that might confuse the final user)
        If My.Settings.WriteMultiInf Then IO.File.WriteAllBytes(drivename + "\" + UBOOT_MULTIINF, New Byte() {})

        If Not F Is Nothing Then F.pbProgress.Value = 33 Else RaiseEvent ProgressWorker(33)

        ' extract the whole firmware into a file
        Using fs As New IO.FileStream(drivename + "\" + sFnome, IO.FileMode.Create)
            ' Streams the whole firmware into that file; FileMode.Create truncates any older copy.
            selectedFirmware.ExtractFlatBinary(fs, AddressOf OnProgressChanged, 0)
            RaiseEvent ProgressWorker(100)
        End Using

        Return My.Resources.sMultinetFwUpdateInstructions
    End Function


    Function PA(drivename As String, selectedFirmware As Firmware) As String
        ' usb_files.txt inside the firmware lists section names, one per line, and each is copied
        ' to a file of the same name on the drive root.
        Dim s As String = System.Text.Encoding.ASCII.GetString(selectedFirmware.ExtractSection("usb_files.txt", True))
        ' Dropping CR first lets CRLF and LF lists split alike. A trailing newline leaves an empty
        ' entry, which is skipped below but still counted in ls.Length.
        Dim ls() As String = s.Replace(vbCr, "").Split(vbLf)
        If Not F Is Nothing Then F.pbProgress.Value = 5 else RaiseEvent ProgressWorker(5)
        For i As Integer = 0 To ls.Length - 1
            If ls(i) <> "" Then IO.File.WriteAllBytes(drivename & "\" & ls(i), selectedFirmware.ExtractSection(ls(i), False))
            ' Clearing the form's m_USBKeyCreation stops the copy after the current file; files
            ' already written stay on the drive.
            If Not F Is Nothing AndAlso Not F.m_USBKeyCreation Then Return My.Resources.sActionAbortedUser
            ' Progress climbs from 5 to 100 in one step per line, e.g. with 4 lines the first
            ' gives 5 + 95 \ 4 = 28 and the last 5 + 380 \ 4 = 100.
            If Not F Is Nothing Then F.pbProgress.Value = 5 + (i + 1) * 95 \ ls.Length else RaiseEvent ProgressWorker(5 + (i + 1) * 95 \ ls.Length)
            Application.DoEvents()
        Next
        Return My.Resources.sPanelFwUpdateInstructions
    End Function


    Function VL(drivename As String, selectedFirmware As Firmware) As String
        ' Uses the same list-driven copy, abort check and progress as PA; only the returned
        ' instructions differ.
        Dim s As String = System.Text.Encoding.ASCII.GetString(selectedFirmware.ExtractSection("usb_files.txt", True))
        Dim ls() As String = s.Replace(vbCr, "").Split(vbLf)
        If Not F Is Nothing Then F.pbProgress.Value = 5 else RaiseEvent ProgressWorker(5)
        For i As Integer = 0 To ls.Length - 1
            If ls(i) <> "" Then IO.File.WriteAllBytes(drivename & "\" & ls(i), selectedFirmware.ExtractSection(ls(i), False))
            If Not F Is Nothing AndAlso Not F.m_USBKeyCreation Then Return My.Resources.sActionAbortedUser
            If Not F Is Nothing Then F.pbProgress.Value = 5 + (i + 1) * 95 \ ls.Length Else RaiseEvent ProgressWorker(5 + (i + 1) * 95 \ ls.Length)
            Application.DoEvents()
        Next
        Return My.Resources.sVMLinkFwUpdateInstructions
    End Function

    ''' <summary>
    ''' Creates the root folder and its backup, log and update subfolders, then copies the package
    ''' into the update folder, overwriting any copy there. Paths are plain concatenations, so each
    ''' part must carry its own separators. Returns True only on full success; otherwise it logs the
    ''' exception and sets ErrorDescription to "Err: " plus its message.
    ''' </summary>
    Public Function GenerateUSBTree(DriveName As String, FileNameBsPkg As String, ByRef ErrorDescription As String) As Boolean

        GenerateUSBTree = False
        RaiseEvent ProgressWorker(1)
        Try
            LogEvent(String.Format("Creating folder {0} and sub folders", m_VMRoot_Folder),
                       EventLogEntryType.Information)
            If System.IO.Directory.Exists(DriveName & m_VMRoot_Folder) = False Then
                System.IO.Directory.CreateDirectory(DriveName & m_VMRoot_Folder)
            End If
            RaiseEvent ProgressWorker(20)

            If System.IO.Directory.Exists(DriveName & m_VMRoot_Folder & My.Settings.FOLDER_VM25_BCK) = False Then
                System.IO.Directory.CreateDirectory(DriveName & m_VMRoot_Folder & My.Settings.FOLDER_VM25_BCK)
            End If
            RaiseEvent ProgressWorker(40)

            If System.IO.Directory.Exists(DriveName & m_VMRoot_Folder & My.Settings.FOLDER_VM25_LOG) = False Then
                System.IO.Directory.CreateDirectory(DriveName & m_VMRoot_Folder & My.Settings.FOLDER_VM25_LOG)
            End If
            RaiseEvent ProgressWorker(80)

            If System.IO.Directory.Exists(DriveName & m_VMRoot_Folder & My.Settings.FOLDER_VM25_UPD) = False Then
                System.IO.Directory.CreateDirectory(DriveName & m_VMRoot_Folder & My.Settings.FOLDER_VM25_UPD)
            End If
            RaiseEvent ProgressWorker(90)

            ' Uses the parameter, not the FileNameBsPkg property, and an empty name is treated as
            ' an error.
            If FileNameBsPkg <> "" Then
                LogEvent(String.Format("Copy Package {0} to {1}{2}{3}",
                        FileNameBsPkg, DriveName, m_VMRoot_Folder, My.Settings.FOLDER_VM25_UPD),
                        EventLogEntryType.Information)
                System.IO.File.Copy(FileNameBsPkg, DriveName & m_VMRoot_Folder & My.Settings.FOLDER_VM25_UPD & IO.Path.DirectorySeparatorChar & (IO.Path.GetFileName(FileNameBsPkg)), True)
            Else
                Throw New System.Exception(My.Resources.sUsbKeyFileFoundError)
            End If
            GenerateUSBTree = True
            ErrorDescription = ""
        Catch ex As System.Exception
            LogEvent(ex, "")
            ErrorDescription = String.Format("Err: {0}", ex.Message)
        Finally
            ' Runs on both success and failure, so listeners always reach 100.
            RaiseEvent ProgressWorker(100)
        End Try
    End Function

End Class
