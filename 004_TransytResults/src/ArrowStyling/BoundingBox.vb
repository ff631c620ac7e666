' Describes an axis-aligned box by its centre and half-size; the constructor works out the Min and
' Max corners once, as centre minus and plus the half-size.
Imports Framework.GenericClasses.Geometry

Namespace ArrowStyling
    Public Class BoundingBox
        Public ReadOnly Property BoxCenter As Vector3D
        Public ReadOnly Property BoxHalfSize As Vector3D
        Public ReadOnly Property Min As Vector3D
        Public ReadOnly Property Max As Vector3D

        Public Sub New(ByVal boxCenterIn As Vector3D, ByVal boxHalfSizeIn As Vector3D)
            BoxCenter = boxCenterIn
            BoxHalfSize = boxHalfSizeIn
            Min = boxCenterIn - boxHalfSizeIn
            Max = boxCenterIn + boxHalfSizeIn
        End Sub
    End Class
End Namespace
