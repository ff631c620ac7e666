Option Strict On

Namespace TransytDiagram
    ''' <summary>
    '''     Currently applies to TRANSYT only.
    ''' </summary>
    Public Class TJunctionNode
        Inherits JunctionNodeBase

        Private xDataTJunction As TRANSYTDataModel.TRANSYTData.TJunction

        Public Overrides ReadOnly Property XDataNodeItem As Core.IModelObject
            Get
                Return xDataTJunction
            End Get
        End Property

        Public ReadOnly Property XDataNodeItemTJunction As TRANSYTDataModel.TRANSYTData.TJunction
            Get
                Return xDataTJunction
            End Get
        End Property

        Public Sub New(ByVal diagramDataIn As TransytDiagramData, ByVal parentIn As TransytNetwork, ByVal xtjunctionIn As TRANSYTDataModel.TRANSYTData.TJunction)
            MyBase.New(diagramDataIn, parentIn)
            Me.xDataTJunction = xtjunctionIn
        End Sub

        Protected Overrides Sub OnDisposing()
            MyBase.OnDisposing()
            Me.xDataTJunction = Nothing

        End Sub


        ''' <summary>
        ''' Type decides whether the junction is described by streams or by links, so only one pair
        ''' of lists is filled. Any other Type value leaves all four lists empty after ClearLists.
        ''' </summary>
        Protected Overrides Sub OnPreRaise()
            Me.ClearLists()

            Select Case Me.XDataNodeItemTJunction.Type.Value
                Case TransytResults.TrafficStreamTypeSetting.TrafficStreamType.TrafficStream
                    ' Entry and exit streams come from the junction's data in the data file, not
                    ' from the links attached to the diagram.
                    Dim junctionStreams As New GiveWayConflicts.JunctionStreams(Me.DiagramDataTransyt.DataFileTransyt, Me.XDataNodeItemTJunction)
                    Me.LoadEnteringTrafficstreams(junctionStreams.GetEntryStreams())
                    Me.LoadExitingTrafficstreams(junctionStreams.GetExitStreams())

                Case TransytResults.TrafficStreamTypeSetting.TrafficStreamType.Link
                    Dim junctionLinks As New GiveWayConflicts.JunctionLinks(Me.DiagramDataTransyt.DataFileTransyt, Me.XDataNodeItemTJunction)
                    Me.LoadEnteringLinks(junctionLinks.GetEntryLinks())
                    Me.LoadExitingLinks(junctionLinks.GetExitLinks())
            End Select
        End Sub

    End Class

End Namespace
