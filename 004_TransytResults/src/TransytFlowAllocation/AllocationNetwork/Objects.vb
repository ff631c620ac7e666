' Defines the building blocks of the allocation network: the abstract path item that links and
' streams become, the location that paths start and end at, and the store for flow arriving at a
' location. A path item stores fixed parameters that are checked at construction. It also holds
' mutable upstream, downstream and path lists that other code fills in, and leaves its flow
' handling to subclasses through the IFlowAllocation members plus SetUniformFlow. A location pairs
' an id with in-flow and out-flow stores. Each of these adds up FlowSets and writes them to the
' matching OD matrix location result for a time-period index.
Namespace TransytFlowAllocation.AllocationNetwork
    ''' <summary>
    ''' Base class 
    ''' </summary>
    ''' <remarks>All elements of ODMatrix are paths. 
    ''' an item with no upstream and no downstream is a path from the origin location to the destination location. 
    ''' </remarks>
    Public MustInherit Class ODMatrixPathItem
        Implements FlowAllocation.Paths.IFlowAllocation

        ''' <summary>
        ''' Returns the internal list itself, so callers add connections through this collection;
        ''' LinkPathItem treats an empty upstream set as having no uniform source.
        ''' </summary>
        Public Overridable ReadOnly Property Upstreams As ICollection(Of FlowAllocation.Paths.PathConnection)
            Get
                Return _upstreams
            End Get
        End Property
        Public Overridable ReadOnly Property Downstreams As ICollection(Of FlowAllocation.Paths.PathConnection)
            Get
                Return _downstreams
            End Get
        End Property
        Public Overridable ReadOnly Property Paths As ICollection(Of FlowAllocation.Paths.IPathAllocation)
            Get
                Return _paths
            End Get
        End Property
        ''' <summary>
        ''' Not overridable, unlike the other collections, so it is always the list created in the
        ''' constructor.
        ''' </summary>
        Public ReadOnly Property AllocationPaths As ICollection(Of TransytFlowAllocation.LocalAllocation.BalancingPath)
            Get
                Return _allocationPaths
            End Get
        End Property
        ''' <summary>
        ''' The constructor does not set Origin or Destination, so both stay Nothing until they are
        ''' assigned.
        ''' </summary>
        Public Property Origin As Location
            Get
                Return _origin
            End Get
            Set(value As Location)
                _origin = value
            End Set
        End Property

        Public Overridable Property Destination As Location
            Get
                Return _destination
            End Get
            Set(value As Location)
                _destination = value
            End Set
        End Property
        Public MustOverride ReadOnly Property Flow As FlowAllocation.Paths.FlowSet Implements FlowAllocation.Paths.IFlowAllocation.Flow
        Public MustOverride Sub SetFlow(flowIn As FlowAllocation.Paths.FlowSet) Implements FlowAllocation.Paths.IFlowAllocation.SetFlow
        Public MustOverride Sub Clear() Implements FlowAllocation.Paths.IFlowAllocation.Clear
        ''' <summary>
        ''' Subclasses write a uniform flow for one time-segment index under the given flow name;
        ''' this member is not part of IFlowAllocation.
        ''' </summary>
        Public MustOverride Sub SetUniformFlow(ByVal flowIn As Cpdm.Units.FlowRate, ByVal index As Integer, ByVal flowName As String)
        Public MustOverride Sub SetIndex(index As Integer) Implements FlowAllocation.Paths.IFlowAllocation.SetIndex

        ''' <summary>
        ''' The read-only fields are assigned once in the constructor, and Id is never null or
        ''' empty.
        ''' </summary>
        Public ReadOnly Id As String
        Public ReadOnly TrafficNode As TRANSYTDataModel.TRANSYTData.TrafficNode
        Public ReadOnly SaturationFlow As FrameworkModelUnits.Flow.UnitFlowPCU
        Private _downstreams As List(Of FlowAllocation.Paths.PathConnection)
        Private _upstreams As List(Of FlowAllocation.Paths.PathConnection)
        Private _paths As List(Of FlowAllocation.Paths.IPathAllocation)
        Private _allocationPaths As List(Of TransytFlowAllocation.LocalAllocation.BalancingPath)
        Public ReadOnly Length As FrameworkModelUnits.UnitDistance
        Public ReadOnly CruiseSpeed As Cpdm.Units.Speed
        Public ReadOnly Capacity As FrameworkModelUnits.Flow.UnitFlowPCU
        Public ReadOnly Randomness As Double
        Public ReadOnly VehicleInService As Boolean
        Private _origin As Location
        Private _destination As Location
        ''' <summary>
        ''' A fraction, not a percentage; LinkPathItem divides the link's weighting by 100 before
        ''' passing it here.
        ''' </summary>
        Public ReadOnly AssignmentDelayWeight As Double
        Public ReadOnly IsConstrainedEntry As Boolean


        Public Sub New(ByVal saturationFlowIn As FrameworkModelUnits.Flow.UnitFlowPCU, ByVal capacityIn As FrameworkModelUnits.Flow.UnitFlowPCU, ByVal isConstrainedEntryIn As Boolean, ByVal lengthIn As FrameworkModelUnits.UnitDistance, ByVal cruiseSpeedIn As Cpdm.Units.Speed, ByVal randomnessIn As Double, ByVal vehicleInServiceIn As Boolean, ByVal idIn As String, ByVal trafficNodeIn As TRANSYTDataModel.TRANSYTData.TrafficNode, ByVal AssignmentDelayWeightIn As Double)

            _downstreams = New List(Of FlowAllocation.Paths.PathConnection)
            _upstreams = New List(Of FlowAllocation.Paths.PathConnection)
            _paths = New List(Of FlowAllocation.Paths.IPathAllocation)
            _allocationPaths = New List(Of TransytFlowAllocation.LocalAllocation.BalancingPath)

            ' Rejects a null or empty id and a NaN hourly saturation flow; capacity, length and
            ' speed are stored without checks.
            If idIn Is Nothing Then Throw New ArgumentNullException("idIn")
            If idIn.Equals(String.Empty) Then Throw New ArgumentException("The Link ID may not be the empty string ("").")
            If Double.IsNaN(saturationFlowIn.hour) Then Throw New ArgumentException("Saturation Flow is NaN")
            Id = idIn

            Me.SaturationFlow = saturationFlowIn
            Me.Capacity = capacityIn
            IsConstrainedEntry = isConstrainedEntryIn

            Me.Length = lengthIn
            Me.CruiseSpeed = cruiseSpeedIn
            Me.Randomness = randomnessIn
            Me.VehicleInService = vehicleInServiceIn
            Me.TrafficNode = trafficNodeIn
            Me.AssignmentDelayWeight = AssignmentDelayWeightIn
        End Sub

    End Class
End Namespace

Namespace TransytFlowAllocation.AllocationNetwork

    ''' <summary>
    ''' representation of a location in the allocation network. should be derivative of ODMatrixLocationsLocation. 
    ''' </summary>
    Public Class Location

        ''' <summary>
        ''' Set only by the three-argument constructor; Nothing for a location made from an id
        ''' alone.
        ''' </summary>
        Public ReadOnly Property InFlows As FlowAllocation.Paths.LocationInFlows

        Public ReadOnly Property OutFlows As FlowAllocation.Paths.LocationOutFlows

        ''' <summary>
        ''' The id-only constructor stores any value here, including Nothing or an empty string,
        ''' which the full constructor rejects.
        ''' </summary>
        Public ReadOnly Id As String

        'private readonly list containting all entry items(User Inputed)
        Private _entryItems As List(Of ODMatrixPathItem)
        'private readonly list containning all exit items(User Inputted)
        Private _exitItems As List(Of ODMatrixPathItem)

        ''' <summary>
        ''' Returns the mutable list so callers can register entry items; Nothing when the id-only
        ''' constructor was used.
        ''' </summary>
        Public ReadOnly Property EntryItems As ICollection(Of ODMatrixPathItem)
            Get
                Return _entryItems
            End Get
        End Property
        Public ReadOnly Property ExitItems As ICollection(Of ODMatrixPathItem)
            Get
                Return _exitItems
            End Get
        End Property

        'constructing a simple undivided location (single ID, with ID only, with no ODMatrixPathItems)
        Public Sub New(ByVal idin As String)
            Id = idin
        End Sub

        ''' <summary>
        ''' Checks the id first, then both flow stores, and only then creates the empty entry and
        ''' exit lists.
        ''' </summary>
        Public Sub New(ByVal idIn As String, ByVal locationInFlowsIn As FlowAllocation.Paths.LocationInFlows, ByVal locationOutFlowsIn As FlowAllocation.Paths.LocationOutFlows)
            If idIn Is Nothing Then Throw New ArgumentNullException("idIn")
            If idIn.Equals(String.Empty) Then Throw New ArgumentException("The local location ID may not be the empty string ("").")
            Id = idIn

            If locationInFlowsIn Is Nothing Then Throw New ArgumentNullException("locationInFlowsIn")
            InFlows = locationInFlowsIn
            If locationOutFlowsIn Is Nothing Then Throw New ArgumentNullException("locationOutFlowsIn")
            OutFlows = locationOutFlowsIn

            _entryItems = New List(Of ODMatrixPathItem)
            _exitItems = New List(Of ODMatrixPathItem)
        End Sub

    End Class

End Namespace

Namespace FlowAllocation.Paths
''' <summary>
''' Collects the flow arriving at an OD matrix location and writes the in-flow fields, as
''' LocationOutFlows does for out flows.
''' </summary>
Public Class LocationInFlows
    Implements IFlowAllocation

    Public ReadOnly Property Flow As FlowAllocation.Paths.FlowSet Implements IFlowAllocation.Flow
        Get
            Return _flow
        End Get

    End Property
    Private _flow As FlowAllocation.Paths.FlowSet

    Private _location As TRANSYTDataModel.TRANSYTData.ODMatrixLocationsLocation

    Public Sub New(ByVal locationIn As TRANSYTDataModel.TRANSYTData.ODMatrixLocationsLocation)
        If locationIn Is Nothing Then Throw New ArgumentNullException("locationIn")
        _location = locationIn
    End Sub

    ''' <summary>
    ''' Adds a fow to the current flow on this setup. Flows are added together by the UnitFlow class term by term for in veh and in pcu flow for each vehicle type.
    ''' </summary>
    ''' <param name="flowIn"></param>
    ''' <remarks></remarks>
    Public Sub SetFlow(flowIn As FlowAllocation.Paths.FlowSet) Implements FlowAllocation.Paths.IFlowAllocation.SetFlow
        ' The stored set grows with each call until Clear starts a new one.
        _flow = FlowSet.Combine(_flow, flowIn)

    End Sub
    ''' <summary>
    ''' The index selects the time-period result through GetFlowsAndResultsAt. Each call overwrites that
    ''' result's in-flow values.
    ''' </summary>
    Public Sub SetIndex(index As Integer) Implements FlowAllocation.Paths.IFlowAllocation.SetIndex
        'go straight to the time period object - much simpler code
        Dim results As TransytResults.FlowResults = _location.GetFlowsAndResultsAt(index)
        ' The four vehicle kinds are written one at a time before the pcu and vehicle totals taken
        ' from TotalFlow.
        results.SetFlowIn(TRANSYTDataModel.Utilities.VehicleType.Kind0, _flow(TRANSYTDataModel.Utilities.VehicleType.Kind0))
        results.SetFlowIn(TRANSYTDataModel.Utilities.VehicleType.Kind1, _flow(TRANSYTDataModel.Utilities.VehicleType.Kind1))
        results.SetFlowIn(TRANSYTDataModel.Utilities.VehicleType.Kind2, _flow(TRANSYTDataModel.Utilities.VehicleType.Kind2))
        results.SetFlowIn(TRANSYTDataModel.Utilities.VehicleType.Kind3, _flow(TRANSYTDataModel.Utilities.VehicleType.Kind3))
        results.TotalFlowInPCU.Value = _flow.TotalFlow.pcu
        results.TotalFlowInVeh.Value = _flow.TotalFlow.veh


    End Sub

    ''' <summary>
    ''' Starts a new empty FlowSet; values already written to the results stay until the next
    ''' SetIndex overwrites them.
    ''' </summary>
    Public Sub Clear() Implements FlowAllocation.Paths.IFlowAllocation.Clear
        _flow = New FlowSet

    End Sub
End Class
End Namespace
