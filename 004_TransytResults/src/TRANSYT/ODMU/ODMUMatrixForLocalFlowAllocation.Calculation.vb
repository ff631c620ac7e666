Imports FRL = FrameworkModelUnits.Flow
Imports TFA = TransytFlowAllocation.AllocationNetwork
Imports TModel = TRANSYTDataModel.TRANSYTData
Imports Util = TRANSYTDataModel.Utilities

Namespace TRANSYT.ODMU
Partial Public Class ODMUMatrixForLocalFlowAllocation

    ''' <summary>
    ''' Location IDs in the order of the matrix locations. Row and column i of FlowValues, and
    ''' origin and destination i + 1 of the flow proportions, belong to the location at index i.
    ''' </summary>
    Private _locationIds As List(Of String)
    ''' <summary>
    ''' The normal PCU flow (per hour) each allocated path carries down its items.
    ''' </summary>
    Private _pathFlows As Dictionary(Of FlowAllocation.Paths.IPathAllocation, Double)

    Public Sub New(dataFileIn As DataFileNS.DataFileTransyt, odMatrixIn As TModel.ODMatrix)
        dataFileTransyt = dataFileIn
        odmatrix_TransytNetwork = odMatrixIn

        ReadMatrix()
        UpdateLocalFlowOptions()
    End Sub

    ''' <summary>
    ''' Writes the origin-destination flows into the matrix of the current time segment, brings
    ''' the file up to date, then allocates again and recalculates flows, ratios and proportions.
    ''' </summary>
    Public Sub SetFlowValues(values As List(Of List(Of Single))) Implements FlowAllocation.ILinkFlowSource.SetFlowValues
        Dim timeSegment As Integer = dataFileTransyt.TimeSegmentManager.CurrentTimeSegment
        For Each element As TModel.ODMatrixFlowMatrixFlowelement In odmatrix_TransytNetwork.FlowMatrix.Flowelements
            Dim originIndex As Integer = _locationIds.IndexOf(element.FromLocation.Value)
            Dim destinationIndex As Integer = _locationIds.IndexOf(element.ToLocation.Value)
            If originIndex < 0 OrElse destinationIndex < 0 Then Continue For

            element.GetFlowsAndResult(timeSegment).NormalFlowss.First().NormalFlow.Value = New Cpdm.Units.FlowValue(values(originIndex)(destinationIndex), Cpdm.Units.Kind.Hours)
        Next

        DataFileRules.RuleRegistry.DataFileUpdater.Update(dataFileTransyt, False)

        ReadMatrix()
        UpdateLocalFlowOptions()
    End Sub

    ''' <summary>
    ''' Brings the file up to date with the matrix as it now stands.
    ''' </summary>
    Public Sub Recalculate() Implements FlowAllocation.ILinkFlowSource.Recalculate
        DataFileRules.RuleRegistry.DataFileUpdater.Update(dataFileTransyt, False)
    End Sub

    ''' <summary>
    ''' Builds the allocation form of the matrix for the current time segment and reads its
    ''' origin-destination flows into FlowValues; a pair without a flow element reads 0.
    ''' </summary>
    Private Sub ReadMatrix()
        Dim timeSegment As Integer = dataFileTransyt.TimeSegmentManager.CurrentTimeSegment
        Dim matrixId As String = DirectCast(odmatrix_TransytNetwork, Core.IUniquelyIdentified).UniqueID.Value

        odmatrix = TransytFlowAllocation.AllocationNetwork.Factories.NetworkFactory.BuildAllocationWithSides(dataFileTransyt.TransytData, timeSegment).ODMatrices.Single(Function(allocationMatrix) allocationMatrix.Id = matrixId)
        localPathIds = (From path In odmatrix.Paths Select path.PathID).ToList()

        _locationIds = New List(Of String)
        For Each location As TModel.ODMatrixLocationsLocation In odmatrix_TransytNetwork.Locations.Locations
            _locationIds.Add(location.UniqueID.Value)
        Next

        _flowValues = New List(Of List(Of Single))
        For Each originId In _locationIds
            Dim row As New List(Of Single)
            For Each destinationId In _locationIds
                Dim flow As Single = 0
                For Each element As TModel.ODMatrixFlowMatrixFlowelement In odmatrix_TransytNetwork.FlowMatrix.Flowelements
                    If element.FromLocation.Value = originId AndAlso element.ToLocation.Value = destinationId Then
                        flow = CSng(element.GetFlowsAndResult(timeSegment).NormalFlowss.First().NormalFlow.Value.hour)
                        Exit For
                    End If
                Next
                row.Add(flow)
            Next
            _flowValues.Add(row)
        Next
    End Sub

    ''' <summary>
    ''' Reads the normal PCU flow each path was given by the allocation; every item along the
    ''' path carries that flow.
    ''' </summary>
    Private Sub CalculateDownStreamPathFlows()
        _pathFlows = New Dictionary(Of FlowAllocation.Paths.IPathAllocation, Double)
        For Each path As FlowAllocation.Paths.IPathAllocation In odmatrix.Paths
            _pathFlows.Add(path, path.Flow(Util.VehicleType.Kind0).pcu.hour)
        Next
    End Sub

    ''' <summary>
    ''' For each origin-destination pair, the share of its flow that crosses each path item: the
    ''' flows of the pair's paths through the item over the flows of all the pair's paths. Every
    ''' observed item has an entry, zero where none of the pair's paths cross it; a pair with no
    ''' allocated flow has no entries, so its flow is left as it is.
    ''' </summary>
    Private Sub CalculateLinkFlowProportions()
        linkFlowProportion = New Dictionary(Of Integer, Dictionary(Of Integer, Dictionary(Of String, Single)))

        For originIndex As Integer = 0 To _locationIds.Count - 1
            linkFlowProportion.Add(originIndex + 1, New Dictionary(Of Integer, Dictionary(Of String, Single)))
            For destinationIndex As Integer = 0 To _locationIds.Count - 1
                Dim proportions As New Dictionary(Of String, Single)
                Dim pairPaths = (From path In _pathFlows.Keys
                                 Where path.Origin IsNot Nothing AndAlso path.Destination IsNot Nothing _
                                     AndAlso path.Origin.Id = _locationIds(originIndex) _
                                     AndAlso path.Destination.Id = _locationIds(destinationIndex)).ToList()
                Dim pairFlow As Double = (From path In pairPaths Select _pathFlows(path)).Sum()

                If pairFlow > 0 Then
                    For Each item In _pathItemsWithObservedFlows
                        proportions(item) = 0
                    Next
                    For Each path In pairPaths
                        For Each pathItem In path.PathItems
                            If Not proportions.ContainsKey(pathItem.Id) Then proportions.Add(pathItem.Id, 0)
                            proportions(pathItem.Id) += CSng(_pathFlows(path) / pairFlow)
                        Next
                    Next
                End If

                linkFlowProportion(originIndex + 1).Add(destinationIndex + 1, proportions)
            Next
        Next
    End Sub

End Class
End Namespace
