' Wraps one origin–destination matrix path for flow allocation, keeping the path's ordered items,
' its flow summed over the current pass and the time segment it writes results to.
' Per-vehicle-type settings such as allocation type, fixed flow, percentage and permission are
' read from the wrapped path on every call, not cached. Instantiate runs Clear to zero the flow,
' repeated SetFlow calls add to it, and SetIndex writes it into the path's results for a segment.
' SetPathIndex copies calculated results back into the fixed-flow fields of vehicle types that are
' not Fixed. GetAllocations lists the items with the connections that join them.
Imports Cpdm.Units
Imports TRANSYTDataModel.TRANSYTData
Imports TRANSYTDataModel.Utilities
Imports TransytFlowAllocation.AllocationNetwork

Namespace FlowAllocation.Paths

    ''' <summary>
    ''' This class wraps the passed path object.  It adds the extra fields needed during allocation.
    ''' </summary>
    Public Class AllocationPath : Implements IPathAllocation
        Private originIn As Location
        Private destinationIn As Location
        ''' <summary>
        ''' Ordered list of the path's items; PathItems hands out this same list, so items added
        ''' through it are the ones GetAllocations walks.
        ''' </summary>
        Private pathItemsIn As List(Of ODMatrixPathItem)
        ''' <summary>
        ''' Flow summed for the current pass; it is Nothing until Clear runs, so Instantiate or
        ''' Clear must come before SetFlow or SetIndex, both of which read it.
        ''' </summary>
        Private flowIn As FlowSet
        Private isMultipleRoadsScenario As Boolean
        ''' <summary>
        ''' Results index that Instantiate writes to; it stays 0 when the one-argument constructor
        ''' is used.
        ''' </summary>
        Private timeSegmentIn As Integer
        ''' <summary>
        ''' Every per-type property below reads this path on each call, so edits to the path show at
        ''' once.
        ''' </summary>
        Protected ReadOnly _odMatrixPath As ODMatrixPathsPath

        Public Property Origin As Location Implements IPathAllocation.Origin
            Get
                Return originIn
            End Get
            Set(value As Location)
                originIn = value
            End Set
        End Property

        Public Property Destination As Location Implements IPathAllocation.Destination
            Get
                Return destinationIn
            End Get
            Set(value As Location)
                destinationIn = value
            End Set
        End Property

        Public ReadOnly Property PathItems As ICollection(Of ODMatrixPathItem) Implements IPathAllocation.PathItems
            Get
                Return pathItemsIn
            End Get
        End Property

        Public ReadOnly Property Flow As FlowSet Implements IPathAllocation.Flow
            Get
                Return flowIn
            End Get
        End Property

        Default Public ReadOnly Property AllocationType(ByVal vehType As VehicleType) As MetaEnumerationAllocationType.MetaEnumAllocationType Implements IPathAllocation.AllocationTypeFor
            Get
                Return _odMatrixPath.GetFlows(vehType).AllocationType.Value
            End Get
        End Property

        Public ReadOnly Property FixedFlow(ByVal vehType As VehicleType) As FlowRate Implements IPathAllocation.FixedFlow
            Get
                ' Builds the rate from the stored PCU and vehicle values, calling GetFlows once
                ' for each of the two values.
                Return New FlowRate(_odMatrixPath.GetFlows(vehType).FixedFlowPCU.Value, _odMatrixPath.GetFlows(vehType).FixedFlowVeh.Value)
            End Get
        End Property

        Public ReadOnly Property Percentage(ByVal vehType As VehicleType) As Double Implements IPathAllocation.Percentage
            Get
                Return _odMatrixPath.GetFlows(vehType).Percentage.Value
            End Get
        End Property

        Public ReadOnly Property PermittedVehicleType(ByVal vehType As VehicleType) As Boolean Implements IPathAllocation.PermittedVehicleType
            Get
                Return _odMatrixPath.GetFlows(vehType).PermittedFlowType.Value
            End Get
        End Property

        Public ReadOnly Property PathID As String Implements IPathAllocation.PathID
            Get
                Return _odMatrixPath.UniqueID.Value
            End Get
        End Property

        Sub New(ByVal pathIn As ODMatrixPathsPath)
            If pathIn Is Nothing Then Throw New ArgumentNullException("pathIn")
            Me._odMatrixPath = pathIn
            pathItemsIn = New List(Of ODMatrixPathItem)()
        End Sub

        Sub New(ByVal pathIn As ODMatrixPathsPath, timesegment As Integer)
            If pathIn Is Nothing Then Throw New ArgumentNullException("pathIn")
            Me._odMatrixPath = pathIn
            pathItemsIn = New List(Of ODMatrixPathItem)()
            timeSegmentIn = timesegment
        End Sub

        ''' <summary>
        ''' Starts the path with no flow and writes that into its results for the time segment it
        ''' was made for.
        ''' </summary>
        Public Sub Instantiate()
            ' Clearing first means SetIndex writes zero for every kind and for both totals,
            ' resetting this segment's results before allocation adds to them.
            Clear()
            SetIndex(timeSegmentIn)
        End Sub

        Public Sub SetFlow(ByVal newFlow As FlowSet) Implements IFlowAllocation.SetFlow
            ' Adds to the flow so far rather than replacing it; e.g. 300 PCU/h and then 200 PCU/h
            ' of one kind leaves 500 PCU/h.
            flowIn = FlowSet.Combine(flowIn, newFlow)
        End Sub

        Private Sub Clear() Implements IFlowAllocation.Clear
            flowIn = New FlowSet()
        End Sub

        Private Sub SetPathIndex(ByVal n As Integer) Implements IPathAllocation.SetPathIndex
            ' Only types not set to Fixed take their calculated results for segment n as their new
            ' fixed flow; Fixed types keep the values already entered.
            If Not (_odMatrixPath.NormalFlows.AllocationType.Value = MetaEnumerationAllocationType.MetaEnumAllocationType.Fixed) Then
                _odMatrixPath.NormalFlows.FixedFlowPCU.Value = _odMatrixPath.GetFlowsAndResultsAt(n).NormalCalculatedFlowPCU.Value
                _odMatrixPath.NormalFlows.FixedFlowVeh.Value = _odMatrixPath.GetFlowsAndResultsAt(n).NormalCalculatedFlowVeh.Value
            End If

            If Not (_odMatrixPath.TramFlows.AllocationType.Value = MetaEnumerationAllocationType.MetaEnumAllocationType.Fixed) Then
                _odMatrixPath.TramFlows.FixedFlowPCU.Value = _odMatrixPath.GetFlowsAndResultsAt(n).TramCalculatedFlowPCU.Value
                _odMatrixPath.TramFlows.FixedFlowVeh.Value = _odMatrixPath.GetFlowsAndResultsAt(n).TramCalculatedFlowVeh.Value
            End If

            If Not (_odMatrixPath.BusFlows.AllocationType.Value = MetaEnumerationAllocationType.MetaEnumAllocationType.Fixed) Then
                _odMatrixPath.BusFlows.FixedFlowPCU.Value = _odMatrixPath.GetFlowsAndResultsAt(n).BusCalculatedFlowPCU.Value
                _odMatrixPath.BusFlows.FixedFlowVeh.Value = _odMatrixPath.GetFlowsAndResultsAt(n).BusCalculatedFlowVeh.Value
            End If

            If Not (_odMatrixPath.PedestrianFlows.AllocationType.Value = MetaEnumerationAllocationType.MetaEnumAllocationType.Fixed) Then
                ' Pedestrian results hold a single flow value, so it fills the PCU field and,
                ' rebuilt as an hourly vehicle rate, the vehicle field as well.
                _odMatrixPath.PedestrianFlows.FixedFlowPCU.Value = _odMatrixPath.GetFlowsAndResultsAt(n).PedestrianCalculatedFlow.Value
                _odMatrixPath.PedestrianFlows.FixedFlowVeh.Value = New VehicleFlowRate(_odMatrixPath.GetFlowsAndResultsAt(n).PedestrianCalculatedFlow.Value.hour, Kind.Hours)
            End If
        End Sub

        Public Function GetAllocations() As IEnumerable(Of IFlowAllocation) Implements IPathAllocation.GetAllocations
            Dim Result As New List(Of IFlowAllocation)

            ' Walks the items in order and, after each item, adds the connection from the next
            ' item's Upstreams whose Upstream is the item just added; e.g. A, B, C gives A, A→B,
            ' B, B→C, C. If no matching connection exists, the two items sit side by side; an
            ' empty path gives an empty list.
            For i As Integer = 1 To pathItemsIn.Count
                Result.Add(pathItemsIn(i - 1))
                ' The last item has no successor, so the loop stops here before pathItemsIn(i)
                ' would index past the end.
                If i = PathItems.Count Then Exit For

                For Each candidateUpstream As PathConnection In pathItemsIn(i).Upstreams
                    If candidateUpstream.Upstream IsNot Nothing AndAlso candidateUpstream.Upstream.Equals(Result.Last) Then
                        Result.Add(candidateUpstream)
                        Exit For
                    End If
                Next
            Next
            Return Result
        End Function

        Public Sub SetIndex(n As Integer) Implements IFlowAllocation.SetIndex
            ' Overwrites the results entry for index n with each of the four kinds and the summed
            ' totals.
            Dim newflow As ODMatrixPathsPathFlowsAndResults = _odMatrixPath.GetFlowsAndResultsItem(n)

            newflow.SetCalculatedFlow(VehicleType.Kind0, flowIn(VehicleType.Kind0))
            newflow.SetCalculatedFlow(VehicleType.Kind1, flowIn(VehicleType.Kind1))
            newflow.SetCalculatedFlow(VehicleType.Kind2, flowIn(VehicleType.Kind2))
            newflow.SetCalculatedFlow(VehicleType.Kind3, flowIn(VehicleType.Kind3))
            ' The totals come from TotalFlow, the sum of all four kinds, in both PCU and vehicles.
            newflow.CalculatedTotalFlowPCU.Value = flowIn.TotalFlow.pcu
            newflow.CalculatedTotalFlowVeh.Value = flowIn.TotalFlow.veh
        End Sub

    End Class

End Namespace
