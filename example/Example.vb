Imports System.IO
Imports PackageIO
Imports PackageIO.Algorithms
Imports PackageIO.Compression

''' <summary>
''' Prints a file's Adler-32 and writes a GZip copy of it beside it as FILE.gz.
''' </summary>
Module Example

    Sub Main(Args As String())
        ' With no path given, ask for one; a cancelled dialog ends quietly.
        Dim FilePath As String = If(Args.Length > 0, Args(0), Dialogs.OpenDialog("File to check"))
        If FilePath Is Nothing Then Return

        Dim Data As Byte() = File.ReadAllBytes(FilePath)
        Console.WriteLine("Adler-32: " & BitConverter.ToString(New Adler32().Compute(Data)).Replace("-", ""))
        File.WriteAllBytes(FilePath & ".gz", New GZip().TransformBlock(Data, Mode.Compress))
    End Sub

End Module
