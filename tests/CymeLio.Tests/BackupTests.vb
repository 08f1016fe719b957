Imports System.IO
Imports CymeLio
Imports CymeLio.VMInstruments

Public Class BackupTests
    ''' <summary>
    ''' Backs up the given rows of the main window into a new file, as the Backup command does.
    ''' </summary>
    Private Shared Function BackupTo(frm As frmMain, ParamArray keys As String()) As String
        For Each it As ListViewItem In frm.lstStrums.Items
            it.Checked = keys.Contains(it.Name)
        Next
        Assert.True(frm.BackupSelected())
        Dim sPath As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString & ".bck")
        Assert.True(cDevsStrums.SaveBckFile(sPath))
        Return sPath
    End Function

    Private Shared Function DeviceMemory(I As Instrument) As Byte()
        Dim b(127) As Byte
        Assert.Equal(eBck_Result.OK, cVMSys.SCADA_SlaveEEP_RD(I.Address, 0, 128, b))
        Return b.Skip(1).ToArray
    End Function

    <Fact>
    Public Sub BackupOfTwoInstrumentsReadsBackWithVersionsAndImages()
        Dim frm As frmMain = TestEnv.Connected()
        Dim bn As Instrument = cDevsStrums("BN1"), td As Instrument = cDevsStrums("TD1")
        Dim sPath As String = BackupTo(frm, "BN1", "TD1")
        Assert.Equal(0, frm.lstStrums.Items("BN1").SubItems(LST_COL_STS).Text.IndexOf(CymeLio.My.Resources.sBackupOk))
        Dim err As ePFM_Result
        Assert.True(cDevsStrums.GetFileStrumInfo(sPath, err))
        Assert.Equal({"BN1", "TD1"}, cDevsStrums.ColStrumFils.Keys.ToArray)
        Dim fBn As Instrument = cDevsStrums.ColStrumFils("BN1")
        Assert.Equal(bn.Version(False), fBn.Version(False))
        Assert.Equal("A-3", fBn(False))
        Assert.Equal(bn.Bck_BckBuffer, fBn.Bck_FilBuffer)
        Assert.Equal(td.Bck_BckBuffer, cDevsStrums.ColStrumFils("TD1").Bck_FilBuffer)
    End Sub

    <Fact>
    Public Sub RestoreOfChangedImageWritesItBackAndVerifies()
        Dim frm As frmMain = TestEnv.Connected()
        Dim bn As Instrument = cDevsStrums("BN1")
        Dim before As Byte() = DeviceMemory(bn)
        Dim sPath As String = BackupTo(frm, "BN1")
        Dim changed As Byte() = {0, &H5A, &H5A, &H5A}
        Assert.Equal(eBck_Result.OK, cVMSys.SCADA_SlaveEEP_WR(bn.Address, 8, 4, changed))
        Assert.NotEqual(before, DeviceMemory(bn))
        Using dlg As New DialogAnswerer(DialogResult.OK, Sub(f) If TypeOf f Is frmRestore Then CType(f, frmRestore).chkWork.Checked = True)
            Assert.True(frm.RestoreFromFile(sPath))
        End Using
        Assert.Equal(before, DeviceMemory(bn))
        Assert.Equal(CymeLio.My.Resources.sRestoreOk, frm.lstStrums.Items("BN1").SubItems(LST_COL_STS).Text)
    End Sub

    <Fact>
    Public Sub FileAndMergeErrors()
        Dim frm As frmMain = TestEnv.Connected()
        Dim sPath As String = BackupTo(frm, "BN1")
        Dim err As ePFM_Result
        ' A file saved while VM15 is selected is refused while VM25 is.
        cVMSys.SystemType(True) = eSystemType.VM15
        Dim sPath15 As String = sPath & "15"
        cDevsStrums.SaveBckFile(sPath15)
        cVMSys.SystemType(True) = eSystemType.VM25
        Assert.False(cDevsStrums.GetFileStrumInfo(sPath15, err))
        Assert.Equal(ePFM_Result.PFM_ERRVER, err)
        ' An entry of another EE id is not merged.
        Assert.True(cDevsStrums.GetFileStrumInfo(sPath, err))
        Dim bn As Instrument = cDevsStrums("BN1"), fBn As Instrument = cDevsStrums.ColStrumFils("BN1")
        fBn(False) = "Z-3"
        fBn.Rst_Valid = True
        Assert.False(cDevsStrums.MergeBckFile(sPath, bn, fBn))
        Application.DoEvents()
        Assert.Contains(CymeLio.My.Resources.sErrorIdNotMatch, frm.lstStrums.Items("BN1").SubItems(LST_COL_STS).Text)
        ' A device and an entry of version 30.0 (past a byte) are merged.
        fBn(False) = "A-3"
        bn.Version(False) = "30.0.210511" : fBn.Version(False) = "30.0.210511"
        Try
            Assert.True(cDevsStrums.MergeBckFile(sPath, bn, fBn))
        Finally
            frm.DeviceReloadVersion("BN1")
        End Try
        ' A device that differs from what was written fails the verify at the first changed byte.
        bn.Bck_RstBuffer = CType(bn.Bck_BckBuffer.Clone, Byte())
        Assert.Equal(eBck_Result.OK, cVMSys.SCADA_SlaveEEP_WR(bn.Address, 20, 1, {0, CByte(bn.Bck_BckBuffer(20) Xor &HFF)}))
        bn.Bck_Backup(True)
        Do While bn.ActionBusy : Application.DoEvents() : Loop
        Dim errAdr As Integer
        Assert.Equal(eBck_Result.eBck_R_ErrVfy, bn.Bck_Verify(errAdr))
        Assert.Equal(20, errAdr)
    End Sub
End Class
