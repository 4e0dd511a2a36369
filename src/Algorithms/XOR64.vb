Namespace Algorithms

''' <summary>
''' 64-bit XOR function.
''' </summary>
Public Class XOR64
#Region "Constructors"
    Public Sub New()
    End Sub
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Reads bytes from Index up to Length - 1, so Length is an end position; with Index 0 it
    ''' equals the byte count.
    ''' </summary>
    Public Function Compute(Buffer As Byte(), Index As UInteger, Length As UInteger) As ULong
        Dim HashValue As ULong = 0 'Holds the computed hash.

        'Compute the hash value of the array of bytes using XOR 64-bits.
        For I As Long = Index To Length - 1
            'We want the lower value of 64-bits to show here.
            HashValue = CULng((HashValue + CDec(Buffer(I))) Mod (CDec(UInt64.MaxValue) + 1)) Xor UInt64.MaxValue
        Next

        'Return the computed XOR 64-bit value.
        Return Convert.ToUInt64(HashValue)
    End Function

    Public Function Compute(Buffer As Byte(), Length As UInteger) As ULong
        Return Compute(Buffer, 0, Length)
    End Function

    ''' <summary>
    ''' Covers the whole buffer from index 0.
    ''' </summary>
    Public Function Compute(Buffer As Byte()) As ULong
        Return Compute(Buffer, 0, Buffer.Length)
    End Function

    Public Sub Dispose()
        GC.SuppressFinalize(Me)
    End Sub
#End Region
End Class

End Namespace
