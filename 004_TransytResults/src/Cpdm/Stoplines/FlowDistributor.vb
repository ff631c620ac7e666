' Splits the downstream receiving capacity of one approach among the approaches that conflict with
' it, and records how much of each one's outflow gets blocked. UpdateCapacity stores the capacity
' for the current timestep in _timestepCapacities. ComputeSendingCapacity and DistributeCapacity
' read that slot, so UpdateCapacity must run first in a timestep; otherwise they read whatever the
' slot last held, which is 0 after construction. DistributeCapacity orders the conflicting
' approaches by upstream demand using FlowComparer and hands out equal shares, smallest demand
' first. It then writes the reduced BaseOutFlow and link demands back onto those approaches and
' exposes the blocked amounts through the default BlockingUpstreams property.
Imports App.NetworkSimulation
Imports App.Stoplines
Imports Cpdm.Sources
Imports GivewayCtm

Namespace Cpdm.Stoplines
	Class FlowEntry(Of T)
		Public ReadOnly Property Flow As Double

		Public ReadOnly Property Stopline As T

		Public Sub New(ByVal stoplineIn As T, ByVal flowIn As Double)
			Flow = flowIn
			Stopline = stoplineIn
		End Sub
	End Class

	Class FlowComparer(Of T)
		Implements IComparer(Of FlowEntry(Of T))

		''' <summary>
		''' Sorts in ascending order of flow. The difference is scaled by 36000 and rounded, so
		''' flows closer than about 1/72000 compare as equal.
		''' </summary>
		Private Function Compare(x As FlowEntry(Of T), y As FlowEntry(Of T)) As Integer Implements IComparer(Of FlowEntry(Of T)).Compare
			Return CInt((x.Flow * 3600 - y.Flow * 3600) * 10)
		End Function
	End Class

	Class FcrEntry(Of T)
		Public ReadOnly Property Fcr As Double

		Public ReadOnly Property Stopline As T

		Public Sub New(ByVal stoplineIn As T, ByVal FcrIn As Double)
			Fcr = FcrIn
			Stopline = stoplineIn
		End Sub
	End Class

	Class FcrComparer(Of T)
		Implements IComparer(Of FcrEntry(Of T))

		''' <summary>
		''' Sorts in descending order of Fcr, and differences under 0.0005 round to 0 and count as
		''' equal.
		''' </summary>
		Private Function Compare(x As FcrEntry(Of T), y As FcrEntry(Of T)) As Integer Implements IComparer(Of FcrEntry(Of T)).Compare
			Return CInt((y.Fcr - x.Fcr) * 1000)
		End Function
	End Class

	Public Class FlowDistributor
		Private network As NetworkSimulator
		Private parent As Approach
		Private getReceivingCapacityAtTimestep As DoubleProvider
		''' <summary>
		''' Holds the blocked amount for each conflicting approach. Each DistributeCapacity call
		''' rebuilds it when the parent has upstreams, and it stays empty until then.
		''' </summary>
		Private _blockingUpstreams As New Dictionary(Of Approach, Double)
		Default Public ReadOnly Property BlockingUpstreams(stopline As Approach) As Double
			Get
				' Throws KeyNotFoundException for any approach that the last DistributeCapacity
				' call did not fill in.
				Return _blockingUpstreams(stopline)
			End Get
		End Property
		''' <summary>
		''' Holds the receiving capacity for each timestep index; UpdateCapacity writes it and the
		''' other methods read only the current timestep's slot.
		''' </summary>
		Public _timestepCapacities() As Double
		Public Sub New(networkIn As NetworkSimulator, parentIn As Approach, getReceivingCapacityAtTimestepIn As DoubleProvider)
			network = networkIn
			parent = parentIn
			getReceivingCapacityAtTimestep = getReceivingCapacityAtTimestepIn
			' An upper bound of TimeSteps gives TimeSteps + 1 slots, indexed by the current timestep.
			ReDim _timestepCapacities(parentIn.InputData._network.TimeSteps)
			For t = 0 To parentIn.InputData._network.TimeSteps - 1
				_timestepCapacities(t) = 0
			Next
		End Sub

		Public Sub UpdateCapacity()
			If parent.InputData.HasUpstreams Then
				' Without upstreams the slot is left unchanged; the two readers return 0 or do
				' nothing in that case anyway.
				_timestepCapacities(parent.Clock.CurrentTimestep) = getReceivingCapacityAtTimestep()
			End If
		End Sub

		''' <summary>
		''' Returns the total upstream potential outflow, weighted by each source's flow multiplier,
		''' divided by the current capacity taken per second of timestep; returns 0 when there are
		''' no upstreams.
		''' </summary>
		Public Function ComputeSendingCapacity() As Double
			If Not parent.InputData.HasUpstreams Then Return 0

			Dim BL As Double = _timestepCapacities(parent.Clock.CurrentTimestep)
			Dim dts As Double = BL / network.InputData.TimestepLength.second

			' get priority capacity (vehs per h per m)
			Dim Pcap As Double = 0
			For Each link As StoplineBase In parent.links
				For Each uSource As LinkSourceBase In link.UpstreamSources
					Dim upstreamTurnCapacity As Double = uSource.UpstreamLink._currentState.PotentialOutFlow * uSource.InputData.FlowMultiplier
					Pcap += upstreamTurnCapacity
				Next
			Next

			' For example, Pcap 100 and dts 5 give 20. The checks below override this value with
			' 999999 for a near-zero dts, with 0 for a zero Pcap (which also wins over a tiny
			' dts), and with a cap of 2,000,000.
			Dim NumberOfBlockingVehsOverTimestep As Double = Pcap / dts
			If dts < 2.777777777777778E-06 Then
				NumberOfBlockingVehsOverTimestep = 999999
			End If

			If Pcap = 0 Then NumberOfBlockingVehsOverTimestep = 0

			If NumberOfBlockingVehsOverTimestep > 2000000 Then NumberOfBlockingVehsOverTimestep = 2000000

			Return NumberOfBlockingVehsOverTimestep
		End Function

		Public Sub DistributeCapacity(ByVal currentTime As Integer)
			If parent.InputData.HasUpstreams Then
				Dim numberOfTimeSteps As Integer = parent.InputData._network.TimeSteps
				' Every conflicting approach starts at 0 blocked, so the indexer finds an entry
				' even for approaches that are never capped below.
				_blockingUpstreams.Clear()
				For Each node As Approach In parent.ConflictingApproaches
					_blockingUpstreams(node) = 0
				Next

				' clone the capacities for links and nodes
				Dim storedTurnRecievingInfluencesInVehPerHour As New Dictionary(Of StoplineBase, Double)
				Dim storedReceivingCapacities As New Dictionary(Of Approach, Double)
				For Each node As Approach In parent.ConflictingApproaches
					storedReceivingCapacities.Add(node, node.BaseOutFlow)
					For Each link As StoplineBase In node.links
						storedTurnRecievingInfluencesInVehPerHour.Add(link, link._accumulatedDemand)
					Next
				Next

				' get priority capacity (vehs per h per m) from each node
				Dim PrioMovInNode As New Dictionary(Of Approach, Double)
				For Each node As Approach In parent.ConflictingApproaches
					PrioMovInNode.Add(node, 0)
				Next
				' Each upstream link's demand is credited to the approach that owns it
				' (StoplineVbmixed). That link and approach must be among the conflicting
				' approaches' copies, or the lookups throw.
				For Each link As StoplineBase In parent.links
					For Each uSource As LinkSourceBase In link.UpstreamSources
						Dim node = uSource.UpstreamLink.StoplineVbmixed
						Dim upstreamTurnCapacity As Double = storedTurnRecievingInfluencesInVehPerHour(uSource.UpstreamLink) * uSource.InputData.FlowMultiplier
						PrioMovInNode(node) += upstreamTurnCapacity
					Next
				Next

				' sort upstreams by flow
				Dim sortedUpstreams As New List(Of FlowEntry(Of Approach))
				For Each kvp As KeyValuePair(Of Approach, Double) In PrioMovInNode
					sortedUpstreams.Add(New FlowEntry(Of Approach)(kvp.Key, kvp.Value))
				Next
				' Smallest demand goes first, so approaches under their share keep all of it and
				' leave the surplus to larger ones.
				sortedUpstreams.Sort(New FlowComparer(Of Approach))

				' introduce blocking vehicles from downstream
				Dim BL As Double = _timestepCapacities(parent.Clock.CurrentTimestep)
				Dim ticksToShare As Double = BL / network.InputData.TimestepLength.second

				Dim previousPCap As Double = 0
				Dim currentPCap As Double = 0
				Dim currentNodeCounter As Integer = 0
				For Each prioNode As FlowEntry(Of Approach) In sortedUpstreams
					Dim prioNodeId As Approach = prioNode.Stopline
					Dim PCap As Double = prioNode.Flow

					currentNodeCounter += 1
					' The share is what is left divided by the approaches not yet served. For
					' example, with 30 to share and demands 5, 10 and 40, the shares are 10, then
					' 12.5, then 15, so the first two are fully served and the last is capped at
					' 15.
					Dim ticksPerPrioNode As Double = (ticksToShare - previousPCap) / (parent.ConflictingApproaches.Count - (currentNodeCounter - 1))

					If PCap <= ticksPerPrioNode Then

						currentPCap = PCap

						Dim tmp As Integer = parent.Clock.CurrentTime + 1

					ElseIf ticksPerPrioNode > 0 Then
						currentPCap = ticksPerPrioNode

						' For a capped approach, ComputeFlow at its share gives the outflow it can
						' still reach and per-link target flows. Any stored capacity above that
						' outflow becomes blocked, and the link demands are replaced by those
						' targets.
						Dim ans = prioNodeId.ComputeFlow(ticksPerPrioNode, 1, parent)

						Dim vehsServedTodayWhenNotPrioritized As Double = ans.TotalOutflow
						Dim currentCapacities As Dictionary(Of StoplineBase, Double) = ans.TargetFlows

						Dim tmp As Integer = parent.Clock.CurrentTime + 1
						If storedReceivingCapacities(prioNodeId) > vehsServedTodayWhenNotPrioritized Then
							_blockingUpstreams(prioNodeId) = storedReceivingCapacities(prioNodeId) - vehsServedTodayWhenNotPrioritized
							storedReceivingCapacities(prioNodeId) = vehsServedTodayWhenNotPrioritized

							For Each link As StoplineBase In prioNodeId.links
								storedTurnRecievingInfluencesInVehPerHour(link) = currentCapacities(link)
							Next
						End If
					Else
						' With no share left, the whole stored capacity becomes blocked and the
						' link demands drop to 0.
						currentPCap = 0
						Dim tmp As Integer = parent.Clock.CurrentTime + 1
						If storedReceivingCapacities(prioNodeId) > 0 Then
							' all blocking vehicles so far
							_blockingUpstreams(prioNodeId) = storedReceivingCapacities(prioNodeId)
							storedReceivingCapacities(prioNodeId) = 0

							For Each link As StoplineBase In prioNodeId.links
								storedTurnRecievingInfluencesInVehPerHour(link) = 0
							Next
						End If
					End If

					' Adds what this approach actually took, so later shares split only what
					' remains.
					previousPCap += currentPCap
				Next

				' update capacities
				For Each node As Approach In parent.ConflictingApproaches
					For Each turn As StoplineBase In node.links
						turn._accumulatedDemand = storedTurnRecievingInfluencesInVehPerHour(turn)
					Next
					node.BaseOutFlow = storedReceivingCapacities(node)
				Next
			End If

		End Sub
	End Class
End Namespace
