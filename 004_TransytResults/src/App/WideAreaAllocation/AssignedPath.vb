' Holds one wide-area path once it has been resolved: the path itself, its two ends, its path
' items, the local OD flows along it and the vehicle types it permits. The constructors keep every
' list by reference, and the properties hand the same lists back. AllocateFlows and
' RestrictVehicleTypes act only through the held OdFlow objects. Each passes the caller's flow set
' or vehicle types to every flow element, in list order.
Imports FlowAllocation.Paths
Imports FlowAllocation
Imports TransytResults
Imports TransytFlowAllocation.AllocationNetwork
Imports TRANSYTDataModel
Imports TRANSYTDataModel.Utilities

Namespace App.WideAreaAllocation
    Public Class AssignedPath
        ''' <summary>
        ''' Neither constructor checks it, so it can be Nothing.
        ''' </summary>
        Private ReadOnly mPath As IAssignmentPath
        Private mPathItems As List(Of ODMatrixPathItem)
        Private mOrigin As WideAreaLocation
        Private mDestination As WideAreaLocation

        ''' <summary>
        ''' Set once by the constructor without a check, so it can be Nothing. AllocateFlows and
        ''' RestrictVehicleTypes take their own vehicle type list as a parameter rather than reading
        ''' this one.
        ''' </summary>
        Public ReadOnly PermittedVehicleTypes As List(Of VehicleType)


        ''' <summary>
        ''' The local OD flows along this path. Every call to AllocateFlows or RestrictVehicleTypes
        ''' reaches each of them.
        ''' </summary>
        Private mFlowElements As List(Of OdFlow)

        Public ReadOnly Property Path() As IAssignmentPath
            Get
                Return mPath
            End Get
        End Property

        Public ReadOnly Property PathItems As ICollection(Of ODMatrixPathItem)
            Get
                ' Returns the constructor's list itself, so changes made through it show in this
                ' object.
                Return mPathItems
            End Get
        End Property

        Public ReadOnly Property Origin As WideAreaLocation
            Get
                Return mOrigin
            End Get
        End Property

        Public ReadOnly Property Destination As WideAreaLocation
            Get
                Return mDestination
            End Get
        End Property

        ''' <summary>
        ''' Takes the data model's path type and stores it as the IAssignmentPath; otherwise it
        ''' matches the other constructor. Path items, flow elements, origin and destination must
        ''' not be Nothing. They are checked in that order, and each failure raises
        ''' ArgumentNullException.
        ''' </summary>
        Public Sub New(ByVal pathIn As TRANSYTDataModel.TRANSYTData.AssignmentMatrixPathsPath,
                       ByVal pathItemsIn As List(Of ODMatrixPathItem),
                       ByVal flowElementsIn As List(Of OdFlow),
                       ByVal permittedVehicleTypesIn As List(Of VehicleType),
                       ByVal originIn As WideAreaLocation,
                       ByVal destination As WideAreaLocation)
            mPath = pathIn
            If pathItemsIn Is Nothing Then
                Throw New ArgumentNullException("pathItems")
            End If
            mPathItems = pathItemsIn
            If flowElementsIn Is Nothing Then
                Throw New ArgumentNullException("flowElements")
            End If
            mFlowElements = flowElementsIn
            If originIn Is Nothing Then
                Throw New ArgumentNullException("origin")
            End If
            mOrigin = originIn

            If destination Is Nothing Then
                Throw New ArgumentNullException("destination")
            End If
            mDestination = destination

            PermittedVehicleTypes = permittedVehicleTypesIn
        End Sub

        ''' <summary>
        ''' Applies the same checks, in the same order, as the data-model constructor.
        ''' </summary>
        Public Sub New(ByVal pathIn As IAssignmentPath,
                       ByVal pathItemsIn As List(Of ODMatrixPathItem),
                       ByVal flowElementsIn As List(Of OdFlow),
                       ByVal permittedVehicleTypesIn As List(Of VehicleType),
                       ByVal originIn As WideAreaLocation,
                       ByVal destination As WideAreaLocation)
            mPath = pathIn
            If pathItemsIn Is Nothing Then
                Throw New ArgumentNullException("pathItems")
            End If
            mPathItems = pathItemsIn
            If flowElementsIn Is Nothing Then
                Throw New ArgumentNullException("flowElements")
            End If
            mFlowElements = flowElementsIn
            If originIn Is Nothing Then
                Throw New ArgumentNullException("origin")
            End If
            mOrigin = originIn

            If destination Is Nothing Then
                Throw New ArgumentNullException("destination")
            End If
            mDestination = destination

            PermittedVehicleTypes = permittedVehicleTypesIn
        End Sub

        Public ReadOnly Property FlowElements() As IEnumerable(Of OdFlow)
            Get
                Return mFlowElements
            End Get
        End Property

        ''' <summary>
        ''' Calls ApplyFlow on each flow element with the same flow set, path count and vehicle
        ''' types. An empty flow element list does nothing.
        ''' </summary>
        Public Overridable Sub AllocateFlows(flows As FlowAllocation.Paths.FlowSet, numberOfPaths As Integer, permittedVehicleTypesIn As List(Of VehicleType))
            For Each flowItem As OdFlow In mFlowElements
                flowItem.ApplyFlow(flows, numberOfPaths, permittedVehicleTypesIn)
            Next
        End Sub

        ''' <summary>
        ''' Calls ZeroFlow on each flow element with the given vehicle types. The element list
        ''' itself stays unchanged.
        ''' </summary>
        Public Overridable Sub RestrictVehicleTypes(ByVal permittedVehicleTypesIn As List(Of VehicleType))
            For Each flowItem As OdFlow In mFlowElements
                flowItem.ZeroFlow(permittedVehicleTypesIn)
            Next
        End Sub

    End Class
End Namespace
