' Flattens the nested collections of a Network into arrays that report code can treat as single
' tables. Each function starts at the network and walks down through controller streams, links or
' traffic streams to collect one kind of child item. Items keep the parents' order and then the
' children's order. ToArray makes each result a snapshot taken at call time, and the filtered
' variants apply a predicate supplied by the caller.
Imports TRANSYTDataModel.TRANSYTData

Namespace TRANSYTDataModel
Partial Public Module ReportPartialHelpers
	''' <summary>
	''' Stage sequences from all controller streams end up in one array, with no record of which
	''' stream each one came from.
	''' </summary>
	Public Function GetStageSequences(network As Network) As ICollection(Of StageSequence)
		Return (From cs In network.ControllerStreams.ControllerStreams From ss In cs.StageSequences.StageSequences Select ss).ToArray
	End Function

	Public Function GetResultantStages(network As Network) As ICollection(Of ResultantStage)
		Return (From cs In network.ControllerStreams.ControllerStreams From rs In cs.Stages.Stages Select rs).ToArray
	End Function

	''' <summary>
	''' Walks three levels, stream then phase then green period, so the green periods of every phase
	''' of every stream are merged into one array.
	''' </summary>
	Public Function GetGreenPeriods(network As Network) As ICollection(Of GreenPeriod)
		Return (From cs In network.ControllerStreams.ControllerStreams From ss In cs.Phases.Phases From gp In ss.GreenPeriods.GreenPeriods Select gp).ToArray
	End Function

	''' <summary>
	''' Builds on GetTrafficStreams rather than reading the network directly, so lanes follow that
	''' function's stream order.
	''' </summary>
	Public Function GetTrafficStreamLanes(network As Network) As ICollection(Of TrafficStreamLanesLane)
		Return (From ts In GetTrafficStreams(network) From l In ts.Lanes.Lanes Select l).ToArray
	End Function

	Public Function GetLibraryStages(network As Network) As ICollection(Of LibraryStage)
		Return (From cs In network.ControllerStreams.ControllerStreams From ls In cs.StageLibrary.LibraryStages Select ls).ToArray
	End Function

	Public Function GetLinkSources(network As Network) As ICollection(Of LinkSources)
		' Links without sources are left out, so this can hold fewer entries than the network has
		' links.
		Return (From r In network.Links.Links.Where(Function(l) l.Sources IsNot Nothing) Select r.Sources).ToArray
	End Function

	Public Function GetLinkItemsByIndex(network As Network, index As Integer) As ICollection(Of TransytResults.LinkFlow)
		' One entry per link, in link order, each taken from that link's flows at the given index.
		Return (From link In network.Links.Links Select link.Flows.getFlowsObj(index)).ToArray
	End Function

	''' <summary>
	''' Gives one entry per link in link order, so position i matches the i-th link.
	''' </summary>
	Public Function GetLinkFlowsAdvanced(network As Network) As ICollection(Of LinkFlowsAdvanced)
		Return (From l In network.Links.Links Select l.Flows.Advanced).ToArray
	End Function

	Public Function GetLinkSignals(network As Network) As ICollection(Of LinkSignals)
		Return (From l In network.Links.Links Select l.Signals).ToArray
	End Function

	''' <summary>
	''' The filter runs once for each results entry of each link. For example, two links holding
	''' three entries each call it six times.
	''' </summary>
	Public Function GetFilteredLinkResults(network As Network, filter As Func(Of LinkResults, Boolean)) As ICollection(Of LinkResults)
		Return (From link In network.Links.Links From lr In link.Resultss Where filter(lr) Select lr).ToArray
	End Function

	Public Function GetLinkModelling(network As Network) As ICollection(Of LinkModelling)
		Return (From l In network.Links.Links Select l.Modelling).ToArray
	End Function

	''' <summary>
	''' Only network-level results are searched, so the filter never sees link results.
	''' </summary>
	Public Function GetFilteredNetworkResults(network As Network, filter As Func(Of NetworkResults, Boolean)) As ICollection(Of NetworkResults)
		Return (From lr In network.NetworkResultss Where filter(lr) Select lr).ToArray
	End Function

	Public Function GetLinkSourcesEntries(network As Network) As ICollection(Of LinkSourcesEntry)
		Return (From l In network.Links.Links Select l.Sources.Entry).ToArray
	End Function

	''' <summary>
	''' Merges the sources of every link into one array.
	''' </summary>
	Public Function GetLinkSourcesSources(network As Network) As ICollection(Of LinkSourcesSource)
		Return (From r In network.Links.Links From source In r.Sources.Sources Select source).ToArray
	End Function

	Public Function GetLinkGiveWayData(network As Network) As ICollection(Of LinkGiveWayData)
		' Only links that hold give-way data add it.
		Return (From r In network.Links.Links.Where(Function(link) link.GiveWayData IsNot Nothing) Select r.GiveWayData).ToArray
	End Function

	''' <summary>
	''' Gives one entry per traffic stream, in GetTrafficStreams order.
	''' </summary>
	Public Function GetTrafficStreamSources(network As Network) As ICollection(Of TrafficStreamSources)
		Return (From ts In GetTrafficStreams(network) Select ts.Sources).ToArray
	End Function
End Module
End Namespace
