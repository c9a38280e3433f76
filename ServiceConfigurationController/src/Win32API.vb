Imports System.Runtime.InteropServices
Imports System.Security.Principal

''' <summary>
''' This machine's local accounts and their SIDs, through the Windows API.
''' </summary>
Public Class Win32API

    Private Const FILTER_NORMAL_ACCOUNT As Integer = 2
    Private Const MAX_PREFERRED_LENGTH As Integer = -1

    ''' <summary>
    ''' One local account. The list box shows its Name.
    ''' </summary>
    Public Class UserId
        Public Name As String
        Public SID As String

        Public Overrides Function ToString() As String
            Return Name
        End Function
    End Class

    <DllImport("netapi32.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function NetUserEnum(ByVal serverName As String, ByVal level As Integer, ByVal filter As Integer, ByRef bufPtr As IntPtr, ByVal prefMaxLen As Integer, ByRef entriesRead As Integer, ByRef totalEntries As Integer, ByRef resumeHandle As Integer) As Integer
    End Function

    <DllImport("netapi32.dll")> _
    Private Shared Function NetApiBufferFree(ByVal buffer As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' The local accounts, each with its SID. The list is read at level 0, an array of name
    ''' pointers.
    ''' </summary>
    Public Shared Function Users() As List(Of UserId)
        Dim result As New List(Of UserId)
        Dim buffer As IntPtr = IntPtr.Zero
        Dim entriesRead, totalEntries, resumeHandle As Integer

        If NetUserEnum(Nothing, 0, FILTER_NORMAL_ACCOUNT, buffer, MAX_PREFERRED_LENGTH, entriesRead, totalEntries, resumeHandle) <> 0 Then Return result
        Try
            For i As Integer = 0 To entriesRead - 1
                Dim U As New UserId
                U.Name = Marshal.PtrToStringUni(Marshal.ReadIntPtr(buffer, i * IntPtr.Size))
                U.SID = FromName(U.Name)
                result.Add(U)
            Next
        Finally
            NetApiBufferFree(buffer)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' The account's SID as a string, "S-1-5-…", or an empty string when the name does not resolve.
    ''' </summary>
    Public Shared Function FromName(ByVal name As String) As String
        Dim sid As New LSAPolicies.NtSid(Nothing, name)
        Try
            If sid.IsSID Then Return New SecurityIdentifier(sid.Sid).Value
        Finally
            sid.Dispose()
        End Try
        Return String.Empty
    End Function

End Class
