''' <summary>
''' Grants a right to each account named on the command line, shows who holds it, then revokes it:
''' LsaPoliciesExample RIGHT ACCOUNT [ACCOUNT ...]
''' </summary>
Module Program

    Sub Main(ByVal args() As String)
        Dim right As String = args(0)
        Dim accounts() As String = args.Skip(1).ToArray()
        Try
            For Each account As String In accounts
                LSAPolicies.LsaPolicies.AddAccountPrivilege("", right, account)
            Next
            Show(right, accounts)
            For Each account As String In accounts
                LSAPolicies.LsaPolicies.RemoveAccountPrivilege("", right, account)
            Next
            Show(right, accounts)
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try
    End Sub

    Private Sub Show(ByVal right As String, ByVal accounts() As String)
        For Each account As String In accounts
            Console.WriteLine("{0} holds {1}: {2}", account, right, LSAPolicies.LsaPolicies.IsAccountPrivilegeEnabled("", right, account))
        Next
        Console.WriteLine("Holders: " & String.Join(", ", LSAPolicies.LsaPolicies.WhosGotThisPrivilege("", right).Cast(Of String)()))
    End Sub

End Module
