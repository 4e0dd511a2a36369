Namespace Algorithms

''' <summary>
''' 64-bit Checksum function.
''' </summary>
Public Class Checksum64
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
    Public Function Compute(Buffer As Byte(), Index As UInteger, Length As UInteger) As ULong
        ' The sum is kept in a ULong; e.g. bytes 1, 2 and 3 give 6.
        Dim ChecksumValue As ULong = 0 'Holds the computed hash.

        'Compute the hash value of the array of bytes using a 64-bit sum.
        For I As Long = Index To Length - 1
            'We want the lower value of 64-bits to show here.
            ChecksumValue = (ChecksumValue + Buffer(I)) And ULong.MaxValue
        Next

        'Return the computed 64-bit checksum.
        Return Convert.ToUInt64(ChecksumValue)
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
