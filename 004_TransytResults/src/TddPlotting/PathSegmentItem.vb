' Adapts a path segment to the ControlItem shape. Phases, controller stream, length and signal
' control are read straight from the segment, but the ID comes from the object two levels above
' it. No values are cached.
Imports TRANSYTDataModel.TRANSYTData

Namespace TddPlotting
Class PathSegmentItem
    Inherits ControlItem

    ''' <summary>
    ''' Set only by the constructor. If it is Nothing, every property throws on first access.
    ''' </summary>
    Private pathSegmentsPathSegment As PathSegmentsPathSegment

    Public Overrides ReadOnly Property DataNode As Core.IModelObject
        Get
            Return pathSegmentsPathSegment
        End Get
    End Property

    Public Overrides ReadOnly Property ID As String
        Get
            ' Passes the segment's grandparent (Parent.Parent) to the same ID builder
            ' TrafficStreamItem uses, rather than the segment itself. Changing the parent chain
            ' changes which object the ID is built from.
            Return App.TransytHelpers.ArmTrafficStreamId.BuildTrafficStreamId(pathSegmentsPathSegment.Parent.Parent, False)
        End Get
    End Property

    Public Sub New(ByVal xpathSegmentIn As PathSegmentsPathSegment)
        Me.pathSegmentsPathSegment = xpathSegmentIn
    End Sub

    Public Overrides ReadOnly Property Phase As String
        Get
            Return pathSegmentsPathSegment.Signals.Phase.Value
        End Get
    End Property

    ''' <summary>
    ''' Returned whatever Phase2Enabled holds.
    ''' </summary>
    Public Overrides ReadOnly Property Phase2 As String
        Get
            Return pathSegmentsPathSegment.Signals.Phase2.Value
        End Get
    End Property

    Public Overrides ReadOnly Property Phase2Enabled As Boolean
        Get
            Return pathSegmentsPathSegment.Signals.Phase2Enabled.Value
        End Get
    End Property

    Public Overrides ReadOnly Property LinkLength As FrameworkModelUnits.UnitDistance
        Get
            Return pathSegmentsPathSegment.Length.Value
        End Get
    End Property

    Public Overrides ReadOnly Property IsSignalControlled As Boolean
        Get
            Return pathSegmentsPathSegment.IsSignalControlled.Value
        End Get
    End Property

    Public Overrides ReadOnly Property ControllerStreamID As String
        Get
            Return pathSegmentsPathSegment.Signals.ControllerStream.Value
        End Get
    End Property

End Class
End Namespace
