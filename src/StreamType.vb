''' <summary>
''' Three stream kinds: GenericStream, FileStream and MemoryStream.
''' </summary>
Public Enum StreamType

  GenericStream

  FileStream

  MemoryStream

End Enum
