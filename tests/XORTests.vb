Imports System.Text
Imports PackageIO.Algorithms
Imports Xunit

Public Class XORTests

    <Fact>
    Public Sub XORsAddEachByteThenFlipTheWidthsBits()
        Dim Text As Byte() = Encoding.ASCII.GetBytes("abc")
        Dim Data As Byte() = {&H10, &H20}
        ' Each byte is added and the sum, wrapped at the width, has all its bits flipped. For
        ' "abc", 0x61 flips to 0x9E; adding 0x62 wraps to 0x00, which flips to 0xFF; adding 0x63
        ' gives 0x62, which flips to 0x9D.
        Assert.Equal(CByte(&H9D), New XOR8().Compute(Text))
        ' In the same way, 0x10 flips to 0xEF, and adding 0x20 wraps to 0x0F, which flips to 0xF0.
        Assert.Equal(CByte(&HF0), New XOR8().Compute(Data))
        ' Wider types flip every bit of their width, so the same steps leave the upper bytes at
        ' FF.
        Assert.Equal(CUShort(&HFF9D), New XOR16().Compute(Text))
        Assert.Equal(CUShort(&HFFF0), New XOR16().Compute(Data))
        Assert.Equal(&HFFFF9DUI, New XOR24().Compute(Text))
        Assert.Equal(&HFFFFF0UI, New XOR24().Compute(Data))
        Assert.Equal(&HFFFFFF9DUI, New XOR32().Compute(Text))
        Assert.Equal(&HFFFFFFF0UI, New XOR32().Compute(Data))
        Assert.Equal(&HFFFFFFFFFFFFFF9DUL, New XOR64().Compute(Text))
        Assert.Equal(&HFFFFFFFFFFFFFFF0UL, New XOR64().Compute(Data))
        ' An empty buffer leaves the value at 0.
        Dim Empty As Byte() = {}
        Assert.Equal(CByte(0), New XOR8().Compute(Empty))
        Assert.Equal(CUShort(0), New XOR16().Compute(Empty))
        Assert.Equal(0UI, New XOR24().Compute(Empty))
        Assert.Equal(0UI, New XOR32().Compute(Empty))
        Assert.Equal(0UL, New XOR64().Compute(Empty))
    End Sub

End Class
