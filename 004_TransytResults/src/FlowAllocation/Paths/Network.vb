' Holds the origin-destination flows for the allocation network. Each OdFlow is tied to one stored
' OD matrix result element: it is seeded from that element's normal, bus, tram and pedestrian
' values and writes its FlowSet back per vehicle type through SetFlowPair. OdFlowMatrix keeps
' every OdFlow both in an insertion-ordered list for enumeration and in an origin-to-destination
' dictionary for lookup. It refuses a second flow for the same pair.
Imports TransytFlowAllocation.AllocationNetwork

Namespace FlowAllocation.Paths
''' <summary>
''' One origin-destination pair's flow, backed by a OdMatrixFlowResult element. The FlowSet starts
''' from the element's stored flows and is written back to it per vehicle type.
''' </summary>
Public Class OdFlow
    Implements IFlowAllocation
    Public ReadOnly Property Origin() As TransytFlowAllocation.AllocationNetwork.Location
        Get
            Return _origin
        End Get
    End Property
    Public ReadOnly Property Destination() As TransytFlowAllocation.AllocationNetwork.Location
        Get
            Return _destination
        End Get
    End Property
    Private _destination As TransytFlowAllocation.AllocationNetwork.Location

    Private _origin As TransytFlowAllocation.AllocationNetwork.Location
    ''' <summary>
    ''' Private, so other code reads the flow only through an IFlowAllocation reference.
    ''' </summary>
    Private ReadOnly Property Flow As FlowSet Implements IFlowAllocation.Flow
        Get
            Return _flow
        End Get
    End Property

    Private _flow As FlowSet

    Private _flowElement As TransytResults.OdMatrixFlowResult

    Public Sub New(ByVal flowelementIn As TransytResults.OdMatrixFlowResult, ByVal originIn As TransytFlowAllocation.AllocationNetwork.Location, ByVal destinationIn As TransytFlowAllocation.AllocationNetwork.Location)
        If flowelementIn Is Nothing Then Throw New ArgumentNullException("flowelementIn")
        _flowElement = flowelementIn


        If originIn Is Nothing Then Throw New ArgumentNullException("originIn")
        _origin = originIn

        If destinationIn Is Nothing Then Throw New ArgumentNullException("destinationIn")
        _destination = destinationIn

        ' The four rates are given in the order normal, bus, tram, pedestrian; the pedestrian rate
        ' pairs the stored pedestrian flow with a fixed second value of 1 instead of a stored
        ' vehicle count.
        _flow = New FlowSet(New Cpdm.Units.FlowRate(_flowElement.NormalFlowPCU.Value, _flowElement.NormalFlowVeh.Value),
                                    New Cpdm.Units.FlowRate(_flowElement.BusFlowPCU.Value, _flowElement.BusFlowVeh.Value),
                                    New Cpdm.Units.FlowRate(_flowElement.TramFlowPCU.Value, _flowElement.TramFlowVeh.Value),
                                    New Cpdm.Units.FlowRate(_flowElement.PedestrianFlow.Value, 1))
        '1100953 changed to 1 so pedestrians are unaffected
        '1100953 if we move pedestrians into a separate matrix this might be different again
        'problem with the above is that it forces the matrix to make 3 separate elements when it can convert them internally!!
    End Sub


    Public Sub SetFlow(flowIn As FlowSet) Implements IFlowAllocation.SetFlow
        _flow = FlowSet.Combine(_flow, flowIn)
    End Sub

    ''' <summary>
    ''' Adds flowIn to the current set, then writes back to the element only the listed vehicle
    ''' types, so other types on the element keep their earlier values.
    ''' </summary>
    Public Sub ApplyFlow(flowIn As FlowSet, index As Integer, vehicleTypes As List(Of TRANSYTDataModel.Utilities.VehicleType))

        _flow = FlowSet.Combine(_flow, flowIn)

        For Each vehicletype As TRANSYTDataModel.Utilities.VehicleType In vehicleTypes
            _flowElement.SetFlowPair(vehicletype, _flow(vehicletype))
        Next
    End Sub
    Public Sub Clear() Implements IFlowAllocation.Clear
        _flow = New FlowSet
    End Sub
    ''' <summary>
    ''' Zeroes only the in-memory values of the listed types; the stored element is unchanged until
    ''' ApplyFlow or SetIndex writes it.
    ''' </summary>
    Public Sub ZeroFlow(vehicleTypes As List(Of TRANSYTDataModel.Utilities.VehicleType))
        For Each vechicleType As TRANSYTDataModel.Utilities.VehicleType In vehicleTypes
            _flow(vechicleType) = Cpdm.Units.FlowRate.Zero
        Next
    End Sub

    ''' <summary>
    ''' Writes every vehicle type from the helper's full list to the element, not only those touched
    ''' by ApplyFlow.
    ''' </summary>
    Public Sub SetIndex(index As Integer) Implements IFlowAllocation.SetIndex

        For Each vehicletype As TRANSYTDataModel.Utilities.VehicleType In App.TransytHelpers.VehicleTypeHelper.AllVehicleTypes()
            _flowElement.SetFlowPair(vehicletype, _flow(vehicletype))
        Next
    End Sub
End Class
End Namespace

Namespace FlowAllocation.Paths
Public Class OdFlowMatrix
    Implements IEnumerable(Of OdFlow)
    ''' <summary>
    ''' Maps origin to destination to flow; AddFlow makes sure each pair appears at most once.
    ''' </summary>
    Private _flowsByOrigin As Dictionary(Of TransytFlowAllocation.AllocationNetwork.Location, Dictionary(Of TransytFlowAllocation.AllocationNetwork.Location, OdFlow))

    'nothing if origin or destination not present...
    Public Function FindFlow(origin As TransytFlowAllocation.AllocationNetwork.Location, destination As TransytFlowAllocation.AllocationNetwork.Location) As OdFlow

        If Not _flowsByOrigin.ContainsKey(origin) Then
            Return Nothing
        End If

        ' Both levels are checked with ContainsKey first, because indexing a missing key would
        ' throw KeyNotFoundException.
        If Not _flowsByOrigin(origin).ContainsKey(destination) Then
            Return Nothing
        End If

        Return _flowsByOrigin(origin)(destination)
    End Function

    Sub New()
        _flows = New List(Of OdFlow)
        _flowsByOrigin = New Dictionary(Of TransytFlowAllocation.AllocationNetwork.Location, Dictionary(Of TransytFlowAllocation.AllocationNetwork.Location, OdFlow))
    End Sub

    ''' <summary>
    ''' The same OdFlow objects as the dictionary, in the order they were added; enumeration uses
    ''' this list.
    ''' </summary>
    Private _flows As List(Of OdFlow)

    Private Function GetEnumerator() As IEnumerator(Of OdFlow) Implements IEnumerable(Of OdFlow).GetEnumerator
        Return _flows.GetEnumerator
    End Function
    Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return _flows.GetEnumerator
    End Function
    Public Overridable Sub AddFlow(ByVal flowIn As OdFlow)

        ' Rejects the same OdFlow instance being added twice; a different instance for an existing
        ' origin and destination is rejected by the next check.
        If _flows.Contains(flowIn) Then Throw New InvalidOperationException("The flow matrix already contains this flow element.")

        'check that origin set exists
        If Not _flowsByOrigin.ContainsKey(flowIn.Origin) Then
            _flowsByOrigin.Add(flowIn.Origin, New Dictionary(Of Location, OdFlow))
        End If

        'add destination elements
        If _flowsByOrigin(flowIn.Origin).ContainsKey(flowIn.Destination) Then Throw New InvalidOperationException
        ' The list is updated only after both checks pass, so a rejected flow is never enumerated.
        _flowsByOrigin(flowIn.Origin).Add(flowIn.Destination, flowIn)

        'add to list
        _flows.Add(flowIn)

    End Sub


End Class
End Namespace
