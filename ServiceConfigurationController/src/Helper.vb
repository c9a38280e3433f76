Imports System.Text

''' <summary>
''' The settings file's own reversible encoding of Start, End and Licence.
''' </summary>
Public Class Helper

    Private Const Mask As Byte = &H5A

    ''' <summary>
    ''' Each UTF-8 byte is XORed with Mask and its position, then the bytes are written as Base64.
    ''' </summary>
    Public Shared Function Scramble(ByVal s As String) As String
        Return Convert.ToBase64String(Flip(Encoding.UTF8.GetBytes(s)))
    End Function

    Public Shared Function Unscramble(ByVal s As String) As String
        Return Encoding.UTF8.GetString(Flip(Convert.FromBase64String(s)))
    End Function

    ''' <summary>
    ''' XOR is its own inverse, so one function serves both directions.
    ''' </summary>
    Private Shared Function Flip(ByVal bytes As Byte()) As Byte()
        For i As Integer = 0 To bytes.Length - 1
            bytes(i) = bytes(i) Xor Mask Xor CByte(i And &HFF)
        Next
        Return bytes
    End Function

End Class
