' Signs and verifies with DSA through a DSACryptoServiceProvider. Each constructor creates the
' provider and, when given one, imports a key from parameters or a CSP blob. It then binds a
' signature formatter and deformatter to that same provider. SignData and VerifyData hash the data
' inside the provider. SignHash, VerifyHash, ValidateSignature and GenerateSignature take a digest
' the caller already computed. The last two reset the hash algorithm on their formatter at every
' call, so the constructor's choice holds only until then.
Imports System.Security.Cryptography

Namespace PublicKeyCryptography

Public Class DSA

#Region " Declarations "

  'Access(es)
  Private Provider As DSACryptoServiceProvider
  ''' <summary>
  ''' Formatter signs a supplied hash with the provider's private key, and Deformatter checks such
  ''' signatures against the public key.
  ''' </summary>
  Private Formatter As DSASignatureFormatter
  Private Deformatter As DSASignatureDeformatter

#End Region

#Region " Constructor(s) "

  ''' <summary>
  ''' Algorithm only configures the formatter and deformatter. SignData passes no algorithm, so the
  ''' provider hashes with its own SHA-1.
  ''' </summary>
  Public Sub New(Optional ByVal Algorithm As String = "SHA1")
    Me.Provider = New DSACryptoServiceProvider()
    ' The provider's own generated key signs until a key is set through Parameters or CspBlob.
    Me.Formatter = New DSASignatureFormatter(Me.Provider)
    Me.Formatter.SetHashAlgorithm(Algorithm)
    Me.Deformatter = New DSASignatureDeformatter(Me.Provider)
    Me.Deformatter.SetHashAlgorithm(Algorithm)
  End Sub

  Public Sub New(ByVal Parameters As DSAParameters, Optional ByVal Algorithm As String = "SHA1")
    Me.Provider = New DSACryptoServiceProvider()
    ' The key is imported before the formatter and deformatter are bound, so both start with this
    ' key.
    Me.Provider.ImportParameters(Parameters)
    Me.Formatter = New DSASignatureFormatter(Me.Provider)
    Me.Formatter.SetHashAlgorithm(Algorithm)
    Me.Deformatter = New DSASignatureDeformatter(Me.Provider)
    Me.Deformatter.SetHashAlgorithm(Algorithm)
  End Sub

  Public Sub New(ByVal CspBlob As Byte(), Optional ByVal Algorithm As String = "SHA1")
    Me.Provider = New DSACryptoServiceProvider()
    ' The blob must be in the CSP format that the CspBlob getter exports.
    Me.Provider.ImportCspBlob(CspBlob)
    Me.Formatter = New DSASignatureFormatter(Me.Provider)
    Me.Formatter.SetHashAlgorithm(Algorithm)
    Me.Deformatter = New DSASignatureDeformatter(Me.Provider)
    Me.Deformatter.SetHashAlgorithm(Algorithm)
  End Sub

#End Region

#Region " Properties "

  Public Property Parameters() As DSAParameters
    Get
      ' True asks for the private part as well, so this throws when the provider holds only a
      ' public key.
      Return Me.Provider.ExportParameters(True)
    End Get
    Set(ByVal value As DSAParameters)
      Me.Provider.ImportParameters(value)
    End Set
  End Property

  Public Property CspBlob() As Byte()
    Get
      ' Exports the private part too, so it fails for a public-only key, just as Parameters does.
      Return Me.Provider.ExportCspBlob(True)
    End Get
    Set(ByVal value As Byte())
      Me.Provider.ImportCspBlob(value)
    End Set
  End Property

  Public ReadOnly Property KeyExchangeAlgorithm() As String
    Get
      Return Me.Provider.KeyExchangeAlgorithm
    End Get
  End Property

  Public ReadOnly Property PublicKeyOnly() As Boolean
    Get
      ' True after importing a public key alone. Signing then fails, and only the verify methods
      ' work.
      Return Me.Provider.PublicOnly
    End Get
  End Property

  Public ReadOnly Property SignatureAlgorithm() As String
    Get
      Return Me.Provider.SignatureAlgorithm
    End Get
  End Property

  Public ReadOnly Property CspKeyContainerInfo() As CspKeyContainerInfo
    Get
      Return Me.Provider.CspKeyContainerInfo
    End Get
  End Property

  Public ReadOnly Property LegalKeySizes() As KeySizes()
    Get
      Return Me.Provider.LegalKeySizes
    End Get
  End Property

#End Region

#Region " Method(s) "

  Public Function SignData(ByVal Buffer As Byte(), _
                           ByVal Index As UInteger, _
                           ByVal Length As UInteger) As Byte()
    ' Here Index is a start and Length a count, unlike the Compression TransformBlock where Length
    ' is an end. CInt fails above Integer.MaxValue.
    Return Me.Provider.SignData(Buffer, CInt(Index), CInt(Length))
  End Function

  Public Function SignData(ByVal Buffer As Byte(), _
                           ByVal Length As UInteger) As Byte()
    ' Starts at 0, so Length is both the count and the end.
    Return Me.SignData(Buffer, 0, Length)
  End Function

  Public Function SignData(ByVal Buffer As Byte()) As Byte()
    Return Me.SignData(Buffer, 0, Buffer.Length)
  End Function

  Public Function VerifyData(ByVal Buffer As Byte(), _
                             ByVal Signature As Byte()) As Boolean
    ' Hashes all of Buffer, so Signature must come from signing the same bytes.
    Return Me.Provider.VerifyData(Buffer, Signature)
  End Function

  Public Function SignHash(ByVal Hash As Byte(), _
                           ByVal Index As UInteger, _
                           ByVal Length As UInteger, _
                           Optional ByVal Algorithm As String = "SHA1") As Byte()
    ' Hash must already be the digest made with Algorithm. Length is a count from Index.
    Return Me.Provider.SignHash(Hash.Skip(CInt(Index)).Take(CInt(Length)).ToArray(), Algorithm)
  End Function

  Public Function VerifyHash(ByVal Hash As Byte(), _
                             ByVal Signature As Byte(), _
                             Optional ByVal Algorithm As String = "SHA1") As Boolean
    ' The whole Hash array is used here, with no Index or Length range as in SignHash.
    Return Me.Provider.VerifyHash(Hash, Algorithm, Signature)
  End Function

  Public Function ValidateSignature(ByVal Hash As Byte(), _
                                    ByVal Signature As Byte(), _
                                    Optional ByVal Algorithm As String = "SHA1") As Boolean
    ' The new algorithm stays on the deformatter, so it also governs later ValidateSignature
    ' calls.
    Me.Deformatter.SetHashAlgorithm(Algorithm)
    Return Me.Deformatter.VerifySignature(Hash, Signature)
  End Function

  Public Function GenerateSignature(ByVal Hash As Byte(), _
                                    Optional ByVal Algorithm As String = "SHA1") As Byte()
    ' The hash length must fit the algorithm, for example 20 bytes for SHA1. The new algorithm
    ' stays on the formatter.
    Me.Formatter.SetHashAlgorithm(Algorithm)
    Return Me.Formatter.CreateSignature(Hash)
  End Function

#End Region

#Region " IDisposable Interface "

  Public Sub Dispose()
    ' After this, the formatter and deformatter still point at the disposed provider.
    Me.Provider.Dispose()
    GC.SuppressFinalize(Me)
  End Sub

#End Region

End Class

End Namespace
