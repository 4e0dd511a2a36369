''' <summary>
''' Byte order choice: Big puts the most significant byte first.
''' </summary>
Public Enum Endian
  Big
  Little
End Enum
