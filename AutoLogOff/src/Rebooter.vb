Imports ServiceConfigurationController
Imports System.Management
Imports System.Runtime.Serialization.Formatters.Soap
Imports System.Threading
Imports System.Diagnostics
Imports System.Runtime.InteropServices

Module Rebooter

    <DllImport("user32.dll", EntryPoint:="LockWorkStation", ExactSpelling:=True)> _
    Public Function LockWorkStation() As Boolean
    End Function

    <DllImport("kernel32.dll", EntryPoint:="GetCurrentProcess", ExactSpelling:=True)> _
    Public Function GetCurrentProcess() As IntPtr
    End Function

    Declare Auto Function OpenProcessToken Lib "advapi32.dll" (ByVal h As IntPtr, ByVal acc As Int32, ByRef phtok As IntPtr) As Boolean
    <StructLayout(LayoutKind.Sequential, Pack:=1)> Public Structure TokenPrivileges
        Dim Count As Int32
        Dim Luid As Int64
        Dim Attr As Int32
    End Structure
    Declare Auto Function LookupPrivilegeValue Lib "advapi32.dll" (ByVal host As String, ByVal name As String, ByRef pluid As Int64) As Boolean
    Declare Function AdjustTokenPrivileges Lib "advapi32.dll" (ByVal htok As IntPtr, ByVal disall As Boolean, ByRef newst As TokenPrivileges, ByVal len As Int32, ByVal prev As IntPtr, ByVal relen As IntPtr) As Boolean
    Declare Function ExitWindowsEx Lib "user32.dll" (ByVal flg As Int32, ByVal rea As Int32) As Int32
    Declare Function CloseHandle Lib "kernel32.dll" (ByVal h As IntPtr) As Boolean

    Const SE_PRIVILEGE_ENABLED As Int32 = 2
    Const TOKEN_QUERY As Int32 = 8
    Const TOKEN_ADJUST_PRIVILEGES As Int32 = 32
    Const SE_SHUTDOWN_NAME As String = "SeShutdownPrivilege"
    Const EWX_LOGOFF As Int32 = &H0 'Shuts down all processes running in the interactive user's logon session, closes the interactive user's logon session, and returns the user to the logged-off state. This value cannot be combined with other flags.
    Const EWX_SHUTDOWN As Int32 = &H1 'Shuts down the system to a point at which it is safe to turn off the power. All running processes are forced to shut down after a hard-coded timeout of 20 seconds. There is no method provided to cancel the shutdown or check the time remaining before forced shutdown.
    Const EWX_REBOOT As Int32 = &H2 'Shuts down the system and then restarts it, as if the user selected Restart in the shutdown dialog box. If the computer does not start in 3 minutes, the computer is restarted. All running processes are forced to shut down after a hard-coded timeout of 20 seconds. There is no method provided to cancel the shutdown or check the time remaining before forced shutdown.
    Const EWX_FORCE As Int32 = &H4 'Forces processes to terminate. When this flag is set, the system does not send the WM_QUERYENDSESSION and WM_ENDSESSION messages. This can cause the applications to lose data. Therefore, you should only use this flag in an emergency.
    Const EWX_POWEROFF As Int32 = &H8 'Shuts down the system and turns off the power. The system must support the power-off feature.
    Const EWX_FORCEIFHUNG As Int32 = &H10
    Public Function ExitWindows(ByVal ExitType As Int32) As Int32
        Dim hdl As IntPtr
        Dim hToken As IntPtr = IntPtr.Zero
        Dim tp As TokenPrivileges
        Dim retb As Boolean
        hdl = GetCurrentProcess() 'get a handle to current process for identity
        retb = OpenProcessToken(hdl, (TOKEN_ADJUST_PRIVILEGES Or TOKEN_QUERY), hToken) 'get the handle of token with permissions to make shutdown call
        tp.Count = 1
        tp.Luid = 0
        tp.Attr = SE_PRIVILEGE_ENABLED
        retb = LookupPrivilegeValue("", SE_SHUTDOWN_NAME, tp.Luid) 'get the LUID for our "SeShutdownPrivilege"
        retb = AdjustTokenPrivileges(hToken, False, tp, 0, IntPtr.Zero, IntPtr.Zero) 'adjust process token privileges to add permission to shutdown
        ExitWindows = ExitWindowsEx(ExitType, 0)
        CloseHandle(hToken) 'release the token handle opened above
    End Function

    Public Sub ShutdownComputer()
        ExitWindows(EWX_SHUTDOWN)
    End Sub

    Public Sub RestartComputer()
        ExitWindows(EWX_REBOOT Or EWX_FORCE)
    End Sub


    Public Sub LogOffUser()
        ExitWindows(EWX_LOGOFF)
    End Sub


    Public Sub LockComputer()
        LockWorkStation()
    End Sub
End Module
