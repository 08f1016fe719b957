' Opens an instrument backup chosen by the user and shows the contents of the instruments selected
' in frmViewer. cVMSys.SystemType follows the file's extension while cDevsStrums reads the header,
' and is restored afterwards. PC entries hold a gzip-compressed XML payload that is unpacked to a
' file. Other entries hold a memory image that is copied to unmanaged memory, named by DllBckup
' and analysed by dllAnalisiFile into a text report. Reports are opened with ShellOpen, and
' failures appear in message boxes.
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.IO.Compression
Imports System.Runtime.CompilerServices
Imports System.Text

Module modViewer

    ''' <summary>
    ''' Both analysis entry points take the strings as VB-style by-reference buffers and the image
    ''' as a pointer plus length. Viewer calls AnalisiFile only when AnalisiFileNoOpen throws.
    ''' </summary>
    Declare Auto Function AnalisiFile Lib "dllAnalisiFile.dll" ( _
        <MarshalAs(UnmanagedType.VBByRefStr)> ByRef PathH As String, _
        <MarshalAs(UnmanagedType.VBByRefStr)> ByRef FileH As String, _
        <MarshalAs(UnmanagedType.VBByRefStr)> ByRef eeFileName As String, _
        ByVal eedata As IntPtr, _
        ByRef eeDataSize As Integer) As Integer

    Declare Auto Function AnalisiFileNoOpen Lib "dllAnalisiFile.dll" ( _
        <MarshalAs(UnmanagedType.VBByRefStr)> ByRef PathH As String, _
        <MarshalAs(UnmanagedType.VBByRefStr)> ByRef FileH As String, _
        <MarshalAs(UnmanagedType.VBByRefStr)> ByRef eeFileName As String, _
        ByVal eedata As IntPtr, _
        ByRef eeDataSize As Integer) As Integer

    ''' <summary>
    ''' Fills the two builders with the names passed to the analysis DLL; Viewer treats a return of
    ''' 0 as success.
    ''' </summary>
    Declare Auto Function BckGetEEName Lib "DllBckup.dll" ( _
        ByVal DevType As UInt16, _
        <MarshalAs(UnmanagedType.Struct)> ByRef pHd As stc_dll_hd, _
        ByVal FileH As StringBuilder, _
        ByVal PathH As StringBuilder) As Integer



    ''' <summary>
    ''' Writes fill into length bytes at destination; Viewer uses it to zero-pad the image.
    ''' </summary>
    Public Declare Auto Sub FillMemory Lib "kernel32.dll" Alias "RtlFillMemory" _
     (destination As IntPtr, _
     ByVal length As UInt32, _
     ByVal fill As Byte)


    ''' <summary>
    ''' Each character invalid in file names becomes "_", one per character, so "a&lt;&gt;b" gives
    ''' "a__b" on Windows; Nothing gives an empty string.
    ''' </summary>
    Private Function ToFileNamePart(ByVal name As String) As String
        If name Is Nothing Then Return ""
        Return String.Join("_", name.Split(Path.GetInvalidFileNameChars()))
    End Function

    ''' <summary>
    ''' Opens the file in the viewer of its type. On Linux, Mono's shell execute of a document
    ''' finds xdg-open but does not start it, so xdg-open is started directly.
    ''' </summary>
    Friend Sub ShellOpen(ByVal sFile As String)
        If Environment.OSVersion.Platform = PlatformID.Unix Then
            ' The path is quoted so names with spaces reach xdg-open as one argument.
            Process.Start("xdg-open", """" & sFile & """")
        Else
            Process.Start(New ProcessStartInfo() With {.FileName = sFile, .UseShellExecute = True, .Verb = "open"})
        End If
    End Sub

    Public Sub Viewer(ByVal SystemType As VMInstruments.eSystemType, Optional ByVal Frm As Form = Nothing)
        Dim fd1 As New OpenFileDialog()
        Dim fname As String
        Dim FileH As String
        Dim PathH As String
        Dim NumByte As Integer
        Dim nf As Integer
        Dim sEeName As New StringBuilder(50)
        Dim sPathH As New StringBuilder(50)

        Dim frmView As New frmViewer

        Dim Result As VMInstruments.ePFM_Result

        Dim sd As stc_dll_hd
        Dim strm As VMInstruments.Instrument
        Dim TestoXML As String

        ' Stays True while the report comes from AnalisiFileNoOpen through tmp.txt. It turns False
        ' once AnalisiFile has returned, and then Viewer neither copies nor opens the report.
        Dim ForceTmpFile As Boolean = True

        sd = New stc_dll_hd
        fd1.FileName = ""
        Dim sPathOpen As String = modUpdate.GetLastDirectoryFolder("BACKUP", Application.StartupPath & My.Settings.FOLDER_BACKUP)
        If sPathOpen <> "" Then
            fd1.InitialDirectory = sPathOpen
        Else
            fd1.InitialDirectory = String.Concat(Application.StartupPath, My.Settings.FOLDER_BACKUP)
        End If
        fd1.Filter = My.Resources.sBackupFileDialogFilterVMALL
        ' FilterIndex is 1-based: VM15 preselects the third filter, VM25 the second, anything else
        ' the first.
        Select Case SystemType
            Case VMInstruments.eSystemType.VM15
                fd1.FilterIndex = 3
            Case VMInstruments.eSystemType.VM25
                fd1.FilterIndex = 2
            Case Else
                fd1.FilterIndex = 1
        End Select

        If fd1.ShowDialog(Frm) <> vbCancel Then
            fname = fd1.FileName
            ' Saved before the extension switch below and restored once all viewing ends.
            Dim cvmSysLock As VMInstruments.eSystemType = cVMSys.SystemType

            modUpdate.SetLastDirectoryFolder("BACKUP", fname)


            Select Case Path.GetExtension(fname).ToLower
                Case ".bck", ".bck25"
                    cVMSys.SystemType(True) = VMInstruments.eSystemType.VM25
                Case ".bck15"
                    cVMSys.SystemType(True) = VMInstruments.eSystemType.VM15
                Case Else
                    cVMSys.SystemType(True) = VMInstruments.eSystemType.UnKnown
            End Select
            'open file header
            If cDevsStrums.GetFileStrumInfo(fname, Result) Then
                frmView.lblFile.Text = fname
                frmView.LblServiceVer.Text = "v" & GetHumanReadableVersion(cDevsStrums.ServiceVer)
                frmView.LblMode.Text = String.Format("BACKUP TYPE: {0}", cDevsStrums.HeadFileMode.ToString)

                If frmView.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    For Each strm In frmView.SelectedStrums
                        If strm.Type = VMInstruments.InstrType.PC Then
                            TestoXML = ToFileNamePart(strm.VisDescr) & ".xml"
                            Using fs As New FileStream(TestoXML, FileMode.Create)

                                ' The first 6 bytes form a header: byte 0 as a character, byte 1
                                ' as a number and bytes 2 to 5 as an Int32. Bytes 'X', 5 and 1234
                                ' give the line <!-- Id: X-05 Len: 1234 -->.
                                Dim st = New GZipStream(New MemoryStream(strm.Bck_FilBuffer, 6, strm.Bck_FilBuffer.Length - 6), CompressionMode.Decompress)
                                Dim bytes = New Byte(1023) {}
                                Dim bytesRead = st.Read(bytes, 0, bytes.Length)
                                'Insert commented header for compressed stream
                                Dim writer As New StreamWriter(fs)
                                ' AutoFlush puts the header into the FileStream before the
                                ' decompressed bytes go straight to fs. Without it the header
                                ' would stay buffered behind them.
                                writer.AutoFlush = True
                                writer.WriteLine("<!-- Id: {0}-{1:D2} Len: {2} -->", Chr(strm.Bck_FilBuffer(0)), _
                                                    strm.Bck_FilBuffer(1), BitConverter.ToInt32(strm.Bck_FilBuffer, 2))
                                ' Copies in 1024-byte chunks until Read returns 0.
                                Do While bytesRead > 0
                                    fs.Write(bytes, 0, bytesRead)
                                    bytesRead = st.Read(bytes, 0, bytes.Length)
                                Loop

                            End Using

                            ShellOpen(TestoXML)
                        Else
                            Dim size As UInt16 = GetEEPromSize(strm.Type, strm.SwVer, strm(False), &H2000)
                            'assno 16 bit piue bassi le print head hanno size >= 64k
                            sd.SwVer = CType(strm.SwVer, Byte)

                            ' EEid is the code of the first character and EEver the numeric value
                            ' of the text from the third character on, so "X 12" gives 88 and 12.
                            sd.EEid = Asc(Mid(strm(False), 1, 1))

                            sd.EEver = Val(Mid(strm(False), 3, strm(False).Length - 2))

                            ' The image is always exactly size bytes. A shorter buffer is copied
                            ' whole and zero-padded, so 6000 bytes into 8192 leaves 2192 zeros. A
                            ' longer buffer is cut to size, and the block is freed after analysis.
                            Dim memTextEE As IntPtr = Marshal.AllocCoTaskMem(size)
                            If size > strm.Bck_FilBuffer.Length Then
                                Marshal.Copy(strm.Bck_FilBuffer, 0, memTextEE, strm.Bck_FilBuffer.Length)
                                FillMemory(IntPtr.Add(memTextEE, strm.Bck_FilBuffer.Length), size - strm.Bck_FilBuffer.Length, 0)
                            ElseIf size <= strm.Bck_FilBuffer.Length Then
                                Marshal.Copy(strm.Bck_FilBuffer, 0, memTextEE, size)
                            End If

                            sd.pEE = memTextEE
                            sd.DataLen = size

                            If BckGetEEName(CType(strm.Type, UShort), sd, sEeName, sPathH) = 0 Then
                                FileH = sEeName.ToString
                                PathH = sPathH.ToString
                                NumByte = sd.DataLen


                                frmMain.Cursor = Cursors.WaitCursor

                                If getFolder(TempFolder) <> "" Then
                                    ' Named after the backup and the instrument key, so
                                    ' "plant.bck25" with key 3 gives plant_3.txt in TempFolder.
                                    Dim sFileOut As String = Path.Combine(TempFolder, String.Format("{0}_{1}.txt", Path.GetFileNameWithoutExtension(fname), ToFileNamePart(strm.Key.ToString())))
                                    Dim sFileDesc As String = "tmp"
                                    Dim _nodeFile As String = String.Format("{0}\{1}.txt", My.Application.Info.DirectoryPath, sFileDesc)

                                    nf = 0
                                    Using sw As StreamWriter = New StreamWriter(sFileOut, False, Encoding.UTF8)
                                        ' Pass 0 calls AnalisiFileNoOpen with output name "tmp".
                                        ' If that throws, up to three passes call AnalisiFile with
                                        ' the report's name. The first call that returns ends the
                                        ' loop, and exceptions are only logged.
                                        For i = 0 To 3
                                            Try
                                                If i = 0 Then
                                                    nf = AnalisiFileNoOpen(PathH, FileH, sFileDesc, sd.pEE, NumByte)
                                                Else
                                                    nf = AnalisiFile(PathH, FileH, Path.GetFileName(sFileOut), sd.pEE, NumByte)
                                                    _nodeFile = String.Format("{0}\{1}.txt", My.Application.Info.DirectoryPath, Path.GetFileName(sFileOut))
                                                    ForceTmpFile = False
                                                End If
                                                Exit For
                                            Catch ex As Exception
                                                LogEvent(ex)
                                            End Try
                                        Next

                                        ' In the NoOpen path, a return of 0 waits for a non-empty
                                        ' tmp.txt in the program folder and copies it into the
                                        ' report. A non-zero return becomes error 1.
                                        If ForceTmpFile Then
                                            If nf = 0 Then
                                                ' Polls every 150 ms. n counts from 50 down to -1,
                                                ' so the wait gives up after 52 sleeps, about 7.8
                                                ' seconds, with error 2.
                                                Dim n As Integer = 50
                                                While Not (IO.File.Exists(_nodeFile) AndAlso IO.File.ReadAllBytes(_nodeFile).Length > 0)
                                                    GUIUtils.Sleep(150)
                                                    My.Application.DoEvents()
                                                    If n < 0 Then
                                                        nf = 2
                                                        Exit While
                                                    End If
                                                    n -= 1
                                                End While

                                                If nf = 0 Then
                                                    Dim _text As String = IO.File.ReadAllText(_nodeFile)
                                                    sw.Write(_text)
                                                End If
                                            Else
                                                nf = 1
                                            End If
                                        End If
                                    End Using

                                    ' Any error shows its code and deletes the report file.
                                    If nf = 0 Then
                                        If ForceTmpFile Then
                                            ShellOpen(sFileOut)
                                        End If
                                    Else
                                        modTaskDialogs.PrettyMessageBox(frmMain, String.Format("{0} [{1}]", My.Resources.sErrorOccurred, nf), frmMain.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                        Try
                                            IO.File.Delete(sFileOut)
                                        Catch ex As Exception
                                            LogEvent(ex)
                                        End Try
                                    End If

                                    ' tmp.txt is removed so the next wait cannot be satisfied by a
                                    ' stale file.
                                    If ForceTmpFile Then
                                        Try
                                            IO.File.Delete(_nodeFile)
                                        Catch ex As Exception
                                            LogEvent(ex)
                                        End Try
                                    End If
                                Else
                                    modTaskDialogs.PrettyMessageBox(frmMain, String.Format(My.Resources.sErrorMakeDirectory, TempFolder), frmMain.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                End If
                                frmMain.Cursor = Cursors.Default

                            Else
                                modTaskDialogs.PrettyMessageBox(frmMain, String.Format(My.Resources.sViewerUnparsableBackup, strm.VisDescr), frmMain.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                            End If

                            Marshal.FreeCoTaskMem(memTextEE)
                        End If
                    Next
                End If

            Else
                ' Other header-read failures end silently; only a version mismatch warns.
                If Result <> VMInstruments.ePFM_Result.PFM_ERRVER Then
                Else
                    modTaskDialogs.PrettyMessageBox(My.Resources.sErrorFileVersion, "View Backup File", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            End If
            cVMSys.SystemType(True) = cvmSysLock

        End If

    End Sub
End Module
