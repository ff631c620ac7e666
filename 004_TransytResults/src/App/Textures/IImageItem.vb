' Disposable image entry holding a Bitmap with both a numeric Id and a UniqueID.
Namespace App.Textures
    Public Interface IImageItem
        Inherits IDisposable
        ReadOnly Property Id() As UInteger
        ReadOnly Property UniqueID() As Integer
        ReadOnly Property bitmap() As Bitmap
    End Interface

End Namespace
