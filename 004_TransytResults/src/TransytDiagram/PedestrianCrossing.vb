' A diagram node for one pedestrian crossing model item, drawn as a BendLine. Setup happens in
' phases through ApplyPhase. Phase 0 finds the signal controller and traffic node named by the
' crossing's IDs in the parent world, and registers the crossing with each one found; phase 1 does
' nothing. OnPreRaise rebuilds the phase ID list and phase label, which GetStartStatus and
' GetEndStatus pass to the controller. CrossingId separately parses an "id:side" string into its
' two parts.
Imports App.SignalDefaults
Imports App.Utilities
Imports Core
Imports DiagramNodes
Imports TransytResults
Imports TRANSYTDataModel.TRANSYTData

Namespace TransytDiagram

    Public Class PedestrianCrossingView
        Inherits DiagramNode

        Private _diagramData As TransytDiagramData
        Private _parentPedestrians As PedestrianCrossingWorld
        Private _xCrossing As PedestrianCrossing
        Private _line As BendLine
        Private _connectorsA As New List(Of PedestrianConnector)
        Private _connectorsB As New List(Of PedestrianConnector)
        Private _trafficNode As TrafficNodeDiagram = Nothing
        Private _controllerStream As SignalControllerNode = Nothing
        Private _phaseIds As New List(Of String)
        Private _phaseDisplayString As String = ""
        ''' <summary>
        ''' Holds -1 until OnPreRaise first runs, and 1 after that.
        ''' </summary>
        Private _proportionOfFlowAnimation As Double = -1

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

        ''' <summary>
        ''' The model item's unique ID; links, connectors and matrices refer to this node by it.
        ''' </summary>
        Public ReadOnly Property ID As String
            Get
                Return DirectCast(Me.XDataNodeItemPedestrianCrossing, Core.IUniquelyIdentified).UniqueID.Value
            End Get
        End Property

        Public Overrides ReadOnly Property XDataNodeItem As IModelObject
            Get
                Return _xCrossing
            End Get
        End Property

        Public ReadOnly Property XDataNodeItemPedestrianCrossing As PedestrianCrossing
            Get
                Return _xCrossing
            End Get
        End Property

        Public ReadOnly Property Line As BendLine
            Get
                Return _line
            End Get
        End Property

        Public ReadOnly Property TrafficNode As TrafficNodeDiagram
            Get
                Return _trafficNode
            End Get
        End Property

        Public ReadOnly Property ControllerStream As SignalControllerNode
            Get
                Return _controllerStream
            End Get
        End Property

        Public ReadOnly Property colour As Colour
            Get
                Return New Colour(0, 0, 0)
            End Get
        End Property

        ''' <summary>
        ''' Gives the dominant signal state over the crossing's phases, or Unknown when no
        ''' controller was found. GetEndStatus gives the restrictive state instead.
        ''' </summary>
        Public Function GetStartStatus() As Status
            If ControllerStream IsNot Nothing Then
                Return ControllerStream.GetDominantSignalState(PhaseIds)
            Else
                Return Status.Unknown
            End If
        End Function

        Public Function GetEndStatus() As Status
            If ControllerStream IsNot Nothing Then
                Return ControllerStream.GetRestrictiveSignalState(PhaseIds)
            Else
                Return Status.Unknown
            End If
        End Function

        Public ReadOnly Property PhaseIds As List(Of String)
            Get
                Return _phaseIds
            End Get
        End Property

        Public ReadOnly Property PhaseDisplayString As String
            Get
                Return _phaseDisplayString
            End Get
        End Property

        Public ReadOnly Property ProportionOfFlowAnimationToShowOnPedestrianCrossing As Double
            Get
                Return _proportionOfFlowAnimation
            End Get
        End Property

        Public ReadOnly Property StartStyle As PedestrianCrossingStyleProperty.PedestrianCrossingStyleKind
            Get
                ' A crossing side's own style is used only when walk-on-red is allowed; otherwise
                ' the start is shown as pavement. EndStyle reads Sides(1) in the same way, so the
                ' model needs two sides.
                If _xCrossing.AllowWalkOnRed.Value Then
                    Return _xCrossing.Sides(0).PedestrianCrossingStyle.Value
                Else
                    Return PedestrianCrossingStyleProperty.PedestrianCrossingStyleKind.Pavement
                End If
            End Get
        End Property

        Public ReadOnly Property EndStyle As PedestrianCrossingStyleProperty.PedestrianCrossingStyleKind
            Get
                If _xCrossing.AllowWalkOnRed.Value Then
                    Return _xCrossing.Sides(1).PedestrianCrossingStyle.Value
                Else
                    Return PedestrianCrossingStyleProperty.PedestrianCrossingStyleKind.Pavement
                End If
            End Get
        End Property

        Public Sub New(ByVal diagramDataIn As TransytDiagramData, ByVal parentIn As PedestrianCrossingWorld, ByVal xcrossingIn As PedestrianCrossing)
            _diagramData = diagramDataIn
            _parentPedestrians = parentIn
            _xCrossing = xcrossingIn
            ' The line is built in the constructor, so parentIn must already expose ParentWorld
            ' and its grid.
            _line = New BendLine(diagramDataIn, Me, _xCrossing.Netcon.Bends, ParentPedestrians.ParentWorld.Grid, False)
        End Sub

        Public Sub ApplyPhase(ByVal phase As Integer)
            ' Phase 0 links the crossing to signals and its traffic node, phase 1 calls
            ' ResetPhase, and any other value does nothing.
            If phase = 0 Then
                ConnectToSignals()
            ElseIf phase = 1 Then
                ResetPhase()
            End If
        End Sub

        Public Sub AddConnectorA(ByVal connectorIn As PedestrianConnector)
            _connectorsA.Add(connectorIn)
        End Sub

        Public Sub AddConnectorB(ByVal connectorIn As PedestrianConnector)
            _connectorsB.Add(connectorIn)
        End Sub

        ''' <summary>
        ''' Disposes the connectors, the line, the traffic node and the controller stream that this
        ''' crossing holds.
        ''' </summary>
        Protected Overrides Sub OnDisposing()
            For Each connector In _connectorsA
                connector.Dispose()
            Next
            For Each connector In _connectorsB
                connector.Dispose()
            Next
            If _line IsNot Nothing Then
                _line.Dispose()
            End If
            _line = Nothing
            If _trafficNode IsNot Nothing Then
                _trafficNode.Dispose()
            End If
            _trafficNode = Nothing
            If _controllerStream IsNot Nothing Then
                _controllerStream.Dispose()
            End If
            _controllerStream = Nothing
        End Sub

        Protected Overrides Sub OnPreRaise()
            ' The list is rebuilt on every raise. It always contains the primary phase and adds
            ' the second phase only when enabled, so phases "A" and "C" with Phase2 on give
            ' ["A","C"].
            _phaseIds.Clear()
            _phaseIds.Add(_xCrossing.Signals.Phase.Value)
            If _xCrossing.Signals.Phase2Enabled.Value Then
                _phaseIds.Add(_xCrossing.Signals.Phase2.Value)
            End If
            If _controllerStream IsNot Nothing Then
                _phaseDisplayString = _controllerStream.BuildPhaseLabel(_phaseIds)
            Else
                ' Without a controller, found only by ConnectToSignals, the label falls back to
                ' "?".
                _phaseDisplayString = "?"
            End If
            _proportionOfFlowAnimation = 1
        End Sub

        Protected Overrides Sub OnRebuilt()
            ' A rebuild of the crossing also triggers a rebuild of its traffic node and
            ' recalculates every connector on both sides.
            If TrafficNode IsNot Nothing Then
                TrafficNode.RaiseRebuildEvent()
            End If
            For Each connector In _connectorsA
                connector.Recalculate()
            Next
            For Each connector In _connectorsB
                connector.Recalculate()
            Next
        End Sub

        Protected Overrides Sub OnRecalculated()
            Line.Recalculate()
        End Sub

        Public Sub ConnectToSignals()
            ' Each call looks both objects up again by ID and registers the crossing with whatever
            ' is found. If a lookup returns Nothing, that link is simply left empty.
            _controllerStream = ParentPedestrians.ParentWorld.FindControllerStream(_xCrossing.Signals.ControllerStream.Value)
            If ControllerStream IsNot Nothing Then
                _controllerStream.AddSignalControlledCrossing(Me)
            End If
            _trafficNode = ParentPedestrians.ParentWorld.FindTrafficNode(_xCrossing.TrafficNode.Value)
            If _trafficNode IsNot Nothing Then
                _trafficNode.AddPedestrianCrossing(Me)
            End If
        End Sub

        Public Sub ResetPhase()

        End Sub

        Public Sub RefreshLine()
            Line.RefreshBendPositions()
        End Sub

    End Class

    ''' <summary>
    ''' Splits a raw "id:side" string. "P3:2" gives Id "P3" and Side 2, while a string without a
    ''' colon keeps Id "?" and Side 1.
    ''' </summary>
    Public Class CrossingId

        Public ReadOnly Id As String = "?"
        Public ReadOnly Side As Integer = 1

        Public Sub New(ByVal rawIdIn As String)
            If rawIdIn.Contains(":"c) Then
                Dim idPart As String = rawIdIn.Split(":"c)(0)
                Dim sidePart As String = rawIdIn.Split(":"c)(1)
                Id = idPart
                ' Only the first two colon-separated parts are read. A side part that is not an
                ' integer leaves Side at 0, because TryParse writes 0 on failure.
                Integer.TryParse(sidePart, Side)
            End If
        End Sub

        Public Sub New(ByVal idIn As String, ByVal sideIn As Integer)
            Id = idIn
            Side = sideIn
        End Sub

    End Class

End Namespace
