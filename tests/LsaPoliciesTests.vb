Imports System.Collections.Specialized
Imports ServiceConfigurationController

''' <summary>
''' Checks how LsaPolicies grants, checks, lists and revokes account rights, and the two callers
''' that set the clock right for a set of accounts: LockComputerClock and
''' ServiceConfiguration.ReConfiguration. Holders reads the list back without domains, so results
''' compare to plain account names.
''' </summary>
Public Class LsaPoliciesTests

    Private Const ClockRight As String = "SeSystemtimePrivilege"
    Private Shared ReadOnly Current As String = ClockLockTests.CurrentAccount
    Private Shared ReadOnly Other As String = ClockLockTests.OtherAccount

    Public Sub New()
        ' Deleting the file WINAPI_RIGHTS_FILE names before each test gives every test the empty
        ' starting state its Holders checks expect.
        IO.File.Delete(Environment.GetEnvironmentVariable("WINAPI_RIGHTS_FILE"))
    End Sub

    ''' <summary>
    ''' The accounts holding the right, without their domain.
    ''' </summary>
    Private Shared Function Holders(Optional ByVal right As String = ClockRight) As String()
        ' IndexOf is -1 without a backslash, so a bare name stays whole, while MACHINE\daemon
        ' becomes daemon.
        Return LSAPolicies.LsaPolicies.WhosGotThisPrivilege("", right).Cast(Of String)().Select(Function(name) name.Substring(name.IndexOf("\") + 1)).ToArray()
    End Function

    <Fact>
    Public Sub ARightIsGrantedCheckedListedAndRevoked()
        LSAPolicies.LsaPolicies.AddAccountPrivilege("", ClockRight, Current)
        LSAPolicies.LsaPolicies.AddAccountPrivilege("", ClockRight, Other)
        Assert.True(LSAPolicies.LsaPolicies.IsAccountPrivilegeEnabled("", ClockRight, Other))
        ' Both holders are listed, compared in order.
        Assert.Equal({Current, Other}, Holders())

        LSAPolicies.LsaPolicies.RemoveAccountPrivilege("", ClockRight, Other)
        Assert.False(LSAPolicies.LsaPolicies.IsAccountPrivilegeEnabled("", ClockRight, Other))
        Assert.True(LSAPolicies.LsaPolicies.IsAccountPrivilegeEnabled("", ClockRight, Current))
        Assert.Equal({Current}, Holders())
    End Sub

    <Fact>
    Public Sub UnknownRightsThrowAndUnknownAccountsOrMissingRightsChangeNothing()
        Assert.Throws(Of ArgumentException)(Sub() LSAPolicies.LsaPolicies.AddAccountPrivilege("", "NoSuchRight", Other))
        ' Listing the holders of an unknown right fails the same way as granting it.
        Assert.Throws(Of ArgumentException)(Sub() LSAPolicies.LsaPolicies.WhosGotThisPrivilege("", "NoSuchRight"))
        Assert.Empty(Holders())

        ' An unknown account raises nothing and gains nothing.
        LSAPolicies.LsaPolicies.AddAccountPrivilege("", ClockRight, "no-such-account")
        Assert.Empty(Holders())
        Assert.False(LSAPolicies.LsaPolicies.IsAccountPrivilegeEnabled("", ClockRight, "no-such-account"))

        ' Removing a right from an account that holds none, then from one that holds another.
        LSAPolicies.LsaPolicies.RemoveAccountPrivilege("", ClockRight, Other)
        LSAPolicies.LsaPolicies.AddAccountPrivilege("", "SeShutdownPrivilege", Other)
        LSAPolicies.LsaPolicies.RemoveAccountPrivilege("", ClockRight, Other)
        ' Revoking the clock right leaves the other right in place.
        Assert.Equal({Other}, Holders("SeShutdownPrivilege"))
    End Sub

    <Fact>
    Public Sub LockComputerClockLeavesTheRightWithTheUnrestrictedAccountsOnly()
        LSAPolicies.LsaPolicies.AddAccountPrivilege("", ClockRight, Other)
        LSAPolicies.LsaPolicies.LockComputerClock(New StringCollection From {Current}, ClockRight, "")
        ' Other held the right but is not in the list, so only Current keeps it.
        Assert.Equal({Current}, Holders())

        Assert.Throws(Of ArgumentException)(Sub() LSAPolicies.LsaPolicies.LockComputerClock(New StringCollection From {Other}, "NoSuchRight", ""))
        ' The failed call changed nothing.
        Assert.Equal({Current}, Holders())

        ' A grant that fails (Mono cannot pass a missing name) rolls the change back.
        Assert.ThrowsAny(Of Exception)(Sub() LSAPolicies.LsaPolicies.LockComputerClock(New StringCollection From {Other, Nothing}, ClockRight, ""))
        ' Holders are the same as before the failing call.
        Assert.Equal({Current}, Holders())
    End Sub

    <Fact>
    Public Sub ReConfigurationLeavesTheClockWithTheUnrestrictedAccounts()
        LSAPolicies.LsaPolicies.AddAccountPrivilege("", ClockRight, Other)
        ' Other is saved as restricted, so reconfiguring must take away the right it was just
        ' given and leave it with the current account.
        ClockLockTests.SaveSettings(Other)
        Call New ServiceConfiguration().ReConfiguration()
        Assert.Contains(Current, Holders())
        Assert.DoesNotContain(Other, Holders())
    End Sub

End Class
