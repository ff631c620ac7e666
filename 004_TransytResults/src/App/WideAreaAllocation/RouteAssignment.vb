' Bundles the result of one route assignment: its assigned paths, its wide-area locations and the
' OD flow set between them, plus an optional local OD matrix. The two constructors check the same
' three arguments in the same order. Only the second sets the local matrix; the first leaves it
' Nothing, and that is the one PathResolver uses.
Imports TransytFlowAllocation
Imports TransytFlowAllocation.AllocationNetwork
Imports FlowAllocation.Paths

Namespace App.WideAreaAllocation
    Public Class RouteAssignment
#Region "Property Variables"
        Private mPaths As List(Of AssignedPath)
        Private mLocations As List(Of WideAreaLocation)
        Private mFlowMatrix As OdFlowSet
        Private mAssociatedLocalMatrix As ODMatrix
#End Region

#Region "Constructors"
        ''' <summary>
        ''' Locations, then paths, then the flow matrix are checked, so when several arguments are
        ''' Nothing the one for locations is reported.
        ''' </summary>
        Public Sub New(ByVal pathsIn As List(Of AssignedPath),
                       ByVal locationsIn As List(Of WideAreaLocation),
                       ByVal flowMatrixIn As OdFlowSet)
            If locationsIn Is Nothing Then
                Throw New ArgumentNullException("locationsIn")
            Else
                mLocations = locationsIn
            End If
            If pathsIn Is Nothing Then
                Throw New ArgumentNullException("pathsIn")
            Else
                mPaths = pathsIn
            End If
            If flowMatrixIn Is Nothing Then
                Throw New ArgumentNullException("flowMatrixIn")
            Else
                mFlowMatrix = flowMatrixIn
            End If
            ' Set explicitly so the AssociatedLocalMatrix property reads Nothing for assignments
            ' built this way.
            mAssociatedLocalMatrix = Nothing
        End Sub

        Public Sub New(ByVal pathsIn As List(Of AssignedPath),
                       ByVal locationsIn As List(Of WideAreaLocation),
                       ByVal flowMatrixIn As OdFlowSet,
                       ByVal AssociatedLocalMatrixIn As ODMatrix)
            If locationsIn Is Nothing Then
                Throw New ArgumentNullException("locationsIn")
            Else
                mLocations = locationsIn
            End If
            If pathsIn Is Nothing Then
                Throw New ArgumentNullException("pathsIn")
            Else
                mPaths = pathsIn
            End If
            If flowMatrixIn Is Nothing Then
                Throw New ArgumentNullException("flowMatrixIn")
            Else
                mFlowMatrix = flowMatrixIn
            End If
            ' Not checked, so Nothing is accepted here as well.
            mAssociatedLocalMatrix = AssociatedLocalMatrixIn
        End Sub
#End Region

#Region "Public Properties"
        ''' <summary>
        ''' Returns the list given to the constructor, not a copy. The properties are Overridable,
        ''' so a subclass can supply its own values.
        ''' </summary>
        Public Overridable ReadOnly Property Paths As ICollection(Of AssignedPath)
            Get
                Return mPaths
            End Get
        End Property

        Public Overridable ReadOnly Property Locations As ICollection(Of WideAreaLocation)
            Get
                Return mLocations
            End Get
        End Property

        Public Overridable ReadOnly Property FlowMatrix As OdFlowSet
            Get
                Return mFlowMatrix
            End Get
        End Property

        Public Overridable ReadOnly Property AssociatedLocalMatrix As ODMatrix
            Get
                Return mAssociatedLocalMatrix
            End Get
        End Property
#End Region

    End Class
End Namespace
