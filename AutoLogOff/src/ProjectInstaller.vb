Imports System.ComponentModel
Imports System.Configuration.Install
Imports System.ServiceProcess
Imports System.Data.SqlTypes
Imports Microsoft.Win32
Imports System.Configuration

''' <summary>
''' Because of RunInstaller(True), install tools run this class. It installs the AutoLogOff service
''' to run as LocalSystem and start automatically, then hooks install, commit and uninstall events
''' to adjust its registry key and start or stop it.
''' </summary>
<RunInstaller(True)> Public Class ProjectInstaller
    Inherits System.Configuration.Install.Installer

#Region " Component Designer generated code "

    Public Sub New()
        MyBase.new()

        'This call is required by the Component Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    'Installer overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Only the designer's components container is released here. The two installers live in
        ' Installers and are handled by the base class.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents is what lets the Handles clauses below bind to ServiceInstaller1's Committed,
    ''' AfterInstall and BeforeUninstall events.
    ''' </summary>
    Friend WithEvents ServiceProcessInstaller1 As System.ServiceProcess.ServiceProcessInstaller
    Friend WithEvents ServiceInstaller1 As System.ServiceProcess.ServiceInstaller

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.ServiceProcessInstaller1 = New System.ServiceProcess.ServiceProcessInstaller
        Me.ServiceInstaller1 = New System.ServiceProcess.ServiceInstaller
        '
        'ServiceProcessInstaller1
        '
        Me.ServiceProcessInstaller1.Account = System.ServiceProcess.ServiceAccount.LocalSystem
        Me.ServiceProcessInstaller1.Password = Nothing
        Me.ServiceProcessInstaller1.Username = Nothing
        '
        'ServiceInstaller1
        '
        Me.ServiceInstaller1.ServiceName = "AutoLogOff"
        Me.ServiceInstaller1.StartType = System.ServiceProcess.ServiceStartMode.Automatic
        Me.Installers.AddRange(New System.Configuration.Install.Installer() {Me.ServiceProcessInstaller1, Me.ServiceInstaller1})

    End Sub

#End Region


    ''' <summary>
    ''' Committed fires only after the whole install transaction succeeds, so the service is
    ''' registered by the time it is started here.
    ''' </summary>
    Private Sub ServiceInstaller1_Committed(ByVal sender As System.Object, ByVal e As System.Configuration.Install.InstallEventArgs) Handles ServiceInstaller1.Committed
        'Start auto logoff service
        Dim description As String
        Dim regKey As Microsoft.Win32.RegistryKey
        Try
            description = "The purpose of this windows service is to limit the access of restricted user to the system."
            ' CreateSubKey opens the existing service key or creates it. The Nothing check skips
            ' the writes if it returns no key.
            regKey = Registry.LocalMachine.CreateSubKey("SYSTEM\CurrentControlSet\Services\AutoLogOff\")
            If (Not IsNothing(regKey)) Then
                regKey.SetValue("Type", 272)
                regKey.SetValue("Description", description)
                regKey.Close()
            End If
            AddToLog("Start Service")

            ' StartWindowsService logs its own failures, so a start failure does not fail the
            ' commit. Registry errors are rethrown to the installer.
            StartWindowsService()
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    'reconfiguration the configuration services
    Private Sub ServiceInstaller1_AfterInstall(ByVal sender As System.Object, ByVal e As System.Configuration.Install.InstallEventArgs) Handles ServiceInstaller1.AfterInstall
        ' Failures here are only logged, so the installation goes on even if reconfiguration
        ' throws.
        Try
            Dim configuration As New ServiceConfigurationController.ServiceConfiguration()
            configuration.ReConfiguration()
        Catch ex As Exception
            AddToLog("Configuration service :" + ex.Message)
        End Try

    End Sub

    Private Sub ServiceInstaller1_BeforeUninstall(ByVal sender As System.Object, ByVal e As System.Configuration.Install.InstallEventArgs) Handles ServiceInstaller1.BeforeUninstall
        Try


            'Stop the service run 
            AddToLog("Stop Service")
            ' The service is stopped before its key is deleted. Stop failures are logged and
            ' ignored, while a failing DeleteSubKeyTree is rethrown.
            StopWindowsService()

            'delete the registry
            Registry.LocalMachine.DeleteSubKeyTree("SYSTEM\CurrentControlSet\Services\AutoLogOff\")


        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#Region "Start/Stop windows service"
    'Start windows service
    Private Sub StartWindowsService()

        Try
            Dim service As ServiceController

            ' Every installed service is enumerated and matched by exact name, and each controller
            ' is disposed, matched or not. Start returns without waiting for the service to reach
            ' Running.
            For Each service In System.ServiceProcess.ServiceController.GetServices
                If service.ServiceName = "AutoLogOff" Then
                    'start the service
                    service.Start()
                End If
                service.Dispose()
            Next
        Catch ex As Exception
            AddToLog("Start autologoff windows service failure! " + ex.Message)
        End Try

    End Sub

    'Stop autologoff service
    Private Sub StopWindowsService()
        Try
            Dim service As ServiceController
            For Each service In System.ServiceProcess.ServiceController.GetServices
                If service.ServiceName = "AutoLogOff" Then
                    'stop the service
                    service.Stop()
                End If
                service.Dispose()
            Next
        Catch ex As Exception
            AddToLog("Stop autologoff windows service failure!" + ex.Message)
        End Try
    End Sub
#End Region

#Region "Log all the events for auto logoff service"
    ''' <summary>
    ''' Each call opens Log.txt in the application's base directory, writes one line as dd/MM/yyyy,
    ''' a colon, then the text, and closes the file. No time of day is recorded.
    ''' </summary>
    Friend Shared Sub AddToLog(ByVal logText As String)
        Dim logPath As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Log.txt") 'path of the log file 

        Dim tw As TextWriterTraceListener

        tw = New TextWriterTraceListener(logPath)
        'write the event into the log file
        tw.WriteLine(DateTime.Now.ToString("dd/MM/yyyy") & ":" & logText)
        tw.Close()
    End Sub
#End Region


End Class
