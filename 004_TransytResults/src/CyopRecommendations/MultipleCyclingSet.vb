' Keeps one multiple-cycling entry per controller stream of a TRANSYT network, each holding
' current, proposed and recommended cycling texts, and moves values between those texts and the
' network. Entries are matched by the stream's unique ID, and Add either overwrites one text on a
' matching entry or appends a new entry. Current texts come from each stream's sequence settings
' and recommended texts from a CYOP cycle run. SaveProposedToNetwork parses proposed texts back
' onto the streams.
Option Strict On

Imports System.Collections.Generic
Imports System.Linq
Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel.TRANSYTData
Imports TRANSYT_GUI.Controls.GraphCyopNs
Imports ActiveDataNavigation
Imports BendContracts

Namespace CyopRecommendations
	
Friend Class MultipleCyclingSet
	
	Private _items As List(Of NodeMultipleCycling)
	
	Private _dataFile As DataFileTransyt
	
	''' <summary>
	''' True only when every entry has a non-empty recommended text, so an empty set also reports
	''' True.
	''' </summary>
	Public ReadOnly Property RecommendationsExist() As Boolean
		Get
			For Each item As NodeMultipleCycling In Me.NodeMultipleCyclingItems
				If item.RecommendedMultipleCycling = "" Then
					Return False
				End If
			Next
			Return True
		End Get
	End Property
	
	''' <summary>
	''' True as soon as any entry's proposed text differs from its current text; an empty set gives
	''' False.
	''' </summary>
	Public ReadOnly Property proposedExist() As Boolean
		
		Get
			For Each item As NodeMultipleCycling In Me.NodeMultipleCyclingItems
				If Not item.CurrentMultipleCycling = item.ProposedMultipleCycling Then
					Return True
				End If
			Next
			Return False
		End Get
		
	End Property
	
	Public ReadOnly Property NodeMultipleCyclingItems() As List(Of NodeMultipleCycling)
		Get
			Return Me._items
		End Get
	End Property
	
	Public Sub CopyRecommendedToProposed()
		For Each item As NodeMultipleCycling In Me.NodeMultipleCyclingItems
			item.ProposedMultipleCycling = item.RecommendedMultipleCycling
		Next
	End Sub
	
	Public Sub CopyCurrentToProposed()
		For Each item As NodeMultipleCycling In Me.NodeMultipleCyclingItems
			item.ProposedMultipleCycling = item.CurrentMultipleCycling
		Next
	End Sub
	
	''' <summary>
	''' The element must wrap a ControllerStream or an ArgumentException is thrown. Only the text
	''' chosen by kind is written, so an existing entry keeps its other two texts.
	''' </summary>
	Private Sub Add(element As ActiveElement, kind As Priority, cyclingText As String)
		
		Dim stream As ControllerStream = TryCast(element.DataNode, ControllerStream)
		If stream Is Nothing Then
			Throw New ArgumentException("This only works with controller streams")
		End If
		Dim currentText As String = ""
		Dim proposedText As String = ""
		Dim recommendedText As String = ""
		Dim plotGraph As Boolean = True
		Dim uniqueId As String = stream.UniqueID.Value
		' Contains and IndexOf each scan the list linearly, so adding every stream costs time
		' quadratic in the stream count.
		If Me.Contains(uniqueId) Then
			Dim item As NodeMultipleCycling = Me.NodeMultipleCyclingItems(Me.IndexOf(uniqueId))
			Select Case kind
				Case Priority.Current
					item.CurrentMultipleCycling = cyclingText
					Exit Select
				Case Priority.Proposed
					item.ProposedMultipleCycling = cyclingText
					Exit Select
				Case Priority.Recommended
					item.RecommendedMultipleCycling = cyclingText
					Exit Select
			End Select
			plotGraph = Me.NodeMultipleCyclingItems(Me.IndexOf(uniqueId)).PlotGraph
		Else
			' A new entry gets only the chosen text, leaves the other two empty, and takes its
			' cycle time from the stream.
			Select Case kind
				Case Priority.Current
					currentText = cyclingText
					Exit Select
				Case Priority.Proposed
					proposedText = cyclingText
					Exit Select
				Case Priority.Recommended
					recommendedText = cyclingText
					Exit Select
			End Select
			Dim newItem As New NodeMultipleCycling(element, stream.UniqueID.Value, stream.CycleTime.Value, plotGraph, currentText, proposedText, recommendedText, False)
			Me.NodeMultipleCyclingItems.Add(newItem)
		End If
		
	End Sub
	
	''' <summary>
	''' Compares each entry's stream unique ID with the given one and returns the first match's
	''' position, or -1 when none matches. Throws if any entry's node is not a controller stream.
	''' </summary>
	Private Function IndexOf(uniqueId As String) As Integer
		For Each item As NodeMultipleCycling In Me.NodeMultipleCyclingItems
			Dim stream As ControllerStream = TryCast(item.Node.DataNode, ControllerStream)
			If stream Is Nothing Then
				Throw New ArgumentException("This only works with controller streams")
			End If
			If stream.UniqueID.Value = uniqueId Then Return Me.NodeMultipleCyclingItems.IndexOf(item)
		Next
		Return -1
	End Function
	
	Private Function Contains(uniqueId As String) As Boolean
		Return Not Me.IndexOf(uniqueId) = -1
	End Function
	
	Public Sub New(dataFileIn As DataFileTransyt, listIn As MultipleCyclingSet)
		Me.New(dataFileIn)
		' Previous entries are keyed by NodeName and looked up with stream unique IDs. A repeated
		' NodeName makes Dictionary.Add throw.
		Dim dictionary As New Dictionary(Of String, NodeMultipleCycling)()
		For Each item As NodeMultipleCycling In listIn.NodeMultipleCyclingItems
			dictionary.Add(item.NodeName, item)
		Next
		For Each stream As ControllerStream In dataFileIn.TransytData.Network.ControllerStreams.ControllerStreams
			Dim uniqueId As String = stream.UniqueID.Value
			' A stream already in the previous set keeps its proposed text. A stream new to the
			' network starts with proposed equal to current. Previous entries whose stream is gone
			' are dropped.
			If dictionary.ContainsKey(uniqueId) Then
				Dim existing As NodeMultipleCycling = dictionary(uniqueId)
				Dim multiplicity As CyclingMultiplicity.CyclingMultiplicityValue = stream.UseSequenceObj.MultipleCycling.Value
				Me.Add(New ActiveElement(Me._dataFile, stream, False), Priority.Current, CyclingMultiplicity.FormatCyclingMultiplicity(multiplicity))
				Me.Add(New ActiveElement(Me._dataFile, stream, False), Priority.Proposed, existing.ProposedMultipleCycling)
			Else
				Dim multiplicity2 As CyclingMultiplicity.CyclingMultiplicityValue = stream.UseSequenceObj.MultipleCycling.Value
				Me.Add(New ActiveElement(Me._dataFile, stream, False), Priority.Current, CyclingMultiplicity.FormatCyclingMultiplicity(multiplicity2))
				Me.Add(New ActiveElement(Me._dataFile, stream, False), Priority.Proposed, CyclingMultiplicity.FormatCyclingMultiplicity(multiplicity2))
			End If
		Next
	End Sub
	
	''' <summary>
	''' Current re-reads every stream and appends entries for streams not yet held. Proposed resets
	''' each proposed text to current. Recommended needs a cycle run.
	''' </summary>
	Public Sub RefreshFromSource(kind As Priority, Optional cycleRun As CycleRun = Nothing)
		Select Case kind
			Case Priority.Current
				For Each stream As ControllerStream In Me._dataFile.TransytData.Network.ControllerStreams.ControllerStreams
					Dim multiplicity As CyclingMultiplicity.CyclingMultiplicityValue = stream.UseSequenceObj.MultipleCycling.Value
					Me.Add(New ActiveElement(Me._dataFile, stream, False), kind, CyclingMultiplicity.FormatCyclingMultiplicity(multiplicity))
				Next
				Exit Select
			Case Priority.Proposed
				Me.CopyCurrentToProposed()
				Exit Select
			Case Priority.Recommended
				If cycleRun Is Nothing Then
					Throw New Exception("Error, No CYOP data passed in!")
				End If
				For Each item As NodeMultipleCycling In Me.NodeMultipleCyclingItems
					' Entries whose NodeName is absent from the run keep their earlier
					' recommendation and oversaturation flag.
					If cycleRun.nodes.ContainsKey(item.NodeName) Then
						item.RecommendedMultipleCycling = cycleRun.nodes(item.NodeName).CyclingStateName
						item.RecommendedOversaturated = cycleRun.nodes(item.NodeName).oversaturated
					End If
				Next
				Exit Select
		End Select
	End Sub
	
	''' <summary>
	''' Starts empty. The data file is the network that RefreshFromSource reads and
	''' SaveProposedToNetwork writes.
	''' </summary>
	Public Sub New(dataFileIn As DataFileTransyt)
		Me._items = New List(Of NodeMultipleCycling)()
		Me._dataFile = dataFileIn
	End Sub
	
	''' <summary>
	''' Each entry's NodeName is used to look up its controller stream, and the proposed text must
	''' parse as a cycling multiplicity.
	''' </summary>
	Public Sub SaveProposedToNetwork()
		For Each item As NodeMultipleCycling In Me.NodeMultipleCyclingItems
			Me._dataFile.TransytData.Network.GetControllerStream(item.NodeName).UseSequenceObj.MultipleCycling.Value = CyclingMultiplicity.ParseCyclingMultiplicity(item.ProposedMultipleCycling)
		Next
	End Sub
	
End Class
End Namespace
