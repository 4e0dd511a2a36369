Imports System.Security.Cryptography
Imports Xunit

Public Class MACTests

    ''' <summary>
    ''' A holds the 100 bytes 0 to 99, and B adds three more, so the joined input is 103 bytes.
    ''' </summary>
    Private Shared ReadOnly A As Byte() = Enumerable.Range(0, 100).Select(Function(I) CByte(I)).ToArray()
    Private Shared ReadOnly B As Byte() = {1, 2, 3}

    ' Feeds A then B to the class, checks the result against the framework's MAC of A and B
    ' joined, then starts a sequence, clears it and feeds the whole again.
    Private Shared Sub CheckRunningMAC(Mac As Object, Expected As KeyedHashAlgorithm, ShortKey As Byte(), Create As Func(Of Byte(), Object))
        Dim Whole As Byte() = A.Concat(B).ToArray()
        ' The framework's one-shot MAC of A and B joined is the reference that every running
        ' result must equal.
        Dim Want As Byte() = Expected.ComputeHash(Whole)
        Mac.TransformBlock(A)
        Assert.Equal(Want, CType(Mac.TransformFinalBlock(B), Byte()))
        Assert.Equal(Want, CType(Mac.GetHashBytes, Byte()))
        Assert.Equal(Want, CType(Mac.Compute(Whole), Byte()))
        Mac.Compute(B)
        ' Computing B alone must match the framework's MAC of B alone, so Compute starts from
        ' nothing each time.
        Assert.Equal(Expected.ComputeHash(B), CType(Mac.GetHashBytes, Byte()))
        Mac.TransformBlock(B)
        ' Clear drops the block of B started just before, so the sequence below must again equal A
        ' then B.
        Mac.Clear()
        Mac.TransformBlock(A, 0, 40)
        ' Here Index and Length are a start and a count: 40 bytes from 0, then 60 bytes from 40,
        ' covering all 100 bytes of A.
        Mac.TransformBlock(A, 40, 60)
        Assert.Equal(Want, CType(Mac.TransformFinalBlock(B), Byte()))
        ' A key shorter than the class takes must make the constructor throw a
        ' CryptographicException.
        Assert.Throws(Of CryptographicException)(Sub() Create(ShortKey))
    End Sub

    <Fact>
    Public Sub RunningMACsMatchTheFrameworksAndClearStartsOver()
        ' The key is the bytes 7 through 70, and K takes its first Size bytes. Each short key is
        ' one byte less than the size the class is built with, except MACTripleDES, which gets 20
        ' bytes of 24.
        Dim Key As Byte() = Enumerable.Range(7, 64).Select(Function(I) CByte(I)).ToArray()
        Dim K As Func(Of Integer, Byte()) = Function(Size) Key.Take(Size).ToArray()
        CheckRunningMAC(New Algorithms.HMACMD5(K(16)), New HMACMD5(K(16)), K(15), Function(X) New Algorithms.HMACMD5(X))
        CheckRunningMAC(New Algorithms.HMACSHA1(K(20)), New HMACSHA1(K(20)), K(19), Function(X) New Algorithms.HMACSHA1(X))
        CheckRunningMAC(New Algorithms.HMACSHA2(K(32)), New HMACSHA256(K(32)), K(31), Function(X) New Algorithms.HMACSHA2(X))
        CheckRunningMAC(New Algorithms.HMACSHA3(K(48)), New HMACSHA384(K(48)), K(47), Function(X) New Algorithms.HMACSHA3(X))
        CheckRunningMAC(New Algorithms.HMACSHA5(K(64)), New HMACSHA512(K(64)), K(63), Function(X) New Algorithms.HMACSHA5(X))
        CheckRunningMAC(New Algorithms.HMACRIPEMD160(K(20)), New HMACRIPEMD160(K(20)), K(19), Function(X) New Algorithms.HMACRIPEMD160(X))
        CheckRunningMAC(New Algorithms.MACTripleDES(K(24)), New MACTripleDES(K(24)), K(20), Function(X) New Algorithms.MACTripleDES(X))
    End Sub

End Class
