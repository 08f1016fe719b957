Imports CymeLio.VMInstruments

''' <summary>
''' Lists the entries of the backup file just read (cDevsStrums.ColStrumFils) with check boxes;
''' F1 (OK) views the checked ones, F2 cancels. The caller fills lblFile, LblServiceVer and LblMode.
''' </summary>
Public Class frmViewer

    ''' <summary>
    ''' The checked entries of the file.
    ''' </summary>
    Public ReadOnly Property SelectedStrums As List(Of Instrument)
        Get
            Return lstStrums.CheckedItems.Cast(Of ListViewItem).Select(Function(i) CType(i.Tag, Instrument)).ToList
        End Get
    End Property

    Private Sub frmViewer_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ResizeFontControls(Me)
        Me.Icon = frmMain.Icon
        Me.Text = g_Caption
        ConfigureObject(g_cTT2, cmdF1, eHMI_Img.GRD_V, "", False, g_ShowToolTips)
        ConfigureObject(g_cTT2, cmdF2, eHMI_Img.GRD_X, "", False, g_ShowToolTips)

        InitListView(lstStrums, True)
        lstStrums.Columns.RemoveAt(LST_COL_STS)
        lstStrums.Columns(LST_COL_DEV).Width = 285
        For Each cDev As Instrument In cDevsStrums.ColStrumFils.Values
            Dim item As ListViewItem = lstStrums.Items.Add(cDev.VisDescr)
            item.Tag = cDev
            item.SubItems.Add(CStr(If(cDev.IsClient, cDev.IdClient, cDev.Num)))
            item.SubItems.Add(cDev.Version(False))
            item.SubItems.Add(cDev(False))
        Next
    End Sub

    Private Sub frmViewer_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.F1 : cmdF1.PerformClick()
            Case Keys.F2 : cmdF2.PerformClick()
        End Select
    End Sub
End Class
