' Diagram node for an assignment matrix. It wraps the model matrix, places itself on the world's
' grid and creates one AssignmentLocation child per model location. Recalculation and disposal
' pass from this node to every child location, so the matrix owns its location nodes.
Imports Core
Imports DiagramNodes
Imports Positioning

Namespace TransytDiagram

    ''' <summary>
    ''' X-LINKED TO: ASSIGNMENT MATRIX
    ''' </summary>
    Public Class AssignmentMatrixNode
        Inherits DiagramNode

#Region "Backing Fields"
        Private _diagramData As TransytDiagramData
        Private _parentWorld As TransytNetwork
        Private _xAssignmentMatrix As TRANSYTDataModel.TRANSYTData.AssignmentMatrix
        Private _position As PositionVector
#End Region

#Region "Private Variables"
        ''' <summary>
        ''' Children in the same order as the model's location list, exposed through locations as
        ''' the live list.
        ''' </summary>
        Private _locations As New List(Of AssignmentLocation)
#End Region

#Region "Constructor"
        Public Sub New(ByVal diagramDataIn As TransytDiagramData, ByVal parentIn As TransytNetwork, ByVal xassignmentMatrixIn As TRANSYTDataModel.TRANSYTData.AssignmentMatrix)
            _diagramData = diagramDataIn
            ' The parent world is set before the position and the children are built, since both
            ' reach the grid and the OD matrices through ParentWorld.
            _parentWorld = parentIn
            _xAssignmentMatrix = xassignmentMatrixIn
            _position = New PositionVector(xassignmentMatrixIn.Netcon.Position, ParentWorld.Grid)

            ' A child whose model names a valid OD matrix and location looks up that OD matrix
            ' node through the parent world, so those OD matrix nodes and their locations must
            ' exist before this loop runs.
            For Each xassignmentMatrixLocation In xassignmentMatrixIn.Locations.Locations
                _locations.Add(New AssignmentLocation(diagramDataIn, Me, xassignmentMatrixLocation))
            Next

        End Sub
#End Region

#Region "Public Properties"
        Public Overrides ReadOnly Property DiagramData As DiagramContext
            Get
                Return DiagramDataTransyt
            End Get
        End Property

        Public ReadOnly Property DiagramDataTransyt As TransytDiagramData
            Get
                Return _diagramData
            End Get
        End Property

        Public Overrides ReadOnly Property Parent As DiagramNode
            Get
                Return ParentWorld
            End Get
        End Property

        Public ReadOnly Property ParentWorld As TransytNetwork
            Get
                Return _parentWorld
            End Get
        End Property

        Public ReadOnly Property xDataNodeItemAssignmentMatrix As TRANSYTDataModel.TRANSYTData.AssignmentMatrix
            Get
                Return _xAssignmentMatrix
            End Get
        End Property

        ''' <summary>
        ''' The model item's unique ID; links, connectors and matrices refer to this node by it.
        ''' </summary>
        Public ReadOnly Property ID As String
            Get
                Return DirectCast(Me.xDataNodeItemAssignmentMatrix, Core.IUniquelyIdentified).UniqueID.Value
            End Get
        End Property

        Public Overrides ReadOnly Property XDataNodeItem As IModelObject
            Get
                Return _xAssignmentMatrix
            End Get
        End Property

        Public ReadOnly Property locations As ICollection(Of AssignmentLocation)
            Get
                Return _locations
            End Get
        End Property

        Public ReadOnly Property position As PositionVector
            Get
                Return _position
            End Get
        End Property
#End Region

        Protected Overrides Sub OnDisposing()
            _diagramData = Nothing
            _parentWorld = Nothing
            _xAssignmentMatrix = Nothing
            ' Each child is disposed before the list is released; a Nothing entry is skipped.
            For Each _assignmentMatrixLocation In _locations
                If _assignmentMatrixLocation IsNot Nothing Then _assignmentMatrixLocation.Dispose()
            Next
            _locations = Nothing

        End Sub

        Protected Overrides Sub OnRebuilt()
        End Sub

        Protected Overrides Sub OnRecalculated()
            ' Every child location is recalculated, in list order.
            For Each _assignmentMatrixLocation In _locations
                _assignmentMatrixLocation.Recalculate()
            Next
        End Sub

        Protected Overrides Sub OnPreRaise()
        End Sub
    End Class

End Namespace
