' Holds one origin-destination matrix for flow allocation: its id, locations, path allocations,
' flow matrix, allocation mode, auto-calculate flag, and the path items with controlled uniform
' flow. The constructor checks and stores these, and the properties only read them, so once built
' the object always refers to the same instances. The lists are the caller's own, so changes made
' to them elsewhere show through these properties.
Imports FlowAllocation.Paths

Namespace TransytFlowAllocation.AllocationNetwork
    Public Class ODMatrix

        Private _id As String
        Private _locations As List(Of Location)
        Private _paths As List(Of IPathAllocation)
        Private _allocationMode As TRANSYTDataModel.TRANSYTData.MetaEnumerationODMatrixallocationmode.MetaEnumODMatrixallocationmode
        Private _autoCalculate As Boolean
        Private _flowMatrix As OdFlowMatrix
        ''' <summary>
        ''' The constructor does not check this one, so it may be Nothing; test for that before
        ''' iterating.
        ''' </summary>
        Private _itemsWithControlledUniformFlow As List(Of ODMatrixPathItem)

        ' Properties

        Public ReadOnly Property Id As String
            Get
                Return _id
            End Get
        End Property

        Public ReadOnly Property Locations As ICollection(Of Location)
            Get
                Return _locations
            End Get
        End Property

        Public ReadOnly Property Paths As ICollection(Of IPathAllocation)
            Get
                Return _paths
            End Get
        End Property

        Public ReadOnly Property AllocationMode As TRANSYTDataModel.TRANSYTData.MetaEnumerationODMatrixallocationmode.MetaEnumODMatrixallocationmode
            Get
                Return _allocationMode
            End Get
        End Property

        Public ReadOnly Property AutoCalculate As Boolean
            Get
                Return _autoCalculate
            End Get
        End Property

        Public ReadOnly Property FlowMatrix As OdFlowMatrix
            Get
                Return _flowMatrix
            End Get
        End Property

        ''' <summary>
        ''' Returned as a List rather than an ICollection, so callers get index access to the stored
        ''' instance.
        ''' </summary>
        Public ReadOnly Property ItemsWithControlledUniformFlow As List(Of ODMatrixPathItem)
            Get
                Return _itemsWithControlledUniformFlow
            End Get
        End Property

        ' Constructors

        Public Sub New(idIn As String, locationsIn As List(Of Location), pathsIn As List(Of IPathAllocation), itemsWithControlledUniformFlowIn As List(Of ODMatrixPathItem), flowMatrixIn As OdFlowMatrix, autoCalculateIn As Boolean, allocationModeIn As TRANSYTDataModel.TRANSYTData.MetaEnumerationODMatrixallocationmode.MetaEnumODMatrixallocationmode)

            If (idIn Is Nothing) Then Throw New ArgumentNullException("idIn")
            ' Only a null or zero-length id is rejected; an id made only of spaces is accepted.
            If (idIn.Equals(String.Empty)) Then Throw New ArgumentException("The local matrix ID may not be the empty string ("").")
            If (locationsIn Is Nothing) Then Throw New ArgumentNullException("locationsIn")
            If (pathsIn Is Nothing) Then Throw New ArgumentNullException("pathsIn")
            If (flowMatrixIn Is Nothing) Then Throw New ArgumentNullException("flowMatrixIn")

            _id = idIn
            _locations = locationsIn
            _paths = pathsIn
            ' Stored without a null check, unlike the other reference arguments.
            _itemsWithControlledUniformFlow = itemsWithControlledUniformFlowIn
            _flowMatrix = flowMatrixIn
            _autoCalculate = autoCalculateIn
            _allocationMode = allocationModeIn


        End Sub

    End Class

End Namespace
