' Tests the main form's connection to the simulated system and the protocol and drawing helpers it
' relies on. Scans must fill the instrument list with version and type, and closing must empty it.
' The poll reply's framing and checksum, a SCADA login refused by status, and a Telnet reply split
' in two are each checked against a loopback peer. Each peer runs on a port-0 TcpListener, so the
' OS picks a free port, with a Task answering while the test thread calls the code under test. The
' form tests share the global cVMSys and cDevsStrums, so they close the connection before scanning
' and restore any system type they change.
Imports System.Net
Imports System.Net.Sockets
Imports CymeLio
Imports CymeLio.VMInstruments

Public Class ConnectTests
    ''' <summary>
    ''' Returns the version and LST_COL_EE_ cells joined by a space, or Nothing when no row has the
    ''' key, so an absent instrument can be asserted Null instead of throwing.
    ''' </summary>
    Private Shared Function Row(frm As frmMain, key As String) As String
        If Not frm.lstStrums.Items.ContainsKey(key) Then Return Nothing
        Dim it As ListViewItem = frm.lstStrums.Items(key)
        Return it.SubItems(LST_COL_VER).Text & " " & it.SubItems(LST_COL_EE_).Text
    End Function

    <Fact>
    Public Sub ConnectListsInstrumentsAndClientsThenDisconnectEmpties()
        Dim frm As frmMain = TestEnv.MainForm()
        ' Closing first makes the scan start disconnected whatever an earlier test left open.
        frm.ConnectionClose()
        frm.ConnectionScan(False)
        Assert.Equal("12.0.210511 A-3", Row(frm, "BN1"))
        Assert.Equal("12.0.210511 T-2", Row(frm, "TD1"))
        Assert.Equal("12.0.210511 P-2", Row(frm, "PA2"))
        Assert.Equal("12.0.210511 P-3", Row(frm, "PC3"))
        ' The stand-in has no BN2.
        Assert.Null(Row(frm, "BN2"))
        ' Reloading one device's version must leave its row text as the scan wrote it.
        frm.DeviceReloadVersion("TD1")
        Assert.Equal("12.0.210511 T-2", Row(frm, "TD1"))
        ' Instruments order by their key, also through their IComparer.
        Dim cmp As Collections.IComparer = cDevsStrums("BN1")
        Assert.True(cmp.Compare(cDevsStrums("BN1"), cDevsStrums("TD1")) < 0)
        Assert.True(cmp.Compare(cDevsStrums("TD1"), cDevsStrums("BN1")) > 0)
        frm.ConnectionClose()
        ' After closing, the list is empty, the system is disconnected and Devices matches Count.
        Assert.Equal(0, frm.lstStrums.Items.Count)
        Assert.False(cVMSys.IsConnected)
        Assert.Equal(cDevsStrums.Devices.Count, cDevsStrums.Count)
    End Sub

    <Fact>
    Public Sub PanelThatDoesNotAnswerHasNoAddressAndAnUnknownDisplay()
        TestEnv.Connected()
        ' The system has no client 9; the panel's version is not known, so its display is asked over Telnet.
        Dim pa As New Instrument(eClientType.Panel, 9)
        Assert.Null(pa.IPAddress)
        Assert.Equal(eDeviceType.UnKnown, pa.Display)
    End Sub

    <Fact>
    Public Sub ConnectAsVM15ToAVM25SystemListsNoClientAndEndsIdle()
        Dim frm As frmMain = TestEnv.MainForm()
        frm.ConnectionClose()
        Dim before As eSystemType = cVMSys.SystemType
        ' The VM15 type is forced on a VM25 system; Finally restores the earlier type so later
        ' tests scan with it.
        cVMSys.SystemType(True) = eSystemType.VM15
        Try
            frm.ConnectionScan(False)
            ' Lets queued window messages run so the command buttons reflect the finished scan.
            Application.DoEvents()
            Assert.True(cVMSys.IsConnected)
            Assert.Null(Row(frm, "PA2"))
            Assert.Null(Row(frm, "PC3"))
            Assert.True(frm.cmdF1.Enabled)
            Assert.False(frm.cmdF2.Enabled)
        Finally
            frm.ConnectionClose()
            cVMSys.SystemType(True) = before
        End Try
    End Sub

    ''' <summary>
    ''' Sends a poll mask to a peer that answers with the given RSPT payload and checksum.
    ''' </summary>
    Private Shared Function PollAnsweredWith(payload As Byte(), chkDelta As Integer) As eBck_Result
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Using c As New TcpClient()
            c.Connect(IPAddress.Loopback, CType(l.LocalEndpoint, IPEndPoint).Port)
            Using peer As TcpClient = l.AcceptTcpClient()
                ' Checksum worked for payload {0,0}: sum = 2 + 0 + 0 = 2, byte = (255 - 2) And 255
                ' = 0xFD; with chkDelta 1 it becomes 0xFE and the frame must be refused.
                Dim sum As Integer = payload.Length + payload.Sum(Function(b) CInt(b))
                Dim reply As Byte() = New Byte() {&H52, &H53, &H50, &H54, CByte(payload.Length), CByte((&HFF - sum Mod 256 + chkDelta) And &HFF)}.Concat(payload).ToArray
                ' The request (FCMD, length, checksum, 'P' and the mask) is read before the reply goes.
                Dim answer = Threading.Tasks.Task.Run(Sub()
                                                          ' One Read of up to 11 bytes takes the request, so
                                                          ' the reply is written only after the request
                                                          ' arrives.
                                                          Dim req(10) As Byte
                                                          peer.GetStream.Read(req, 0, req.Length)
                                                          peer.GetStream.Write(reply, 0, reply.Length)
                                                      End Sub)
                ' The result is returned through the function name; waiting on the peer task
                ' afterwards surfaces its exceptions before the sockets are disposed.
                PollAnsweredWith = VMSystem.ScadaSelPolling(c, 1UI)
                answer.Wait()
            End Using
        End Using
        l.Stop()
    End Function

    ' A local SCADA that refuses the login (status BadID) is held by another instance: the next port is tried.
    <Fact>
    Public Sub LocalScadaRefusingTheLoginMovesToTheNextPort()
        TestEnv.Start()
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim port As Integer = CType(l.LocalEndpoint, IPEndPoint).Port
        Dim peer = Threading.Tasks.Task.Run(Sub()
                                                Using c As TcpClient = l.AcceptTcpClient()
                                                    Dim req(8) As Byte
                                                    c.GetStream.Read(req, 0, req.Length)
                                                    ' Two-byte payload whose checksum follows the same
                                                    ' rule: 255 - (2 + 0x10 + 0) = 237 = 0xED.
                                                    c.GetStream.Write({&H52, &H53, &H50, &H54, 2, &HED, &H10, 0}, 0, 8)
                                                End Using
                                            End Sub)
        Dim s As New VMSystem
        s.OpenConnection("localhost", port)
        peer.Wait()
        l.Stop()
        ' The next port tried lies 100 above the refused one.
        Assert.Equal(port + 100, s.HostPort)
    End Sub

    ''' <summary>
    ''' The Telnet query of an older panel's display type.
    ''' </summary>
    <Fact>
    Public Sub TelnetReplyInTwoPartsIsReadWholeAndASilentPeerEndsEmpty()
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim port As Integer = CType(l.LocalEndpoint, IPEndPoint).Port
        ' After the command, the reply comes in two parts, the second shorter.
        Dim peer = Threading.Tasks.Task.Run(Sub()
                                                Using p As TcpClient = l.AcceptTcpClient()
                                                    Dim cmd(99) As Byte
                                                    p.GetStream.Read(cmd, 0, cmd.Length)
                                                    p.GetStream.Write(Text.Encoding.ASCII.GetBytes("ABCDEF"), 0, 6)
                                                    ' The 150 ms pause splits the reply into two reads,
                                                    ' so "ABCDEFXY" shows both parts were joined.
                                                    Threading.Thread.Sleep(150)
                                                    p.GetStream.Write(Text.Encoding.ASCII.GetBytes("XY"), 0, 2)
                                                    ' Holds the connection open after the reply, so the
                                                    ' result does not depend on the peer closing.
                                                    Threading.Thread.Sleep(1000)
                                                End Using
                                            End Sub)
        Assert.Equal("ABCDEFXY", GetStringByTelnet("127.0.0.1", port, "cat"))
        peer.Wait()
        ' A peer that takes the connection (the listener's backlog) and never answers.
        Dim silent = Threading.Tasks.Task.Run(Function() GetStringByTelnet("127.0.0.1", port, "cat"))
        Assert.True(silent.Wait(20000))
        Assert.Equal("", silent.Result)
        l.Stop()
    End Sub

    <Fact>
    Public Sub ReplyWithWrongChecksumOrLengthIsAnError()
        ' {0,0} with the correct checksum is OK; one off in the checksum fails; a self-consistent
        ' three-byte payload still fails, so the poll needs exactly two payload bytes.
        Assert.Equal(eBck_Result.OK, PollAnsweredWith({0, 0}, 0))
        Assert.NotEqual(eBck_Result.OK, PollAnsweredWith({0, 0}, 1))
        Assert.NotEqual(eBck_Result.OK, PollAnsweredWith({0, 0, 0}, 0))
    End Sub

    ''' <summary>
    ''' The type's icon is drawn on the notice's back colour; the designer's blank picture is clear.
    ''' </summary>
    <Fact>
    Public Sub InnerMessageOfAnotherSizeKeepsItsParameterAndIcon()
        TestEnv.Start()
        Dim got As Object = Nothing
        Using host As New Panel With {.Size = New Size(600, 300)}, msg As New ctrlInnerMessage
            ' The finish event's parameter is captured to show ShowMsg passes it through to Close.
            AddHandler msg.onFinishCounter, Sub(s, m, p) got = p
            msg.ShowMsg(host, New Size(300, 80), "Starting", ctrlInnerMessage.eTypeMessage.InfoIco, 0, "param")
            ' Full alpha at the icon's centre shows it was drawn on an opaque colour, not on a
            ' clear picture.
            Assert.Equal(255, CInt(msg.Icon.ToBitmap().GetPixel(24, 24).A))
            msg.Close()
        End Using
        Assert.Equal("param", got)
    End Sub

    Private Shared Function IsColor(bmp As Bitmap, x As Integer, y As Integer, c As Color) As Boolean
        Return bmp.GetPixel(x, y).ToArgb = c.ToArgb
    End Function

    ''' <summary>
    ''' A square badge on an 80x40 area is the middle 40x40, where its text goes.
    ''' </summary>
    <Fact>
    Public Sub BadgeShapeIsDrawnWhereItsTextIs()
        ' Each shape is checked at (40,30), inside the middle 40x40 where the fill must be green,
        ' and at (5,38), outside it, where the background stays white.
        For Each mode As eModeRectangle In {eModeRectangle.Rounded, eModeRectangle.Triangle}
            Using bmp As New Bitmap(80, 40), g As Graphics = Graphics.FromImage(bmp), f As New Font("Arial", 10)
                g.SetClip(New Rectangle(0, 0, 80, 40))
                ModuleIcon.DrawRoundTextIcon(g, "", f, Color.White, Color.Green, Color.Black, mode)
                Assert.True(IsColor(bmp, 40, 30, Color.Green), mode.ToString)
                Assert.True(IsColor(bmp, 5, 38, Color.White), mode.ToString)
            End Using
        Next
    End Sub

    <Fact>
    Public Sub IconAlignedTopIsDrawnAtTheTopOfTheBox()
        Using red As New Bitmap(32, 32), pic As New PictureBox With {.Size = New Size(48, 100)}
            Graphics.FromImage(red).Clear(Color.Red)
            ' The 48x48 icon aligned top in a 48x100 box: the image keeps the box size, red at y 4
            ' lies in the icon, and y 60 lies below it.
            ModuleIcon.SetPicturesIcon(pic, Icon.FromHandle(red.GetHicon), New Size(48, 48), eModeTextAlign.Top)
            Assert.Equal(New Size(48, 100), pic.Image.Size)
            Assert.True(IsColor(pic.Image, 24, 4, Color.Red))
            Assert.False(IsColor(pic.Image, 24, 60, Color.Red))
        End Using
    End Sub

    <Fact>
    Public Sub PortraitImageFitsASquareCanvas()
        Using src As New Bitmap(50, 100)
            Graphics.FromImage(src).Clear(Color.Red)
            ' A 50x100 source scaled into 64x64 becomes 32x64 centred at x 16 to 48, so (32,2) is
            ' red and (4,32) is the white margin.
            Using out As Bitmap = ModuleIcon.GetRescaledImage(src, New Size(64, 64), New Size(64, 64), Color.White)
                Assert.True(IsColor(out, 32, 2, Color.Red))
                Assert.True(IsColor(out, 4, 32, Color.White))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub PictureSetToNothingLeavesNoIcon()
        Using pic As New PictureBoxText With {.Size = New Size(48, 48)}, bmp As New Bitmap(48, 48)
            pic.Image = bmp
            ' Clearing the image must also clear the icon derived from it.
            pic.Image = Nothing
            Assert.Null(pic.Icon)
        End Using
    End Sub
End Class
