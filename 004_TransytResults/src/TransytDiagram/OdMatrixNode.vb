' Diagram node for an OD matrix; it wraps the model matrix, places itself on the world grid and
' holds its LocalLocation nodes by key. The Locations dictionary starts empty and is filled from
' outside through the mutable IDictionary it exposes. AssignmentLocation later reads a location
' from it by OD location ID. Recalculation and disposal pass to every location held.
Imports Core
Imports DiagramNodes
Imports Positioning

Namespace TransytDiagram
    ''' <summary>
    ''' X-LINKED TO: OD MATRIX
    ''' </summary>
    Public Class OdMatrixNode
        Inherits DiagramNode

#Region "Backing Fields"
        Private _diagramData As TransytDiagramData
        Private _parentWorld As TransytNetwork
        Private _xOdMatrix As TRANSYTDataModel.TRANSYTData.ODMatrix
        Private _position As PositionVector
#End Region

#Region "Private Variables"
        ''' <summary>
        ''' Created empty in the constructor; this class never adds entries to it.
        ''' </summary>
        Private _locations As Dictionary(Of String, LocalLocation)
#End Region

#Region "Constructor"
        Public Sub New(ByVal diagramDataIn As TransytDiagramData, ByVal parentIn As TransytNetwork, ByVal xodmatrixIn As TRANSYTDataModel.TRANSYTData.ODMatrix)

            _diagramData = diagramDataIn
            _parentWorld = parentIn

            _xOdMatrix = xodmatrixIn
            ' Uses ParentWorld, so _parentWorld must already be set.
            _position = New PositionVector(xodmatrixIn.Netcon.Position, ParentWorld.Grid)

            _locations = New Dictionary(Of String, LocalLocation)

        End Sub
#End Region

#Region "Public Properties and Methods"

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

        ''' <summary>
        ''' The model item's unique ID; links, connectors and matrices refer to this node by it.
        ''' </summary>
        Public ReadOnly Property ID As String
            Get
                Return DirectCast(Me.xDataNodeItemOdMatrix, Core.IUniquelyIdentified).UniqueID.Value
            End Get
        End Property

        Public Overrides ReadOnly Property XDataNodeItem As IModelObject
            Get
                Return _xOdMatrix
            End Get
        End Property

        Public ReadOnly Property xDataNodeItemOdMatrix As TRANSYTDataModel.TRANSYTData.ODMatrix
            Get
                Return _xOdMatrix
            End Get
        End Property

        Public ReadOnly Property Locations As IDictionary(Of String, LocalLocation)
            Get
                Return _locations
            End Get
        End Property

        Public ReadOnly Property Position As PositionVector
            Get
                Return _position
            End Get
        End Property

#End Region

#Region "Overrides"

        Protected Overrides Sub OnDisposing()
            _diagramData = Nothing
            _parentWorld = Nothing
            _xOdMatrix = Nothing
            ' Each held location is disposed, and each of those disposes its own entry and exit
            ' connections.
            For Each _odMatrixLocation In Locations.Values
                _odMatrixLocation.Dispose()
            Next
            _locations = Nothing
            _position = Nothing

        End Sub

        Protected Overrides Sub OnRebuilt()
        End Sub

        Protected Overrides Sub OnRecalculated()
            ' Every held location is recalculated, in the dictionary's enumeration order.
            For Each _odMatrixLocation In Locations.Values
                _odMatrixLocation.Recalculate()
            Next

        End Sub

        Protected Overrides Sub OnPreRaise()
        End Sub

#End Region

    End Class

End Namespace
