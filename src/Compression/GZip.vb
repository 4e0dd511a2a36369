' Compresses or decompresses a byte range in memory in GZip format, which wraps Deflate data in a
' header and a CRC trailer. The main TransformBlock wraps the input slice in a memory stream,
' passes it through a GZipStream into an output memory stream, then returns a copy of that output.
' The shorter overloads call it with a start of zero. The GZipStream lives in a field that each
' call replaces.
Imports System.IO
Imports S = System.IO.Compression
Namespace Compression

Public Class GZip

#Region " Declarations "

  'Member(s)
  Private Stream As S.GZipStream

#End Region

#Region " Constructors "

  Public Sub New()

  End Sub

#End Region

#Region " Tranformation Methods "

  ''' <summary>
  ''' Index is a start position and Length an end position, not a count.
  ''' </summary>
  Public Function TransformBlock(ByVal Buffer As Byte(), _
                                 ByVal Index As UInteger, _
                                 ByVal Length As UInteger, _
                                 ByVal Mode As Mode) As Byte()


    If Buffer Is Nothing Then Return Nothing

    ' The count is Length - Index, so Index 2 and Length 8 take six bytes starting at offset 2.
    Dim MSI As Stream = New MemoryStream(Buffer, Index, Length - Index)
    Dim MSO As Stream = New MemoryStream

    If Mode = PackageIO.Compression.Mode.Compress Then
      ' The True flag leaves MSO open once the GZip stream closes, so the finished output can be
      ' copied out.
      Stream = New S.GZipStream(MSO, S.CompressionMode.Compress, True)
      MSI.CopyTo(Stream)
    Else
      ' When decompressing, the GZip stream reads MSI, and input without a valid GZip header fails
      ' here.
      Stream = New S.GZipStream(MSI, S.CompressionMode.Decompress, True)
      Stream.CopyTo(MSO)
    End If

    ' Closing Stream first writes the last compressed bytes into MSO.
    Stream.Close()
    Stream.Dispose()
    MSI.Close()
    MSI.Dispose()

    ' Sized to the whole output: MSO.Length - 1 is the upper bound, not the count.
    Buffer = New Byte(MSO.Length - 1) {}
    MSO.Position = 0
    MSO.Read(Buffer, 0, Buffer.Length)
    MSO.Close()

    Return Buffer

  End Function

  Public Function TransformBlock(ByVal Buffer As Byte(), _
                                 ByVal Length As UInteger, _
                                 ByVal Mode As Mode) As Byte()
    Return Me.TransformBlock(Buffer, 0UI, Length, Mode)
  End Function

  Public Function TransformBlock(ByVal Buffer As Byte(), _
                                 ByVal Mode As Mode) As Byte()
    ' Buffer.Length is the end position, so the whole array is transformed. A Nothing buffer
    ' throws here.
    Return Me.TransformBlock(Buffer, 0UI, Buffer.Length, Mode)
  End Function

  Public Sub Dispose()
    GC.SuppressFinalize(Me)
  End Sub

#End Region

End Class

End Namespace
