' Wraps a network element (a traffic stream, a link or a path segment) behind one abstract shape,
' so that plotting and sorting code can read an ID, a length, signal phases and a controller
' stream without knowing the element's type. CreateFor picks the concrete wrapper from the runtime
' type of the model object. Each subclass holds its model object and forwards every abstract
' property to it. MethodOfEffectiveness is the only state kept here: a sort key set from outside
' and read back unchanged.
Imports TRANSYTDataModel.TRANSYTData

Namespace TddPlotting
MustInherit Class ControlItem
    Private _methodOfEffectiveness As Double

    Public MustOverride ReadOnly Property DataNode As Core.IModelObject
    Public MustOverride ReadOnly Property ID As String


    ''' <summary>
    ''' Checks the runtime type in a fixed order: TrafficStream, then Link, then
    ''' PathSegmentsPathSegment. Any other object, or Nothing (TypeOf is False for it), ends in the
    ''' ArgumentException.
    ''' </summary>
    Public Shared Function CreateFor(ByVal xitem As Core.IModelObject) As ControlItem

        If TypeOf xitem Is TRANSYTDataModel.TRANSYTData.TrafficStream Then
            Return New TrafficStreamItem(CType(xitem, TRANSYTDataModel.TRANSYTData.TrafficStream))
        ElseIf TypeOf xitem Is TRANSYTDataModel.TRANSYTData.Link Then
            Return New LinkItem(CType(xitem, TRANSYTDataModel.TRANSYTData.Link))
        ElseIf TypeOf xitem Is TRANSYTDataModel.TRANSYTData.PathSegmentsPathSegment Then
            Return New PathSegmentItem(CType(xitem, TRANSYTDataModel.TRANSYTData.PathSegmentsPathSegment))
        Else
            Throw New ArgumentException("xitem is not a Link or a Traffic Stream and is therefore an invalid input")
        End If

    End Function

    Public MustOverride ReadOnly Property LinkLength As FrameworkModelUnits.UnitDistance


    ''' <summary>
    ''' Default indexed property, so `item(dataFile)` is valid syntax. It takes the length in metres
    ''' and passes it through the data file's distance unit converter, so the number it returns
    ''' depends on that file's unit settings.
    ''' </summary>
    Default Public ReadOnly Property LinkLengthDisplay(ByVal dataFile As Framework.DataFileNS.DataFile) As Double
        Get
            Return dataFile.UnitManager.Distance.ToBaseUnit(LinkLength.metre)
        End Get
    End Property

    ''' <summary>
    ''' This value is the final calculated value in order to sort the list
    ''' It is therefore constant while sorting, but will change when the sort button is pressed
    ''' </summary>
    Public Property MethodOfEffectiveness As Double
        Get
            Return _methodOfEffectiveness
        End Get
        Set(value As Double)
            _methodOfEffectiveness = value
        End Set
    End Property

    Public MustOverride ReadOnly Property IsSignalControlled As Boolean
    Public MustOverride ReadOnly Property ControllerStreamID As String

    Public MustOverride ReadOnly Property Phase As String

    Public MustOverride ReadOnly Property Phase2 As String
    Public MustOverride ReadOnly Property Phase2Enabled As Boolean

End Class
End Namespace
