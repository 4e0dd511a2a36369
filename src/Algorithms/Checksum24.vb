Namespace Algorithms

''' <summary>
''' 24-bit Checksum function.
''' </summary>
Public Class Checksum24
#Region "Constructors"
    Public Sub New()
    End Sub
#End Region

#Region "Fields"
    ''' <summary>
    ''' 16777215 is 2^24 - 1 (0xFFFFFF), the mask that keeps the sum to 24 bits.
    ''' </summary>
    Private MaxValue As UInteger = 16777215
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Adds bytes from Index up to Length - 1, so Length is an end position; with Index 0 it equals
    ''' the byte count.
    ''' </summary>
    Public Function Compute(Buffer As Byte(), Index As UInteger, Length As UInteger) As UInteger
        ' The result stays below 2^24; e.g. 0xFFFFFF + 0x01 gives 0x000000.
        Dim ChecksumValue As ULong = 0 'Holds the computed hash.

        'Compute the hash value of the array of bytes using a 24-bit sum.
        For I As Long = Index To Length - 1
            'We want the lower value of 24-bits to show here.
            ChecksumValue = (ChecksumValue + Buffer(I)) And MaxValue
        Next

        'Return the computed 24-bit checksum.
        Return Convert.ToUInt32(ChecksumValue)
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
