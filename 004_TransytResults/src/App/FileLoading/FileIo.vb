Imports System.IO
Imports System.IO.Compression

Namespace App.FileLoading
''' <summary>
''' Streams, files and images for the data files. Data files are written gzip-compressed; a file
''' that is not compressed is read as plain XML. Images are kept in the data file as Base64 text.
''' </summary>
Friend NotInheritable Class FileIo

    Private Sub New()
    End Sub

    ''' <summary>The whole file, read into memory, positioned at the start.</summary>
    Public Shared Function FileToStream(ByVal path As String) As Stream
        Return New MemoryStream(File.ReadAllBytes(path))
    End Function

    ''' <summary>Writes the stream from its start to the file, replacing the file.</summary>
    Public Shared Sub StreamToFile(ByVal stream As Stream, ByVal path As String)
        If stream.CanSeek Then stream.Position = 0
        Using fileStream As New FileStream(path, FileMode.Create, FileAccess.Write)
            stream.CopyTo(fileStream)
        End Using
    End Sub

    ''' <summary>A copy of the stream from its start, positioned at the start.</summary>
    Public Shared Function CopyToMemoryStream(ByVal stream As Stream) As MemoryStream
        If stream.CanSeek Then stream.Position = 0
        Dim copy As New MemoryStream()
        stream.CopyTo(copy)
        copy.Position = 0
        Return copy
    End Function

    ''' <summary>The stream from its start, gzip-compressed, positioned at the start.</summary>
    Public Shared Function CompressStream(ByVal stream As Stream) As MemoryStream
        If stream.CanSeek Then stream.Position = 0
        Dim compressed As New MemoryStream()
        Using zip As New GZipStream(compressed, CompressionMode.Compress, True)
            stream.CopyTo(zip)
        End Using
        compressed.Position = 0
        Return compressed
    End Function

    ''' <summary>
    ''' The gzip-compressed stream unpacked into memory, positioned at the start. Throws when the
    ''' stream is not gzip data.
    ''' </summary>
    Public Shared Function UncompressStream(ByVal stream As Stream) As Stream
        If stream.CanSeek Then stream.Position = 0
        Dim uncompressed As New MemoryStream()
        Using zip As New GZipStream(stream, CompressionMode.Decompress, True)
            zip.CopyTo(uncompressed)
        End Using
        uncompressed.Position = 0
        Return uncompressed
    End Function

    ''' <summary>The text of the stream from its start, read as UTF-8.</summary>
    Public Shared Function ReadStreamText(ByVal stream As Stream) As String
        If stream.CanSeek Then stream.Position = 0
        Using reader As New StreamReader(stream, System.Text.Encoding.UTF8, True, 1024, True)
            Return reader.ReadToEnd()
        End Using
    End Function

    ''' <summary>Text as gzip-compressed UTF-8 bytes, as placed on the clipboard.</summary>
    Public Shared Function StringToBytes(ByVal text As String) As Byte()
        Using plain As New MemoryStream(System.Text.Encoding.UTF8.GetBytes(text))
            Return CompressStream(plain).ToArray()
        End Using
    End Function

    ''' <summary>The text of bytes made by StringToBytes.</summary>
    Public Shared Function BytesToString(ByVal bytes As Byte()) As String
        Using compressed As New MemoryStream(bytes)
            Return ReadStreamText(UncompressStream(compressed))
        End Using
    End Function

    ''' <summary>A resource embedded in the program, by its full name; Nothing when absent.</summary>
    Public Shared Function GetResourceStream(ByVal resourceName As String) As Stream
        Return GetType(FileIo).Assembly.GetManifestResourceStream(resourceName)
    End Function

    ''' <summary>The bitmap as PNG in Base64 text.</summary>
    Public Shared Function BitmapTo64String(ByVal bitmap As Bitmap) As String
        Using png As New MemoryStream()
            bitmap.Save(png, System.Drawing.Imaging.ImageFormat.Png)
            Return Convert.ToBase64String(png.ToArray())
        End Using
    End Function

    ''' <summary>
    ''' The image held in the text: the path of an image file that exists, or else an image in
    ''' Base64. Throws when the text is neither.
    ''' </summary>
    Public Shared Function LoadBitmap(ByVal image As String) As Bitmap
        Dim bytes As Byte() = If(File.Exists(image), File.ReadAllBytes(image), Convert.FromBase64String(image))
        ' The bitmap is copied so it does not depend on the stream, which is closed here.
        Using imageStream As New MemoryStream(bytes)
            Using loaded As New Bitmap(imageStream)
                Return New Bitmap(loaded)
            End Using
        End Using
    End Function

End Class
End Namespace
