Imports System.Security.Cryptography

Namespace Algorithms

''' <summary>
''' Triple-DES MAC algorithm.
''' </summary>
Public Class MACTripleDES
#Region "Constructors"
    ''' <summary>
    ''' The wrapped MAC starts with a randomly generated key, so two instances built this way give
    ''' different codes for the same data.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Goes through the Key property, so a null key or one of the wrong length throws here.
    ''' </summary>
    Public Sub New(Key As Byte())
        Me.New()
        Me.Key = Key
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' Only lengths 8, 16 and 24 pass; a null key returns False, so the setter raises the same
    ''' CryptographicException in both cases.
    ''' </summary>
    Private Function ValidKeySize(Key As Byte()) As Boolean
        If Key Is Nothing Then Return False
        Dim l As UInteger = Key.Length
        'Check to numeric range of 8, 16, 24 bytes.
        If (l <> 8UI AndAlso l <> 16UI AndAlso l <> 24UI) Then Return False

        Return True
    End Function

    ''' <summary>
    ''' The length is checked with ValidKeySize before the key reaches the library.
    ''' </summary>
    Public Property Key() As Byte()
        Get
            'Return the secret key.
            Return MAC.Key
        End Get
        Set(value As Byte())
            'When the secret key is set we check to see if it is within the size range.
            If Not ValidKeySize(value) Then Throw New CryptographicException("Key must be 8, 16 or 24 bytes in length")

            'We can now set the secret key.
            MAC.Key = value
        End Set
    End Property

    Public ReadOnly Property GetHashBytes() As Byte()
        Get
            'Return the computed hash.
            Return Hash
        End Get
    End Property
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Feed every block but the last here, in order, then the last one to TransformFinalBlock;
    ''' block order changes the result.
    ''' </summary>
    Public Sub TransformBlock(Buffer As Byte(), Index As UInteger, Length As UInteger)
        'Add in the specified amount of bytes to be hashed.
        MAC.TransformBlock(Buffer, Index, Length, Nothing, 0)
    End Sub

    Public Sub TransformBlock(Buffer As Byte(), Length As UInteger)
        TransformBlock(Buffer, 0, Length)
    End Sub

    Public Sub TransformBlock(Buffer As Byte())
        TransformBlock(Buffer, 0, Buffer.Length)
    End Sub

    Public Function TransformFinalBlock(Buffer As Byte(), Index As UInteger, Length As UInteger) As Byte()
        MAC.TransformFinalBlock(Buffer, Index, Length)
        Hash = MAC.Hash
        Return Hash
    End Function

    Public Function TransformFinalBlock(Buffer As Byte(), Length As UInteger) As Byte()
        Return TransformFinalBlock(Buffer, 0, Length)
    End Function

    Public Function TransformFinalBlock(Buffer As Byte()) As Byte()
        Return TransformFinalBlock(Buffer, 0, Buffer.Length)
    End Function

    Public Function Compute(Buffer As Byte(), Index As UInteger, Length As UInteger) As Byte()
        Hash = MAC.ComputeHash(Buffer, Index, Length)
        Return Hash
    End Function

    Public Function Compute(Buffer As Byte(), Length As UInteger) As Byte()
        Return Compute(Buffer, 0, Length)
    End Function

    Public Function Compute(Buffer As Byte()) As Byte()
        Return Compute(Buffer, 0, Buffer.Length)
    End Function

    ''' <summary>
    ''' Me.Key is read before MAC is replaced, so the new instance keeps the same key while any
    ''' unfinished block sequence is dropped.
    ''' </summary>
    Public Sub Clear()
        'Reset the algorithm and the hash buffer.
        MAC = New System.Security.Cryptography.MACTripleDES(Me.Key)
        ' 8 bytes is one 64-bit Triple-DES block.
        Hash = New Byte(7) {} '64-Bits
    End Sub

    Public Sub Dispose()
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#Region "Fields"
    Private MAC As New System.Security.Cryptography.MACTripleDES
    Private Hash As Byte() = New Byte(7) {} '64-Bits
#End Region
End Class

End Namespace
