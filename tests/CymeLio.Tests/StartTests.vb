Imports CymeLio

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class StartTests
    <Fact>
    Public Sub InitAppThenMainFormLoads()
        Dim frm As frmMain = TestEnv.MainForm()
        Assert.Equal(5, frm.lstStrums.Columns.Count)
        Assert.True(frm.lstStrums.CheckBoxes)
        Assert.NotNull(frm.cmdF1.Image)
        Assert.Equal(g_Caption, frm.Text)
    End Sub
End Class
