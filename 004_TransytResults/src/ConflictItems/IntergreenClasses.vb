' Wraps the three kinds of signalled item that can conflict (links, traffic streams and pedestrian
' crossings) behind one abstract node. Each node exposes the signal phases that serve it, the
' bended paths leaving it, and a flag that forces a large distance. The shared factory methods
' pick the subclass. Link and crossing nodes re-read their phases and paths from the wrapped item
' on each access, whereas a stream node fixes both lists when it is built. Each node also keeps a
' list of nodes it meets only through a give way, which the intergreen builder checks in both
' directions to skip an intergreen.
Imports TRANSYTDataModel.TRANSYTData


Namespace ConflictItems

	Friend MustInherit Class ConflictNode

		Protected Sub New()
		End Sub

		Public ReadOnly Property GivewayConflicts As IEnumerable(Of ConflictNode)
			Get
				Return _safeConflictPhases
			End Get
		End Property

		Public MustOverride ReadOnly Property Phases As IEnumerable(Of SignalPhase)
		Public MustOverride ReadOnly Property Downstreams As IEnumerable(Of IBendedPath)
		Public MustOverride ReadOnly Property AssumeLargeDistance As Boolean

		''' <summary>
		''' Add information that this link and other conflict only through a give way, so need no intergreen.
		''' </summary>
		Public Sub AddGivewayConflict(ByVal other As ConflictNode)
			' The list holds each other node at most once. These classes don't override Equals, so
			' Contains compares instances, and a second node wrapping the same link counts as a
			' separate entry. Only this node's list is changed, which is enough because the
			' builder checks both nodes' lists.
			If Not _safeConflictPhases.Contains(other) Then
				_safeConflictPhases.Add(other)
			End If

		End Sub

		Public Shared Function FromLink(ByVal linkIn As Link) As ConflictNode
			Return New LinkConflictNode(linkIn)
		End Function

		Public Shared Function FromTrafficStream(ByVal stream As TrafficStream) As ConflictNode
			' Unlike FromLink, phases and downstream paths are read once here and stored in the
			' node, so later changes to the stream don't show in it.
			Dim phaseList = GetPhases(stream)
			Return New StreamConflictNode(GetDownstreams(stream), phaseList)
		End Function

		Private Shared Function GetPhases(ByVal stream As TrafficStream) As ICollection(Of SignalPhase)
			' A stream not under signal control belongs to no phase, so the builder never picks it
			' up as a member of any phase.
			If Not stream.IsSignalControlled.Value Then Return New List(Of SignalPhase)
			' First phase if set, then the second phase only when phase 2 is enabled and set; the
			' list holds zero, one or two phases and no null.
			Return (If(stream.PhaseObj Is Nothing, New SignalPhase() {}, {stream.PhaseObj}).Concat(If(Not stream.Signals.Phase2Enabled.Value OrElse stream.Phase2Obj Is Nothing, New SignalPhase() {}, {stream.Phase2Obj}))).ToList()
		End Function

		Private Shared Function GetDownstreams(ByVal stream As TrafficStream) As ICollection(Of IBendedPath)
			Dim bs As New List(Of IBendedPath)
			For Each b In stream.DownstreamBendsObj
				' Each downstream bend set becomes its own path, so a stream turning two ways
				' yields two paths, each tested against the other node's paths.
				bs.Add(New TransytIntergreenCalculator.Intergreens.Model.ConnectionItem(b))
			Next

			Return bs
		End Function


		Public Shared Function FromCrossing(ByVal crossing As PedestrianCrossing) As ConflictNode
			Return New CrossingConflictNode(crossing)
		End Function


		'There is a determination of whether any 2 links
		'can give way to the other. These are 
		'the give way de-conflictors.
		Private ReadOnly _safeConflictPhases As List(Of ConflictNode) = New List(Of ConflictNode)()

	End Class

	Friend Class LinkConflictNode
		Inherits ConflictNode

		Public Sub New(ByVal linkIn As Link)
			linkItem = linkIn
		End Sub

		Public Overrides ReadOnly Property Phases As IEnumerable(Of SignalPhase)
			Get
				If Not linkItem.IsSignalControlled.Value Then Return New SignalPhase() {}
				' Rebuilt on every read with the same rules as the stream case, so the link's
				' current phase settings are used.
				Return (If(linkItem.PhaseObj Is Nothing, New SignalPhase() {}, {linkItem.PhaseObj}).Concat(If(Not linkItem.Signals.Phase2Enabled.Value OrElse linkItem.Phase2Obj Is Nothing, New SignalPhase() {}, {linkItem.Phase2Obj}))).ToArray()
			End Get
		End Property

		Public Overrides ReadOnly Property Downstreams As IEnumerable(Of IBendedPath)
			Get
				Dim bs As New List(Of IBendedPath)
				For Each bendSet In linkItem.DownstreamBendsObj
					' A new ConnectionItem is made for each bend set on every read, so two reads
					' give different path instances.
					bs.Add(New TransytIntergreenCalculator.Intergreens.Model.ConnectionItem(bendSet))
				Next

				Return bs
			End Get
		End Property

		Public Overrides ReadOnly Property AssumeLargeDistance As Boolean
			Get
				Return False
			End Get
		End Property

		Private linkItem As Link

	End Class

	Friend Class CrossingConflictNode
		Inherits ConflictNode


		Public Overrides ReadOnly Property Phases As IEnumerable(Of SignalPhase)
			Get
				' Unlike links and streams there is no signal-control check here; only null phases
				' and a disabled second phase are left out.
				Return (If(crossingItem.PhaseObj Is Nothing, New SignalPhase() {}, {crossingItem.PhaseObj}).Concat(If(Not crossingItem.Signals.Phase2Enabled.Value OrElse crossingItem.Phase2Obj Is Nothing, New SignalPhase() {}, {crossingItem.Phase2Obj}))).ToArray()
			End Get
		End Property

		Public Sub New(ByVal linkIn As PedestrianCrossing)
			crossingItem = linkIn
		End Sub

		Public ReadOnly Property Crossing As PedestrianCrossing
			Get
				Return crossingItem
			End Get
		End Property

		Public Overrides ReadOnly Property Downstreams As IEnumerable(Of IBendedPath)
			Get
				' A crossing gives exactly one path, built from the bends of its Netcon.
				Return New List(Of TransytIntergreenCalculator.Intergreens.Model.ConnectionItem) From {
						New TransytIntergreenCalculator.Intergreens.Model.ConnectionItem(crossingItem.Netcon.Bends)
						}.ToArray()
			End Get
		End Property

		Public Overrides ReadOnly Property AssumeLargeDistance As Boolean
			Get
				Return False
			End Get
		End Property

		Private crossingItem As PedestrianCrossing

	End Class

	Friend Class StreamConflictNode
		Inherits ConflictNode


		Public Overrides ReadOnly Property Phases As IEnumerable(Of SignalPhase)
			Get
				Return phase_out
			End Get
		End Property

		Public Overrides ReadOnly Property Downstreams As IEnumerable(Of IBendedPath)
			Get
				Return downstream_out
			End Get
		End Property


		Public Sub New(ByVal downstreamsIn As ICollection(Of IBendedPath), ByVal phasesIn As ICollection(Of SignalPhase))
			downstream_out = downstreamsIn
			phase_out = phasesIn
		End Sub

		Public Overrides ReadOnly Property AssumeLargeDistance As Boolean
			Get
				Return False
			End Get
		End Property

		Private downstream_out As ICollection(Of IBendedPath)
		Private phase_out As ICollection(Of SignalPhase)

	End Class

End Namespace
