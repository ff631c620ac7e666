' Distributes origin-destination demand onto links through the OD matrix's paths, then compares
' the resulting link flows with observed flows. Rebuild runs a fixed pipeline. It collects the
' distinct link names used by paths and copies demand into a square origin-by-destination grid. It
' scores each path as its calculated flow over its OD demand and spreads those scores onto the
' path's links. It sums them per origin, destination and link, then multiplies by demand to get
' per-link flows. Finally it divides observed by calculated flows. Each step clears and refills a
' private list or dictionary that later steps read, so the order inside Rebuild must be kept.
Namespace TRANSYT.ODMU

Public Class MatrixForODMU
    Implements FlowAllocation.ILinkFlowSource

    Private _dataFile As TRANSYT.DataFileNS.DataFileTransyt
    Private _odMatrix As TRANSYTDataModel.TRANSYTData.ODMatrix

    ''' <summary>
    ''' One entry per flow element, matching path and distinct link, with IndexValue 1 when the path
    ''' uses the link and 0 otherwise; BuildLinkFlowProportions looks these up.
    ''' </summary>
    Private _linkPathIndexes As New List(Of LinkPathIndex)
    ''' <summary>
    ''' Path flow divided by OD demand, one entry per flow element and each path sharing its from
    ''' and to locations.
    ''' </summary>
    Private _pathChoiceProportions As New List(Of PathChoiceProportion)
    ''' <summary>
    ''' Before CollapseRedundantLinkFlows this holds one entry per OD, path and used link;
    ''' afterwards it holds exactly one per OD and distinct link, which the Single() lookups in
    ''' UpdateAllLinkFlows depend on.
    ''' </summary>
    Private _linkFlowProportions As New List(Of LinkFlowProportion)

    ''' <summary>
    ''' Total PCU per hour on each distinct link, summed over all OD pairs.
    ''' </summary>
    Private _linkFlows As New Dictionary(Of String, FrameworkModelUnits.Flow.UnitFlowPCU)
    ''' <summary>
    ''' Observed over calculated flow per link, left at 1.0 for links without an observation.
    ''' </summary>
    Private _linkFlowRatios As New Dictionary(Of String, Single)

    ''' <summary>
    ''' Demand grid indexed (origin - 1)(destination - 1); FlowValues hands out this same list
    ''' instance, and BuildFromTos clears and refills it in place.
    ''' </summary>
    Private _flowValues As New List(Of List(Of Single))
    ''' <summary>
    ''' Distinct path item names in first-seen order across all paths; every later loop walks this
    ''' list.
    ''' </summary>
    Private _uniqueLinks As New List(Of String)

    Private Class LinkPathIndex
        Public Property Origin As String
        Public Property Destination As String
        Public Property PathName As String
        Public Property LinkName As String
        Public Property IndexValue As Integer

        Public Sub New(flowElementIn As TRANSYTDataModel.TRANSYTData.ODMatrixFlowMatrixFlowelement,
                       pathIn As TRANSYTDataModel.TRANSYTData.ODMatrixPathsPath,
                       linkNameIn As String,
                       indexValueIn As Integer)

            Origin = flowElementIn.FromLocation.Value
            Destination = flowElementIn.ToLocation.Value
            PathName = pathIn.UniqueID.Value
            LinkName = linkNameIn
            IndexValue = indexValueIn
        End Sub
    End Class

    Private Class PathChoiceProportion
        Public Property Origin As String
        Public Property Destination As String
        Public Property PathName As String
        Public Property ProportionValue As Single

        Public Sub New(flowElementIn As TRANSYTDataModel.TRANSYTData.ODMatrixFlowMatrixFlowelement,
                       pathIn As TRANSYTDataModel.TRANSYTData.ODMatrixPathsPath,
                       proportionIn As Single)

            Origin = flowElementIn.FromLocation.Value
            Destination = flowElementIn.ToLocation.Value
            PathName = pathIn.UniqueID.Value
            ProportionValue = proportionIn
        End Sub
    End Class

    Private Class LinkFlowProportion
        Public Property Origin As String
        Public Property Destination As String
        Public Property LinkName As String
        Public Property ProportionValue As Single

        Public Sub New(flowElementIn As TRANSYTDataModel.TRANSYTData.ODMatrixFlowMatrixFlowelement,
                       linkNameIn As String,
                       proportionIn As Single)

            Origin = flowElementIn.FromLocation.Value
            Destination = flowElementIn.ToLocation.Value
            LinkName = linkNameIn
            ProportionValue = proportionIn
        End Sub
    End Class

    ''' <summary>
    ''' Builds all cached values immediately, using the data file's current time segment as the
    ''' interval.
    ''' </summary>
    Public Sub New(dataFileIn As TRANSYT.DataFileNS.DataFileTransyt,
                   odMatrixIn As TRANSYTDataModel.TRANSYTData.ODMatrix)

        _dataFile = dataFileIn
        _odMatrix = odMatrixIn

        Rebuild(dataFileIn.TimeSegmentManager.CurrentTimeSegment)
    End Sub

    ''' <summary>
    ''' intervalIn drives the path proportions and link flows only; BuildFromTos always reads the
    ''' current time segment.
    ''' </summary>
    Public Sub Rebuild(intervalIn As Integer)
        '' First find unique set of links
        FindUniqueLinks()

        '' Build the matrix of flows
        BuildFromTos()

        '' And the indexes for path and link values
        BuildLinkPathIndexes()

        '' Find the link-path proportions
        BuildLinkPathProportions(intervalIn)

        '' Merge the link-path proportions into link flow proportions
        BuildLinkFlowProportions()
        ' Must run before UpdateAllLinkFlows, whose Single() lookup throws if an OD and link have
        ' zero or several proportion entries.
        CollapseRedundantLinkFlows()

        '' Finally, the link flows
        UpdateAllLinkFlows(intervalIn)

        '' Now compare with the observed flows
        UpdateAllLinkFlowRatios()
    End Sub

    Public Sub SetFlowValues(linkValuesIn As List(Of List(Of Single))) Implements FlowAllocation.ILinkFlowSource.SetFlowValues
        For Each flowElement As TRANSYTDataModel.TRANSYTData.ODMatrixFlowMatrixFlowelement In _odMatrix.FlowMatrix.Flowelements

            ' Location values are numbered from 1 and stored as text, so location "3" maps to row
            ' or column index 2.
            Dim originIndex As Integer = CInt(flowElement.FromLocation.Value) - 1
            Dim destinationIndex As Integer = CInt(flowElement.ToLocation.Value) - 1
            Dim flow As Single = linkValuesIn(originIndex)(destinationIndex)

            ' Only the first normal flow of the current time segment is overwritten, in per-hour
            ' units.
            Dim flowAndResults As TRANSYTDataModel.TRANSYTData.ODMatrixFlowMatrixFlowelementFlowsAndResultsNormalFlows = _
                        flowElement.GetFlowsAndResult(_dataFile.TimeSegmentManager.CurrentTimeSegment) _
                        .NormalFlowss.First()
            flowAndResults.NormalFlow.Value = New Cpdm.Units.FlowValue(
                                    flow, Cpdm.Units.Kind.Hours)
        Next

        ' The data file updater runs before Rebuild, so the rebuild reads the data file as that
        ' update leaves it.
        DataFileRules.RuleRegistry.DataFileUpdater.Update(_dataFile, False)

        Rebuild(_dataFile.TimeSegmentManager.CurrentTimeSegment)
    End Sub

    ''' <summary>
    ''' Default property returning a new dictionary of link name to summed proportion for one OD
    ''' pair. After the collapse step each link appears once per pair, so Add meets no duplicate
    ''' key; an unknown pair gives an empty dictionary.
    ''' </summary>
    Default Public ReadOnly Property GetLinkFlowProportionFor(ByVal originIn As String, ByVal destinationIn As String) As Dictionary(Of String, Single) Implements FlowAllocation.ILinkFlowSource.LinkFlowProportions
        Get
            GetLinkFlowProportionFor = New Dictionary(Of String, Single)

            For Each linkPair As LinkFlowProportion In _linkFlowProportions
                If linkPair.Origin = originIn AndAlso linkPair.Destination = destinationIn Then
                    GetLinkFlowProportionFor.Add(linkPair.LinkName, linkPair.ProportionValue)
                End If
            Next
        End Get
    End Property

    Public ReadOnly Property FlowValues As List(Of List(Of Single)) Implements FlowAllocation.ILinkFlowSource.FlowValues
        Get
            Return _flowValues
        End Get
    End Property

    ''' <summary>
    ''' Builds a new list on each read and, unlike UpdateAllLinkFlowRatios, keeps empty traffic
    ''' stream values.
    ''' </summary>
    Public ReadOnly Property PathItemsWithObservedFlows As List(Of String) Implements FlowAllocation.ILinkFlowSource.PathItemsWithObservedFlows
        Get
            PathItemsWithObservedFlows = New List(Of String)

            Dim observedFlowsColl As Core.ISchemaList(Of TRANSYTDataModel.TRANSYTData.ObservedFlowsObservedFlows) = _
                        _odMatrix.ObservedFlows.ObservedFlowss

            For Each observedFlow As TRANSYTDataModel.TRANSYTData.ObservedFlowsObservedFlows In observedFlowsColl
                PathItemsWithObservedFlows.Add(observedFlow.TrafficStream.Value)
            Next
        End Get
    End Property

    Public ReadOnly Property LinkFlowRatios As Dictionary(Of String, Single) Implements FlowAllocation.ILinkFlowSource.LinkFlowRatios
        Get
            Return _linkFlowRatios
        End Get
    End Property

    Public ReadOnly Property LinkFlows As Dictionary(Of String, FrameworkModelUnits.Flow.UnitFlowPCU) Implements FlowAllocation.ILinkFlowSource.LinkFlows
        Get
            Return _linkFlows
        End Get
    End Property

    ''' <summary>
    ''' Fills the demand grid from the current time segment, whatever interval was passed to
    ''' Rebuild.
    ''' </summary>
    Private Sub BuildFromTos()
        _flowValues.Clear()

        ' The node count is the rounded square root of the element count, so 16 flow elements give
        ' a 4 by 4 grid.
        Dim numberOfNodes As Integer = CInt(Math.Sqrt(_odMatrix.FlowMatrix.Flowelements.Count))

        '' Create space
        For originIndex As Integer = 1 To numberOfNodes
            Dim linkList As New List(Of Single)
            For destinationIndex As Integer = 1 To numberOfNodes

                ' Single() requires exactly one flow element for each origin and destination pair
                ' and throws otherwise.
                Dim flowValue As Double = _
                        (From element As TRANSYTDataModel.TRANSYTData.ODMatrixFlowMatrixFlowelement
                                In _odMatrix.FlowMatrix.Flowelements
                                Where element.FromLocation.Value = originIndex.ToString _
                                    And element.ToLocation.Value = destinationIndex.ToString _
                                Select element.GetFlowsAndResult(_dataFile.TimeSegmentManager.CurrentTimeSegment) _
                                    .NormalFlowss.First().NormalFlow.Value.hour).Single()

                linkList.Add(CType(flowValue, Single))
            Next

            _flowValues.Add(linkList)
        Next
    End Sub

    Private Sub BuildLinkPathIndexes()
        _linkPathIndexes.Clear()

        For Each flowElement As TRANSYTDataModel.TRANSYTData.ODMatrixFlowMatrixFlowelement In _
                    _odMatrix.FlowMatrix.Flowelements

            For Each path As TRANSYTDataModel.TRANSYTData.ODMatrixPathsPath In _odMatrix.Paths.Paths
                If path.FromLocation.Value = flowElement.FromLocation.Value AndAlso _
                            path.ToLocation.Value = flowElement.ToLocation.Value Then

                    For Each link As String In _uniqueLinks
                        ' A path that uses the link gets index 1 and others get 0, so each OD and
                        ' path pair gets one entry per distinct link.
                        If path.PathItems.ValueCsv.Contains(link) Then
                            _linkPathIndexes.Add(New LinkPathIndex(flowElement, path, link, 1))
                        Else
                            _linkPathIndexes.Add(New LinkPathIndex(flowElement, path, link, 0))
                        End If
                    Next
                End If
            Next
        Next
    End Sub

    Private Sub BuildLinkPathProportions(ByVal intervalIn As Integer)
        _pathChoiceProportions.Clear()

        For Each flowElement As TRANSYTDataModel.TRANSYTData.ODMatrixFlowMatrixFlowelement In _
                    _odMatrix.FlowMatrix.Flowelements

            For Each path As TRANSYTDataModel.TRANSYTData.ODMatrixPathsPath In _
                        _odMatrix.Paths.Paths

                If path.FromLocation.Value = flowElement.FromLocation.Value AndAlso _
                            path.ToLocation.Value = flowElement.ToLocation.Value Then

                    Dim pcuFlow As Double = _
                            flowElement.GetFlowsAndResult(intervalIn).NormalFlowss.First().NormalFlow.Value.hour

                    ' Zero demand is replaced by 0.1 so the division is never by zero; a path
                    ' carrying 0 then still scores 0.
                    If pcuFlow = 0.0 Then pcuFlow = 0.1

                    Dim pcuOption As Double = _
                            path.GetFlowsAndResultsItem(intervalIn).CalculatedTotalFlowPCU.Value.hour

                    ' Example: an OD demand of 200 with a path flow of 50 gives a proportion of
                    ' 0.25.
                    _pathChoiceProportions.Add(New PathChoiceProportion(flowElement, path, CSng(pcuOption / pcuFlow)))
                End If
            Next
        Next
    End Sub

    Private Sub BuildLinkFlowProportions()
        _linkFlowProportions.Clear()

        For Each flowElement As TRANSYTDataModel.TRANSYTData.ODMatrixFlowMatrixFlowelement In _
                    _odMatrix.FlowMatrix.Flowelements

            For Each path As TRANSYTDataModel.TRANSYTData.ODMatrixPathsPath In _odMatrix.Paths.Paths
                If path.FromLocation.Value = flowElement.FromLocation.Value AndAlso _
                            path.ToLocation.Value = flowElement.ToLocation.Value Then

                    ' Single() expects exactly one proportion per OD and path UniqueID, so two
                    ' paths sharing an ID for the same OD would throw.
                    Dim thisFlowProportion As Single = (From pathFlow As PathChoiceProportion In _pathChoiceProportions
                                                            Where pathFlow.Origin = flowElement.FromLocation.Value _
                                                                And pathFlow.Destination = flowElement.ToLocation.Value _
                                                                And pathFlow.PathName = path.UniqueID.Value() _
                                                            Select pathFlow.ProportionValue).Single()

                    For Each linkName As String In _uniqueLinks
                        If path.PathItems.ValueCsv.Contains(linkName) Then
                            ' Inside this branch the matching index is 1, so the stored value
                            ' equals the path proportion; the lookup still throws unless exactly
                            ' one index entry matches.
                            Dim linkIndex As Integer = (From linkIndexElement As LinkPathIndex
                                                            In _linkPathIndexes
                                                        Where linkIndexElement.Origin = flowElement.FromLocation.Value _
                                                            And linkIndexElement.Destination = flowElement.ToLocation.Value _
                                                            And linkIndexElement.PathName = path.UniqueID.Value() _
                                                            And linkIndexElement.LinkName = linkName _
                                                        Select linkIndexElement.IndexValue).Single()
                            _linkFlowProportions.Add(New LinkFlowProportion(flowElement, linkName, thisFlowProportion * linkIndex))
                        End If
                    Next
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Example: paths with proportions 0.25 and 0.75 that both use link A give A a single entry of
    ''' 1.0; a link no path of this OD uses gets 0, since an empty sum is 0.
    ''' </summary>
    Private Sub CollapseRedundantLinkFlows()
        '' Some of the paths will take on exactly the same link, so that the contributions need to be aggregated.
        Dim tempList As New List(Of LinkFlowProportion)
        For Each flowElement As TRANSYTDataModel.TRANSYTData.ODMatrixFlowMatrixFlowelement In _
                    _odMatrix.FlowMatrix.Flowelements
            For Each linkName In _uniqueLinks
                Dim proportions As IEnumerable(Of Single) = (From linkProportionElement As LinkFlowProportion
                    In _linkFlowProportions
                                                                Where linkProportionElement.Origin = flowElement.FromLocation.Value _
                                                                    And linkProportionElement.Destination = flowElement.ToLocation.Value _
                                                                    And linkProportionElement.LinkName = linkName _
                                                                Select linkProportionElement.ProportionValue)
                ' One entry is added for every flow element and every distinct link, which makes
                ' the later Single() lookups succeed.
                tempList.Add(New LinkFlowProportion(flowElement, linkName, proportions.ToArray().Sum()))
            Next
        Next
        ' The list is replaced rather than edited, so the per-path entries are dropped.
        _linkFlowProportions = tempList
    End Sub

    Private Sub UpdateAllLinkFlows(ByVal intervalIn As Integer)
        _linkFlows.Clear()

        For Each flowElement As TRANSYTDataModel.TRANSYTData.ODMatrixFlowMatrixFlowelement In _
                    _odMatrix.FlowMatrix.Flowelements

            ' Demand is read as PCU per hour for the given interval.
            Dim pcuFlowUnit As FrameworkModelUnits.Flow.UnitFlowPCU = _
                        flowElement.FlowsAndResultss(intervalIn).NormalFlowPCU.Value
            Dim pcuFlow As Double = pcuFlowUnit.hour
            For Each linkName In _uniqueLinks
                Dim linkProportion As Single = (From linkProportionElement As LinkFlowProportion In _linkFlowProportions
                                                    Where linkProportionElement.Origin = flowElement.FromLocation.Value _
                                                        And linkProportionElement.Destination = flowElement.ToLocation.Value _
                                                        And linkProportionElement.LinkName = linkName _
                                                    Select linkProportionElement.ProportionValue).Single()

                ' Each OD pair adds its share, so a link's flow is the sum over pairs; a
                ' proportion of 0.25 on 200 PCU/h adds 50.
                If _linkFlows.Keys.Contains(linkName) = True Then
                    _linkFlows(linkName) = New FrameworkModelUnits.Flow.UnitFlowPCU(
                                _linkFlows(linkName).hour + linkProportion * pcuFlow, Cpdm.Units.Kind.Hours)
                Else
                    _linkFlows.Add(linkName,
                                     New FrameworkModelUnits.Flow.UnitFlowPCU(linkProportion * pcuFlow, Cpdm.Units.Kind.Hours))
                End If
            Next
        Next
    End Sub

    Private Sub UpdateAllLinkFlowRatios()
        _linkFlowRatios.Clear()

        Dim observedFlowsColl As Core.ISchemaList(Of TRANSYTDataModel.TRANSYTData.ObservedFlowsObservedFlows) = _
                    _odMatrix.ObservedFlows.ObservedFlowss
        Dim internalFlows As New Dictionary(Of String, Double)
        For Each link As String In _uniqueLinks
            ' Every distinct link starts at ratio 1.0, which links without an observation keep.
            _linkFlowRatios.Add(link, 1.0F)
        Next

        For Each observedFlow As TRANSYTDataModel.TRANSYTData.ObservedFlowsObservedFlows In observedFlowsColl
            ' Blank traffic streams are skipped; a repeated stream makes Dictionary.Add throw.
            If observedFlow.TrafficStream.Value <> "" Then internalFlows.Add(observedFlow.TrafficStream.Value, observedFlow.FlowValue.Value.hour)
        Next

        For index As Integer = 0 To internalFlows.Count - 1
            Dim observedFlowValue As Double = internalFlows.Values(index)
            Dim observedFlowKey As String = internalFlows.Keys(index)
            ' An observed stream that is not one of the distinct link names throws
            ' KeyNotFoundException here.
            Dim calculatedFlowValue As Double = _linkFlows.Item(observedFlowKey).hour
            ' Example: an observed 300 against a calculated 250 gives 1.2; a calculated flow of 0
            ' yields an infinite or NaN ratio from floating-point division.
            _linkFlowRatios.Item(observedFlowKey) = CType(observedFlowValue / calculatedFlowValue, Single)
        Next
    End Sub

    ''' <summary>
    ''' Order follows first appearance across paths and their items, which fixes the iteration order
    ''' of every later loop.
    ''' </summary>
    Private Sub FindUniqueLinks()
        _uniqueLinks.Clear()

        For Each path As TRANSYTDataModel.TRANSYTData.ODMatrixPathsPath In _
                    _odMatrix.Paths.Paths
            For Each pathItem As String In path.PathItems.ValueCsv
                If _uniqueLinks.Contains(pathItem) = False Then _uniqueLinks.Add(pathItem)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Only runs the data file updater; cached grids, proportions, flows and ratios stay unchanged
    ''' until Rebuild or SetFlowValues.
    ''' </summary>
    Public Sub Recalculate() Implements FlowAllocation.ILinkFlowSource.Recalculate
        DataFileRules.RuleRegistry.DataFileUpdater.Update(_dataFile, False)
    End Sub
End Class

End Namespace
