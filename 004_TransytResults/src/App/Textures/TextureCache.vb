' Keeps bitmaps as OpenGL textures keyed by name, each with a unique number counting up from 1.
' Loading a new key uploads at once, so a GL context must be current. DeleteAllTextures frees only
' the GL names, so RebuildTextures can upload the kept bitmaps again. ReleaseTextures and Dispose
' also drop the entries, and Dispose frees the bitmaps as well.
Imports OpenGL
Imports System.Drawing.Imaging

Namespace App.Textures
Public Class TextureCache
    Private _textures As Dictionary(Of String, Texture) = New Dictionary(Of String, Texture)
    Private _nextId As Integer = 0

    Public Function LoadTexture(ByVal key As String, ByVal bitmap As Bitmap) As IImageItem
        Dim c As Texture
        ' An existing key returns the stored texture, and the bitmap passed in is not used.
        If _textures.ContainsKey(key) Then
            c = _textures(key)
        Else
            _nextId += 1
            c = New Texture(_nextId, bitmap)
            _textures.Add(key, c)
        End If
        Return CType(c, IImageItem)
    End Function

    Public Function FindByUniqueId(ByVal uniqueId As Integer) As IImageItem
        Dim c As Texture
        For Each c In _textures.Values
            ' A linear scan that returns Nothing when no texture has the number.
            If c.UniqueID <> uniqueId Then Continue For
            Return CType(c, IImageItem)
        Next
        Return Nothing
    End Function

    Public Sub RebuildTextures()
        Dim c2 As Texture
        For Each c2 In _textures.Values
            c2.UploadTexture()
        Next
    End Sub

    Public Sub Dispose()
        Dim c2 As Texture
        For Each c2 In _textures.Values
            c2.Dispose()
        Next
        _textures.Clear()
    End Sub

    Public Sub ReleaseTextures()
        DeleteAllTextures()
        _textures.Clear()
    End Sub

    Public Sub DeleteAllTextures()
        Dim c As Texture
        For Each c In _textures.Values
            c.DeleteGlTexture()
        Next
    End Sub

    Shared Function CreateScaled(ByVal source As Bitmap) As ScaledBitmap
        ' Picks the smallest power of two above the longer side, from 2 up to 4096. A 300x150
        ' source gives 512, an exact 256 also gives 512, and anything of 2048 or more gives 4096.
        Dim maxSide As Integer = System.Math.Max(source.Width, source.Height)
        Dim size As Integer = 4096
        If (maxSide < 2048) Then size = 2048
        If (maxSide < 1024) Then size = 1024
        If (maxSide < 512) Then size = 512
        If (maxSide < 256) Then size = 256
        If (maxSide < 128) Then size = 128
        If (maxSide < 64) Then size = 64
        If (maxSide < 32) Then size = 32
        If (maxSide < 16) Then size = 16
        If (maxSide < 8) Then size = 8
        If (maxSide < 4) Then size = 4
        If (maxSide < 2) Then size = 2
        ' Fractions of the longer side, so 300x150 gives 1.0 and 0.5. They record the original
        ' aspect, since the drawing below stretches the image over the whole square.
        Dim widthRatio As Double = CDbl(source.Width) / CDbl(maxSide)
        Dim heightRatio As Double = CDbl(source.Height) / CDbl(maxSide)
        Dim scaled As Bitmap = New Bitmap(size, size, PixelFormat.Format32bppArgb)
        Dim canvas As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(scaled)
        canvas.DrawImage(source, 0, 0, scaled.Width + 1, scaled.Height + 1)
        canvas.Dispose()
        ' The source is disposed here, so callers must not use it afterwards.
        source.Dispose()
        Return New ScaledBitmap(scaled, widthRatio, heightRatio)
    End Function



    Protected Class Texture
        Implements IImageItem
        ''' <summary>
        ''' Two slots are allocated, and only the first holds the GL texture name.
        ''' </summary>
        Private _textureIds As UInteger() = New UInteger(1) {}
        Private _bitmap As Bitmap
        Private _uniqueId As Integer

        Public Sub New(ByVal index As Integer, ByVal image As Bitmap)
            _uniqueId = index
            _bitmap = image
            UploadTexture()
        End Sub


        Public ReadOnly Property Id As UInteger Implements IImageItem.Id
            Get
                Return _textureIds(0)
            End Get
        End Property

        Public ReadOnly Property UniqueID As Integer Implements IImageItem.UniqueID
            Get
                Return _uniqueId
            End Get
        End Property

        Public ReadOnly Property bitmap As Bitmap Implements IImageItem.bitmap
            Get
                Return _bitmap
            End Get
        End Property

        Public Sub Dispose() Implements IImageItem.Dispose
            DeleteGlTexture()
            _bitmap.Dispose()
            _bitmap = Nothing
        End Sub

        ''' <summary>
        ''' Frees the GL name but keeps the bitmap for a later UploadTexture.
        ''' </summary>
        Public Sub DeleteGlTexture()
            OpenGL.GL.GLDeleteTextures(1, _textureIds)
        End Sub

        Public Sub UploadTexture()
            If _bitmap Is Nothing Then
                Throw New Exception("Error, Invalid Bitmap")
            End If
            ' Works on a copy so the flip leaves the stored bitmap unchanged. Rotate180FlipX
            ' amounts to a vertical flip, since GL treats the first row of texture data as the
            ' bottom.
            Dim copy As Bitmap = New Bitmap(_bitmap)
            ' Each upload takes a fresh name, so Id changes after RebuildTextures.
            OpenGL.GL.GLGenTextures(1, _textureIds)
            copy.RotateFlip(RotateFlipType.Rotate180FlipX)
            Dim rect As Rectangle = New Rectangle(0, 0, copy.Width, copy.Height)
            ' 32bpp ARGB sits in memory as B, G, R, A bytes, which is why the upload below states
            ' gl_BGRA_EXT.
            Dim bitmapdata As BitmapData = copy.LockBits(rect, ImageLockMode.ReadOnly, PixelFormat.Format32bppArgb)
            OpenGL.GL.GLBindTexture(OpenGL.GL.gl_TEXTURE_2D, _textureIds(0))
            OpenGL.GLU.GLUBuild2DMipmaps(OpenGL.GL.gl_TEXTURE_2D, OpenGL.GL.gl_RGBA, copy.Width, copy.Height, OpenGL.GL.gl_BGRA_EXT, OpenGL.GL.gl_UNSIGNED_BYTE, bitmapdata.Scan0)
            OpenGL.GL.GLTexParameteri(OpenGL.GL.gl_TEXTURE_2D, OpenGL.GL.gl_TEXTURE_MIN_FILTER, OpenGL.GL.gl_LINEAR)
            OpenGL.GL.GLTexParameteri(OpenGL.GL.gl_TEXTURE_2D, OpenGL.GL.gl_TEXTURE_MAG_FILTER, OpenGL.GL.gl_LINEAR)
            copy.UnlockBits(bitmapdata)
            copy.Dispose()
        End Sub

    End Class
End Class
End Namespace
