Imports System

Public Class LicenseKeyInvalidException
    Inherits ApplicationException

    Public Sub New()
        MyBase.New("The provided License Key is invalid!")
    End Sub

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

End Class

Public Class LicenseKeyExpiredException
    Inherits ApplicationException

    Public Sub New()
        MyBase.New("The provided License Key has expired!")
    End Sub

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

End Class

Public Enum LicenseKeyType
    Basic
End Enum

Public Class LicenseKey
    Implements IDisposable

    Private Shared ReleaseDate As DateTime
    Private Shared rand As Random

    Public Shared Base24 As Char()

    Private Shared bHelper As Byte()

    ''' <summary>
    ''' Base24 holds the 24 characters a key is written in. bHelper, indexed by AscW(c) - AscW("-"c),
    ''' holds for each of them the value that Helper_Encode turns back into its place in Base24, and
    ''' 0, an invalid character, for every other one.
    ''' </summary>
    Shared Sub New()
        Base24 = "BCDFGHJKMPQRTVWXY2346789".ToCharArray()
        ReDim bHelper(&HFFFF - AscW("-"c))
        For v As Int32 = 0 To Base24.Length - 1
            bHelper(AscW(Base24(v)) - AscW("-"c)) = CByte((v + 7) Mod 24 + 1)
        Next
    End Sub

    Private m_Key As String = String.Empty
    Private m_Expires As System.DateTime = System.DateTime.Now
    Private m_ID As Int32 = -1
    Private m_Valid As Byte = 0
    Private m_Data As Byte() = Nothing
    Private m_Type As LicenseKeyType = LicenseKeyType.Basic

    Public ReadOnly Property Key() As String
        Get
            Return m_Key
        End Get
    End Property
    Public ReadOnly Property Expires() As DateTime
        Get
            Return m_Expires
        End Get
    End Property
    Public ReadOnly Property ID() As Int32
        Get
            Return m_ID
        End Get
    End Property
    Public ReadOnly Property Type() As LicenseKeyType
        Get
            Return m_Type
        End Get
    End Property

    Public ReadOnly Property HasExpired() As Boolean
        Get
            Return Not (Not IsValid OrElse _
                      (Expires > DateTime.Now AndAlso _
                        DateTime.Now > ReleaseDate))
        End Get
    End Property

    Public ReadOnly Property IsValid() As Boolean
        Get
            Return m_Valid
        End Get
    End Property

    Private Sub New(ByVal key As String)
        Dim offset As Int32 = 1

        m_Valid = 0
        m_Key = key
        m_Data = LicenseKey.Encode(Key)

        Dim dwDate As Int64 = Not BitConverter.ToInt64(m_Data, 4)
        Dim wId As Int16 = BitConverter.ToInt16(m_Data, 12)
        Dim cBits As Byte = (3 * 8)
        Dim dwType As Int32 = BitConverter.ToInt32(m_Data, 0)

        m_Type = CType((dwType And offset), LicenseKeyType)

        Dim b As Byte = Byte.MaxValue
        Dim d As Int32 = (dwType >> cBits) And (&HFF)
        dwType = dwType And &HFFFFFF

        For i As Int32 = 0 To cBits / 8 - 1
            b = b Xor (dwType >> (i * 8)) And &HFF
        Next

        cBits = (8 * 8)
        For i As Int32 = 0 To cBits / 8 - 1
            b = b Xor (dwDate >> (i * 8)) And &HFF
        Next

        cBits = (4 * 8)
        For i As Int32 = 0 To cBits / 8 - 1
            b = b Xor ((wId >> ((i * 8) And &HF)) And &HFF)
        Next

        If b <> d Then
            m_Valid = 0
            m_Expires = System.DateTime.MinValue
        Else
            m_ID = wId
            m_Expires = System.DateTime.FromFileTimeUtc(dwDate)
            m_Valid = &HFF
        End If
    End Sub

    Private Sub New(ByVal key As String, ByVal id As Int32, ByVal expires As DateTime)
        m_Key = key
        m_ID = id
        m_Expires = expires
        m_Valid = &HFF
    End Sub


    Public Shared Function FromString(ByVal key As String) As LicenseKey
        Dim lc As New LicenseKey(key)
        Return lc
    End Function


    Private Shared Function Encode(ByVal szKey As String) As Byte()
        '
        ' allocate 16 bytes to hold the key data, 
        ' and set our pointers that iterate over the
        ' key characters and the key data array.
        Dim bData(15) As Byte
        Dim iB64 As Int32 = 0

        '
        ' iterate over all the characters in the string
        ' starting in the least significant byte of the array.
        '
        For j As Int32 = 0 To szKey.Length - 1
            Dim i As Int32 = 0
            '
            ' convert our base-24 character to a value (0-23)
            '
            i = Helper_Encode(AscW(szKey(j)) - AscW("-"c))

            '
            ' if it's invalid, then skip it, else include it.
            '
            If i < 24 Then
                Dim iChars As Int32 = iB64
                '
                ' add our character value back-to-front.
                '
                For k As Int32 = 0 To iChars - 1 Step 1
                    '
                    ' add this digit to the base-24 number, and
                    ' put the remainder back in the array.
                    '
                    i = i + bData(k) * 24
                    bData(k) = i And &HFF
                    i = i >> 8
                Next

                ' if we have something overflowing, 
                ' then add another character or bail out...
                '
                If i Then
                    If iB64 <> 16 Then
                        bData(iB64) = i
                        iB64 += 1
                    Else
                        Exit For
                    End If
                End If
            End If
        Next

        '
        ' return resulting key data
        ' 
        Return bData
    End Function


    Private Shared Function Helper_Encode(ByVal bCur As Int32) As Byte
        ' if the char is invalid, return 24.  
        ' else, get it from the appropriate table.
        ' return that.

        Dim bb As Byte
        If bCur < 0 Then
            Return 24
        End If
        bb = bHelper(bCur)
        If bb = 0 Then
            Return 24
        End If
        '
        ' return the result
        '
        Return (bb + 16) Mod 24
    End Function


    ' To detect redundant calls
    Private disposedValue As Boolean = False

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                If m_Data IsNot Nothing Then
                    For i As Int32 = 0 To m_Data.Length - 1
                        m_Data(i) = 0
                    Next
                End If

                m_Valid = 0
                m_Data = Nothing
                m_Key = Nothing
                m_Expires = DateTime.MinValue
                m_ID = -1
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
