Imports FrameworkModelUnits.Flow
Imports TransytFlowAllocation.AllocationNetwork
Imports Cpdm.Units

Namespace TransytFlowAllocation.LocalAllocation
    ''' <summary>
    ''' Part of an <see cref="EntryLaneBalancing.ODPairBalancer">ODPairBalancer</see>
    ''' </summary>
    ''' <remarks></remarks>
    Public Class BalancingPath

        ''' <summary>
        ''' Origin of <see cref="BalancingPath">BalancingPath</see>
        ''' </summary>
        ''' <remarks></remarks>
        Public ReadOnly OriginLocation As Location
        ''' <summary>
        ''' The destination of a <see cref="BalancingPath">BalancingPath</see>
        ''' </summary>
        ''' <remarks></remarks>
        Public ReadOnly DestinationLocation As Location

        ''' <summary>
        ''' Path of <see cref="ODMatrixPathItem">ODMatrixPathItems</see>
        ''' </summary>
        ''' <remarks></remarks>
        Public ReadOnly PathItems As New List(Of ODMatrixPathItem)

        ''' <summary>
        ''' PathID as a string
        ''' </summary>
        ''' <remarks></remarks>
        Public ReadOnly PathId As String


        ''' <summary>
        ''' Flag to specify whether the ODM does not permit this vehicle type to be assigned through this path.
        ''' </summary>
        ''' <remarks></remarks>
        Public ReadOnly IsFixed As Boolean

        '''<summary>
        ''' The entry lane flow value. 
        ''' </summary>
        ''' <remarks></remarks>
        Private _flow As FlowRate
        '''<inheritdoc cref="_flow"/>
        Public Property Flow As FlowRate
            Get
                Return _flow
            End Get
            Set(ByVal value As FlowRate)
                ' Writes to a fixed path are silently dropped, so balancing and averaging never
                ' move its flow away from the value given to the constructor.
                If Not IsFixed Then
                    _flow = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Balancing path constructor.
        ''' </summary>
        ''' <param name="allocationTypeIn"></param>
        ''' <param name="fixedFlowIn"></param>
        ''' <param name="originIn"></param>
        ''' <param name="permittedVehicleTypeIn"></param>
        ''' <param name="destinationIn"></param>
        ''' <param name="pathIDIn"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal allocationTypeIn As TRANSYTDataModel.TRANSYTData.MetaEnumerationAllocationType.MetaEnumAllocationType,
                       ByVal fixedFlowIn As FlowRate,
                       ByVal permittedVehicleTypeIn As Boolean,
                       ByVal originIn As Location, ByVal destinationIn As Location,
                       ByVal pathIDIn As String)

            ' Assigned to the field rather than through Flow so that fixed paths, whose setter
            ' ignores writes, still start with the given flow.
            Me._flow = fixedFlowIn
            ' Fixed only when the allocation type is not Normal and the vehicle type is permitted;
            ' every Normal path stays adjustable.
            IsFixed = allocationTypeIn <> TRANSYTDataModel.TRANSYTData.MetaEnumerationAllocationType.MetaEnumAllocationType.Normal And permittedVehicleTypeIn
            OriginLocation = originIn
            DestinationLocation = destinationIn
            PathId = pathIDIn

        End Sub

        ''' <summary>
        ''' Returns the summed flow of the component paths of the first constrained entry item divided by its saturation flow,
        ''' or of the first item where no item is constrained.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function CalculateFlowShare() As Double

            ' The item chosen here (first constrained entry, else first item) is the same one
            ' ComputeTransferFlow and DistributeSummedFlow pick; keep the three rules in step.
            For Each pathItem In Me.PathItems
                If pathItem.IsConstrainedEntry Then
                    Return (New UnitFlowPCU(pathItem.AllocationPaths.Sum(Function(path) path.Flow.pcu.hour), Kind.Hours) / pathItem.SaturationFlow)
                End If
            Next

            ' Share is item flow over saturation flow: item paths summing to 900 pcu/h against
            ' 1800 give 0.5. An empty PathItems makes this index throw.
            Return (New UnitFlowPCU(Me.PathItems(0).AllocationPaths.Sum(Function(path) path.Flow.pcu.hour), Kind.Hours) / Me.PathItems(0).SaturationFlow)
        End Function

    End Class
End Namespace
