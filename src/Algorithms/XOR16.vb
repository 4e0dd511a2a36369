Namespace Algorithms

''' <summary>
''' 16-bit XOR function.
''' </summary>
Public Class XOR16
#Region "Constructors"
    Public Sub New()
    End Sub
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Reads bytes from Index up to Length - 1, so Length is an end position; with Index 0 it
    ''' equals the byte count.
    ''' </summary>
    Public Function Compute(Buffer As Byte(), Index As UInteger, Length As UInteger) As UShort
        Dim HashValue As ULong = 0 'Holds the computed hash.

        'Compute the hash value of the array of bytes using XOR 16-bits.
        For I As Long = Index To Length - 1
            'We want the lower value of 16-bits to show here.
            HashValue = ((HashValue + Buffer(I)) Xor UInt16.MaxValue) And UInt16.MaxValue
        Next

        'Return the computed XOR 16-bit value.
        Return Convert.ToUInt16(HashValue)
    End Function

    Public Function Compute(Buffer As Byte(), Length As UInteger) As UShort
        Return Compute(Buffer, 0, Length)
    End Function

    ''' <summary>
    ''' Covers the whole buffer from index 0.
    ''' </summary>
    Public Function Compute(Buffer As Byte()) As UShort
        Return Compute(Buffer, 0, Buffer.Length)
    End Function

    Public Sub Dispose()
        GC.SuppressFinalize(Me)
    End Sub
#End Region
End Class

End Namespace
