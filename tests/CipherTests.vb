Imports System.Security.Cryptography
Imports System.Text
Imports Xunit

Public Class CipherTests

    Private Shared ReadOnly Message As Byte() = Encoding.ASCII.GetBytes("0123456789abcdef0123456789ABCDEF0123456789abcdef")

    ' Round trip whole, then block by block, then with another key. Each message takes a new
    ' object with the same key, as Mono's AES and TripleDES transforms are not reset by their
    ' final block.
    Private Shared Sub CheckCipher(Make As Func(Of Object), Other As Object)
        Dim Sealed As Byte() = Make().TransformFinalBlock(Message, Encryption.Mode.Encrypt)
        Assert.Equal(Message, CType(Make().TransformFinalBlock(Sealed, Encryption.Mode.Decrypt), Byte()))

        Dim Cipher As Object = Make()
        Dim Pieces As Byte() = CType(Cipher.TransformBlock(Message, 0, 16, Encryption.Mode.Encrypt), Byte()) _
            .Concat(CType(Cipher.TransformBlock(Message, 16, 48, Encryption.Mode.Encrypt), Byte())) _
            .Concat(CType(Cipher.TransformFinalBlock(New Byte() {}, Encryption.Mode.Encrypt), Byte())).ToArray()
        Assert.Equal(Sealed, Pieces)
        Cipher = Make()
        Dim Opened As Byte() = CType(Cipher.TransformBlock(Pieces, 0, 32, Encryption.Mode.Decrypt), Byte()) _
            .Concat(CType(Cipher.TransformBlock(Pieces, 32, 48, Encryption.Mode.Decrypt), Byte())) _
            .Concat(CType(Cipher.TransformFinalBlock(Pieces, 48, Pieces.Length - 48, Encryption.Mode.Decrypt), Byte())).ToArray()
        Assert.Equal(Message, Opened)

        Try
            Assert.NotEqual(Message, CType(Other.TransformFinalBlock(Sealed, Encryption.Mode.Decrypt), Byte()))
        Catch Ex As CryptographicException
        End Try

        ' A key size, IV or key set after construction reaches the transforms: what Other seals
        ' after each opens in a new object given the values it reports.
        Dim RoundTrip As Action(Of Object) = Sub(Opener) Assert.Equal(Message, CType(Opener.TransformFinalBlock(Other.TransformFinalBlock(Message, Encryption.Mode.Encrypt), Encryption.Mode.Decrypt), Byte()))
        Dim Same As Object = Make()
        Other.KeySize = 128
        RoundTrip(Activator.CreateInstance(Other.GetType(), Other.Key, Other.InitializationVector))
        Other.InitializationVector = Same.InitializationVector
        RoundTrip(Activator.CreateInstance(Other.GetType(), Other.Key, Same.InitializationVector))
        Other.Key = Same.Key
        RoundTrip(Make())
    End Sub

    <Fact>
    Public Sub CiphersRoundTripWholeAndBlockByBlock()
        Dim Triple As New Encryption.TripleDES(), Rijndael As New Encryption.RijndaelManaged()
        CheckCipher(Function() New Encryption.AES(New Byte(15) {}, New Byte(15) {}), New Encryption.AES())
        CheckCipher(Function() New Encryption.TripleDES(Triple.Key, Triple.InitializationVector), New Encryption.TripleDES())
        CheckCipher(Function() New Encryption.RijndaelManaged(Rijndael.Key, Rijndael.InitializationVector), New Encryption.RijndaelManaged())
    End Sub

End Class
