Namespace Algorithms

''' <summary>
''' 16-bit Checksum function.
''' </summary>
Public Class Checksum16
#Region "Constructors"
    ''' <summary>
    ''' Nothing to set up; the checksum keeps no state between calls.
    ''' </summary>
    Public Sub New()
    End Sub
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Adds bytes from Index up to Length - 1, so Length is an end position; with Index 0 it equals
    ''' the byte count.
    ''' </summary>
    Public Function Compute(Buffer As Byte(), Index As UInteger, Length As UInteger) As UShort
        ' Masking each step keeps the sum below 65536, so Convert.ToUInt16 cannot overflow; e.g.
        ' 0xFFFF + 0x03 gives 0x0002.
        Dim ChecksumValue As ULong = 0 'Holds the computed hash.

        'Compute the hash value of the array of bytes using a 16-bit sum.
        For I As Long = Index To Length - 1
            'We want the lower value of 16-bits to show here.
            ChecksumValue = (ChecksumValue + Buffer(I)) And &HFFFF
        Next

        'Return the computed 16-bit checksum.
        Return Convert.ToUInt16(ChecksumValue)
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
