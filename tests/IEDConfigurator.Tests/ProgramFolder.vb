Imports System.IO
Imports System.Runtime.InteropServices

''' <summary>
''' Under the test host, Application.StartupPath is the host's folder in the SDK. For the test's
''' duration this points it at the test's own folder, where the configurator is built with
''' SCL_Exporter.exe beside it (the install layout), by giving Mono's runtime that command line;
''' the host's own command line is given back at the end. It also ends, after a minute, any
''' program still running whose command line names the test's folder, since the configurator
''' waits for SCL_Exporter.exe without a time limit.
''' </summary>
Public NotInheritable Class ProgramFolder
    Implements IDisposable

    <DllImport("__Internal")>
    Private Shared Function mono_runtime_set_main_args(argc As Integer, argv As String()) As Integer
    End Function

    Private ReadOnly m_HostArgs As String() = Environment.GetCommandLineArgs()
    Private ReadOnly m_Watchdog As Threading.Timer

    Public Sub New(testFolder As String)
        Dim args As String() = DirectCast(m_HostArgs.Clone(), String())
        args(0) = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "IEC61850_IED_Configurator.exe")
        mono_runtime_set_main_args(args.Length, args)
        m_Watchdog = New Threading.Timer(Sub() EndProgramsNaming(testFolder), Nothing, 60000, Threading.Timeout.Infinite)
    End Sub

    Private Shared Sub EndProgramsNaming(folder As String)
        For Each proc As String In Directory.GetDirectories("/proc")
            Try
                If File.ReadAllText(Path.Combine(proc, "cmdline")).Contains(folder) Then Process.GetProcessById(CInt(Path.GetFileName(proc))).Kill()
            Catch
            End Try
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Watchdog.Dispose()
        mono_runtime_set_main_args(m_HostArgs.Length, m_HostArgs)
    End Sub
End Class
