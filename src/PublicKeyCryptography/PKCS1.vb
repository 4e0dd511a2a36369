' Makes and checks RSA PKCS #1 v1.5 signatures through an RSACryptoServiceProvider. Each
' constructor creates the provider and optionally imports a key from parameters or a CSP blob. It
' then binds a signature formatter and deformatter to it. SignData and VerifyData hash the data in
' the provider with the hash named by their own Algorithm argument. SignHash and VerifyHash take a
' finished digest and map the hash name to its OID. ValidateSignature and GenerateSignature also
' take a digest, and they reset the formatter's hash algorithm on each call.
Imports System.Security.Cryptography

Namespace PublicKeyCryptography

Public Class PKCS1

#Region " Declarations "

  'Access(es)
  Private Provider As RSACryptoServiceProvider
  ''' <summary>
  ''' Formatter makes PKCS #1 signatures over a given hash, and Deformatter checks them, both with
  ''' the provider's key.
  ''' </summary>
  Private Formatter As RSAPKCS1SignatureFormatter
  Private Deformatter As RSAPKCS1SignatureDeformatter

#End Region

#Region " Constructor(s) "

  ''' <summary>
  ''' This Algorithm sets only the formatter and deformatter. The data and hash methods take their
  ''' own Algorithm argument.
  ''' </summary>
  Public Sub New(Optional ByVal Algorithm As String = "SHA1")
    Me.Provider = New RSACryptoServiceProvider()
    ' The provider's own generated key signs until a key is set through Parameters or CspBlob.
    Me.Formatter = New RSAPKCS1SignatureFormatter(Me.Provider)
    Me.Formatter.SetHashAlgorithm(Algorithm)
    Me.Deformatter = New RSAPKCS1SignatureDeformatter(Me.Provider)
    Me.Deformatter.SetHashAlgorithm(Algorithm)
  End Sub

  Public Sub New(ByVal Parameters As RSAParameters, Optional ByVal Algorithm As String = "SHA1")
    Me.Provider = New RSACryptoServiceProvider()
    ' Importing first makes the formatter and deformatter start with this key. Signing needs the
    ' private fields, while verifying needs only the modulus and exponent.
    Me.Provider.ImportParameters(Parameters)
    Me.Formatter = New RSAPKCS1SignatureFormatter(Me.Provider)
    Me.Formatter.SetHashAlgorithm(Algorithm)
    Me.Deformatter = New RSAPKCS1SignatureDeformatter(Me.Provider)
    Me.Deformatter.SetHashAlgorithm(Algorithm)
  End Sub

  Public Sub New(ByVal CspBlob As Byte(), Optional ByVal Algorithm As String = "SHA1")
    Me.Provider = New RSACryptoServiceProvider()
    ' Expects a blob in the CSP format that the CspBlob getter produces.
    Me.Provider.ImportCspBlob(CspBlob)
    Me.Formatter = New RSAPKCS1SignatureFormatter(Me.Provider)
    Me.Formatter.SetHashAlgorithm(Algorithm)
    Me.Deformatter = New RSAPKCS1SignatureDeformatter(Me.Provider)
    Me.Deformatter.SetHashAlgorithm(Algorithm)
  End Sub

#End Region

#Region " Properties "

  Public Property Parameters() As RSAParameters
    Get
      ' Requests the private fields too, which throws when only a public key is loaded.
      Return Me.Provider.ExportParameters(True)
    End Get
    Set(ByVal value As RSAParameters)
      Me.Provider.ImportParameters(value)
    End Set
  End Property

  Public Property CspBlob() As Byte()
    Get
      ' Includes the private key, so it fails on a public-only provider.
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
      ' True when only a public key was imported. In that state the sign methods fail and the
      ' verify methods still work.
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
                           ByVal Length As UInteger, _
                           Optional ByVal Algorithm As String = "SHA1") As Byte()
    ' CObj makes overload resolution pick the provider's SignData that takes the hash as an
    ' Object, which accepts a name such as "SHA256". Index is a start and Length a count.
    Return Me.Provider.SignData(Buffer, CInt(Index), CInt(Length), CObj(Algorithm))
  End Function

  Public Function SignData(ByVal Buffer As Byte(), _
                           ByVal Length As UInteger, _
                           Optional ByVal Algorithm As String = "SHA1") As Byte()
    ' Index 0 makes Length the number of bytes signed from the start.
    Return Me.SignData(Buffer, 0, Length, Algorithm)
  End Function

  Public Function SignData(ByVal Buffer As Byte(), _
                           Optional ByVal Algorithm As String = "SHA1") As Byte()
    ' Signs the whole array, with the hash named by Algorithm.
    Return Me.SignData(Buffer, 0, Buffer.Length, Algorithm)
  End Function

  Public Function VerifyData(ByVal Buffer As Byte(), _
                             ByVal Signature As Byte(), _
                             Optional ByVal Algorithm As String = "SHA1") As Boolean
    ' Algorithm must match the one used to sign, or the result is False.
    Return Me.Provider.VerifyData(Buffer, CObj(Algorithm), Signature)
  End Function

  ''' <summary>
  ''' The provider's SignHash wants an OID string, so MapNameToOID turns a name like "SHA1" into
  ''' that form first.
  ''' </summary>
  Public Function SignHash(ByVal Hash As Byte(), _
                           ByVal Index As UInteger, _
                           ByVal Length As UInteger, _
                           Optional ByVal Algorithm As String = "SHA1") As Byte()
    ' Hash must already be the digest made with Algorithm. Length is a count from Index.
    Return Me.Provider.SignHash(Hash.Skip(CInt(Index)).Take(CInt(Length)).ToArray(), CryptoConfig.MapNameToOID(Algorithm))
  End Function

  Public Function VerifyHash(ByVal Hash As Byte(), _
                             ByVal Signature As Byte(), _
                             Optional ByVal Algorithm As String = "SHA1") As Boolean
    ' Same name-to-OID mapping as SignHash, but the whole Hash array is checked, with no range.
    Return Me.Provider.VerifyHash(Hash, CryptoConfig.MapNameToOID(Algorithm), Signature)
  End Function

  Public Function ValidateSignature(ByVal Hash As Byte(), _
                                    ByVal Signature As Byte(), _
                                    Optional ByVal Algorithm As String = "SHA1") As Boolean
    ' The algorithm set here stays on the deformatter for later calls.
    Me.Deformatter.SetHashAlgorithm(Algorithm)
    Return Me.Deformatter.VerifySignature(Hash, Signature)
  End Function

  Public Function GenerateSignature(ByVal Hash As Byte(), _
                                    Optional ByVal Algorithm As String = "SHA1") As Byte()
    ' The hash length must match the named algorithm. The setting persists on the formatter
    ' afterwards.
    Me.Formatter.SetHashAlgorithm(Algorithm)
    Return Me.Formatter.CreateSignature(Hash)
  End Function

#End Region

#Region " IDisposable Interface "

  Public Sub Dispose()
    ' Frees the provider that the formatter and deformatter also use, so the object cannot sign or
    ' verify afterwards.
    Me.Provider.Dispose()
    GC.SuppressFinalize(Me)
  End Sub

#End Region

End Class

End Namespace
