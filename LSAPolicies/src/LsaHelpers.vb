' Declares the advapi32 LSA and account-lookup entry points, the structures they marshal, and a
' disposable wrapper around an LSA policy handle. LSAPolicy opens the handle in its constructor
' and closes it in Dispose, so callers create one per operation and dispose it when done. MakeStr
' and FreeStr build and release the counted Unicode strings that the policy calls take. Each
' MakeStr result owns unmanaged memory until it is passed to FreeStr. The NTSTATUS results of the
' Lsa functions are turned into Win32 codes with LsaNtStatusToWinError before they are checked.
Imports System.Text
Imports System.ComponentModel
Imports System.Runtime.InteropServices

Friend Class LsaHelpers
    ''' <summary>
    ''' Owns one LSA policy handle. PolicyHandle is only meaningful between a successful constructor
    ''' and Dispose; after Dispose it reads as IntPtr.Zero.
    ''' </summary>
    Public Class LSAPolicy
        Implements IDisposable

        <System.Security.Permissions.FileIOPermission(Security.Permissions.SecurityAction.LinkDemand, Unrestricted:=True)> _
        Public Sub New(ByVal computerName As StringBuilder, ByVal access As LSA_AccessPolicy)
            ' Every field of the attributes block is left zero or default, ObjectName included.
            Dim objectAttributes As New LSA_OBJECT_ATTRIBUTES
            objectAttributes.Length = Convert.ToUInt32(0)
            objectAttributes.RootDirectory = IntPtr.Zero
            objectAttributes.Attributes = Convert.ToUInt32(0)
            objectAttributes.SecurityDescriptor = IntPtr.Zero
            objectAttributes.SecurityQualityOfService = IntPtr.Zero

            Dim errorCode = 0

            ' A Nothing or empty name passes a null system name, which targets the local computer.
            If computerName Is Nothing OrElse computerName.Length = 0 Then
                errorCode = LsaOpenPolicy(Nothing, objectAttributes, access, policy)
            Else

                ' A one-element array is used because LPArray marshalling hands the native call a
                ' pointer to its first element, which is how a single optional LSA_UNICODE_STRING
                ' pointer is passed.
                Dim names = New LSA_UNICODE_STRING(0) {}

                names(0) = MakeStr(computerName.ToString)
                errorCode = LsaOpenPolicy(names, objectAttributes, access, policy)
                ' The temporary name buffer is released straight after the call, whether or not
                ' the open succeeded, so it never outlives this constructor.
                FreeStr(names(0))
            End If

            ' The NTSTATUS is converted to a Win32 code and any nonzero result throws, so a
            ' constructor that returns has received a handle from LsaOpenPolicy.
            If LsaNtStatusToWinError(errorCode) <> 0 Then

                Throw New Win32Exception(LsaNtStatusToWinError(errorCode))
            End If
        End Sub

        ''' <summary>
        ''' Filled by LsaOpenPolicy through its ByRef argument and reset to IntPtr.Zero once closed.
        ''' </summary>
        Private policy As IntPtr

        Public ReadOnly Property PolicyHandle() As IntPtr
            Get
                Return Me.policy
            End Get
        End Property

#Region "Dispose"

        Public Sub Dispose() Implements IDisposable.Dispose
            Me.Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub


        <System.Security.Permissions.FileIOPermission(Security.Permissions.SecurityAction.LinkDemand, Unrestricted:=True)> _
        Public Sub Dispose(ByVal disposing As Boolean)
            ' Zeroing the handle after LsaClose makes repeated Dispose calls do nothing. The
            ' disposing flag does not change the behaviour.
            If Not Me.policy.Equals(System.IntPtr.Zero) Then
                LsaClose(Me.policy)
                Me.policy = System.IntPtr.Zero
            End If
        End Sub

#End Region
    End Class


    ''' <summary>
    ''' Layout of one entry in the buffer returned by LsaEnumerateAccountsWithUserRight. It holds a
    ''' single SID pointer, so the entry size equals the pointer size.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Friend Structure LSA_ENUMERATION_INFORMATION
        Public Sid As IntPtr
    End Structure

    <StructLayout(LayoutKind.Sequential)> _
    Friend Structure LSA_OBJECT_ATTRIBUTES
        Public Length As UInt32
        Public RootDirectory As IntPtr
        Public ObjectName As LSA_UNICODE_STRING
        Public Attributes As UInt32
        Public SecurityDescriptor As IntPtr
        Public SecurityQualityOfService As IntPtr
    End Structure

    ''' <summary>
    ''' Length and MaximumLength are byte counts, not character counts, which is why LsaPolicies
    ''' divides Length by CharSize when reading entries back.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Friend Structure LSA_UNICODE_STRING
        Public Length As Int16
        Public MaximumLength As Int16
        Public Buffer As IntPtr
    End Structure

    <FlagsAttribute()> _
    Friend Enum SID_NAME_USE
        SidTypeUser = 1
        SidTypeGroup
        SidTypeDomain
        SidTypeAlias
        SidTypeWellKnownGroup
        SidTypeDeletedAccount
        SidTypeInvalid
        SidTypeUnknown
        SidTypeComputer
    End Enum

    <System.FlagsAttribute()> _
    Public Enum LSA_AccessPolicy As Integer
        ViewLocalInformation = &H1
        ViewAuditInformation = &H2
        GetPrivateInformation = &H4
        TrustAdmin = &H8
        CreateAccount = &H10
        CreateSecret = &H20
        CreatePrivilege = &H40
        SetDefaultQuotaLimits = &H80
        SetAuditRequirements = &H100
        AuditLogAdmin = &H200
        ServerAdmin = &H400
        LookupNames = &H800
        Notification = &H1000
    End Enum

    <DllImport("advapi32.dll", SetLastError:=True, CharSet:=System.Runtime.InteropServices.CharSet.Auto)> _
    Friend Shared Function LookupAccountSid( _
       ByVal lpSystemName As StringBuilder, _
       ByVal Sid As IntPtr, _
       ByVal lpName As StringBuilder, _
       ByRef cchName As UInt32, _
       ByVal ReferencedDomainName As StringBuilder, _
       ByRef cchReferencedDomainName As UInt32, _
       ByRef peUse As SID_NAME_USE) As Boolean
    End Function

    ''' <summary>
    ''' NtSid calls this twice. The first call passes a null Sid and zero sizes so that cbSid and
    ''' cchReferencedDomainName come back holding the buffer sizes needed for the second call.
    ''' </summary>
    <DllImport("advapi32.dll", SetLastError:=True, CharSet:=System.Runtime.InteropServices.CharSet.Auto)> _
    Friend Shared Function LookupAccountName( _
    ByVal lpSystemName As StringBuilder, _
    <MarshalAs(UnmanagedType.VBByRefStr)> _
    ByRef lpAccountName As String, _
    ByVal Sid As IntPtr, _
    ByRef cbSid As UInt32, _
    ByVal ReferencedDomainName As StringBuilder, _
    ByRef cchReferencedDomainName As UInt32, _
    ByRef peUse As SID_NAME_USE) As Boolean
    End Function

    <DllImport("advapi32.dll", CharSet:=System.Runtime.InteropServices.CharSet.Auto, SetLastError:=True)> _
    Friend Shared Function LsaNtStatusToWinError(ByVal status As Integer) As Integer
    End Function

    <DllImport("advapi32.dll", CharSet:=System.Runtime.InteropServices.CharSet.Auto, SetLastError:=True)> _
    Friend Shared Function LsaClose(ByVal ObjectHandle As IntPtr) As Long
    End Function

    ''' <summary>
    ''' Returns an NTSTATUS, not a Win32 error. It is private so that handles are only opened
    ''' through LSAPolicy.
    ''' </summary>
    <DllImport("advapi32.dll")> _
    Private Shared Function LsaOpenPolicy( _
    <MarshalAs(UnmanagedType.LPArray)> _
    ByVal SystemName() As LSA_UNICODE_STRING, _
    ByRef ObjectAttributes As LSA_OBJECT_ATTRIBUTES, _
    ByVal DesiredAccess As Integer, _
    ByRef PolicyHandle As IntPtr) As Integer
    End Function

    <DllImport("advapi32.dll")> _
    Friend Shared Function LsaAddAccountRights( _
        ByVal PolicyHandle As IntPtr, _
        ByVal AccountSid As IntPtr, _
        <MarshalAs(UnmanagedType.LPArray)> _
        ByVal UserRights() As LSA_UNICODE_STRING, _
        ByVal CountOfRights As Integer) As Integer

    End Function

    <DllImport("advapi32.dll")> _
    Friend Shared Function LsaRemoveAccountRights( _
        ByVal PolicyHandle As IntPtr, _
        ByVal AccountSid As IntPtr, _
        ByVal AllRights As Boolean, _
        <MarshalAs(UnmanagedType.LPArray)> _
        ByVal UserRights() As LSA_UNICODE_STRING, _
        ByVal CountOfRights As Integer) As Integer

    End Function

    ''' <summary>
    ''' UserRights receives an LSA-allocated array of CountOfRights LSA_UNICODE_STRING entries,
    ''' which the caller releases with LsaFreeMemory.
    ''' </summary>
    <DllImport("advapi32.dll", CharSet:=System.Runtime.InteropServices.CharSet.Auto, SetLastError:=True)> _
    Friend Shared Function LsaEnumerateAccountRights( _
        ByVal PolicyHandle As IntPtr, _
        ByVal AccountSid As IntPtr, _
        ByRef UserRights As IntPtr, _
        ByRef CountOfRights As Integer) As Integer
    End Function

    ''' <summary>
    ''' UserRights is ByRef so the single right name reaches the native side as a pointer.
    ''' EnumerationBuffer receives LSA-owned memory that is released with LsaFreeMemory.
    ''' </summary>
    <DllImport("advapi32.dll", CharSet:=System.Runtime.InteropServices.CharSet.Auto, SetLastError:=True)> _
    Friend Shared Function LsaEnumerateAccountsWithUserRight( _
        ByVal PolicyHandle As IntPtr, _
        ByRef UserRights As LSA_UNICODE_STRING, _
        ByRef EnumerationBuffer As IntPtr, _
        ByRef CountOfRights As Integer) As Integer
    End Function

    <DllImport("advapi32.dll", CharSet:=System.Runtime.InteropServices.CharSet.Auto, SetLastError:=True)> _
    Friend Shared Function GetLengthSid(ByVal pSid As IntPtr) As UInt32
    End Function

    <DllImport("advapi32.dll", CharSet:=System.Runtime.InteropServices.CharSet.Auto, SetLastError:=True)> _
    Friend Shared Function LsaFreeMemory(ByVal Buffer As IntPtr) As UInt32
    End Function

    ''' <summary>
    ''' This allocates unmanaged memory. Each result must be passed to FreeStr exactly once, and
    ''' value must not be Nothing.
    ''' </summary>
    <System.Security.Permissions.FileIOPermission(Security.Permissions.SecurityAction.LinkDemand, Unrestricted:=True)> _
    Friend Shared Function MakeStr(ByVal value As String) As LSA_UNICODE_STRING
        ' For "abc", Length is 6 and MaximumLength is 8; the extra two bytes cover the terminator
        ' that StringToCoTaskMemUni writes. Convert.ToInt16 throws OverflowException when
        ' MaximumLength would pass 32767, which happens for strings of 16383 characters or more.
        Dim Str As New LSA_UNICODE_STRING
        Str.Buffer = Marshal.StringToCoTaskMemUni(value)
        Str.Length = Convert.ToInt16(value.Length * UnicodeEncoding.CharSize)
        Str.MaximumLength = Convert.ToInt16((value.Length + 1) * UnicodeEncoding.CharSize)
        Return Str
    End Function

    <System.Security.Permissions.FileIOPermission(Security.Permissions.SecurityAction.LinkDemand, Unrestricted:=True)> _
    Friend Shared Sub FreeStr(ByVal oldStr As LSA_UNICODE_STRING)
        ' Releases only the character buffer. The structure itself is a value copy and needs no
        ' freeing.
        Marshal.FreeCoTaskMem(oldStr.Buffer)
    End Sub

End Class
