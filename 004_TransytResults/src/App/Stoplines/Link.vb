' Holds each stopline's simulated flows for every timestep of a cycle and turns them into results.
' StoplineBase keeps an array of StoplineFlowBase states and points _currentState at the clock's
' timestep. CtmStoplineState fills that array with TimestepState objects, each owning a row of
' CellResults cells whose traffic packets are carried forward from step to step. UpdateFlows sets
' the first cell's demand, ComputeCellFlows turns each cell's demands into queue and occupancy,
' and BuildResults condenses every step into CtmResults. CanGiveWay reads the flows and
' occupancies of conflicting stoplines, while UpdateUpstreamFlows and UpdateDownstreamFlows report
' flow changes back to the Approach.
Imports App.CellTransmission
Imports App.NetworkSimulation
Imports App.Stopline.Timesteps
Imports App.Stoplines
Imports App.Traffic.Flow
Imports Cpdm.Sources
Imports Cpdm.Stoplines
Imports Cpdm.Timing
Imports Cpdm.Units
Imports DelayMetrics
Imports FeatureToggles
Imports GivewayCtm
Imports LaneOccupancy
Imports MeasureModel

Namespace App.Stoplines

    ''' <summary>
    ''' Base for one stopline's simulation state. It keeps one StoplineFlowBase per timestep in
    ''' _stoplineStates, indexed 0 to TimeSteps - 1. Once BeginTimestep has run, _currentState points at
    ''' the entry for the clock's current timestep.
    ''' </summary>
    Public MustInherit Class StoplineBase
        Implements IStoplineSet

        ''' <summary>
        ''' Returns the same object as Stopline, typed as Approach so that its links, Clock and
        ''' current flow can be reached, as CanGiveWay does.
        ''' </summary>
        Public ReadOnly Property StoplineVbmixed As Approach
            Get
                Return Me._stopline
            End Get
        End Property
        Public ReadOnly Property GivewayData As ConflictCollection
            Get
                Return Me._givewayData
            End Get
        End Property
        ''' <summary>
        ''' The NetworkModel input record passed to the constructor, not the Approach held in
        ''' _stopline.
        ''' </summary>
        Public ReadOnly Property InputData As NetworkModel.Approach Implements IStoplineSet.InputData
            Get
                Return Me._inputData
            End Get
        End Property
        ''' <summary>
        ''' Both source properties return the live lists, so anything added through them is seen
        ''' here. Both return Nothing after Dispose.
        ''' </summary>
        Public ReadOnly Property DownstreamSources As ICollection(Of LinkSourceBase)
            Get
                Return Me._downstreamSources
            End Get
        End Property
        Public ReadOnly Property UpstreamSources As ICollection(Of LinkSourceBase)
            Get
                Return Me._upstreamSources
            End Get
        End Property
        Public ReadOnly Property Stopline As IStopline Implements IStoplineSet.Stopline
            Get
                Return Me._stopline
            End Get
        End Property
        Public ReadOnly Property Results As IStoplineResults Implements IStoplineSet.Results
            Get
                Return Me._results
            End Get
        End Property


        Protected _inputData As NetworkModel.Approach
        Protected _network As NetworkSimulator
        Protected _stopline As Approach
        Protected _results As IStoplineResults

        Protected _upstreamSources As List(Of LinkSourceBase)
        Protected _downstreamSources As List(Of LinkSourceBase)

        Private _givewayData As ConflictCollection

        ''' <summary>
        ''' Indexed by timestep and allocated by the subclass constructor. In CtmStoplineState each
        ''' entry is the same object as the matching _cellStates entry.
        ''' </summary>
        Public _stoplineStates() As StoplineFlowBase
        ''' <summary>
        ''' Set by BeginTimestep. GetConflictOutFlow reads it on other stoplines' links, so those
        ''' links must have begun the step too.
        ''' </summary>
        Public _currentState As StoplineFlowBase

        Public _accumulatedDemand As Double


        ''' <summary>
        ''' Does not allocate _stoplineStates. A subclass constructor has to do that before
        ''' BeginTimestep or ResetAllStates runs. _results stays Nothing until BuildResults.
        ''' </summary>
        Public Sub New(ByVal networkIn As NetworkSimulator, ByVal inputDataIn As NetworkModel.Approach, ByVal stoplineIn As Approach)
            Me._inputData = inputDataIn
            Me._network = networkIn
            Me._stopline = stoplineIn
            Me._results = Nothing
            Me._upstreamSources = New List(Of LinkSourceBase)
            Me._downstreamSources = New List(Of LinkSourceBase)
            Me._accumulatedDemand = 0.0#
        End Sub

        Public Overridable Sub PrepareTimestep()
        End Sub

        ''' <summary>
        ''' Drops the per-timestep arrays. After this, BeginTimestep, ResetAllStates and the flow
        ''' updates have nothing to index and throw.
        ''' </summary>
        Public Overridable Sub Run() Implements IStoplineSet.Run
            Me._stoplineStates = Nothing
            Me._currentState = Nothing
        End Sub

        ''' <summary>
        ''' Disposes the results and every upstream source, then clears all references. Downstream
        ''' sources are dereferenced but not disposed here.
        ''' </summary>
        Public Overridable Overloads Sub Dispose() Implements IStoplineSet.Dispose
            If (Me._results IsNot Nothing) Then
                Me._results.Dispose()
            End If
            If (Me._upstreamSources IsNot Nothing) Then
                For Each source As LinkSourceBase In Me._upstreamSources
                    source.Dispose()
                Next
            End If
            Me._inputData = Nothing
            Me._network = Nothing
            Me._stopline = Nothing
            Me._results = Nothing
            Me._upstreamSources = Nothing
            Me._downstreamSources = Nothing
            Me._givewayData = Nothing
        End Sub

        Public Overridable Sub Initialize()
        End Sub

        ''' <summary>
        ''' Clock.CurrentTimestep must lie in 0 to TimeSteps - 1, the bounds of _stoplineStates.
        ''' Subclasses call this first so that _currentState is set before their own state pointers.
        ''' </summary>
        Public Overridable Sub BeginTimestep()
            Me._currentState = Me._stoplineStates(Me._stopline.Clock.CurrentTimestep)
        End Sub


        Public Sub SetGiveway(ByVal givewayData As ConflictCollection)
            Me._givewayData = givewayData
        End Sub


        ''' <summary>
        ''' Zeroes every timestep's flows, including the previous values kept by SavePrevious.
        ''' Assumes _stoplineStates holds TimeSteps entries, as the subclass constructor allocates.
        ''' </summary>
        Public Sub ResetAllStates()
            Dim lastTimestep As Integer = (Me._network.InputData.TimeSteps - 1)
            Dim timestep As Integer = 0
            Do While (timestep <= lastTimestep)
                Me._stoplineStates(timestep).ResetState()
                timestep += 1
            Loop
        End Sub

        Public MustOverride Function GetQueue() As Double

        Public MustOverride Sub UpdateFlows(ByVal queueFlow As Double, ByVal passingFlow As Double)

        ''' <summary>
        ''' Decides whether this give-way movement may go in this step. SetGiveway must have been
        ''' called first. It returns True when there are no conflicts, or when no conflicting
        ''' stopline has the _isEnabled flag set. Otherwise it returns True only if at least one
        ''' conflict has Offsets.UpstreamSignalsVisible and every such conflict passes all three checks below.
        ''' Conflicts without Offsets.UpstreamSignalsVisible are ignored in that second stage.
        ''' </summary>
        Public Function CanGiveWay() As Boolean
            ' Stage one: if no conflicting approach has its current input enabled, the movement
            ' may go with no further checks. An empty conflict list also ends here with True.
            Dim noActiveConflicts As Boolean = True
            For Each conflict As GivewayConflict In Me.GivewayData.Conflicts
                If conflict.GivewayLink.StoplineVbmixed.CurrentFlow.Input._isEnabled Then
                    noActiveConflicts = False
                End If
            Next
            If noActiveConflicts Then
                Return True
            End If
            ' Stage two runs only when something conflicting is enabled. Example: one conflict
            ' with UpstreamSignalsVisible, no enabled upstream sources, out flow 0 and occupancy
            ' 0.5 gives True. The same conflict without UpstreamSignalsVisible gives False.
            Dim anyOffset As Boolean = False
            For Each conflict As GivewayConflict In Me.GivewayData.Conflicts
                If conflict.Offsets.UpstreamSignalsVisible Then
                    anyOffset = True
                End If
            Next
            If anyOffset Then
                Dim upstreamsInactive As Boolean = True
                Dim conflictsClear As Boolean = True
                For Each conflict As GivewayConflict In Me.GivewayData.Conflicts
                    If conflict.Offsets.UpstreamSignalsVisible Then
                        For Each source As LinkSourceBase In conflict.GivewayLink.UpstreamSources
                            If source.UpstreamLink.StoplineVbmixed.CurrentFlow.Input._isEnabled Then
                                upstreamsInactive = False
                            End If
                        Next
                        ' The comparisons are strict, so an out flow equal to this threshold, or
                        ' an occupancy of exactly 1.0, still counts as clear.
                        If (Me.GetConflictOutFlow(conflict) > 0.0002777777777777778) Then
                            conflictsClear = False
                        End If
                        Dim conflictOccupancy As Occupancy = Me.GetConflictOccupancy(conflict)
                        If (conflictOccupancy.value > 1.0#) Then
                            conflictsClear = False
                        End If
                    End If
                Next
                ' Both flags gather over every visible conflict, so one blocked conflict fails the
                ' whole test.
                If (upstreamsInactive And conflictsClear) Then
                    Return True
                End If
            End If
            Return False
        End Function

        ''' <summary>
        ''' Sums occupancy over the conflicting stopline's cells. The branches read different
        ''' timesteps. The flagged branch uses each link's current state. The unflagged CTM branch
        ''' uses the link's PreviousState. The non-CTM branch uses the previous step's AccumulatedQueue.
        ''' </summary>
        Private Function GetConflictOccupancy(ByVal conflict As GivewayConflict) As Occupancy
            Dim total As Double = 0.0#
            Dim conflictStopline As Approach = conflict.GivewayLink.StoplineVbmixed
            If (conflictStopline.InputData._modelType = NetworkModel.SideKind.Mixed) Then
                If FeatureFlags.EnableFeature1 Then
                    ' Occupancy from every link of the stopline is added into one total.
                    For Each link As StoplineBase In conflictStopline.links
                        ' Every link of a Mixed stopline must be a CtmStoplineState, or this
                        ' cast throws.
                        Dim cellState As CtmStoplineState = CType(link, CtmStoplineState)
                        ' The travel distance is built only from the conflicting stopline's data,
                        ' so it is the same for every link.
                        Dim travelDistance As Double = ((conflictStopline.InputData.AverageCruiseSpeed.mps * Me._network.InputData.TimestepLength.second) * CType(conflictStopline, GivewayCtmLink).InputData.CtmParameters._travelSegments)
                        ' The weight scales each cell's occupancy by link length over the distance
                        ' covered in CtmParameters._travelSegments steps, per second of step. Example: 10
                        ' m/s, a 2 s step and 5 cells give 100 m. A 100 m link then weights each
                        ' cell by 100 / 100 / 2 = 0.5.
                        Dim weight As Double = ((conflictStopline.InputData._length.metre / travelDistance) / Me._network.InputData.TimestepLength.second)
                        Dim lastCell As Integer = (CType(conflictStopline, GivewayCtmLink).InputData.CtmParameters._travelSegments - 1)
                        Dim cell As Integer = 0
                        Do While (cell <= lastCell)
                            total = (total + (cellState._currentState2._cells(cell).ResultOccupancy * weight))
                            cell += 1
                        Loop
                    Next
                Else
                    ' Summed without weighting from the GivewayCtmLink's own PreviousState nodes.
                    ' The cast throws if a Mixed stopline is not a GivewayCtmLink.
                    Dim ctmLink As GivewayCtmLink = CType(conflictStopline, GivewayCtmLink)
                    Dim lastCell As Integer = (ctmLink.InputData.CtmParameters._travelSegments - 1)
                    Dim cell As Integer = 0
                    Do While (cell <= lastCell)
                        total += ctmLink.PreviousState.Nodes(cell).ResultOccupancy
                        cell += 1
                    Loop
                End If
            Else
                ' A non-Mixed stopline must be a GivewayLinkModel. Its previous step's
                ' AccumulatedQueue is used directly as the occupancy total.
                Dim previousOccupancy As Double = CType(conflictStopline, GivewayLinkModel).PreviousStep.AccumulatedQueue
                total += previousOccupancy
            End If
            Return New Occupancy(total)
        End Function

        ''' <summary>
        ''' Sums the current-step out flow of each link on the conflicting stopline. For a
        ''' CtmStoplineState link that is its last cell's ResultOutFlow. Each link must already have
        ''' run BeginTimestep this step.
        ''' </summary>
        Private Function GetConflictOutFlow(ByVal conflict As GivewayConflict) As Double
            Dim total As Double = 0.0#
            For Each link As StoplineBase In conflict.GivewayLink.StoplineVbmixed.links
                Dim somekindofunifiedresultoutflow As Double = link._currentState.getSomeKindOfUnifiedResultOutFlow
                total += somekindofunifiedresultoutflow
            Next
            Return total
        End Function


        ''' <summary>
        ''' Reports to the stopline how far this timestep's out flow has moved since SavePrevious
        ''' last ran on that entry, and only when the stopline has upstreams. The error is the
        ''' squared change over the mean of the new and old flow. Example, in .hour values: out 5
        ''' and previous 3 give a change of 2, a mean of 4 and an error of 4 / 4 = 1.
        ''' </summary>
        Public Sub UpdateUpstreamFlows(ByVal timestep As Integer)
            Dim pcu As New FrameworkModelUnits.Flow.UnitFlowPCU((Me._stoplineStates(timestep)._outFlow - Me._stoplineStates(timestep)._previousOutFlow), Kind.Seconds)
            ' Subtracting from Zero keeps the change non-negative. errorSq squares it anyway, but
            ' the magnitude is also passed on to AddSupply.
            If (pcu.second < 0.0#) Then
                pcu = FrameworkModelUnits.Flow.UnitFlowPCU.Subtract(FrameworkModelUnits.Flow.UnitFlowPCU.Zero, pcu)
            End If
            If Me._stopline.InputData.HasUpstreams Then
                Dim denominator As Double = (New FrameworkModelUnits.Flow.UnitFlowPCU((Me._stoplineStates(timestep)._outFlow + Me._stoplineStates(timestep)._previousOutFlow), Kind.Seconds)).hour
                Dim errorSq As Double = ((pcu.hour * pcu.hour) / (denominator / 2.0#))
                ' Double division by zero gives NaN or infinity instead of throwing, so the check
                ' after the division is enough to report 0 when both flows are 0.
                If (denominator = 0.0#) Then
                    errorSq = 0.0#
                End If
                Me._stopline.AddSupply(errorSq, (New FrameworkModelUnits.Flow.UnitFlowPCU(Me._stoplineStates(timestep)._outFlow, Kind.Seconds)).hour, pcu.hour)
            End If
        End Sub

        ''' <summary>
        ''' Applies the same measure to the in flows and reports through AddDemand with the previous
        ''' in flow. Unlike UpdateUpstreamFlows it has no HasUpstreams or HasDownstreams guard.
        ''' </summary>
        Public Sub UpdateDownstreamFlows(ByVal timestep As Integer)
            Dim pcu As New FrameworkModelUnits.Flow.UnitFlowPCU((Me._stoplineStates(timestep)._previousInFlow - Me._stoplineStates(timestep)._inFlow), Kind.Seconds)
            If (pcu.second < 0.0#) Then
                pcu = FrameworkModelUnits.Flow.UnitFlowPCU.Subtract(FrameworkModelUnits.Flow.UnitFlowPCU.Zero, pcu)
            End If
            Dim denominator As Double = (New FrameworkModelUnits.Flow.UnitFlowPCU((Me._stoplineStates(timestep)._previousInFlow + Me._stoplineStates(timestep)._inFlow), Kind.Seconds)).hour
            Dim errorSq As Double = ((pcu.hour * pcu.hour) / (denominator / 2.0#))
            If (denominator = 0.0#) Then
                errorSq = 0.0#
            End If
            Me._stopline.AddDemand(errorSq, (New FrameworkModelUnits.Flow.UnitFlowPCU(Me._stoplineStates(timestep)._previousInFlow, Kind.Seconds)).hour, pcu.hour)
        End Sub

        Public MustOverride Sub BuildResults(ByVal finalRun As Boolean)

    End Class


    ''' <summary>
    ''' One timestep's flows for a stopline. SavePrevious copies the current flows aside, so
    ''' UpdateUpstreamFlows and UpdateDownstreamFlows can compare them with the next recomputation
    ''' on the same entry.
    ''' </summary>
    Public MustInherit Class StoplineFlowBase

        Public _inFlow As Double
        Public _previousInFlow As Double
        Public _outFlow As Double
        Public _previousOutFlow As Double

        Protected Sub New()
            Me._inFlow = 0.0#
            Me._previousInFlow = 0.0#
            Me._outFlow = 0.0#
            Me._previousOutFlow = 0.0#
            Me._potentialOutFlow = 0.0#
        End Sub


        Private _potentialOutFlow As Double
        Public ReadOnly Property PotentialOutFlow As Double
            Get
                Return Me._potentialOutFlow
            End Get
        End Property

        Public Sub SetPotentialOutFlow(ByVal value As Double)
            Me._potentialOutFlow = value
        End Sub

        Public Sub SetOutFlow(ByVal value As Double)
            Me._outFlow = value
        End Sub

        Public Sub SetInFlow(ByVal value As Double)
            Me._inFlow = value
        End Sub

        Public Overridable Sub ResetState()
            Me._previousOutFlow = 0.0#
            Me._previousInFlow = 0.0#
            Me._outFlow = 0.0#
            Me._inFlow = 0.0#
            Me._potentialOutFlow = 0.0#
        End Sub

        ''' <summary>
        ''' Does nothing here. CtmStoplineState.Dispose calls it on each state.
        ''' </summary>
        Public Sub Release()
        End Sub

        Public Sub SavePrevious()
            Me._previousOutFlow = Me._outFlow
            Me._previousInFlow = Me._inFlow
        End Sub

        Public MustOverride ReadOnly Property getSomeKindOfUnifiedResultOutFlow As Double

    End Class

End Namespace

Namespace App.CellTransmission

    ''' <summary>
    ''' A stopline modelled as a row of cells. Its cell methods read _previousState and
    ''' _currentState2, so BeginTimestep must run first in each step, and Initialize must run before
    ''' any of them because it creates the cells.
    ''' </summary>
    Public Class CtmStoplineState
        Inherits StoplineBase

        ''' <summary>
        ''' Throws InvalidCastException if the stopline given to the constructor is not a
        ''' GivewayCtmLink.
        ''' </summary>
        Public ReadOnly Property StoplineCtm As GivewayCtmLink
            Get
                Return CType(Me._stopline, GivewayCtmLink)
            End Get
        End Property

        Public Sub New(ByVal networkIn As NetworkSimulator, ByVal inputDataIn As NetworkModel.Approach, ByVal stoplineIn As Approach)
            MyBase.New(networkIn, inputDataIn, stoplineIn)
            ' Both arrays get TimeSteps entries, with upper bound TimeSteps - 1. Each slot holds
            ' one shared TimestepState, so base-class methods and cell methods see the same
            ' object.
            Me._cellStates = New TimestepState(Me._network.InputData.TimeSteps - 1) {}
            Me._stoplineStates = New StoplineFlowBase(Me._network.InputData.TimeSteps - 1) {}
            Dim lastTimestep As Integer = (Me._network.InputData.TimeSteps - 1)
            Dim timestep As Integer = 0
            Do While (timestep <= lastTimestep)
                Me._cellStates(timestep) = New TimestepState
                Me._stoplineStates(timestep) = Me._cellStates(timestep)
                timestep += 1
            Loop
        End Sub

        ''' <summary>
        ''' Also clears the cell-state pointers. After this the cell methods have no state to read
        ''' and throw.
        ''' </summary>
        Public Overrides Sub Run()
            MyBase.Run()
            Me._cellStates = Nothing
            Me._previousState = Nothing
            Me._currentState2 = Nothing
        End Sub

        ''' <summary>
        ''' The base Dispose runs first. The per-state Release calls do nothing in StoplineFlowBase.
        ''' </summary>
        Public Overrides Sub Dispose()
            MyBase.Dispose()
            If (Me._cellStates IsNot Nothing) Then
                For Each state As StoplineFlowBase In Me._cellStates
                    If (state IsNot Nothing) Then
                        state.Release()
                    End If
                Next
            End If
            Me._cellStates = Nothing
        End Sub

        ''' <summary>
        ''' Allocates CtmParameters._travelSegments cells per timestep. That count must be at least 1, or the
        ''' lookup of cell 0 throws. With one cell, _firstCell and _lastCell are the same object.
        ''' </summary>
        Public Overrides Sub Initialize()
            MyBase.Initialize()
            Dim lastTimestep As Integer = (Me._network.InputData.TimeSteps - 1)
            Dim timestep As Integer = 0
            Do While (timestep <= lastTimestep)
                Me._cellStates(timestep)._cells = New CellResults(Me.StoplineCtm.InputData.CtmParameters._travelSegments - 1) {}
                Dim lastCell As Integer = (Me.StoplineCtm.InputData.CtmParameters._travelSegments - 1)
                Dim cell As Integer = 0
                Do While (cell <= lastCell)
                    Me._cellStates(timestep)._cells(cell) = New CellResults
                    cell += 1
                Loop
                Me._cellStates(timestep)._firstCell = Me._cellStates(timestep)._cells(0)
                Me._cellStates(timestep)._lastCell = Me._cellStates(timestep)._cells((Me.StoplineCtm.InputData.CtmParameters._travelSegments - 1))
                timestep += 1
            Loop
        End Sub

        Public Overrides Sub BeginTimestep()
            MyBase.BeginTimestep()
            ' _previousState and _currentState2 are the TimestepState entries for the clock's
            ' previous and current timesteps. _currentState2 is the same object as the base
            ' _currentState.
            Me._previousState = Me._cellStates(Me._stopline.Clock.PreviousTimestep)
            Me._currentState2 = Me._cellStates(Me._stopline.Clock.CurrentTimestep)
        End Sub

        ''' <summary>
        ''' Returns whatever demand out flow has been set on the last cell this step.
        ''' PrepareTimestep zeroes it, so it reads 0 until something sets it.
        ''' </summary>
        Public Overrides Function GetQueue() As Double
            Return Me._currentState2._lastCell._demandOutFlow
        End Function

        ''' <summary>
        ''' The step's out flow is queue flow plus passing flow. Queue flow enters the first cell as
        ''' a packet carrying queueFlow times the step length, stamped with the clock's current
        ''' time, and it replaces the first cell's demand in flow. Passing flow skips the cells and
        ''' only adds to the running total. Example: a previous total of 10, passing flow 0.5 and a
        ''' 2 s step give 11.
        ''' </summary>
        Public Overrides Sub UpdateFlows(ByVal queueFlow As Double, ByVal passingFlow As Double)
            Me._currentState.SetOutFlow((queueFlow + passingFlow))
            If (queueFlow > 0.0#) Then
                Dim packet As New TimedTraffic(Me._stopline.Clock.CurrentTime, (queueFlow * Me._network.InputData.TimestepLength.second))
                Me._currentState2._firstCell._inflowPackets.Add(packet)
                Me._currentState2._firstCell._demandInFlow = queueFlow
            End If
            ' The total is rebuilt from the previous step on each call. Calling UpdateFlows twice
            ' in one step therefore does not double it, though it does add a second packet.
            Me._currentState2._cumulativeFlow = Me._previousState._cumulativeFlow
            Dim cumulativeFlow As Double = Me._currentState2._cumulativeFlow
            cumulativeFlow += (passingFlow * Me._network.InputData.TimestepLength.second)
            Me._currentState2._cumulativeFlow = cumulativeFlow
        End Sub

        ''' <summary>
        ''' Turns each cell's demand flows into results, using the previous step's occupancy.
        ''' Example: previous occupancy 4, demand in 1, demand out 0.5 and a 2 s step give queue
        ''' max(4 - 0.5 * 2, 0) = 3 and occupancy 4 + (1 - 0.5) * 2 = 5. Both values are clamped at
        ''' 0, and _totalQueue is the sum of the cell queues.
        ''' </summary>
        Public Sub ComputeCellFlows()
            Dim second As Double = Me._network.InputData.TimestepLength.second
            Me._currentState2._totalQueue = 0.0#
            Dim lastCell As Integer = (Me.StoplineCtm.InputData.CtmParameters._travelSegments - 1)
            Dim cell As Integer = 0
            Do While (cell <= lastCell)
                Dim item As CellResults = Me._currentState2._cells(cell)
                Dim resultOccupancy As Double = Me._previousState._cells(cell).ResultOccupancy
                item.SetInFlow(item._demandInFlow)
                item.SetOutFlow(item._demandOutFlow)
                item.SetQueue(Math.Max(CDbl((resultOccupancy - (item._demandOutFlow * second))), CDbl(0.0#)))
                item.SetOccupancy(Math.Max(CDbl((resultOccupancy + ((item._demandInFlow - item._demandOutFlow) * second))), CDbl(0.0#)))
                Dim totalQueue As Double = Me._currentState2._totalQueue
                totalQueue += item.ResultQueue
                Me._currentState2._totalQueue = totalQueue
                cell += 1
            Loop
            ' The state's in flow is taken from the last cell's out flow after the loop has set
            ' it.
            Me._currentState2.SetInFlow(Me._currentState2._lastCell.ResultOutFlow)
        End Sub

        ''' <summary>
        ''' Readies each cell for the step. Fresh packets are cleared, and the previous step's
        ''' carried and fresh packets are copied forward as this step's carried packets.
        ''' TimedTraffic is a structure, so the copies hold the values themselves, and the lists two
        ''' steps back can then be cleared. Demand flows restart at 0, ready for UpdateFlows and
        ''' others to set.
        ''' </summary>
        Public Overrides Sub PrepareTimestep()
            Dim lastCell As Integer = (Me.StoplineCtm.InputData.CtmParameters._travelSegments - 1)
            Dim cell As Integer = 0
            Do While (cell <= lastCell)
                Dim previousCell As CellResults = Me._previousState._cells(cell)
                Dim currentCell As CellResults = Me._currentState2._cells(cell)
                currentCell._inflowPackets.Clear()
                currentCell._carriedInflowPackets.Clear()
                currentCell._carriedInflowPackets.AddRange(previousCell._carriedInflowPackets)
                currentCell._carriedInflowPackets.AddRange(previousCell._inflowPackets)
                Me._cellStates(Me.StoplineCtm.Clock.PreviousPreviousTimestep)._cells(cell)._carriedInflowPackets.Clear()
                Me._cellStates(Me.StoplineCtm.Clock.PreviousPreviousTimestep)._cells(cell)._inflowPackets.Clear()
                currentCell._demandOutFlow = 0.0#
                currentCell._demandInFlow = 0.0#
                cell += 1
            Loop
        End Sub

        ''' <summary>
        ''' Reads the cell queue stored at the timestep before, wrapped so timestep 0 reads the
        ''' cycle's last step. Timestep 0 yields Occupancy.Zero only while NumberOfCyclesSimulated
        ''' is 0.
        ''' </summary>
        Public Function GetCellQueue(ByVal timestep As Integer, ByVal cell As Integer) As Occupancy
            Dim previous As Integer = ModuloWrapper.WrapIntoRange((timestep - 1), Me._network.InputData.TimeSteps)
            If ((timestep = CInt(0)) And (Me._network.NumberOfCyclesSimulated = 0)) Then
                Return Occupancy.Zero
            End If
            Return New Occupancy(Me._cellStates(previous)._cells(cell).ResultQueue)
        End Function

        ''' <summary>
        ''' Builds one SourceLink per timestep from its cells, then a total delay, and stores both
        ''' in a CtmResults. It reads the cell count from _currentState2, so BeginTimestep must have
        ''' run since Initialize, and Run must not have cleared it.
        ''' </summary>
        Public Overrides Sub BuildResults(ByVal finalRun As Boolean)
            Dim sourceResults As New ArrayList
            Dim lastTimestep As Integer = (Me._network.InputData.TimeSteps - 1)
            Dim timestep As Integer = 0
            Do While (timestep <= lastTimestep)
                Dim laneResults As New ArrayList
                Dim lastCell As Integer = (Me.StoplineCtm.InputData.CtmParameters._travelSegments - 1)
                Dim cell As Integer = 0
                Do While (cell <= lastCell)
                    ' MaxOccupancy comes from the stopline's current state, so a cell gets the
                    ' same value at every timestep.
                    Dim maxOccupancy As New Occupancy(Me.StoplineCtm.CurrentState.Nodes(cell).MaxOccupancy)
                    Dim cellOccupancy As New Occupancy(Me._cellStates(timestep)._cells(cell).ResultOccupancy)
                    Dim flowwoo As New FrameworkModelUnits.Flow.UnitFlowPCU(Me._cellStates(timestep)._cells(cell).ResultOutFlow, Kind.Seconds)
                    Dim queueFor100PcUnits As Occupancy = Me.GetCellQueue(timestep, cell)
                    ' Occupancy and queue are scaled by cell count over link length in kilometres.
                    ' Example: occupancy 2 in one of 5 cells on a 0.5 km link gives 2 * 5 / 0.5 =
                    ' 20. The queue comes from GetCellQueue, so it belongs to the step before.
                    laneResults.Add(New LaneOccupancyMonitor(flowwoo, Occupancy.Divide(Occupancy.Multiply(cellOccupancy, Me._currentState2._cells.Length), Me.InputData.Length.kilometre), Occupancy.Divide(Occupancy.Multiply(queueFor100PcUnits, Me._currentState2._cells.Length), Me.InputData.Length.kilometre), maxOccupancy, finalRun))
                    cell += 1
                Loop
                Dim inFlowwoo As New FrameworkModelUnits.Flow.UnitFlowPCU(Me._cellStates(timestep)._firstCell.ResultInFlow, Kind.Seconds)
                Dim outFlowwoo As New FrameworkModelUnits.Flow.UnitFlowPCU(Me._cellStates(timestep)._lastCell.ResultOutFlow, Kind.Seconds)
                ' The running passing-flow total from UpdateFlows is reported as the back of
                ' queue.
                Dim backOfQueue As New Occupancy(Me._cellStates(timestep)._cumulativeFlow)
                Dim item As New SourceLink(backOfQueue, laneResults, inFlowwoo, outFlowwoo, finalRun)
                sourceResults.Add(item)
                timestep += 1
            Loop
            Dim totalQueueDelay As New PcuTotalDelay(0.0#, Kind.Hours)
            Dim lastDelayTimestep As Integer = (Me._network.InputData.TimeSteps - 1)
            Dim delayTimestep As Integer = 0
            Do While (delayTimestep <= lastDelayTimestep)
                ' Each step adds its total queue times the step length in seconds. Example: a
                ' queue of 3 in each of two 2 s steps adds 12 in seconds.
                totalQueueDelay = totalQueueDelay + New PcuTotalDelay((Me._cellStates(delayTimestep)._totalQueue * Me._network.InputData.TimestepLength.second), Kind.Seconds)
                delayTimestep += 1
            Loop
            Me._results = New CtmResults(Me, totalQueueDelay, sourceResults, finalRun)
        End Sub


        Public _cellStates() As TimestepState
        Public _previousState As TimestepState
        Public _currentState2 As TimestepState
        Public _reservedValue1 As Double
        Public _reservedCount As Integer
        Public _reservedValue2 As Double
        Public _reservedValue3 As Double
        Public _reservedValue4 As Double
    End Class

    ''' <summary>
    ''' A CTM timestep state. It adds to the base flows the cell array from Initialize, references
    ''' to its first and last cells, the summed queue from ComputeCellFlows and the running passing
    ''' flow from UpdateFlows. ResetState zeroes the totals but leaves the cells as they are.
    ''' </summary>
    Public Class TimestepState
        Inherits StoplineFlowBase

        Public Sub New()
            Me._totalQueue = 0.0#
            Me._cumulativeFlow = 0.0#
        End Sub

        Public Overrides Sub ResetState()
            MyBase.ResetState()
            Me._totalQueue = 0.0#
            Me._cumulativeFlow = 0.0#
        End Sub

        Public _cells() As CellResults
        Public _firstCell As CellResults
        Public _lastCell As CellResults
        Public _totalQueue As Double
        Public _cumulativeFlow As Double

        ''' <summary>
        ''' Reads the last cell, so Initialize must have run first.
        ''' </summary>
        Public Overrides ReadOnly Property getSomeKindOfUnifiedResultOutFlow As Double
            Get
                Return Me._lastCell.ResultOutFlow
            End Get
        End Property
        Private _queueLength As Double

    End Class

    ''' <summary>
    ''' The demand fields are written during the step and copied into the Result values by
    ''' ComputeCellFlows. PrepareTimestep moves the packet lists forward.
    ''' </summary>
    Public Class CellResults

        Public Sub New()
            Me._inFlow = 0.0#
            Me._outFlow = 0.0#
            Me._occupancy = 0.0#
            Me._queue = 0.0#
            Me._demandInFlow = 0.0#
            Me._demandOutFlow = 0.0#
            Me._inflowPackets = New List(Of TimedTraffic)
            Me._carriedInflowPackets = New List(Of TimedTraffic)
        End Sub

        Public ReadOnly Property ResultInFlow As Double
            Get
                Return Me._inFlow
            End Get
        End Property

        Public ReadOnly Property ResultOutFlow As Double
            Get
                Return Me._outFlow
            End Get
        End Property

        Public ReadOnly Property ResultOccupancy As Double
            Get
                Return Me._occupancy
            End Get
        End Property

        Public ReadOnly Property ResultQueue As Double
            Get
                Return Me._queue
            End Get
        End Property

        Public Sub SetInFlow(ByVal value As Double)
            Me._inFlow = value
        End Sub

        Public Sub SetOutFlow(ByVal value As Double)
            Me._outFlow = value
        End Sub

        Public Sub SetOccupancy(ByVal value As Double)
            Me._occupancy = value
        End Sub

        Public Sub SetQueue(ByVal value As Double)
            Me._queue = value
        End Sub


        Private _inFlow As Double
        Private _outFlow As Double
        Private _occupancy As Double
        Private _queue As Double
        Public _demandInFlow As Double
        Public _demandOutFlow As Double
        Public _inflowPackets As List(Of TimedTraffic)
        Public _carriedInflowPackets As List(Of TimedTraffic)

    End Class

    Public Class CellOccupancy

        Public Sub New()
            Me._occupancy = 0.0#
            Me._maxOccupancy = 0.0#
            Me._previousCycleOccupancy = 0.0#
        End Sub

        Public ReadOnly Property ResultOccupancy As Double
            Get
                Return Me._occupancy
            End Get
        End Property

        Public ReadOnly Property ResultPreviousCycleOccupancy As Double
            Get
                Return Me._previousCycleOccupancy
            End Get
        End Property

        Public ReadOnly Property MaxOccupancy As Double
            Get
                Return Me._maxOccupancy
            End Get
        End Property

        Public Sub SetOccupancy(ByVal value As Double)
            ' The value being replaced moves to _previousCycleOccupancy, so that field always
            ' holds the value set before the latest one. The maximum is set separately.
            Me._previousCycleOccupancy = Me._occupancy
            Me._occupancy = value
        End Sub

        Public Sub SetMaxOccupancy(ByVal maxValue As Occupancy)
            Me._maxOccupancy = maxValue.value
        End Sub


        Private _occupancy As Double
        Private _maxOccupancy As Double
        Private _previousCycleOccupancy As Double

    End Class

    ''' <summary>
    ''' A value type, so adding one to another list copies it. Both fields are read-only after
    ''' construction.
    ''' </summary>
    Public Structure TimedTraffic

        Public Sub New(ByVal timeIn As Integer, ByVal trafficIn As Double)
            Me._time = timeIn
            Me._traffic = trafficIn
        End Sub


        Public ReadOnly _traffic As Double
        Public ReadOnly _time As Integer

    End Structure
End Namespace
