''' <summary>
''' Text forms ASCII, Unicode, BigEndianUnicode and Hexadecimal.
''' </summary>
Public Enum StringType

  ASCII

  Unicode

  BigEndianUnicode

  Hexadecimal

End Enum
