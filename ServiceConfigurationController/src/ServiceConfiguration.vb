Imports System.Collections.Specialized

''' <summary>
''' Applies the saved settings to the machine: only the unrestricted accounts may change the clock.
''' </summary>
Public Class ServiceConfiguration

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Reads UserDetails.xml beside the program and leaves SeSystemtimePrivilege with its
    ''' unrestricted accounts alone. With no settings file nothing changes.
    ''' </summary>
    Public Sub ReConfiguration()
        Dim filePath As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "UserDetails.xml")
        If Not IO.File.Exists(filePath) Then Return

        Dim doc As New Xml.XmlDocument
        doc.XmlResolver = Nothing
        doc.Load(filePath)

        Dim unrestrictedSids As New List(Of String)
        For Each Node As Xml.XmlNode In doc.SelectNodes("/Settings/UnrestrictedUsers/UnrestrictedUser")
            unrestrictedSids.Add(Node.InnerText)
        Next

        Dim names As New StringCollection
        For Each U As Win32API.UserId In Win32API.Users
            If unrestrictedSids.Contains(U.SID) Then names.Add(U.Name)
        Next

        LSAPolicies.LsaPolicies.LockComputerClock(names, "SeSystemtimePrivilege", "")
    End Sub

End Class
