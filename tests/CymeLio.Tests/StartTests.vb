Imports System.IO
Imports CymeLio
Imports CymeLio.VMInstruments

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The tests share one started program, its main form and its global settings, so each test leaves
''' those globals as it found them or sets them fully itself.
''' </summary>
Public Class StartTests
    <Fact>
    Public Sub InitAppThenMainFormLoads()
        Dim frm As frmMain = TestEnv.MainForm()
        Assert.Equal(5, frm.lstStrums.Columns.Count)
        Assert.True(frm.lstStrums.CheckBoxes)
        Assert.NotNull(frm.cmdF1.Image)
        Assert.Equal(g_Caption, frm.Text)
    End Sub

    ''' <summary>
    ''' The password of a challenge code: digit differences of the code, as the service desk computes it.
    ''' </summary>
    Private Shared Function ChallengeAnswer(code As String) As String
        ' AscW of each character, so for digit characters the differences below are the
        ' differences of the digits themselves.
        Dim d As Integer() = code.Select(Function(c) AscW(c)).ToArray
        ' Each row names two character positions, so the code must be at least six characters
        ' long. For "123456" the rows give |1-3|, |2-4|, |6-5|, |5-3|, |4-1|, |2-6|, which makes
        ' the answer "221234".
        Dim pairs As Integer(,) = {{0, 2}, {1, 3}, {5, 4}, {4, 2}, {3, 0}, {1, 5}}
        Dim s As String = ""
        For i As Integer = 0 To 5
            s &= Math.Abs(d(pairs(i, 0)) - d(pairs(i, 1))).ToString
        Next
        Return s
    End Function

    ''' <summary>
    ''' The dialog is shown non-modally, so the test can type into it and press OK without a nested
    ''' message loop blocking.
    ''' </summary>
    Private Shared Sub Login(frm As frmMain, password As Func(Of String, String))
        Using dlg As New frmPassword
            dlg.Show()
            ' Lets the dialog's Load run and fill lblCode before the callback reads the code from
            ' it.
            Application.DoEvents()
            dlg.txtPassword.Text = password(dlg.lblCode.Text)
            dlg.cmdOK.PerformClick()
        End Using
        ' Pumps once more, so the main form has updated lblUser before the caller checks it.
        Application.DoEvents()
    End Sub

    <Fact>
    Public Sub PasswordRules()
        Dim frm As frmMain = TestEnv.MainForm()
        ' Each login replaces the previous state: a wrong password takes supervisor rights away
        ' again rather than leaving them.
        Login(frm, Function(l) "SERVICE")
        Assert.True(IsSupervisor)
        Assert.False(IsDebug)
        Dim supervisorText As String = frm.lblUser.Text
        Login(frm, Function(l) "wrong")
        Assert.False(IsSupervisor)
        Assert.NotEqual(supervisorText, frm.lblUser.Text)
        ' Only the last six characters of the label are the challenge code.
        Login(frm, Function(l) ChallengeAnswer(l.Substring(l.Length - 6)))
        Assert.True(IsSupervisor)
        Login(frm, Function(l) "DEBUG")
        Assert.True(IsDebug)
        Assert.Equal("Developer", frm.lblUser.Text)
        ' The log's last line holds the debug login entry.
        Assert.Contains("Login Debug", File.ReadLines(modGenerale.Log.FullFileName).Last)
        Login(frm, Function(l) "")
        ' An empty password leaves neither supervisor nor debug set.
        Assert.False(IsSupervisor Or IsDebug)
    End Sub

    <Fact>
    Public Sub DeviceVersionParsesAndOrders()
        Dim v As New DeviceVersion("12.0.210511")
        Assert.Equal(120US, v.SwVersion)
        Assert.Equal(GetFmtRevision("12.0.210511"), v.SwRevision)
        Assert.Equal(42US, New DeviceVersion("42").SwVersion)
        ' Text that is not a version, such as the error resource or "B.L.", yields software
        ' version 0.
        Assert.Equal(0US, New DeviceVersion(CymeLio.My.Resources.sErrorInstruments).SwVersion)
        Assert.Equal(0US, New DeviceVersion("B.L.").SwVersion)
        Assert.True(New DeviceVersion("12.0.210511") < New DeviceVersion("12.1.200101"))
        ' The date orders by year, then month, then day.
        Assert.True(New DeviceVersion("12.0.201231") < New DeviceVersion("12.0.210101"))
        Assert.True(New DeviceVersion("12.0.210512") > New DeviceVersion("12.0.210511"))
        Assert.True(New DeviceVersion("12.0.210511") = New DeviceVersion("12.0.210511"))
        ' The two-part form "120.210511" compares no lower than the three-part "12.0.210511".
        Assert.True(New DeviceVersion("120.210511") >= New DeviceVersion("12.0.210511"))
        ' The build time part: its digits as hex digits, as DecodeHM shows them.
        Assert.Equal(&H1234US, EncodeMainBuild("1.2.120317 1234"))
    End Sub

    <Fact>
    Public Sub SettingsDefaultsAndRoundTrip()
        TestEnv.Start()
        Dim sPath As String = Path.GetTempFileName()
        ' The globals that LoadSettings and SaveSettings touch are kept here and restored in
        ' Finally, so later tests see the real settings.
        Dim saved As clsIniFile = cIni, savedPort As Integer = g_CmdPort_, savedHost As String = g_TCP_IP__
        Try
            ' The spaces around "=" test the parser's trimming. The [Other] section's Port=1
            ' checks that keys are looked up per section.
            File.WriteAllText(sPath, "[Settings]" & vbCrLf & "Port = 4123" & vbCrLf & "ToolTip=False" & vbCrLf & "[Other]" & vbCrLf & "Port=1" & vbCrLf)
            cIni = New clsIniFile(sPath)
            ' Keys or sections that are absent return the default passed in.
            Assert.Equal("COM1", cIni.GetString("Settings", "Com", "COM1"))
            Assert.True(cIni.GetBoolean("Missing", "Key", True))
            LoadSettings()
            Assert.Equal(4123, g_CmdPort_)
            Assert.False(g_ShowToolTips)
            g_TCP_IP__ = "10.0.0.9"
            SaveSettings()
            Dim ini As New clsIniFile(sPath)
            Assert.Equal("10.0.0.9", ini.GetString("Settings", "TCP/IP", ""))
            Assert.Equal("4123", ini.GetString("Settings", "Port", ""))
            ' SaveSettings leaves other sections untouched.
            Assert.Equal("1", ini.GetString("Other", "Port", ""))
            Assert.False(ini.GetBoolean("Settings", "ToolTip", True))
        Finally
            cIni = saved
            g_CmdPort_ = savedPort
            g_TCP_IP__ = savedHost
            g_ShowToolTips = True
            File.Delete(sPath)
        End Try
    End Sub

    <Fact>
    Public Sub ReaderOnPipeReceivesLoggedLine()
        TestEnv.Start()
        ' The test connects as a reading client of the local pipe "VMSERVICE".
        Using pipe As New Pipes.NamedPipeClientStream(".", "VMSERVICE", Pipes.PipeDirection.In)
            pipe.Connect(5000)
            ' The pause comes between connecting and logging, so the line is written after the
            ' client is attached.
            Threading.Thread.Sleep(300)
            LogEvent("pipe test line")
            Dim reader As New StreamReader(pipe)
            Assert.Contains("pipe test line", reader.ReadLine())
        End Using
    End Sub

    <Fact>
    Public Sub ToolTipDrawKeepsItsColors()
        Dim frm As frmMain = TestEnv.MainForm()
        Dim drawn As Boolean = False
        AddHandler g_cTT.Draw, Sub() drawn = True
        g_cTT.TitleColor = Color.Red
        g_cTT.BackColor = Color.White
        Try
            g_cTT.Show("x", frm.cmdF10)
            ' Pumps messages for up to 5 s, since the Draw event only comes through the message
            ' loop.
            WaitUntil(Function() drawn, 5000)
            Assert.True(drawn)
            Assert.Equal(Color.Red, g_cTT.TitleColor)
            Assert.Equal(Color.White, g_cTT.BackColor)
        Finally
            ' Hides the tooltip and resets its colours to Black and LightGray for the tests that
            ' follow.
            g_cTT.Hide(frm.cmdF10)
            g_cTT.TitleColor = Color.Black
            g_cTT.BackColor = Color.LightGray
        End Try
    End Sub
End Class
