' Grants, revokes, tests and lists user rights through the LSA policy database on a named or local
' computer. Each public method opens its own policy handle through CreatePolicyHandle and resolves
' accounts with NtSid. It then makes the LSA call, converts the NTSTATUS to a Win32 code and maps
' common codes to managed exceptions. A Finally block disposes the handle and SID.
' LockComputerClock builds on the others: it reads the current holders of a right, strips it from
' all of them, grants it to a supplied list, and tries to restore the earlier state if any step
' throws.
Imports System.ComponentModel
Imports System.Runtime.InteropServices

Public Class LsaPolicies

    <System.Security.Permissions.FileIOPermission(Security.Permissions.SecurityAction.LinkDemand, Unrestricted:=True)> _
    Private Shared Function CreatePolicyHandle(ByVal SystemName As Text.StringBuilder) As LsaHelpers.LSAPolicy
        Dim hLSA As LsaHelpers.LSAPolicy = New LsaHelpers.LSAPolicy(SystemName, LsaHelpers.LSA_AccessPolicy.ViewLocalInformation Or LsaHelpers.LSA_AccessPolicy.CreateAccount Or LsaHelpers.LSA_AccessPolicy.LookupNames)
        Return hLSA
    End Function


    <System.Security.Permissions.FileIOPermission(Security.Permissions.SecurityAction.LinkDemand, Unrestricted:=True)> _
    Public Shared Sub AddAccountPrivilege(ByVal ComputerName As String, ByVal PrivilegeName As String, ByVal UserName As String)
        Dim hLSA As LsaHelpers.LSAPolicy = CreatePolicyHandle(New Text.StringBuilder(ComputerName))
        Dim sid As NtSid = New NtSid(ComputerName, UserName)

        ' An account name that does not resolve makes this method return quietly without changing
        ' anything.
        If Not sid.IsSID Then
            hLSA.Dispose()
            sid.Dispose()
        Else

            Try
                ' Single-element array. The count argument of 1 below must match its length.
                Dim rights = New LsaHelpers.LSA_UNICODE_STRING(0) {}

                rights(0) = LsaHelpers.MakeStr(PrivilegeName)

                Dim errorCode = LsaHelpers.LsaAddAccountRights(hLSA.PolicyHandle, sid.Sid, rights, 1)
                ' The right string is freed before the status is examined, so it is released even
                ' when an exception follows.
                LsaHelpers.FreeStr(rights(0))

                errorCode = LsaHelpers.LsaNtStatusToWinError(errorCode)

                ' 1313 is the Win32 no-such-privilege code and 5 is access denied. Zero means the
                ' right was added.
                Select Case errorCode
                    Case 0
                    Case 1313
                        Throw New ArgumentException("The privilege name is invalid or not supported in this edition of Windows")
                    Case 5
                        Throw New UnauthorizedAccessException("Could not enumerate account rights")
                    Case Else
                        Throw New Win32Exception(errorCode)
                End Select
            Finally
                hLSA.Dispose()
                sid.Dispose()
            End Try
        End If
    End Sub

    <System.Security.Permissions.FileIOPermission(Security.Permissions.SecurityAction.LinkDemand, Unrestricted:=True)> _
    Public Shared Function IsAccountPrivilegeEnabled(ByVal ComputerName As String, ByVal PrivilegeName As String, ByVal UserName As String) As Boolean

        Dim hLSA As LsaHelpers.LSAPolicy = CreatePolicyHandle(New Text.StringBuilder(ComputerName))
        Dim sid As NtSid = New NtSid(ComputerName, UserName)

        ' An unresolved name falls through to the end of the function without a Return, so the
        ' result is the Boolean default, False.
        If Not sid.IsSID Then
            hLSA.Dispose()
            sid.Dispose()
        Else
            Dim entriesRead As IntPtr = IntPtr.Zero
            Dim IsPrivilegeEnabled = False

            Try
                Dim errorCode = 0
                Dim count = 0

                errorCode = LsaHelpers.LsaEnumerateAccountRights(hLSA.PolicyHandle, sid.Sid, entriesRead, count)
                errorCode = LsaHelpers.LsaNtStatusToWinError(errorCode)

                ' Code 2 is accepted because an account holding no rights reports not-found. In
                ' that case count stays 0 and the loop below is skipped.
                Select Case errorCode
                    Case 0, 2
                    Case 5
                        Throw New UnauthorizedAccessException("You do not have access to the LSA database")
                    Case 1313
                        Throw New ArgumentException("The privilege name is invalid or not supported in this edition of Windows")
                    Case Else
                        Throw New Win32Exception(errorCode)
                End Select

                For x = 0 To count - 1
                    ' Entries sit back to back, so entry x starts x structure sizes past the base.
                    ' With a 16-byte LSA_UNICODE_STRING in a 64-bit process, entry 2 begins 32
                    ' bytes in.
                    Dim data = New IntPtr(entriesRead.ToInt64() + x * Marshal.SizeOf(GetType(LsaHelpers.LSA_UNICODE_STRING)))
                    Dim name As LsaHelpers.LSA_UNICODE_STRING = CType(Marshal.PtrToStructure(data, GetType(LsaHelpers.LSA_UNICODE_STRING)), LsaHelpers.LSA_UNICODE_STRING)
                    ' Length is in bytes, so it is halved to get characters: a Length of 34 yields
                    ' 17 characters.
                    Dim thisAllowedPrivilege = Marshal.PtrToStringUni(name.Buffer, CInt(name.Length / Text.UnicodeEncoding.CharSize))

                    If (PrivilegeName = thisAllowedPrivilege) Then
                        IsPrivilegeEnabled = True
                        Exit For
                    End If
                Next
            Finally
                ' The LSA-allocated array is freed here whether the loop completed, exited early
                ' or was cut short by an exception.
                LsaHelpers.LsaFreeMemory(entriesRead)
                sid.Dispose()
                hLSA.Dispose()
            End Try
            Return IsPrivilegeEnabled
        End If
    End Function


    <System.Security.Permissions.FileIOPermission(Security.Permissions.SecurityAction.LinkDemand, Unrestricted:=True)> _
    Public Shared Function WhosGotThisPrivilege(ByVal ComputerName As String, ByVal PrivilegeName As String) As System.Collections.Specialized.StringCollection

        Dim hLSA As LsaHelpers.LSAPolicy = CreatePolicyHandle(New Text.StringBuilder(ComputerName))
        Dim rightsEnumHandle As IntPtr

        Try
            Dim holderNames As New System.Collections.Specialized.StringCollection
            Dim entriesRead As Integer
            Dim errorCode As Integer
            Dim right As LsaHelpers.LSA_UNICODE_STRING

            right = LsaHelpers.MakeStr(PrivilegeName)
            entriesRead = 0
            ' right is passed ByRef, so its buffer must stay allocated until this call returns. It
            ' is freed immediately afterwards.
            errorCode = LsaHelpers.LsaEnumerateAccountsWithUserRight(hLSA.PolicyHandle, right, rightsEnumHandle, entriesRead)

            LsaHelpers.FreeStr(right)
            errorCode = LsaHelpers.LsaNtStatusToWinError(errorCode)

            Select Case errorCode
                Case 0
                ' 259 is the no-more-items code, returned when no account holds the right.
                ' entriesRead is then 0 and an empty collection results.
                Case 259
                Case 5
                    Throw New UnauthorizedAccessException("You do not have access to the LSA database")
                Case 1313
                    Throw New ArgumentException("The privilege name is invalid or not supported in this edition of Windows")
                Case Else
                    Throw New Win32Exception(errorCode)
            End Select

            For x = 0 To entriesRead - 1
                Dim data = rightsEnumHandle.ToInt64() + x * Marshal.SizeOf(GetType(LsaHelpers.LSA_ENUMERATION_INFORMATION))
                Dim pEntry As IntPtr = New IntPtr(data)
                Dim SidInformation As LsaHelpers.LSA_ENUMERATION_INFORMATION = CType(Marshal.PtrToStructure(pEntry, GetType(LsaHelpers.LSA_ENUMERATION_INFORMATION)), LsaHelpers.LSA_ENUMERATION_INFORMATION)
                Dim ThisUserSid As New NtSid(ComputerName, SidInformation.Sid)

                Try
                    holderNames.Add(ThisUserSid.Name)
                Finally
                    ThisUserSid.Dispose()
                End Try
            Next
            WhosGotThisPrivilege = holderNames
        Finally
            LsaHelpers.LsaFreeMemory(rightsEnumHandle)
            hLSA.Dispose()
        End Try
    End Function

    <System.Security.Permissions.FileIOPermission(Security.Permissions.SecurityAction.LinkDemand, Unrestricted:=True)> _
    Public Shared Sub RemoveAccountPrivilege(ByVal ComputerName As String, ByVal PrivilegeName As String, ByVal UserName As String)
        Dim hLSA As LsaHelpers.LSAPolicy = CreatePolicyHandle(New Text.StringBuilder(ComputerName))
        Dim sid As NtSid = New NtSid(ComputerName, UserName)

        If Not sid.IsSID Then
            hLSA.Dispose()
            sid.Dispose()
        Else
            Try
                Dim rights = New LsaHelpers.LSA_UNICODE_STRING(0) {}

                rights(0) = LsaHelpers.MakeStr(PrivilegeName)
                ' AllRights is False, so only the named right is removed and the account keeps its
                ' other rights.
                Dim errorCode = LsaHelpers.LsaRemoveAccountRights(hLSA.PolicyHandle, sid.Sid, False, rights, 1)

                LsaHelpers.FreeStr(rights(0))
                errorCode = LsaHelpers.LsaNtStatusToWinError(errorCode)

                Select Case errorCode
                    Case 0
                    ' Code 2 is treated as success, so removing a right from an account that lacks
                    ' it does not throw.
                    Case 2
                    Case 5
                        Throw New UnauthorizedAccessException("You do not have access to the LSA database")
                    Case 1313
                        Throw New ArgumentException("The privilege name is invalid or not supported in this edition of Windows")
                    Case Else
                        Throw New Win32Exception(errorCode)
                End Select
            Finally
                sid.Dispose()
                hLSA.Dispose()
            End Try
        End If
    End Sub

    <System.Security.Permissions.FileIOPermission(Security.Permissions.SecurityAction.LinkDemand, Unrestricted:=True)> _
    Public Shared Sub LockComputerClock( _
        ByVal UnrestrictedUsers As System.Collections.Specialized.StringCollection, _
        ByVal PrivilegeName As String, _
        ByVal ComputerName As String)

        ' The current holders are captured before anything changes, so the same list serves as the
        ' restore list on failure.
        Dim restrictedUsers As System.Collections.Specialized.StringCollection = WhosGotThisPrivilege(ComputerName, PrivilegeName)

        Dim x = 0
        Dim y = 0

        For x = 0 To restrictedUsers.Count - 1
            Try
                Dim removeUser = restrictedUsers(x)
                RemoveAccountPrivilege(ComputerName, PrivilegeName, removeUser)
            Catch e As Exception
                For y = 0 To x - 1
                    Dim addUser = restrictedUsers(y)

                    Try
                        AddAccountPrivilege(ComputerName, PrivilegeName, addUser)
                    Catch
                    End Try
                Next
                Throw e
            End Try
        Next

        For x = 0 To UnrestrictedUsers.Count - 1
            Try
                Dim addUser = UnrestrictedUsers(x)
                AddAccountPrivilege(ComputerName, PrivilegeName, addUser)
            Catch e As Exception
                For y = 0 To x - 1
                    Try
                        Dim removeUser = UnrestrictedUsers(y)
                        RemoveAccountPrivilege(ComputerName, PrivilegeName, removeUser)
                    Catch
                    End Try
                Next
                For y = 0 To restrictedUsers.Count - 1
                    Dim addUser2 = restrictedUsers(y)

                    Try
                        AddAccountPrivilege(ComputerName, PrivilegeName, addUser2)
                    Catch
                    End Try
                Next
                Throw e
            End Try
        Next
    End Sub
End Class
