' Exposes one lane of a traffic stream as a diagram node, together with the lane's left, ahead and
' right movement arrows read from its model data. When the lane's model asks for automatic
' movements, OnPreRaise derives the arrows from the turn styles of the parent stream's downstream
' connectors and the network's driving side. It then writes them back into the model, so the arrow
' properties return the derived values afterwards.
Imports Core
Imports DiagramNodes
Imports TransytResults

Namespace TransytDiagram
Public Class LaneDiagramItem
    Inherits DiagramNode

    Sub New(ByVal diagramDataIn As TransytDiagramData, _
                  ByVal parentIn As TrafficstreamDiagramItem, _
                  ByVal xlaneIn As TRANSYTDataModel.TRANSYTData.TrafficStreamLanesLane)

        Me._diagramData = diagramDataIn
        Me._parentTrafficstream = parentIn
        Me._lane = xlaneIn

    End Sub

    Private _diagramData As TransytDiagramData
    Private _parentTrafficstream As TrafficstreamDiagramItem

    Private _lane As TRANSYTDataModel.TRANSYTData.TrafficStreamLanesLane

    Public Overrides ReadOnly Property DiagramData() As DiagramContext
        Get
            Return Me._diagramData
        End Get
    End Property

    Public ReadOnly Property DiagramDataTransyt() As TransytDiagramData
        Get
            Return Me._diagramData
        End Get
    End Property

    Public Overrides ReadOnly Property Parent() As DiagramNode
        Get
            Return Me._parentTrafficstream
        End Get
    End Property

    Public ReadOnly Property ParentTrafficstream() As TrafficstreamDiagramItem
        Get
            Return Me._parentTrafficstream
        End Get
    End Property

    ''' <summary>
    ''' The model item's unique ID; links, connectors and matrices refer to this node by it.
    ''' </summary>
    Public ReadOnly Property ID As String
        Get
            Return DirectCast(Me.xDataNodeItemLane, Core.IUniquelyIdentified).UniqueID.Value
        End Get
    End Property

    Public Overrides ReadOnly Property XDataNodeItem() As IModelObject
        Get
            Return Me._lane
        End Get
    End Property

    Public ReadOnly Property xDataNodeItemLane() As TRANSYTDataModel.TRANSYTData.TrafficStreamLanesLane
        Get
            Return Me._lane
        End Get
    End Property

    ''' <summary>
    ''' All three arrow flags are read straight from the model. They reflect OnPreRaise's last write
    ''' when movements are automatic, and the stored setting otherwise.
    ''' </summary>
    Public ReadOnly Property LeftMovementArrow() As Boolean
        Get
            Return xDataNodeItemLane.Netcon.LeftUserMovement.Value
        End Get
    End Property

    Public ReadOnly Property AheadMovementArrow() As Boolean
        Get
            Return xDataNodeItemLane.Netcon.AheadUserMovement.Value
        End Get
    End Property

    Public ReadOnly Property RightMovementArrow() As Boolean
        Get
            Return xDataNodeItemLane.Netcon.RightUserMovement.Value
        End Get
    End Property


    Protected Overrides Sub OnDisposing()
        Me._diagramData = Nothing
        Me._parentTrafficstream = Nothing
        Me._lane = Nothing
    End Sub

    Protected Overrides Sub OnPreRaise()

        ' Arrows come from the parent stream's downstream connectors, which are the same for every
        ' lane of that stream. All its lanes with this flag set therefore get identical arrows.
        If Me.xDataNodeItemLane.Netcon.AutoSetUserMovements.Value Then

            Dim bool_leftMovement As Boolean = False
            Dim bool_aheadMovement As Boolean = False
            Dim bool_rightMovement As Boolean = False

            For Each connection_c As SourceConnector In Me.ParentTrafficstream.DownstreamConnections

                ' Connectors whose model item is not a stream source carry no turn style and are
                ' skipped.
                Dim source As TRANSYTDataModel.TRANSYTData.TrafficStreamSourcesSource = TryCast(connection_c.XDataNodeItem, TRANSYTDataModel.TRANSYTData.TrafficStreamSourcesSource)

                If source Is Nothing Then
                    Continue For
                End If

                ' Nearside and offside map by driving side: when driving on the left, nearside is
                ' left and offside is right, otherwise the reverse. Straight sets ahead, and any
                ' other style sets no arrow.
                Select Case source.TrafficTurnStyle.Value
                    Case TrafficTurnStyleType.TurnStyle.Nearside

                        If Me._diagramData.WorldTransyt.DrivingSide = DrivingSideSetting.DrivingSide.Left Then
                            bool_leftMovement = True
                        Else
                            bool_rightMovement = True
                        End If

                    Case TrafficTurnStyleType.TurnStyle.Straight

                        bool_aheadMovement = True

                    Case TrafficTurnStyleType.TurnStyle.Offside

                        If Me._diagramData.WorldTransyt.DrivingSide = DrivingSideSetting.DrivingSide.Left Then
                            bool_rightMovement = True
                        Else
                            bool_leftMovement = True
                        End If

                    Case Else

                End Select

            Next

            ' A lane with no recognised movement, including one whose stream has no downstream
            ' connectors, is shown as ahead-only.
            If Not (bool_leftMovement Or bool_aheadMovement Or bool_rightMovement) Then
                bool_aheadMovement = True
            End If

            ' All three flags are written, which clears any arrow that no connector supports any
            ' more.
            Me.xDataNodeItemLane.Netcon.LeftUserMovement.Value = bool_leftMovement
            Me.xDataNodeItemLane.Netcon.AheadUserMovement.Value = bool_aheadMovement
            Me.xDataNodeItemLane.Netcon.RightUserMovement.Value = bool_rightMovement

        End If


    End Sub

    Protected Overrides Sub OnRecalculated()
    End Sub

    Protected Overrides Sub OnRebuilt()
    End Sub

End Class
End Namespace
