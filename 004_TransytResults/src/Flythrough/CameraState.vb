' Holds one camera pose, a position and a view direction, together with a count, and converts it
' to and from a comma-separated line of seven numbers in the order count, position x, y, z, then
' look-at x, y, z.
Imports Framework.GenericClasses.Geometry
Imports App.Utilities
Imports App.Serialization

Namespace Flythrough
Friend Class CameraState

    Private lookAtValue As Vector3D
    Private positionValue As Vector3D
    Private countValue As Integer

#Region "Properties"
    Public Property Count As Integer
        Get
            Return countValue
        End Get
        Set(value As Integer)
            countValue = value
        End Set
    End Property

    Public Property LookAt As Vector3D
        Get
            Return lookAtValue
        End Get
        Set(value As Vector3D)
            ' Setters store a new vector built from the value and rounded to five decimals, so the
            ' rounding never touches the caller's vector; for example 1.2345678 is kept as
            ' 1.23457.
            lookAtValue = New Vector3D(value)
            RoundComponents(lookAtValue)
        End Set
    End Property

    Public Property Position As Vector3D
        Get
            Return positionValue
        End Get
        Set(value As Vector3D)
            positionValue = New Vector3D(value)
            RoundComponents(positionValue)
        End Set
    End Property
#End Region

    Private Sub RoundComponents(vector As Vector3D)
        vector.x = Math.Round(vector.x, 5)
        vector.y = Math.Round(vector.y, 5)
        vector.z = Math.Round(vector.z, 5)
    End Sub

    Public Overrides Function ToString() As String
        Return String.Format("{0},{1},{2},{3},{4},{5},{6}", countValue, positionValue.x, positionValue.y, positionValue.z, lookAtValue.x, lookAtValue.y, lookAtValue.z)
    End Function

    ''' <summary>
    ''' Leaves out the count, so its output does not match the layout the CSV constructor reads.
    ''' </summary>
    Public Function ToShortString() As String
        Return String.Format("{0},{1},{2},{3},{4},{5}", positionValue.x, positionValue.y, positionValue.z, lookAtValue.x, lookAtValue.y, lookAtValue.z)
    End Function


    Public Sub New(lookAtIn As Vector3D, positionIn As Vector3D)
        Count = 1
        LookAt = lookAtIn
        Position = positionIn
    End Sub

    ''' <summary>
    ''' Reads the layout written by ToString and needs at least seven items; the vectors are set
    ''' through the fields, so parsed values skip the rounding the setters apply.
    ''' </summary>
    Public Sub New(csvData As String)
        Count = 1
        Dim csvParser As New CommaSeparatedList(csvData, False)
        Count = CInt(Me.ParseValue(csvParser.Items(0)))
        positionValue = New Vector3D(Me.ParseValue(csvParser.Items(1)), Me.ParseValue(csvParser.Items(2)), Me.ParseValue(csvParser.Items(3)))
        lookAtValue = New Vector3D(Me.ParseValue(csvParser.Items(4)), Me.ParseValue(csvParser.Items(5)), Me.ParseValue(csvParser.Items(6)))
    End Sub

    Private Function ParseValue(text As String) As Double
        Return XmlHelpers.UtilXmlIO.ParseDouble(text)
    End Function
End Class
End Namespace
