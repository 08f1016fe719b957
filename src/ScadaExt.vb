' Turns the asynchronous calls of ScadaSvc.Scada into blocking ones. An upload posts the bytes
' with a WebClient to the service Url plus "/uploadfile". It then spins a DoEvents loop that shows
' estimated progress until the completion handler or an abort flag stops it. Validate and
' GetSectionData start their Async call with an AsyncResultData as user state, wait on its event
' up to Timeout and rethrow service errors. CancelLastPendingMethod uses the shared flags and
' m_lastResultData to stop whichever operation is being tracked, one at a time.
Imports System
Imports System.Net

Public Class ScadaExt : Inherits ScadaSvc.Scada

    ''' <summary>
    ''' Per-call token passed as user state, so CompletedHandler can store the completion arguments
    ''' and wake the waiting caller.
    ''' </summary>
    Private Class AsyncResultData
        Public CompletedEvent As System.Threading.EventWaitHandle
        Public AsyncResult As System.ComponentModel.AsyncCompletedEventArgs
    End Class

    Public Delegate Sub UploadProgressHandler(ByVal percentage As Integer)

    Private m_lastResultData As AsyncResultData

    ''' <summary>
    ''' Written by UploadFile_REST and the WebClient handlers. upload_started tells
    ''' CancelLastPendingMethod to abort the upload instead of a service call.
    ''' </summary>
    Private upload_started, upload_completed, upload_ok, upload_aborted As Boolean
    Private m_Last_Error As Exception = Nothing
    Private percentage As Integer


    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Drops one trailing slash, so "a/b/" becomes "a/b" and appending "/uploadfile" never doubles
    ''' it; an empty string comes back unchanged.
    ''' </summary>
    Private Function RemoveTrailingSlash(ByVal S As String)
        If Right(S, 1) = "/" Then
            Return Left(S, Len(S) - 1)
        Else
            Return S
        End If
    End Function

    ''' <summary>
    ''' Uploads size zero bytes through the byte-array UploadFile and logs the outcome; size 0 sends
    ''' an empty body.
    ''' </summary>
    Public Function UpEmptyFile(ByVal size As Integer) As Boolean
        UpEmptyFile = False

        Dim buffer_empty(size - 1) As Byte
        Array.Clear(buffer_empty, 0, size)
        If Me.UploadFile(buffer_empty) Then
            LogEvent("Clear RAM Swap Scada", EventLogEntryType.Information)
            UpEmptyFile = True
        Else
            LogEvent("Error clear RAM Swap Scada", EventLogEntryType.Warning)
            UpEmptyFile = False
        End If
    End Function
    ''' <summary>
    ''' WebClient raises this on the calling thread's synchronization context, so on the UI thread
    ''' it runs only during the upload loop's DoEvents calls. Success needs no error and no
    ''' cancellation.
    ''' </summary>
    Private Sub UploadCompletedHandler(ByVal sender As Object, ByVal e As System.Net.UploadDataCompletedEventArgs)
        upload_completed = True
        m_Last_Error = e.Error
        upload_ok = ((e.Error Is Nothing) And (e.Cancelled = False))
    End Sub

    Private Sub UploadProgressChangedHandler(ByVal sender As Object, ByVal e As System.Net.UploadProgressChangedEventArgs)
        percentage = e.ProgressPercentage
    End Sub
    Public ReadOnly Property LastError As Exception
        Get
            Return m_Last_Error
        End Get
    End Property

    ''' <summary>
    ''' All flags are reset first because the handlers and CancelLastPendingMethod share them. The
    ''' caller blocks, but the message loop keeps running.
    ''' </summary>
    Public Function UploadFile_REST(ByVal file As Byte(), Optional ByVal progress_handler As UploadProgressHandler = Nothing) As Boolean

        Dim progress_current_value As Integer
        Dim progress_target_value As Single
        Dim webClientUpload As System.Net.WebClient = New WebClient
        progress_current_value = 0
        upload_started = True
        upload_completed = False
        upload_aborted = False
        upload_ok = False
        percentage = 0
        m_Last_Error = Nothing
        AddHandler webClientUpload.UploadDataCompleted, AddressOf UploadCompletedHandler
        AddHandler webClientUpload.UploadProgressChanged, AddressOf UploadProgressChangedHandler

        webClientUpload.Headers.Add(HttpRequestHeader.ContentType, "application/octet-stream")
        webClientUpload.UploadDataAsync(New Uri(RemoveTrailingSlash(Me.Url) & "/uploadfile"), file)
        If progress_handler IsNot Nothing Then
            progress_handler.Invoke(0)
            Application.DoEvents()
        End If

        Do Until upload_completed Or upload_aborted
            Application.DoEvents()
            System.Threading.Thread.Sleep(100)

            ' The real percentage only gates the displayed value. Each pass of about 100 ms adds
            ' 0.28 up to 90, which takes about 322 passes or 32 seconds of sleep. The value then
            ' holds near 90 until the service reports 100 percent.
            If progress_target_value < 90 Or (percentage = 100 And progress_target_value < 100) Then progress_target_value += 0.28

            If progress_handler IsNot Nothing Then
                ' The handler fires only when the rounded value changes, about once every four
                ' passes.
                If progress_current_value <> CInt(progress_target_value) Then
                    progress_current_value = Math.Min(100, CInt(progress_target_value))
                    progress_handler.Invoke(progress_current_value)
                End If
            End If
        Loop

        ' After an abort the request is cancelled, and upload_ok stays False unless completion had
        ' already arrived.
        If upload_aborted Then
            webClientUpload.CancelAsync()
        Else
            If progress_handler IsNot Nothing Then
                progress_handler.Invoke(100)
                Application.DoEvents()
            End If
        End If

        ' Handlers are detached before disposal, so a late event from this client cannot change
        ' the flags of a later upload.
        RemoveHandler webClientUpload.UploadDataCompleted, AddressOf UploadCompletedHandler
        RemoveHandler webClientUpload.UploadProgressChanged, AddressOf UploadProgressChangedHandler
        webClientUpload.Dispose()
        upload_started = False
        Return upload_ok
    End Function

    Public Function UploadFile(ByVal fw As Firmware, Optional ByVal progress_handler As UploadProgressHandler = Nothing) As Boolean
        ' The size is formatted with the current culture's group separators, for example 123456 as
        ' "123,456" in English.
        LogEvent(String.Format("Upload Fw {2} [{0}], v{1}, {3} bytes", fw.FileName, fw.Version, fw.Instrument, fw.Bitstream.Length.ToString("N0", Globalization.CultureInfo.CurrentCulture)), EventLogEntryType.Information)

        Return UploadFile(fw.Bitstream, progress_handler)
    End Function

    Public Function UploadFile(ByVal file As Byte(), Optional ByVal progress_handler As UploadProgressHandler = Nothing) As Boolean
        Return UploadFile_REST(file, progress_handler)
    End Function

    ''' <summary>
    ''' AsyncResult is stored before the event is set, so the woken caller always finds it.
    ''' </summary>
    Private Sub CompletedHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
        Dim data As AsyncResultData = CType(e.UserState, AsyncResultData)
        data.AsyncResult = e
        data.CompletedEvent.Set()
    End Sub

    ''' <summary>
    ''' A running upload takes priority; otherwise the service call holding the token in
    ''' m_lastResultData is cancelled; with neither, nothing happens.
    ''' </summary>
    Public Overloads Sub CancelLastPendingMethod()
        If upload_started Then
            upload_aborted = True
        ElseIf m_lastResultData IsNot Nothing Then
            Me.CancelAsync(m_lastResultData)
        End If
    End Sub

    ''' <summary>
    ''' The handler is attached before the call starts, so a fast completion is not missed. On
    ''' timeout the call is cancelled and a TimeoutException is raised, and service errors are
    ''' rethrown. Finally clears the token, detaches the handler and closes the event on every path.
    ''' </summary>
    Public Function Validate() As Boolean
        Dim result_data As New AsyncResultData
        Try
            result_data.CompletedEvent = New System.Threading.AutoResetEvent(False)

            AddHandler ValidateCompleted, AddressOf CompletedHandler
            ValidateAsync(result_data)

            m_lastResultData = result_data
            If Not GUIUtils.WaitOne(result_data.CompletedEvent, Me.Timeout, 0, 0) Then
                CancelAsync(result_data)
                Throw New TimeoutException(My.Resources.sUsbKeyGetSectionDataTimeout)
            End If

            If result_data.AsyncResult.Error IsNot Nothing Then Throw result_data.AsyncResult.Error
            Return CType(result_data.AsyncResult, ScadaSvc.ValidateCompletedEventArgs).Result
        Finally
            m_lastResultData = Nothing
            RemoveHandler ValidateCompleted, AddressOf CompletedHandler
            result_data.CompletedEvent.Close()
        End Try
    End Function

    ''' <summary>
    ''' Same blocking pattern as Validate, returning the section bytes for pos.
    ''' </summary>
    Public Function GetSectionData(ByVal pos As Integer) As Byte()
        Dim result_data As New AsyncResultData
        Try
            result_data.CompletedEvent = New System.Threading.AutoResetEvent(False)

            AddHandler GetSectionDataCompleted, AddressOf CompletedHandler
            GetSectionDataAsync(pos, result_data)
            m_lastResultData = result_data
            If Not GUIUtils.WaitOne(result_data.CompletedEvent, Me.Timeout, 0, 0) Then
                CancelAsync(result_data)
                Throw New TimeoutException(My.Resources.sUsbKeyGetSectionDataTimeout)
            End If
            If result_data.AsyncResult.Error IsNot Nothing Then Throw result_data.AsyncResult.Error
            Return CType(result_data.AsyncResult, ScadaSvc.GetSectionDataCompletedEventArgs).Result
        Finally
            m_lastResultData = Nothing
            RemoveHandler GetSectionDataCompleted, AddressOf CompletedHandler
            result_data.CompletedEvent.Close()
        End Try
    End Function

End Class
