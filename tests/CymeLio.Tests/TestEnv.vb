Imports System.IO
Imports CymeLio

''' <summary>
''' The program's start for the tests: the test host is the entry program, so the files InitApp reads
''' beside the executable (dllAnalisiFile.dll, CymeLio.ini) are put beside it, then InitApp runs once.
''' </summary>
Public Module TestEnv
    Private m_Started As Boolean

    Public ReadOnly Property ExeDir As String
        Get
            Return Path.GetDirectoryName(Application.ExecutablePath)
        End Get
    End Property

    Public Sub Start()
        If m_Started Then Return
        Dim here As String = Path.GetDirectoryName(GetType(TestEnv).Assembly.Location)
        File.Copy(Path.Combine(here, "dllAnalisiFile.dll"), Path.Combine(ExeDir, "dllAnalisiFile.dll"), True)
        InitApp()
        m_Started = True
    End Sub
End Module
