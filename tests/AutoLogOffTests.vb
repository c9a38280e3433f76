Imports System.Reflection
Imports AutoLogOff
Imports Microsoft.Win32

''' <summary>
''' Tests AutoLogOffService and its installer: one Check against settings saved through
''' ClockLockTests.SaveSettings, installer events raised by reflection, and the service process
''' followed through its lock file and /proc. Rebooter is judged by the lines it leaves in the
''' request log, LicenseKey by what it reports.
''' </summary>
Public Class AutoLogOffTests

    Private Const ServiceKey As String = "SYSTEM\CurrentControlSet\Services\AutoLogOff"
    Private Shared ReadOnly LogFile As String = IO.Path.Combine(ClockLockTests.Folder, "Log.txt")
    Private Shared ReadOnly RequestLog As String = Environment.GetEnvironmentVariable("WINAPI_REQUEST_LOG")

    Public Sub New()
        ' xUnit builds a new instance for each test, so each test starts with neither log and its
        ' assertions see only its own lines.
        IO.File.Delete(LogFile)
        IO.File.Delete(RequestLog)
    End Sub

    <Fact>
    Public Sub ACheckWithAnEmptyLicenceLogsTheRefusalAndLogsNobodyOff()
        ClockLockTests.SaveSettings(ClockLockTests.CurrentAccount)
        ' The current account is restricted, but the licence is refused first: Check logs the
        ' message under today's date and never asks for a logoff, so no request log appears.
        Call New AutoLogOffService().Check()
        Assert.Equal({Today.ToString("dd/MM/yyyy") & ":The provided License Key is invalid!"}, IO.File.ReadAllLines(LogFile))
        Assert.False(IO.File.Exists(RequestLog))
    End Sub

    ''' <summary>
    ''' Raises one of the service installer's events, as installutil does; Mono's Installer.Commit
    ''' and Uninstall raise none.
    ''' </summary>
    Private Shared Sub Raise(ByVal installer As ProjectInstaller, ByVal handler As String)
        GetType(Configuration.Install.Installer).GetMethod(handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(installer.ServiceInstaller1, {New Hashtable})
    End Sub

    ''' <summary>
    ''' Waits at most ten seconds until AutoLogOff's lock file names a live process, or none when
    ''' running is False, and returns that process's id, or 0 when none is alive.
    ''' </summary>
    Private Shared Function AwaitService(ByVal running As Boolean) As Integer
        Dim lockFile As String = IO.Path.Combine(ClockLockTests.Folder, "AutoLogOff.exe.lock")
        Dim pid As Integer
        ' 100 tries of 100 ms make the ten seconds; pid is reset on each try so an earlier reading
        ' cannot survive, and a pid of 0 has no /proc entry.
        For tries As Integer = 1 To 100
            pid = 0
            If IO.File.Exists(lockFile) Then Integer.TryParse(IO.File.ReadAllText(lockFile).Trim(), pid)
            Dim stat As String = "/proc/" & pid & "/stat"
            ' A process that has ended but is not yet reaped is a zombie, state Z.
            If Not IO.File.Exists(stat) OrElse IO.File.ReadAllText(stat).Contains(") Z ") Then pid = 0
            ' On timeout the last reading is returned, so a stop that never came yields the
            ' still-live pid.
            If (pid <> 0) = running Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Return pid
    End Function

    <Fact>
    Public Sub TheInstallerReconfiguresAfterInstallStartsTheServiceOnCommitAndStopsAndRemovesItBeforeUninstall()
        LSAPolicies.LsaPolicies.AddAccountPrivilege("", "SeSystemtimePrivilege", ClockLockTests.OtherAccount)
        ClockLockTests.SaveSettings(ClockLockTests.OtherAccount)
        ' GetServices lists the executables in SCM_SERVICES, which makes this AutoLogOff.exe the
        ' service the installer controls.
        Environment.SetEnvironmentVariable("SCM_SERVICES", IO.Path.Combine(ClockLockTests.Folder, "AutoLogOff.exe"))
        Using installer As New ProjectInstaller
            ' Other held the clock right and is restricted in the saved settings, so the
            ' reconfiguration after install must take it away.
            Raise(installer, "OnAfterInstall")
            Assert.False(LSAPolicies.LsaPolicies.IsAccountPrivilegeEnabled("", "SeSystemtimePrivilege", ClockLockTests.OtherAccount))

            Raise(installer, "OnCommitted")
            Try
                Using key As RegistryKey = Registry.LocalMachine.OpenSubKey(ServiceKey)
                    ' 272 is 0x110: a service in its own process (0x10) that may interact with the
                    ' desktop (0x100).
                    Assert.Equal(272, key.GetValue("Type"))
                    Assert.StartsWith("The purpose of this windows service", CStr(key.GetValue("Description")))
                End Using
                Assert.NotEqual(0, AwaitService(True))

                Raise(installer, "OnBeforeUninstall")
                Assert.Null(Registry.LocalMachine.OpenSubKey(ServiceKey))
                Assert.Equal(0, AwaitService(False))
            Finally
                ' Any service still running here is killed, so it cannot outlive this test.
                Dim left As Integer = AwaitService(False)
                If left <> 0 Then Process.GetProcessById(left).Kill()
            End Try
        End Using
        Dim log() As String = IO.File.ReadAllLines(LogFile)
        Assert.Contains(Today.ToString("dd/MM/yyyy") & ":Start Service", log)
        Assert.Contains(Today.ToString("dd/MM/yyyy") & ":Stop Service", log)
        Assert.DoesNotContain(log, Function(line) line.Contains("failure"))
    End Sub

    <Fact>
    Public Sub RebooterAsksEachWithItsOwnFlags()
        Rebooter.LogOffUser()
        Rebooter.LockComputer()
        Rebooter.RestartComputer()
        Rebooter.ShutdownComputer()
        ' ExitWindowsEx flags: 0 logs off, 6 is reboot (2) with force (4), and 1 shuts down;
        ' locking goes through LockWorkStation.
        Assert.Equal({"ExitWindowsEx 0", "LockWorkStation 0", "ExitWindowsEx 6", "ExitWindowsEx 1"}, IO.File.ReadAllLines(RequestLog))
    End Sub

    <Fact>
    Public Sub KeysThatAreNotValidAreRefusedAsInvalidNotExpired()
        ' Each text is refused as invalid, with Expires left at Date.MinValue, so none of them
        ' counts as expired.
        For Each text As String In {"", "not a key", "BCDFG-HJKMP-QRTVW-XY234-6789B", "zzzzz-" & ChrW(&H20AC) & ChrW(&HFFFF)}
            Using key As LicenseKey = LicenseKey.FromString(text)
                Assert.False(key.IsValid)
                Assert.False(key.HasExpired)
                Assert.Equal(Date.MinValue, key.Expires)
            End Using
        Next
    End Sub

End Class
