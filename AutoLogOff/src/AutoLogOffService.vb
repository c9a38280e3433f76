Imports System.Management
Imports System.ServiceProcess
Imports ServiceConfigurationController

''' <summary>
''' The AutoLogOff Windows service: once at start and then every minute, logs off the interactive
''' account when it is restricted and the time lies outside the unrestricted window.
''' </summary>
Public Class AutoLogOffService
    Inherits ServiceBase

    Private WithEvents checkTimer As New Timers.Timer(60000)

    Public Sub New()
        ServiceName = "AutoLogOff"
    End Sub

    Public Shared Sub Main()
        ServiceBase.Run(New AutoLogOffService())
    End Sub

    Protected Overrides Sub OnStart(ByVal args() As String)
        Check()
        checkTimer.Start()
    End Sub

    Protected Overrides Sub OnStop()
        checkTimer.Stop()
    End Sub

    Private Sub checkTimer_Elapsed(ByVal sender As Object, ByVal e As Timers.ElapsedEventArgs) Handles checkTimer.Elapsed
        Check()
    End Sub

    ''' <summary>
    ''' One check against UserDetails.xml beside the program. What it throws is written to Log.txt,
    ''' and the service goes on.
    ''' </summary>
    Friend Sub Check()
        Try
            Dim doc As New Xml.XmlDocument
            doc.XmlResolver = Nothing
            doc.Load(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "UserDetails.xml"))

            Using key As LicenseKey = LicenseKey.FromString(Helper.Unscramble(doc.SelectSingleNode("/Settings/Licence").InnerText))
                If Not key.IsValid Then Throw New LicenseKeyInvalidException()
                If key.HasExpired Then Throw New LicenseKeyExpiredException()
            End Using

            Dim userName As String = InteractiveUserName()
            If String.IsNullOrEmpty(userName) Then Return

            Dim sid As String = Win32API.FromName(userName)
            For Each Node As Xml.XmlNode In doc.SelectNodes("/Settings/UnrestrictedUsers/UnrestrictedUser")
                If Node.InnerText = sid Then Return
            Next

            If Not ClockLock.FrmMain.timeChecker(Helper.Unscramble(doc.SelectSingleNode("/Settings/Start").InnerText), Helper.Unscramble(doc.SelectSingleNode("/Settings/End").InnerText)) Then
                Rebooter.LogOffUser()
            End If
        Catch ex As Exception
            ProjectInstaller.AddToLog(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The interactive account's name without its domain, or Nothing when nobody is logged on.
    ''' </summary>
    Private Shared Function InteractiveUserName() As String
        Using searcher As New ManagementObjectSearcher("SELECT UserName FROM Win32_ComputerSystem")
            For Each computer As ManagementObject In searcher.Get()
                Dim name As String = CStr(computer("UserName"))
                If name Is Nothing Then Return Nothing
                Return name.Substring(name.IndexOf("\") + 1)
            Next
        End Using
        Return Nothing
    End Function

End Class
