' Pairs a bitmap with width and height fractions, which CreateScaled sets relative to the source's
' longer side.
Namespace App.Textures
Public Class ScaledBitmap
    Public ReadOnly Width As Double
    Public ReadOnly Height As Double
    Public ReadOnly Image As System.Drawing.Bitmap

    Sub New(ByVal imageIn As Drawing.Bitmap, ByVal widthIn As Double, ByVal heightIn As Double)
        Image = imageIn
        Width = widthIn
        Height = heightIn
    End Sub


End Class
End Namespace
