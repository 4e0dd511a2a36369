''' <summary>
''' Wraps the standard WinForms file and folder dialogs in shared helpers, and provides two
''' checksums over byte arrays: a running Adler-32 and a one-byte XOR8. Each dialog helper builds a
''' dialog, applies its arguments, shows it modally and returns the chosen path or paths, or Nothing
''' when the user does not press OK. The Using block disposes the dialog even though the Return
''' leaves from inside it. Adler32 keeps its two sums between calls, so several TransformBlock calls
''' over consecutive chunks give the same result as one call over the whole data, until Clear resets
''' them.
''' </summary>
Public Class Dialogs

    Public Shared Function OpenDialog(Optional ByVal Title As String = "", _
                                      Optional ByVal Filter As String = "All Files (*.*)|*.*", _
                                      Optional ByVal InitialDirectory As String = "") As String
        Using Dialog As New OpenFileDialog
        With Dialog
            .Title = Title
            .Filter = Filter
            .Multiselect = False
            .InitialDirectory = InitialDirectory
            If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                Return .FileName
            Else
                Return Nothing
            End If
        End With
        End Using
    End Function

    Public Shared Function OpenMultiDialog(Optional ByVal Title As String = "", _
                                            Optional ByVal Filter As String = "All Files (*.*)|*.*", _
                                            Optional ByVal InitialDirectory As String = "") As String()
        Using Dialog As New OpenFileDialog()
        With Dialog
            .Title = Title
            .Filter = Filter
            .Multiselect = True
            .InitialDirectory = InitialDirectory
            If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                Return .FileNames()
            Else
                Return Nothing
            End If
        End With
        End Using
    End Function

    Public Shared Function SaveDialog(Optional ByVal Title As String = "", _
                                                  Optional ByVal Filter As String = "", _
                                                  Optional ByVal InitialDirectory As String = "", _
                                                  Optional ByVal ShowOverwritePrompt As Boolean = True, _
                                                  Optional ByVal AutoAddExtention As String = Nothing) As String
        Using Dialog As New SaveFileDialog
        With Dialog
            .Title = Title
            .Filter = Filter
            .InitialDirectory = InitialDirectory
            .OverwritePrompt = ShowOverwritePrompt
            ' VB compares a Nothing string as equal to an empty one, so AddExtension is only set
            ' when a non-empty extension is passed. DefaultExt is assigned in either case.
            If AutoAddExtention <> Nothing Then
                .AddExtension = True
            End If
            .DefaultExt = AutoAddExtention
            If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                Return .FileName
            Else
                Return Nothing
            End If
        End With
        End Using
    End Function

    ''' <summary>
    ''' Declared As Object, so callers receive either the SelectedPath string or Nothing and must
    ''' cast the result.
    ''' </summary>
    Public Shared Function BrowseDialog(Optional ByVal Description As String = "", _
                                        Optional ByVal ShowNewFolderButton As Boolean = True, _
                                        Optional ByVal RootFolder As Environment.SpecialFolder = Environment.SpecialFolder.Desktop) As Object
        Using Dialog As New FolderBrowserDialog
        With Dialog
            .Description = Description
            .ShowNewFolderButton = ShowNewFolderButton
            .RootFolder = RootFolder
            If .ShowDialog = Windows.Forms.DialogResult.OK Then
                Return .SelectedPath
            Else
                Return Nothing
            End If
        End With
        End Using
    End Function

End Class

Namespace Algorithms

Public Class Adler32

    ''' <summary>
    ''' A is the running byte sum and starts at 1; B is the sum of the successive A values and
    ''' starts at 0. Both stay below 65521 because of the Mod in TransformBlock.
    ''' </summary>
    Private A As UInt32 = 1
    Private B As UInt32 = 0

    Public ReadOnly Property GetHashBytes() As Byte()
        Get
            Return Conversions.UInt32ToBytes(GetHashUInt32, True)
        End Get
    End Property

    Public ReadOnly Property GetHashUInt32() As UInt32
        Get
            ' Since B is below 65521, shifting it left by 16 fits in 32 bits, and A fills only the
            ' low 16 bits. Example: bytes {1,2} give A=4 and B=6, so the hash is 6<<16 Or 4 =
            ' 393220.
            Return B << 16 Or A
        End Get
    End Property

    Public Sub TransformBlock(ByVal Buffer() As Byte, _
                              Index As UInt32, _
                              Length As UInt32)
        ' The loop runs from Index up to Length-1, so Length acts as an end position rather than a
        ' count. UInt32 minus an Integer literal widens to Long, so a Length of 0 yields -1 and
        ' the loop is skipped without overflow.
        For i As Int64 = Index To (Length - 1)
            ' A is at most 65520 and a byte at most 255, so neither sum can overflow UInt32 before
            ' the Mod.
            A = (A + Buffer(i)) Mod 65521
            B = (B + A) Mod 65521
        Next
    End Sub

    Public Sub TransformBlock(ByVal Buffer() As Byte, _
                              Length As UInt32)
        TransformBlock(Buffer, 0, Length)
    End Sub

    Public Sub TransformBlock(ByVal Buffer() As Byte)
        TransformBlock(Buffer, 0, Buffer.Length)
    End Sub

    Public Function TransformFinalBlock(ByVal Buffer() As Byte, _
                                        Index As UInt32, _
                                        Length As UInt32) As UInt32
        TransformBlock(Buffer, Index, Length)
        Return GetHashUInt32
    End Function

    Public Function TransformFinalBlock(ByVal Buffer() As Byte, _
                                        Length As UInt32) As UInt32
        Return TransformFinalBlock(Buffer, 0, Length)
    End Function

    Public Function TransformFinalBlock(ByVal Buffer() As Byte) As UInt32
        Return TransformFinalBlock(Buffer, 0, Buffer.Length)
    End Function

    ''' <summary>
    ''' Compute does not call Clear first. On an instance that has already been used, the result
    ''' covers the earlier data as well.
    ''' </summary>
    Public Function Compute(ByVal Buffer() As Byte, _
                            Index As UInt32, _
                            Length As UInt32) As Byte()
        TransformBlock(Buffer, Index, Length)
        Return GetHashBytes
    End Function

    Public Function Compute(ByVal Buffer() As Byte, _
                            Length As UInt32) As Byte()
        Return Compute(Buffer, 0, Length)
    End Function

    Public Function Compute(ByVal Buffer() As Byte) As Byte()
        Return Compute(Buffer, 0, Buffer.Length)
    End Function

    ''' <summary>
    ''' Restores the starting sums, which is needed before hashing unrelated data with the same
    ''' instance.
    ''' </summary>
    Public Sub Clear()
        A = 1
        B = 0
    End Sub

    Public Sub Dispose()
        System.GC.SuppressFinalize(Me)
    End Sub

End Class
End Namespace

Namespace Algorithms

Public Class XOR8

    Public Function Compute(ByVal Buffer() As Byte, _
                            Index As UInt32, _
                            Length As UInt32) As Byte
        Dim HashValue As UInt64 = 0
        ' Uses the same end-position bounds as Adler32.TransformBlock. An empty range returns 0.
        For i As Int64 = Index To (Length - 1)
            ' Example: bytes {1,2}. (0+1) Xor 255 gives 254. Then (254+2) = 256, Xor 255 gives
            ' 511, and And 255 leaves 255.
            HashValue = ((HashValue + Buffer(i)) Xor 255) And 255
        Next
        ' Masking each step keeps the lower 8 bits, so Convert.ToByte cannot overflow.
        Return Convert.ToByte(HashValue)
    End Function

    Public Function Compute(ByVal Buffer() As Byte, _
                            Length As UInt32) As Byte
        Return Compute(Buffer, 0, Length)
    End Function

    Public Function Compute(ByVal Buffer() As Byte) As Byte
        Return Compute(Buffer, 0, Buffer.Length)
    End Function

    Public Sub Dispose()
        System.GC.SuppressFinalize(Me)
    End Sub

End Class
End Namespace
