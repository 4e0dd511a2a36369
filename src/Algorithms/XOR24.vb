Namespace Algorithms

''' <summary>
''' 24-bit XOR function.
''' </summary>
Public Class XOR24
#Region "Constructors"
    Public Sub New()
    End Sub
#End Region

#Region "Fields"
    ''' <summary>
    ''' 16777215 is 2^24 - 1 (0xFFFFFF), the largest 24-bit value.
    ''' </summary>
    Private MaxValue As UInteger = 16777215
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Reads bytes from Index up to Length - 1, so Length is an end position; with Index 0 it
    ''' equals the byte count.
    ''' </summary>
    Public Function Compute(Buffer As Byte(), Index As UInteger, Length As UInteger) As UInteger
        Dim HashValue As ULong = 0 'Holds the computed hash.

        'Compute the hash value of the array of bytes using XOR 24-bits.
        For I As Long = Index To Length - 1
            'We want the lower value of 24-bits to show here.
            HashValue = ((HashValue + Buffer(I)) Xor MaxValue) And MaxValue
        Next

        'Return the computed XOR 24-bit value.
        Return Convert.ToUInt32(HashValue)
    End Function

    Public Function Compute(Buffer As Byte(), Length As UInteger) As UInteger
        Return Compute(Buffer, 0, Length)
    End Function

    ''' <summary>
    ''' Covers the whole buffer from index 0.
    ''' </summary>
    Public Function Compute(Buffer As Byte()) As UInteger
        Return Compute(Buffer, 0, Buffer.Length)
    End Function

    Public Sub Dispose()
        GC.SuppressFinalize(Me)
    End Sub
#End Region
End Class

End Namespace
