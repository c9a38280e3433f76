' Stand-in for System.ServiceProcess.ServiceController, the Windows Service Control Manager's
' client, which Mono leaves unimplemented off Windows. It controls services run by Mono's
' mono-service instead: the services are the executables that the SCM_SERVICES environment
' variable lists (separated like PATH), each named after its file. A service runs while the
' process its lock file (the executable's path plus ".lock") names is alive.
Imports System.IO
Imports System.Runtime.InteropServices

Namespace Global.System.ServiceProcess

    Public Enum ServiceControllerStatus
        Stopped = 1
        StartPending = 2
        StopPending = 3
        Running = 4
        ContinuePending = 5
        PausePending = 6
        Paused = 7
    End Enum

    Public Class ServiceController
        Inherits System.ComponentModel.Component

        Private Const SIGTERM As Integer = 15

        <DllImport("libc", SetLastError:=True)> _
        Private Shared Function kill(ByVal pid As Integer, ByVal sig As Integer) As Integer
        End Function

        Private ReadOnly executable As String

        Private Sub New(ByVal executable As String)
            Me.executable = Path.GetFullPath(executable)
        End Sub

        Public Shared Function GetServices() As ServiceController()
            Dim setting As String = Environment.GetEnvironmentVariable("SCM_SERVICES")
            If String.IsNullOrEmpty(setting) Then Return New ServiceController() {}
            Return setting.Split(New Char() {Path.PathSeparator}, StringSplitOptions.RemoveEmptyEntries).Select(Function(exe) New ServiceController(exe)).ToArray()
        End Function

        Public ReadOnly Property ServiceName() As String
            Get
                Return Path.GetFileNameWithoutExtension(executable)
            End Get
        End Property

        Private ReadOnly Property LockFile() As String
            Get
                Return executable & ".lock"
            End Get
        End Property

        ''' <summary>
        ''' The process the lock file names, or 0 when there is none.
        ''' </summary>
        Private Function ServicePid() As Integer
            Dim pid As Integer
            If File.Exists(LockFile) AndAlso Integer.TryParse(File.ReadAllText(LockFile).Trim(), pid) Then Return pid
            Return 0
        End Function

        Public ReadOnly Property Status() As ServiceControllerStatus
            Get
                Dim stat As String = "/proc/" & ServicePid() & "/stat"
                ' The third field of stat is the process state; Z is a process that has ended.
                If File.Exists(stat) AndAlso File.ReadAllText(stat).Split(")"c)(1).Trim()(0) <> "Z"c Then
                    Return ServiceControllerStatus.Running
                End If
                Return ServiceControllerStatus.Stopped
            End Get
        End Property

        Public Sub Start()
            If Status = ServiceControllerStatus.Running Then Throw New InvalidOperationException(ServiceName & " is already running.")
            If File.Exists(LockFile) Then File.Delete(LockFile)
            Process.Start("mono-service", String.Format("-l:""{0}"" -d:""{1}"" ""{2}""", LockFile, Path.GetDirectoryName(executable), executable)).WaitForExit()
        End Sub

        ''' <summary>
        ''' SIGTERM makes mono-service call the service's OnStop and end.
        ''' </summary>
        Public Sub [Stop]()
            If Status <> ServiceControllerStatus.Running Then Throw New InvalidOperationException(ServiceName & " is not running.")
            kill(ServicePid(), SIGTERM)
        End Sub

        Public Sub WaitForStatus(ByVal desiredStatus As ServiceControllerStatus)
            While Status <> desiredStatus
                Threading.Thread.Sleep(100)
            End While
        End Sub

    End Class

End Namespace
