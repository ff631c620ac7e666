' Keeps the first-in, first-out line of vehicles waiting on a lane, together with the queue length
' statistics taken from it. AddVehicle and DischargeVehicle change the running counts by one
' vehicle each and then raise QueueChanged. SignalApproach.Activate calls RecordEndOfRed and
' Unblock calls RecordEndOfGreen, and these two calls bracket each cycle's back-of-queue tracking.
' During a cycle the back of queue grows with arrivals until the discharged PCU catch up with it;
' it is then stored as MeanMax and BackOfQueueChanged fires. Vehicle carries its route in a
' PathTraverser, and the two random-order types hand out a list's items in random order without
' repeats.
Imports Control
Imports LaneSimulation.Context
Imports LaneSimulationModel.Layout
Imports MeasureModel

Namespace LaneSimulationModel.Vehicles

    ''' <summary>
    ''' The queue of <see cref="Vehicle"/>s waiting on a lane, together with its queue length statistics.
    ''' </summary>
    Public Class VehicleQueue
        Implements IEnumerable(Of Vehicle)

        Public Delegate Sub QueueChangedHandler(runItems As SimulationContext, currentTime As SimulationStep)

        Public Delegate Sub BackOfQueueChangedHandler(runItems As SimulationContext, currentTime As SimulationStep)

        ''' <summary>
        ''' Raised at the end of every AddVehicle and DischargeVehicle call, after the counts have
        ''' been updated.
        ''' </summary>
        Public Event QueueChanged As QueueChangedHandler

        ''' <summary>
        ''' Raised once per cycle when the back of queue is fixed into MeanMax, either because
        ''' discharge caught up with it or by RecordEndOfGreen.
        ''' </summary>
        Public Event BackOfQueueChanged As BackOfQueueChangedHandler

        Private _vehLength As Fraction = Fraction.Zero
        ''' <summary>
        ''' Goes up or down by exactly one per vehicle, whatever the vehicle's QueueLength, so it
        ''' holds the same count as _vehLength in PCU units.
        ''' </summary>
        Private _pcuLength As Occupancy = Occupancy.Zero
        Private _endOfRed As QueueState = QueueState.Zero
        Private _endOfGreen As QueueState = QueueState.Zero
        Private _max As QueueState = QueueState.Zero
        Private _meanMax As QueueState = QueueState.Zero
        Private _midpointMeanMax As QueueState = QueueState.Zero
        Private _queue As New Queue(Of Vehicle)
        ''' <summary>
        ''' PCU and vehicles discharged since the back of queue was last captured; it is compared
        ''' against _backOfQueue.pcu.
        ''' </summary>
        Private _discharged As QueueState
        ''' <summary>
        ''' Before capture this is the queue at the last reset plus every arrival. After capture it
        ''' is rebuilt from the current queue, and discharges also subtract from it.
        ''' </summary>
        Private _backOfQueue As QueueState
        ''' <summary>
        ''' Cleared by RecordEndOfRed and set when the discharged total reaches the back of queue,
        ''' so each cycle captures at most once through discharge.
        ''' </summary>
        Private _backOfQueueReached As Boolean
        Private _id As String
        Private _signalised As Boolean

        Public ReadOnly Property LengthVeh As Fraction
            Get
                Return _vehLength
            End Get
        End Property

        Public ReadOnly Property LengthPCU As Occupancy
            Get
                Return _pcuLength
            End Get
        End Property

        Public ReadOnly Property Length As QueueState
            Get
                Return New QueueState(_pcuLength, _vehLength)
            End Get
        End Property

        ''' <summary>
        ''' Signalised lanes report the snapshot taken at the last end of red, and other lanes
        ''' report the live length.
        ''' </summary>
        Public ReadOnly Property QueueForTimeSegmentEnd As QueueState
            Get
                If _signalised Then
                    Return EndOfRed
                Else
                    Return Length
                End If
            End Get
        End Property

        Public ReadOnly Property EndOfRed As QueueState
            Get
                Return _endOfRed
            End Get
        End Property

        Public ReadOnly Property EndOfGreen As QueueState
            Get
                Return _endOfGreen
            End Get
        End Property

        Public ReadOnly Property Max As QueueState
            Get
                Return _max
            End Get
        End Property

        ''' <summary>
        ''' Unsignalised queues have no cycle, so the live length is used in place of a captured
        ''' maximum.
        ''' </summary>
        Public ReadOnly Property MeanMax As QueueState
            Get
                If Not _signalised Then
                    Return Length
                End If
                Return _meanMax
            End Get
        End Property

        Public ReadOnly Property MidpointMeanMax As QueueState
            Get
                Return _midpointMeanMax
            End Get
        End Property

        Public ReadOnly Property BackOfQueue As QueueState
            Get
                If Not _signalised Then
                    Return Length
                End If
                Return _backOfQueue
            End Get
        End Property

        Public Sub New(movements As ICollection(Of TrafficStreamPair), signalised_in As Boolean, Optional id As String = "")

            _pcuLength = Occupancy.Zero
            _vehLength = Fraction.Zero
            _endOfRed = QueueState.Zero
            _max = QueueState.Zero
            _meanMax = QueueState.Zero
            _midpointMeanMax = QueueState.Zero
            _discharged = QueueState.Zero
            _backOfQueue = QueueState.Zero
            _backOfQueueReached = False
            _signalised = signalised_in
            _id = id

        End Sub

        ''' <summary>
        ''' Dequeue throws InvalidOperationException on an empty queue, so callers must check Count
        ''' first. For example, with a back of queue of 3 PCU and unit vehicles, the third discharge
        ''' makes _discharged.pcu 3 and triggers the capture.
        ''' </summary>
        Public Function DischargeVehicle(runItems As SimulationContext, currentTime As SimulationStep) As Vehicle

            Dim vehicle As Vehicle = _queue.Dequeue()

            _pcuLength -= New Occupancy(1)
            _vehLength -= New Fraction(1)
            _discharged += New QueueState(vehicle.QueueLength, 1)

            If Not _backOfQueueReached Then

                ' Only PCU are compared. Vehicle counts take no part in the decision.
                If _backOfQueue.pcu <= _discharged.pcu Then

                    _backOfQueueReached = True
                    _meanMax = _backOfQueue
                    ' The new back of queue starts from the vehicles still waiting, so later
                    ' arrivals build on that base.
                    _backOfQueue = New QueueState(Length.pcu, Length.veh)
                    _discharged = QueueState.Zero

                    RaiseEvent BackOfQueueChanged(runItems, currentTime)

                End If

            Else

                ' Once the back has been reached, each departing vehicle takes its own length off
                ' the tally.
                _backOfQueue -= New QueueState(vehicle.QueueLength, 1)

            End If

            RaiseEvent QueueChanged(runItems, currentTime)

            Return vehicle

        End Function

        Public Function PeekFront() As Vehicle
            Return _queue.Peek()
        End Function

        Public Sub AddVehicle(runItems As SimulationContext, currentTime As SimulationStep, vehicle As Vehicle)

            _queue.Enqueue(vehicle)

            _pcuLength += New Occupancy(1)
            _vehLength += New Fraction(1)
            ' Adds the vehicle's own QueueLength in PCU, unlike the unit steps made to the counts
            ' above.
            _backOfQueue += New QueueState(vehicle.QueueLength, 1)

            ' Ties do not replace the recorded maximum, so it keeps the first time the peak was
            ' reached.
            If Length.pcu > _max.pcu Then
                _max = New QueueState(Length.pcu, Length.veh)
            End If

            RaiseEvent QueueChanged(runItems, currentTime)

        End Sub

        ''' <summary>
        ''' Clears the maximum only when its recorded vehicle count is exactly one. The decision
        ''' depends on _max alone.
        ''' </summary>
        Public Sub ResetMaxWhenEmpty(pcu As Occupancy)

            If _max.veh.value = 1 Then
                _max = QueueState.Zero
            End If

        End Sub

        ''' <summary>
        ''' Snapshots the queue and re-arms the back-of-queue search for the discharge that follows.
        ''' </summary>
        Public Sub RecordEndOfRed()

            _endOfRed = New QueueState(Length.pcu, Length.veh)
            _backOfQueueReached = False

        End Sub

        ''' <summary>
        ''' If discharge never reached the back during this cycle, the whole accumulated back
        ''' becomes MeanMax. Either way, tracking then restarts from the current queue.
        ''' </summary>
        Public Sub RecordEndOfGreen(runItems As SimulationContext, currentTime As SimulationStep)

            _discharged = QueueState.Zero
            _endOfGreen = New QueueState(Length.pcu, Length.veh)

            If Not _backOfQueueReached Then

                _meanMax = _backOfQueue

                RaiseEvent BackOfQueueChanged(runItems, currentTime)

            End If

            _backOfQueue = New QueueState(Length.pcu, Length.veh)
            _discharged = QueueState.Zero

        End Sub

        Public Sub UpdateMidpointMeanMax()

            ' Freezes the current MeanMax value, or the live length for unsignalised queues.
            _midpointMeanMax = If(_signalised, _meanMax, Length)

        End Sub

        ''' <summary>
        ''' Clears only the summary figures. The queued vehicles, the counts and the back-of-queue
        ''' tracking carry on.
        ''' </summary>
        Public Sub ResetStatistics()

            _endOfRed = QueueState.Zero
            _endOfGreen = QueueState.Zero
            _max = QueueState.Zero
            _meanMax = QueueState.Zero
            _midpointMeanMax = QueueState.Zero

        End Sub

        ''' <summary>
        ''' Enumerates from front to back without removing anything.
        ''' </summary>
        Public Function GetEnumerator() As IEnumerator(Of Vehicle) Implements IEnumerable(Of Vehicle).GetEnumerator

            Return _queue.GetEnumerator()

        End Function

        Private Function IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator

            Return _queue.GetEnumerator()

        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return _queue.Count
            End Get
        End Property

    End Class

    ''' <summary>
    ''' An instance of a <see cref="Vehicle"/> moving on a given <see cref="Lane"/>.
    ''' </summary>
    Public Class Vehicle

        ''' <summary>
        ''' A unique ID number used as a convenient way of identifying individual vehicles when debugging.
        ''' </summary>
        Public ReadOnly Id As Integer

        ''' <summary>
        ''' Random.Next(50, 100) gives 50 to 99, so the factor lies between 0.50 and 0.99.
        ''' </summary>
        Public DriverSpeedFactor As Double

        ''' <summary>
        ''' When the vehicle enters the network, indicates whether it is a travel time marker or not.
        ''' </summary>
        Public IsMarker As Boolean

        ''' <summary>
        ''' The PCU length that the vehicle believes it occupies within a <see cref="Lane"/>'s queue. 
        ''' </summary>
        Public QueueLength As Occupancy

        Public LastTimeStep As SimulationStep

        Public Traverser As PathTraverser

        Public LastQueueTimeStep As SimulationStep

        Public PreviousMovement As TrafficStreamPair

        ''' <summary>
        ''' One counter is shared by every vehicle until ResetIdCounter sets it back to zero.
        ''' </summary>
        Private Shared _nextId As Integer = 0
        Private Shared _random As New Random

        Public Sub New(markerIn As Boolean, DestinyPathIn As PathTraverser)

            Me.Id = _nextId
            _nextId += 1
            DriverSpeedFactor = _random.Next(50, 100) / 100

            Me.IsMarker = markerIn

            QueueLength = New Occupancy(1)
            Traverser = DestinyPathIn

        End Sub

        ''' <summary>
        ''' NextStream is tested first: when it is Nothing, the first movement of the current stream
        ''' is used. A position of -1 means the traverser has not advanced yet, for example right
        ''' after rerouting, so PreviousMovement stands in. Otherwise the movement toward the next
        ''' stream is looked up by that stream's name.
        ''' </summary>
        Public ReadOnly Property DesiredMovement As TrafficStreamPair
            Get
                If Traverser.NextStream Is Nothing Then
                    Return Traverser.CurrentStream.Movements.First
                ElseIf Traverser._position = -1 Then
                    Return PreviousMovement
                Else
                    Return Traverser.CurrentStream.MovementLookup(Traverser.NextStream.Name)
                End If
            End Get
        End Property

        Public ReadOnly Property DesiredNextTrafficStream As TrafficStream
            Get
                Return Traverser.NextStream
            End Get
        End Property

        Public Overrides Function ToString() As String

            Return String.Format("Vehicle: {0}", Id)

        End Function

        Public Sub UpdateTimeStep(timeStep As SimulationStep)
            LastTimeStep = timeStep
        End Sub

        Public Shared Sub ResetIdCounter()
            _nextId = 0
        End Sub

    End Class


    ''' <summary>
    ''' Copies the list when built and again on each enumeration, so every enumerator uses up its
    ''' own copy and the source list stays intact. All enumerators share one random source.
    ''' </summary>
    Friend Class RandomOrderEnumerable(Of T)
        Implements IEnumerable(Of T)

        Private random As Maths.MTRandom

        Private list As Generic.List(Of T)

        Private Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator

            Return New RandomOrderEnumerator(Of T)(random, New Generic.List(Of T)(Me.list))

        End Function

        Private Function IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator

            Return New RandomOrderEnumerator(Of T)(random, New Generic.List(Of T)(Me.list))

        End Function

        Public Sub New(randomIn As Maths.MTRandom, itemsIn As Generic.List(Of T))

            random = randomIn
            list = New Generic.List(Of T)(itemsIn)

        End Sub

    End Class


    ''' <summary>
    ''' Takes ownership of the list it is given and removes each item as it is returned.
    ''' </summary>
    Friend Class RandomOrderEnumerator(Of T)
        Implements IEnumerator(Of T)

        Private random As Maths.MTRandom

        Private list As Generic.List(Of T)

        Private current As T

        Private ReadOnly Property Current_Generic As T Implements IEnumerator(Of T).Current

            Get
                Return Me.current

            End Get

        End Property

        Private ReadOnly Property IEnumerator_Current As Object Implements IEnumerator.Current

            Get
                Return Me.current

            End Get

        End Property

        Private Function MoveNext() As Boolean Implements IEnumerator.MoveNext

            Dim lower As Integer = Me.list.Count

            ' An empty list ends the enumeration.
            If lower = 0 Then Return False

            ' Each index from 0 to Count - 1 is equally likely. With 3 items, a draw of 0.3 gives
            ' 0.9 and index 0.
            Dim nextIndex As Integer = System.Math.Min(lower - 1, CInt(System.Math.Floor(Me.random.NextDoubleClosed() * lower)))

            Me.current = list(nextIndex)

            ' Removing the returned item means the list shrinks by one each call, so each item is
            ' returned once and the enumeration ends after the original Count calls.
            list.Remove(Me.current)

            Return True

        End Function

        Private Sub Reset() Implements IEnumerator.Reset

            ' Reset is not supported, so a fresh enumerator must be requested to enumerate again.
            Throw New Exception("This Operation is not supported!")

        End Sub

        Public Sub New(randomIn As Maths.MTRandom, itemsIn As Generic.List(Of T))

            Me.random = randomIn
            Me.list = itemsIn

        End Sub

        ' To detect redundant calls
        Private disposedValue As Boolean = False

        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)

            Me.disposedValue = True

        End Sub

#Region " IDisposable Support "
        Public Sub Dispose() Implements IDisposable.Dispose

            Me.Dispose(True)

            GC.SuppressFinalize(Me)

        End Sub
#End Region

    End Class

End Namespace
