Imports System.IO
Imports Z = System.IO.Compression
Imports System.Text
Imports PackageIO.Compression
Imports Xunit

Public Class CompressionTests

    <Fact>
    Public Sub DeflateAndGZipCompressAndRestoreText()
        ' The 800 words cycle through only 37 distinct values, so the text repeats heavily and
        ' should pack to under half its size.
        Dim Text As Byte() = Encoding.ASCII.GetBytes(String.Join(" ", Enumerable.Range(0, 800).Select(Function(I) "line" & (I Mod 37))))
        Dim Packer As New Deflate
        Dim Packed As Byte() = Packer.TransformBlock(Text, Mode.Compress)
        Assert.True(Packed.Length < Text.Length / 2)
        ' The same object compresses and decompresses; only the Mode argument picks the direction.
        Assert.Equal(Text, Packer.TransformBlock(Packed, Mode.Decompress))

        Dim Zipper As New GZip
        Dim Zipped As Byte() = Zipper.TransformBlock(Text, Mode.Compress)
        Assert.True(Zipped.Length < Text.Length / 2)
        ' 1F 8B is the gzip magic number, so the output carries a gzip header rather than bare
        ' Deflate data.
        Assert.Equal(New Byte() {&H1F, &H8B}, Zipped.Take(2).ToArray())
        Assert.Equal(Text, Zipper.TransformBlock(Zipped, Mode.Decompress))

        ' gzip data made by the framework itself is read back too.
        Dim Made As New MemoryStream
        ' Disposing the GZipStream writes its final block and trailer, and Made.ToArray still
        ' works after the stream is closed.
        Using Writer As New Z.GZipStream(Made, Z.CompressionMode.Compress)
            Writer.Write(Text, 0, Text.Length)
        End Using
        Assert.Equal(Text, Zipper.TransformBlock(Made.ToArray(), Mode.Decompress))
    End Sub

    <Fact>
    Public Sub CompressTakesBytesFromIndexToTheEndPosition()
        Dim Data As Byte() = Encoding.ASCII.GetBytes("skip-keep this-skip")
        Dim Zipper As New GZip
        ' Here 5 and 14 are a start and an end position, not a length: bytes 5 through 13 are
        ' "keep this", which is 9 bytes.
        Dim Zipped As Byte() = Zipper.TransformBlock(Data, 5, 14, Mode.Compress)
        Assert.Equal("keep this", Encoding.ASCII.GetString(Zipper.TransformBlock(Zipped, Mode.Decompress)))
        Dim Packer As New Deflate
        Assert.Equal("keep this", Encoding.ASCII.GetString(Packer.TransformBlock(Packer.TransformBlock(Data, 5, 14, Mode.Compress), Mode.Decompress)))
        ' A Nothing buffer gives Nothing back instead of throwing.
        Assert.Null(Zipper.TransformBlock(Nothing, 0, 0, Mode.Compress))
    End Sub

End Class
