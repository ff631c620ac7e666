' Holds a signalized traffic network of approaches (links), the stoplines that group them, and the
' source connections that feed flow from one approach to another, together with the run settings
' fixed at construction. Callers construct the object, then call Initialize, which runs
' LoadNetwork and then MergeIdenticalLinks. LoadNetwork wires links to stoplines and sources to
' both of their ends, derives averages and flow factors, and builds the flare trees. The merge
' passes then fold together links on the same stopline that behave identically, and keep an ID map
' so lookups by a merged-away ID reach the surviving link. The remaining public methods order
' stoplines so that each one comes after the stoplines that feed it.
Imports App.TransytHelpers
Imports Cpdm.Units
Imports SignalControl
Imports VehicleEmissions

Namespace NetworkModel
Partial Public Class SignalizedNetwork
    Implements INetworkModel

    ''' <summary>
    ''' Set only by the constructor; the network keeps the same plan for its whole life.
    ''' </summary>
    Private _signals As SignalPlan
    ''' <summary>
    ''' Live link set keyed by ID. Merges remove the absorbed link from it, so it only ever holds
    ''' surviving links.
    ''' </summary>
    Private _links As New Generic.Dictionary(Of String, Approach)
    ''' <summary>
    ''' Copy of the link map taken at the end of LoadNetwork, before any merge. Merges repoint
    ''' entries to the surviving link instead of removing them, so every original ID stays
    ''' resolvable through LinksUnmerged.
    ''' </summary>
    Private linksIndexedByID As New Generic.Dictionary(Of String, Approach)
    ''' <summary>
    ''' Stopline map keyed by ID; LoadNetwork makes it the caller's dictionary itself, not a copy.
    ''' </summary>
    Private _stoplinesByID As New Generic.Dictionary(Of String, CtmLink)

    Private stoplineHasNotBeenInvalidated As Boolean = True

    ''' <summary>
    ''' Total cycle duration; the constructor divides it by TimeSteps to get the length of one step.
    ''' </summary>
    Public ReadOnly CycleLength As Duration = Nothing

    ''' <summary>
    ''' Number of steps per cycle; -1 marks it as unset until the constructor runs.
    ''' </summary>
    Public ReadOnly TimeSteps As Integer = -1

    Public ReadOnly timeSegmentLength As Duration = Nothing

    Public ReadOnly UseChileanPdm As Boolean = False
    Public ReadOnly BusParams As DispersionParameters = Nothing
    Public ReadOnly TramParams As DispersionParameters = Nothing
    Public ReadOnly FuelParams As EmissionsModel = Nothing
    Public ReadOnly FlowScalingFactorVehicle As Double
    Public ReadOnly FlowScalingFactorPedestrian As Double
    Public ReadOnly CruiseScalingFactor As Double
    ''' <summary>
    ''' Derived in the constructor from CycleLength and TimeSteps rather than passed in.
    ''' </summary>
    Public ReadOnly StepsPerHour As Double = -1
    Public ReadOnly StepsPerSecond As Double = -1
    ''' <summary>
    ''' One step's duration, CycleLength / TimeSteps; for example 90 s over 90 steps gives 1 s.
    ''' </summary>
    Public ReadOnly TimestepLength As Duration
    Public ReadOnly TimesegmentCount As Integer = -1
    Public ReadOnly PedestrianValueOfDelay As Double = -1
    Public ReadOnly VehicleValueOfDelay As Double = -1
    Public ReadOnly VehicleValueOfStops As Double = -1
    Public ReadOnly DosThreshold As Integer = -1
    Public ReadOnly PcuLength As FrameworkModelUnits.UnitDistance = Nothing
    Public ReadOnly UseSimplifiedRandomPlusOversat As Boolean
    Public ReadOnly TxCPlatoonThreshold As Double = -1
    Public ReadOnly NetworkUsesLinkByLink As Boolean = False

    ''' <summary>
    ''' Built by StoplineNode.BuildPrunedNodes at the end of LoadNetwork; Nothing before that and
    ''' after Dispose.
    ''' </summary>
    Private _flareTrees As Generic.List(Of StoplineNode)

    Public ReadOnly Property signals As SignalPlan Implements INetworkModel.signals
        Get
            Return _signals
        End Get
    End Property

    Public ReadOnly Property links As Generic.IDictionary(Of String, Approach)
        Get
            Return _links
        End Get
    End Property

    ''' <summary>
    ''' Default property resolving any ID the network was loaded with, including links later merged
    ''' away, which map to the link that absorbed them. Returns Nothing for unknown IDs, and for
    ''' every ID before LoadNetwork, because the map starts empty.
    ''' </summary>
    Default Public ReadOnly Property LinksUnmerged(ByVal linkID As String) As Approach Implements INetworkModel.LinksUnmerged
        Get
            If linksIndexedByID.ContainsKey(linkID) = False Then
                Return Nothing
            Else
                Return linksIndexedByID.Item(linkID)
            End If
        End Get
    End Property

    Public ReadOnly Property stoplines As Generic.IDictionary(Of String, CtmLink)
        Get
            Return _stoplinesByID
        End Get
    End Property

    Private ReadOnly Property INetworkModel_NumberOfTimesegments As Integer Implements INetworkModel.NumberOfTimesegments
        Get
            Return TimesegmentCount
        End Get
    End Property

    ''' <summary>
    ''' Nothing until LoadNetwork has run.
    ''' </summary>
    Public ReadOnly Property FlareTrees As Generic.ICollection(Of StoplineNode) Implements INetworkModel.FlareTrees
        Get
            Return _flareTrees
        End Get
    End Property

    ''' <summary>
    ''' Exposes the live values, so the collection shrinks as merges remove links.
    ''' </summary>
    Private ReadOnly Property INetworkModel_links As Generic.ICollection(Of Approach) Implements INetworkModel.links
        Get
            Return _links.Values
        End Get
    End Property

    ''' <summary>
    ''' Looks up only surviving links: after a merge the absorbed link's ID gives Nothing here,
    ''' while LinksUnmerged gives the survivor.
    ''' </summary>
    Public ReadOnly Property linksByID(ByVal linkID As String) As Approach Implements INetworkModel.linksByID
        Get
            If _links.ContainsKey(linkID) = False Then
                Return Nothing
            Else
                Return _links(linkID)
            End If
        End Get
    End Property

    Private ReadOnly Property INetworkModel_stoplines As Generic.ICollection(Of CtmLink) Implements INetworkModel.stoplines
        Get
            Return _stoplinesByID.Values
        End Get
    End Property

    Public ReadOnly Property stoplinesByID(ByVal stoplineID As String) As CtmLink Implements INetworkModel.stoplinesByID
        Get
            If _stoplinesByID.ContainsKey(stoplineID) = False Then
                Return Nothing
            Else
                Return _stoplinesByID.Item(stoplineID)
            End If
        End Get
    End Property

    ''' <summary>
    ''' A null side gives Nothing; otherwise the lookup goes through FindStopline with the side's
    ''' entry link.
    ''' </summary>
    Public Function FindStoplineBySide(ByVal side As TRANSYTDataModel.TRANSYTData.Side) As CtmLink Implements INetworkModel.FindStoplineBySide
        If side Is Nothing Then
            Return Nothing
        Else
            Return FindStopline(side.EntryLink)
        End If
    End Function

    ''' <summary>
    ''' Same as FindStoplineBySide but uses the side's exit link.
    ''' </summary>
    Public Function FindStoplineByOppositeSide(ByVal side As TRANSYTDataModel.TRANSYTData.Side) As CtmLink Implements INetworkModel.FindStoplineByOppositeSide
        If side Is Nothing Then
            Return Nothing
        Else
            Return FindStopline(side.ExitLink)
        End If
    End Function


    ''' <summary>
    ''' Stores the run settings and derives the per-step rates, rejecting step sizes whose
    ''' steps-per-second value is not a whole number. It does not touch links or stoplines; those
    ''' arrive through Initialize or LoadNetwork.
    ''' </summary>
    Public Sub New(ByVal signalsIn As SignalPlan, ByVal cycletimeIn As Duration, ByVal timestepsIn As Integer, ByVal timesegmentLengthIn As Duration, ByVal numberOfTimesegmentsIn As Integer, ByVal UseChileanPDMIn As Boolean, ByVal busParamsIn As DispersionParameters, ByVal tramParamsIn As DispersionParameters, ByVal fuelParamsIn As EmissionsModel, ByVal flowScalingFactorVehicleIn As Double, ByVal flowScalingFactorPedestrianIn As Double, ByVal cruiseScalingFactorIn As Double, ByVal pedestrianValueOfDelayIn As Double, ByVal vehicleValueOfDelayIn As Double, ByVal vehicleValueOfStopsIn As Double, ByVal dosThresholdIn As Integer, ByVal pcuLengthIn As FrameworkModelUnits.UnitDistance, ByVal useSimplifiedRandomplusoversatIn As Boolean, ByVal txCPlatoonThresholdIn As Double, ByVal networkUsesLinkByLinkIn As Boolean)

        Me._signals = signalsIn
        Me.CycleLength = cycletimeIn

        Me.TimeSteps = timestepsIn
        Me.timeSegmentLength = timesegmentLengthIn

        Me.TimesegmentCount = numberOfTimesegmentsIn

        Me.UseChileanPdm = UseChileanPDMIn

        Me.BusParams = busParamsIn
        Me.TramParams = tramParamsIn

        Me.FuelParams = fuelParamsIn
        Me.FlowScalingFactorVehicle = flowScalingFactorVehicleIn
        Me.FlowScalingFactorPedestrian = flowScalingFactorPedestrianIn

        Me.CruiseScalingFactor = cruiseScalingFactorIn

        ' Example: a 90 s cycle (0.025 h) over 90 steps gives 0.025 / 90 hours per step, so 3600
        ' steps per hour; the next line likewise gives 1 step per second.
        Me.StepsPerHour = 1 / (Me.CycleLength.hour / Me.TimeSteps) 'hours per step then convert to steps per hour. 
        Me.StepsPerSecond = 1 / (Me.CycleLength.second / Me.TimeSteps) 'seconds per step then convert to steps per second. 
        Me.TimestepLength = Me.CycleLength / Me.TimeSteps

        ' Accepts only steps whose inverse is a whole number. A 0.5 s step (180 steps in a 90 s
        ' cycle) gives 2 and passes; a 2 s step gives 0.5, CInt rounds that to 0, and the
        ' constructor throws.
        If (1 / Me.TimestepLength.second) <> CInt(1 / Me.TimestepLength.second) Then
            Throw New System.Exception("Limitation: Step Size must be set to 1 second per step due to the giveway model.")
        End If

        ' Second check on the same condition, here on the derived StepsPerSecond value.
        If Me.StepsPerSecond <> CInt(Me.StepsPerSecond) Then
            Throw New System.Exception("Limitation: Step Size must be set to 1 second per step due to the giveway model.")
        End If

        Me.PedestrianValueOfDelay = pedestrianValueOfDelayIn
        Me.VehicleValueOfDelay = vehicleValueOfDelayIn
        Me.VehicleValueOfStops = vehicleValueOfStopsIn

        Me.DosThreshold = dosThresholdIn

        Me.PcuLength = pcuLengthIn

        Me.UseSimplifiedRandomPlusOversat = useSimplifiedRandomplusoversatIn

        Me.TxCPlatoonThreshold = txCPlatoonThresholdIn

        Me.NetworkUsesLinkByLink = networkUsesLinkByLinkIn

    End Sub

    ''' <summary>
    ''' Loading must come before merging: the merge passes rely on the wired sources and giveway
    ''' conflicts and on the linksIndexedByID snapshot that LoadNetwork creates.
    ''' </summary>
    Public Sub Initialize(ByVal linksIn As Generic.Dictionary(Of String, Approach), ByVal stoplinesIn As Generic.Dictionary(Of String, CtmLink), ByVal Giveways As Generic.List(Of LinkSource), ByVal linksToIgnoreInMergeTests As ICollection(Of String))

        LoadNetwork(linksIn, stoplinesIn, Giveways)
        MergeIdenticalLinks(linksToIgnoreInMergeTests)
    End Sub

    ''' <summary>
    ''' The order of steps matters. Links must be registered on their stoplines before sources are
    ''' wired, averages are computed and stopline values are derived. Flow factors and flare trees
    ''' need the complete graph, and the ID snapshot is taken last.
    ''' </summary>
    Public Sub LoadNetwork(ByVal linksIn As Generic.Dictionary(Of String, Approach), ByVal stoplinesIn As Generic.Dictionary(Of String, CtmLink), ByVal Giveways As Generic.List(Of LinkSource))

        ' Both dictionaries are held by reference, so later merges also remove entries from the
        ' caller's dictionaries.
        Me._links = linksIn
        Me._stoplinesByID = stoplinesIn

        ' Attaches each link to its own stopline; every later step reaches a stopline's links
        ' through this.
        For Each link In linksIn.Values
            link.Stopline.AddLink(link)
        Next

        ' Each LinkSource is registered on both ends: as a downstream source of its upstream link
        ' and as an upstream source of its downstream link.
        For Each giveway In Giveways
            giveway._upstreamLink.AddDownstreamSource(giveway)
            giveway._downstreamLink.AddUpstreamSource(giveway)
        Next

        ' Runs after all sources are wired, so each link's averages see its full set of
        ' connections.
        For Each Link In Me.links.Values
            Link.ComputeAverages()
        Next

        ' Stopline values are derived only once every link has been attached to them and has
        ' computed its averages.
        For Each Stopline In Me.stoplines.Values
            Stopline.UpdateDerivedValues()
        Next

        ' Only links on giveway stoplines are checked. Each of their conflict entries may gain
        ' extra conflict stoplines through AccountForNestedLinksSharingDownstreamLinks.
        For Each Link In Me.links.Values
            If Link.Stopline._isGiveway Then
                For Each usLink In Link.GivewayData.Conflicts
                    AccountForNestedLinksSharingDownstreamLinks(Link, usLink)
                Next
            End If
        Next

        ' Calls UpdateSourceFlowFactors only after all sources are in place; MergeIdenticalLinks
        ' calls it again once merging changes them.
        UpdateSourceFlowFactors()

        ' Flare trees are built from the fully wired network, before any merge.
        Me._flareTrees = StoplineNode.BuildPrunedNodes(Me)

        ' Snapshot of every original link ID, so merges can later redirect absorbed IDs to the
        ' link that absorbed them.
        Me.linksIndexedByID = New Generic.Dictionary(Of String, Approach)(Me._links)

    End Sub


    ''' <summary>
    ''' Compares every link on the giving link's stopline with every link on the controlling link's
    ''' stopline. When one downstream source of each leads to the same stopline, and that stopline's
    ''' Arrangement is LHSLinks, that stopline is added to the conflict entry's Conflicts. Returns
    ''' True if at least one was added.
    ''' </summary>
    Private Function AccountForNestedLinksSharingDownstreamLinks(ByVal link As Approach, ByVal Giveway As GivewayInfo) As Boolean
        Dim returnvalue As Boolean = False

        Dim upstreamText = link
        Dim upstreamNum = Giveway.ControllingLink
        Dim upstreamStopline = upstreamText.Stopline
        Dim upstreamNumStopline = upstreamNum.Stopline
        ' Four nested loops over both stoplines' links and their downstream sources; a shared
        ' target reached by several pairs is added once per matching pair.
        For Each textStartLink In upstreamStopline.Links
            For Each numStartLink In upstreamNumStopline.Links
                For Each textLink In textStartLink.DownstreamSources
                    Dim TextLinkStopline = textLink._downstreamLink.Stopline

                    For Each numLink In numStartLink.DownstreamSources
                        Dim NumLinkStopline = numLink._downstreamLink.Stopline
                        ' Targets are matched by stopline _id rather than by object.
                        If TextLinkStopline._id = NumLinkStopline._id AndAlso TextLinkStopline.Arrangement = LinkArrangement.LHSLinks Then
                            'There is a link that is a downstream link of two links which are in the same stopline,
                            'and that link comes off the LHS of the said stopline
                            Giveway.Conflicts.Add(NumLinkStopline)
                            returnvalue = True
                        End If
                    Next
                Next
            Next
        Next

        Return returnvalue
    End Function

    ''' <summary>
    ''' Disposes stoplines and flare trees, then drops the references. Afterwards links, stoplines
    ''' and FlareTrees return Nothing, and the public lookups that read those maps fail.
    ''' </summary>
    Public Sub Dispose() Implements INetworkModel.Dispose

        If _stoplinesByID Is Nothing = False Then
            For Each stopline In Me._stoplinesByID.Values
                stopline.Dispose()
            Next
        End If
        If _flareTrees Is Nothing = False Then
            For Each Flare As StoplineNode In _flareTrees
                Flare.Dispose()
            Next
        End If

        ' Cleared only after the stoplines have been disposed, since their disposal loop reads the
        ' same map.
        Me._links = Nothing
        Me._stoplinesByID = Nothing

        Me._flareTrees = Nothing

    End Sub

    ''' <summary>
    ''' Recomputes flow factors for every upstream source of every surviving link; it must run after
    ''' any change to the source graph.
    ''' </summary>
    Private Sub UpdateSourceFlowFactors()
        For Each link In Me.links.Values
            For Each source In link.UpstreamSources
                source.UpdateFlowFactors()
            Next
        Next
    End Sub

    ''' <summary>
    ''' Repeats both passes until neither changes anything. Each acceptance test handles at most one
    ''' pair per stopline per call, so a stopline with three identical links needs more than one
    ''' pass.
    ''' </summary>
    Private Sub MergeIdenticalLinks(ByVal linksToIgnoreInMergeTests As ICollection(Of String))

        Dim IsStoplinesChanged As Boolean

        ' A merge can make two other links identical, for example by giving them the same
        ' downstream sources, so the loop runs again whenever either pass changed something.
        Do
            IsStoplinesChanged = False

            ' Pass that merges links which share downstream targets, moving the absorbed link's
            ' upstream sources onto the survivor.
            For Each stopline In Me.stoplines.Values
                IsStoplinesChanged = IsStoplinesChanged Or AcceptanceTestMergeIdenticalLinks(stopline, linksToIgnoreInMergeTests)
            Next

            ' Pass that merges links which share upstream origins, moving the absorbed link's
            ' downstream sources onto the survivor.
            For Each stopline In Me.stoplines.Values
                IsStoplinesChanged = IsStoplinesChanged Or AcceptanceTestRemoveGiveways(stopline, linksToIgnoreInMergeTests)
            Next
        Loop While IsStoplinesChanged

        ' Sources were recreated or had proportions added during merging, so flow factors are
        ' recomputed once at the end.
        UpdateSourceFlowFactors()

    End Sub

    ''' <summary>
    ''' Merges the first pair of distinct links on this stopline that have matching downstream
    ''' sources and identical properties. It returns straight after a merge because the merge
    ''' changes the Links collection being enumerated.
    ''' </summary>
    Private Function AcceptanceTestMergeIdenticalLinks(ByVal stopline As CtmLink, ByVal linksToIgnoreInMergeTests As ICollection(Of String)) As Boolean

        ' Stoplines whose ID lacks the ArmTrafficStreamId separator are never merged.
        If ArmTrafficStreamId.HasSeparator(stopline._id) = False Then Return False

        ' Both orders of each pair are tried, so which link survives depends on the order of the
        ' Links collection.
        For Each Link1 In stopline.Links
            For Each Link2 In stopline.Links
                If (Link1.Id <> Link2.Id) Then
                    ' Only Link2, the link that gets absorbed, is checked against the ignore list.
                    ' An ignored link is therefore never removed, but it can still absorb another
                    ' link as Link1.
                    If linksToIgnoreInMergeTests.Contains(Link2.Id) Then Continue For
                    If LinksHaveIdenticalDownstreamSources(Link1, Link2) = False Then Continue For
                    If LinksAreIdentical(Link1, Link2) = False Then Continue For

                    ' Link1 survives and Link2 is disposed.
                    MergeLinks(Link1, Link2)
                    Return True
                End If
            Next
        Next

        Return False

    End Function

    ''' <summary>
    ''' Folds link2 into link1 for links whose downstream sources already match. Link2's upstream
    ''' sources are recreated on link1, its downstream proportions are added to link1's matching
    ''' sources, and every reference to link2 is removed or redirected.
    ''' </summary>
    Private Sub MergeLinks(ByVal link1 As Approach, ByVal link2 As Approach)

        ' Flow is combined before the sources are moved.
        link1.MergeFlow(link2)

        'Transfer UPSTREAM Sources, giveway properties and stoplines

        For Each Giveway In link2.UpstreamSources

            ' A new LinkSource copies every parameter of the old one and keeps its upstream end,
            ' but feeds link1 instead of link2.
            Dim NewGiveway = New LinkSource(Me, Giveway.FlowSudoProportion, Giveway._cruiseTime, Giveway._cruiseSpeed, Giveway._stationaryTime, Giveway._freeRunningSpeed, Giveway._pdmDispersalCoefficient, Giveway._pdmTravelTimeCoefficient, Giveway._busParams, Giveway._tramParams, Giveway._trafficType, Giveway._upstreamLink, link1)

            ' The old source is removed from its upstream link before the replacement is added, so
            ' that link does not feed both link1 and link2.
            Giveway._upstreamLink.RemoveDownstreamSource(Giveway)

            Giveway._upstreamLink.AddDownstreamSource(NewGiveway)
            link1.AddUpstreamSource(NewGiveway)

        Next

        ' LinksHaveIdenticalDownstreamSources already ensured each target here also has a source
        ' from link1, so the search below finds a match for every target.
        For Each Giveway In link2.DownstreamSources

            ' Only the first link1 source with the same downstream link receives the proportion.
            For Each g2 In link1.DownstreamSources
                If g2._downstreamLink.Equals(Giveway._downstreamLink) Then
                    g2.AddSudoProportion(Giveway)
                    Exit For
                End If
            Next

            ' Link2's downstream source is dropped from its target, leaving that target fed only
            ' by link1's now enlarged source.
            Giveway._downstreamLink.RemoveUpstreamSource(Giveway)

        Next

        ' Removes every conflict entry controlled by link2 from every giveway link in the network;
        ' copies of the collections are enumerated so entries can be removed mid-loop.
        For Each Stopline In Me.stoplines.Values
            Dim linkcollection = New Generic.List(Of Approach)(Stopline.Links)
            For Each link In linkcollection
                If link.GivewayData Is Nothing = False Then
                    For Each usLink In (New Generic.List(Of GivewayInfo)(link.GivewayData.Conflicts))
                        If usLink.ControllingLink.Equals(link2) Then
                            link.GivewayData.Conflicts.Remove(usLink)
                        End If
                    Next
                End If
            Next
        Next
        ' Enumerates a copy because RemoveUpstreamSource changes link2.UpstreamSources.
        For Each giveway In New Generic.List(Of LinkSource)(link2.UpstreamSources)
            link2.RemoveUpstreamSource(giveway)
        Next

        ' Removed from the live map only; linksIndexedByID keeps the ID and is repointed below.
        _links.Remove(link2.Id)
        link1.Stopline.RemoveLink(link2)

        ' Keys are gathered first because setting dictionary values while enumerating it would
        ' break the loop. Any key already redirected to link2 by an earlier merge is moved on to
        ' link1 too.
        Dim linksToChange As New Generic.List(Of String)
        For Each linkKeyValuePair In linksIndexedByID
            If linkKeyValuePair.Value.Id = link2.Id Then
                linksToChange.Add(linkKeyValuePair.Key)
            End If
        Next

        For Each linkKey In linksToChange
            linksIndexedByID(linkKey) = link1
        Next

        ' Disposed only after every reference to it has been removed or redirected.
        link2.Dispose()

    End Sub

    ''' <summary>
    ''' Same pattern as AcceptanceTestMergeIdenticalLinks, but the pair must share upstream origins,
    ''' and RemoveGiveway moves link2's downstream sources onto link1.
    ''' </summary>
    Private Function AcceptanceTestRemoveGiveways(ByVal stopline As CtmLink, ByVal linksToIgnoreInMergeTests As ICollection(Of String)) As Boolean

        If ArmTrafficStreamId.HasSeparator(stopline._id) = False Then Return False

        For Each Link1 In stopline.Links
            For Each Link2 In stopline.Links
                If (Link1.Id <> Link2.Id) Then
                    If linksToIgnoreInMergeTests.Contains(Link2.Id) Then Continue For
                    ' The required match here is on upstream sources, the reverse of the
                    ' downstream check in the other pass.
                    If LinksHaveIdenticalUpstreamSources(Link1, Link2) = False Then Continue For
                    If LinksAreIdentical(Link1, Link2) = False Then Continue For

                    RemoveGiveway(Link1, Link2)
                    Return True
                End If
            Next
        Next

        Return False
    End Function

    ''' <summary>
    ''' True when both links feed the same set of downstream links through sources that
    ''' GivewaysAreIdentical accepts. The count check and the membership check together compare the
    ''' target sets; each pair with the same target is then compared.
    ''' </summary>
    Private Function LinksHaveIdenticalDownstreamSources(ByVal link1 As Approach, ByVal link2 As Approach) As Boolean

        ' Different numbers of downstream sources rule out a merge straight away.
        If link1.DownstreamSources.Count <> link2.DownstreamSources.Count Then
            Return False
        Else
            Dim EndLinks As New Generic.List(Of Approach)
            For Each DownstreamSource In link1.DownstreamSources
                EndLinks.Add(DownstreamSource._downstreamLink)
            Next

            For Each DownstreamSource In link2.DownstreamSources
                If EndLinks.Contains(DownstreamSource._downstreamLink) = False Then
                    Return False
                End If
            Next
        End If

        ' Every pair of sources that share a target is compared, and a single mismatch returns
        ' False.
        For Each DownstreamSource1 In link1.DownstreamSources
            For Each DownstreamSource2 In link2.DownstreamSources
                If DownstreamSource1._downstreamLink.Equals(DownstreamSource2._downstreamLink) = False Then

                    Continue For

                Else 'found the matching end link, now test giveways

                    If Me.GivewaysAreIdentical(DownstreamSource1, DownstreamSource2) = False Then
                        Return False
                    End If

                End If
            Next
        Next

        Return True

    End Function

    ''' <summary>
    ''' Mirror of LinksHaveIdenticalDownstreamSources, matching sources by their upstream link
    ''' instead of their downstream link.
    ''' </summary>
    Private Function LinksHaveIdenticalUpstreamSources(ByVal link1 As Approach, ByVal link2 As Approach) As Boolean

        If link1.UpstreamSources.Count <> link2.UpstreamSources.Count Then
            Return False
        Else
            Dim StartLinks As New Generic.List(Of Approach)
            For Each UpstreamSource In link1.UpstreamSources
                StartLinks.Add(UpstreamSource._upstreamLink)
            Next

            For Each UpstreamSource In link2.UpstreamSources
                If StartLinks.Contains(UpstreamSource._upstreamLink) = False Then
                    Return False
                End If
            Next
        End If

        For Each UpstreamSource1 In link1.UpstreamSources
            For Each UpstreamSource2 In link2.UpstreamSources
                If UpstreamSource1._upstreamLink.Equals(UpstreamSource2._upstreamLink) = False Then

                    Continue For

                Else 'found the matching start link, now test giveways

                    If Me.GivewaysAreIdentical(UpstreamSource1, UpstreamSource2) = False Then
                        Return False
                    End If

                End If
            Next
        Next

        Return True

    End Function

    ''' <summary>
    ''' Normal and pedestrian flows compare cruise time and speed, while bus and tram flows compare
    ''' stationary time only. An unlisted flow type throws instead of returning False, which aborts the whole
    ''' merge pass.
    ''' </summary>
    Private Function GivewaysAreIdentical(ByVal Giveway1 As LinkSource, ByVal Giveway2 As LinkSource) As Boolean

        If Giveway1._trafficType <> Giveway2._trafficType Then Return False

        Select Case Giveway1._trafficType
            Case TrafficKind.Normal, TrafficKind.Pedestrian
                If (Giveway1._cruiseTime = Giveway2._cruiseTime) = False Then Return False
                If (Giveway1._cruiseSpeed = Giveway2._cruiseSpeed) = False Then Return False
            Case TrafficKind.Bus, TrafficKind.Tram
                If (Giveway1._stationaryTime = Giveway2._stationaryTime) = False Then Return False
            Case Else
                Throw New System.NotImplementedException("Unknown Traffic Type")
        End Select

        ' The flow multiplier is compared for every traffic type after the type-specific checks.
        If Giveway1.FlowMultiplier <> Giveway2.FlowMultiplier Then Return False

        Return True

    End Function

    ''' <summary>
    ''' Mirror of MergeLinks for links whose upstream sources already match. Link2's downstream
    ''' sources are recreated from link1, its upstream proportions go to link1's matching sources,
    ''' and link2 is then removed and its ID redirected.
    ''' </summary>
    Private Sub RemoveGiveway(ByVal link1 As Approach, ByVal link2 As Approach)

        ' Flow is combined before any source is moved, as in MergeLinks.
        link1.MergeFlow(link2)

        'Transfer DOWNSTREAM Sources, giveway properties and stoplines

        For Each Giveway In link2.DownstreamSources

            ' Same parameters as the old source, but the upstream end becomes link1 while the
            ' downstream end stays the same.
            Dim NewGiveway = New LinkSource(Me, Giveway.FlowSudoProportion, Giveway._cruiseTime, Giveway._cruiseSpeed, Giveway._stationaryTime, Giveway._freeRunningSpeed, Giveway._pdmDispersalCoefficient, Giveway._pdmTravelTimeCoefficient, Giveway._busParams, Giveway._tramParams, Giveway._trafficType, link1, Giveway._downstreamLink)

            Giveway._downstreamLink.RemoveUpstreamSource(Giveway)

            Giveway._downstreamLink.AddUpstreamSource(NewGiveway)
            link1.AddDownstreamSource(NewGiveway)

        Next

        ' The identical-upstream precondition ensures link1 has a source from each of these
        ' origins to take the proportion.
        For Each Giveway In link2.UpstreamSources

            For Each g2 In link1.UpstreamSources
                If g2._upstreamLink.Equals(Giveway._upstreamLink) Then
                    g2.AddSudoProportion(Giveway)
                    Exit For
                End If
            Next

            Giveway._upstreamLink.RemoveDownstreamSource(Giveway)

        Next

        For Each Stopline In Me.stoplines.Values
            Dim linkcollection = New Generic.List(Of Approach)(Stopline.Links)
            For Each link In linkcollection
                If link.GivewayData Is Nothing = False Then
                    For Each usLink In New Generic.List(Of GivewayInfo)(link.GivewayData.Conflicts)
                        If usLink.ControllingLink.Equals(link2) Then
                            link.GivewayData.Conflicts.Remove(usLink)
                        End If
                    Next
                End If
            Next
        Next
        ' Enumerates a copy because RemoveDownstreamSource changes link2.DownstreamSources.
        For Each giveway In New Generic.List(Of LinkSource)(link2.DownstreamSources)
            link2.RemoveDownstreamSource(giveway)
        Next

        _links.Remove(link2.Id)
        link1.Stopline.RemoveLink(link2)

        ' Repoints any original ID that resolved to link2, including IDs merged earlier, to link1.
        Dim linksToChange As New Generic.List(Of String)
        For Each linkKeyValuePair In linksIndexedByID
            If linkKeyValuePair.Value.Id = link2.Id Then
                linksToChange.Add(linkKeyValuePair.Key)
            End If
        Next

        For Each linkKey In linksToChange
            linksIndexedByID(linkKey) = link1
        Next

        link2.Dispose()

    End Sub

    ''' <summary>
    ''' Compares link settings, then giveway settings and conflicts, then checks that every giveway
    ''' link in the network treats the two links alike. Returns False at the first difference found.
    ''' </summary>
    Private Function LinksAreIdentical(ByVal link1 As Approach, ByVal link2 As Approach) As Boolean

        ' A link always counts as identical to itself.
        If link1.Id = link2.Id Then Return True

        If link1.CapacityFactor <> link2.CapacityFactor Then Return False

        If link1.FlowFactor <> link2.FlowFactor Then Return False

        If link1.CruiseSpeed <> link2.CruiseSpeed Then Return False

        If link1.Length <> link2.Length Then Return False

        If link1.QueueExcessLimit <> link2.QueueExcessLimit Then Return False
        If link1.DosExcessLimit <> link2.DosExcessLimit Then Return False

        If link1.DosLowLimit <> link2.DosLowLimit Then Return False
        If link1.IncludeInPi <> link2.IncludeInPi Then Return False


        If link1.StopWeighting <> link2.StopWeighting Then Return False
        If link1.DelayWeighting <> link2.DelayWeighting Then Return False

        ' Giveway settings are compared only when both links have GivewayData; if either lacks it,
        ' this block is skipped.
        If link1.GivewayData Is Nothing = False And link2.GivewayData Is Nothing = False Then

            If link1.GivewayData.MaxFlowOpposed <> link2.GivewayData.MaxFlowOpposed Then Return False
            If link1.GivewayData.MaxFlowUnopposed <> link2.GivewayData.MaxFlowUnopposed Then
                Return False
            End If
            If link1.GivewayData.PercentOpposed <> link2.GivewayData.PercentOpposed Then Return False
            If link1.GivewayData.OpposedByConflict1Only <> link2.GivewayData.OpposedByConflict1Only Then Return False

            If link1.GivewayData.CtmMaxFlowCongested <> link2.GivewayData.CtmMaxFlowCongested Then Return False

            ' Conflict lists must have equal size and, by Contains, the same entries; entries with
            ' the same controlling link ID must also agree on timing, opposition, slope and signal
            ' visibility.
            If link1.GivewayData.Conflicts.Count <> link2.GivewayData.Conflicts.Count Then Return False

            Dim inittestList As New Generic.List(Of GivewayInfo)

            For Each givewayInits1 In link1.GivewayData.Conflicts
                inittestList.Add(givewayInits1)
            Next

            For Each givewayInits2 In link2.GivewayData.Conflicts
                If inittestList.Contains(givewayInits2) = False Then Return False
            Next

            For Each giveway1 In link1.GivewayData.Conflicts
                For Each giveway2 In link2.GivewayData.Conflicts
                    If giveway1.ControllingLink.Id = giveway2.ControllingLink.Id Then
                        If giveway1.GivewayOffset <> giveway2.GivewayOffset Then Return False
                        If giveway1.GivewayDuration <> giveway2.GivewayDuration Then Return False
                        If giveway1.PercentOpposing <> giveway2.PercentOpposing Then Return False
                        If giveway1.Slope <> giveway2.Slope Then Return False
                        If giveway1.UpstreamSignalsVisible <> giveway2.UpstreamSignalsVisible Then Return False
                    End If
                Next
            Next

        End If

        ' Scans every giveway link in the network for how it gives way to link1 and link2, since
        ' merging changes what those links give way to.
        For Each Stopline In Me.stoplines.Values
            Dim linkcollection = New Generic.List(Of Approach)(Stopline.Links)
            For Each link In linkcollection
                If link.GivewayData Is Nothing = False Then
                    ' Links with no conflicts cannot refer to either link and are skipped.
                    If link.GivewayData.Conflicts.Count <= 0 Then Continue For
                    Dim usStoplines As New Generic.List(Of Approach)
                    For Each usLink In link.GivewayData.Conflicts
                        usStoplines.Add(usLink.ControllingLink)
                    Next

                    Dim link1Gives As Boolean = usStoplines.Contains(link1)
                    Dim link2Gives As Boolean = usStoplines.Contains(link2)

                    ' Giving way to exactly one of the two links means they act differently as
                    ' controllers, so they are not identical.
                    If link1Gives = False And link2Gives = False Then
                        Continue For
                    ElseIf link1Gives = True And link2Gives = False Then
                        Return False
                    ElseIf link1Gives = False And link2Gives = True Then
                        Return False
                    End If

                    ' When both links control the same giving link, the two conflict entries must
                    ' match field by field.
                    For Each usLink11 In link.GivewayData.Conflicts
                        For Each usLink22 In link.GivewayData.Conflicts
                            If usLink11.ControllingLink.Id = link1.Id And usLink22.ControllingLink.Id = link2.Id Then

                                If usLink11.GivewayOffset <> usLink22.GivewayOffset Then Return False
                                If usLink11.GivewayDuration <> usLink22.GivewayDuration Then Return False

                                If usLink11.PercentOpposing <> usLink22.PercentOpposing Then Return False
                                If usLink11.Slope <> usLink22.Slope Then Return False
                                If usLink11.UpstreamSignalsVisible <> usLink22.UpstreamSignalsVisible Then Return False

                            End If

                        Next
                    Next
                End If
            Next
        Next

        Return True
    End Function

    ''' <summary>
    ''' Groups stoplines into layers. Each pass collects every remaining stopline whose upstream
    ''' sources and giveway controllers are all in earlier layers. When a pass finds none, the
    ''' stoplines left over (those on loops) are ordered greedily and each becomes a group of one.
    ''' </summary>
    Public Function GetStoplineGroups() As Generic.List(Of Generic.List(Of CtmLink))

        Dim allstoplinesRemaining As New Generic.List(Of CtmLink)
        For Each Stopline In Me._stoplinesByID.Values
            allstoplinesRemaining.Add(Stopline)
        Next

        Dim listSortedFromClosestToGreatestDistacne As New Generic.List(Of CtmLink)

        Dim toReturn_Integer As New Generic.List(Of Generic.List(Of CtmLink))

' Each jump back here starts a new layer.
TakeFromFirst:

        Dim toReturn As New Generic.List(Of CtmLink)

        ' The check uses only earlier layers, because this pass's picks are added after the loop,
        ' so stoplines in one group never depend on each other.
        For Each stoplineToCheck In New Generic.List(Of CtmLink)(allstoplinesRemaining)
            If CountUnresolvedSources(stoplineToCheck, listSortedFromClosestToGreatestDistacne) = 0 Then
                toReturn.Add(stoplineToCheck)
            End If
        Next

        ' The layer is recorded as resolved before the next pass.
        listSortedFromClosestToGreatestDistacne.AddRange(toReturn)

        For Each stoplineToRemove In toReturn
            allstoplinesRemaining.Remove(stoplineToRemove)
        Next


        ' An empty pass means nothing more can be resolved, so no group is added and the layering
        ' stops.
        If toReturn.Count > 0 Then toReturn_Integer.Add(toReturn)

        If toReturn.Count > 0 Then
            GoTo TakeFromFirst
        End If

        ' OrderStoplines empties allstoplinesRemaining as it works; it is not read again here.
        Dim td_filledInGaps As Generic.List(Of CtmLink) = OrderStoplines(allstoplinesRemaining)
        For Each Stopline In td_filledInGaps
            Dim addline As New Generic.List(Of CtmLink)
            addline.Add(Stopline)
            toReturn_Integer.Add(addline)
        Next

        Return toReturn_Integer

    End Function

    ''' <summary>
    ''' Orders every stopline greedily, working on a fresh list so the stopline map itself is
    ''' unchanged.
    ''' </summary>
    Public Function GetOrderedStoplines() As Generic.List(Of CtmLink)

        Dim allstoplinesRemaining As New Generic.List(Of CtmLink)
        For Each Stopline In Me._stoplinesByID.Values
            allstoplinesRemaining.Add(Stopline)
        Next

        Return (OrderStoplines(allstoplinesRemaining))

    End Function

    ''' <summary>
    ''' Greedy ordering: each round picks the stopline with the lowest CountUnresolvedSources
    ''' against those already placed. The first one wins a tie. The argument list is emptied, since
    ''' each pick is removed from it.
    ''' </summary>
    Public Function OrderStoplines(ByVal stoplinesToOrder As Generic.List(Of CtmLink)) As Generic.List(Of CtmLink)

        Dim listSortedFromClosestToGreatestDistacne As New Generic.List(Of CtmLink)

TakeTheSecondStopline:

        ' Start value above any count expected here, so the first stopline checked becomes the
        ' candidate.
        Dim minDistanceBetweenLinks As Integer = 99999
        Dim currentEntryStopline As CtmLink = Nothing

        For Each stoplineToCheck In New Generic.List(Of CtmLink)(stoplinesToOrder)
            Dim ctd_ = CountUnresolvedSources(stoplineToCheck, listSortedFromClosestToGreatestDistacne)
            ' Strict less-than keeps the earliest stopline among equal counts.
            If ctd_ < minDistanceBetweenLinks Then
                minDistanceBetweenLinks = ctd_
                currentEntryStopline = stoplineToCheck
            End If
        Next

        ' The pick is moved from the input list to the result, so later rounds count it as
        ' resolved.
        If currentEntryStopline Is Nothing = False Then

            listSortedFromClosestToGreatestDistacne.Add(currentEntryStopline)
            stoplinesToOrder.Remove(currentEntryStopline)

        End If

        ' Runs until every stopline has been placed.
        If stoplinesToOrder.Count > 0 Then
            GoTo TakeTheSecondStopline
        End If

        Return listSortedFromClosestToGreatestDistacne
    End Function

    ''' <summary>
    ''' Counts a stopline's upstream sources, plus giveway controllers, whose stoplines are not yet
    ''' in the collection. A stopline with unresolved sources but none resolved gets 9000 extra, so
    ''' partly resolved stoplines come first. Example: three sources, none resolved, gives 9003; one
    ''' resolved and two not gives 2.
    ''' </summary>
    Private Function CountUnresolvedSources(ByVal stopline As CtmLink, ByVal collection As Generic.List(Of CtmLink)) As Integer

        Dim Distance As Integer = 0
        Dim hasValues As Boolean = False

        For Each link In stopline.Links
            For Each source In link.UpstreamSources
                ' Each source counts separately, so two links on one unresolved stopline add 2.
                If collection.Contains(source._upstreamLink.Stopline) = False Then
                    Distance += 1
                Else
                    hasValues = True
                End If
            Next
        Next

        ' The 9000 penalty depends only on upstream sources; giveway controllers are added
        ' afterwards without it.
        If Distance > 0 And hasValues = False Then
            Distance = Distance + 9000
        End If

        ' Giveway controllers count like upstream sources: a stopline is resolved only once the
        ' stoplines it gives way to are placed.
        For Each link In stopline.Links
            If link.GivewayData Is Nothing = False Then
                For Each source In link.GivewayData.Conflicts
                    If collection.Contains(source.ControllingLink.Stopline) = False Then
                        Distance += 1
                    End If
                Next
            End If
        Next

        Return Distance

    End Function

    ''' <summary>
    ''' Orders stoplines by the total number of upstream sources across their links, fewest first.
    ''' </summary>
    Private Class UpstreamCountComparer
        Implements Generic.IComparer(Of CtmLink)

        Private Function Compare(ByVal x As CtmLink, ByVal y As CtmLink) As Integer Implements Generic.IComparer(Of CtmLink).Compare

            Dim xCount As Integer = 0
            Dim yCount As Integer = 0

            For Each link In x.Links
                xCount += link.UpstreamSources.Count
            Next

            For Each link In y.Links
                yCount += link.UpstreamSources.Count
            Next

            ' Counts are summed source lists, so the difference stays far within Integer range.
            Return xCount - yCount

        End Function

    End Class

    ''' <summary>
    ''' Orders stoplines by the total number of downstream sources across their links, fewest first.
    ''' </summary>
    Private Class DownstreamCountComparer
        Implements Generic.IComparer(Of CtmLink)

        Private Function Compare(ByVal x As CtmLink, ByVal y As CtmLink) As Integer Implements Generic.IComparer(Of CtmLink).Compare

            Dim xCount As Integer = 0
            Dim yCount As Integer = 0

            For Each link In x.Links
                xCount += link.DownstreamSources.Count
            Next

            For Each link In y.Links
                yCount += link.DownstreamSources.Count
            Next

            ' A negative result puts x first, zero keeps them equal, and a positive result puts y
            ' first.
            Return xCount - yCount

        End Function

    End Class

End Class
End Namespace
