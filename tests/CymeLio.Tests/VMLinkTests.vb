Imports System.Collections.Concurrent
Imports CymeLio

''' <summary>
''' The VMLink search, signal and setup frames of MulticastSample against VMSim's VMLink stand-in
''' (127.[port/256].[port mod 256].2:33333), as frmScanDev uses them.
''' </summary>
Public Class VMLinkTests
    Private Shared ReadOnly Found As New BlockingCollection(Of stc_ResponseFrame)
    Private Shared ReadOnly MC As MulticastSample = NewSample()

    Private Shared Function NewSample() As MulticastSample
        TestEnv.Start()
        ' The interface .1 beside the stand-in's .2: no other run shares these fixed ports on it.
        Dim net As String = String.Format("127.{0}.{1}.", SimPort >> 8, SimPort And 255)
        Dim m As New MulticastSample With {.IP_Bind = {net & "1"}, .IP_JoinGroup = {net & "1"}, .MulticastGroup = {net & "2", net & "2"}, .SelectedNet = {True}, .Port = "33334", .Size = "257"}
        m.CreateListener()
        m.Port = "33333"
        m.Size = "250"
        m.CreateSender()
        AddHandler m.onNewDevice, Sub(d) Found.Add(d)
        m.StartListener()
        Return m
    End Function

    ' Both groups are the stand-in's address, so a search has two replies; the second is returned.
    Private Shared Function Search() As stc_ResponseFrame
        Dim r As stc_ResponseFrame
        MC.Sender()
        For i As Integer = 1 To 2
            Assert.True(Found.TryTake(r, 3000))
        Next
        Return r
    End Function

    <Fact>
    Public Sub SearchListsTheStandInsVMLink()
        Dim d As stc_ResponseFrame = Search()
        Assert.Equal("VMLink-01", d.device_name.TrimEnd(ChrW(0)))
        Assert.Equal(Of Byte)(5, d.hw_type)
        Assert.Equal("0:A:1B:2C:3D:4E|192.168.1.50|255.255.255.0|192.168.1.1|2", String.Join("|", d.eth(0).sMacAddres, d.eth(0).ipaddr, d.eth(0).netmask, d.eth(0).gateway, d.eth(0).ip_mode))
        Assert.Equal("0:A:1B:2C:3D:4F|0.0.0.0|1", String.Join("|", d.eth(1).sMacAddres, d.eth(1).ipaddr, d.eth(1).ip_mode))
        Assert.Equal("0|0|5000|4|0", String.Join("|", d.bridged, d.primary_eth, d.cport, d.proto_baud, d.remote))
    End Sub

    <Fact>
    Public Sub SetupFromTheDialogShowsInTheNextSearch()
        Dim before As stc_ResponseFrame = Search()
        Using frm As New frmConfigVMLink With {.VMLink_Param = before}
            ' As frmScanDev: the edited frame goes out by SetName, then SetCfg.
            AddHandler frm.NewParameters, Sub(p)
                                              MC.SetName(p)
                                              MC.SetCfg(p)
                                          End Sub
            frm.Show()
            ' A CPort past 16 bits is refused: nothing is sent and the dialog stays open.
            frm.txtCPort.Text = "99999"
            frm.cmdOK.PerformClick()
            Assert.Equal(DialogResult.None, frm.DialogResult)
            Assert.Equal(before.cport, Search().cport)
            frm.txtCPort.Text = before.cport.ToString
            frm.txtName.Text = "Line 7"
            frm.ipAddr1.Text = "10.1.2.3"
            frm.cmdOK.PerformClick()
        End Using
        Dim after As stc_ResponseFrame = Search()
        MC.SetCfg(before)
        Assert.Equal("Line 7", after.device_name.TrimEnd(ChrW(0)))
        Assert.Equal("10.1.2.3", after.eth(0).ipaddr)
        Assert.Equal(before.eth(0).gateway, after.eth(0).gateway)
    End Sub

    <Fact>
    Public Sub SearchAfterStopAndStartGivesWholeReplies()
        ' F2 then F1: the stopped listener ends (its last receive times out within 800 ms). On a pool
        ' thread: the new listener holds an operation of its caller's synchronization context, which
        ' xunit's would wait for.
        Threading.Tasks.Task.Run(Sub()
                                     MC.StopListener()
                                     MC.StartListener()
                                 End Sub).Wait()
        Threading.Thread.Sleep(1000)
        For i As Integer = 1 To 3
            MC.Sender()
            For j As Integer = 1 To 2
                Dim r As stc_ResponseFrame
                Assert.True(Found.TryTake(r, 3000))
                Assert.Equal("0:A:1B:2C:3D:4E", r.eth(0).sMacAddres)
            Next
        Next
    End Sub

    <Fact>
    Public Sub SignalOnTurnsTheBlinkOnInTheNextReply()
        Dim mac As String = Search().eth(0).sMacAddres
        MC.Signal(mac, 1)
        Assert.Equal(Of Byte)(1, Search().blink_on)
        MC.Signal(mac, 0)
        Assert.Equal(Of Byte)(0, Search().blink_on)
    End Sub

    <Fact>
    Public Sub CPortStaysDecimalWhenSetDecimalAgain()
        Using t As New NumericTextBox With {.Text = "10"}
            t.IsHexadecimal = False
            Assert.Equal("10", t.Text)
            t.IsHexadecimal = True
            Assert.Equal("A", t.Text)
            t.IsHexadecimal = False
            Assert.Equal("10", t.Text)
        End Using
    End Sub
End Class
