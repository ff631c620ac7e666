' Stand-in for the microsimulator's COM object model (see Vissim.vb): the network objects and
' collections the TRANSYT link reaches late bound. Each object answers AttValue(name) from its
' attributes, names compared without case and spaces.

''' <summary>
''' A network object with named attributes; an unknown attribute raises an error, as the
''' simulator does.
''' </summary>
Public Class NetObject

    Private ReadOnly _attributes As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

    Private Shared Function Key(attribute As String) As String
        Return attribute.Replace(" ", "")
    End Function

    Public Property AttValue(attribute As String) As Object
        Get
            Dim value As Object = Nothing
            If Not _attributes.TryGetValue(Key(attribute), value) Then
                Throw New ArgumentException(String.Format("Unknown attribute {0} of {1}.", attribute, Me.GetType().Name))
            End If
            Return value
        End Get
        Set(value As Object)
            _attributes(Key(attribute)) = value
        End Set
    End Property

    ''' <summary>
    ''' Takes every attribute of the network file element, numbers as Double and the rest as text.
    ''' </summary>
    Friend Sub ReadAttributes(element As Xml.XmlElement)
        For Each attribute As Xml.XmlAttribute In element.Attributes
            Dim value As Double
            If Double.TryParse(attribute.Value, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, value) Then
                AttValue(attribute.Name) = value
            Else
                AttValue(attribute.Name) = attribute.Value
            End If
        Next
    End Sub

    Friend Function Number(attribute As String) As Double
        Return Convert.ToDouble(AttValue(attribute), Globalization.CultureInfo.InvariantCulture)
    End Function

End Class

''' <summary>
''' A collection of network objects, enumerable and keyed by their No.
''' </summary>
Public Class NetCollection
    Implements IEnumerable

    Friend ReadOnly Items As New List(Of NetObject)

    Public Function GetAll() As Object()
        Return Items.ToArray()
    End Function

    Public Function ItemByKey(key As Object) As Object
        Return Items.First(Function(item) CInt(item.AttValue("No")) = CInt(key))
    End Function

    ''' <summary>
    ''' Positioned on the first object.
    ''' </summary>
    Public ReadOnly Property Iterator As NetIterator
        Get
            Return New NetIterator(Items.First())
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return Items.GetEnumerator()
    End Function

End Class

Public Class NetIterator

    Friend Sub New(itemIn As NetObject)
        Item = itemIn
    End Sub

    Public ReadOnly Property Item As NetObject

End Class

Public Class Link
    Inherits NetObject

    Public ReadOnly Property Lanes As New NetCollection
    Public ReadOnly Property Points3D As New NetCollection

    ''' <summary>
    ''' Length of the polyline in m.
    ''' </summary>
    Friend Function Length() As Double
        Dim total As Double = 0
        For index As Integer = 1 To Points3D.Items.Count - 1
            Dim first As NetObject = Points3D.Items(index - 1)
            Dim second As NetObject = Points3D.Items(index)
            total += Math.Sqrt((second.Number("X") - first.Number("X")) ^ 2 + (second.Number("Y") - first.Number("Y")) ^ 2)
        Next
        Return total
    End Function

End Class

Public Class Lane
    Inherits NetObject

    Public Property Link As Link

End Class

Public Class SignalControllerObject
    Inherits NetObject

    Public ReadOnly Property SGs As New NetCollection

End Class

Public Class SignalGroupObject
    Inherits NetObject

    Public Property SC As SignalControllerObject

End Class

Public Class SignalHead
    Inherits NetObject

    Public Property SG As SignalGroupObject
    Public Property Lane As Lane

End Class

Public Class NetworkWindows
    Public ReadOnly Property CurrentNetworkWindow As New NetObject
End Class

Public Class Net

    Public ReadOnly Property Links As New NetCollection
    Public ReadOnly Property SignalControllers As New NetCollection
    Public ReadOnly Property SignalHeads As New NetCollection
    Public ReadOnly Property DelayMeasurements As New NetCollection
    Public ReadOnly Property QueueCounters As New NetCollection
    Public ReadOnly Property VehicleTravelTimeMeasurements As New NetCollection
    Public ReadOnly Property DynamicAssignment As New NetObject

End Class
