Imports System.IO
Imports CymeLio

Public Class UsbKeyTests
    ''' <summary>
    ''' A new empty folder made the USB key of the WMI stand-in.
    ''' </summary>
    Private Shared Function NewKey() As String
        ' A fresh GUID in the name gives each test its own empty key folder.
        Dim key As String = Path.Combine(Path.GetTempPath(), "usbkey-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(key)
        Environment.SetEnvironmentVariable("CYMELIO_USBKEY", key)
        Return key
    End Function

    <Fact>
    Public Sub DriveListHoldsTheKeyUntilItIsEjected()
        TestEnv.Start()
        Dim key As String = NewKey()
        Dim disks As SortedDictionary(Of String, DiskUtils.cUSBKey) = DiskUtils.RemovableFatUSBDisks
        Assert.Equal({key}, disks.Keys.ToArray)
        Assert.True(disks(key).OK)
        Assert.Equal("FAT32", disks(key).Type)
        ' The label is the first 11 characters of the folder name, upper-cased. For example,
        ' "usbkey-3f2a…" gives "USBKEY-3F2A".
        Assert.Equal(Path.GetFileName(key).Substring(0, 11).ToUpper, disks(key).Label)
        ' After ejecting, the drive list no longer holds the key.
        Assert.True(EjectMedia.EjectDisk(key))
        Assert.Empty(DiskUtils.RemovableFatUSBDisks)
    End Sub

    <Fact>
    Public Sub UnformattedKeyIsListedButCannotBeChosen()
        TestEnv.Start()
        Dim key As String = NewKey()
        ' Marks the key as unformatted. It is cleared in Finally, so later tests see a FAT32 key
        ' again.
        Environment.SetEnvironmentVariable("CYMELIO_USBKEY_RAW", "1")
        Try
            Assert.False(DiskUtils.RemovableFatUSBDisks(key).OK)
        Finally
            Environment.SetEnvironmentVariable("CYMELIO_USBKEY_RAW", Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub MnFirmwareOfTheSelectedRowIsWrittenOntoTheKey()
        TestEnv.Connected()
        Dim key As String = NewKey()
        Dim pkgDir As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N"))
        ' Builds a fresh sample package for this test.
        Process.Start("mono", String.Format("""{0}"" --make-package ""{1}""", Path.Combine(TestEnv.RepoDir, "stubs/VMSim/bin/Debug/net48/VMSim.exe"), pkgDir)).WaitForExit()
        ' Only MN1 is checked, so its row is the first while the package's first firmware is BN's.
        cDevsStrums.SelectedStrums.Clear()
        ' Selecting only MN1 makes MN1 the updater's single row.
        cDevsStrums.SelectedStrums.Add(0, cDevsStrums("MN1"))
        InitScadaSoap()
        PopulateAvailableFirmwares(Path.Combine(pkgDir, "sample.bspkg"))
        ' Run inside the dialog's message loop, through which the SCADA replies come.
        Dim f7Enabled As Boolean
        Dim box As Label = Nothing, drawnBottom As Integer
        Using dlg As New frmUpdater
            ' BeginInvoke queues the work until after Shown, so it runs inside Application.Run's
            ' loop, where the SCADA replies are delivered.
            AddHandler dlg.Shown, Sub() dlg.BeginInvoke(New MethodInvoker(
                Sub()
                    dlg.lstStrums.Items(0).Selected = True
                    f7Enabled = dlg.cmdF7.Enabled
                    ' The eject question is drawn whole inside its box.
                    Using New DialogAnswerer(DialogResult.No, Sub(f)
                                                                   box = f.Controls.OfType(Of Label).First
                                                                   drawnBottom = TextBottom(box)
                                                               End Sub)
                        ' The menu item's Tag carries the key path, as the drive menu would pass
                        ' it.
                        dlg.OnDriveSelected(New ToolStripMenuItem With {.Tag = key}, EventArgs.Empty)
                    End Using
                    ' Closing the dialog ends Application.Run, so the asserts run afterwards.
                    dlg.Close()
                End Sub))
            Application.Run(dlg)
        End Using
        Assert.True(f7Enabled)
        Assert.EndsWith("Do you want to eject it now?", box.Text)
        Assert.InRange(drawnBottom, 0, box.Height - 1)
        Assert.Contains("File=MN_01.bin", File.ReadAllText(Path.Combine(key, "Boot.inf")))
        Assert.True(File.Exists(Path.Combine(key, "Multi.inf")))
        ' Sections app 0x4000 (8192 bytes) and data 0x6400 (2048 bytes) follow the 1024-byte header;
        ' the gap between them is filled with 0.
        Dim pkg As Byte() = File.ReadAllBytes(Path.Combine(pkgDir, "mn_main.bsupd"))
        Dim bin As Byte() = File.ReadAllBytes(Path.Combine(key, "MN_01.bin"))
        ' The app section at 0x4000 spans 8192 bytes, and data starts at 0x6400. The gap is
        ' 0x6400-0x4000 = 9216 bytes, minus 8192, leaving 1024 zero bytes. The data section is
        ' read from package offset 1024+8192 = 9216.
        Assert.Equal(pkg.Skip(1024).Take(8192).Concat(New Byte(&H400 - 1) {}).Concat(pkg.Skip(1024 + 8192).Take(2048)), bin)
    End Sub
End Class
