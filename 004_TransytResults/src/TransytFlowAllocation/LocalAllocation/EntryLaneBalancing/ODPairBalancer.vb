Imports FrameworkModelUnits.Flow
Imports TransytFlowAllocation.AllocationNetwork
Imports Cpdm.Units

Namespace TransytFlowAllocation.LocalAllocation.EntryLaneBalancing
    ''' <summary>
    ''' Matrix of <see cref="BalancingPath">BalancingPaths</see>. Balances paths with the same OD pair, both directions.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class ODPairBalancer

        ''' <summary>
        ''' <see cref="BalancingPath">BalancingPaths</see> to be balanced
        ''' </summary>
        ''' <remarks></remarks>
        Protected _paths As IList(Of BalancingPath) = New List(Of BalancingPath)

        ''' <summary>
        ''' <see cref="BalancingPath">BalancingPaths</see> of this balancer
        ''' </summary>
        Public ReadOnly Property Paths As IList(Of BalancingPath)
            Get
                Return _paths
            End Get
        End Property

        Protected Function GetEligiblePaths() As IEnumerable(Of BalancingPath)
            ' Fixed paths are never selected, moved or averaged. The query runs again on each
            ' enumeration, so it follows the current Paths list.
            Return Paths.Where(Function(path) Not path.IsFixed)
        End Function

        Private _lastMinPath As BalancingPath

        ''' <summary>
        ''' Returns most minimum flow <see cref="BalancingPath">BalancingPath</see> contributing to this <see cref="ODPairBalancer">ODPairBalancer</see>
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function SelectNextPath() As BalancingPath

            ' Returns Nothing when there are no eligible paths. Ties in share keep list order, so
            ' with equal shares this and SelectHighestCostPath can return the same path.
            Dim eligiblePaths As IEnumerable(Of BalancingPath) = GetEligiblePaths()
            ' stop oscilliating flow in case where first entry balancing converge to same value, always return the other lane to avoid zero flow appearing 
            Dim min As BalancingPath = eligiblePaths.OrderBy(Function(path) path.CalculateFlowShare()).FirstOrDefault()
            ' BalancingPath does not override Equals, so this is a reference comparison with the
            ' path picked on the previous call.
            If min IsNot Nothing AndAlso min.Equals(_lastMinPath) Then
                ' is new min is the same as the last lawest path, return the next flow min, and place min as lower than the proximal maximum (to avoid alternating in the case of three entry lanes)
                Dim Index As Integer = eligiblePaths.Count - 1
                For i As Integer = 1 To Index

                    If eligiblePaths(i).CalculateFlowShare() <= min.CalculateFlowShare() Then
                        min = eligiblePaths(i)
                    End If
                    Exit For
                Next
            End If
            ' Remembered across calls, so each call changes state: call this once per step or the
            ' check above compares against the wrong previous pick.
            _lastMinPath = min
            Return min

        End Function

        ''' <summary>
        ''' Returns maximum flow <see cref="BalancingPath">BalancingPath</see> contributing to this <see cref="ODPairBalancer">ODPairBalancer</see>
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function SelectHighestCostPath() As BalancingPath
            ' With a single eligible path both selectors return it, which RebalanceOnce treats as
            ' nothing to move.
            Return GetEligiblePaths().OrderByDescending(Function(path) path.CalculateFlowShare()).FirstOrDefault()
        End Function

        ''' <summary>
        ''' Returns the sum of flows of all <see cref="BalancingPath">BalancingPath</see> contributing to this <see cref="ODPairBalancer"></see> which contains <paramref name="pathItem"></paramref>
        ''' </summary>
        ''' <param name="pathItem"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function SumFlowThroughItem(ByVal pathItem As ODMatrixPathItem) As FlowRate

            Dim paths = GetEligiblePaths()
            ' Throws instead of returning a sum when every path is fixed.
            If paths.Count = 0 Then Throw New InvalidOperationException("Balancer contains no eligible paths")

            Dim result As FlowRate = FlowRate.Zero

            For Each path As BalancingPath In (From candidate As BalancingPath In paths
                                               Where candidate.PathItems.Contains(pathItem))

                result += path.Flow
            Next

            Return result

        End Function

        ''' <summary>
        ''' Return the flow to be added to <paramref name="minPath">minPath</paramref> and taken from <paramref name="maxPath">maxPath</paramref>.
        ''' </summary>
        ''' <param name="minPath">Min path to gain respective flow</param>
        ''' <param name="maxPath">Second path to swap flows near min path</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function ComputeTransferFlow(ByVal minPath As BalancingPath, ByVal maxPath As BalancingPath) As FlowRate

            ' Nothing on either side means no transfer, not an error.
            If minPath Is Nothing Then Return FlowRate.Zero
            If maxPath Is Nothing Then Return FlowRate.Zero

            If maxPath.PathItems.Count = 0 Then
                Throw New ArgumentException(String.Format(Localisation.Translator.Translate("Path contains no links")))
            End If
            If minPath.PathItems.Count = 0 Then
                Throw New ArgumentException(String.Format(Localisation.Translator.Translate("Path contains no links")))
            End If
            ' determine the first common link between the min path and the second path
            ' determine flow of links (minus the avg flow of entrie minpath)
            ' determine flow of links (minus the avg flow of first common link of 2nd path)
            Dim uncommonArrivalLink As ODMatrixPathItem = maxPath.PathItems.FirstOrDefault(Function(link) link.IsConstrainedEntry)
            ' Same reference item rule as CalculateFlowShare: first constrained entry, else the
            ' first item.
            Dim otherLaneExitlink As ODMatrixPathItem = minPath.PathItems.FirstOrDefault(Function(link) link.IsConstrainedEntry)

            If uncommonArrivalLink Is Nothing Then uncommonArrivalLink = maxPath.PathItems.First
            If otherLaneExitlink Is Nothing Then otherLaneExitlink = minPath.PathItems.First
            If uncommonArrivalLink.AllocationPaths.Count = 0 Then Throw New InvalidOperationException()
            If otherLaneExitlink.AllocationPaths.Count = 0 Then Throw New InvalidOperationException()


            ' set flow adjustment between nextpath (non zero flow) and the other end of lastpath (zero flow)
            ' must attempt to equalize the entry flows
            Dim flow_of_pathlink_of_firstpath As Double = uncommonArrivalLink.AllocationPaths.Sum(Function(path) path.Flow.pcu.hour)
            Dim flow_of_pathlink_of_secondpath As Double = otherLaneExitlink.AllocationPaths.Sum(Function(path) path.Flow.pcu.hour)

            Dim vehicleflow_arrivaling_at_uncommonlink As Double = uncommonArrivalLink.SaturationFlow.hour
            Dim vehicleflow_arrivaling_at_otherlaneExitlink As Double = otherLaneExitlink.SaturationFlow.hour

            ' Saturation flows are floored at Double.Epsilon so the denominator below is never
            ' zero.
            vehicleflow_arrivaling_at_uncommonlink = Math.Max(uncommonArrivalLink.SaturationFlow.hour, Double.Epsilon)
            vehicleflow_arrivaling_at_otherlaneExitlink = Math.Max(otherLaneExitlink.SaturationFlow.hour, Double.Epsilon)

            ' x = (Smin*Fmax - Smax*Fmin)/(Smin + Smax) is the amount that makes (Fmax - x)/Smax
            ' equal (Fmin + x)/Smin. With both saturations at 1800 and item flows of 1000 and 400,
            ' x = 300, leaving 700 each. The cap at maxPath's flow keeps a positive transfer from
            ' exceeding what it carries; a negative result moves flow the other way. The result
            ' takes maxPath's PcuFactor.
            Return New FlowRate(New UnitFlowPCU(Math.Min((vehicleflow_arrivaling_at_otherlaneExitlink * flow_of_pathlink_of_firstpath - vehicleflow_arrivaling_at_uncommonlink * flow_of_pathlink_of_secondpath) / (vehicleflow_arrivaling_at_otherlaneExitlink + vehicleflow_arrivaling_at_uncommonlink), maxPath.Flow.pcu.hour), Kind.Hours), maxPath.Flow.PcuFactor)

        End Function


        ''' <summary>
        ''' Balances a single <see cref="BalancingPath">BalancingPth</see> by redistributing flow to minimum flow path
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub RebalanceOnce()
            Dim firstPath As BalancingPath = SelectNextPath()
            Dim secondPath As BalancingPath = SelectHighestCostPath()
            ' The same path as min and max means nothing to move; FlowRate.Zero is recorded
            ' as this step's transfer so HasNegligibleFlow does not see the previous step's value.
            If firstPath IsNot Nothing AndAlso firstPath.Equals(secondPath) Then
                ' record zero flow for this step
                _flow = FlowRate.Zero
                Return
            End If
            ' Both selectors use the same eligible set, so this arises only when there are no
            ' eligible paths.
            If secondPath Is Nothing Or firstPath Is Nothing Then

                ' record zero flow for this step
                _flow = FlowRate.Zero
                Return
            End If
            TransferFlow(firstPath, secondPath)
        End Sub


        Public Sub TransferFlow(ByVal minPath As BalancingPath, ByVal maxPath As BalancingPath)
            Dim total As FlowRate = FlowRate.Zero
            Dim flow As FlowRate = ComputeTransferFlow(minPath, maxPath)
            ' Min gains exactly what max loses, so the pair's combined flow is kept. Both paths
            ' must be non-fixed: a fixed path's setter drops the write and the total would change.
            If flow.pcu.hour <> 0 Then
                total += flow
                minPath.Flow += flow
                maxPath.Flow -= flow
            End If

            ' Recorded even when nothing moved, so HasNegligibleFlow always sees this step's
            ' transfer.
            _flow = total
        End Sub


        ''' <summary>
        ''' Returns flag to indicate whether no further <see cref="BalancingPath">BalancingPaths</see> can be balanced.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks>True when the flow transferred in the last step is zero or negligibly small.</remarks>
        Public Function HasNegligibleFlow() As Boolean
            ' Settled means a last transfer in (-Double.Epsilon, 1e-8] pcu/h. The initial _flow of
            ' -1 pcu/h lies outside, so each balancer takes at least one step; any negative
            ' transfer also counts as unsettled.
            Return _flow.pcu.hour > -Double.Epsilon And _flow.pcu.hour <= 0.00000001
        End Function


        ''' <summary>
        ''' Distributed results to non fixed path items.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub DistributeSummedFlow()
            '  Each path arriving at this location all use different paths to obtain their flow.
            '  Retreive corresponding pathItem for each balanced path through this location.
            '  For each pathItem that flow is derived from:
            '   - Obtain and sum constituent paths flows (only from paths using this pathItem).

            Dim eligiblePaths As IEnumerable(Of BalancingPath) = GetEligiblePaths()
            ' First calc sum of each distict pathItem of element paths of the balanced path
            Dim pathItems As New List(Of ODMatrixPathItem)

            For Each path As BalancingPath In eligiblePaths
                ' Checked up front because the reference-item lookups below need at least one
                ' item.
                If path.PathItems.Count < 1 Then
                    Throw New NotSupportedException(String.Format(Localisation.Translator.Translate("Path contains no links")))
                End If

                Dim pathItem As ODMatrixPathItem = path.PathItems.FirstOrDefault(Function(item) item.IsConstrainedEntry)

                If pathItem Is Nothing Then pathItem = path.PathItems.First

                ' One entry per distinct reference item, in the order first met.
                If Not pathItems.Contains(pathItem) Then pathItems.Add(pathItem)
            Next
            ' For each found distinct path item that subpaths derive from
            ' Calc sum of all subpaths that use this item 
            ' For each discovered path that is not fixed 
            ' Distribute sum value
            For Each item As ODMatrixPathItem In pathItems
                ' Create list of paths for first pathItem in list
                Dim paths As New List(Of BalancingPath)
                For Each path As BalancingPath In eligiblePaths
                    Dim itemSumOfThisMatchingPath As ODMatrixPathItem = path.PathItems.FirstOrDefault(Function(element) element.IsConstrainedEntry)
                    If itemSumOfThisMatchingPath IsNot Nothing Then
                        If itemSumOfThisMatchingPath.Equals(item) Then paths.Add(path)
                    Else
                        ' If all links are fixed and no maximal link is discovered 
                        ' directional allocation abstains to aggregate the sum of links adjacent to the boundary of the ODM
                        Dim commonOriginOrDestinationItem As ODMatrixPathItem = path.PathItems.FirstOrDefault
                        If commonOriginOrDestinationItem IsNot Nothing AndAlso commonOriginOrDestinationItem.Equals(item) Then paths.Add(path)
                    End If
                Next

                ' Every item was taken from an eligible path by the same rule as the matching
                ' above, so this throws only if the paths or their items change in between.
                If paths.Count = 0 Then Throw New System.Exception("PathItem is not a component of any paths. Evaluation of the summed path flow failed.")
                Dim sum As FlowRate = FlowRate.Zero
                For Each path As BalancingPath In paths
                    sum += path.Flow
                Next

                ' Each path in the group gets the group mean: paths at 300 and 500 pcu/h both
                ' become 400, keeping the group total.
                For Each path As BalancingPath In paths
                    ' redistribute value
                    path.Flow = sum / paths.Count
                Next
            Next
        End Sub

        ''' <summary>
        ''' ODPairBalancer Constructor 
        ''' </summary>
        ''' <param name="pathsIN"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal pathsIN As IList(Of BalancingPath))
            ' The list passed in is kept, not copied; paths added to it later are balanced too.
            _paths = pathsIN
        End Sub

        '''<summary>
        ''' The flow transferred in the last balancing step
        ''' </summary>
        ''' <remarks></remarks>
        Protected _flow As FlowRate = New FlowRate(New UnitFlowPCU(-1, Kind.Hours), New VehicleFlowRate(-1, Kind.Hours))
    End Class
End Namespace
