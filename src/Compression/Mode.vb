' Selects the direction for the Deflate and GZip TransformBlock methods.
Namespace Compression

Public Enum Mode
  Compress
  Decompress
End Enum

End Namespace
