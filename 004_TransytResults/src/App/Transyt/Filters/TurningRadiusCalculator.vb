Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel.TRANSYTData
Imports TransytResults
Imports Framework.GenericClasses.Geometry

Namespace App.Transyt.Filters

''' <summary>
''' Turning radii taken from the diagram: each source connector's curve gives the turn of its
''' movement, and lanes and give-way data that use the connector's radius take it from their
''' stream's sources.
''' </summary>
Friend Class TurningRadiusCalculator

    ''' <summary>
    ''' A movement that turns through less than this many degrees is driven straight on.
    ''' </summary>
    Private Const StraightAngleDegrees As Double = 30.0

    ''' <summary>
    ''' For each source set to an automatic radius: the angle between the connector's start and end
    ''' directions gives the turn style (straight below 30 degrees, else nearside or offside as the
    ''' driving side makes it) and the radius of the arc that joins the connector's ends. A straight
    ''' movement keeps its radius.
    ''' </summary>
    Public Shared Sub ApplyTurningRadii(ByVal dataFile As DataFileTransyt)
        Dim drivesOnLeft As Boolean = dataFile.TransytData.FileDescription.DrivingSide.Value = DrivingSideSetting.DrivingSide.Left
        For Each arm As Arm In dataFile.TransytData.Network.Arms.Arms
            For Each stream As TrafficStream In arm.TrafficStreams.TrafficStreams
                For Each source As TrafficStreamSourcesSource In stream.Sources.Sources
                    If Not source.AutoTurningRadius.Value Then Continue For
                    Dim turnDegrees As Double
                    Dim radius As Double
                    If Not MeasureTurn(source.Netcon, turnDegrees, radius) Then Continue For
                    If Math.Abs(turnDegrees) < StraightAngleDegrees Then
                        source.TrafficTurnStyle.Value = TrafficTurnStyleType.TurnStyle.Straight
                    Else
                        ' A left turn (anticlockwise) is the nearside turn where traffic drives on
                        ' the left.
                        Dim nearside As Boolean = (turnDegrees > 0) = drivesOnLeft
                        source.TrafficTurnStyle.Value = If(nearside, TrafficTurnStyleType.TurnStyle.Nearside, TrafficTurnStyleType.TurnStyle.Offside)
                        source.TurningRadius.Value = App.Geometry.PolylineGeometry.ToScaledDistance(radius, dataFile.DiagramData)
                    End If
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' Lanes that use the connector turning radius take the mean radius of their stream's turning
    ''' sources, and the share (in percent) of the stream's sources that turn.
    ''' </summary>
    Public Shared Sub SetConnectorTurningRadii(ByVal dataFile As DataFileTransyt)
        For Each arm As Arm In dataFile.TransytData.Network.Arms.Arms
            For Each stream As TrafficStream In arm.TrafficStreams.TrafficStreams
                Dim turning As List(Of TrafficStreamSourcesSource) = TurningSources(stream)
                For Each lane As TrafficStreamLanesLane In stream.Lanes.Lanes
                    If Not lane.UseConnectorTurningRadius.Value Then Continue For
                    If stream.Sources.Sources.Count > 0 Then
                        lane.ProportionThatTurn.Value = CInt(Math.Round(100.0 * turning.Count / stream.Sources.Sources.Count))
                    End If
                    If turning.Count > 0 Then lane.TurningRadius.Value = MeanRadius(turning)
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' Give-way data that uses the connector turning radius takes the mean radius of its stream's
    ''' turning sources.
    ''' </summary>
    Public Shared Sub SetGiveWayRadius(ByVal dataFile As DataFileTransyt)
        For Each arm As Arm In dataFile.TransytData.Network.Arms.Arms
            For Each stream As TrafficStream In arm.TrafficStreams.TrafficStreams
                If Not stream.GiveWayData.UseConnectorTurningRadius.Value Then Continue For
                Dim turning As List(Of TrafficStreamSourcesSource) = TurningSources(stream)
                If turning.Count > 0 Then stream.GiveWayData.RadiusOfTurn.Value = MeanRadius(turning)
            Next
        Next
    End Sub

    Private Shared Function TurningSources(ByVal stream As TrafficStream) As List(Of TrafficStreamSourcesSource)
        Return stream.Sources.Sources.Where(Function(source) source.TrafficTurnStyle.Value <> TrafficTurnStyleType.TurnStyle.Straight).ToList()
    End Function

    Private Shared Function MeanRadius(ByVal sources As List(Of TrafficStreamSourcesSource)) As FrameworkModelUnits.UnitDistance
        Return New FrameworkModelUnits.UnitDistance(sources.Average(Function(source) source.TurningRadius.Value.metre), Cpdm.Units.Phase.Metre)
    End Function

    ''' <summary>
    ''' The signed turn in degrees (anticlockwise positive) from the connector's start direction to
    ''' its end direction, and the radius, in diagram units, of the circular arc through its two
    ''' ends with that turn. False when the connector has no length or direction.
    ''' </summary>
    Private Shared Function MeasureTurn(ByVal netcon As SourceNetcon, ByRef turnDegrees As Double, ByRef radius As Double) As Boolean
        Dim startPoint As Vector3D = netcon.BezierStrPos.Value
        Dim endPoint As Vector3D = netcon.BezierEndPos.Value
        If startPoint Is Nothing OrElse endPoint Is Nothing OrElse netcon.BezierStrProjection.Value Is Nothing OrElse netcon.BezierEndProjection.Value Is Nothing Then Return False
        ' Each projection lies one step along the direction of travel from its end point.
        Dim startDirection As Vector3D = netcon.BezierStrProjection.Value - startPoint
        Dim endDirection As Vector3D = netcon.BezierEndProjection.Value - endPoint
        Dim chord As Double = (endPoint - startPoint).Length()
        If startDirection.Length() = 0 OrElse endDirection.Length() = 0 OrElse chord = 0 Then Return False
        Dim turn As Double = Math.Atan2(startDirection.x * endDirection.y - startDirection.y * endDirection.x, startDirection.x * endDirection.x + startDirection.y * endDirection.y)
        turnDegrees = turn * 180.0 / Math.PI
        If turn = 0 Then Return True
        radius = chord / (2.0 * Math.Sin(Math.Abs(turn) / 2.0))
        Return True
    End Function

End Class
End Namespace
