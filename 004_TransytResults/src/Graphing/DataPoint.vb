' Provides the concrete graph point type, which stores one or two data positions with display
' labels, a validity flag and a colour. It rejects coordinates that are not finite numbers.
Imports Framework.GenericClasses.Geometry
Imports App.Utilities

Namespace Graphing
Public Class DataPoint
    Inherits GraphPoint

    Public Sub New(Vector1 As Vector3D, _
                   displayXin As String, _
                   displayYin As String, _
                   Optional ValidPoint As Boolean = True, _
                   Optional Colour As Colour = Nothing)
        ' Delegates to the full constructor with no second point, so only Point1 is checked.
        MyClass.New(Vector1, Nothing, displayXin, displayYin, ValidPoint, Colour)
    End Sub

    Public Sub New(Vector1 As Vector3D, _
               Vector2 As Vector3D, _
               displayXin As String, _
               displayYin As String, _
               Optional oValidPoint As Boolean = True, _
               Optional oColour As Colour = Nothing)

        _point1 = Vector1
        _point2 = Vector2
        _displayXLabel = displayXin
        _displayYLabel = displayYin
        _isValid = oValidPoint
        _pointColour = oColour
        ' A Nothing point is allowed and skipped. Only x and y must be finite, z is not checked,
        ' and the fields are already assigned when the exception is thrown.
        If (Not _point1 Is Nothing AndAlso (Double.IsNaN(_point1.x) Or Double.IsInfinity(_point1.x) Or Double.IsNaN(_point1.y) Or Double.IsInfinity(_point1.y))) Then
            Throw New ArgumentException("Point 1 is Invalid")
        End If

        If (Not _point2 Is Nothing AndAlso (Double.IsNaN(_point2.x) Or Double.IsInfinity(_point2.x) Or Double.IsNaN(_point2.y) Or Double.IsInfinity(_point2.y))) Then
            Throw New ArgumentException("Point 2 is Invalid")
        End If
    End Sub

End Class
End Namespace
