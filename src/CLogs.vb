' Appends timestamped, tab-separated lines to daily log files in a work folder, can mirror each
' line to a named pipe, and can prune old files. The file name comes from a format string whose
' {0} becomes the date as yyMMdd. When MaxSizeOfFile is set, a full file rolls over to names
' ending in _1, _2 and so on. After each WriteLog, if MaxDayHistory is positive, files matching
' the name pattern that are older than that many days are deleted. The pipe appender is created
' and started in the constructor and is stopped by the public Dispose.
Imports System.IO
Public Class CLogs
    Implements IDisposable
    Dim _WorkDirecotry As String = Path.Combine(My.Application.Info.DirectoryPath, My.Settings.LOGS_FOLDER)
    Dim _FileName As String = "Log_{0}.txt"
    ''' <summary>
    ''' 0 means there is no size limit, so the date name alone is used.
    ''' </summary>
    Dim _MaxSizeFile As Long = 0
    ''' <summary>
    ''' 0 disables pruning of old files.
    ''' </summary>
    Dim _MaxDayHistory As Long = 0
    Dim _FullNameFile As String = ""
    Dim _PipeLog As NamedPipeRawLogAppender

    Dim _PrintDate As Boolean = True

    ''' <summary>
    ''' Work_Folder replaces the default folder only when CheckFolder succeeds. Otherwise the error
    ''' goes to the event log and the default folder stays in use.
    ''' </summary>
    Public Sub New(Optional Work_Folder As String = Nothing, Optional PipeName As String = Nothing, Optional MaxDaySave As Integer = 0, Optional FileNameFormat As String = Nothing)
        _MaxDayHistory = CType(MaxDaySave, Long)
        If Work_Folder IsNot Nothing AndAlso Work_Folder.Length > 0 Then
            If Not CheckFolder(Work_Folder) Then
                EventLog.WriteEntry(My.Application.Info.AssemblyName, "Error Make Work Folder", Diagnostics.EventLogEntryType.Error)
                Debug.Print("Error Make Work Folder")
            Else
                _WorkDirecotry = Work_Folder
            End If
        End If
        If FileNameFormat IsNot Nothing Then
            _FileName = FileNameFormat
        End If

        If PipeName IsNot Nothing Then
            _PipeLog = New NamedPipeRawLogAppender(PipeName, NamedPipeRawLogAppender.PipeDirection.Duplex)
            _PipeLog.Start()
        End If

    End Sub

    Public Sub OutputNamedPipeLog(ByVal Description As String, Optional ByVal Section As String = "", Optional ByVal Options() As String = Nothing)
        If _PipeLog IsNot Nothing AndAlso _PipeLog.Running Then
            Dim opt As String = ""
            If Options IsNot Nothing Then
                opt = String.Join(vbTab, Options)
            End If
            ' The literal \t pairs are replaced with real tabs, because VB strings do not
            ' interpret backslash escapes. The placeholders put the section before the
            ' description.
            Dim str As String = String.Format("[{0}][{2}]\t{1}\t{3}", GetInstantTime, Description, Section, opt).Replace("\t", vbTab)
            _PipeLog.Append(str)
        End If
    End Sub
    Public Sub OutputNamedPipeChar(ByVal s As String)
        If _PipeLog IsNot Nothing AndAlso _PipeLog.Running Then
            _PipeLog.AppendChar(s)
        End If
    End Sub

    Private Function GetFileToRemove(ByVal Path As String, Optional ByVal FileName As String = "Log_{0}.txt", Optional ByVal MaxDay As Long = 0) As List(Of FileInfo)
        Dim lr As New List(Of FileInfo)

        ' String.Format turns "Log_{0}.txt" into the pattern "Log_*.txt", so only files produced
        ' by this name format are matched.
        Dim list() As String = System.IO.Directory.GetFiles(Path, String.Format(FileName, "*"))
        For Each sFile In list
            Dim f As New FileInfo(sFile)
            ' Whole days are counted from the creation date. With MaxDay 7, a file created 8 days
            ' ago is removed and one created 7 days ago is kept.
            If DateDiff(DateInterval.Day, f.CreationTime, Now.Date) > MaxDay Then
                lr.Add(f)
            End If
        Next
        GetFileToRemove = lr

    End Function
    ''' <summary>
    ''' A missing or unreadable file yields 0, so it counts as having room.
    ''' </summary>
    Private Function GetFileSize(ByVal FileName As String) As Long
        Dim r As Long = 0
        Try
            Dim FI As New System.IO.FileInfo(FileName)
            r = FI.Length
        Catch ex As Exception
            r = 0
        End Try

        Return r
    End Function
    ''' <summary>
    ''' With a limit of 1000 bytes and a 1500-byte base file, the loop tries the _1 name. It stops
    ''' at the first name that does not exist or whose size is within the limit; otherwise it tries
    ''' _2, and so on.
    ''' </summary>
    Private Function GetFullNameFile() As String
        Dim r As String = _WorkDirecotry & System.IO.Path.DirectorySeparatorChar & String.Format(_FileName, Now.ToString("yyMMdd"))
        If _MaxSizeFile > 0 Then
            If File.Exists(r) Then
                Dim i As Long = 1
                Dim size As Long = GetFileSize(r)
                While size > _MaxSizeFile
                    r = _WorkDirecotry & System.IO.Path.DirectorySeparatorChar & String.Format(_FileName, Now.ToString("yyMMdd") & "_" & i)
                    If Not File.Exists(r) Then Exit While
                    i += 1
                    size = GetFileSize(r)
                End While
            End If
        End If
        GetFullNameFile = r
    End Function
    Public Sub WriteLog(ByVal Description As String, Optional ByVal Section As String = "", Optional ByVal Options() As String = Nothing, Optional ByVal StringPadSection As Integer = 0)
        ' The target is resolved on every call, so a date change or a size rollover takes effect
        ' at the next line written.
        _FullNameFile = GetFullNameFile()
        Try
            Using SW As System.IO.StreamWriter = New StreamWriter(_FullNameFile, True, System.Text.Encoding.UTF8)
                Dim opt As String = ""
                Dim sPrinter As String
                If Options IsNot Nothing Then
                    opt = String.Join(vbTab, Options)
                End If
                If StringPadSection <> 0 Then Section = Section.PadRight(StringPadSection)
                sPrinter = String.Format("{0}\t[{1}]\t{2}\t{3}", IIf(_PrintDate, "[" & GetInstantTime() & "]", ""), Section, Description, opt).Replace("\t", vbTab)
                SW.WriteLine(sPrinter)
                Debug.Print(sPrinter)
                SW.Close()
                ' The pipe receives the same description, the padded section and the options, but
                ' gets its own timestamp format.
                OutputNamedPipeLog(Description, Section, Options)
            End Using
        Catch ex As Exception
            ' Write failures are reported to the event log and are never thrown to the caller.
            EventLog.WriteEntry(My.Application.Info.AssemblyName, ex.Message, Diagnostics.EventLogEntryType.Error)
            Debug.Print(ex.ToString)
        End Try
        If (_MaxDayHistory > 0) Then
            ' Pruning is skipped while the folder holds at most one file of any name.
            If System.IO.Directory.GetFiles(_WorkDirecotry).Length > 1 Then
                For Each f In GetFileToRemove(_WorkDirecotry, _FileName, _MaxDayHistory)
                    Try
                        f.Delete()
                    Catch ex As Exception
                        EventLog.WriteEntry(My.Application.Info.AssemblyName, ex.Message, Diagnostics.EventLogEntryType.Error)
                        Debug.Print(ex.ToString)
                    End Try
                Next
            End If
        End If
    End Sub
    ReadOnly Property PipeName As String
        Get
            If _PipeLog IsNot Nothing Then
                ' Prefixes the local pipe namespace, so clients get the full path to open.
                Return "\\.\pipe\" & _PipeLog.PipeName
            Else
                Return ""
            End If

        End Get
    End Property
    ReadOnly Property PipeStreamer As IO.Stream
        Get
            Return _PipeLog
        End Get
    End Property
    Public Property PrintDate As Boolean
        Get
            Return _PrintDate
        End Get
        Set(value As Boolean)
            _PrintDate = value
        End Set
    End Property

    ReadOnly Property FullFileName As String
        Get
            ' The cached name is refreshed only here when empty, or on each WriteLog, so between
            ' writes it can lag a date or size rollover.
            If _FullNameFile Is Nothing OrElse _FullNameFile = "" Then
                _FullNameFile = GetFullNameFile()
            End If

            Return _FullNameFile
        End Get
    End Property
    Public Property WorkDirecotry As String
        Get
            Return _WorkDirecotry
        End Get
        Set(ByVal value As String)
            _WorkDirecotry = value
            _WorkDirecotry = _WorkDirecotry.Replace("/", Path.DirectorySeparatorChar).Replace("\", Path.DirectorySeparatorChar)
            ' Backslashes and forward slashes are normalized first, so "logs/app" becomes the
            ' application folder plus logs\app and is created. A drive path such as C:\logs also
            ' takes this branch, but Path.Combine returns a rooted second argument unchanged.
            If Not _WorkDirecotry.StartsWith(Path.DirectorySeparatorChar) Or Not Path.IsPathRooted(_WorkDirecotry) Then
                _WorkDirecotry = Path.Combine(My.Application.Info.DirectoryPath, _WorkDirecotry)
                If Not CheckFolder(_WorkDirecotry) Then Debug.Print("Folder Logs not maked!")
            End If
        End Set
    End Property
    Public Property FileName As String
        Get
            Return _FileName
        End Get
        Set(ByVal value As String)
            _FileName = value
        End Set
    End Property
    Public Property MaxSizeOfFile As Long
        Get
            Return _MaxSizeFile
        End Get
        Set(ByVal value As Long)
            _MaxSizeFile = value
        End Set
    End Property

    Public Property MaxDayHistory As Long
        Get
            Return _MaxDayHistory
        End Get
        Set(ByVal value As Long)
            _MaxDayHistory = value
        End Set
    End Property

    Private Function GetInstantTime() As String
        Dim sH, sM, sS, sMill As String
        sH = Now.Hour.ToString("00")
        sM = Now.Minute.ToString("00")
        sS = Now.Second.ToString("00")
        sMill = Now.Millisecond.ToString("000")
        ' The result has the form HH.mm.ss:fff, for example "09.05.03:007".
        GetInstantTime = sH & "." & sM & "." & sS & ":" & sMill
    End Function
    Private Function CheckFolder(Folder As String) As Boolean
        Dim sTmp As String = ""
        ' Paths of three characters or fewer return the default False without creating anything.
        If Folder.Length <= 3 Then
            Exit Function
        End If
        ' Separates the root: the \\server\ part for UNC paths, nothing for a leading separator,
        ' and otherwise the first two characters, such as "C:". For C:\a\b it then checks or
        ' creates C:\, C:\a\ and C:\a\b\ in turn.
        Dim sDev As String = IIf(Folder.StartsWith("\\"), Folder.Substring(0, Folder.IndexOf("\", 2) + 1), IIf(Folder.StartsWith(Path.DirectorySeparatorChar), "", Folder.Substring(0, 2)))
        If sDev <> "" Then Folder = Folder.Replace(sDev, "")
        Dim ap() As String = Folder.Split(Path.DirectorySeparatorChar)
        For Each s As String In ap
            sTmp = sTmp & s & "\"
            If Not Directory.Exists(sDev & sTmp) Then
                Try
                    If s <> "" Then Directory.CreateDirectory(sDev & sTmp)
                Catch ex As Exception
                    Return False
                End Try

            End If
        Next
        Return True
    End Function

#Region "IDisposable Support"
    Public Sub Dispose()

        Try
            If _PipeLog IsNot Nothing Then
                _PipeLog.Stop()
                _PipeLog.Dispose()
            End If
        Catch ex As Exception
            Debug.Print(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' This is the method that IDisposable maps to, and it has no body; the pipe is stopped only
    ''' through the public Dispose above.
    ''' </summary>
    Sub Dispose1() Implements IDisposable.Dispose

    End Sub
#End Region
End Class
