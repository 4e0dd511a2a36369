Imports System.Security.Cryptography
Imports System.Text
Imports PackageIO.PublicKeyCryptography
Imports Xunit

Public Class SignatureTests

    Private Shared ReadOnly Data As Byte() = Encoding.ASCII.GetBytes("signed text")
    Private Shared ReadOnly Other As Byte() = Encoding.ASCII.GetBytes("other text")
    ''' <summary>
    ''' The SHA-1 digest of Data, 20 bytes long, is the hash given to SignHash and VerifyHash.
    ''' </summary>
    Private Shared ReadOnly Digest As Byte() = SHA1.Create().ComputeHash(Data)

    ' Hash with a byte on each side, for SignHash's Index and Length.
    Private Shared Function Padded(Hash As Byte()) As Byte()
        ' A 9 before and after puts the hash at index 1 for its own length, so SignHash must read
        ' only that slice.
        Return New Byte() {9}.Concat(Hash).Concat(New Byte() {9}).ToArray()
    End Function

    <Fact>
    Public Sub DSASignsWithItsOwnKeyOrAGivenOne()
        Dim Generated As New PublicKeyCryptography.DSA()
        ' The second signer gets a fresh key exported with its private part; the third loads
        ' Generated's own CspBlob, so only the third shares Generated's key.
        Dim Signers As PublicKeyCryptography.DSA() = {Generated, New PublicKeyCryptography.DSA(New DSACryptoServiceProvider().ExportParameters(True)), New PublicKeyCryptography.DSA(Generated.CspBlob)}
        For Each Signer As PublicKeyCryptography.DSA In Signers
            Dim Signature As Byte() = Signer.SignData(Data)
            Assert.True(Signer.VerifyData(Data, Signature))
            Assert.False(Signer.VerifyData(Other, Signature))
            ' A signature over the slice of the padded buffer must verify against the bare digest.
            Signature = Signer.SignHash(Padded(Digest), 1, Digest.Length)
            Assert.True(Signer.VerifyHash(Digest, Signature))
            Assert.True(Signer.ValidateSignature(Digest, Signature))
            ' GenerateSignature and ValidateSignature must agree with SignHash and with each
            ' other.
            Assert.True(Signer.ValidateSignature(Digest, Signer.GenerateSignature(Digest)))
        Next
        ' A signature made with one key fails under another.
        Assert.False(Signers(1).VerifyData(Data, Generated.SignData(Data)))
        ' A signer built from Generated's CspBlob holds the same key, so it accepts Generated's
        ' signatures.
        Assert.True(Signers(2).VerifyData(Data, Generated.SignData(Data)))
    End Sub

    <Fact>
    Public Sub PKCS1SignsWithItsOwnKeyOrAGivenOne()
        Dim Generated As New PKCS1()
        ' The three key sources match the DSA test, with RSA parameters instead.
        Dim Signers As PKCS1() = {Generated, New PKCS1(New RSACryptoServiceProvider().ExportParameters(True)), New PKCS1(Generated.CspBlob)}
        Dim Digest256 As Byte() = SHA256.Create().ComputeHash(Data)
        For Each Signer As PKCS1 In Signers
            For Each Algorithm As String In {"SHA1", "SHA256"}
                ' The hash given to SignHash must be the digest of the named algorithm: 20 bytes
                ' for SHA1 and 32 for SHA256.
                Dim Hash As Byte() = If(Algorithm = "SHA1", Digest, Digest256)
                Dim Signature As Byte() = Signer.SignData(Data, Algorithm)
                Assert.True(Signer.VerifyData(Data, Signature, Algorithm))
                Assert.False(Signer.VerifyData(Other, Signature, Algorithm))
                Signature = Signer.SignHash(Padded(Hash), 1, Hash.Length, Algorithm)
                Assert.True(Signer.VerifyHash(Hash, Signature, Algorithm))
                Assert.True(Signer.ValidateSignature(Hash, Signature, Algorithm))
                Assert.True(Signer.ValidateSignature(Hash, Signer.GenerateSignature(Hash, Algorithm), Algorithm))
            Next
            ' With no algorithm name, SignData and VerifyData must still agree.
            Assert.True(Signer.VerifyData(Data, Signer.SignData(Data)))
        Next
        ' As with DSA, the unrelated key rejects the signature and the key loaded from CspBlob
        ' accepts it.
        Assert.False(Signers(1).VerifyData(Data, Generated.SignData(Data)))
        Assert.True(Signers(2).VerifyData(Data, Generated.SignData(Data)))
    End Sub

End Class
