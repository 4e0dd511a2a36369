''' <summary>
''' Turns values into their bytes.
''' </summary>
Public Class Conversions

    ''' <summary>
    ''' Returns the four bytes of Value; BigEndian True puts the most significant byte first.
    ''' </summary>
    Public Shared Function UInt32ToBytes(ByVal Value As UInt32, ByVal BigEndian As Boolean) As Byte()
        Dim Bytes As Byte() = BitConverter.GetBytes(Value)
        If BigEndian = BitConverter.IsLittleEndian Then Array.Reverse(Bytes)
        Return Bytes
    End Function

End Class
