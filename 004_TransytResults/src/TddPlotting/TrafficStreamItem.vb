' Adapts a TrafficStream to the ControlItem shape. Each property is read straight from the stream
' or its Signals group at the time of the call, and nothing is cached. CreateFor builds it for
' TrafficStream model objects.
Imports TRANSYTDataModel.TRANSYTData

Namespace TddPlotting
Class TrafficStreamItem
    Inherits ControlItem

    ''' <summary>
    ''' Set only by the constructor. If it is Nothing, every property throws on first access.
    ''' </summary>
    Private trafficStream As TrafficStream

    Public Overrides ReadOnly Property DataNode As Core.IModelObject
        Get
            Return trafficStream
        End Get
    End Property

    Public Overrides ReadOnly Property ID As String
        Get
            ' The ID is built from the stream itself by the same BuildTrafficStreamId call that
            ' PathSegmentItem applies to a segment's grandparent.
            Return App.TransytHelpers.ArmTrafficStreamId.BuildTrafficStreamId(trafficStream, False)
        End Get
    End Property

    Public Sub New(ByVal xtrafficstreamIn As TrafficStream)
        Me.trafficStream = xtrafficstreamIn
    End Sub

    Public Overrides ReadOnly Property Phase As String
        Get
            Return trafficStream.Signals.Phase.Value
        End Get
    End Property

    Public Overrides ReadOnly Property Phase2 As String
        Get
            ' Returned whatever Phase2Enabled holds, so callers must check that flag separately.
            Return trafficStream.Signals.Phase2.Value
        End Get
    End Property

    Public Overrides ReadOnly Property Phase2Enabled As Boolean
        Get
            Return trafficStream.Signals.Phase2Enabled.Value
        End Get
    End Property

    Public Overrides ReadOnly Property LinkLength As FrameworkModelUnits.UnitDistance
        Get
            ' The same Length field DelayCalculator reads for a traffic stream when it computes
            ' bus and tram stopped times.
            Return trafficStream.Length.Value
        End Get
    End Property

    Public Overrides ReadOnly Property IsSignalControlled As Boolean
        Get
            ' Read from the stream's own flag, not worked out from whether a phase or controller
            ' stream is set.
            Return trafficStream.IsSignalControlled.Value
        End Get
    End Property

    Public Overrides ReadOnly Property ControllerStreamID As String
        Get
            Return trafficStream.Signals.ControllerStream.Value
        End Get
    End Property
End Class
End Namespace
