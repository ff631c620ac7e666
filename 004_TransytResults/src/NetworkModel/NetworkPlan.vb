' Builds the signalised network model as one SignalizedNetwork per distinct whole-second link
' cycle time, and answers every lookup by searching those networks in list order. The constructor
' gathers all modelled links and groups them by cycle time. It then builds a temporary network
' over all links at a 100 s cycle to see which links are fed from upstream. Links that have no
' feeders inside their own cycle-time network, but do have them in the temporary one, are recorded
' in NetworkConnections with the upstream links and flow multipliers that fed them. The temporary
' network is disposed before the constructor returns, and Dispose releases the per-cycle networks.
Imports System.Collections.Generic
Imports SignalControl
Imports Cpdm.Units

Namespace NetworkModel
    Public Class NetworkPlan
        Implements INetworkModel

        ''' <summary>
        ''' Hands out the internal list itself, so callers see the same per-cycle networks that the
        ''' lookups search.
        ''' </summary>
        Public ReadOnly Property networks As System.Collections.Generic.ICollection(Of SignalizedNetwork) Implements INetworkModel.networks
            Get
                Return Me._networks
            End Get
        End Property
        Public ReadOnly Property links As System.Collections.Generic.ICollection(Of Approach) Implements INetworkModel.links
            Get
                ' A new list is built on each read by joining each network's links in network
                ' order, so editing it changes no network.
                Dim list_ As New List(Of Approach)
                For Each network In Me.networks
                    list_.AddRange(network.links)
                Next
                Return list_
            End Get
        End Property
        ''' <summary>
        ''' forceMinimise and timesegment are passed unchanged to every network build below.
        ''' </summary>
        Public Sub New(ByVal dataIn As TRANSYTDataModel.TRANSYTData.TRANSYTDATA, ByVal signalsIn As SignalPlan, forceMinimise As Boolean, timesegment As Integer)
            Me._data = dataIn
            Me._signals = signalsIn

            Dim allLinks_ As New List(Of TRANSYTDataModel.TRANSYTData.ILink)
            ' Plain links are gathered first, then each arm's traffic-stream path segments and
            ' feeder path segments, then pedestrian crossing links; this order decides the order
            ' of the cycle-time groups.
            For Each l As TRANSYTDataModel.TRANSYTData.Link In dataIn.Network.Links.Links
                allLinks_.Add(l)
            Next
            For Each arm As TRANSYTDataModel.TRANSYTData.Arm In dataIn.Network.Arms.Arms    ' scroll through all arms
                For Each ts As TRANSYTDataModel.TRANSYTData.TrafficStream In arm.TrafficStreams.TrafficStreams
                    For Each ps As TRANSYTDataModel.TRANSYTData.PathSegmentsPathSegment In ts.PathSegments.PathSegments
                        allLinks_.Add(CType(ps, TRANSYTDataModel.TRANSYTData.ILink)) ' save this link to list of links
                    Next
                    For Each ps As TransytResults.FeederPathSegment In ts.PathSegmentsFeeder.PathSegments
                        allLinks_.Add(ps) ' save this link to list of links
                    Next
                Next
            Next
            ' Pedestrian crossings add the entry and exit links of sides 0 and 1 only when
            ' pedestrian modelling is not excluded, so each crossing needs at least two sides.
            If dataIn.Network.NetworkOptions.TrafficOptions.Advanced.ExcludePedestrianModelling.IsFalse Then
                For Each pc In dataIn.Network.PedestrianCrossings.PedestrianCrossings
                    allLinks_.Add(pc.Sides.Item(0).EntryLink)
                    allLinks_.Add(pc.Sides.Item(0).ExitLink)
                    allLinks_.Add(pc.Sides.Item(1).EntryLink)
                    allLinks_.Add(pc.Sides.Item(1).ExitLink)
                Next
            End If

            ' seperate links into groups by cycletime
            Dim dictionary_ As New Dictionary(Of Integer, List(Of TRANSYTDataModel.TRANSYTData.ILink))
            For Each ilink_ In allLinks_
                ' Grouping uses the integer cycle time. For example, links at 90 and 120 give two
                ' groups, so two networks are built.
                Dim cycletimeInt_ As Integer = ilink_.Modelling.Advanced.CycleTime.Value
                If Not dictionary_.ContainsKey(cycletimeInt_) Then dictionary_.Add(cycletimeInt_, New List(Of TRANSYTDataModel.TRANSYTData.ILink))
                dictionary_(cycletimeInt_).Add(ilink_)
            Next

            ' get links to minimise
            Dim minimiseStoplinesIDs_ As New List(Of String)
            ' Minimise IDs are computed only when minimising is forced and there are at least two
            ' cycle-time groups; otherwise the list stays empty.
            If forceMinimise And dictionary_.Count > 1 Then
                ' GetMinimiseLinkIDs borrows _networks as scratch and leaves it empty, so it must
                ' run before _networks is assigned below.
                minimiseStoplinesIDs_ = GetMinimiseLinkIDs(dataIn, signalsIn, False, timesegment, allLinks_, dictionary_)
            End If
            ' The total queuing network is built with the minimise IDs. Afterwards the same list
            ' is refilled with every link Id of that network and reused for each per-cycle build.
            Dim allLinksIDs As New List(Of String)(minimiseStoplinesIDs_)

            ' create total queueing network (most common for fixed, variable, feeders)
            Dim totalQueuingNetwork As SignalizedNetwork = SignalModelBuilder.BuildModelParameters(dataIn, signalsIn, New Duration(100, Kind.Seconds), allLinks_, forceMinimise, allLinksIDs, timesegment)
            allLinksIDs.Clear()
            allLinksIDs.AddRange(totalQueuingNetwork.links.Keys)

            Me._networks = New List(Of SignalizedNetwork)
            ' One network is built per cycle-time group in the dictionary's key order, and that
            ' order also fixes which network wins in every lookup below.
            For Each cycleTime_ As Integer In dictionary_.Keys
                Dim network_ As SignalizedNetwork = SignalModelBuilder.BuildModelParameters(dataIn, signalsIn, New Duration(cycleTime_, Kind.Seconds), dictionary_(cycleTime_), forceMinimise, allLinksIDs, timesegment)
                Me._networks.Add(network_)
            Next

            ' Indexes every link of all per-cycle networks by Id; Dictionary.Add throws if two
            ' networks hold links with the same Id.
            Dim DictionaryForFinds_future As New Dictionary(Of String, Approach)
            For Each network_ In _networks
                For Each link_ In network_.links.Values
                    DictionaryForFinds_future.Add(link_.Id, link_)
                Next
            Next

            Me._networkConnections = New List(Of Tuple(Of Approach, List(Of Tuple(Of Approach, Double))))
            For Each network_ In Me._networks
                For Each link_ In network_.links.Values
                    ' A link gets a connection entry only when it has no upstream sources in its
                    ' own network but has some in the total network, meaning its feeders were cut
                    ' off by the split.
                    If link_.UpstreamSources.Count = 0 Then
                        Dim totalQueuingLink_ As Approach = totalQueuingNetwork.linksByID(link_.Id)
                        If totalQueuingLink_.UpstreamSources.Count > 0 Then
                            Dim list_ As New List(Of Tuple(Of Approach, Double))
                            For Each us In totalQueuingLink_.UpstreamSources
                                ' Each upstream link of the total network is mapped back to its
                                ' per-cycle instance; the indexer throws KeyNotFoundException if
                                ' that Id is in no per-cycle network.
                                Dim linkNew_ As Approach = DictionaryForFinds_future(us._upstreamLink.Id)
                                list_.Add(New Tuple(Of Approach, Double)(linkNew_, us.FlowMultiplier))
                            Next
                            ' The entry pairs the cut-off link with one (upstream link, flow
                            ' multiplier) tuple per upstream source, in the total network's source
                            ' order.
                            Me._networkConnections.Add(New Tuple(Of Approach, List(Of Tuple(Of Approach, Double)))(link_, list_))

                        End If
                    End If
                Next
            Next

            ' The total network serves only for comparison, so it is released here; Dispose does
            ' not touch it.
            totalQueuingNetwork.Dispose()

        End Sub
        ''' <summary>
        ''' Returns the Ids of links that lose their feeders when the model is split by cycle time,
        ''' together with the Ids of those feeders. It builds the same total and per-cycle networks
        ''' as the constructor, but the total network gets no ID list and minimising is off, and
        ''' every network it builds is disposed before it returns.
        ''' </summary>
        Private Function GetMinimiseLinkIDs(ByVal dataIn As TRANSYTDataModel.TRANSYTData.TRANSYTDATA,
                                  ByVal signalsIn As SignalPlan, forceMinimise As Boolean, timesegment As Integer, linksIn As List(Of TRANSYTDataModel.TRANSYTData.ILink), linksByCycleTime As Dictionary(Of Integer, List(Of TRANSYTDataModel.TRANSYTData.ILink))) As List(Of String)


            ' create total queueing network (most common for fixed, variable, feeders)
            Dim totalQueuingNetwork As SignalizedNetwork = SignalModelBuilder.BuildModelParameters(dataIn, signalsIn, New Duration(100, Kind.Seconds), linksIn, False, New List(Of String), timesegment)
            ' Every link Id of the total network is passed to each per-cycle build.
            Dim allLinksIDs As New List(Of String)(totalQueuingNetwork.links.Keys)

            Me._networks = New List(Of SignalizedNetwork)
            For Each cycleTime_ As Integer In linksByCycleTime.Keys
                ' This build uses the caller's forceMinimise, which the constructor passes as
                ' False.
                Dim network_ As SignalizedNetwork = SignalModelBuilder.BuildModelParameters(dataIn, signalsIn, New Duration(cycleTime_, Kind.Seconds), linksByCycleTime(cycleTime_), forceMinimise, allLinksIDs, timesegment)
                Me._networks.Add(network_)
            Next

            Dim DictionaryForFinds_future As New Dictionary(Of String, Approach)
            For Each network_ In _networks
                For Each link_ In network_.links.Values
                    DictionaryForFinds_future.Add(link_.Id, link_)
                Next
            Next

            ' Collects the Id of each cut-off link and of every link that fed it, in first-seen
            ' order without duplicates. For example, link B fed by A and C in the total network,
            ' but sourceless in its own group, yields B, A, C.
            Dim fachNames_ As New List(Of String)
            For Each network_ In Me._networks
                For Each link_ In network_.links.Values
                    If link_.UpstreamSources.Count = 0 Then
                        Dim totalQueuingLink_ As Approach = totalQueuingNetwork.linksByID(link_.Id)
                        If totalQueuingLink_.UpstreamSources.Count > 0 Then
                            If Not fachNames_.Contains(link_.Id) Then fachNames_.Add(link_.Id)
                            For Each us In totalQueuingLink_.UpstreamSources
                                Dim linkNew_ As Approach = DictionaryForFinds_future(us._upstreamLink.Id)
                                If Not fachNames_.Contains(linkNew_.Id) Then fachNames_.Add(linkNew_.Id)
                            Next
                        End If
                    End If
                Next
            Next

            ' All scratch networks are released and the list emptied, so the constructor starts
            ' from a fresh _networks.
            For Each network_ In Me._networks
                network_.Dispose()
            Next
            Me._networks.Clear()
            totalQueuingNetwork.Dispose()
            Return fachNames_
        End Function
        ''' <summary>
        ''' Releases only the per-cycle networks; the total queuing network was disposed in the
        ''' constructor.
        ''' </summary>
        Public Sub Dispose() Implements INetworkModel.Dispose
            For Each network_ In Me._networks
                network_.Dispose()
            Next
        End Sub

#Region " endregion"

        ''' <summary>
        ''' Returns the first match in network order, or Nothing when no network knows the link; the
        ''' other Find methods follow the same rule.
        ''' </summary>
        Public Function FindStopline(ByVal link As TRANSYTDataModel.TRANSYTData.ILink) As CtmLink Implements INetworkModel.FindStopline
            For Each network_ In Me._networks
                Dim stopline_ As CtmLink = network_.FindStopline(link)
                If stopline_ IsNot Nothing Then Return stopline_
            Next
            Return Nothing
        End Function
        Public Function FindStoplineByStream(ByVal stream As TRANSYTDataModel.TRANSYTData.TrafficStream) As CtmLink Implements INetworkModel.FindStoplineByStream
            For Each network_ In Me._networks
                Dim stopline_ As CtmLink = network_.FindStoplineByStream(stream)
                If stopline_ IsNot Nothing Then Return stopline_
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Looks up the stopline of the side's entry link.
        ''' </summary>
        Public Function FindStoplineBySide(ByVal side As TRANSYTDataModel.TRANSYTData.Side) As CtmLink Implements INetworkModel.FindStoplineBySide
            For Each network_ In Me._networks
                Dim stopline_ As CtmLink = network_.FindStopline(side.EntryLink)
                If stopline_ IsNot Nothing Then Return stopline_
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Same search as FindStoplineBySide, but keyed by the side's exit link.
        ''' </summary>
        Public Function FindStoplineByOppositeSide(ByVal side As TRANSYTDataModel.TRANSYTData.Side) As CtmLink Implements INetworkModel.FindStoplineByOppositeSide
            For Each network_ In Me._networks
                Dim stopline_ As CtmLink = network_.FindStopline(side.ExitLink)
                If stopline_ IsNot Nothing Then Return stopline_
            Next
            Return Nothing
        End Function
        Public Function FindLink(ByVal link As TRANSYTDataModel.TRANSYTData.ILink) As Approach Implements INetworkModel.FindLink
            For Each network_ In Me._networks
                Dim link_ As Approach = network_.FindLink(link)
                If link_ IsNot Nothing Then Return link_
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Builds a fresh list from each network's stopline values on every read.
        ''' </summary>
        Public ReadOnly Property stoplines As System.Collections.Generic.ICollection(Of CtmLink) Implements INetworkModel.stoplines
            Get
                Dim list_ As New List(Of CtmLink)
                For Each network In Me.networks
                    list_.AddRange(network.stoplines.Values)
                Next
                Return list_
            End Get
        End Property

        ''' <summary>
        ''' Builds a fresh list from each network's flare trees on every read.
        ''' </summary>
        Public ReadOnly Property FlareTrees As System.Collections.Generic.ICollection(Of StoplineNode) Implements INetworkModel.FlareTrees
            Get
                Dim list_ As New List(Of StoplineNode)
                For Each network In Me.networks
                    list_.AddRange(network.FlareTrees)
                Next
                Return list_
            End Get
        End Property

#End Region

#Region "objects ilink"

        ''' <summary>
        ''' Uses each network's default indexer rather than its linksByID; the first non-Nothing
        ''' result wins.
        ''' </summary>
        Public ReadOnly Property LinksUnmerged(ByVal id As String) As Approach Implements INetworkModel.LinksUnmerged
            Get
                For Each network_ In Me._networks
                    Dim link_ As Approach = network_(id)
                    If link_ IsNot Nothing Then Return link_
                Next
                Return Nothing
            End Get
        End Property
        ''' <summary>
        ''' As the default property, plan(id) searches each network's linksByID in order and returns
        ''' Nothing if none matches.
        ''' </summary>
        Default Public ReadOnly Property linksByID(ByVal id As String) As Approach Implements INetworkModel.linksByID

            Get
                Dim link_ As Approach
                For Each network_ In Me._networks
                    link_ = network_.linksByID(id)
                    If link_ IsNot Nothing Then Return link_
                Next
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Returns the first network's stopline with this Id, or Nothing.
        ''' </summary>
        Public ReadOnly Property stoplinesByID(ByVal id As String) As CtmLink Implements INetworkModel.stoplinesByID
            Get
                Dim stopline_ As CtmLink
                For Each network_ In Me._networks
                    stopline_ = network_.stoplinesByID(id)
                    If stopline_ IsNot Nothing Then Return stopline_
                Next
                Return Nothing
            End Get
        End Property
        Private _data As TRANSYTDataModel.TRANSYTData.TRANSYTDATA
        Private _signals As SignalPlan
        Public ReadOnly Property signals As SignalPlan Implements INetworkModel.signals
            Get
                Return Me._signals
            End Get
        End Property


#End Region

#Region "objects network"
        Private _networks As List(Of SignalizedNetwork)
        ''' <summary>
        ''' Reads only the first network's count, so it throws when there are no links and therefore
        ''' no networks.
        ''' </summary>
        Public ReadOnly Property NumberOfTimesegments As Integer Implements INetworkModel.NumberOfTimesegments
            Get
                Return _networks(0).TimesegmentCount
            End Get
        End Property
        ''' <summary>
        ''' Each entry is a cut-off link with a list of (upstream per-cycle link, flow multiplier)
        ''' tuples taken from the total network; it is filled only by the constructor.
        ''' </summary>
        Private _networkConnections As List(Of Tuple(Of Approach, List(Of Tuple(Of Approach, Double))))
        Public ReadOnly Property NetworkConnections As List(Of Tuple(Of Approach, List(Of Tuple(Of Approach, Double)))) Implements INetworkModel.NetworkConnections
            Get
                Return Me._networkConnections
            End Get
        End Property
#End Region

    End Class

End Namespace
