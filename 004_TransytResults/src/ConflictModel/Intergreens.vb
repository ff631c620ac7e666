' Turns conflict nodes into intergreen requirements between signal phases. BuildIntergreens takes
' every ordered pair of distinct phases and finds the nodes served by each. For every pair of
' distinct nodes it measures how far along each node's paths the other is met, giving a
' PhaseConflict per path pair. Pedestrian crossings get a time in seconds and zero gaining
' distance, and give-way pairs are dropped. The conflicts for one node pair are reduced to one
' PhaseIntergreen, and IntergreenTable maps a distance onto whole seconds.
Imports FrameworkModelUnits
Imports TRANSYTDataModel.TRANSYTData
Imports TransytResults
Imports ConflictItems


Namespace ConflictModel
	Friend Class PhaseConflict


		Public Sub New(ByVal losingPhaseIn As SignalPhase, ByVal gainingPhaseIn As SignalPhase, ByVal losingDistanceIn As UnitDistance, ByVal gainingDistanceIn As UnitDistance, ByVal IntergreenTimeSecondsIn As Integer?)
			If losingPhaseIn Is Nothing Then Throw New ArgumentNullException("losingPhase_in")
			If gainingPhaseIn Is Nothing Then Throw New ArgumentNullException("gainingPhase_in")
			' Negative distances are refused; zero is allowed and is what a crossing gainer is
			' given.
			If losingDistanceIn.metre < 0 Then Throw New ArgumentOutOfRangeException("losingDistance_in")
			If gainingDistanceIn.metre < 0 Then Throw New ArgumentOutOfRangeException("gainingDistance_in")
			If losingPhaseIn.Equals(gainingPhaseIn) Then Throw New ArgumentException("Losing Phase and Gaining Phase may not be the same instance (A phase may not con" & "flict with itself).")

			loser = losingPhaseIn
			gainer = gainingPhaseIn
			losingDistance = losingDistanceIn
			gainingDist = gainingDistanceIn
			intergreenTime = IntergreenTimeSecondsIn
		End Sub

		Public ReadOnly Property LosingPhase As SignalPhase
			Get
				Return loser
			End Get
		End Property

		Public ReadOnly Property GainingPhase As SignalPhase
			Get
				Return gainer
			End Get
		End Property

		''' <summary>
		''' Despite the name this is the losing-side distance only; distance_summary adds
		''' GainingDistance to get the full figure.
		''' </summary>
		Public ReadOnly Property IntergreenDistance As UnitDistance
			Get
				Return losingDistance
			End Get
		End Property

		Public ReadOnly Property GainingDistance As UnitDistance
			Get
				Return gainingDist
			End Get
		End Property

		Public ReadOnly Property IntergreenTimeSeconds As Integer?
			Get
				Return intergreenTime
			End Get
		End Property

		Private loser As SignalPhase
		Private gainer As SignalPhase
		Private losingDistance As UnitDistance
		Private gainingDist As UnitDistance
		Private intergreenTime As Integer?
	End Class


	'Intergreen with no gaining distance component
	Friend Class PhaseIntergreen

		''' <summary>
		''' No distance checks here. The builder passes a default distance when the result is a
		''' time, and a time of Nothing when the result is a distance.
		''' </summary>
		Public Sub New(ByVal losingPhaseIn As SignalPhase, ByVal gainingPhaseIn As SignalPhase, ByVal intergreenDistanceIn As UnitDistance, ByVal IntergreenTimeSecondsIn As Integer?)
			If losingPhaseIn Is Nothing Then Throw New ArgumentNullException("losingPhase_in")
			If gainingPhaseIn Is Nothing Then Throw New ArgumentNullException("gainingPhase_in")
			If losingPhaseIn.Equals(gainingPhaseIn) Then Throw New ArgumentException("Losing Phase and Gaining Phase may not be the same instance (A phase may not con" & "flict with itself).")

			loser = losingPhaseIn
			gainer = gainingPhaseIn
			intergreen = intergreenDistanceIn
			intergreenTime = IntergreenTimeSecondsIn
		End Sub

		Public ReadOnly Property IntergreenTimeSeconds As Integer?
			Get
				Return intergreenTime
			End Get
		End Property

		Public ReadOnly Property LosingPhase As SignalPhase
			Get
				Return loser
			End Get
		End Property

		Public ReadOnly Property GainingPhase As SignalPhase
			Get
				Return gainer
			End Get
		End Property

		Public ReadOnly Property IntergreenDistance As UnitDistance
			Get
				Return intergreen
			End Get
		End Property

		Private loser As SignalPhase
		Private gainer As SignalPhase
		Private intergreen As UnitDistance
		Private intergreenTime As Integer?

	End Class


	Friend Class IntergreenBuilder

		''' <summary>
		''' lengthPerSecond divides every path length, so stored distances are path lengths over
		''' that value, still tagged as metres. The result may hold several entries for the same
		''' losing and gaining phase, one per node pair that conflicts.
		''' </summary>
		Public Shared Function BuildIntergreens(ByVal signalPhases As IEnumerable(Of SignalPhase), ByVal conflictDistance As IEnumerable(Of ConflictNode), ByVal lengthPerSecond As Double) As IEnumerable(Of PhaseIntergreen)
			Dim intergreens As New List(Of PhaseIntergreen)
			For Each losingPhase As SignalPhase In signalPhases
				For Each gainingPhase As SignalPhase In signalPhases
					If Not losingPhase.Equals(gainingPhase) Then
						'Figure out the set of connections from each link that flow into each phase
						'Then for each permutation of gaining and losing link, compute the best distance 
						Dim losingConnections = required_connections_for_phase_from_all_connections(losingPhase, conflictDistance)
						Dim gainingConnections = required_connections_for_phase_from_all_connections(gainingPhase, conflictDistance)
						' Both node sets are rebuilt for every phase pair; a node served by both
						' phases is skipped when paired with itself below.
						For Each gainer As ConflictNode In gainingConnections
							For Each loser As ConflictNode In losingConnections
								If Not gainer.Equals(loser) Then
									Dim intergreenDistances As New List(Of PhaseConflict)
									For Each gainerPath As IBendedPath In gainer.Downstreams
										For Each loserPath As IBendedPath In loser.Downstreams

											' Throws if the same path instance appears for both
											' nodes; link nodes create new path objects on each
											' read of Downstreams.
											If gainerPath.Equals(loserPath) Then
												Throw New Exception("Cannot compute the intersection of a connection with itself.")
											End If

											' Each side is measured along its own path to where
											' the other is met; either may be Nothing when the
											' paths neither cross nor share an end point.
											Dim gainingDistance = gainerPath.GetDistanceTo(loserPath, lengthPerSecond)
											Dim losingDistance = loserPath.GetDistanceTo(gainerPath, lengthPerSecond)

											Dim ig As Integer? = Nothing

											'Deal with pedestrian crossings 
											If TypeOf gainer Is CrossingConflictNode Then
												' A crossing gainer gets zero gaining distance, so
												' only the losing side's reach decides whether a
												' conflict is recorded.
												gainingDistance = New UnitDistance(0, Cpdm.Units.Phase.Metre)
											End If

											If TypeOf loser Is CrossingConflictNode Then
												Dim p = DirectCast(loser, CrossingConflictNode).Crossing
												Dim width_metres = p.Length.Value.metre
												' Clearance is the width divided by 1.2 per second,
												' plus 3 s for a nearside crossing, less the gaining
												' phase's red with amber when the gainer is a
												' stream, then rounded up. For example, a 6 m
												' nearside crossing with 2 s red with amber gives
												' 6/1.2 + 3 - 2 = 6 s.
												Dim pedestrian_intergreen_time = width_metres / 1.2
												If p.CrossingType.Value = CrossingTypeProperty.CrossingTypeKind.Nearside Then
													pedestrian_intergreen_time += 3
												End If

												If TypeOf gainer Is StreamConflictNode Then
													pedestrian_intergreen_time -= gainingPhase.StartingRedWithAmber.Value
												End If

												ig = CInt(Math.Ceiling(pedestrian_intergreen_time))
											End If

											' A give-way entry in either node's list drops both
											' distances, so no PhaseConflict is made for this path
											' pair, even when a crossing time was computed.
											If gainer.GivewayConflicts.Contains(loser) Or loser.GivewayConflicts.Contains(gainer) Then
												'If safe(give way) conflict, then there's no intergreen related to this conflict
												gainingDistance = Nothing
												losingDistance = Nothing
											End If

											If losingDistance.HasValue And gainingDistance.HasValue Then
												' LinkConflictNode, CrossingConflictNode and
												' StreamConflictNode all return False, so for them
												' this branch is not taken.
												If gainer.AssumeLargeDistance Or loser.AssumeLargeDistance Then
													gainingDistance = New UnitDistance(99999.0, Cpdm.Units.Phase.Metre)
													losingDistance = New UnitDistance(99999.0, Cpdm.Units.Phase.Metre)

												End If

												' ig is Nothing unless the loser is a crossing.
												intergreenDistances.Add(New PhaseConflict(losingPhase, gainingPhase, losingDistance.Value, gainingDistance.Value, ig))
											End If

										Next
									Next

									If intergreenDistances.Count > 0 Then
										' Seeds the result with the first conflict's losing plus
										' gaining distance; the loop below then visits that first
										' entry again.
										Dim worstILDistance = distance_summary(intergreenDistances(0))

										Dim phaseGainingConnectionIntergreen = New PhaseIntergreen(losingPhase, gainingPhase, worstILDistance, Nothing)

										For Each intergreenDistance In intergreenDistances
											Dim ig As Integer? = intergreenDistance.IntergreenTimeSeconds
											' A crossing time replaces whatever was held and
											' carries a default distance, so a later distance-only
											' entry is then compared against that default.
											If ig.HasValue Then
												phaseGainingConnectionIntergreen = New PhaseIntergreen(losingPhase, gainingPhase, Nothing, intergreenDistance.IntergreenTimeSeconds)
											Else
												'Potential conflict. Is actually one?
												Dim worstCandidateDistance = distance_summary(intergreenDistance)
												' Keeps the largest summed distance: with entries of
												' 12 m and 20 m, the 20 m one is kept whatever their
												' order.
												If worstCandidateDistance > phaseGainingConnectionIntergreen.IntergreenDistance Then
													'Yes, is a conflict
													phaseGainingConnectionIntergreen = New PhaseIntergreen(losingPhase, gainingPhase, worstCandidateDistance, Nothing)
												Else
													'No, is not a conflict, because another connection allows for a shorter intergreen
												End If
											End If
										Next

										intergreens.Add(phaseGainingConnectionIntergreen)
									End If
								End If
							Next
						Next
					End If
				Next
			Next

			Return intergreens
		End Function

		''' <summary>
		''' Losing plus gaining distance: 8 m to the meeting point on the losing path plus 5 m on
		''' the gaining path gives 13 m.
		''' </summary>
		Private Shared Function distance_summary(ByVal c As PhaseConflict) As UnitDistance
			'Add distance component to gaining vehicle
			Dim d = c.IntergreenDistance + c.GainingDistance

			Return d
		End Function

		''' <summary>
		''' Collects, in input order, the nodes whose Phases contain targetPhase by Equals.
		''' </summary>
		Private Shared Function required_connections_for_phase_from_all_connections(ByVal targetPhase As SignalPhase, ByVal conflictConnections As IEnumerable(Of ConflictNode)) As IEnumerable(Of ConflictNode)
			Dim ResultSet As New List(Of ConflictNode)
			For Each c In conflictConnections
				'If a conflict connection has the phase 
				'in it's phase membership, then the gainer
				'is in the phase's Requires set
				For Each p In c.Phases
					If p IsNot Nothing Then
						If p.Equals(targetPhase) Then
							ResultSet.Add(c)
							' Stops after the first match, so a node listing the same phase in
							' both slots is added once.
							Exit For
						End If
					End If
				Next
			Next

			Return ResultSet
		End Function

	End Class


	Friend Class IntergreenTable

		''' <summary>
		''' A step table where each band's upper bound is excluded. 20 m falls in the 18 to 27 band
		''' and gives 7 s; anything under 9 m, including zero, gives 5 s.
		''' </summary>
		Public Shared Function GetIntergreenForDistance(ByVal conflictDistance As UnitDistance) As Integer

			If conflictDistance.metre < 9 Then Return 5
			If conflictDistance.metre < 18 Then Return 6
			If conflictDistance.metre < 27 Then Return 7
			If conflictDistance.metre < 37 Then Return 8
			If conflictDistance.metre < 46 Then Return 9
			If conflictDistance.metre < 55 Then Return 10
			If conflictDistance.metre < 64 Then Return 11
			If conflictDistance.metre < 73 Then Return 12

			' Distances of 73 m or more are refused, which matches MaximumSupportedDistance as an
			' exclusive bound and MaximumSupportedIntergreen as the top value.
			Throw New ArgumentOutOfRangeException("conflictDistance too large")


		End Function

		Public Shared ReadOnly Property MaximumSupportedDistance As UnitDistance
			Get
				Return New UnitDistance(73, Cpdm.Units.Phase.Metre)
			End Get

		End Property

		Public Shared ReadOnly Property MaximumSupportedIntergreen As Integer
			Get
				Return 12
			End Get
		End Property

	End Class
End Namespace
