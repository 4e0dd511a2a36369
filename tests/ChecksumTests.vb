Imports System.Text
Imports PackageIO.Algorithms
Imports Xunit

Public Class ChecksumTests

    <Fact>
    Public Sub Adler32RunsAcrossBlocksUntilCleared()
        Dim Adler As New Adler32
        ' For "abc" the sums start at A=1 and B=0. A goes 98, 196, 295 (0x127) and B goes 98, 294,
        ' 589 (0x24D), so Compute returns B then A as 02 4D 01 27, with the most significant byte
        ' first.
        Assert.Equal(New Byte() {&H2, &H4D, &H1, &H27}, Adler.Compute(Encoding.ASCII.GetBytes("abc")))
        ' Clear starts a fresh sequence, so the blocks below are summed from A=1 and B=0 again.
        Adler.Clear()
        Adler.TransformBlock(Encoding.ASCII.GetBytes("Wiki"))
        ' TransformFinalBlock returns the value as a UInteger, and splitting "Wikipedia" into two
        ' blocks must give the same value as the single block below.
        Assert.Equal(&H11E60398UI, Adler.TransformFinalBlock(Encoding.ASCII.GetBytes("pedia")))
        Assert.Equal(New Byte() {&H11, &HE6, &H3, &H98}, Adler.GetHashBytes)
        Adler.Clear()
        Assert.Equal(&H11E60398UI, Adler.TransformFinalBlock(Encoding.ASCII.GetBytes("Wikipedia")))
        Adler.Clear()
        ' With no bytes, A stays 1 and B stays 0, which gives 00 00 00 01.
        Assert.Equal(New Byte() {0, 0, 0, 1}, Adler.Compute(New Byte() {}))
    End Sub

    <Fact>
    Public Sub ChecksumsSumBytesWrappedAtTheirWidth()
        Dim Data As Byte() = {&HFF, &H2}
        ' 0xFF + 0x02 = 0x101, and only the 8-bit sum loses the carry, leaving 0x01.
        Assert.Equal(CByte(&H1), New Checksum8().Compute(Data))
        Assert.Equal(CUShort(&H101), New Checksum16().Compute(Data))
        Assert.Equal(&H101UI, New Checksum24().Compute(Data))
        Assert.Equal(&H101UI, New Checksum32().Compute(Data))
        Assert.Equal(&H101UL, New Checksum64().Compute(Data))
        Dim Many As Byte() = Enumerable.Repeat(CByte(&HFF), 70000).ToArray()
        ' 70000 × 0xFF = 17,850,000 = 0x1105E90, which keeps its low 16 bits (0x5E90) or its low
        ' 24 bits (0x105E90), and fits whole in 32 bits.
        Assert.Equal(CUShort(&H5E90), New Checksum16().Compute(Many))
        Assert.Equal(&H105E90UI, New Checksum24().Compute(Many))
        Assert.Equal(&H1105E90UI, New Checksum32().Compute(Many))
        ' Index and Length pick the bytes from Index up to Length - 1.
        Assert.Equal(CByte(&H2), New Checksum8().Compute(Data, 1, 2))
        ' An empty buffer sums to 0.
        Dim Empty As Byte() = {}
        Assert.Equal(CByte(0), New Checksum8().Compute(Empty))
        Assert.Equal(CUShort(0), New Checksum16().Compute(Empty))
        Assert.Equal(0UI, New Checksum24().Compute(Empty))
        Assert.Equal(0UI, New Checksum32().Compute(Empty))
        Assert.Equal(0UL, New Checksum64().Compute(Empty))
    End Sub

End Class
