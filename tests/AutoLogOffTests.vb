Imports System.Reflection
Imports AutoLogOff
Imports Microsoft.Win32

Public Class AutoLogOffTests

    Private Const ServiceKey As String = "SYSTEM\CurrentControlSet\Services\AutoLogOff"
    Private Shared ReadOnly LogFile As String = IO.Path.Combine(ClockLockTests.Folder, "Log.txt")
    Private Shared ReadOnly RequestLog As String = Environment.GetEnvironmentVariable("WINAPI_REQUEST_LOG")

    Public Sub New()
        IO.File.Delete(LogFile)
        IO.File.Delete(RequestLog)
    End Sub

    <Fact>
    Public Sub ACheckWithAnEmptyLicenceLogsTheRefusalAndLogsNobodyOff()
        ClockLockTests.SaveSettings(ClockLockTests.CurrentAccount)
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

    <Fact>
    Public Sub TheInstallerReconfiguresAfterInstallWritesTheServiceOnCommitAndRemovesItBeforeUninstall()
        LSAPolicies.LsaPolicies.AddAccountPrivilege("", "SeSystemtimePrivilege", ClockLockTests.OtherAccount)
        ClockLockTests.SaveSettings(ClockLockTests.OtherAccount)
        Using installer As New ProjectInstaller
            Raise(installer, "OnAfterInstall")
            Assert.False(LSAPolicies.LsaPolicies.IsAccountPrivilegeEnabled("", "SeSystemtimePrivilege", ClockLockTests.OtherAccount))

            Raise(installer, "OnCommitted")
            Using key As RegistryKey = Registry.LocalMachine.OpenSubKey(ServiceKey)
                Assert.Equal(272, key.GetValue("Type"))
                Assert.StartsWith("The purpose of this windows service", CStr(key.GetValue("Description")))
            End Using
            Assert.Contains(Today.ToString("dd/MM/yyyy") & ":Start Service", IO.File.ReadAllLines(LogFile))

            Raise(installer, "OnBeforeUninstall")
            Assert.Null(Registry.LocalMachine.OpenSubKey(ServiceKey))
            Assert.Contains(Today.ToString("dd/MM/yyyy") & ":Stop Service", IO.File.ReadAllLines(LogFile))
        End Using
    End Sub

    <Fact>
    Public Sub RebooterAsksEachWithItsOwnFlags()
        Rebooter.LogOffUser()
        Rebooter.LockComputer()
        Rebooter.RestartComputer()
        Rebooter.ShutdownComputer()
        Assert.Equal({"ExitWindowsEx 0", "LockWorkStation 0", "ExitWindowsEx 6", "ExitWindowsEx 1"}, IO.File.ReadAllLines(RequestLog))
    End Sub

    <Fact>
    Public Sub KeysThatAreNotValidAreRefusedAsInvalidNotExpired()
        For Each text As String In {"", "not a key", "BCDFG-HJKMP-QRTVW-XY234-6789B", "zzzzz-" & ChrW(&H20AC) & ChrW(&HFFFF)}
            Using key As LicenseKey = LicenseKey.FromString(text)
                Assert.False(key.IsValid)
                Assert.False(key.HasExpired)
                Assert.Equal(Date.MinValue, key.Expires)
            End Using
        Next
    End Sub

End Class
