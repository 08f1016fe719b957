Imports CymeLio

Public Class ConnectTests
    Private Shared Function Row(frm As frmMain, key As String) As String
        If Not frm.lstStrums.Items.ContainsKey(key) Then Return Nothing
        Dim it As ListViewItem = frm.lstStrums.Items(key)
        Return it.SubItems(LST_COL_VER).Text & " " & it.SubItems(LST_COL_EE_).Text
    End Function

    <Fact>
    Public Sub ConnectListsInstrumentsAndClientsThenDisconnectEmpties()
        Dim frm As frmMain = TestEnv.MainForm()
        frm.ConnectionClose()
        frm.ConnectionScan(False)
        Assert.Equal("12.0.210511 A-3", Row(frm, "BN1"))
        Assert.Equal("12.0.210511 T-2", Row(frm, "TD1"))
        Assert.Equal("12.0.210511 P-2", Row(frm, "PA2"))
        Assert.Equal("12.0.210511 P-3", Row(frm, "PC3"))
        ' The stand-in has no BN2.
        Assert.Null(Row(frm, "BN2"))
        frm.DeviceReloadVersion("TD1")
        Assert.Equal("12.0.210511 T-2", Row(frm, "TD1"))
        frm.ConnectionClose()
        Assert.Equal(0, frm.lstStrums.Items.Count)
        Assert.False(cVMSys.IsConnected)
    End Sub
End Class
