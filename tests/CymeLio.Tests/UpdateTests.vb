Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports CymeLio
Imports CustDrawListViews

''' <summary>
''' Firmware update through VMSim's SCADA web service with its sample package (VMSim --make-package), as the
''' main window's Update command runs it once its file dialog has given the package.
''' </summary>
Public Class UpdateTests
    Private Shared ReadOnly PkgDir As String = MakePackage()

    Private Shared Function MakePackage() As String
        TestEnv.Start()
        Dim d As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N"))
        Process.Start("mono", String.Format("""{0}"" --make-package ""{1}""", Path.Combine(RepoDir, "stubs/VMSim/bin/Debug/net48/VMSim.exe"), d)).WaitForExit()
        Return d
    End Function

    Private Shared Sub SelectOnly(key As String)
        cDevsStrums.SelectedStrums.Clear()
        cDevsStrums.SelectedStrums.Add(0, cDevsStrums(key))
    End Sub

    ''' <summary>
    ''' Updates instrument key from file: F1 in the firmware dialog, then the run to its end; with abort, F2 of
    ''' the main window once the row shows some progress. The texts of the boxes shown are returned.
    ''' </summary>
    Private Shared Function RunUpdate(key As String, file As String, Optional abort As Boolean = False, Optional url As String = Nothing) As String
        Dim frm As frmMain = TestEnv.Connected()
        SelectOnly(key)
        frm.SetCommandsForOp(frmMain.eBck_Action.eBck_Update)
        ' F1 in the firmware dialog once Load has listed its rows (Load pumps messages before that).
        Using t As New Timer With {.Interval = 100, .Enabled = True}
            AddHandler t.Tick, Sub() Application.OpenForms.OfType(Of frmUpdater).Where(Function(f) f.lstStrums.Items.Count > 0).ToList.ForEach(Sub(f) f.cmdF1.PerformClick())
            modUpdate.UpdateFirmware(file)
        End Using
        If url IsNot Nothing Then ScadaObject.Url = url
        Using ans As New DialogAnswerer(DialogResult.OK)
            Do While modUpdate.IsUpdateInProgress
                Dim st As String = frm.lstStrums.Items(key).SubItems(LST_COL_STS).Text
                If abort AndAlso st.EndsWith("%") AndAlso st <> "0%" Then
                    frm.cmdF2.PerformClick()
                    abort = False
                End If
                Application.DoEvents()
                Threading.Thread.Sleep(20)
            Loop
            Return String.Join("|", ans.Shown)
        End Using
    End Function

    <Fact>
    Public Sub InteractiveTimerTicksOnTheThreadThatMadeIt()
        Dim tickThread As Integer = -1
        Using t As New ClassTimerThreading(True) With {.Interval = 50}
            AddHandler t.Tick, Sub() tickThread = Threading.Thread.CurrentThread.ManagedThreadId
            t.Enabled = True
            WaitUntil(Function() tickThread <> -1, 3000)
        End Using
        Assert.Equal(Threading.Thread.CurrentThread.ManagedThreadId, tickThread)
    End Sub

    ''' <summary>
    ''' The poll of a panel that reboots to update (ClassAliveIPAddress on the SCADA service port), here with a
    ''' timeout of 1 s.
    ''' </summary>
    <Fact>
    Public Sub PanelPollOnAPortSetLaterConnectsThenTimesOutOnce()
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim timeouts As Integer
        Using poll As New ClassAliveIPAddress("127.0.0.1", FreePort(), False, 1)
            AddHandler poll.OnTimeOutConnection, Sub() Threading.Interlocked.Increment(timeouts)
            poll.Port = CType(l.LocalEndpoint, IPEndPoint).Port
            poll.Start()
            WaitUntil(Function() poll.State <> ClassAliveIPAddress.eStatusConnection.UnKnown, 3000)
            Assert.Equal(ClassAliveIPAddress.eStatusConnection.Connected, poll.State)
            ' The panel goes away and does not come back.
            l.Stop()
            WaitUntil(Function() poll.State = ClassAliveIPAddress.eStatusConnection.TimeOut, 8000)
            Threading.Thread.Sleep(1000)
        End Using
        Assert.Equal(1, timeouts)
    End Sub

    ''' <summary>
    ''' Passes the program's calls on to VMSim's SCADA web service; once a state read has answered
    ''' WaitingForEndAck, the next call is held until the update has finished.
    ''' </summary>
    Private Shared Sub PassOn(l As HttpListener)
        Dim stateRead As Byte() = Nothing, ending As Boolean
        Try
            Do
                Dim ctx As HttpListenerContext = l.GetContext()
                Dim body As Byte() = New BinaryReader(ctx.Request.InputStream).ReadBytes(CInt(ctx.Request.ContentLength64))
                Dim isStateRead As Boolean = Text.Encoding.UTF8.GetString(body).Contains("<GetUpdateState")
                If isStateRead Then stateRead = body
                Using wc As New WebClient
                    wc.Headers(HttpRequestHeader.ContentType) = ctx.Request.ContentType
                    Do While ending AndAlso Not Text.Encoding.UTF8.GetString(wc.UploadData(GetScadaServiceAddress(), stateRead)).Contains(">Finished<")
                        Threading.Thread.Sleep(50)
                    Loop
                    Dim reply As Byte() = wc.UploadData(GetScadaServiceAddress() & ctx.Request.RawUrl, body)
                    ending = isStateRead AndAlso Text.Encoding.UTF8.GetString(reply).Contains(">WaitingForEndAck<")
                    ctx.Response.ContentType = wc.ResponseHeaders(HttpResponseHeader.ContentType)
                    ctx.Response.OutputStream.Write(reply, 0, reply.Length)
                End Using
                ctx.Response.Close()
            Loop
        Catch ex As Exception When Not l.IsListening
        End Try
    End Sub

    <Fact>
    Public Sub UpdateFromSamplePackageFinishesAndRescanShowsNewVersion()
        ' The update ends between the tick's state read and its in-progress read, and is still recorded.
        Dim shown As String
        Using l As New HttpListener
            Dim url As String = String.Format("http://127.0.0.1:{0}/", FreePort())
            l.Prefixes.Add(url)
            l.Start()
            Threading.Tasks.Task.Run(Sub() PassOn(l))
            shown = RunUpdate("MN1", Path.Combine(PkgDir, "sample.bspkg"), url:=url)
        End Using
        Assert.Contains(CymeLio.My.Resources.sUpdateCompletedSuccessfully, shown)
        Assert.Equal("12.1.220301", TestEnv.MainForm.lstStrums.Items("MN1").SubItems(LST_COL_VER).Text)
    End Sub

    <Fact>
    Public Sub AbortMidwayEndsAbortedWithTheProgramsMessage()
        Dim shown As String = RunUpdate("BN1", Path.Combine(PkgDir, "sample.bspkg"), True)
        Assert.Contains(CymeLio.My.Resources.sUpdateAborted & vbCrLf & vbCrLf & String.Format(CymeLio.My.Resources.sUpdateErrorInfo, "Aborted", "fwupdAbortCauseOther", "fwupdErrorCodeAbort"), shown)
        Assert.Equal(CymeLio.My.Resources.sFwUpdateAborted, TestEnv.MainForm.lstStrums.Items("BN1").SubItems(LST_COL_STS).Text)
        Assert.Equal("12.0.210511", cDevsStrums("BN1").Version(True))
    End Sub

    <Fact>
    Public Sub PackageWithWrongHashIsRefusedAtValidation()
        Dim b As Byte() = File.ReadAllBytes(Path.Combine(PkgDir, "bn_main.bsupd"))
        b(2000) = b(2000) Xor &HFF
        Dim bad As String = Path.Combine(PkgDir, "bad.bsupd")
        File.WriteAllBytes(bad, b)
        Assert.Contains(CymeLio.My.Resources.sErrorStartUploadSession, RunUpdate("BN1", bad))
        Assert.Equal("12.0.210511", cDevsStrums("BN1").Version(True))
    End Sub

    <Fact>
    Public Sub FirmwareWithBadHeaderIsRefusedInABoxThatShowsItsNameWhole()
        TestEnv.Connected()
        SelectOnly("BN1")
        Dim b As Byte() = File.ReadAllBytes(Path.Combine(PkgDir, "bn_main.bsupd"))
        b(0) = b(0) Xor &HFF
        ' A short name, so that the message is one line.
        Dim bad As String = Path.Combine(Path.GetTempPath, "bn_badhdr.bsupd")
        File.WriteAllBytes(bad, b)
        Dim box As Label = Nothing, drawnBottom As Integer
        ' The box comes first, then the firmware dialog with nothing to update: both are cancelled.
        Using New DialogAnswerer(DialogResult.Cancel, Sub(f)
                                                           If box IsNot Nothing Then Return
                                                           box = f.Controls.OfType(Of Label).First
                                                           drawnBottom = TextBottom(box)
                                                       End Sub)
            modUpdate.UpdateFirmware(bad)
        End Using
        Assert.Equal(String.Format(CymeLio.My.Resources.sErrorValidation, bad, ""), box.Text)
        Assert.InRange(drawnBottom, 0, box.Height - 1)
        Assert.Empty(AvailableFirmwares)
    End Sub

    <Fact>
    Public Sub UploadCancelledAfterASuccessfulOneIsReportedFailed()
        TestEnv.Connected()
        InitScadaSoap()
        Dim b As Byte() = File.ReadAllBytes(Path.Combine(PkgDir, "bn_main.bsupd"))
        ' The next goes to a service that takes it and never answers, and is cancelled as soon as it has
        ' started, as the updater's F2 cancels it. On a pool thread: the cancelled upload's operation
        ' would otherwise hold xunit's synchronization context, and move the next tests to another thread.
        Dim silent As New TcpListener(IPAddress.Loopback, 0)
        silent.Start()
        Dim url As String = ScadaObject.Url
        Try
            Threading.Tasks.Task.Run(Sub()
                                         Assert.True(ScadaObject.UploadFile(b))
                                         ScadaObject.Url = String.Format("http://127.0.0.1:{0}/", CType(silent.LocalEndpoint, IPEndPoint).Port)
                                         Assert.False(ScadaObject.UploadFile(b, Sub(p) ScadaObject.CancelLastPendingMethod()))
                                     End Sub).Wait()
        Finally
            ScadaObject.Url = url
            silent.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub BootloaderOfTheInstalledVersionIsNotQueued()
        Dim frm As frmMain = TestEnv.Connected()
        Dim td As VMInstruments.Instrument = cDevsStrums("TD1")
        Dim fw As New Firmware With {.Instrument = "TD", .FirmwareId = FirmwareIds.Bootloader, .Version = td.BootloaderVersion}
        AddFirmwaresForInstrument(New Dictionary(Of String, Firmware) From {{fw.Key, fw}}, td, False)
        Assert.Equal(CymeLio.My.Resources.sFwAlreadyUpToDate, frm.lstStrums.Items("TD1").SubItems(LST_COL_STS).Text)
    End Sub

    <Fact>
    Public Sub PanelFirmwareForAnotherDisplayIsNotListed()
        ' Panel 2's display is IMX6; a firmware in VMSim's package layout (ScadaHttp.vb) for a TFT one.
        TestEnv.Connected()
        SelectOnly("PA2")
        Dim b As New List(Of Byte)(Text.Encoding.ASCII.GetBytes("BSUPD1" & vbLf & "instrument=PA" & vbLf & "version=12.1.220301" & vbLf &
                                                                "firmware_id=1" & vbLf & "display=TFT" & vbLf & "section=app,0x0,256" & vbLf))
        b.AddRange(New Byte(1024 + 256 - b.Count - 1) {})
        b.AddRange(Text.Encoding.ASCII.GetBytes("`=" & BitConverter.ToString(System.Security.Cryptography.MD5.Create.ComputeHash(b.ToArray)).Replace("-", "")))
        Dim f As String = Path.Combine(PkgDir, "pa_tft.bsupd")
        File.WriteAllBytes(f, b.ToArray)
        InitScadaSoap()
        PopulateAvailableFirmwares(f)
        Assert.Single(AvailableFirmwares)
        Using dlg As New frmUpdater
            dlg.Show()
            Assert.Equal(0, dlg.lstStrums.Items.Count)
            dlg.Close()
        End Using
    End Sub

    <Fact>
    Public Sub RequisiteNotMetLocksTheRowForAUserNotForASupervisor()
        ' TD1's bootloader is 301.2.210419; its firmware needs (VBOOT>=302.0.220101)&(VFW>=12.0.210101).
        TestEnv.Connected()
        SelectOnly("TD1")
        InitScadaSoap()
        PopulateAvailableFirmwares(Path.Combine(PkgDir, "sample.bspkg"))
        Try
            For Each sup As Boolean In {False, True}
                IsSupervisor = sup
                Using ans As New DialogAnswerer(DialogResult.OK), dlg As New frmUpdater
                    dlg.Reset()
                    dlg.Show()
                    Dim row As SelectVisibleCheckboxListViewItem = dlg.lstStrums.Items(0)
                    Assert.Equal(sup, row.CheckBoxEnabled)
                    Assert.Equal(Not sup, String.Join("|", ans.Shown).Contains(CymeLio.My.Resources.sRequisiteNotMet))
                    dlg.Close()
                End Using
            Next
        Finally
            IsSupervisor = False
        End Try
    End Sub
End Class
