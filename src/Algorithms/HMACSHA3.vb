Imports System.Security.Cryptography

Namespace Algorithms

''' <summary>
''' HMAC-SHA384 algorithm.
''' </summary>
Public Class HMACSHA3
#Region "Constructors"
    ''' <summary>
    ''' The wrapped HMAC starts with a randomly generated key, so two instances built this way give
    ''' different codes for the same data.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Goes through the Key property, so a null or short key throws here.
    ''' </summary>
    Public Sub New(Key As Byte())
        Me.New()
        Me.Key = Key
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' 48 bytes matches the 384-bit SHA-384 output; the Key setter enforces this minimum.
    ''' </summary>
    Public ReadOnly Property MinimumKeySize() As Integer
        Get
            'Return the size allowed.
            Return 48 'Bytes
        End Get
    End Property

    ''' <summary>
    ''' Null or shorter keys are rejected with a CryptographicException before they reach the
    ''' library.
    ''' </summary>
    Public Property Key() As Byte()
        Get
            'Return the secret key.
            Return HMAC.Key
        End Get
        Set(value As Byte())
            'When the secret key is set we check to see if it is within the size range.
            If value Is Nothing OrElse value.Length < MinimumKeySize Then Throw New CryptographicException("Key must not be null and 48 bytes in length or greater")

            'We can now set the secret key.
            HMAC.Key = value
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
        HMAC.TransformBlock(Buffer, Index, Length, Nothing, 0)
    End Sub

    Public Sub TransformBlock(Buffer As Byte(), Length As UInteger)
        TransformBlock(Buffer, 0, Length)
    End Sub

    Public Sub TransformBlock(Buffer As Byte())
        TransformBlock(Buffer, 0, Buffer.Length)
    End Sub

    Public Function TransformFinalBlock(Buffer As Byte(), Index As UInteger, Length As UInteger) As Byte()
        HMAC.TransformFinalBlock(Buffer, Index, Length)
        Hash = HMAC.Hash
        Return Hash
    End Function

    Public Function TransformFinalBlock(Buffer As Byte(), Length As UInteger) As Byte()
        Return TransformFinalBlock(Buffer, 0, Length)
    End Function

    Public Function TransformFinalBlock(Buffer As Byte()) As Byte()
        Return TransformFinalBlock(Buffer, 0, Buffer.Length)
    End Function

    Public Function Compute(Buffer As Byte(), Index As UInteger, Length As UInteger) As Byte()
        Hash = HMAC.ComputeHash(Buffer, Index, Length)
        Return Hash
    End Function

    Public Function Compute(Buffer As Byte(), Length As UInteger) As Byte()
        Return Compute(Buffer, 0, Length)
    End Function

    Public Function Compute(Buffer As Byte()) As Byte()
        Return Compute(Buffer, Buffer.Length)
    End Function

    ''' <summary>
    ''' Me.Key is read before HMAC is replaced, so the new instance keeps the same key while any
    ''' unfinished block sequence is dropped.
    ''' </summary>
    Public Sub Clear()
        'Reset the algorithm and the hash buffer.
        Using Old As IDisposable = HMAC
            HMAC = New System.Security.Cryptography.HMACSHA384(Me.Key)
        End Using
        Hash = New Byte(47) {} '384-Bits
    End Sub

    Public Sub Dispose()
        HMAC.Dispose()
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#Region "Fields"
    Private HMAC As New System.Security.Cryptography.HMACSHA384
    Private Hash As Byte() = New Byte(47) {} '384-Bits
#End Region
End Class

End Namespace
