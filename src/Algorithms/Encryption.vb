Imports System.Security.Cryptography
Namespace Algorithms
''' <summary>
'''SHA512 HMAC
''' </summary>
Public Class HMACSHA5
    Private HMAC As New HMACSHA512
    ''' <summary>
    ''' 64 bytes, the SHA-512 output length. Clear reallocates it at this same size.
    ''' </summary>
    Private Hash(63) As Byte
    ''' <summary>
    '''Initalizes the SHA512 HMAC
    ''' </summary>
    Public Sub New()

    End Sub
    ''' <summary>
    '''Initalizes the SHA512 HMAC and sets the key
    ''' </summary>
    ''' <param name="Key">the key for the HMAC</param>
    Public Sub New(ByVal Key As Byte())
        MyClass.New()
        ' MyClass routes the constructor key through this class's own Key setter, so the null and
        ' length check applies here as well.
        MyClass.Key = Key
    End Sub
    ''' <summary>
    '''Minimum size for HMAC Key
    ''' </summary>
    ''' <returns>64</returns>
    Public ReadOnly Property MinimumKeySize() As Integer
        Get
            ' 64 bytes, the same as the SHA-512 output length and the size of Hash.
            Return 64
        End Get
    End Property
    ''' <summary>
    '''Key used to initalize the HMAC
    ''' </summary>
    Public Property Key() As Byte()
        Get
            Return HMAC.Key
        End Get
        Set(ByVal Value As Byte())
            ' On rejection HMAC.Key keeps its previous value. A key that has not been set is the
            ' random one created with the HMACSHA512 instance.
            If Value Is Nothing OrElse Value.Length < MinimumKeySize Then _
                Throw New CryptographicException("Key must not be null and 64 bytes in length or greater")
            HMAC.Key = Value
        End Set
    End Property
    ''' <summary>
    '''Gets the current byte value
    ''' </summary>
    Public ReadOnly Property GetHashBytes() As Byte()
        Get
            Return Hash
        End Get
    End Property
    ''' <summary>
    '''Transforms a block of data through the HMAC with a given header and length
    ''' </summary>
    Public Sub TransformBlock(ByVal Buffer As Byte(), ByVal Index As UInt32, ByVal Length As UInt32)
        ' Index and Length are converted to Integer on the call, so values above Integer.MaxValue
        ' throw OverflowException.
        HMAC.TransformBlock(Buffer, Index, Length, Nothing, 0)
    End Sub
    ''' <summary>
    '''Transforms a block of data through the HMAC with a given length starting from 0
    ''' </summary>
    Public Sub TransformBlock(ByVal Buffer As Byte(), ByVal Length As UInt32)
        Me.TransformBlock(Buffer, 0, Length)
    End Sub
    ''' <summary>
    '''Transforms a block of data through the HMAC
    ''' </summary>
    Public Sub TransformBlock(ByVal Buffer As Byte())
        ' A null Buffer throws NullReferenceException at Buffer.Length before the HMAC is touched.
        TransformBlock(Buffer, 0I, Buffer.Length)
    End Sub
    ''' <summary>
    '''Finalizes the transformation of the HMAC and returns a hash block
    ''' </summary>
    Public Function TransformFinalBlock(ByVal Buffer As Byte(), ByVal Index As UInt32, ByVal Length As UInt32) As Byte()
        HMAC.TransformFinalBlock(Buffer, Index, Length)
        Hash = HMAC.Hash
        Return Hash
    End Function
    ''' <summary>
    '''Finalizes the transformation of the HMAC and returns a hash block
    ''' </summary>
    Public Function TransformFinalBlock(ByVal Buffer As Byte(), ByVal Length As UInt32) As Byte()
        Return TransformFinalBlock(Buffer, 0I, Length)
    End Function
    ''' <summary>
    '''Finalizes the transformation of the HMAC and returns a hash block
    ''' </summary>
    Public Function TransformFinalBlock(ByVal Buffer As Byte()) As Byte()
        Return TransformFinalBlock(Buffer, 0I, Buffer.Length)
    End Function
    ''' <summary>
    '''Computes the HMAC through a given data and length
    ''' </summary>
    Public Function Compute(ByVal Buffer As Byte(), ByVal Index As UInt32, ByVal Length As UInt32) As Byte()
        ' Returns the 64-byte MAC of Buffer from Index for Length bytes. An empty range still
        ' yields a full 64-byte result.
        Hash = HMAC.ComputeHash(Buffer, Index, Length)
        Return Hash
    End Function
    ''' <summary>
    '''Computes the HMAC for a given data starting from 0
    ''' </summary>
    Public Function Compute(ByVal Buffer As Byte(), ByVal Length As UInt32) As Byte()
        Return Compute(Buffer, 0I, Length)
    End Function
    ''' <summary>
    '''Computes the HMAC for a given data
    ''' </summary>
    Public Function Compute(ByVal Buffer As Byte()) As Byte()
        ' Goes through the two-argument overload with Length = Buffer.Length, so the whole array
        ' is authenticated.
        Return Compute(Buffer, Buffer.Length)
    End Function
    ''' <summary>
    '''Clear values from the HMAC and resets the hash to an empty value
    ''' </summary>
    Public Sub Clear()
        ' A new HMAC built from the current key drops any state left by TransformBlock calls. An
        ' instance that never had a key set keeps its random key across Clear.
        Using Old As IDisposable = HMAC
            HMAC = New HMACSHA512(Key)
        End Using
        ' ReDim allocates a new zeroed array, so arrays already returned by GetHashBytes keep
        ' their old contents.
        ReDim Hash(63)
    End Sub
    ''' <summary>
    '''Disposes from memory of SHA512 HMAC
    ''' </summary>
    Public Sub Dispose()
        HMAC.Dispose()
        GC.SuppressFinalize(Me)
    End Sub
End Class
''' <summary>
'''RIPEMD160 HMAC
''' </summary>
Public Class HMACRIPEMD160
    Private HMAC As New System.Security.Cryptography.HMACRIPEMD160
    ''' <summary>
    ''' 20 bytes, the RIPEMD-160 output length. Clear reallocates it at this same size.
    ''' </summary>
    Private Hash(19) As Byte
    ''' <summary>
    '''Initalizes the RIPEMD160 HMAC
    ''' </summary>
    Public Sub New()

    End Sub
    ''' <summary>
    '''Initalizes the RIPEMD160 HMAC and sets the key
    ''' </summary>
    ''' <param name="Key">the key for the HMAC</param>
    Public Sub New(ByVal Key As Byte())
        MyClass.New()
        ' MyClass routes the constructor key through this class's Key setter, so the 20-byte
        ' minimum applies here as well.
        MyClass.Key = Key
    End Sub
    ''' <summary>
    '''Minimum size for HMAC Key
    ''' </summary>
    ''' <returns>20</returns>
    Public ReadOnly Property MinimumKeySize() As Integer
        Get
            ' 20 bytes, the same as the RIPEMD-160 output length and the size of Hash.
            Return 20
        End Get
    End Property
    ''' <summary>
    '''Key used to initalize the HMAC
    ''' </summary>
    Public Property Key() As Byte()
        Get
            Return HMAC.Key
        End Get
        Set(ByVal Value As Byte())
            ' On rejection HMAC.Key keeps its previous value.
            If Value Is Nothing OrElse Value.Length < MinimumKeySize Then _
                Throw New CryptographicException("Key must not be null and 20 bytes in length or greater")
            HMAC.Key = Value
        End Set
    End Property
    ''' <summary>
    '''Gets the current byte value
    ''' </summary>
    Public ReadOnly Property GetHashBytes() As Byte()
        Get
            Return Hash
        End Get
    End Property
    ''' <summary>
    '''Transforms a block of data through the HMAC with a given header and length
    ''' </summary>
    Public Sub TransformBlock(ByVal Buffer As Byte(), ByVal Index As UInt32, ByVal Length As UInt32)
        HMAC.TransformBlock(Buffer, Index, Length, Nothing, 0)
    End Sub
    ''' <summary>
    '''Transforms a block of data through the HMAC with a given length starting from 0
    ''' </summary>
    Public Sub TransformBlock(ByVal Buffer As Byte(), ByVal Length As UInt32)
        Me.TransformBlock(Buffer, 0, Length)
    End Sub
    ''' <summary>
    '''Transforms a block of data through the HMAC
    ''' </summary>
    Public Sub TransformBlock(ByVal Buffer As Byte())
        TransformBlock(Buffer, 0I, Buffer.Length)
    End Sub
    ''' <summary>
    '''Finalizes the transformation of the HMAC and returns a hash block
    ''' </summary>
    Public Function TransformFinalBlock(ByVal Buffer As Byte(), ByVal Index As UInt32, ByVal Length As UInt32) As Byte()
        HMAC.TransformFinalBlock(Buffer, Index, Length)
        Hash = HMAC.Hash
        Return Hash
    End Function
    ''' <summary>
    '''Finalizes the transformation of the HMAC and returns a hash block
    ''' </summary>
    Public Function TransformFinalBlock(ByVal Buffer As Byte(), ByVal Length As UInt32) As Byte()
        Return TransformFinalBlock(Buffer, 0I, Length)
    End Function
    ''' <summary>
    '''Finalizes the transformation of the HMAC and returns a hash block
    ''' </summary>
    Public Function TransformFinalBlock(ByVal Buffer As Byte()) As Byte()
        Return TransformFinalBlock(Buffer, 0I, Buffer.Length)
    End Function
    ''' <summary>
    '''Computes the HMAC through a given data and length
    ''' </summary>
    Public Function Compute(ByVal Buffer As Byte(), ByVal Index As UInt32, ByVal Length As UInt32) As Byte()
        ' Returns the 20-byte MAC of Buffer from Index for Length bytes.
        Hash = HMAC.ComputeHash(Buffer, Index, Length)
        Return Hash
    End Function
    ''' <summary>
    '''Computes the HMAC for a given data starting from 0
    ''' </summary>
    Public Function Compute(ByVal Buffer As Byte(), ByVal Length As UInt32) As Byte()
        Return Compute(Buffer, 0I, Length)
    End Function
    ''' <summary>
    '''Computes the HMAC for a given data
    ''' </summary>
    Public Function Compute(ByVal Buffer As Byte()) As Byte()
        Return Compute(Buffer, Buffer.Length)
    End Function
    ''' <summary>
    '''Clear values from the HMAC and resets the hash to an empty value
    ''' </summary>
    Public Sub Clear()
        ' Rebuilding from the current key drops any partial transform state and keeps the same
        ' key.
        Using Old As IDisposable = HMAC
            HMAC = New System.Security.Cryptography.HMACRIPEMD160(Key)
        End Using
        ' ReDim replaces the array, so arrays returned earlier by GetHashBytes keep their
        ' contents.
        ReDim Hash(19)
    End Sub
    ''' <summary>
    '''Disposes from memory of RIPEMD160 HMAC
    ''' </summary>
    Public Sub Dispose()
        HMAC.Dispose()
        GC.SuppressFinalize(Me)
    End Sub
End Class
End Namespace
Namespace Encryption
''' <summary>
'''AES symmetric algorithm
''' </summary>
Public Class AES
    Private Provider As AesCryptoServiceProvider
    Private Encryptor, Decryptor As ICryptoTransform
    Private Block() As Byte
    ''' <summary>
    '''Initalizes AES
    ''' </summary>
    Public Sub New()
        Provider = New AesCryptoServiceProvider
        ' The key and IV are random and are kept only in this object. Read Key and
        ' InitializationVector before disposing if the data must be decrypted later.
        Provider.GenerateKey()
        Provider.GenerateIV()
        ' Both transforms are built here, from the key, IV and mode the provider holds at this
        ' point (CBC with PKCS7 padding unless changed). The Key, InitializationVector, KeySize
        ' and CipherMode setters below rebuild them from the provider's new values.
        Encryptor = Provider.CreateEncryptor(Provider.Key, Provider.IV)
        Decryptor = Provider.CreateDecryptor(Provider.Key, Provider.IV)
    End Sub
    ''' <summary>
    '''Initalizes AES with a given Key and Initialization Vector
    ''' </summary>
    Public Sub New(ByVal Key As Byte(), ByVal IV As Byte())
        Provider = New AesCryptoServiceProvider
        ' AES accepts keys of 16, 24 or 32 bytes, and the IV must be 16 bytes (one 128-bit block).
        Provider.Key = Key
        Provider.IV = IV
        ' The transforms are created after Key and IV are assigned, so they use the caller's
        ' values. An invalid key or IV length has already thrown CryptographicException, before
        ' any transform exists.
        Encryptor = Provider.CreateEncryptor(Provider.Key, Provider.IV)
        Decryptor = Provider.CreateDecryptor(Provider.Key, Provider.IV)
    End Sub
    ''' <summary>
    '''Returns a boolean if the given key length is a valid length for AES
    ''' </summary>
    Public Function ValidKeySize(ByVal Size As Integer) As Boolean
        ' Size is in bits, not bytes: 256 returns True for AES and 32 returns False.
        Return Provider.ValidKeySize(Size)
    End Function
    ''' <summary>
    '''Key value used in AES
    ''' </summary>
    Public Property Key As Byte()
        Get
            Return Provider.Key
        End Get
        Set(value As Byte())
            Provider.Key = value
            Encryptor = Provider.CreateEncryptor(Provider.Key, Provider.IV)
            Decryptor = Provider.CreateDecryptor(Provider.Key, Provider.IV)
        End Set
    End Property
    ''' <summary>
    '''Initialization Vector used in AES
    ''' </summary>
    Public Property InitializationVector As Byte()
        Get
            Return Provider.IV
        End Get
        Set(value As Byte())
            Provider.IV = value
            Encryptor = Provider.CreateEncryptor(Provider.Key, Provider.IV)
            Decryptor = Provider.CreateDecryptor(Provider.Key, Provider.IV)
        End Set
    End Property
    ''' <summary>
    '''Gets or Sets the Key values length
    ''' </summary>
    Public Property KeySize As Integer
        Get
            Return Provider.KeySize
        End Get
        Set(value As Integer)
            ' An invalid size throws CryptographicException. A new size discards the current key,
            ' so the Key getter afterwards returns a freshly generated key of that size.
            Provider.KeySize = value
            Encryptor = Provider.CreateEncryptor(Provider.Key, Provider.IV)
            Decryptor = Provider.CreateDecryptor(Provider.Key, Provider.IV)
        End Set
    End Property
    ''' <summary>
    '''Legal Block Sizes
    ''' </summary>
    ReadOnly Property LegalBlockSizes As KeySizes()
        Get
            Return Provider.LegalBlockSizes
        End Get
    End Property
    ''' <summary>
    '''Legal Key Sizes
    ''' </summary>
    ReadOnly Property LegalKeySizes As KeySizes()
        Get
            Return Provider.LegalKeySizes
        End Get
    End Property
    ''' <summary>
    '''Mode of which AES is used
    ''' </summary>
    Public Property CipherMode As CipherMode
        Get
            Return Provider.Mode
        End Get
        Set(value As CipherMode)
            Provider.Mode = value
            Encryptor = Provider.CreateEncryptor(Provider.Key, Provider.IV)
            Decryptor = Provider.CreateDecryptor(Provider.Key, Provider.IV)
        End Set
    End Property
    ''' <summary>
    '''Transforms a block of data to be encrypted or decrypted
    ''' </summary>
    ''' <param name="Buffer">A data buffer to be encrypted or decrypted</param>
    ''' <param name="Index">Starting offset to be used in the data buffer</param>
    ''' <param name="Length">Length of the data buffer to be used</param>
    ''' <param name="Mode">Mode to be used to encrypt or decrypt data</param>
    ''' <returns>A data buffer that is either encrypted or decrypted used in AES</returns>
    Public Function TransformBlock(ByVal Buffer As Byte(), ByVal Index As UInt32, ByVal Length As UInt32, ByVal Mode As Encryption.Mode) As Byte()
        ' Length is an end position: the transform gets the Length - Index bytes from Index, and
        ' Block is cut to the bytes it wrote, since a padded decryptor holds back its last block.
        ' Index above Length throws OverflowException from the unsigned subtraction.
        ReDim Block(Length - Index - 1)
        ' Only Mode.Decrypt selects the decryptor, and every other value encrypts. The input range
        ' must be a whole number of cipher blocks, which is 16 bytes for AES.
        Dim Count As Integer
        If Mode = Mode.Decrypt Then _
            Count = Decryptor.TransformBlock(Buffer, Index, Length - Index, Block, 0) _
            Else Count = Encryptor.TransformBlock(Buffer, Index, Length - Index, Block, 0)
        ReDim Preserve Block(Count - 1)
        ' A new array is returned on every call, so a later call never overwrites the result of an
        ' earlier one.
        Return Block
    End Function
    ''' <summary>
    '''Transforms a block of data to be encrypted or decrypted
    ''' </summary>
    ''' <param name="Buffer">A data buffer to be encrypted or decrypted</param>
    ''' <param name="Length">Length of the data buffer to be used</param>
    ''' <param name="Mode">Mode to be used to encrypt or decrypt data</param>
    ''' <returns>A data buffer that is either encrypted or decrypted used in AES</returns>
    Public Function TransformBlock(ByVal Buffer As Byte(), ByVal Length As UInt32, ByVal Mode As Encryption.Mode) As Byte()
        Return TransformBlock(Buffer, 0I, Length, Mode)
    End Function
    ''' <summary>
    '''Transforms a block of data to be encrypted or decrypted
    ''' </summary>
    ''' <param name="Buffer">A data buffer to be encrypted or decrypted</param>
    ''' <param name="Mode">Mode to be used to encrypt or decrypt data</param>
    ''' <returns>A data buffer that is either encrypted or decrypted used in AES</returns>
    Public Function TransformBlock(ByVal Buffer As Byte(), ByVal Mode As Encryption.Mode) As Byte()
        Return TransformBlock(Buffer, 0I, Buffer.Length, Mode)
    End Function
    ''' <summary>
    '''Transforms a final block of data to be encrypted or decrypted
    ''' </summary>
    ''' <param name="Buffer">A data buffer to be encrypted or decrypted</param>
    ''' <param name="Index">Starting offset to be used in the data buffer</param>
    ''' <param name="Length">Length of the data buffer to be used</param>
    ''' <param name="Mode">Mode to be used to encrypt or decrypt data</param>
    ''' <returns>A data buffer that is either encrypted or decrypted used in AES</returns>
    Public Function TransformFinalBlock(ByVal Buffer As Byte(), ByVal Index As UInt32, ByVal Length As UInt32, ByVal Mode As Encryption.Mode) As Byte()
        If Mode = Mode.Decrypt Then
            ' Decryption checks and strips the padding and throws CryptographicException when it
            ' is malformed, which is also what a wrong key or IV usually produces.
            Return Decryptor.TransformFinalBlock(Buffer, Index, Length)
        Else
            ' Encryption pads to the next full block, so 20 bytes become 32 and exactly 16 bytes
            ' also become 32.
            Return Encryptor.TransformFinalBlock(Buffer, Index, Length)
        End If
    End Function
    ''' <summary>
    ''' Transforms a final block of data to be encrypted or decrypted
    ''' </summary>
    ''' <param name="Buffer">A data buffer to be encrypted or decrypted</param>
    ''' <param name="Length">Length of the data buffer to be used</param>
    ''' <param name="Mode">Mode to be used to encrypt or decrypt data</param>
    ''' <returns>A data buffer that is either encrypted or decrypted used in AES</returns>
    Public Function TransformFinalBlock(ByVal Buffer As Byte(), ByVal Length As UInt32, ByVal Mode As Encryption.Mode) As Byte()
        Return TransformFinalBlock(Buffer, 0I, Length, Mode)
    End Function
    ''' <summary>
    '''Transforms a final block of data to be encrypted or decrypted
    ''' </summary>
    ''' <param name="Buffer">A data buffer to be encrypted or decrypted</param>
    ''' <param name="Mode">Mode to be used to encrypt or decrypt data</param>
    ''' <returns>A data buffer that is either encrypted or decrypted used in AES</returns>
    Public Function TransformFinalBlock(ByVal Buffer As Byte(), ByVal Mode As Encryption.Mode) As Byte()
        Return TransformFinalBlock(Buffer, 0I, Buffer.Length, Mode)
    End Function
    ''' <summary>
    ''' Disposes from memory of AES
    ''' </summary>
    Public Sub Dispose()
        ' Only the two transforms are disposed here. Any later Transform call on this object uses
        ' disposed transforms.
        Encryptor.Dispose()
        Decryptor.Dispose()
        GC.SuppressFinalize(Me)
    End Sub
End Class
''' <summary>
'''TripleDES symmetric algorithm
''' </summary>
Public Class TripleDES
    Private Provider As TripleDESCryptoServiceProvider
    Private Encryptor, Decryptor As ICryptoTransform
    Private Block() As Byte
    ''' <summary>
    '''Initalizes TripleDES
    ''' </summary>
    Public Sub New()
        Provider = New TripleDESCryptoServiceProvider
        Provider.GenerateKey()
        Provider.GenerateIV()
        ' The transforms are built with the generated key and IV, and rebuilt by each setter.
        Encryptor = Provider.CreateEncryptor(Provider.Key, Provider.IV)
        Decryptor = Provider.CreateDecryptor(Provider.Key, Provider.IV)
    End Sub
    ''' <summary>
    '''Initalizes TripleDES with a given Key and Initialization Vector
    ''' </summary>
    Public Sub New(ByVal Key As Byte(), ByVal IV As Byte())
        Provider = New TripleDESCryptoServiceProvider
        ' TripleDES accepts 16- or 24-byte keys and rejects weak keys with CryptographicException.
        ' The IV must be 8 bytes (one 64-bit block).
        Provider.Key = Key
        Provider.IV = IV
        Encryptor = Provider.CreateEncryptor(Provider.Key, Provider.IV)
        Decryptor = Provider.CreateDecryptor(Provider.Key, Provider.IV)
    End Sub
    ''' <summary>
    '''Returns a boolean if the given key length is a valid length for TripleDES
    ''' </summary>
    Public Function ValidKeySize(ByVal Size As Integer) As Boolean
        Return Provider.ValidKeySize(Size)
    End Function
    ''' <summary>
    '''Key value used in TripleDES
    ''' </summary>
    Public Property Key As Byte()
        Get
            Return Provider.Key
        End Get
        Set(value As Byte())
            Provider.Key = value
            Encryptor = Provider.CreateEncryptor(Provider.Key, Provider.IV)
            Decryptor = Provider.CreateDecryptor(Provider.Key, Provider.IV)
        End Set
    End Property
    ''' <summary>
    '''Initialization Vector used in TripleDES
    ''' </summary>
    Public Property InitializationVector As Byte()
        Get
            Return Provider.IV
        End Get
        Set(value As Byte())
            Provider.IV = value
            Encryptor = Provider.CreateEncryptor(Provider.Key, Provider.IV)
            Decryptor = Provider.CreateDecryptor(Provider.Key, Provider.IV)
        End Set
    End Property
    ''' <summary>
    '''Gets or Sets the Key values length
    ''' </summary>
    Public Property KeySize As Integer
        Get
            Return Provider.KeySize
        End Get
        Set(value As Integer)
            ' An invalid size throws CryptographicException, and a new size discards the current
            ' key.
            Provider.KeySize = value
            Encryptor = Provider.CreateEncryptor(Provider.Key, Provider.IV)
            Decryptor = Provider.CreateDecryptor(Provider.Key, Provider.IV)
        End Set
    End Property
    ''' <summary>
    '''Legal Block Sizes
    ''' </summary>
    ReadOnly Property LegalBlockSizes As KeySizes()
        Get
            Return Provider.LegalBlockSizes
        End Get
    End Property
    ''' <summary>
    '''Legal Key Sizes
    ''' </summary>
    ReadOnly Property LegalKeySizes As KeySizes()
        Get
            Return Provider.LegalKeySizes
        End Get
    End Property
    ''' <summary>
    '''Mode of which TripleDES is used
    ''' </summary>
    Public Property CipherMode As CipherMode
        Get
            Return Provider.Mode
        End Get
        Set(value As CipherMode)
            Provider.Mode = value
            Encryptor = Provider.CreateEncryptor(Provider.Key, Provider.IV)
            Decryptor = Provider.CreateDecryptor(Provider.Key, Provider.IV)
        End Set
    End Property
    ''' <summary>
    '''Transforms a block of data to be encrypted or decrypted
    ''' </summary>
    ''' <param name="Buffer">A data buffer to be encrypted or decrypted</param>
    ''' <param name="Index">Starting offset to be used in the data buffer</param>
    ''' <param name="Length">Length of the data buffer to be used</param>
    ''' <param name="Mode">Mode to be used to encrypt or decrypt data</param>
    ''' <returns>A data buffer that is either encrypted or decrypted used in TripleDES</returns>
    Public Function TransformBlock(ByVal Buffer As Byte(), ByVal Index As UInt32, ByVal Length As UInt32, ByVal Mode As Encryption.Mode) As Byte()
        ' The transform gets the Length - Index bytes from Index, and Block is cut to the bytes it
        ' wrote. A larger Index throws OverflowException.
        ReDim Block(Length - Index - 1)
        ' Input must be a whole number of 8-byte blocks, and any Mode other than Decrypt encrypts.
        Dim Count As Integer
        If Mode = Mode.Decrypt Then _
            Count = Decryptor.TransformBlock(Buffer, Index, Length - Index, Block, 0) _
                Else Count = Encryptor.TransformBlock(Buffer, Index, Length - Index, Block, 0)
        ReDim Preserve Block(Count - 1)
        Return Block
    End Function
    ''' <summary>
    '''Transforms a block of data to be encrypted or decrypted
    ''' </summary>
    ''' <param name="Buffer">A data buffer to be encrypted or decrypted</param>
    ''' <param name="Length">Length of the data buffer to be used</param>
    ''' <param name="Mode">Mode to be used to encrypt or decrypt data</param>
    ''' <returns>A data buffer that is either encrypted or decrypted used in TripleDES</returns>
    Public Function TransformBlock(ByVal Buffer As Byte(), ByVal Length As UInt32, ByVal Mode As Encryption.Mode) As Byte()
        Return TransformBlock(Buffer, 0I, Length, Mode)
    End Function
    ''' <summary>
    '''Transforms a block of data to be encrypted or decrypted
    ''' </summary>
    ''' <param name="Buffer">A data buffer to be encrypted or decrypted</param>
    ''' <param name="Mode">Mode to be used to encrypt or decrypt data</param>
    ''' <returns>A data buffer that is either encrypted or decrypted used in TripleDES</returns>
    Public Function TransformBlock(ByVal Buffer As Byte(), ByVal Mode As Encryption.Mode) As Byte()
        Return TransformBlock(Buffer, 0I, Buffer.Length, Mode)
    End Function
    ''' <summary>
    '''Transforms a final block of data to be encrypted or decrypted
    ''' </summary>
    ''' <param name="Buffer">A data buffer to be encrypted or decrypted</param>
    ''' <param name="Index">Starting offset to be used in the data buffer</param>
    ''' <param name="Length">Length of the data buffer to be used</param>
    ''' <param name="Mode">Mode to be used to encrypt or decrypt data</param>
    ''' <returns>A data buffer that is either encrypted or decrypted used in TripleDES</returns>
    Public Function TransformFinalBlock(ByVal Buffer As Byte(), ByVal Index As UInt32, ByVal Length As UInt32, ByVal Mode As Encryption.Mode) As Byte()
        If Mode = Mode.Decrypt Then
            Return Decryptor.TransformFinalBlock(Buffer, Index, Length)
        Else
            ' With the default PKCS7 padding, 20 bytes encrypt to 24 and 8 bytes encrypt to 16.
            Return Encryptor.TransformFinalBlock(Buffer, Index, Length)
        End If
    End Function
    ''' <summary>
    ''' Transforms a final block of data to be encrypted or decrypted
    ''' </summary>
    ''' <param name="Buffer">A data buffer to be encrypted or decrypted</param>
    ''' <param name="Length">Length of the data buffer to be used</param>
    ''' <param name="Mode">Mode to be used to encrypt or decrypt data</param>
    ''' <returns>A data buffer that is either encrypted or decrypted used in TripleDES</returns>
    Public Function TransformFinalBlock(ByVal Buffer As Byte(), ByVal Length As UInt32, ByVal Mode As Encryption.Mode) As Byte()
        Return TransformFinalBlock(Buffer, 0I, Length, Mode)
    End Function
    ''' <summary>
    '''Transforms a final block of data to be encrypted or decrypted
    ''' </summary>
    ''' <param name="Buffer">A data buffer to be encrypted or decrypted</param>
    ''' <param name="Mode">Mode to be used to encrypt or decrypt data</param>
    ''' <returns>A data buffer that is either encrypted or decrypted used in TripleDES</returns>
    Public Function TransformFinalBlock(ByVal Buffer As Byte(), ByVal Mode As Encryption.Mode) As Byte()
        Return TransformFinalBlock(Buffer, 0I, Buffer.Length, Mode)
    End Function
    ''' <summary>
    '''Disposes from memory of TripleDES
    ''' </summary>
    Public Sub Dispose()
        Encryptor.Dispose()
        Decryptor.Dispose()
        GC.SuppressFinalize(Me)
    End Sub
End Class
''' <summary>
'''Rijndael Managed algorithm
''' </summary>
Public Class RijndaelManaged
    Private Provider As System.Security.Cryptography.RijndaelManaged
    Private Encryptor, Decryptor As ICryptoTransform
    Private Block() As Byte
    ''' <summary>
    '''Initalizes Rijndael-Managed
    ''' </summary>
    Public Sub New()
        Provider = New System.Security.Cryptography.RijndaelManaged
        Provider.GenerateKey()
        Provider.GenerateIV()
        ' Setting Key, InitializationVector, KeySize or CipherMode afterwards rebuilds the
        ' transforms.
        Encryptor = Provider.CreateEncryptor(Provider.Key, Provider.IV)
        Decryptor = Provider.CreateDecryptor(Provider.Key, Provider.IV)
    End Sub
    ''' <summary>
    '''Initalizes Rijndael-Managed with a given Key and Initialization Vector
    ''' </summary>
    Public Sub New(ByVal Key As Byte(), ByVal IV As Byte())
        Provider = New System.Security.Cryptography.RijndaelManaged
        ' Keys of 16, 24 or 32 bytes are accepted. The IV length must equal BlockSize / 8, which
        ' is 16 bytes at the default 128-bit block.
        Provider.Key = Key
        Provider.IV = IV
        Encryptor = Provider.CreateEncryptor(Provider.Key, Provider.IV)
        Decryptor = Provider.CreateDecryptor(Provider.Key, Provider.IV)
    End Sub
    ''' <summary>
    '''Returns a boolean if the given key length is a valid length for Rijndael-Managed
    ''' </summary>
    Public Function ValidKeySize(ByVal Size As Integer) As Boolean
        Return Provider.ValidKeySize(Size)
    End Function
    ''' <summary>
    '''Key value used in Rijndael-Managed
    ''' </summary>
    Public Property Key As Byte()
        Get
            Return Provider.Key
        End Get
        Set(value As Byte())
            Provider.Key = value
            Encryptor = Provider.CreateEncryptor(Provider.Key, Provider.IV)
            Decryptor = Provider.CreateDecryptor(Provider.Key, Provider.IV)
        End Set
    End Property
    ''' <summary>
    '''Initialization Vector used in Rijndael-Managed
    ''' </summary>
    Public Property InitializationVector As Byte()
        Get
            Return Provider.IV
        End Get
        Set(value As Byte())
            Provider.IV = value
            Encryptor = Provider.CreateEncryptor(Provider.Key, Provider.IV)
            Decryptor = Provider.CreateDecryptor(Provider.Key, Provider.IV)
        End Set
    End Property
    ''' <summary>
    '''Gets or Sets the Key values length
    ''' </summary>
    Public Property KeySize As Integer
        Get
            Return Provider.KeySize
        End Get
        Set(value As Integer)
            ' Changing the size discards the current key, so the Key getter then returns a new
            ' random key.
            Provider.KeySize = value
            Encryptor = Provider.CreateEncryptor(Provider.Key, Provider.IV)
            Decryptor = Provider.CreateDecryptor(Provider.Key, Provider.IV)
        End Set
    End Property
    ''' <summary>
    '''Legal Block Sizes
    ''' </summary>
    ReadOnly Property LegalBlockSizes As KeySizes()
        Get
            Return Provider.LegalBlockSizes
        End Get
    End Property
    ''' <summary>
    '''Legal Key Sizes
    ''' </summary>
    ReadOnly Property LegalKeySizes As KeySizes()
        Get
            Return Provider.LegalKeySizes
        End Get
    End Property
    ''' <summary>
    '''Mode of which Rijndael-Managed is used
    ''' </summary>
    Public Property CipherMode As CipherMode
        Get
            Return Provider.Mode
        End Get
        Set(value As CipherMode)
            Provider.Mode = value
            Encryptor = Provider.CreateEncryptor(Provider.Key, Provider.IV)
            Decryptor = Provider.CreateDecryptor(Provider.Key, Provider.IV)
        End Set
    End Property
    ''' <summary>
    '''Transforms a block of data to be encrypted or decrypted
    ''' </summary>
    ''' <param name="Buffer">A data buffer to be encrypted or decrypted</param>
    ''' <param name="Index">Starting offset to be used in the data buffer</param>
    ''' <param name="Length">Length of the data buffer to be used</param>
    ''' <param name="Mode">Mode to be used to encrypt or decrypt data</param>
    ''' <returns>A data buffer that is either encrypted or decrypted used in Rijndael-Managed</returns>
    Public Function TransformBlock(ByVal Buffer As Byte(), ByVal Index As UInt32, ByVal Length As UInt32, ByVal Mode As Encryption.Mode) As Byte()
        ' Same sizing as the other ciphers: Length - Index bytes in, the bytes written out, and
        ' OverflowException when Index is larger.
        ReDim Block(Length - Index - 1)
        ' Input must be a whole number of blocks of the current block size, and any Mode other
        ' than Decrypt encrypts.
        Dim Count As Integer
        If Mode = Mode.Decrypt Then _
            Count = Decryptor.TransformBlock(Buffer, Index, Length - Index, Block, 0) _
                Else Count = Encryptor.TransformBlock(Buffer, Index, Length - Index, Block, 0)
        ReDim Preserve Block(Count - 1)
        Return Block
    End Function
    ''' <summary>
    '''Transforms a block of data to be encrypted or decrypted
    ''' </summary>
    ''' <param name="Buffer">A data buffer to be encrypted or decrypted</param>
    ''' <param name="Length">Length of the data buffer to be used</param>
    ''' <param name="Mode">Mode to be used to encrypt or decrypt data</param>
    ''' <returns>A data buffer that is either encrypted or decrypted used in Rijndael-Managed</returns>
    Public Function TransformBlock(ByVal Buffer As Byte(), ByVal Length As UInt32, ByVal Mode As Encryption.Mode) As Byte()
        Return TransformBlock(Buffer, 0I, Length, Mode)
    End Function
    ''' <summary>
    '''Transforms a block of data to be encrypted or decrypted
    ''' </summary>
    ''' <param name="Buffer">A data buffer to be encrypted or decrypted</param>
    ''' <param name="Mode">Mode to be used to encrypt or decrypt data</param>
    ''' <returns>A data buffer that is either encrypted or decrypted used in Rijndael-Managed</returns>
    Public Function TransformBlock(ByVal Buffer As Byte(), ByVal Mode As Encryption.Mode) As Byte()
        Return TransformBlock(Buffer, 0I, Buffer.Length, Mode)
    End Function
    ''' <summary>
    '''Transforms a final block of data to be encrypted or decrypted
    ''' </summary>
    ''' <param name="Buffer">A data buffer to be encrypted or decrypted</param>
    ''' <param name="Index">Starting offset to be used in the data buffer</param>
    ''' <param name="Length">Length of the data buffer to be used</param>
    ''' <param name="Mode">Mode to be used to encrypt or decrypt data</param>
    ''' <returns>A data buffer that is either encrypted or decrypted used in Rijndael-Managed</returns>
    Public Function TransformFinalBlock(ByVal Buffer As Byte(), ByVal Index As UInt32, ByVal Length As UInt32, ByVal Mode As Encryption.Mode) As Byte()
        If Mode = Mode.Decrypt Then
            ' Decryption validates and removes the padding and throws CryptographicException when
            ' it is malformed.
            Return Decryptor.TransformFinalBlock(Buffer, Index, Length)
        Else
            ' Encryption pads to a full block: at the default 16-byte block, 20 bytes become 32.
            Return Encryptor.TransformFinalBlock(Buffer, Index, Length)
        End If
    End Function
    ''' <summary>
    ''' Transforms a final block of data to be encrypted or decrypted
    ''' </summary>
    ''' <param name="Buffer">A data buffer to be encrypted or decrypted</param>
    ''' <param name="Length">Length of the data buffer to be used</param>
    ''' <param name="Mode">Mode to be used to encrypt or decrypt data</param>
    ''' <returns>A data buffer that is either encrypted or decrypted used in Rijndael-Managed</returns>
    Public Function TransformFinalBlock(ByVal Buffer As Byte(), ByVal Length As UInt32, ByVal Mode As Encryption.Mode) As Byte()
        Return TransformFinalBlock(Buffer, 0I, Length, Mode)
    End Function
    ''' <summary>
    '''Transforms a final block of data to be encrypted or decrypted
    ''' </summary>
    ''' <param name="Buffer">A data buffer to be encrypted or decrypted</param>
    ''' <param name="Mode">Mode to be used to encrypt or decrypt data</param>
    ''' <returns>A data buffer that is either encrypted or decrypted used in Rijndael-Managed</returns>
    Public Function TransformFinalBlock(ByVal Buffer As Byte(), ByVal Mode As Encryption.Mode) As Byte()
        Return TransformFinalBlock(Buffer, 0I, Buffer.Length, Mode)
    End Function
    ''' <summary>
    '''Disposes from memory of Rijndael-Managed
    ''' </summary>
    Public Sub Dispose()
        Encryptor.Dispose()
        Decryptor.Dispose()
        GC.SuppressFinalize(Me)
    End Sub
End Class
End Namespace
