' Diagram node for a crossroad junction model item. It keeps the model item and, each time the
' node is raised, rebuilds the inherited entering and exiting lists using give-way conflict
' helpers built from the data file. The model item's Type setting decides whether the junction is
' described by traffic streams or by links, and only the matching pair of lists is filled.
Option Strict On

Namespace TransytDiagram

    ''' <summary>
    '''     Currently applies to TRANSYT only.
    ''' </summary>
    Public Class CrossRoadNode
        Inherits JunctionNodeBase

        Private xDataCrossRoad As TRANSYTDataModel.TRANSYTData.CrossRoad

        Public Overrides ReadOnly Property XDataNodeItem As Core.IModelObject
            Get
                Return xDataCrossRoad
            End Get
        End Property

        Public ReadOnly Property XDataNodeItemCrossRoad As TRANSYTDataModel.TRANSYTData.CrossRoad
            Get
                Return xDataCrossRoad
            End Get
        End Property


        Public Sub New(ByVal diagramDataIn As TransytDiagramData, ByVal parentIn As TransytNetwork, ByVal xcrossroadIn As TRANSYTDataModel.TRANSYTData.CrossRoad)
            MyBase.New(diagramDataIn, parentIn)
            Me.xDataCrossRoad = xcrossroadIn
        End Sub

        Protected Overrides Sub OnDisposing()
            MyBase.OnDisposing()
            ' The base releases the shared context, parent and link lists first; the crossroad
            ' model reference is dropped afterwards.
            xDataCrossRoad = Nothing
        End Sub


        Protected Overrides Sub OnPreRaise()
            ' The lists are cleared first so repeated raises never pile up duplicates; a Type
            ' value matching neither case leaves all four lists empty.
            ClearLists()
            Select Case Me.XDataNodeItemCrossRoad.Type.Value

                Case TransytResults.TrafficStreamTypeSetting.TrafficStreamType.TrafficStream
                    Dim crossroadStreams As New GiveWayConflicts.CrossroadStreams(Me.DiagramDataTransyt.DataFileTransyt, Me.XDataNodeItemCrossRoad)
                    Me.LoadEnteringTrafficstreams(crossroadStreams.GetEntryStreams())
                    Me.LoadExitingTrafficstreams(crossroadStreams.GetExitStreams())

                Case TransytResults.TrafficStreamTypeSetting.TrafficStreamType.Link
                    ' In link mode GetLinks feeds the entering side and GetNoLinks the exiting
                    ' side.
                    Dim crossroadLinks As New GiveWayConflicts.CrossroadLinks(Me.DiagramDataTransyt.DataFileTransyt, Me.XDataNodeItemCrossRoad)
                    Me.LoadEnteringLinks(crossroadLinks.GetLinks())
                    Me.LoadExitingLinks(crossroadLinks.GetNoLinks())
            End Select
        End Sub

    End Class
End Namespace
