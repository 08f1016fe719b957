Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports CymeLio

''' <summary>
''' The program's start for the tests. The test host is the entry program, so the files InitApp reads
''' beside the executable (dllAnalisiFile.dll, CymeLio.ini) are put beside it; CymeLio.ini points at
''' the device stand-in VMSim, started once on a free port of 127.0.0.1; then InitApp runs once.
''' </summary>
Public Module TestEnv
    Private m_Started As Boolean
    Private m_Sim As Process
    Public SimPort As Integer

    Public ReadOnly Property ExeDir As String
        Get
            Return Path.GetDirectoryName(Application.ExecutablePath)
        End Get
    End Property

    Public ReadOnly Property RepoDir As String
        Get
            Return Path.GetFullPath(Path.Combine(Path.GetDirectoryName(GetType(TestEnv).Assembly.Location), "../../../../.."))
        End Get
    End Property

    Public Function FreePort() As Integer
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        FreePort = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
    End Function

    Public Sub Start()
        If m_Started Then Return
        ' As the program's application framework sets it.
        Application.SetCompatibleTextRenderingDefault(False)
        Dim here As String = Path.GetDirectoryName(GetType(TestEnv).Assembly.Location)
        File.Copy(Path.Combine(here, "dllAnalisiFile.dll"), Path.Combine(ExeDir, "dllAnalisiFile.dll"), True)
        SimPort = FreePort()
        ' The instruments listen on port + AddrF, up to 117 above.
        Dim psi As New ProcessStartInfo("mono", String.Format("""{0}"" --port {1}", Path.Combine(RepoDir, "stubs/VMSim/bin/Debug/net48/VMSim.exe"), SimPort)) With {.UseShellExecute = False}
        m_Sim = Process.Start(psi)
        AddHandler AppDomain.CurrentDomain.ProcessExit, Sub() If Not m_Sim.HasExited Then m_Sim.Kill()
        ' The test host may be ended before ProcessExit: tests/run.sh ends VMSim by this id.
        File.WriteAllText(Path.Combine(here, "VMSim.pid"), m_Sim.Id.ToString)
        File.WriteAllText(Path.Combine(ExeDir, "CymeLio.ini"), String.Format("[Settings]{0}TCP/IP=127.0.0.1{0}Port={1}{0}", vbCrLf, SimPort))
        Threading.Thread.Sleep(1500)
        InitApp()
        m_Started = True
    End Sub

    ''' <summary>
    ''' The main form, loaded (its Load reads the settings).
    ''' </summary>
    Public Function Connected() As frmMain
        Dim frm As frmMain = MainForm()
        If Not cVMSys.IsConnected Then frm.ConnectionScan(False)
        Return frm
    End Function

    ''' <summary>
    ''' Pumps the messages until the condition holds or the milliseconds have passed.
    ''' </summary>
    Public Sub WaitUntil(cond As Func(Of Boolean), ms As Integer)
        Dim limit As Date = Now.AddMilliseconds(ms)
        Do Until cond() OrElse Now > limit
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
    End Sub

    Public Function MainForm() As frmMain
        Start()
        Dim frm As frmMain = CymeLio.My.MyProject.Forms.frmMain
        If Not frm.Visible Then frm.Show()
        Application.DoEvents()
        Return frm
    End Function

    ''' <summary>
    ''' The lowest row of the label's text as the label draws it with room below.
    ''' </summary>
    Public Function TextBottom(lbl As Label) As Integer
        Using probe As New Label With {.UseCompatibleTextRendering = lbl.UseCompatibleTextRendering, .Font = lbl.Font, .Text = lbl.Text, .Size = New Size(lbl.Width, lbl.Height + 100)}, bmp As New Bitmap(probe.Width, probe.Height)
            probe.DrawToBitmap(bmp, New Rectangle(Point.Empty, bmp.Size))
            Return Enumerable.Range(0, bmp.Height).Last(Function(y) Enumerable.Range(0, bmp.Width).Any(Function(x) bmp.GetPixel(x, y).GetBrightness < 0.4))
        End Using
    End Function

    ''' <summary>
    ''' While alive, answers every modal dialog the program opens with the given result and keeps the
    ''' texts of their labels in Shown.
    ''' </summary>
    Public Class DialogAnswerer
        Implements IDisposable
        Public ReadOnly Shown As New List(Of String)
        Private WithEvents m_Timer As New Timer With {.Interval = 100}
        Private ReadOnly m_Answer As DialogResult
        Private ReadOnly m_Prepare As Action(Of Form)

        Public Sub New(ByVal answer As DialogResult, Optional ByVal prepare As Action(Of Form) = Nothing)
            m_Answer = answer
            m_Prepare = prepare
            m_Timer.Start()
        End Sub

        Private Sub Tick(sender As Object, e As EventArgs) Handles m_Timer.Tick
            For Each f As Form In Application.OpenForms.Cast(Of Form).ToList
                If f.Modal Then
                    Shown.Add(String.Join(" ", f.Controls.OfType(Of Label).Select(Function(l) l.Text)))
                    If m_Prepare IsNot Nothing Then m_Prepare(f)
                    f.DialogResult = m_Answer
                End If
            Next
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            m_Timer.Dispose()
        End Sub
    End Class
End Module
