Imports Framework.DataModel
Imports Framework.DataModel.Types
Imports TRANSYTDataModel.TRANSYTData
Imports TRANSYT.DataFileNS
Imports Core
Imports SignalModel
Imports DataTypes
Imports TransytResults
Imports BendContracts
Imports App.TransytHelpers

Namespace Transyt.CycleTiming
Class CycleTimeCalculator

    ''' <summary>
    ''' Sets the cycle time of every link and traffic stream by spreading fixed times over
    ''' connections and give-way conflicts, then copies them to minor links and recomputes minimum
    ''' cycle times. A message box appears if the times do not settle within 100 passes.
    ''' </summary>
    Public Shared Sub CalculateCycleTimes(ByVal dataFile As DataFileTransyt)

        'Calculate the cycle time for all links and traffic streams and store in links/traffic stream models

        'First up by a semi-brute force approach!
        '- make an array of cycle times for all links and traffic streams
        '- traffic streams that go off network will take on the cycle time of the controller stream that
        '  they feed (lowest assumed cycle time)
        '- initialise all links/traffic stream's cycle time to the network cycle time
        '- set check signals to 1
        '- run the cycle time until check signals exceeds a set number. Each time, compare the link/traffic 
        '  stream's cycle time to the cycletimes of all links/traffic streams that have it as an upstream and
        '  adjust it to be less than this if required (if so increment check signals)

        'get all links on Stoplines
        Dim dictAllLinksForAStopline As New Dictionary(Of String, List(Of Link))

        For Each link As Link In dataFile.TransytData.Network.Links.Links

            ' Keying by the major link's UniqueID puts a major link and all its minor shared links
            ' in one list, and the major link is in that list too.
            Dim strStopline As String = GetMajorLink(link).UniqueID.Value

            If dictAllLinksForAStopline.ContainsKey(strStopline) = False Then

                dictAllLinksForAStopline.Add(strStopline, New List(Of Link))


            End If

            dictAllLinksForAStopline.Item(strStopline).Add(link)

        Next


        ' (need to initialise the controller stream times first)
        Dim networkCycleTime As Integer = dataFile.TransytData.Network.NetworkOptions.NetworkTimings.NetworkCycleTime.Value

        'go through controller stream and set times on all
        For Each cs As ControllerStream In dataFile.TransytData.Network.ControllerStreams.ControllerStreams

            Select Case cs.CycleTimeSource.Value

                Case CycleTimeSetting.CycleTimeSource.NetworkDefault
                    cs.CycleTime.Value = networkCycleTime

                Case CycleTimeSetting.CycleTimeSource.ControllerStream
                    Dim linkControllerStream As ControllerStream = dataFile.TransytData.Network.GetControllerStream(cs.CycleTimeControllerStream.Value)
                    ' This is a single pass in list order. A referenced stream on the network
                    ' default gives the network time; otherwise the copied value is whatever the
                    ' referenced stream holds at this point. A stream naming itself keeps its
                    ' current value.
                    If linkControllerStream IsNot Nothing AndAlso linkControllerStream.UniqueID.Value <> cs.UniqueID.Value Then cs.CycleTime.Value = If(linkControllerStream.CycleTimeSource.Value = CycleTimeSetting.CycleTimeSource.NetworkDefault, networkCycleTime, linkControllerStream.CycleTime.Value)

            End Select

        Next

        'Initialise crossings cycle time to link cycle time
        'all crossings on sides to network cycle time
        For Each pc As PedestrianCrossing In dataFile.TransytData.Network.PedestrianCrossings.PedestrianCrossings

            Dim signalHead As ControllerStream = dataFile.TransytData.Network.GetControllerStream(pc.Signals.ControllerStream.Value)

            For Each side As Side In pc.Sides

                ' Crossings take the controller stream values set above and take no part in the
                ' propagation below.
                If signalHead Is Nothing Then side.Modelling.Advanced.CycleTime.Value = networkCycleTime Else side.Modelling.Advanced.CycleTime.Value = signalHead.CycleTime.Value

            Next

        Next

        'how conflict list/dictionary works....
        '- dictionary links conflict objects (links, traffic streams ito links and traffic streams and conflicts which are the
        '  current maximum)
        '- dictionary links conflict objects (links, traffic streams ito links and traffic streams and the conflict objects with
        '  which they conflict
        '  (normally this would not be an issue as a given conflictlink/trafficstream can have multiple conflicts with others but
        '   the ones in list will each have at most one as they are links/traffic streams)
        '- sometimes we check the information in the lists and update the conflicts list otherwise we go through linked objects 
        '  directly. Ideally, stick to one approach to make easier to maintain - prefer checking the lists (and updating them) and
        '  go through linked objects as little as possible??

        'stores the confict as conflict list for quick lookup (links on object (stoplines and traffic streams))
        Dim dictConflictsLinks As New Dictionary(Of Object, StoplineGroup)

        'go through links and traffic streams with links/stop line ids pointing in adding the conflict to the dictionary/list
        'first with links
        For Each link As Link In dataFile.TransytData.Network.Links.Links

            Dim linkToUse As Link = GetMajorLink(link)

            ' Minor shared links map to their major link, so each stopline is one key. Each
            ' traffic stream gets a group of its own.
            If dictConflictsLinks.ContainsKey(linkToUse) = False Then

                dictConflictsLinks.Add(linkToUse, New StoplineGroup(linkToUse, dictAllLinksForAStopline(linkToUse.UniqueID.Value)))

            End If


        Next

        For Each arm As Arm In dataFile.TransytData.Network.Arms.Arms

            ' Add throws if the same traffic stream is listed twice.
            For Each trafficStream As TrafficStream In arm.TrafficStreams.TrafficStreams

                'object can only appear once (or of a require has a conflict it's been dealt with already)
                dictConflictsLinks.Add(trafficStream, New StoplineGroup(trafficStream))

            Next

        Next

        'put () in a dictionary for convenience - set initial cycle times

        Dim dictCycleTimes As New Dictionary(Of StoplineGroup, Integer)

        For Each conflictLink As StoplineGroup In dictConflictsLinks.Values

            If conflictLink.ModellingAdvancedAutoCycletime.Value = False Then

                Dim controllerStream As ControllerStream = dataFile.TransytData.Network.GetControllerStream(conflictLink.ModellingAdvancedCycleTimeControllerStream.Value)
                If controllerStream Is Nothing Then dictCycleTimes(conflictLink) = networkCycleTime Else dictCycleTimes(conflictLink) = controllerStream.CycleTime.Value

            End If

        Next

        Dim dictAllowDown As New Dictionary(Of StoplineGroup, Integer)

        For Each conflictLink As StoplineGroup In dictConflictsLinks.Values

            ' Groups with a set cycle time get priority 1000. A neighbour can offer at most 999,
            ' so these keep their time through the whole loop.
            If conflictLink.ModellingAdvancedAutoCycletime.Value = False Then

                'signal heads are special case as allowed down/up may be either true/false with cycle time set in network settings

                dictAllowDown.Add(conflictLink, 1000)

            Else

                ' Auto groups were skipped above, so Item assignment adds the key here. They start
                ' at the network time with priority 1, the lowest, so any neighbour can overwrite
                ' them.
                dictCycleTimes.Item(conflictLink) = networkCycleTime

                dictAllowDown.Add(conflictLink, 1)

            End If

        Next

        'and set links with auto time to be synchronised with controller stream if appropriate
        For Each conflictLink As StoplineGroup In dictConflictsLinks.Values

            If conflictLink.ModellingAdvancedAutoCycletime.Value = True Then

                Dim controllerStream = conflictLink.GetSignalControllerStream

                'link may not be controlled by a signal head at all so check it's not nothing
                If controllerStream IsNot Nothing Then

                    dictCycleTimes.Item(conflictLink) = controllerStream.CycleTime.Value
                    ' Auto groups on a signal take their controller stream's time and become fixed
                    ' at 1000, like manual ones.
                    dictAllowDown.Item(conflictLink) = 1000

                End If

            End If

        Next

        'now go to the conflict processing stage
        ' calculate flags to represent the effects of the upstream link/traffic stream
        ' loop through till no changes or limit exceeded
        Dim nLimit As Integer = 100
        Dim changedFlag As Boolean = False

        ' Priorities in dictAllowDown never fall during a pass. A group takes a neighbour's value
        ' only when that neighbour's adjusted priority is higher, or it climbs from 1 to 2.
        ' Priorities cannot pass 1000, so the loop settles once a full pass leaves every priority
        ' unchanged.
        Do

            changedFlag = False

            For Each link As StoplineGroup In dictConflictsLinks.Values

                Dim nSuggestedCyleTime As Integer = dictCycleTimes.Item(link)
                Dim nCheckSignals As Integer = dictAllowDown.Item(link)

                'find upstream objects for the stoppinglink
                For Each upstreamObject As IisConnectableObject In link.GetDownstreamConnections(dataFile)

                    If TypeOf upstreamObject Is Link Then

                        ' Connections may reach a minor link. Mapping it to its major link finds
                        ' the key used in dictConflictsLinks.
                        Dim upstreamLink As Link = GetMajorLink(upstreamObject)

                        Dim tmplink As StoplineGroup = dictConflictsLinks.Item(upstreamLink)

                        Dim nSuggestCyleTimeOfUpstreamLink As Integer = dictCycleTimes.Item(tmplink)

                        ' Only a group still at priority 1 (auto time, no signal) copies from
                        ' GetDownstreamConnections. The bump to 2 means it takes the first
                        ' differing time and ignores the rest. A priority of 2 yields -8 through a
                        ' connection and 1 through a conflict, so neither can lift anyone, and
                        ' low-priority times spread only here.
                        If nCheckSignals = 1 And nSuggestedCyleTime <> nSuggestCyleTimeOfUpstreamLink Then

                            nSuggestedCyleTime = nSuggestCyleTimeOfUpstreamLink
                            nCheckSignals += 1

                            changedFlag = True

                        End If

                    End If

                    If TypeOf upstreamObject Is TrafficStream Then

                        Dim upstreamTrafficStream As TrafficStream = upstreamObject

                        Dim tmplink As StoplineGroup = dictConflictsLinks.Item(upstreamTrafficStream)

                        Dim nSuggestCyleTimeOfUpstreamLink As Integer = dictCycleTimes.Item(tmplink)

                        If nCheckSignals = 1 And nSuggestedCyleTime <> nSuggestCyleTimeOfUpstreamLink Then

                            nSuggestedCyleTime = nSuggestCyleTimeOfUpstreamLink
                            nCheckSignals += 1

                            changedFlag = True

                        End If

                    End If

                Next

                For Each downstreamObject As IisConnectableObject In link.GetUpstreamConnections(dataFile)

                    If TypeOf downstreamObject Is Link Then

                        Dim downstreamLink As Link = GetMajorLink(downstreamObject)

                        ' Links still flagged minor shared after mapping are ignored as sources.
                        If downstreamLink.IsMinorShared.Value = True Then Continue For

                        Dim tmplink As StoplineGroup = dictConflictsLinks.Item(downstreamLink)

                        ' Priority from an object returned by GetUpstreamConnections drops by 10
                        ' per hop. A fixed group at 1000 gives 990 to its neighbour and 980 to the
                        ' next one, so the nearest fixed source wins.
                        Dim nCheckSignalsDownstream As Integer = dictAllowDown.Item(tmplink) - 10
                        Dim nSuggestCyleTimeOfDownstreamLink As Integer = dictCycleTimes.Item(tmplink)

                        If nCheckSignalsDownstream > nCheckSignals Then

                            nCheckSignals = nCheckSignalsDownstream
                            nSuggestedCyleTime = nSuggestCyleTimeOfDownstreamLink

                        End If

                    End If

                    If TypeOf downstreamObject Is TrafficStream Then

                        Dim downstreamTrafficStream As TrafficStream = downstreamObject

                        Dim tmplink As StoplineGroup = dictConflictsLinks.Item(downstreamTrafficStream)

                        Dim nCheckSignalsDownstream As Integer = dictAllowDown.Item(tmplink) - 10
                        Dim nSuggestCyleTimeOfDownstreamLink As Integer = dictCycleTimes.Item(tmplink)

                        If nCheckSignalsDownstream > nCheckSignals Then

                            nCheckSignals = nCheckSignalsDownstream
                            nSuggestedCyleTime = nSuggestCyleTimeOfDownstreamLink

                        End If

                    End If

                Next

                For Each conflictingObject As Object In link.GetControllingObjects(dataFile)


                    If TypeOf conflictingObject Is Link Then

                        Dim conflictContinueLink As Link = GetMajorLink(conflictingObject)
                        Dim tmplink As StoplineGroup = dictConflictsLinks.Item(conflictContinueLink)

                        ' A give-way conflict costs only 1. A controlling group at 990 passes 989
                        ' to the group that gives way to it, which beats a source two connection
                        ' hops away (980).
                        Dim nCheckSignalsConfliting As Integer = dictAllowDown.Item(tmplink) - 1
                        Dim nSuggestCyleTimeOfConflictingLink As Integer = dictCycleTimes.Item(tmplink)

                        If nCheckSignalsConfliting > nCheckSignals Then

                            nCheckSignals = nCheckSignalsConfliting
                            nSuggestedCyleTime = nSuggestCyleTimeOfConflictingLink

                        End If

                    ElseIf TypeOf conflictingObject Is TrafficStream Then

                        Dim conflictTrafficStream As TrafficStream = conflictingObject
                        Dim tmplink As StoplineGroup = dictConflictsLinks.Item(conflictTrafficStream)

                        Dim nCheckSignalsConfliting As Integer = dictAllowDown.Item(tmplink) - 1
                        Dim nSuggestCyleTimeOfConflictingLink As Integer = dictCycleTimes.Item(tmplink)

                        If nCheckSignalsConfliting > nCheckSignals Then

                            nCheckSignals = nCheckSignalsConfliting
                            nSuggestedCyleTime = nSuggestCyleTimeOfConflictingLink

                        End If

                    Else

                        ' GetControllingObjects only ever adds links and traffic streams.
                        Throw New NotImplementedException("Unknown Conflict Type")

                    End If

                Next

                ' This compares against the stored priority before the write below. A pass counts
                ' as changed whenever any priority moved.
                If dictAllowDown.Item(link) <> nCheckSignals Then changedFlag = True

                dictAllowDown.Item(link) = nCheckSignals

                ' Values are written back at once, so groups visited later in the same pass
                ' already see them.
                dictCycleTimes.Item(link) = nSuggestedCyleTime

            Next

            nLimit -= 1

        Loop While changedFlag And nLimit > 0

        ' nLimit is 0 after the 100th pass whether or not that pass changed anything.
        If nLimit = 0 Then MsgBox(Localisation.Translator.Translate("Warning - Problem finding cycle times for Links / Traffic Streams"))

        'now we have the cycle times - write them to the links
        For Each entry As KeyValuePair(Of StoplineGroup, Integer) In dictCycleTimes

            entry.Key.ModellingAdvancedCycletime.Value = entry.Value

        Next

        'set the cycle time of all minor links to the cycle time of the major link
        For Each link As Link In dataFile.TransytData.Network.Links.Links

            ' Each list includes the major link itself, so its own value is rewritten unchanged.
            ' Minor links were never keys, so this is where they get a time.
            If link.IsMinorShared.Value = False Then

                For Each linkMinor As Link In dictAllLinksForAStopline(link.UniqueID.Value)

                    linkMinor.Modelling.Advanced.CycleTime.Value = link.Modelling.Advanced.CycleTime.Value

                Next

            End If

        Next

        CalculateMinimumCycleTimes(dataFile)

    End Sub


    Private Shared Sub CalculateMinimumCycleTimes(dataFile As DataFileTransyt)

        'Get minimum cycle time

        Dim minimumMinimumPossibleCycleTime As Integer = 0
        Dim minimumAbsolutelyPossibleCycleTime As Integer = 0

        For Each controllerStream_ As ControllerStream In dataFile.TransytData.Network.ControllerStreams.ControllerStreams

            Dim interGreenString As String = controllerStream_.UseSequence.Value
            ' 9999 remains when no sequence has a positive total. That controller then sets the
            ' network absolute minimum to 9999 and leaves the shortest-sequence id empty.
            Dim nMinimumPossibleCycleTime As Integer = 9999
            Dim uniqueid As String = ""


            For Each stageSequence As StageSequence In controllerStream_.StageSequences.StageSequences

                'calculate the minimum cycle time for this sequence
                'Minimum cycle time = sum of all intergreens + sum of max(minimumtimes of stages) + sum of maxiumum times for moveable stages
                Dim maker As New SignalControllerModel(dataFile, controllerStream_)
                ' A new model is built for each sequence, so no stage data is shared between
                ' sequences.
                maker.ApplyStageSequence(stageSequence)
                Dim nMCT As Integer = maker.TotalStageTime()
                stageSequence.MinimumPossibleCycleTime.Value = nMCT

                'obtain lowest minimum cycle time for any sequence
                If stageSequence.MinimumPossibleCycleTime.Value < nMinimumPossibleCycleTime AndAlso stageSequence.MinimumPossibleCycleTime.Value > 0 Then

                    nMinimumPossibleCycleTime = stageSequence.MinimumPossibleCycleTime.Value
                    uniqueid = stageSequence.UniqueID.Value

                End If

            Next

            controllerStream_.SequenceWithShortestMinimumPossibleCycleTime.Value = uniqueid

            'check appropriate interstages - collect lowest minimum possible
            'set sequence to find cycle time

            If controllerStream_.UseMinimumCycleSequence.IsTrue = True Then

                ' The flag is cleared, so later runs keep this sequence even if another one
                ' becomes shorter.
                controllerStream_.UseSequence.Value = controllerStream_.SequenceWithShortestMinimumPossibleCycleTime.Value
                controllerStream_.UseMinimumCycleSequence.Value = False

            End If


            ' This looks up the sequence in use after any switch above. If none matches, the
            ' controller's MinimumPossibleCycleTime is left as it was and adds nothing to the
            ' network minimum.
            Dim stageSequence_ As StageSequence = controllerStream_.StageSequences.StageSequences.Where(Function(x) x.UniqueID.Value = controllerStream_.UseSequence.Value).FirstOrDefault

            If stageSequence_ IsNot Nothing Then

                controllerStream_.MinimumPossibleCycleTime.Value = stageSequence_.MinimumPossibleCycleTime.Value
                ' Network values are maxima over controllers, since one network cycle must fit
                ' every controller. Sequences in use at 64 and 88 give 88.
                minimumMinimumPossibleCycleTime = Math.Max(minimumMinimumPossibleCycleTime, controllerStream_.MinimumPossibleCycleTime.Value)

            End If

            ' This uses each controller's shortest sequence, not the one in use.
            minimumAbsolutelyPossibleCycleTime = Math.Max(minimumAbsolutelyPossibleCycleTime, nMinimumPossibleCycleTime)

        Next

        'store here - should store with the stage sequence - problem with shared controller streams
        dataFile.TransytData.Network.NetworkOptions.NetworkTimings.MinimumPossibleCycleTime.Value = minimumMinimumPossibleCycleTime
        dataFile.TransytData.Network.NetworkOptions.NetworkTimings.AbsoluteMinimumPossibleCycleTime.Value = minimumAbsolutelyPossibleCycleTime


    End Sub

    ''' <summary>
    ''' Returns the major link a minor shared link belongs to, or the link itself. The result is the
    ''' key for a stopline everywhere above.
    ''' </summary>
    Private Shared Function GetMajorLink(link As Link) As Link

        If link.MajorLinkObj IsNot Nothing Then

            Return link.MajorLinkObj

        Else

            Return link

        End If

    End Function

    ''' <summary>
    ''' One node of the propagation: either a major link with every link on its stopline, or a
    ''' single traffic stream. The constructors never set both. The properties read from the major
    ''' link or the stream only, never from minor links.
    ''' </summary>
    Private Class StoplineGroup

        Dim stoplineLink As Link = Nothing

        Dim stoplineTrafficStream As TrafficStream = Nothing


        Private linksOnStopline As List(Of Link)

        Public ReadOnly Property ModellingAdvancedCycleTimeControllerStream() As MetaString
            Get
                If stoplineLink IsNot Nothing Then
                    Return stoplineLink.Modelling.Advanced.CycleTimeControllerStream
                ElseIf stoplineTrafficStream IsNot Nothing Then
                    Return stoplineTrafficStream.Modelling.Advanced.CycleTimeControllerStream
                Else
                    Return Nothing
                End If
            End Get

        End Property

        Public ReadOnly Property ModellingAdvancedAutoCycletime As BoolDataItem
            Get
                If stoplineLink IsNot Nothing Then
                    Return stoplineLink.Modelling.Advanced.AutoCycleTime
                ElseIf stoplineTrafficStream IsNot Nothing Then
                    Return stoplineTrafficStream.Modelling.Advanced.AutoCycleTime
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Public ReadOnly Property ModellingAdvancedCycletime As IntNode
            Get
                If stoplineLink IsNot Nothing Then
                    Return stoplineLink.Modelling.Advanced.CycleTime
                ElseIf stoplineTrafficStream IsNot Nothing Then
                    Return stoplineTrafficStream.Modelling.Advanced.CycleTime
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Public ReadOnly Property Giveway As Boolean
            Get
                If stoplineLink IsNot Nothing Then
                    Return stoplineLink.IsGiveWay.Value
                ElseIf stoplineTrafficStream IsNot Nothing Then
                    Return stoplineTrafficStream.IsGiveWay.Value
                Else
                    Return False
                End If
            End Get
        End Property

        ''' <summary>
        ''' The list comes from dictAllLinksForAStopline and includes the major link itself.
        ''' </summary>
        Public Sub New(stoplineLinkIn As Link, allLinksOnStoplineIn As List(Of Link))

            stoplineLink = stoplineLinkIn
            linksOnStopline = allLinksOnStoplineIn

        End Sub

        Public Sub New(trafficstreamIn As TrafficStream)

            stoplineTrafficStream = trafficstreamIn

        End Sub

        Public Function GetSignalControllerStream() As ControllerStream

            If stoplineLink IsNot Nothing AndAlso stoplineLink.IsSignalControlled.Value = True Then

                Return stoplineLink.ControllerStreamObj

            ElseIf stoplineTrafficStream IsNot Nothing AndAlso stoplineTrafficStream.IsSignalControlled.Value = True Then

                Return stoplineTrafficStream.ControllerStreamObj

            Else

                Return Nothing

            End If

        End Function

        ''' <summary>
        ''' Returns what this group gives way to, collected over every link on the stopline. Minor
        ''' shared controlling links are replaced by their major link so they match dictionary keys.
        ''' Duplicates may appear, and they are harmless because only the highest priority counts.
        ''' </summary>
        Public Function GetControllingObjects(dataFile As DataFileTransyt) As ICollection(Of Object)

            Dim conflictingObjects As New List(Of Object)

            If stoplineLink IsNot Nothing Then

                'Get all giveway conflicts
                For Each link_ As Link In linksOnStopline

                    If link_.IsGiveWay.Value = True Then

                        For Each giveWayConflict As LinkGiveWayDataConflict In link_.GiveWayData.Conflicts

                            Select Case giveWayConflict.ControllingType.Value

                                Case ControllingTypeNode.ControllingKind.Link, ControllingTypeNode.ControllingKind.LinkShare

                                    Dim linkInConflict As Link = dataFile.TransytData.Network.FindLink(giveWayConflict.ControllingLink.Value)

                                    If linkInConflict IsNot Nothing Then

                                        ' If MajorLinkObj is Nothing, the conflict is dropped.
                                        If linkInConflict.IsMinorShared.Value Then linkInConflict = linkInConflict.MajorLinkObj

                                        If linkInConflict IsNot Nothing Then conflictingObjects.Add(linkInConflict)

                                    End If

                                Case ControllingTypeNode.ControllingKind.TrafficStream

                                    Dim trafficstreamInConflict As TrafficStream = dataFile.TransytData.Network.FindTrafficStream(New ArmTrafficStreamId(giveWayConflict.ControllingTrafficStream.Value))

                                    If trafficstreamInConflict IsNot Nothing Then

                                        conflictingObjects.Add(trafficstreamInConflict)

                                    End If

                                ' For a movement conflict, the stream the controlling movement
                                ' comes from is used.
                                Case ControllingTypeNode.ControllingKind.TrafficStreamMovement

                                    Dim trafficstreamInConflict As TrafficStream = dataFile.TransytData.Network.FindTrafficStream(New ArmTrafficStreamId(giveWayConflict.ControllingFromTrafficStream.Value))

                                    If trafficstreamInConflict IsNot Nothing Then

                                        conflictingObjects.Add(trafficstreamInConflict)

                                    End If

                            End Select

                        Next

                    End If

                Next

            End If

            ' A traffic stream that is not give-way returns an empty list.
            If stoplineTrafficStream IsNot Nothing Then

                If stoplineTrafficStream.IsGiveWay.Value = True Then

                    Select Case stoplineTrafficStream.GiveWayData.OpposedTraffic.Value

                        Case MetaEnumerationGiveWayDataMovementType.MetaEnumGiveWayDataMovementType.Movement

                            For Each movement As Movement In stoplineTrafficStream.GiveWayData.Movements

                                For Each movementConflict As MovementConflict In movement.Conflicts

                                    Select Case movementConflict.ControllingType.Value

                                        Case ControllingTypeNode.ControllingKind.Link, ControllingTypeNode.ControllingKind.LinkShare

                                            Dim linkInConflict As Link = dataFile.TransytData.Network.FindLink(movementConflict.ControllingLink.Value)

                                            If linkInConflict IsNot Nothing AndAlso linkInConflict.IsMinorShared.Value = True Then linkInConflict = linkInConflict.MajorLinkObj

                                            If linkInConflict IsNot Nothing Then

                                                conflictingObjects.Add(linkInConflict)

                                            End If

                                        Case ControllingTypeNode.ControllingKind.TrafficStream

                                            Dim trafficstreamInConflict As TrafficStream = dataFile.TransytData.Network.FindTrafficStream(New ArmTrafficStreamId(movementConflict.ControllingTrafficStream.Value))

                                            If trafficstreamInConflict IsNot Nothing Then

                                                conflictingObjects.Add(trafficstreamInConflict)

                                            End If

                                        Case ControllingTypeNode.ControllingKind.TrafficStreamMovement

                                            Dim trafficstreamInConflict As TrafficStream = dataFile.TransytData.Network.FindTrafficStream(New ArmTrafficStreamId(movementConflict.ControllingFromTrafficStream.Value))

                                            If trafficstreamInConflict IsNot Nothing Then

                                                conflictingObjects.Add(trafficstreamInConflict)

                                            End If

                                    End Select

                                Next

                            Next

                        Case MetaEnumerationGiveWayDataMovementType.MetaEnumGiveWayDataMovementType.AllTraffic

                            For Each allMovementsConflict As AllMovementsConflict In stoplineTrafficStream.GiveWayData.AllMovements.Conflicts

                                Select Case allMovementsConflict.ControllingType.Value

                                    Case ControllingTypeNode.ControllingKind.Link, ControllingTypeNode.ControllingKind.LinkShare

                                        Dim linkInConflict As Link = dataFile.TransytData.Network.FindLink(allMovementsConflict.ControllingLink.Value)

                                        If linkInConflict IsNot Nothing Then

                                            If linkInConflict IsNot Nothing AndAlso linkInConflict.IsMinorShared.Value = True Then linkInConflict = linkInConflict.MajorLinkObj

                                            If linkInConflict IsNot Nothing Then

                                                conflictingObjects.Add(linkInConflict)

                                            End If

                                        End If

                                    Case ControllingTypeNode.ControllingKind.TrafficStream

                                        Dim trafficstreamInConflict As TrafficStream = dataFile.TransytData.Network.FindTrafficStream(New ArmTrafficStreamId(allMovementsConflict.ControllingTrafficStream.Value))

                                        If trafficstreamInConflict IsNot Nothing Then

                                            conflictingObjects.Add(trafficstreamInConflict)

                                        End If

                                    Case ControllingTypeNode.ControllingKind.TrafficStreamMovement

                                        Dim trafficstreamInConflict As TrafficStream = dataFile.TransytData.Network.FindTrafficStream(New ArmTrafficStreamId(allMovementsConflict.ControllingFromTrafficStream.Value))

                                        If trafficstreamInConflict IsNot Nothing Then

                                            conflictingObjects.Add(trafficstreamInConflict)

                                        End If

                                End Select

                            Next

                        Case Else

                            ' Any opposed traffic type other than Movement or AllTraffic stops the
                            ' whole calculation.
                            Throw New NotImplementedException("Unknown Movement Type")

                    End Select

                End If

            End If

            Return conflictingObjects

        End Function

        ''' <summary>
        ''' Connections are gathered from all links on the stopline, so a minor link's connections
        ''' count for the whole group. Duplicates are possible.
        ''' </summary>
        Public Function GetUpstreamConnections(dataFile As DataFileTransyt) As ICollection(Of IisConnectableObject)

            Dim conflictingObjects As New List(Of IisConnectableObject)

            If stoplineLink IsNot Nothing Then

                For Each link_ As Link In linksOnStopline

                    For Each upstreamConnection As IConnectable In link_.Upstreams

                        If upstreamConnection.Upstream IsNot Nothing Then conflictingObjects.Add(upstreamConnection.Upstream)

                    Next

                Next

            End If

            If stoplineTrafficStream IsNot Nothing Then

                For Each upstreamConnection As IConnectable In stoplineTrafficStream.Upstreams

                    If upstreamConnection.Upstream IsNot Nothing Then conflictingObjects.Add(upstreamConnection.Upstream)

                Next

            End If

            Return conflictingObjects

        End Function

        Public Function GetDownstreamConnections(dataFile As DataFileTransyt) As ICollection(Of IisConnectableObject)

            Dim conflictingObjects As New List(Of IisConnectableObject)

            If stoplineLink IsNot Nothing Then

                For Each link_ As Link In linksOnStopline

                    For Each downstreamConnection As IConnectable In link_.Downstreams

                        If downstreamConnection.Downstream IsNot Nothing Then conflictingObjects.Add(downstreamConnection.Downstream)

                    Next

                Next

            End If

            If stoplineTrafficStream IsNot Nothing Then

                For Each downstreamConnection As IConnectable In stoplineTrafficStream.Downstreams

                    If downstreamConnection.Downstream IsNot Nothing Then conflictingObjects.Add(downstreamConnection.Downstream)

                Next

            End If

            Return conflictingObjects

        End Function

    End Class

End Class
End Namespace
