''' <summary>
''' Holds the shared state and helpers of a Windows Forms tool that reads and restores instrument
''' EEPROM data through a native backup DLL. InitApp must run first. It records the main thread,
''' creates cVMSys, cDevsStrums and the INI file object, configures logging and loads the image
''' collection. LoadSettings, SaveSettings and InitLog all use the INI object, and GetResource and
''' ConfigureObject look images up in the collection. Version numbers move between dotted strings
''' and several packed 16-bit layouts through the Encode, Decode and GetFmt functions. The
''' supervisor and debug flags change how LogEvent records exceptions, and each change raises
''' onChangeMode.
''' </summary>
Module modGenerale
    ''' <summary>
    ''' Main log, written under LOGS_FOLDER beside the executable. InitLog later overrides its
    ''' folder, file size and history from the INI file.
    ''' </summary>
    Public Log As New CLogs(IO.Path.Combine(My.Application.Info.DirectoryPath, My.Settings.LOGS_FOLDER), "VMSERVICE", My.Settings.LOGS_MAXHISTORY, Nothing)
    ''' <summary>
    ''' Separate error log whose files follow the LogError_{0}.txt pattern. LogEvent sends full
    ''' exception text here when supervisor mode is off.
    ''' </summary>
    Public LogError As New CLogs(IO.Path.Combine(My.Application.Info.DirectoryPath, My.Settings.LOGS_FOLDER), Nothing, My.Settings.LOGS_MAXHISTORY, "LogError_{0}.txt")
    ''' <summary>
    ''' Resolved once at module start through getFolder, which creates the folder if needed.
    ''' EmptyTempFolder later deletes it together with its contents.
    ''' </summary>
    Public TempFolder As String = getFolder(IO.Path.Combine(My.Computer.FileSystem.SpecialDirectories.Temp, "VMService"))
    ''' <summary>
    ''' Loads images by resource name for UI_AddImage. It uses the CymeLio.Resources set in the
    ''' assembly that holds My.Resources.
    ''' </summary>
    Private m_ResMan As New System.Resources.ResourceManager("CymeLio.Resources", GetType(My.Resources.Resources).Assembly)

#Region "Event pubblici"
    ''' <summary>
    ''' Raised by both the IsSupervisor and IsDebug setters, always with the current values of both
    ''' flags. It fires even when the assigned value equals the old one.
    ''' </summary>
    Public Event onChangeMode(ServiceMode As Boolean, DebugMode As Boolean)
#End Region

#Region "Generali"
    Public g_ShowToolTips As Boolean = True
#End Region

#Region "Versioni"
    Public ServiceVersion As New Version(Application.ProductVersion)
#End Region

#Region "Immagini e tooltip"
    ''' <summary>
    ''' Image collection rebuilt by UI_PrepImg and read by the GetResource functions and
    ''' ConfigureObject.
    ''' </summary>
    Public g_Img As New CImages
    Public g_cTT As New CToolTip
    Public g_cTT2 As New CToolTip
#End Region

#Region "Maschere backup"
    ''' <summary>
    ''' Bit flags for backup sections. BCK_MSK_ALL is the OR of the five low flags (1+2+4+8+16 =
    ''' 31). FORCE (bit 12) and LIVBS (bit 15) lie outside it. The same value 31 is reused below as
    ''' a plain 5-bit mask when decoding versions.
    ''' </summary>
    Public Const BCK_MSK_WORK As Integer = 1
    Public Const BCK_MSK_OPZ As Integer = 2
    Public Const BCK_MSK_TART As Integer = 4
    Public Const BCK_MSK_EQCM As Integer = 8
    Public Const BCK_MSK_STUP As Integer = 16
    Public Const BCK_MSK_ALL As Integer = 31
    Public Const BCK_MSK_FORCE As Integer = 4096
    Public Const BCK_MSK_LIVBS As Integer = 32768
#End Region

#Region "Risorse"
    ''' <summary>
    ''' Transport kinds; LoadSettings derives one from the numeric connection type.
    ''' </summary>
    Public Enum eConnMode
        eConn_485 = 0
        eConn_TCP = 1
        eConn_Loc = 2
    End Enum

    ''' <summary>
    ''' Packed with no padding so the field offsets follow the native layout byte for byte. pEE is a
    ''' pointer, so the structure's size differs between 32-bit and 64-bit processes.
    ''' </summary>
    <Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)>
    Public Structure stc_dll_hd
        Dim SwVer As Byte
        Dim EEid As Byte
        Dim EEver As Byte
        Dim Spare As Byte
        Dim pEE As IntPtr
        Dim DataLen As UInt32
    End Structure

    ''' <summary>
    ''' Output record of BckGetInfo. GetEEPromSize reads only EEsize from it.
    ''' </summary>
    <Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)>
    Public Structure stc_dllbck_strm
        Dim Hd As stc_dll_hd
        Dim chkRestVer As Int16
        Dim EEsize As UInt32  'valore della size della EE
        Dim fnc As IntPtr     'valore del puntatore alla funzione che crea la EE
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=520)>
        Dim fname As Byte() '{ wchar_t, 520 }, //nome modulo	
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=520)>
        Dim path As Byte() '{ wchar_t, 520 }, //percorso
    End Structure

    ''' <summary>
    ''' A return of 0 means success. GetEEPromSize reads the filled record only in that case.
    ''' </summary>
    <Runtime.InteropServices.DllImport("DllBckup.dll", CharSet:=Runtime.InteropServices.CharSet.Auto, SetLastError:=True, EntryPoint:="BckGetInfo")>
    Private Function BckDll_GetInfo(ByVal sType As UShort, ByVal swVer As Byte, ByVal EEid As Byte, ByVal EEVer As Byte, <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.Struct)> ByRef pInfo As stc_dllbck_strm) As Integer
    End Function

    <Runtime.InteropServices.DllImport("DllBckup.dll", CharSet:=Runtime.InteropServices.CharSet.Auto, SetLastError:=True, EntryPoint:="BckRestoreData")>
    Public Function BckDll_GetRestoreData(ByVal DevType As UShort, ByVal Msk As UShort, <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.Struct)> ByRef pDst As stc_dll_hd, <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.Struct)> ByRef pSrc As stc_dll_hd) As Integer
    End Function

    ''' <summary>
    ''' Writes a version text into the caller's StringBuilder. InitApp passes capacity 50 and strips
    ''' a "Ver." prefix from the result.
    ''' </summary>
    <Runtime.InteropServices.DllImport("DllBckup.dll", CharSet:=Runtime.InteropServices.CharSet.Auto, SetLastError:=True, EntryPoint:="BckGetVersion")>
    Public Function BckDll_GetVersion(ByVal sVer As Text.StringBuilder) As Int32
    End Function
    ''' <summary>
    ''' Lists the full paths of PDF files in the Doc folder under the startup path. A missing folder
    ''' gives an empty list. Any error is logged, and the list collected so far is returned.
    ''' </summary>
    Public ReadOnly Property DocFileNames() As List(Of String)
        Get
            Dim lst_ As New List(Of String)
            Try
                Dim cDir As New IO.DirectoryInfo(Application.StartupPath & "\Doc")
                If cDir.Exists Then
                    Dim files = cDir.GetFiles("*.pdf")
                    For Each cFile In files
                        lst_.Add(cFile.FullName)
                    Next
                End If
            Catch ex As Exception
                LogEvent(ex)
            End Try
            Return lst_
        End Get
    End Property
#End Region

#Region "Version"
    ''' <summary>
    ''' Unpacks a revision word laid out as bits 9-15, 5-8 and 0-4 into three two-digit fields.
    ''' Example: 6247 = (12&lt;&lt;9)+(3&lt;&lt;5)+7 gives "120307". The mask 31 keeps the low five
    ''' bits.
    ''' </summary>
    Private Function DecodeRevision(rev As UInt16) As String
        Return String.Format("{0:00}{1:00}{2:00}", rev >> 9, CType((rev >> 5) And &HF, UInt16), CType(rev And BCK_MSK_ALL, UInt16))
    End Function
    ''' <summary>
    ''' Shows the word as four hex digits, so 4660 becomes "1234". EncodeMainBuild packs decimal
    ''' digits into hex nibbles so that this output reads as the original digits.
    ''' </summary>
    Private Function DecodeHM(hm As UInt16) As String
        Return hm.ToString("X4")
    End Function
    ''' <summary>
    ''' Inverse of DecodeRevision. It reads six digits from the third dotted part, or from the
    ''' second when there are only two parts. Example: "1.2.120307" gives
    ''' (12&lt;&lt;9)+(3&lt;&lt;5)+7 = 6247. One part, or more than three, returns 0. A part shorter
    ''' than six characters makes Substring throw out of this function.
    ''' </summary>
    Friend Function EncodeMainRevision(sV As String)
        Dim sr As String()
        sr = sV.Split(".")
        Dim iRet As UInt16 = 0
        Dim sCheck As String = ""
        If sr.Length = 2 Then
            sCheck = sr(1)
        ElseIf sr.Length = 3 Then
            sCheck = sr(2)
        End If
        If sCheck <> "" Then
            iRet = CType((CType(Val(sCheck.Substring(0, 2)), Long) << 9) + _
                        (CType(Val(sCheck.Substring(2, 2)), Long) << 5) + _
                        Val(sCheck.Substring(4, 2)), UInt16)
        End If
        Return iRet
    End Function
    ''' <summary>
    ''' Treats the text after a single space as the build. The input must split into exactly two
    ''' space-separated parts, otherwise 0 is returned. Only the first four characters of the second
    ''' part are used.
    ''' </summary>
    Public Function EncodeMainBuild(sV As String)
        Dim sr As String() = sV.Trim.Split(" ")
        Dim iRet As UInt16 = 0
        Dim sCheck As String = ""
        If sr.Length = 2 Then
            sCheck = sr(1).Trim
            ' Each digit takes a hex digit, the inverse of DecodeHM. Example: "1234" gives 4096 +
            ' 512 + 48 + 4 = 4660 (&H1234), which DecodeHM shows as "1234".
            iRet = CType(((CType(Val(sCheck.Substring(0, 2)), Long) \ 10) << 12) + (CType(Val(sCheck.Substring(0, 2)) Mod 10, Long) << 8), UInt16)
            ' Adds the second digit pair into the low byte: tens into bits 4-7, units into bits
            ' 0-3.
            iRet += ((CType(Val(sCheck.Substring(2, 2)), Long) \ 10) << 4) + Val(sCheck.Substring(2, 2)) Mod 10
        End If
        Return iRet
    End Function
#End Region

#Region "Mesaggi Boot"
    ''' <summary>
    ''' Asks the backup DLL for the EEPROM size of an instrument type, firmware version and EE
    ''' version. eeVer is read as a character code at index 0 and a number from index 2 on, so "A.3"
    ''' passes 65 and 3. The default (8192 unless given) is kept when the call returns nonzero or
    ''' reports size 0. Exceptions, including an eeVer shorter than three characters, are logged and
    ''' also yield the default.
    ''' </summary>
    Public Function GetEEPromSize(eType As VMInstruments.InstrType, ver As Byte, eeVer As String, Optional defaultSize As UInt32 = &H2000) As UInt16
        Dim cInfo As New stc_dllbck_strm
        Dim iSize As UInt32 = defaultSize
        ' Both arrays must have the full 520-byte length declared by SizeConst before the
        ' structure is marshalled to the native call.
        cInfo.fname = New Byte(519) {}
        cInfo.path = New Byte(519) {}
        Try
            LogEvent(String.Format("Get Info from Dll {0} v{1} EE v{2}", eType.ToString, ver, eeVer), EventLogEntryType.Information)
            If BckDll_GetInfo(CType(eType, UInt16), ver, _
                            Asc(eeVer.Substring(0, 1)), Val(eeVer.Substring(2)), _
                            cInfo) = 0 Then

                If cInfo.EEsize > 0 Then iSize = cInfo.EEsize
            End If
        Catch ex As Exception
            LogEvent(ex)
        End Try
        Return iSize
    End Function
    ''' <summary>
    ''' Expects four parts separated by dots or commas once spaces are removed. The third part is a
    ''' packed revision and the fourth a hex build, so "1.2.6247.4660" gives "1.2.120307 1234".
    ''' Nothing gives "--". Fewer than four parts, or a non-numeric third or fourth part, throws.
    ''' </summary>
    Private Function GetHumanReadableVersion(ver As String) As String
        If ver Is Nothing Then Return "--"
        Dim vs() As String
        vs = ver.Replace(" ", "").Split({"."c, ","c})

        Return vs(0) & "." & vs(1) & "." & DecodeRevision(UInt16.Parse(vs(2))) & " " & DecodeHM(UInt16.Parse(vs(3)))
    End Function
    ''' <summary>
    ''' Parses like GetHumanReadableVersion but drops the build and ends with a space. It still
    ''' needs a numeric third part: "1.2.6247" gives "1.2.120307 ".
    ''' </summary>
    Private Function GetHumanReadableVersionWidtOutBuild(ver As String) As String
        If ver Is Nothing Then Return "--"
        Dim vs() As String
        vs = ver.Replace(" ", "").Split({"."c, ","c})

        Return vs(0) & "." & vs(1) & "." & DecodeRevision(UInt16.Parse(vs(2))) & " "
    End Function
    ''' <summary>
    ''' Version.ToString includes only the components the Version defines, so this succeeds only
    ''' when all four are set.
    ''' </summary>
    Public Function GetHumanReadableVersion(Ver As Version) As String
        Return GetHumanReadableVersion(Ver.ToString)
    End Function
    ''' <summary>
    ''' Ver is in tenths, so 15 shows as "1.5". The "#.0" format drops a leading zero, so 5 shows as
    ''' ".5", and the decimal separator follows the current culture. Build goes through
    ''' DecodeRevision. A nonzero revisione is appended after a dot as hex; otherwise a trailing
    ''' space is added.
    ''' </summary>
    Public Function GetHumanReadableVersion(Ver As UInt32, Build As UInt32, Optional revisione As UInt32 = 0) As String
        Dim iVer As Single = (CType(Ver, Single) / 10)
        If revisione > 0 Then
            Return iVer.ToString("#.0") & "." & DecodeRevision(Build) & "." & DecodeHM(revisione)
        Else
            Return iVer.ToString("#.0") & "." & DecodeRevision(Build) & " "
        End If
    End Function
    ''' <summary>
    ''' Restituisce una stringa con il numero di VERSIONE-ALLUNGOMENTO-REVISIONE-VERSIONEHMI-ALLUNGAMENTOHMI
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property HumanReadableVersionBuild() As String
        Get
            ' Application.ProductVersion must have four numeric parts for the parsing in
            ' GetHumanReadableVersion to succeed.
            Return GetHumanReadableVersion(Application.ProductVersion)
        End Get
    End Property
    ''' <summary>
    ''' Restituisce una stringa con il numero di VERSIONE.REVISIONE
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property HumanReadableVersion() As String
        Get
            Return GetHumanReadableVersionWidtOutBuild(Application.ProductVersion)
        End Get
    End Property
#End Region

#Region "Gestion Modalitè"
    ''' <summary>
    ''' Back the IsSupervisor and IsDebug properties. LogEvent and DpyUserModeInfo read these fields
    ''' directly.
    ''' </summary>
    Private m_IsSupervisor As Boolean = False
    Private m_IsDebug As Boolean = False

#Region "Set e Get Proprietï e Metodi"
    Public Property IsDebug() As Boolean
        Get
            Return m_IsDebug
        End Get
        Set(ByVal value As Boolean)
            m_IsDebug = value
            RaiseEvent onChangeMode(m_IsSupervisor, m_IsDebug)
        End Set
    End Property
    Public Property IsSupervisor() As Boolean
        Get
            Return m_IsSupervisor
        End Get
        Set(ByVal value As Boolean)
            m_IsSupervisor = value
            RaiseEvent onChangeMode(m_IsSupervisor, m_IsDebug)
        End Set
    End Property
#End Region

#Region "Costanti per le colonne nel Device list"
    ''' <summary>
    ''' Column indexes for lists built by InitListView, in the same order the columns are added
    ''' there.
    ''' </summary>
    Public Const LST_COL_DEV As Byte = 0
    Public Const LST_COL_ID_ As Byte = 1
    Public Const LST_COL_VER As Byte = 2
    Public Const LST_COL_EE_ As Byte = 3
    Public Const LST_COL_STS As Byte = 4
#End Region

#End Region

#Region "Procedure di log"
#Region "Log Standard"
    ''' <summary>
    ''' Any severity other than Information is written with 11 as the last WriteLog argument, and
    ''' Information with 0. The severity name becomes the category text. Write failures are
    ''' swallowed, so this never throws to the caller.
    ''' </summary>
    Public Sub LogEvent(msg As String, Optional severity As EventLogEntryType = EventLogEntryType.Information)
        Try
            If severity <> EventLogEntryType.Information Then
                Log.WriteLog(msg, severity.ToString, Nothing, 11)
            Else
                Log.WriteLog(msg, severity.ToString, Nothing, 0)
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' In supervisor mode the full exception text, with an optional prefix line, goes to the main
    ''' log as an error. Otherwise the main log gets only the message and the full text goes to
    ''' LogError. Errors raised while logging go only to the debug output.
    ''' </summary>
    Public Sub LogEvent(ex As Exception, Optional prefix As String = "")
        Try
            If m_IsSupervisor Then
                If prefix <> "" Then
                    LogEvent(String.Format("{0}: {1}{2}", prefix, vbCrLf, ex.ToString), EventLogEntryType.Error)
                Else
                    LogEvent(ex.ToString, EventLogEntryType.Error)
                End If
            Else
                LogEvent(ex.Message, EventLogEntryType.Error)
                If prefix <> "" Then
                    LogError.WriteLog(String.Format("{0}: {1}{2}", prefix, vbCrLf, ex.ToString), "Error", Nothing, 11)
                Else
                    LogError.WriteLog(ex.ToString, "Error", Nothing, 11)
                End If
            End If
        Catch ex_int As Exception
            Debug.Print(ex_int.ToString)
        End Try
    End Sub
#End Region
#End Region

#Region "Funzioni di ritorno"
    ''' <summary>
    ''' Looks a string up in the resource set. A missing name or a lookup error returns an empty
    ''' string rather than Nothing.
    ''' </summary>
    Public Function GetResourceString(resName As String) As String
        Dim sRet As String = ""
        Try
            sRet = My.Resources.Resources.ResourceManager.GetString(resName)
            If sRet Is Nothing Then sRet = ""
        Catch ex As Exception
            sRet = ""
        End Try
        Return sRet
    End Function
    ''' <summary>
    ''' The resource key is "s" plus the enum member name, so a member named X reads resource sX.
    ''' When no such resource exists, or the lookup fails, the sNoFwBootLoaderOnly text is returned.
    ''' </summary>
    Public Function GetMessageCodeBoot(code As VMInstruments.eBoot_Status_Code) As String
        Dim sRet As String = ""
        Try
            sRet = My.Resources.Resources.ResourceManager.GetString("s" & code.ToString)
            If sRet Is Nothing Then sRet = My.Resources.Resources.sNoFwBootLoaderOnly
        Catch ex As Exception
            sRet = My.Resources.Resources.sNoFwBootLoaderOnly
        End Try
        Return sRet
    End Function
    ''' <summary>
    ''' Returns the folder, creating it first if it does not exist. If creation fails it returns the
    ''' current TempFolder instead, so callers receive a path rather than an exception.
    ''' </summary>
    Public Function getFolder(ByVal Folder As String) As String
        Dim sRet As String = Folder
        If Not IO.Directory.Exists(Folder) Then
            Try
                IO.Directory.CreateDirectory(Folder)
            Catch ex As Exception
                sRet = TempFolder
            End Try
        End If
        Return sRet
    End Function
    ''' <summary>
    ''' Deletes TempFolder recursively and does not recreate it. Code that writes there afterwards
    ''' needs the folder created again, for example through getFolder.
    ''' </summary>
    Public Sub EmptyTempFolder()
        If IO.Directory.Exists(TempFolder) Then
            Try
                IO.Directory.Delete(TempFolder, True)
            Catch ex As Exception
                Debug.Print(ex.ToString)
            End Try
        End If
    End Sub
#End Region

#Region "Init"
    ''' <summary>
    ''' Reads cIni, so it can run only after InitApp has created the INI object. Each value falls
    ''' back to its LOGS_ setting when the INI key is missing. Any failure, such as a non-numeric
    ''' DayHistory, shows an error dialog instead of a log entry.
    ''' </summary>
    Private Sub InitLog()
        Try
            Log.WorkDirecotry = cIni.GetString("Log", "Path", My.Settings.LOGS_FOLDER)
            Log.MaxSizeOfFile = cIni.GetString("Log", "MaxFileSize", My.Settings.LOGS_FILESIZE)
            Log.MaxDayHistory = CType(cIni.GetString("Log", "DayHistory", My.Settings.LOGS_MAXHISTORY), Long)
            LogEvent(String.Format("Application started. v{0}", HumanReadableVersion), EventLogEntryType.Information)
        Catch ex As Exception
            modTaskDialogs.PrettyMessageBox(Nothing, My.Resources.Resources.sUnableToRegisterLogSource, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
#End Region

#Region "Gestione abort"
    ''' <summary>
    ''' Set by Abort and cleared only by ResetAbort. Readers see it through ReqAbort, so a stop
    ''' request stays pending until it is reset.
    ''' </summary>
    Private m_ReqAbort As Boolean = False
    ReadOnly Property ReqAbort() As Boolean
        Get
            Return m_ReqAbort
        End Get
    End Property
    Public Sub Abort()
        m_ReqAbort = True
    End Sub
    Public Sub ResetAbort()
        m_ReqAbort = False
    End Sub
#End Region

#Region "INIT"
    ''' <summary>
    ''' Order matters. cIni is created before InitLog because InitLog reads it. The image collection
    ''' is filled before any form can call GetResource. cVMSys and cIni created here are also needed
    ''' later by LoadSettings and SaveSettings.
    ''' </summary>
    Public Sub InitApp()
        'Salvo il thread principale
        g_MainThread = Threading.Thread.CurrentThread
        cVMSys = New VMSystem
        cDevsStrums = New VMInstruments.Instruments(cVMSys)
        cIni = New clsIniFile(Application.StartupPath & "\CymeLio.ini")
        InitLog()

        UI_PrepImg()

        'Ricavo la versione delle dll del backup e dell'analisidll
        Dim sb As New Text.StringBuilder(50)
        ' The native call fills the builder and its return value is ignored. "Ver." and any
        ' leading spaces are removed from the text.
        BckDll_GetVersion(sb)
        g_BackupDllVersion = sb.ToString().Replace("Ver.", "").TrimStart()
        ' The analysis DLL's version comes from the file metadata of the DLL beside the
        ' executable. Its ProductVersion needs a numeric third dotted or comma-separated part for
        ' the formatting call.
        Dim cDllVersion = FileVersionInfo.GetVersionInfo(IO.Path.GetDirectoryName(Application.ExecutablePath) & "\dllAnalisiFile.dll")
        g_AnalysisDllVersion = GetHumanReadableVersionWidtOutBuild(cDllVersion.ProductVersion)
        LogEvent(String.Format("Backup Dll v{0}", g_BackupDllVersion), EventLogEntryType.Information)
        LogEvent(String.Format("Analysis Dll v{0}", g_AnalysisDllVersion), EventLogEntryType.Information)

        g_AppVersion = HumanReadableVersion
        g_Caption = Application.ProductName & " - Ver. " & HumanReadableVersion
    End Sub

    ''' <summary>
    ''' Resets the list to detail view with five columns in the order of the LST_COL_ constants.
    ''' Column widths are fixed pixel values.
    ''' </summary>
    Friend Sub InitListView(ByRef cLst As ListView, ByVal bCheck As Boolean)
        cLst.CheckBoxes = bCheck
        cLst.View = View.Details
        cLst.Columns.Clear()

        cLst.Columns.Add(My.Resources.Resources.sColumnDevice, 160, HorizontalAlignment.Left)
        cLst.Columns.Add(My.Resources.Resources.sColumnId, 35, HorizontalAlignment.Left)
        cLst.Columns.Add(My.Resources.Resources.sColumnVersion, 100, HorizontalAlignment.Right)
        cLst.Columns.Add(My.Resources.Resources.sColumnEE, 50, HorizontalAlignment.Right)
        cLst.Columns.Add(My.Resources.Resources.sColumnStatus, 280, HorizontalAlignment.Left)
    End Sub

#End Region

#Region "Version display"
    ''' <summary>
    ''' Formats a version given in tenths plus a revision word packed differently from
    ''' DecodeRevision, with fields in bits 0-6, 7-10 and 11-15. Example: iSwVer 15 and iSwrev 14732
    ''' = 12 + (3&lt;&lt;7) + (7&lt;&lt;11) give "1.5.120307". The invariant culture keeps the dot
    ''' as separator.
    ''' </summary>
    Friend Function GetFmtVersion(ByVal iSwVer As UInt16, ByVal iSwrev As UInt16) As String
        Dim sRet = (CType(iSwVer, Double) / 10).ToString("0.0", System.Globalization.CultureInfo.InvariantCulture)
        sRet &= "."
        sRet &= Format(CType((iSwrev And &H7FS), Integer), "00")
        sRet &= Format(CType((iSwrev >> 7) And &HFS, Integer), "00")
        sRet &= Format(CType((iSwrev >> 11) And BCK_MSK_ALL, Integer), "00")
        Return sRet
    End Function
    ''' <summary>
    ''' Reverses the version part. With three or more dotted parts the first two form tenths, so
    ''' "1.5.120307" gives 15. Otherwise only the first part is read, so "15" gives 15 while "1.5"
    ''' gives 1.
    ''' </summary>
    Friend Function GetFmtVersion(ByVal sV As String) As UInt16
        Dim sRet As UInt16
        Dim sVs As String() = sV.Split(".")
        Try
            If sVs.Length >= 3 Then
                sRet = CType((Val(sVs(0)) * 10) + Val(sVs(1)), UInt16)
            Else
                sRet = CType(Val(sVs(0)), UInt16)
            End If
        Catch ex As Exception
            If sVs.Length = 1 Then
                sRet = CType(Val(sV), UInt16)
            Else
                sRet = 0
            End If
        End Try
        Return sRet
    End Function
    ''' <summary>
    ''' Converts the GetFmtVersion layout to the DecodeRevision layout. The first field moves from
    ''' bits 0-6 up to bits 9-15, the second from bits 7-10 down to bits 5-8, and the third from
    ''' bits 11-15 down to bits 0-4. Example: 14732 becomes 6144 + 96 + 7 = 6247, which
    ''' DecodeRevision shows as "120307".
    ''' </summary>
    Friend Function GetFmtRevision(ByVal iSwrev As UInt16) As UInt16
        Dim iSwRevFmt As UInt16
        iSwRevFmt = CType((iSwrev And &H7FS) << 9, UInt16)
        iSwRevFmt = CType(iSwRevFmt Or ((iSwrev And ((&HF << 7))) >> 2), UInt16)
        iSwRevFmt = CType(iSwRevFmt Or ((iSwrev And ((BCK_MSK_ALL << 11))) >> 11), UInt16)
        Return iSwRevFmt
    End Function
    ''' <summary>
    ''' Parses six revision digits into the GetFmtVersion layout. It reads the third dotted part,
    ''' else the second, else the whole string. "1.5.120307" gives 12 + (3&lt;&lt;7) + (7&lt;&lt;11)
    ''' = 14732. A part of four or fewer characters gives 0, as does any parse failure, such as a
    ''' five-character part.
    ''' </summary>
    Friend Function GetFmtRevision(ByVal sV As String) As UInt16
        Dim sVr As String
        Dim sVs As String() = sV.Split(".")
        Dim Ver As UInt16 = 0
        If sV.Contains(".") Then
            If sVs.Length >= 3 Then
                sVr = sVs(2)
            Else
                sVr = sVs(1)
            End If
        Else
            sVr = sV
        End If

        Try
            If sVr.Length <= 4 Then
                Ver = 0
            Else
                Ver = Val(sVr.Substring(0, 2))
                Ver += Val(sVr.Substring(2, 2)) << 7
                Ver += Val(sVr.Substring(4, 2)) << 11
            End If
        Catch ex As Exception
            Ver = 0
        End Try
        Return Ver
    End Function
#End Region

#Region "Utility varie"
    ''' <summary>
    ''' Only beeps. The exception argument is not used, so passing one adds no log entry.
    ''' </summary>
    Friend Sub DebugAssert(Optional ByVal ex As Exception = Nothing)
        Beep()
    End Sub

    ''' <summary>
    ''' Debug mode takes precedence when both debug and supervisor are set.
    ''' </summary>
    Friend Sub DpyUserModeInfo(ByVal cLbl As Label)
        If m_IsDebug Then
            cLbl.ForeColor = Color.Red
            cLbl.Text = "Developer"
        ElseIf m_IsSupervisor Then
            cLbl.ForeColor = Color.Blue
            cLbl.Text = "Supervisor"
        Else
            cLbl.ForeColor = Color.Black
            cLbl.Text = "User"
        End If
    End Sub

    ''' <summary>
    ''' Sends cmd wrapped in Cr on both sides and returns the reply decoded as UTF-8. It runs on the
    ''' calling thread and pumps messages while waiting, so UI events can run in the middle of the
    ''' call. Connection or stream errors go to the debug output, and the text read so far is
    ''' returned.
    ''' </summary>
    Friend Function GetStringByTelnet(ByVal Ip As String, ByVal Port As Integer, ByVal cmd As String, Optional ByVal Cr As String = vbCrLf) As String
        Dim strRet As String = ""
        Using cTcp As New Net.Sockets.TcpClient()
            Try
                cTcp.Connect(Ip, Port)
                If cTcp.Connected Then
                    cmd = Cr & cmd & Cr
                    cTcp.GetStream.Write(Text.Encoding.UTF8.GetBytes(cmd), 0, cmd.Length)
                    ' DoEvents keeps the UI pumping while polling every 100 ms for the first reply
                    ' bytes, for up to 10 s; with no reply the result is empty.
                    Dim tLimit As Date = Now.AddMilliseconds(10000)
                    While Not cTcp.GetStream.DataAvailable AndAlso Now < tLimit
                        My.Application.DoEvents()
                        Threading.Thread.Sleep(100)
                    End While
                    ' The buffer is sized to the bytes available when data first arrives, and
                    ' later bytes are read in chunks of that size. The 200 ms pause between reads
                    ' lets trailing data arrive before Available is checked again.
                    Dim bArr(cTcp.Available - 1) As Byte
                    While cTcp.Available > 0
                        Dim iRead As Integer = cTcp.GetStream.Read(bArr, 0, bArr.Length)
                        strRet &= Text.Encoding.UTF8.GetString(bArr, 0, iRead)
                        My.Application.DoEvents()
                        Threading.Thread.Sleep(200)
                    End While
                    Debug.Print(strRet)
                End If
            Catch ex As Exception
                Debug.Print(ex.ToString)
            End Try
        End Using
        Return strRet
    End Function

#Region "Messaggi di errore"
    Public Enum eRestoreErrorCode As UInt16
        BCK_ERR_NO = 0                 '//errore non presente 
        BCK_ERR_BADID = 10              '//EEid diverso tra 2 
        BCK_ERR_BADVER = 11             '//EEver uguale a 2 
        BCK_ERR_BADSIZE = 12            '//EEsize diversa
        BCK_ERR_NOMATCHID = 100          '//i due id non appartengoni allo stesso dispositivo
        BCK_ERR_WNPREVER = 101        '//versione firm sd superiore a fw restore 
        BCK_ERR_BADRESTVER = 102      '//superamento restore version 
        BCK_ERR_BADUVER = 103         '//uploader + vecchio fw installato 
        BCK_ERR_NOFULL = 104          ' //uploader + vecchio backup SD non FULL
    End Enum
    ''' <summary>
    ''' Restituisce il text dell'errore da visualizzare
    ''' </summary>
    ''' <param name="eErr"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function GetErrMsg(ByVal eErr As eBck_Result, Optional Context As eContext = eContext.none) As String
        ' A zero code gives an empty string. Otherwise the code is shown as three digits before a
        ' context message, so code 12 in the restore context gives "012 - " followed by the
        ' sRestoreNotExe text. With no matching context, the number and the enum member name are
        ' joined with a dash.
        Dim sRet As String = ""
        If eErr <> 0 Then
            Select Case Context
                Case eContext.backup
                    sRet = String.Format("{0} - {1}", CByte(eErr).ToString("D3"), My.Resources.Resources.sBackupNotExe)
                Case eContext.restore
                    sRet = String.Format("{0} - {1}", CByte(eErr).ToString("D3"), My.Resources.Resources.sRestoreNotExe)
                Case eContext.verify
                    sRet = String.Format("{0} - {1}", CByte(eErr).ToString("D3"), My.Resources.Resources.sRestoreFail)
                Case eContext.search
                    sRet = String.Format("{0} - {1}", CByte(eErr).ToString("D3"), My.Resources.Resources.sDeviceNotFound)
                Case eContext.update
                    sRet = String.Format("{0} - {1}", CByte(eErr).ToString("D3"), My.Resources.Resources.sUpdateFailed)
                Case Else
                    sRet = CType(eErr, Byte).ToString & "-" & eErr.ToString
            End Select
        End If
        Return sRet
    End Function


#End Region

#End Region

#Region "Function di gradiente"
    ''' <summary>
    ''' Fills the control's display rectangle in two halves, using brushes that span the whole
    ''' rectangle in opposite directions. The top half runs from UpperColor toward the midpoint
    ''' blend and the bottom half back to UpperColor. The Graphics used is disposed at the end,
    ''' including one passed in by the caller, which must not be used afterwards.
    ''' </summary>
    Public Sub DrawVerticalDoubleGradient(cur As Control, UpperColor As Color, LowerColor As Color, Optional objGraphics As Graphics = Nothing)
        Dim Lg As New Drawing2D.LinearGradientBrush(cur.DisplayRectangle, UpperColor, LowerColor, Drawing2D.LinearGradientMode.Vertical)
        Dim Lg2 As New Drawing2D.LinearGradientBrush(cur.DisplayRectangle, LowerColor, UpperColor, Drawing2D.LinearGradientMode.Vertical)
        Dim Rx As Rectangle = cur.DisplayRectangle
        If objGraphics Is Nothing Then objGraphics = cur.CreateGraphics
        Rx.Height /= 2
        objGraphics.FillRectangle(Lg, Rx)
        Rx.Y += Rx.Height
        objGraphics.FillRectangle(Lg2, Rx)
        Lg.Dispose()
        objGraphics.Dispose()
    End Sub

    ''' <summary>
    ''' Horizontal counterpart of DrawVerticalDoubleGradient. The left half runs from UpperColor
    ''' toward the blend and the right half back again. The Graphics object is disposed in the same
    ''' way.
    ''' </summary>
    Public Sub DrawHorizontalDoubleGradient(cur As Control, UpperColor As Color, LowerColor As Color, Optional objGraphics As Graphics = Nothing)
        Dim Lg As New Drawing2D.LinearGradientBrush(cur.DisplayRectangle, UpperColor, LowerColor, Drawing2D.LinearGradientMode.Horizontal)
        Dim Lg2 As New Drawing2D.LinearGradientBrush(cur.DisplayRectangle, LowerColor, UpperColor, Drawing2D.LinearGradientMode.Horizontal)
        Dim Rx As Rectangle = cur.DisplayRectangle
        If objGraphics Is Nothing Then objGraphics = cur.CreateGraphics
        Rx.Width /= 2
        objGraphics.FillRectangle(Lg, Rx)
        Rx.X += Rx.Width
        objGraphics.FillRectangle(Lg2, Rx)

        Lg.Dispose()
        objGraphics.Dispose()
    End Sub
#End Region

#Region "Risorse Immagini"

#Region "Generiche"
    ''' <summary>
    ''' Source color that the GetResource_ functions replace in icon images, and the replacement
    ''' colors for the on and off states. Changing them affects only images created afterwards.
    ''' </summary>
    Public CMD_BaseForeColor As Color = Color.Black
    Public CMD_IconColor_On_ As Color = Color.Black
    Public CMD_IconColor_Off As Color = Color.Gray
    Public STS_BaseForeColor As Color = Color.Black
    Public STS_IconColor_On_ As Color = Color.Black
    Public STS_IconColor_Off As Color = Color.Gray

#End Region

#Region "Bottoni"
    ''' <summary>
    ''' Produces a 60x40 copy of the image with CMD_BaseForeColor pixels recolored to the on or off
    ''' color. Any mode other than ON_ uses the off color.
    ''' </summary>
    Friend Function GetResource_Cmd(ByVal cImg As System.Drawing.Image, ByVal eMode As eHMI_ImgMode) As System.Drawing.Image
        If eMode = eHMI_ImgMode.ON_ Then
            Return GetChangedImage(cImg, CMD_BaseForeColor, CMD_IconColor_On_, 60, 40)
        Else
            Return GetChangedImage(cImg, CMD_BaseForeColor, CMD_IconColor_Off, 60, 40)
        End If
    End Function
    ''' <summary>
    ''' Icon variant: converts the icon to a bitmap, then applies the same recoloring and size.
    ''' </summary>
    Friend Function GetResource_Cmd(ByVal cImg As System.Drawing.Icon, ByVal eMode As eHMI_ImgMode) As System.Drawing.Image
        If eMode = eHMI_ImgMode.ON_ Then
            Return GetChangedImage(cImg.ToBitmap, CMD_BaseForeColor, CMD_IconColor_On_, 60, 40)
        Else
            Return GetChangedImage(cImg.ToBitmap, CMD_BaseForeColor, CMD_IconColor_Off, 60, 40)
        End If
    End Function
#End Region

#Region "Status"
    Friend Function GetResource_Sts(ByVal cImg As System.Drawing.Image, ByVal eMode As eHMI_ImgMode) As System.Drawing.Image
        If eMode = eHMI_ImgMode.ON_ Then
            Return GetChangedImage(cImg, STS_BaseForeColor, STS_IconColor_On_, 60, 40)
        Else
            Return GetChangedImage(cImg, STS_BaseForeColor, STS_IconColor_Off, 60, 40)
        End If
    End Function
    Friend Function GetResource_Sts(ByVal cImg As System.Drawing.Icon, ByVal eMode As eHMI_ImgMode) As System.Drawing.Image
        If eMode = eHMI_ImgMode.ON_ Then
            Return GetChangedImage(cImg.ToBitmap, STS_BaseForeColor, STS_IconColor_On_, 60, 40)
        Else
            Return GetChangedImage(cImg.ToBitmap, STS_BaseForeColor, STS_IconColor_Off, 60, 40)
        End If
    End Function
    ''' <summary>
    ''' Always uses the on color, at a size the caller chooses.
    ''' </summary>
    Friend Function GetResource_Sts(ByVal cImg As System.Drawing.Image, ByVal W As UInt32, ByVal H As UInt32) As System.Drawing.Image
        Return GetChangedImage(cImg, STS_BaseForeColor, STS_IconColor_On_, W, H)
    End Function
    Friend Function GetResource_Sts(ByVal cImg As System.Drawing.Icon, ByVal W As UInt32, ByVal H As UInt32) As System.Drawing.Image
        Return GetChangedImage(cImg.ToBitmap, STS_BaseForeColor, STS_IconColor_On_, W, H)
    End Function
#End Region

    ''' <summary>
    ''' Draws the source scaled into a new W by H bitmap through a one-entry ColorMap, which
    ''' replaces every pixel exactly matching iOld with iNew. High-quality bicubic resampling is
    ''' used. The whole source rectangle is stretched onto the whole target, so the aspect ratio is
    ''' not preserved. The caller owns the returned bitmap.
    ''' </summary>
    Public Function GetChangedImage(ByRef cImg As System.Drawing.Image, ByRef iOld As Color,
                                           ByRef iNew As Color, ByRef W As Int16, ByRef H As Int16) As System.Drawing.Image
        ' Declare an array of one ColorMap.

        Dim remapTable(0) As Imaging.ColorMap
        Dim colorMap As Imaging.ColorMap = New Imaging.ColorMap()
        Dim bmDraw As System.Drawing.Bitmap
        Dim W0, H0 As Int16
        remapTable(0) = colorMap
        bmDraw = New System.Drawing.Bitmap(W, H)
        ' Create a ColorMap.
        remapTable(0).OldColor = iOld
        remapTable(0).NewColor = iNew
        If cImg Is Nothing Then
            W0 = W
            H0 = H
        Else
            W0 = cImg.Width
            H0 = cImg.Height
        End If
        ' Create a destination rectangle.
        Dim destRect As System.Drawing.Rectangle = New Rectangle(0, 0, W, H)
        ' Create an ImageAttributes object and set its color remap table.
        Using imageAtt As System.Drawing.Imaging.ImageAttributes = New Imaging.ImageAttributes
            imageAtt.SetRemapTable(remapTable)
            Using grDraw As Graphics = System.Drawing.Graphics.FromImage(bmDraw)
                grDraw.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                grDraw.PixelOffsetMode = Drawing2D.PixelOffsetMode.HighQuality
                grDraw.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
                grDraw.DrawImage(cImg, destRect, 0, 0, W0, H0, GraphicsUnit.Pixel, imageAtt)
            End Using
        End Using
        Return bmDraw
    End Function

    ''' <summary>
    ''' Loads the named resource image, adds it to g_Img under ID "01" with empty text, then
    ''' disposes the loaded image. The overload below does the same with a caller-given ID and text.
    ''' </summary>
    Private Sub UI_AddImage(ByRef eType As eHMI_ImgType, ByRef eMode As eHMI_ImgMode, ByRef eID As eHMI_Img, ByRef sImg As String)
        Dim objImage = CType(m_ResMan.GetObject(sImg), Image)
        With g_Img
            .AddImage(eType, "01", "", eMode, eID, objImage, 0, 0)
        End With
        objImage.Dispose()
    End Sub
    Private Sub UI_AddImage(ByRef eType As eHMI_ImgType, ByRef eMode As eHMI_ImgMode, ByRef sID As String, ByRef sMsg As String, ByRef eID As eHMI_Img, ByRef sImg As String)
        Dim objImage = CType(m_ResMan.GetObject(sImg), Image)
        With g_Img
            .AddImage(eType, sID, sMsg, eMode, eID, objImage, 0, 0)
        End With
        objImage.Dispose()
    End Sub

    ''' <summary>
    ''' Rebuilds the image collection from scratch. The old collection is cleared and dropped, and a
    ''' full garbage collection runs so the old images are finalized before new ones load. Some enum
    ''' entries reuse one resource image, such as Srv_OK for both Srv_OK and GRD_V. A failure stops
    ''' loading at that entry, leaving later entries unloaded, and only beeps.
    ''' </summary>
    Public Sub UI_PrepImg()
        Try
            g_Img.IMG.Clear()
            g_Img.IMG = Nothing
            GC.Collect()
            GC.WaitForPendingFinalizers()

            g_Img.IMG = New Microsoft.VisualBasic.Collection
            UI_AddImage(eHMI_ImgType.eCmd, eHMI_ImgMode.ON_, "", "", eHMI_Img.Srv_Blank, "Srv_Blank")
            UI_AddImage(eHMI_ImgType.eCmd, eHMI_ImgMode.ON_, "0001", My.Resources.sTooltipBackup, eHMI_Img.Srv_Backup, "Srv_Backup")
            UI_AddImage(eHMI_ImgType.eCmd, eHMI_ImgMode.ON_, "0002", "Srv_Collapse ", eHMI_Img.Srv_Collapse, "Srv_Collapse")
            UI_AddImage(eHMI_ImgType.eCmd, eHMI_ImgMode.ON_, "0003", My.Resources.sTooltipConnect, eHMI_Img.Srv_Connect, "Srv_Connect")
            UI_AddImage(eHMI_ImgType.eCmd, eHMI_ImgMode.ON_, "0004", My.Resources.sTooltipDisconnect, eHMI_Img.Srv_Disconnect, "Srv_Disconnect")
            UI_AddImage(eHMI_ImgType.eCmd, eHMI_ImgMode.ON_, "0005", My.Resources.sError, eHMI_Img.Srv_Error, "Srv_Error")
            UI_AddImage(eHMI_ImgType.eCmd, eHMI_ImgMode.ON_, "0006", My.Resources.sShowDetails, eHMI_Img.Srv_EventViewer, "Srv_EventViewer")
            UI_AddImage(eHMI_ImgType.eCmd, eHMI_ImgMode.ON_, "0007", "Srv_Expand ", eHMI_Img.Srv_Expand, "Srv_Expand")
            UI_AddImage(eHMI_ImgType.eCmd, eHMI_ImgMode.ON_, "0008", "Srv_Find", eHMI_Img.Srv_Find, "Srv_Find")
            UI_AddImage(eHMI_ImgType.eCmd, eHMI_ImgMode.ON_, "0009", My.Resources.sTooltipFWUpgrade, eHMI_Img.Srv_Fw_Up, "Srv_Fw_Up")
            UI_AddImage(eHMI_ImgType.eCmd, eHMI_ImgMode.ON_, "0010", My.Resources.sTooltipInfo, eHMI_Img.Srv_Information, "Srv_Information")
            UI_AddImage(eHMI_ImgType.eCmd, eHMI_ImgMode.ON_, "0011", My.Resources.sTooltipCancel, eHMI_Img.Srv_KO, "Srv_KO")
            UI_AddImage(eHMI_ImgType.eCmd, eHMI_ImgMode.ON_, "0012", My.Resources.sTooltipSave, eHMI_Img.Srv_OK, "Srv_OK")
            UI_AddImage(eHMI_ImgType.eCmd, eHMI_ImgMode.ON_, "0013", My.Resources.sTooltipPrevious, eHMI_Img.Srv_Prec, "Srv_Prec")
            UI_AddImage(eHMI_ImgType.eCmd, eHMI_ImgMode.ON_, "0014", "My.Resources.sTooltip", eHMI_Img.Srv_Question, "Srv_Question")
            UI_AddImage(eHMI_ImgType.eCmd, eHMI_ImgMode.ON_, "0015", My.Resources.sTooltipRestore, eHMI_Img.Srv_Restore, "Srv_Restore")
            UI_AddImage(eHMI_ImgType.eCmd, eHMI_ImgMode.ON_, "0016", My.Resources.sTooltipSetup, eHMI_Img.Srv_Setup, "Srv_Setup")
            UI_AddImage(eHMI_ImgType.eCmd, eHMI_ImgMode.ON_, "0017", My.Resources.sTooltipNext, eHMI_Img.Srv_Succ, "Srv_Succ")
            UI_AddImage(eHMI_ImgType.eCmd, eHMI_ImgMode.ON_, "0018", "USB", eHMI_Img.Srv_UsbKey, "Srv_UsbKey")
            UI_AddImage(eHMI_ImgType.eCmd, eHMI_ImgMode.ON_, "0019", My.Resources.sTooltipLogin, eHMI_Img.Srv_User, "Srv_User")
            UI_AddImage(eHMI_ImgType.eCmd, eHMI_ImgMode.ON_, "0020", My.Resources.sTooltipViewer, eHMI_Img.Srv_Viewer, "Srv_Viewer")
            UI_AddImage(eHMI_ImgType.eCmd, eHMI_ImgMode.ON_, "0021", "Srv_Warning ", eHMI_Img.Srv_Warning, "Srv_Warning")

            UI_AddImage(eHMI_ImgType.eCmd, eHMI_ImgMode.ON_, "0022", "Search VMLink ", eHMI_Img.VMLink_Search, "Cmd_xx_VMLinkSearch")
            UI_AddImage(eHMI_ImgType.eCmd, eHMI_ImgMode.ON_, "0023", "VMLink signal ON ", eHMI_Img.VMLink_SignalOn, "Cmd_xx_VMLinkSignalOn")
            UI_AddImage(eHMI_ImgType.eCmd, eHMI_ImgMode.ON_, "0024", "VMLink signal OFF ", eHMI_Img.VMLink_SignalOff, "Cmd_xx_VMLinkSignalOff")
            UI_AddImage(eHMI_ImgType.eCmd, eHMI_ImgMode.ON_, "0025", "Apply mods on VMLink ", eHMI_Img.VMLink_Apply, "Cmd_xx_VMLinkApply")
            UI_AddImage(eHMI_ImgType.eCmd, eHMI_ImgMode.ON_, "0026", "VMLink setup ", eHMI_Img.VMLink_Setup, "Cmd_xx_VMLinkSetup")
            UI_AddImage(eHMI_ImgType.eCmd, eHMI_ImgMode.ON_, "0027", "Stop VMLink search  ", eHMI_Img.VMLink_SearchStop, "Cmd_xx_VMLinkSearchStop")

            UI_AddImage(eHMI_ImgType.eCmd, eHMI_ImgMode.ON_, "0028", My.Resources.sTooltipRestore, eHMI_Img.GRD_V, "Srv_OK")
            UI_AddImage(eHMI_ImgType.eCmd, eHMI_ImgMode.ON_, "0029", My.Resources.sTooltipCancel, eHMI_Img.GRD_X, "Srv_KO")
            UI_AddImage(eHMI_ImgType.eCmd, eHMI_ImgMode.ON_, "0030", My.Resources.sTooltipLogin, eHMI_Img.GRD_R, "Srv_User")
            UI_AddImage(eHMI_ImgType.eCmd, eHMI_ImgMode.ON_, "0031", "Search VMLink ", eHMI_Img.IMG_CON, "Cmd_xx_VMLinkSearch")
            UI_AddImage(eHMI_ImgType.eCmd, eHMI_ImgMode.ON_, "0032", "Stop VMLink search  ", eHMI_Img.IMG_DISC, "Cmd_xx_VMLinkSearchStop")
            UI_AddImage(eHMI_ImgType.eCmd, eHMI_ImgMode.ON_, "0033", "VMLink setup ", eHMI_Img.IMG_CONFIG, "Cmd_xx_VMLinkSetup")
            UI_AddImage(eHMI_ImgType.eCmd, eHMI_ImgMode.ON_, "0034", "VMLink signal ON ", eHMI_Img.IMG_SIGNAL1, "Cmd_xx_VMLinkSignalOn")
            UI_AddImage(eHMI_ImgType.eCmd, eHMI_ImgMode.ON_, "0035", "VMLink signal OFF ", eHMI_Img.IMG_SIGNAL2, "Cmd_xx_VMLinkSignalOff")
            UI_AddImage(eHMI_ImgType.eCmd, eHMI_ImgMode.ON_, "0036", My.Resources.sTooltipFWUpgrade, eHMI_Img.ImgUpdate, "Srv_Fw_Up")
            UI_AddImage(eHMI_ImgType.eCmd, eHMI_ImgMode.ON_, "0037", My.Resources.sTooltipCancel, eHMI_Img.ImgCancel, "Srv_KO")
            UI_AddImage(eHMI_ImgType.eCmd, eHMI_ImgMode.ON_, "0038", My.Resources.sTooltipLogin, eHMI_Img.ImgKey, "Srv_User")
        Catch ex As Exception
            DebugAssert(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Assigns the image to the control when it is a MasterEnableButton or a Button. A tooltip is
    ''' set only if the image has text and sShowToolTip is True; otherwise any existing tooltip is
    ''' removed. bShowImg adds the image to the tooltip. Any error, including a missing key, only
    ''' beeps.
    ''' </summary>
    Public Sub ConfigureObject(ByVal cTT As CToolTip, ByVal cCtl As Control, ByVal eID As eHMI_Img, Optional ByRef sTit As String = "", Optional ByVal bShowImg As Boolean = False, Optional sShowToolTip As Boolean = True)
        Try
            Dim cImg As CImage
            ' The key is the enum value padded to at least three digits, an underscore, then the
            ' member name. A member with value 7 named X gives "007_X". The GetResource overloads
            ' below build the same key.
            Dim sCont As String = Format(CType(eID, UInt64), "000") & "_" & eID.ToString
            cImg = GetResource(sCont)
            If TypeOf cCtl Is MasterEnableButton Then
                CType(cCtl, MasterEnableButton).Image = cImg.Image
            ElseIf TypeOf cCtl Is Button Then
                CType(cCtl, Button).Image = cImg.Image
            End If

            If cImg.TT <> "" And sShowToolTip Then
                If bShowImg Then
                    cTT.SetToolTip(cCtl, cImg.Id, cImg.TT, sTit, cImg.Image)
                Else
                    cTT.SetToolTip(cCtl, cImg.Id, cImg.TT, sTit)
                End If
            Else
                cTT.RemoveToolTip(cCtl)
            End If
        Catch ex As Exception
            DebugAssert()
        End Try
    End Sub
    ''' <summary>
    ''' Raw lookup by key. The VB Collection throws when the key is absent.
    ''' </summary>
    Public Function GetResource(ByVal sID As String) As CImage
        Return CType(g_Img.IMG.Item(sID), CImage)
    End Function

    ''' <summary>
    ''' Builds the same key format as ConfigureObject. The resizing itself is done by
    ''' CImage.Rescaled.
    ''' </summary>
    Public Function GetResourceRecaled(ByVal eID As eHMI_Img, ByVal Size As Size, ByVal bgColor As Color) As Image
        Dim sCont As String = Format(CType(eID, UInt64), "000") & "_" & eID.ToString
        Dim cImg As CImage = CType(g_Img.IMG.Item(sCont), CImage)
        Return cImg.Rescaled(Size, bgColor)
    End Function
    Public Function GetResourceIcon(ByVal eID As eHMI_Img, ByVal Size As Size, ByVal bgColor As Color) As Icon
        Dim sCont As String = Format(CType(eID, UInt64), "000") & "_" & eID.ToString
        Dim cImg As CImage = CType(g_Img.IMG.Item(sCont), CImage)
        Return cImg.Icon(Size, bgColor)
    End Function
    Public Function GetResource(ByVal eID As eHMI_Img) As System.Drawing.Image
        Dim sCont As String = Format(CType(eID, UInt64), "000") & "_" & eID.ToString
        Dim cImg As CImage = CType(g_Img.IMG.Item(sCont), CImage)
        Return cImg.Image
    End Function

#End Region

#Region "Gestione Settings"
    Public g_ConnMode As eConnMode
    Public g_ConnType As Byte
    Public g_COMPort_, g_COMBaud_ As String
    Public g_TCP_IP__ As String
    Public g_CmdPort_ As Integer
    ''' <summary>
    ''' Created by InitApp and Nothing until it has run. LoadSettings, SaveSettings and InitLog all
    ''' depend on them.
    ''' </summary>
    Public cVMSys As VMSystem
    Public cDevsStrums As VMInstruments.Instruments
    Public cIni As clsIniFile

    Public g_Caption As String
    Public g_BackupDllVersion As String
    Public g_AnalysisDllVersion As String
    Public g_AppVersion As String

    ''' <summary>
    ''' Set by InitApp to the thread that called it.
    ''' </summary>
    Public g_MainThread As Threading.Thread

    ''' <summary>
    ''' Reads connection settings with defaults COM1, 115200, an empty address and port 4000. Type
    ''' defaults to 6 and selects the connection mode. A type matching no case leaves g_ConnMode as
    ''' it was. A non-numeric Type or Port makes Parse throw out of this method. The system type is
    ''' set last, from the System key.
    ''' </summary>
    Public Sub LoadSettings()
        Dim sPort As String = cIni.GetString("Settings", "Com", "COM1")
        Dim sBaud As String = cIni.GetString("Settings", "Baud", "115200")
        Dim sIp As String = cIni.GetString("Settings", "TCP/IP", "")
        Dim sTcpPort As String = cIni.GetString("Settings", "Port", "4000")
        Dim sType As String = cIni.GetString("Settings", "Type", 6)

        g_ConnType = Byte.Parse(sType)
        Select Case g_ConnType
            Case VMInstruments.ConnType.Local
                g_ConnMode = eConnMode.eConn_Loc
            Case VMInstruments.ConnType.TelnetBridge, VMInstruments.ConnType.TelnetService
                g_ConnMode = eConnMode.eConn_TCP
            Case VMInstruments.ConnType.Com
                g_ConnMode = eConnMode.eConn_485
            Case VMInstruments.ConnType.VMStudioBridge, VMInstruments.ConnType.VMStudioService, _
                    VMInstruments.ConnType.DpmCs, VMInstruments.ConnType.DpmFt232_vm15, _
                    VMInstruments.ConnType.DpmFt232_vm25
                g_ConnMode = eConnMode.eConn_TCP
        End Select
        g_TCP_IP__ = sIp
        g_COMPort_ = sPort
        g_COMBaud_ = sBaud
        g_CmdPort_ = Integer.Parse(sTcpPort)
        g_ShowToolTips = cIni.GetBoolean("Settings", "ToolTip", True)
        cVMSys.SystemType(False) = GetSettingVMMode()
    End Sub

    ''' <summary>
    ''' The match ignores case, so "vm15" and "VM15" are read alike. AUTO and any unrecognized text
    ''' both give UnKnown.
    ''' </summary>
    Public Function GetSettingVMMode() As VMInstruments.eSystemType
        Dim sRet As VMInstruments.eSystemType = VMInstruments.eSystemType.UnKnown
        Select Case cIni.GetString("Settings", "System", "AUTO").ToUpper
            Case "AUTO" : sRet = VMInstruments.eSystemType.UnKnown
            Case "VM15" : sRet = VMInstruments.eSystemType.VM15
            Case "VM25" : sRet = VMInstruments.eSystemType.VM25
            Case Else : sRet = VMInstruments.eSystemType.UnKnown
        End Select
        Return sRet
    End Function
    ''' <summary>
    ''' Writes every value LoadSettings reads. UnKnown is stored as AUTO, so the next load returns
    ''' UnKnown again.
    ''' </summary>
    Public Sub SaveSettings()
        cIni.WriteString("Settings", "Com", g_COMPort_)
        cIni.WriteString("Settings", "Baud", g_COMBaud_)
        cIni.WriteString("Settings", "TCP/IP", g_TCP_IP__)
        cIni.WriteString("Settings", "Port", CStr(g_CmdPort_))
        cIni.WriteString("Settings", "Type", CStr(g_ConnType))
        cIni.WriteBoolean("Settings", "ToolTip", g_ShowToolTips)
        Select Case cVMSys.SystemType(False)
            Case VMInstruments.eSystemType.VM15 : cIni.WriteString("Settings", "System", "VM15")
            Case VMInstruments.eSystemType.VM25 : cIni.WriteString("Settings", "System", "VM25")
            Case Else : cIni.WriteString("Settings", "System", "AUTO")
        End Select
    End Sub

#End Region

#Region "Select combo"
    ''' <summary>
    ''' Shows a modal combo dialog centered on owner. indexInit -1 starts with nothing selected. If
    ''' the dialog closes with anything other than OK, Default is returned unchanged.
    ''' </summary>
    Private Function SelectCombo(owner As Form, Title As String, Description As String, Labels As List(Of String), Values As List(Of Object), Optional indexInit As Int32 = -1, Optional [Default] As Object = Nothing) As Object
        Dim dlg As New DialogCombo(Title, Labels, Values, Description)
        Dim selValue As Object = [Default]
        dlg.ComboChoise.SelectedIndex = indexInit
        dlg.StartPosition = FormStartPosition.CenterParent
        If dlg.ShowDialog(owner) = DialogResult.OK Then
            selValue = dlg.SelectedItem.Value
        End If
        Return selValue
    End Function

    ''' <summary>
    ''' Array overload: copies labels and values into lists and delegates to the list version. Both
    ''' arrays must be non-null, since AddRange rejects Nothing.
    ''' </summary>
    Public Function SelectCombo(owner As Form, Title As String, Description As String, Labels As String(), Values As Object(), Optional indexInit As Int32 = -1, Optional [Default] As Object = Nothing) As Object
        Dim lLabels As New List(Of String)
        Dim lValues As New List(Of Object)
        lLabels.AddRange(Labels)
        lValues.AddRange(Values)
        Return SelectCombo(owner, Title, Description, lLabels, lValues, indexInit, [Default])
    End Function
#End Region

    ''' <summary>
    ''' Checks whether an update file fits the system type. For .bsupd, a name starting with pan
    ''' must contain pan15 for VM15 or pan25 for VM25, and fails for any other system; names not
    ''' starting with pan pass. For .bspkg, a zip archive passes unless its first entry starting
    ''' with pan fails the same test. Other extensions, and a .bspkg that is not a zip, give False.
    ''' </summary>
    Public Function CheckUpdFileContent(sys As VMInstruments.eSystemType, FileName As String) As Boolean
        Dim bRet As Boolean = False
        Select Case IO.Path.GetExtension(FileName).ToLower
            Case ".bsupd"
                If FileName.ToLower.StartsWith("pan") Then
                    Select Case sys
                        Case VMInstruments.eSystemType.VM15
                            bRet = FileName.ToLower.Contains("pan15")
                        Case VMInstruments.eSystemType.VM25
                            bRet = FileName.ToLower.Contains("pan25")
                    End Select
                Else
                    bRet = True
                End If

            Case ".bspkg"
                If Ionic.Zip.ZipFile.IsZipFile(FileName) Then
                    Using zip As New Ionic.Zip.ZipFile(FileName)
                        Dim lst As New List(Of String)
                        For Each entry In zip.EntryFileNames
                            lst.Add(entry)
                        Next
                        ' Example: a VM25 package holding pan15_main.bsupd returns False, because
                        ' the entry name is checked as a .bsupd file. An entry starting with pan
                        ' but carrying another extension also returns False.
                        Dim fileFound = lst.Find(Function(f As String) f.ToLower.StartsWith("pan"))
                        If fileFound IsNot Nothing AndAlso fileFound.Length > 0 Then
                            bRet = CheckUpdFileContent(sys, fileFound)
                        Else
                            bRet = True
                        End If
                    End Using
                End If
        End Select
        Return bRet
    End Function

#Region "Resize"
    ''' <summary>
    ''' Ratio of the screen DPI to RefererDPI, recomputed only when the horizontal DPI differs. At
    ''' 120 DPI against 96, both factors are 1.25.
    ''' </summary>
    Public Function GetDPIFactor(Optional RefererDPI As Integer = 96) As SizeF
        Dim sRet As New SizeF(1, 1)
        If RefererDPI <> GetDPI.Width Then
            sRet = New SizeF(GetDPI.Width / RefererDPI, GetDPI.Height / RefererDPI)
        End If
        Return sRet
    End Function
    ''' <summary>
    ''' Measures DPI through the Graphics of a temporary form that is never shown; both are disposed
    ''' before returning.
    ''' </summary>
    Public Function GetDPI() As SizeF
        Dim sRet As SizeF
        Using frm As New Form
            Using objGraph = frm.CreateGraphics
                sRet = New SizeF(objGraph.DpiX, objGraph.DpiY)
            End Using
        End Using
        Return sRet
    End Function
    ''' <summary>
    ''' Divides each child's font size by the horizontal DPI factor and recurses into nested
    ''' children; obj's own font is left unchanged. Example: a 9-point font at 120 DPI becomes 9 /
    ''' 1.25 = 7.2 points. Each further call divides again.
    ''' </summary>
    Public Sub ResizeFontControls(obj As Control)
        For Each c As Control In obj.Controls
            Dim ft As Font = c.Font
            c.Font = New Font(ft.FontFamily, ft.Size / GetDPIFactor().Width, ft.Style, ft.Unit)
            If c.Controls.Count > 0 Then
                ResizeFontControls(c)
            End If
        Next
    End Sub
#End Region

End Module
