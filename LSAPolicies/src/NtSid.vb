Imports System.Text
Imports System.ComponentModel
Imports System.Runtime.InteropServices

''' <summary>
''' Holds a private copy of a SID in CoTaskMem memory that this object owns. The memory is freed
''' by Dispose or, failing that, by the finalizer.
''' </summary>
Class NtSid
Implements IDisposable

Private internalSid As IntPtr
''' <summary>
''' This is False when the lookup failed. The Sid pointer may still be allocated, and Name stays
''' Nothing.
''' </summary>
Private isSID_ As Boolean = False

Public ReadOnly Property IsSID() As Boolean
    Get
        Return isSID_
    End Get
End Property

<System.Security.Permissions.FileIOPermission(Security.Permissions.SecurityAction.LinkDemand, Unrestricted:=True)> _
Friend Sub New(ByVal computerName As String, ByVal userName As String)
    Dim domainNameLen As UInt32
    Dim sidLen As UInt32

    Dim sComputerName As StringBuilder

    ' Nothing or an empty name passes a null system name, which resolves against the local
    ' computer.
    If computerName Is Nothing OrElse computerName = "" Then sComputerName = Nothing Else sComputerName = New StringBuilder(computerName)

    domainNameLen = Convert.ToUInt32(0)
    sidLen = Convert.ToUInt32(0)

    ' Make a preliminary call to LookupAccountName() to get the sizes
    ' of the buffers used to receive the SID and domain name
    Dim eUse As LsaHelpers.SID_NAME_USE = LsaHelpers.SID_NAME_USE.SidTypeUnknown

    LsaHelpers.LookupAccountName(sComputerName, userName, IntPtr.Zero, sidLen, Nothing, domainNameLen, eUse)

    ' Allocate memory for the SID

    internalSid = Marshal.AllocCoTaskMem(Convert.ToInt32(sidLen))


    ' Allocate memory for Domain Name

    Dim domainName As StringBuilder = New StringBuilder(Convert.ToInt32(domainNameLen))

    ' Call LookupAccountName()
    If Not (LsaHelpers.LookupAccountName(sComputerName, userName, internalSid, sidLen, domainName, domainNameLen, eUse)) Then
        isSID_ = False
    Else
        isSID_ = True
        name_ = userName
    End If

End Sub

<System.Security.Permissions.FileIOPermission(Security.Permissions.SecurityAction.LinkDemand, Unrestricted:=True)> _
Friend Sub New(ByVal computerName As String, ByVal SidRaw As IntPtr)
    Dim domainNameLen As UInt32
    Dim userNameLen As UInt32

    Dim sComputerName As StringBuilder

    If computerName Is Nothing OrElse computerName = "" Then sComputerName = Nothing Else sComputerName = New StringBuilder(computerName)

    domainNameLen = Convert.ToUInt32(0)
    userNameLen = Convert.ToUInt32(0)

    Dim eUse As LsaHelpers.SID_NAME_USE = LsaHelpers.SID_NAME_USE.SidTypeUnknown

    Dim sidLen As Integer = Convert.ToInt32(LsaHelpers.GetLengthSid(SidRaw))

    ' Allocate memory for the SID
    Me.internalSid = Marshal.AllocCoTaskMem(sidLen)

    ' A VB array bound is the upper index, so this holds sidLen + 1 bytes. For example, sidLen
    ' 28 gives 29 bytes, and only the first 28 are copied.
    Dim bytesSid(sidLen) As Byte

    Marshal.Copy(SidRaw, bytesSid, 0, sidLen)
    Marshal.Copy(bytesSid, 0, Me.internalSid, sidLen)

    ' Make a preliminary call to LookupAccountSid() to get the sizes
    ' of the buffers used to receive the account name and domain name
    LsaHelpers.LookupAccountSid(sComputerName, Me.internalSid, Nothing, userNameLen, Nothing, domainNameLen, eUse)

    Dim userName As StringBuilder = New StringBuilder(Convert.ToInt32(userNameLen))

    ' Allocate memory for Domain Name
    Dim domainName As StringBuilder = New StringBuilder(Convert.ToInt32(domainNameLen))

    ' Call LookupAccountSid()
    If Not (LsaHelpers.LookupAccountSid(sComputerName, Me.internalSid, userName, userNameLen, domainName, domainNameLen, eUse)) Then
        Me.isSID_ = False
    Else
        Me.isSID_ = True
        name_ = String.Format("{0}\{1}", domainName, userName)
    End If
End Sub

#Region "Dispose"

' Track whether Dispose has been called. 
Private disposed As Boolean = False

' Implement IDisposable. 
' Do not make this method Overridable. 
' A derived class should not be able to override this method. 
Public Sub Dispose() Implements IDisposable.Dispose
    ' This object will be cleaned up by the Dispose method. 
    ' Therefore, you should call GC.SupressFinalize to 
    ' take this object off the finalization queue 
    ' and prevent finalization code for this object 
    ' from executing a second time. 
    Dispose(True)
    GC.SuppressFinalize(Me)
End Sub


' Dispose(bool disposing) executes in two distinct scenarios. 
' If disposing equals true, the method has been called directly 
' or indirectly by a user's code. Managed and unmanaged resources 
' can be disposed. 
' If disposing equals false, the method has been called by the 
' runtime from inside the finalizer and you should not reference 
' other objects. Only unmanaged resources can be disposed. 
<System.Security.Permissions.FileIOPermission(Security.Permissions.SecurityAction.LinkDemand, Unrestricted:=True)> _
Private Sub Dispose(ByVal disposing As Boolean)
    ' Check to see if Dispose has already been called. 
    If Not disposed Then
        ' If disposing equals true, dispose all managed 
        ' and unmanaged resources. 
        If disposing Then
            ' Dispose managed resources.
        End If

        ' Call the appropriate methods to clean up 
        ' unmanaged resources here. 
        ' If disposing is false, 
        ' only the following code is executed.
        Marshal.FreeCoTaskMem(internalSid)
        Me.internalSid = System.IntPtr.Zero

        ' Note that this is not thread safe.
    End If
    ' Setting this flag makes a second Dispose call skip the free, so the same block is never
    ' released twice.
    disposed = True

End Sub

'Destructor
Protected Overloads Overrides Sub Finalize()
    ' This runs only when Dispose was never called, because Dispose suppresses finalization.
    Dispose(False)
End Sub

#End Region

''' <summary>
''' The pointer is owned by this object and becomes IntPtr.Zero after Dispose.
''' </summary>
Friend ReadOnly Property Sid() As IntPtr
    Get
        Sid = Me.internalSid
    End Get
End Property

Private name_ As String
Public ReadOnly Property Name() As String
    Get
        Name = Me.name_
    End Get
End Property

End Class
