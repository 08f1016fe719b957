Imports System.IO
Imports CymeLio
Imports CymeLio.VMInstruments

''' <summary>
''' The Viewer command on a backup file written by the program's own SaveBckFile. The files the
''' viewer opens go to a stand-in xdg-open (the opener on Linux) that lists them.
''' </summary>
Public Class ViewerTests
    Private Shared m_Bck As String
    Private Shared ReadOnly m_Dir As String = Path.Combine(Path.GetTempPath, "viewer_tests")

    ' The files given to the stand-in xdg-open, which runs apart from the test.
    Private Function Opened() As String
        Dim f As String = Path.Combine(m_Dir, "opened")
        For i = 1 To 50
            If File.Exists(f) Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Return File.ReadAllText(f).Trim
    End Function

    ' A backup of BN1, TD1 and the HMI PC3, made as the Backup command makes it.
    Private Shared Function BackupFile() As String
        If m_Bck IsNot Nothing Then Return m_Bck
        Directory.CreateDirectory(m_Dir)
        File.WriteAllText(Path.Combine(m_Dir, "xdg-open"), "#!/bin/sh" & vbLf & "echo ""$1"" >> " & m_Dir & "/opened" & vbLf)
        Process.Start("chmod", "+x " & m_Dir & "/xdg-open").WaitForExit()
        Environment.SetEnvironmentVariable("PATH", m_Dir & ":" & Environment.GetEnvironmentVariable("PATH"))
        Dim frm As frmMain = TestEnv.MainForm()
        Using New DialogAnswerer(DialogResult.OK)
            If Not cVMSys.IsConnected Then frm.ConnectionScan(False)
        End Using
        cDevsStrums.SelectedStrums.Clear()
        For Each k In {"BN1", "TD1", "PC3"}
            Dim I As Instrument = cDevsStrums(k)
            cDevsStrums.SelectedStrums.Add(cDevsStrums.SelectedStrums.Count, I)
            I.Bck_Backup()
            Do While I.ActionBusy : Application.DoEvents() : Loop
        Next
        m_Bck = Path.Combine(m_Dir, "site.bck")
        Assert.True(cDevsStrums.SaveBckFile(m_Bck))
        Return m_Bck
    End Function

    ' Runs Viewer on the file: types the name into the file dialog (its editable combo box), checks
    ' the entries of the keys, answers OK to any message and returns the messages' texts. The XML
    ' files go to m_Dir.
    Private Function View(sFile As String, ParamArray keys As String()) As List(Of String)
        Dim shown As New List(Of String)
        File.Delete(Path.Combine(m_Dir, "opened"))
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).ToList
                                       Dim cbo = Descendants(f).OfType(Of ComboBox).FirstOrDefault(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown)
                                       If Not f.Modal Then
                                       ElseIf TypeOf f Is frmViewer Then
                                           For Each it As ListViewItem In CType(f, frmViewer).lstStrums.Items
                                               it.Checked = keys.Contains(CType(it.Tag, Instrument).Key)
                                           Next
                                           f.DialogResult = DialogResult.OK
                                       ElseIf cbo IsNot Nothing Then
                                           cbo.Text = sFile
                                           CType(f.AcceptButton, Button).PerformClick()
                                       Else
                                           shown.Add(String.Join(" ", Descendants(f).OfType(Of Label).Select(Function(l) l.Text)))
                                           f.DialogResult = DialogResult.OK
                                       End If
                                   Next
                               End Sub
            t.Start()
            Dim cwd As String = Environment.CurrentDirectory
            Environment.CurrentDirectory = m_Dir
            modViewer.Viewer(cVMSys.SystemType, TestEnv.MainForm())
            Environment.CurrentDirectory = cwd
        End Using
        Return shown
    End Function

    Private Shared Function Descendants(c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control).SelectMany(Function(x) {x}.Concat(Descendants(x)))
    End Function

    <Fact>
    Public Sub HmiEntryBecomesXmlWithItsHeaderComment()
        Dim shown = View(BackupFile(), "PC3")
        Dim xml As String = Path.Combine(m_Dir, cDevsStrums.ColStrumFils("PC3").VisDescr & ".xml")
        Dim lines = File.ReadAllLines(xml)
        Assert.Matches("^<!-- Id: P-03 Len: \d+ -->$", lines(0))
        Assert.Contains("<Param Name=""Units"" Value=""mbar""/></HMI>", lines(1))
        Assert.Equal(Path.GetFileName(xml), Opened())
        Assert.Empty(shown)
    End Sub

    <Fact>
    Public Sub DeviceEntryBecomesReportOfItsLayout()
        Dim shown = View(BackupFile(), "BN1")
        Dim txt As String = Path.Combine(TempFolder, "site_BN1.txt")
        Dim report = File.ReadAllText(txt)
        Assert.Contains("Layout: BN_A-3 (folder BN)", report)
        Assert.Contains("EE id: A (65)" & vbLf & "EE version: 3" & vbLf & "Size: 4096 bytes", report)
        Assert.Equal(txt, Opened())
        Assert.Empty(shown)
    End Sub

    ' BN1's record cut to half its memory (the tail is zero-filled) and TD1's EE id made unknown.
    <Fact>
    Public Sub ShortEntryIsZeroFilledAndUnknownLayoutIsRefused()
        Dim b As New List(Of Byte)(File.ReadAllBytes(BackupFile()))
        Dim pos As Integer = 16
        For n = 1 To BitConverter.ToUInt16(b.ToArray, 14)
            Dim len As Integer = BitConverter.ToInt32(b.ToArray, pos + 30)
            Select Case BitConverter.ToInt16(b.ToArray, pos + 18)
                Case InstrType.BN
                    b.RemoveRange(pos + 34 + len \ 2, len \ 2)
                    len \= 2
                    b.RemoveRange(pos + 30, 4) : b.InsertRange(pos + 30, BitConverter.GetBytes(len))
                Case InstrType.TD
                    b(pos + 27) = Asc("?")
            End Select
            pos += 34 + len
        Next
        Dim sFile = Path.Combine(m_Dir, "cut.bck")
        File.WriteAllBytes(sFile, b.ToArray)
        Dim shown = View(sFile, "BN1", "TD1")
        Assert.Equal({String.Format(CymeLio.My.Resources.sViewerUnparsableBackup, cDevsStrums.ColStrumFils("TD1").VisDescr)}, shown)
        Dim report = File.ReadAllLines(Path.Combine(TempFolder, "cut_BN1.txt"))
        Assert.Contains("Size: 4096 bytes", report)
        Assert.Equal("00000FF0  00 00 00 00 00 00 00 00 00 00 00 00 00 00 00 00  ................", report.Last)
    End Sub

    ' A .bck15 file is read as VM15 in any system, and the system type is put back after it and
    ' after a file that can't be read.
    <Fact>
    Public Sub Vm15FileIsReadAsVm15AndTheSystemTypeIsPutBack()
        Dim b = File.ReadAllBytes(BackupFile())
        b(0) = 15
        Dim before = cVMSys.SystemType
        Dim sFile = Path.Combine(m_Dir, "site.bck15")
        File.WriteAllBytes(sFile, b)
        Assert.Empty(View(sFile, "PC3"))
        Assert.Equal(eSystemType.VM15, cDevsStrums.HeadFileMode)
        Assert.Equal(before, cVMSys.SystemType)
        File.WriteAllBytes(sFile, {15, 0, 1, 2})
        View(sFile)
        Assert.Equal(before, cVMSys.SystemType)
    End Sub
End Class
