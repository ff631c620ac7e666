' Diagram node for a signal controller stream. It wraps the model controller, its grid position, a
' signal controller model and a timing wheel, and keeps registers of the links, traffic streams
' and pedestrian crossings it controls. Other code registers those items through the Add methods.
' When the node is rebuilt it passes the change on to them, and when it is recalculated it
' refreshes the timing wheel. The query methods read phase and stage states at the current cycle
' point through ControllerStreamTools, using the signal model built in the constructor.
Option Strict On

Imports App.SignalDefaults

Namespace TransytDiagram

    ''' <summary>
    '''     Represents a signal controller of the model.
    ''' </summary>
    Public Class SignalControllerNode
        Inherits DiagramNodes.DiagramNode


        Private diagramData2 As TransytDiagramData

        Private parentWorldCross As TransytNetwork
        Private _xDataNodeItemControllerStream As TRANSYTDataModel.TRANSYTData.ControllerStream
        Private positionControllerstream As Positioning.PositionVector
        Private _timingWheel As TRANSYT.Netcon.DiagramDataNS.DiagramObjectTimingWheel = Nothing


        ''' <summary>
        ''' Registers keyed by link ID, by a feeder ID built from arm and stream IDs, and by
        ''' crossing ID; Dictionary.Add throws ArgumentException if the same key is registered
        ''' twice.
        ''' </summary>
        Private diagramObjectLinksSignalControlled As New Dictionary(Of String, DiagramLink)
        Private mdoTrafficstreams As New Dictionary(Of String, TrafficstreamDiagramItem)
        Private mdoCrossings As New Dictionary(Of String, PedestrianCrossingView)

        ''' <summary>
        '''   Retuns the instance represented in the parent diagram world.
        ''' </summary>        
        Public Overrides ReadOnly Property DiagramData() As DiagramNodes.DiagramContext
            Get
                Return diagramData2
            End Get
        End Property

        Public ReadOnly Property DiagramDataTransyt() As TransytDiagramData
            Get
                Return diagramData2
            End Get
        End Property

        ''' <summary>
        '''     The parent of the current mObject or Nothing for the root object.
        ''' </summary>
        Public Overrides ReadOnly Property Parent() As DiagramNodes.DiagramNode
            Get
                Return parentWorldCross
            End Get
        End Property

        Public ReadOnly Property ParentWorld() As TransytNetwork
            Get
                Return parentWorldCross
            End Get
        End Property

        Public Overrides ReadOnly Property XDataNodeItem As Core.IModelObject
            Get
                Return _xDataNodeItemControllerStream
            End Get
        End Property

        Public ReadOnly Property XDataNodeItemControllerStream As TRANSYTDataModel.TRANSYTData.ControllerStream
            Get
                Return _xDataNodeItemControllerStream
            End Get
        End Property

#Region "Getters for Crossings and Links related to the current Signals Object"

        ''' <summary>
        ''' These return the dictionaries' live value collections, so items registered later show up
        ''' in them.
        ''' </summary>
        Public ReadOnly Property SignalControlledLinks() As ICollection(Of DiagramLink)
            Get
                Return diagramObjectLinksSignalControlled.Values
            End Get
        End Property

        Public ReadOnly Property SignalControlledStreams() As ICollection(Of TrafficstreamDiagramItem)
            Get
                Return mdoTrafficstreams.Values
            End Get
        End Property

        Public ReadOnly Property SignalControlledCrossings() As ICollection(Of PedestrianCrossingView)
            Get
                Return mdoCrossings.Values
            End Get
        End Property

        Public Sub AddSignalControlledLink(ByVal diagramLink As DiagramLink)
            diagramObjectLinksSignalControlled.Add(diagramLink.ID, diagramLink)
        End Sub

        Public Sub AddSignalControlledStream(ByVal trafficstream As TrafficstreamDiagramItem)
            mdoTrafficstreams.Add(App.TransytHelpers.ArmTrafficStreamId.BuildFeederId(trafficstream.ParentArm.ID, trafficstream.ID, False), trafficstream)
        End Sub

        Public Sub AddSignalControlledCrossing(ByVal crossing As PedestrianCrossingView)
            mdoCrossings.Add(crossing.ID, crossing)
        End Sub

#End Region

#Region " Links to the position data"

        Public ReadOnly Property Position As Positioning.PositionVector
            Get
                Return positionControllerstream
            End Get
        End Property


#End Region

#Region "ID Related"


        Public ReadOnly Property ID As String
            Get
                Return XDataNodeItemControllerStream.UniqueID.Value
            End Get
        End Property

#End Region


#Region "Design related data"

        'Holds all signal functionality
        Private _signalData As SignalModel.SignalControllerModel = Nothing

        Public ReadOnly Property SignalData As SignalModel.SignalControllerModel
            Get
                Return _signalData
            End Get
        End Property

        Public ReadOnly Property TimingWheel As TRANSYT.Netcon.DiagramDataNS.DiagramObjectTimingWheel
            Get
                Return _timingWheel
            End Get
        End Property


#End Region


        Public Sub New(ByVal diagramDataIn As TransytDiagramData, ByVal parentIn As TransytNetwork, ByVal xcontrollerStreamIn As TRANSYTDataModel.TRANSYTData.ControllerStream)
            MyBase.New()
            Me.diagramData2 = diagramDataIn
            Me.parentWorldCross = parentIn
            Me._xDataNodeItemControllerStream = xcontrollerStreamIn

            ' ParentWorld reads parentWorldCross, so the parent must be assigned before the
            ' position vector is built on its grid.
            Me.positionControllerstream = New Positioning.PositionVector(xcontrollerStreamIn.Netcon.Position, Me.ParentWorld.Grid)

            ' The signal model is built and rebuilt before the timing wheel, so SignalData is
            ' already filled when the timing wheel is made with this node.
            _signalData = New SignalModel.SignalControllerModel(DiagramDataTransyt.DataFileTransyt, XDataNodeItemControllerStream)
            SignalData.Rebuild()

            Me._timingWheel = New TRANSYT.Netcon.DiagramDataNS.DiagramObjectTimingWheel(diagramDataIn, Me, XDataNodeItemControllerStream.TimingWheel)

        End Sub

        Protected Overrides Sub OnDisposing()
            diagramData2 = Nothing
            parentWorldCross = Nothing
            _xDataNodeItemControllerStream = Nothing
            positionControllerstream = Nothing

            _signalData = Nothing
            ' The timing wheel is disposed before it is dropped; the signal model is only
            ' dereferenced.
            If (Not Me._timingWheel Is Nothing) Then Me._timingWheel.Dispose()
            Me._timingWheel = Nothing
        End Sub

        Protected Overrides Sub OnPreRaise()
            ' Runs before each raise, applying the signal model's first stage sequence.
            _signalData.ApplyFirstStageSequence()
        End Sub

        Protected Overrides Sub OnRebuilt()

            ' A rebuilt controller passes the change on: each link gets a rebuild event, each
            ' traffic stream recalculates through its parent arm, and each crossing recalculates
            ' directly.
            For Each lk As DiagramLink In Me.SignalControlledLinks
                lk.RaiseRebuildEvent()
            Next

            For Each st As TrafficstreamDiagramItem In Me.SignalControlledStreams
                st.ParentArm.Recalculate()
            Next

            For Each cr As PedestrianCrossingView In Me.SignalControlledCrossings
                cr.Recalculate()
            Next

        End Sub

        Protected Overrides Sub OnRecalculated()
            ' Recalculation touches only the timing wheel, which is set in the constructor and
            ' cleared only on disposal.
            _timingWheel.Recalculate()
        End Sub


        ''' <summary>
        ''' Reads each phase's state at the current cycle and returns the highest-ranked one found,
        ''' in the order Green, Amber, FlashingAmber, RedAmber, Red, then Unknown. For example,
        ''' states Red, RedAmber and Amber give Amber. An empty list, or states that match none of
        ''' these, give Unknown.
        ''' </summary>
        Public Function GetDominantSignalState(entries As List(Of String)) As Status

            Dim listTypes As New List(Of Status)

            For Each entry As String In entries
                listTypes.Add(ControllerStreamTools.GetPhaseStateAtCycle(SignalData, entry))
            Next

            For Each ty As Status In listTypes
                If ty = Status.Green Then
                    Return Status.Green
                End If
            Next
            For Each ty As Status In listTypes
                If ty = Status.Amber Then
                    Return Status.Amber
                End If
            Next
            For Each ty As Status In listTypes
                If ty = Status.FlashingAmber Then
                    Return Status.FlashingAmber
                End If
            Next
            For Each ty As Status In listTypes
                If ty = Status.RedAmber Then
                    Return Status.RedAmber
                End If
            Next
            For Each ty As Status In listTypes
                If ty = Status.Red Then
                    Return Status.Red
                End If
            Next

            Return Status.Unknown

        End Function

        ''' <summary>
        ''' Unlike GetDominantSignalState, this uses the effective phase state and stops at the
        ''' first phase that is Red or Green, in list order; other states are passed over. For
        ''' example, effective states Amber, Green, Red give Green, because Green is met before Red.
        ''' </summary>
        Public Function GetRestrictiveSignalState(entries As List(Of String)) As Status
            For Each entry As String In entries
                Dim ty As Status = ControllerStreamTools.GetEffectivePhaseStateAtCycle(SignalData, entry)
                If ty = Status.Red Then
                    Return Status.Red
                End If
                If ty = Status.Green Then
                    Return Status.Green
                End If
            Next
            Return Status.Unknown
        End Function

        ''' <summary>
        ''' GetPhaseState gives the plain phase state at the cycle point and GetPhaseStatus the
        ''' effective one, matching the dominant and restrictive queries respectively.
        ''' </summary>
        Public Function GetPhaseState(ByVal phase As String) As Status
            Return ControllerStreamTools.GetPhaseStateAtCycle(SignalData, phase)
        End Function

        Public Function GetPhaseStatus(ByVal phase As String) As Status
            Return ControllerStreamTools.GetEffectivePhaseStateAtCycle(SignalData, phase)
        End Function

        ''' <summary>
        ''' Asks ControllerStreamTools for the resultant stage at the current cycle point of the
        ''' signal model.
        ''' </summary>
        Public Function GetResultantStage() As TransytSignals.Model.GuiResultantStage
            Return ControllerStreamTools.FindStageAtCycle(SignalData)
        End Function

        ''' <summary>
        ''' Builds a label with one or two parts from phase names and throws for any other count.
        ''' Names missing from SignalData.Phases become ?, so phases A and Z with only A defined
        ''' give A/?. If SignalData or its Phases is Nothing, names stays empty and the label is ?.
        ''' </summary>
        Public Function BuildPhaseLabel(ByVal phases As List(Of String)) As String
            If Not (phases.Count = 1) And Not (phases.Count = 2) Then
                Throw New Exception("Unknown Number of Phases!")
            End If

            Dim label As String
            Dim names As New List(Of String)

            If SignalData IsNot Nothing AndAlso SignalData.Phases IsNot Nothing Then
                For Each phase As String In phases
                    If Not SignalData.Phases.ContainsKey(phase) Then
                        names.Add("?")
                    Else
                        names.Add(phase)
                    End If
                Next
            End If

            If names.Count = 0 Then
                label = "?"
            ElseIf names.Count = 1 Then
                label = names(0)
            Else
                label = names(0) & "/" & names(1)
            End If

            Return label
        End Function

        ''' <summary>
        ''' Uses the same commit call as TrafficNodeDiagram.RefreshPosition.
        ''' </summary>
        Public Sub RefreshPosition()
            Position.CommitWithoutSnapRounding()
        End Sub

    End Class

End Namespace
