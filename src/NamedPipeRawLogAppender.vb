Imports System.IO.Pipes
Imports System.Threading
''' <summary>
''' A write-only stream served on a named pipe: a reader that connects to the pipe receives every
''' line appended from then on. One reader at a time; when it goes away the pipe waits for the next.
''' </summary>
Public Class NamedPipeRawLogAppender
    Inherits IO.Stream

    ''' <summary>
    ''' Each value equals the matching System.IO.Pipes.PipeDirection value, so Listen can cast m_Dir
    ''' straight to the library type when it creates the pipe.
    ''' </summary>
    Public Enum PipeDirection
        [In] = IO.Pipes.PipeDirection.In
        Out = IO.Pipes.PipeDirection.Out
        Duplex = IO.Pipes.PipeDirection.InOut
    End Enum

    Private ReadOnly m_Name As String
    Private ReadOnly m_Dir As PipeDirection
    ''' <summary>
    ''' Nothing while no reader is connected. Listen sets it once a reader connects; Write and Stop
    ''' set it back to Nothing, which lets Listen create the next pipe.
    ''' </summary>
    Private m_Pipe As NamedPipeServerStream
    Private m_Thread As Thread
    Private m_Running As Boolean

    Public Sub New(ByVal pipeName As String, ByVal dir As PipeDirection)
        m_Name = pipeName
        m_Dir = dir
    End Sub

    Public ReadOnly Property PipeName As String
        Get
            Return m_Name
        End Get
    End Property

    Public ReadOnly Property Running As Boolean
        Get
            Return m_Running
        End Get
    End Property

    Public Sub Start()
        ' A second Start while running does nothing, so there is never more than one listening
        ' thread per instance.
        If m_Running Then Return
        m_Running = True
        ' A background thread does not keep the process alive when the application exits.
        m_Thread = New Thread(AddressOf Listen) With {.IsBackground = True, .Name = "Pipe " & m_Name}
        m_Thread.Start()
    End Sub

    ''' <summary>
    ''' Waits for a reader, again each time the last one has gone.
    ''' </summary>
    Private Sub Listen()
        Do While m_Running
            Try
                If m_Pipe Is Nothing Then
                    ' maxNumberOfServerInstances of 1 allows one reader at a time.
                    ' WaitForConnection blocks this thread until a client opens the pipe, and only
                    ' then is the pipe published to Write.
                    Dim p As New NamedPipeServerStream(m_Name, CType(m_Dir, IO.Pipes.PipeDirection), 1)
                    p.WaitForConnection()
                    m_Pipe = p
                End If
            Catch ex As Exception
                Debug.Print(ex.Message)
            End Try
            ' The loop polls every 100 ms. A new pipe is created only after Write or Stop has
            ' cleared m_Pipe.
            Thread.Sleep(100)
        Loop
    End Sub

    Public Sub [Stop]()
        m_Running = False
        ' The field is cleared before the pipe is disposed, so calls to Write that start
        ' afterwards find Nothing and return.
        Dim p As NamedPipeServerStream = m_Pipe
        m_Pipe = Nothing
        If p IsNot Nothing Then p.Dispose()
    End Sub

    Public Sub Append(ByVal s As String)
        ' Append ends the text with CR LF. AppendChar writes the text exactly as given.
        AppendChar(s & vbCrLf)
    End Sub

    Public Sub AppendChar(ByVal s As String)
        ' The text is sent as UTF-8, so one character may take several bytes. For example, "é"
        ' becomes 2 bytes.
        Dim b As Byte() = Text.Encoding.UTF8.GetBytes(s)
        Write(b, 0, b.Length)
    End Sub

    Public Overrides Sub Write(buffer() As Byte, offset As Integer, count As Integer)
        Dim p As NamedPipeServerStream = m_Pipe
        ' With no reader connected, the data is dropped rather than buffered. A reader sees only
        ' what is written after it connects.
        If p Is Nothing Then Return
        Try
            p.Write(buffer, offset, count)
            ' Each write is flushed at once, so the reader does not wait for a buffer to fill.
            p.Flush()
        Catch ex As IO.IOException
            ' The reader has gone: wait for the next one.
            m_Pipe = Nothing
            p.Dispose()
        End Try
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        ' Disposing the stream also stops listening and closes the current pipe.
        [Stop]()
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' The stream is write-only. Read, Seek, SetLength, Length and Position throw
    ''' NotSupportedException, as Stream callers expect when CanRead and CanSeek are False.
    ''' </summary>
    Public Overrides ReadOnly Property CanRead As Boolean = False
    Public Overrides ReadOnly Property CanSeek As Boolean = False
    Public Overrides ReadOnly Property CanWrite As Boolean = True

    Public Overrides ReadOnly Property Length As Long
        Get
            Throw New NotSupportedException
        End Get
    End Property

    Public Overrides Property Position As Long
        Get
            Throw New NotSupportedException
        End Get
        Set(value As Long)
            Throw New NotSupportedException
        End Set
    End Property

    ''' <summary>
    ''' Nothing is left to flush here: Write already flushes the pipe on every call.
    ''' </summary>
    Public Overrides Sub Flush()
    End Sub

    Public Overrides Function Read(buffer() As Byte, offset As Integer, count As Integer) As Integer
        Throw New NotSupportedException
    End Function

    Public Overrides Function Seek(offset As Long, origin As IO.SeekOrigin) As Long
        Throw New NotSupportedException
    End Function

    Public Overrides Sub SetLength(value As Long)
        Throw New NotSupportedException
    End Sub
End Class
