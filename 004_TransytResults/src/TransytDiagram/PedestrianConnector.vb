' Wraps one pedestrian crossing connector data item as a diagram node that links two crossing
' views under a pedestrian crossing world. The constructor stores the data context, the parent and
' the data item. The two crossing views arrive later through SetCrossings, and disposing the
' connector disposes them too. Index, IDA and IDB are read from the data item each time they are
' accessed, so they follow later changes to that item.
Imports Core
Imports DiagramNodes
Imports TRANSYTDataModel.TRANSYTData

Namespace TransytDiagram

    ''' <summary>
    ''' Diagram link between two pedestrian crossings, backed by one PedestrianCrossingConnector
    ''' item.
    ''' </summary>
    Public Class PedestrianConnector
        Inherits DiagramNode

        ''' <summary>
        ''' Shared context returned by both DiagramData and DiagramDataTransyt.
        ''' </summary>
        Private _diagramData As TransytDiagramData
        ''' <summary>
        ''' The same parent object is returned by Parent as a DiagramNode and by ParentPedestrians
        ''' with its full type.
        ''' </summary>
        Private _parentPedestrians As PedestrianCrossingWorld
        ''' <summary>
        ''' The only source for Index, IDA and IDB.
        ''' </summary>
        Private _xCrossingConnector As PedestrianCrossingConnector
        Private _pedestrianCrossingA As PedestrianCrossingView
        Private _pedestrianCrossingB As PedestrianCrossingView

        Public Overrides ReadOnly Property DiagramData As DiagramContext
            Get
                Return _diagramData
            End Get
        End Property

        Public ReadOnly Property DiagramDataTransyt As TransytDiagramData
            Get
                Return _diagramData
            End Get
        End Property

        Public Overrides ReadOnly Property Parent As DiagramNode
            Get
                Return _parentPedestrians
            End Get
        End Property

        Public ReadOnly Property ParentPedestrians As PedestrianCrossingWorld
            Get
                Return _parentPedestrians
            End Get
        End Property

        Public Overrides ReadOnly Property XDataNodeItem As IModelObject
            Get
                Return _xCrossingConnector
            End Get
        End Property

        Public ReadOnly Property XDataNodeItemConnectedCrossing As PedestrianCrossingConnector
            Get
                Return _xCrossingConnector
            End Get
        End Property

        Public ReadOnly Property CrossingA As PedestrianCrossingView
            Get
                Return _pedestrianCrossingA
            End Get
        End Property

        Public ReadOnly Property CrossingB As PedestrianCrossingView
            Get
                Return _pedestrianCrossingB
            End Get
        End Property

        Public ReadOnly Property Index As Integer
            Get
                ' The item must implement IHasIndex, or DirectCast throws InvalidCastException.
                Return DirectCast(_xCrossingConnector, Framework.DataModel.IHasIndex).Index.Value
            End Get
        End Property

        ''' <summary>
        ''' Both IDs are reparsed on each read, so a raw value such as "X:2" gives Id "X" and Side
        ''' 2.
        ''' </summary>
        Public ReadOnly Property IDA As CrossingId
            Get
                ' Each read builds a new CrossingId from PedestrianCrossing1, so two reads never
                ' share one object.
                Return New CrossingId(_xCrossingConnector.PedestrianCrossing1.Value)
            End Get
        End Property

        Public ReadOnly Property IDB As CrossingId
            Get
                ' Built from PedestrianCrossing2 in the same way as IDA.
                Return New CrossingId(_xCrossingConnector.PedestrianCrossing2.Value)
            End Get
        End Property

        ''' <summary>
        ''' The crossing views are not set here, so a caller must still call SetCrossings before
        ''' CrossingA or CrossingB hold anything.
        ''' </summary>
        Public Sub New(ByVal diagramDataIn As TransytDiagramData, ByVal parentIn As PedestrianCrossingWorld, ByVal xcrossingConnectorIn As PedestrianCrossingConnector)
            _diagramData = diagramDataIn
            _parentPedestrians = parentIn
            _xCrossingConnector = xcrossingConnectorIn
        End Sub

        ''' <summary>
        ''' The connector disposes the two crossing views given through SetCrossings and then clears
        ''' them.
        ''' </summary>
        Protected Overrides Sub OnDisposing()
            ' The null checks let disposal run when SetCrossings was never called or was given
            ' Nothing.
            If _pedestrianCrossingA IsNot Nothing Then
                _pedestrianCrossingA.Dispose()
            End If
            ' Clearing the field makes CrossingA return Nothing after disposal.
            _pedestrianCrossingA = Nothing
            If _pedestrianCrossingB IsNot Nothing Then
                _pedestrianCrossingB.Dispose()
            End If
            _pedestrianCrossingB = Nothing
        End Sub

        ''' <summary>
        ''' These three overrides do no work on rebuild, recalculation or pre-raise.
        ''' </summary>
        Protected Overrides Sub OnRebuilt()

        End Sub

        Protected Overrides Sub OnRecalculated()

        End Sub

        Protected Overrides Sub OnPreRaise()

        End Sub

        ''' <summary>
        ''' Crossings are assigned after construction; until then CrossingA and CrossingB are
        ''' Nothing.
        ''' </summary>
        Public Sub SetCrossings(ByVal crossingAIn As PedestrianCrossingView, ByVal crossingBIn As PedestrianCrossingView)
            ' Any views already held are replaced without being disposed, so disposal reaches only
            ' the views set last.
            _pedestrianCrossingA = crossingAIn
            _pedestrianCrossingB = crossingBIn
        End Sub

    End Class

End Namespace
