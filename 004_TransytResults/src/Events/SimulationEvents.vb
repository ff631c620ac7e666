' Defines the read-only event records that the simulation runner takes one at a time from the
' results queue and dispatches on. Each record stores its scheduled time twice, as a Duration and
' as plain seconds. It also stores a kind code from one of the StateA to StateG enums and the
' objects its handler acts on, such as a location, lane, stage, signalled item, stream, window or
' vehicle. The ToString overrides give the text the runner puts into its error message when an
' event turns out to lie in the past. Most overrides throw for a kind code they do not list.
Imports Control
Imports Cpdm.Units
Imports LaneSimulationModel
Imports LaneSimulationModel.Vehicles

Namespace Events
''' <summary>
''' Common base for every queued event; fields are public and set only in the constructor, so an
''' event cannot be retimed once queued.
''' </summary>
Public MustInherit Class SimulationEvent
    Public ReadOnly _time As Duration
    Public ReadOnly _timeSeconds As Double

    ''' <summary>
    ''' The seconds value is copied once here so error text and logging can print the time without
    ''' converting the Duration again.
    ''' </summary>
    Sub New(timeIn As Duration)
        _time = timeIn
        _timeSeconds = timeIn.second
    End Sub

End Class
''' <summary>
''' Asks an origin-destination location to generate vehicles; the kind code decides whether this is
''' the first generation or a later one.
''' </summary>
Class LocationEvent
    Inherits SimulationEvent
    Public ReadOnly _type As StateA
    Public ReadOnly _location As OdMatrixLocation

    Public Sub New(timeIn As Duration, typeIn As StateA, locationIn As OdMatrixLocation)
        MyBase.New(timeIn)
        _type = typeIn
        _location = locationIn
    End Sub
End Class
''' <summary>
''' Periodic flow-sampling tick; the runner logs flows and then requeues a copy _interval seconds
''' later with the same interval and stream id.
''' </summary>
Class LoggingEvent
    Inherits SimulationEvent
    Public Sub New(timeIn As Duration, intervalIn As Integer, trafficStreamIDIn As String)
        MyBase.New(timeIn)
        _interval = intervalIn
        _trafficStreamId = trafficStreamIDIn
    End Sub
    Public ReadOnly _interval As Integer
    Public ReadOnly _trafficStreamId As String

    Public Overrides Function ToString() As String
        Return "Logging event"
    End Function

End Class
Class WindowPauseEvent
    Inherits SimulationEvent
    ''' <summary>
    ''' Carries a pause or unpause request for one path on one lane's controlling-flow window.
    ''' </summary>
    Public Sub New(timeIn As Duration, typeIn As StateB, pathIn As OdMatrixPath, laneIn As Layout.Lane)
        MyBase.New(timeIn)
        _type = typeIn
        _path = pathIn
        _lane = laneIn
    End Sub
    Public ReadOnly _type As StateB
    Public ReadOnly _path As OdMatrixPath
    Public ReadOnly _lane As Layout.Lane

    ''' <summary>
    ''' Only the two StateB values listed have text; any other value throws rather than returning a
    ''' blank description.
    ''' </summary>
    Public Overrides Function ToString() As String
        Select Case _type
            Case StateB.unpause
                Return "Window pausing: Unpausing path " + _path.ToString + " on lane " + _lane.ToString
            Case StateB.pause
                Return "Window pausing: Pausing path " + _path.ToString + " on lane " + _lane.ToString
            Case Else
                Throw New Exception("Unknown Event")
        End Select
    End Function
End Class
''' <summary>
''' Carries a signal-stage lifecycle step; for startCycle the stage is the one whose controller
''' schedules the cycle.
''' </summary>
Class JunctionStageEvent
    Inherits SimulationEvent
    Public Sub New(timeIn As Duration, typeIn As StateC, stageIn As SignalStage)
        MyBase.New(timeIn)
        _type = typeIn
        _stage = stageIn
    End Sub
    Public ReadOnly _type As StateC
    Public ReadOnly _stage As SignalStage

    ''' <summary>
    ''' The startCycle and noteStartOfMethodOfControlStage texts do not include the stage, so
    ''' messages for them cannot tell controllers apart.
    ''' </summary>
    Public Overrides Function ToString() As String
        Select Case _type
            Case StateC.stageStarts
                Return "Signals junction: Stage Starts: " & _stage.ToString
            Case StateC.stageEnds
                Return "Signals junction: Stage Ends: " & _stage.ToString
            Case StateC.startCycle
                Return "Signals junction: Start cycle "
            Case StateC.noteStartOfMethodOfControlStage
                Return "Signals junction: NoteStartOfMethodOfControlStage"
            Case Else
                Throw New Exception("Unknown Event")
        End Select
    End Function

End Class

''' <summary>
''' Marks the start or end of actual or effective green on an item with signals; the parameter named
''' laneIn is stored as that item.
''' </summary>
Class SignalEvent
    Inherits SimulationEvent
    Public Sub New(timeIn As Duration, typeIn As StateD, laneIn As Layout.ItemWithSignals)
        MyBase.New(timeIn)
        _type = typeIn
        _itemWithSignals = laneIn
    End Sub
    Public ReadOnly _type As StateD
    Public ReadOnly _itemWithSignals As Layout.ItemWithSignals

    Public Overrides Function ToString() As String
        Select Case _type
            Case StateD.actualGreenBegins
                Return "Signals: ActualGreenBegins: " & _itemWithSignals.ToString
            Case StateD.effectiveGreenBegins
                Return "Signals: EffectiveGreenBegins: " & _itemWithSignals.ToString
            Case StateD.actualGreenEnds
                Return "Signals: ActualGreenEnds: " & _itemWithSignals.ToString
            Case StateD.effectiveGreenEnds
                Return "Signals: EffectiveGreenEnds: " & _itemWithSignals.ToString
            Case Else
                Throw New Exception("Unknown Event")
        End Select
    End Function
End Class

''' <summary>
''' Vehicle-level arrival, departure or departure-opportunity event on a lane.
''' </summary>
Class VehicleEvent
    Inherits SimulationEvent
    Public Sub New(timeIn As Duration, typeIn As StateE, laneIn As Layout.Lane, vehicleIn As Vehicle)
        MyBase.New(timeIn)
        _type = typeIn
        _lane = laneIn
        _vehicle = vehicleIn
    End Sub
    Public ReadOnly _type As StateE
    Public ReadOnly _lane As Layout.Lane
    Public ReadOnly _vehicle As Vehicle

    ''' <summary>
    ''' The format strings use argument {1} before {0}, so the vehicle text comes first and the lane
    ''' second. The signalsGoGreen text uses only the lane.
    ''' </summary>
    Public Overrides Function ToString() As String
        Select Case _type
            Case StateE.arrive
                Return String.Format("{1}; Vehicle Arrives; {0}", _lane.ToString, _vehicle.ToString)
            Case StateE.signalsGoGreen
                Return String.Format(";Potential for Vehicle to Depart; {0}", _lane.ToString)
            Case StateE.depart
                Return String.Format("{1}; Vehicle Departs; {0}", _lane.ToString, _vehicle.ToString)
            Case Else
                Throw New Exception("Unknown Event")
        End Select
    End Function
End Class

''' <summary>
''' Drives the time-segment chain, the animation snapshots and the end of the time period; it has no
''' payload beyond its kind.
''' </summary>
Class TimeSegmentEvent
    Inherits SimulationEvent
    Public Sub New(timeIn As Duration, typeIn As StateF)
        MyBase.New(timeIn)
        _type = typeIn
    End Sub
    Public ReadOnly _type As StateF

    ''' <summary>
    ''' timePeriodEnds prints as "Time Period End"; any value not listed throws.
    ''' </summary>
    Public Overrides Function ToString() As String
        Select Case _type
            Case StateF.animationResults
                Return "Animation Results"
            Case StateF.timeSegmentStart
                Return "Time Segment Start"
            Case StateF.timeSegmentEnd
                Return "Time Segment End"
            Case StateF.timeSegmentMidpoint
                Return "Time Segment Midpoint"
            Case StateF.timePeriodEnds
                Return "Time Period End"
            Case Else
                Throw New Exception("Unknown Event")
        End Select
    End Function

End Class

''' <summary>
''' This class has no ToString override, so any message it appears in shows the inherited default
''' text.
''' </summary>
Class StreamVehicleEvent
    Inherits SimulationEvent
    Public Sub New(timeIn As Duration, typeIn As StateG, trafficStreamIn As Layout.TrafficStream, vehicleIn As Vehicle)
        MyBase.New(timeIn)
        _type = typeIn
        _trafficStream = trafficStreamIn
        _vehicle = vehicleIn
    End Sub
    Public ReadOnly _type As StateG
    Public ReadOnly _trafficStream As Layout.TrafficStream
    Public ReadOnly _vehicle As Vehicle

End Class
Public Class RemoveFromWindowEvent
    Inherits SimulationEvent

    ''' <summary>
    ''' The base time is when the removal is processed; the separate generation time is kept
    ''' alongside so the window's ApplyQueue can use both.
    ''' </summary>
    Public Sub New(timeOfGenerationIn As Duration, timeIn As Duration, windowIn As IFlowSource, vehicleIn As VehicleRequest)
        MyBase.New(timeIn)
        _window = windowIn
        _vehicle = vehicleIn
        _timeOfGeneration = timeOfGenerationIn
    End Sub
    Public ReadOnly _window As IFlowSource
    Public ReadOnly _vehicle As VehicleRequest
    Public ReadOnly _timeOfGeneration As Duration

    Public Overrides Function ToString() As String
        Return String.Format("{1};Remove From Window; {0}", _window.ToString, _vehicle.ToString)
    End Function
End Class
End Namespace
