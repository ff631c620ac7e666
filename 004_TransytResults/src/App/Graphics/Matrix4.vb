' Holds a 4x4 transform as sixteen Single values in column-major order, where element (row r,
' column c) sits at index r + c*4. Vectors are transformed by placing them in the first column of
' an identity matrix, multiplying, and reading that column back, with w set to 1 for points or 0
' for directions. RotateAxis, Scale and Translate return a new product and leave the matrix they
' are called on unchanged. When these calls are chained, each later transform is applied to a
' point before the earlier ones.
Option Explicit On
Imports App.Utilities
Imports Framework.GenericClasses.Geometry
Namespace App.Graphics
Class Matrix4

    ''' <summary>
    ''' Sixteen slots indexed 0 to 15; the code also spells it Float, which Visual Basic treats as
    ''' the same name.
    ''' </summary>
    Dim [float](15) As Single

    Sub New()
        ' this makes it an identity matrix 
        Call SetIdentity()
    End Sub

    ''' <summary>
    ''' Values are stored in argument order, so A to D fill the first column (rows 0 to 3) and M, N,
    ''' O hold the translation; each Double is narrowed to Single.
    ''' </summary>
    Sub New(ByVal A As Double, ByVal B As Double, ByVal C As Double, ByVal D As Double, ByVal E As Double, ByVal F As Double, ByVal G As Double, ByVal H As Double, ByVal I As Double, ByVal J As Double, ByVal K As Double, ByVal L As Double, ByVal M As Double, ByVal N As Double, ByVal O As Double, ByVal P As Double)
        Float(0) = A
        Float(1) = B
        Float(2) = C
        Float(3) = D
        Float(4) = E
        Float(5) = F
        Float(6) = G
        Float(7) = H
        Float(8) = I
        Float(9) = J
        Float(10) = K
        Float(11) = L
        Float(12) = M
        Float(13) = N
        Float(14) = O
        Float(15) = P
    End Sub

    Sub New(ByVal m As Matrix4)

        For i = 0 To 15
            Float(i) = m.Float(i)
        Next i
    End Sub

    ''' <summary>
    ''' Standard product m1 times m2: result (i, j) sums m1(i, k) * m2(k, j); for example index 9,
    ''' row 1 column 2, sums m1.Float(1 + 4k) * m2.Float(k + 8) for k from 0 to 3.
    ''' </summary>
    Public Shared Operator *(ByVal m1 As Matrix4, ByVal m2 As Matrix4) As Matrix4
        Dim C As New Matrix4
        For i = 0 To 3
            For j = 0 To 3

                Dim sum = 0.0F
                For k = 0 To 3
                    sum = sum + ((m1.Float(i + (k * 4)) * m2.Float((k) + (j * 4))))
                Next k
                C.Float(i + (j * 4)) = CSng(sum)
            Next j
        Next i

        Return C
    End Operator

    ''' <summary>
    ''' Treats vec as a point with w = 1, so translation applies; the resulting w is dropped without
    ''' dividing by it.
    ''' </summary>
    Public Shared Operator *(ByVal m1 As Matrix4, ByVal vec As Vector3D) As Vector3D
        Dim tmp As New Matrix4
        tmp.SetIdentity()
        tmp.Float(0) = vec.x
        tmp.Float(1) = vec.y
        tmp.Float(2) = vec.z
        tmp.Float(3) = 1
        ' multiply it - this may not be too fast...
        tmp = m1 * tmp

        Return New Vector3D(tmp.Float(0), tmp.Float(1), tmp.Float(2))
    End Operator

    ''' <summary>
    ''' Despite the operand order this computes the same m1 times column vector as the overload
    ''' above, not a row-vector product.
    ''' </summary>
    Public Shared Operator *(ByVal vec As Vector3D, ByVal m1 As Matrix4) As Vector3D
        Dim tmp As New Matrix4
        tmp.SetIdentity()
        tmp.Float(0) = vec.x
        tmp.Float(1) = vec.y
        tmp.Float(2) = vec.z
        tmp.Float(3) = 1
        ' multiply it - this may not be too fast...
        tmp = m1 * tmp

        Return New Vector3D(tmp.Float(0), tmp.Float(1), tmp.Float(2))
    End Operator

    ''' <summary>
    ''' Sets w = 0 so the translation column contributes nothing and only rotation and scale act; a
    ''' pure translation returns vec unchanged.
    ''' </summary>
    Public Shared Function TransformDirection(ByVal vec As Vector3D, ByVal m1 As Matrix4) As Vector3D
        Dim tmp As New Matrix4
        tmp.SetIdentity()
        tmp.Float(0) = vec.x
        tmp.Float(1) = vec.y
        tmp.Float(2) = vec.z
        tmp.Float(3) = 0
        ' multiply it - this may not be too fast...
        tmp = m1 * tmp

        Return New Vector3D(tmp.Float(0), tmp.Float(1), tmp.Float(2))
    End Function

    Public Sub SetZero()
        [Float](0) = 0
        [Float](4) = 0
        [Float](8) = 0
        [Float](12) = 0

        [Float](1) = 0
        [Float](5) = 0
        [Float](9) = 0
        [Float](13) = 0

        [Float](2) = 0
        [Float](6) = 0
        [Float](10) = 0
        [Float](14) = 0

        [Float](3) = 0
        [Float](7) = 0
        [Float](11) = 0
        [Float](15) = 0


    End Sub

    Public Sub SetIdentity()
        [Float](0) = 1
        [Float](4) = 0
        [Float](8) = 0
        [Float](12) = 0

        [Float](1) = 0
        [Float](5) = 1
        [Float](9) = 0
        [Float](13) = 0

        [Float](2) = 0
        [Float](6) = 0
        [Float](10) = 1
        [Float](14) = 0

        [Float](3) = 0
        [Float](7) = 0
        [Float](11) = 0
        [Float](15) = 1
    End Sub

    ''' <summary>
    ''' Builds the rotation by rad radians about the axis vec from the axis-angle formula after
    ''' normalizing the axis; a zero axis stays zero, leaving only cos(rad) on the first three
    ''' diagonal entries.
    ''' </summary>
    Public Function RotateAxis(ByVal vec As Vector3D, ByVal rad As Double) As Matrix4
        ' normalize the axis vector 

        Dim tmp As New Matrix4
        vec = vec.Normalized()
        Dim i = CSng(vec.x)
        Dim j = CSng(vec.y)
        Dim k = CSng(vec.z)

        tmp.Float(0) = i * i * (1 - System.Math.Cos(rad)) + System.Math.Cos(rad)
        tmp.Float(4) = j * i * (1 - System.Math.Cos(rad)) - k * System.Math.Sin(rad)
        tmp.Float(8) = k * i * (1 - System.Math.Cos(rad)) + j * System.Math.Sin(rad)
        tmp.Float(12) = 0

        tmp.Float(1) = i * j * (1 - System.Math.Cos(rad)) + k * System.Math.Sin(rad)
        tmp.Float(5) = j * j * (1 - System.Math.Cos(rad)) + System.Math.Cos(rad)
        tmp.Float(9) = k * j * (1 - System.Math.Cos(rad)) - i * System.Math.Sin(rad)
        tmp.Float(13) = 0

        tmp.Float(2) = i * k * (1 - System.Math.Cos(rad)) - j * System.Math.Sin(rad)
        tmp.Float(6) = j * k * (1 - System.Math.Cos(rad)) + i * System.Math.Sin(rad)
        tmp.Float(10) = k * k * (1 - System.Math.Cos(rad)) + System.Math.Cos(rad)
        tmp.Float(14) = 0

        tmp.Float(3) = (0)
        tmp.Float(7) = (0)
        tmp.Float(11) = 0
        tmp.Float(15) = 1

        ' Multiplying on the right applies the rotation before this matrix's existing transform.
        Return Me * tmp

    End Function


    Public Function Scale(ByVal vec As Vector3D) As Matrix4
        Dim tmp As New Matrix4
        tmp.Float(0) = vec.x
        tmp.Float(4) = 0
        tmp.Float(8) = 0
        tmp.Float(12) = 0

        tmp.Float(1) = 0
        tmp.Float(5) = vec.y
        tmp.Float(9) = 0
        tmp.Float(13) = 0

        tmp.Float(2) = 0
        tmp.Float(6) = 0
        tmp.Float(10) = vec.z
        tmp.Float(14) = 0

        tmp.Float(3) = 0
        tmp.Float(7) = 0
        tmp.Float(11) = 0
        tmp.Float(15) = 1

        Return Me * tmp
    End Function

    ''' <summary>
    ''' Example: identity.Translate with a Vector3D (2, 3, 4), then applied to the point (1, 1, 1),
    ''' gives (3, 4, 5).
    ''' </summary>
    Public Function Translate(ByVal vec As Vector3D) As Matrix4
        Dim tmp As New Matrix4
        tmp.Float(0) = 1 : tmp.Float(4) = 0 : tmp.Float(8) = 0 : tmp.Float(12) = vec.x
        tmp.Float(1) = 0 : tmp.Float(5) = 1 : tmp.Float(9) = 0 : tmp.Float(13) = vec.y
        tmp.Float(2) = 0 : tmp.Float(6) = 0 : tmp.Float(10) = 1 : tmp.Float(14) = vec.z
        tmp.Float(3) = 0 : tmp.Float(7) = 0 : tmp.Float(11) = 0 : tmp.Float(15) = 1
        Return Me * tmp

    End Function
End Class
End Namespace
