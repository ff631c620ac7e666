' Gathers a set of stages, without repeats, along with the distinct controller streams they belong
' to, so they can be moved together and the move checked and undone. Snapshots, restores and
' validation cover only those streams, not the whole plan.
Namespace SignalOptimisation
    Friend Class StageSet
        Private stageList As List(Of SignalControl.Stage)
        Private controllerStreamList As List(Of SignalControl.ControllerStreamModel)
        ReadOnly Property Stages As List(Of SignalControl.Stage)
            Get
                Return Me.stageList
            End Get
        End Property
        ReadOnly Property ControllerStreams As List(Of SignalControl.ControllerStreamModel)
            Get
                Return Me.controllerStreamList
            End Get
        End Property
        ''' <summary>
        ''' With includeGroupedItems, each given stage pulls in the stages of its green-split group,
        ''' one level deep. Every given stage must then be a key in the plan's green-split groups,
        ''' or the lookup throws.
        ''' </summary>
        Public Sub New(ByVal stagesIn As List(Of SignalControl.Stage), ByVal includeGroupedItems As Boolean)
            Me.stageList = New List(Of SignalControl.Stage)
            For Each stage As SignalControl.Stage In stagesIn
                If Not Me.stageList.Contains(stage) Then
                    Me.stageList.Add(stage)
                End If
                If includeGroupedItems Then
                    For Each groupStage As SignalControl.Stage In stage.Controller.Signals.ControllerGreenSplitGroups(stage)
                        If Not Me.stageList.Contains(groupStage) Then
                            Me.stageList.Add(groupStage)
                        End If
                    Next
                End If
            Next

            controllerStreamList = New List(Of SignalControl.ControllerStreamModel)
            For Each stage As SignalControl.Stage In stageList
                If Not controllerStreamList.Contains(stage.Controller) Then
                    controllerStreamList.Add(stage.Controller)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Keyed by stream Id and then stage Id, in the form RestoreStartTimes takes back.
        ''' </summary>
        Public Function GetStreamStartTimes() As Dictionary(Of String, Dictionary(Of Integer, Integer))
            Dim dictionary As New Dictionary(Of String, Dictionary(Of Integer, Integer))
            For Each current As SignalControl.ControllerStreamModel In Me.controllerStreamList
                dictionary.Add(current.Id, current.GetStartTimes())
            Next
            Return dictionary
        End Function
        Public Sub RestoreStartTimes(ByVal startTimes As Dictionary(Of String, Dictionary(Of Integer, Integer)))
            For Each current As SignalControl.ControllerStreamModel In Me.controllerStreamList
                current.RestoreStartTimes(startTimes.Item(current.Id))
            Next
        End Sub
        ''' <summary>
        ''' Each stage moves through AdvanceStartTime, so its copies in the other sub-cycles move
        ''' with it.
        ''' </summary>
        Public Sub ShiftStages(ByVal offset As Integer)
            For Each current As SignalControl.Stage In Me.Stages
                current.AdvanceStartTime(offset)
            Next
        End Sub
        ''' <summary>
        ''' Stops at the first invalid stream; with throwOnInvalid, that stream's check throws
        ''' instead of returning False.
        ''' </summary>
        Public Function ValidateStreams(ByVal throwOnInvalid As Boolean) As Boolean
            For Each current As SignalControl.ControllerStreamModel In Me.controllerStreamList
                If Not current.CheckSignals(throwOnInvalid) Then
                    Return False
                End If
            Next
            Return True
        End Function
    End Class
End Namespace
