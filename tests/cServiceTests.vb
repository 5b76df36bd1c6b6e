' Die Tests treiben serviceMain wie der Diensthost: Konstruktor, OnStart(args) und OnStop.
Public Class cServiceTests
    Implements IDisposable

    ''' <summary>
    ''' Each test drives a subclass of serviceMain the way the service host does (constructor,
    ''' OnStart, OnStop) and then checks three outputs: Application event log entries by source and
    ''' event ID, the text protocol beside the program, and running talreDex_Checker processes. The
    ''' constructor points MONO_EVENTLOG_TYPE at a fresh temporary folder, so every instance starts
    ''' with an empty event log. Dispose kills leftover checkers and deletes the checker copy, the
    ''' protocol and that folder. WaitFor polls, because protocol lines and some entries appear only
    ''' after OnStart returns.
    ''' </summary>
    Private Class cService
        Inherits serviceMain

        Public Sub New()
            MyBase.New(Nothing)
        End Sub

        ''' <summary>
        ''' Exposes the protected OnStart; ParamArray lets a test pass switches as separate
        ''' command-line arguments.
        ''' </summary>
        Public Sub DoStart(ParamArray args() As String)
            OnStart(args)
        End Sub

        Public Sub DoStop()
            OnStop()
        End Sub
    End Class

    ''' <summary>
    ''' A new GUID per instance keeps event entries from earlier tests out of Entries.
    ''' </summary>
    Private ReadOnly sEventLogPath As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid.ToString)
    ''' <summary>
    ''' Same path cLog.WriteLog appends to: the startup folder plus the event source name and
    ''' ".log".
    ''' </summary>
    Private ReadOnly sProtocol As String = IO.Path.Combine(Application.StartupPath, "selnoTor TAPI.log")
    Private ReadOnly sChecker As String = IO.Path.Combine(Application.StartupPath, "talreDex_Checker.exe")

    Public Sub New()
        'Jeder Test bekommt ein leeres Ereignisprotokoll
        Environment.SetEnvironmentVariable("MONO_EVENTLOG_TYPE", "local:" & sEventLogPath)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each oProcess As Process In Checkers()
            oProcess.Kill()
        Next
        IO.File.Delete(sChecker)
        ' FailedStart_WritesError_StopsService puts a directory at the protocol path, so either
        ' form must be removed.
        If IO.Directory.Exists(sProtocol) Then IO.Directory.Delete(sProtocol) Else IO.File.Delete(sProtocol)
        If IO.Directory.Exists(sEventLogPath) Then IO.Directory.Delete(sEventLogPath, True)
    End Sub

    Private Shared Function Checkers() As Process()
        Return Process.GetProcessesByName("talreDex_Checker")
    End Function

    Private Function StartChecker() As Process
        ' File.Copy throws if sChecker already exists, so Dispose has to delete it after each
        ' test.
        IO.File.Copy(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../stubs/talreDex_Checker/bin/talreDex_Checker.exe"), sChecker)
        StartChecker = Process.Start(sChecker)
        ' Checkers().Single later relies on exactly one checker process being visible at this
        ' point.
        WaitFor(Function() Checkers().Length = 1)
    End Function

    Private Shared Sub WaitFor(ByVal fCondition As Func(Of Boolean))
        ' 45 seconds covers the 30-second start delay in the switch test, with margin; the
        ' condition is polled every 200 ms.
        Dim dEnd As Date = Now.AddSeconds(45)
        Do Until fCondition()
            Assert.True(Now < dEnd, "Zeitüberschreitung")
            Threading.Thread.Sleep(200)
        Loop
    End Sub

    Private Function Protocol() As String()
        ' Returns an empty array before the first write, so Length checks work from the start.
        Return If(IO.File.Exists(sProtocol), IO.File.ReadAllLines(sProtocol), New String() {})
    End Function

    Private Shared Function Entries(ByVal iEventID As Integer) As EventLogEntry()
        Using oLog As New EventLog("Application")
            ' Event IDs as the tests use them: 100 start information, 200 failed start, 300
            ' checker could not start, 400 once the service has stopped.
            Return oLog.Entries.Cast(Of EventLogEntry).Where(Function(e) e.Source = "selnoTor TAPI" AndAlso e.InstanceId = iEventID).ToArray
        End Using
    End Function

    <Fact>
    Public Sub StartAndStop_WriteEventLogAndProtocol()
        Dim oService As New cService
        oService.DoStart("-nostartdelay", "-p")
        Dim oStart As EventLogEntry = Entries(100).Single
        Assert.Equal(EventLogEntryType.Information, oStart.EntryType)
        Assert.Contains("Version " & GetType(serviceMain).Assembly.GetName.Version.ToString, oStart.Message)
        ' With -nostartdelay, frmMain.StartUp skips the delay line, so the first line is the start
        ' message.
        WaitFor(Function() Protocol().Length = 1)
        Assert.Contains("gestartet", Protocol()(0))

        oService.DoStop()
        Assert.Contains("beendet", Protocol()(1))
        Assert.Single(Entries(400))
    End Sub

    <Fact>
    Public Sub Start_RestartsChecker_StopEndsIt()
        Dim oOld As Process = StartChecker()
        Dim oService As New cService
        oService.DoStart("-nostartdelay", "-p")
        WaitFor(Function() Protocol().Length = 1)
        ' Start kills the running checker and launches a new one, hence a different process ID.
        Assert.True(oOld.HasExited)
        Assert.NotEqual(oOld.Id, Checkers().Single.Id)

        oService.DoStop()
        WaitFor(Function() Checkers().Length = 0)
    End Sub

    <Fact>
    Public Sub Start_CheckerCannotStart_WritesError()
        'Eine Checker-Datei, die sich nicht ausführen lässt
        IO.File.WriteAllText(sChecker, "")
        Dim oService As New cService
        oService.DoStart("-nostartdelay")
        WaitFor(Function() Entries(300).Length = 1)
        oService.DoStop()
    End Sub

    <Fact>
    Public Sub StopBeforeStart_EndsCleanly()
        Dim oChecker As Process = StartChecker()
        ' Stopping before any start leaves the checker running, yet still writes one stop entry.
        Call New cService().DoStop()
        Assert.False(oChecker.HasExited)
        Assert.Single(Entries(400))
    End Sub

    <Fact>
    Public Sub FailedStart_WritesError_StopsService()
        ' AppendAllText then fails on the directory, so StartUp catches it, writes event 200,
        ' turns the protocol off and requests the stop that yields 400.
        IO.Directory.CreateDirectory(sProtocol)
        Call New cService().DoStart("-nostartdelay", "-p")
        WaitFor(Function() Entries(400).Length = 1)
        Assert.Equal(EventLogEntryType.Error, Entries(200).Single.EntryType)
    End Sub

    <Fact>
    Public Sub Switches_CaseInsensitive_BySubstring_OneFlagAnArgument()
        'Nur -p (als Teil, groß geschrieben): erst die Startverzögerung, dann der Start
        Dim oService As New cService
        oService.DoStart("x-Px")
        WaitFor(Function() Protocol().Length = 1)
        Assert.Contains("30 Sekunden", Protocol()(0))
        WaitFor(Function() Protocol().Length = 2)
        oService.DoStop()
        IO.File.Delete(sProtocol)

        'Ein Argument setzt nur den ersten Schalter: kein Protokoll
        oService = New cService
        ' Only the first switch found takes effect, so the protocol stays empty.
        oService.DoStart("-nostartdelay-p")
        Threading.Thread.Sleep(2000)
        oService.DoStop()
        Assert.Empty(Protocol())
    End Sub

    <Fact>
    Public Sub InstallAndUninstall_RunProjectInstaller()
        'Wie installutil: die Klasse mit RunInstaller(True) im Programm
        Dim oInstaller As Installer = Activator.CreateInstance(GetType(serviceMain).Assembly.GetTypes.Single(Function(t) TypeDescriptor.GetAttributes(t).Contains(RunInstallerAttribute.Yes)))
        Dim oState As New Hashtable
        oInstaller.Context = New InstallContext()
        oInstaller.Install(oState)
        oInstaller.Commit(oState)

        Dim oService As ServiceInstaller = oInstaller.Installers.OfType(Of ServiceInstaller).Single
        Assert.Equal(New cService().ServiceName, oService.ServiceName)
        Assert.Equal(ServiceStartMode.Automatic, oService.StartType)
        Assert.Equal(ServiceAccount.LocalSystem, oInstaller.Installers.OfType(Of ServiceProcessInstaller).Single.Account)
        oInstaller.Uninstall(oState)
    End Sub

End Class
