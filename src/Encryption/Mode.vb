' Two values naming the encrypt and decrypt directions of a transform.
Namespace Encryption

Public Enum Mode
  Encrypt
  Decrypt
End Enum

End Namespace
