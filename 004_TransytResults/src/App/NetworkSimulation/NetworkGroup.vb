' Runs several signalised network simulations as one and makes their flows agree where they
' connect. The constructor wraps each network of the plan in a simulator, and Prepare, dispose and
' the lookup properties pass through to them in list order. ComputeTotal repeats a pass of all
' simulators up to ten times. After each pass, calculateAndCheckConvergence recomputes every
' connected entry flow from its neighbours' outflows, writes it back and reports whether it has
' settled. The total returned is the last pass's sum plus the signal controller costs from the
' plan.
Imports App.Stopline.Timesteps
Imports FeatureToggles
Imports ModelNetworks
Imports NetworkModel

Namespace App.NetworkSimulation
    Friend Class NetworkGroup
        Implements INetwork

        Private _inputData As NetworkPlan

        ''' <summary>
        ''' Holds one simulator per SignalizedNetwork of the plan, in plan order; the lookups return
        ''' the first match in this order.
        ''' </summary>
        Private _networks As List(Of INetwork)

        Private ReadOnly Property InputData As NetworkModel.INetworkModel Implements ISimulationRunner.InputData
            Get
                Return _inputData
            End Get
        End Property

        Public ReadOnly Property networks As ICollection(Of INetwork)
            Get
                Return _networks
            End Get
        End Property

        Public Sub New(ByVal inputDataIn As NetworkPlan)
            ' A plan with no networks is rejected here, so every later loop runs over at least one
            ' simulator.
            If (inputDataIn.networks.Count = 0) Then
                Throw New ArgumentException("Missing Networks to Run")
            End If

            Me._inputData = inputDataIn
            Me._networks = New List(Of INetwork)
            For Each n As SignalizedNetwork In inputDataIn.networks
                Me._networks.Add(Solve(n))
            Next
        End Sub

        ''' <summary>
        ''' Allows networks to run up to 10 times (until convergence is achieved)
        ''' </summary>
        ''' <param name="dbl_conv"> convergence criteria: relative flow difference allowed between connected networks</param>
        Function ComputeTotal(dbl_conv As Double, bln_jam As Boolean) As Double _
            Implements ISimulationRunner.ComputeValue
            ' Caps the passes at ten; the loop stops earlier once a convergence check succeeds.
            Dim int_iterations As Integer = 10
            Dim convergence_achieved As Boolean = False
            Dim result As Double = 0
            Do
                int_iterations -= 1
                ' Reset on each pass so that only the final pass's network values make up the
                ' total.
                result = 0
                For Each n As INetwork In Me._networks
                    result += n.ComputeValue(dbl_conv, bln_jam)
                Next
                ' This call also rewrites entry flows, so the next pass runs on the updated
                ' inflows even when this one is judged converged.
                convergence_achieved = calculateAndCheckConvergence(dbl_conv)
            Loop While (int_iterations > 0 And Not convergence_achieved)

            ' Controller costs come from the plan's signals and are added once after the loop, not
            ' once per pass.
            Dim summary As New ControllerDelayTable(Me._inputData.signals)

            For Each item As ControllerDelay In summary.ControllerDelays.Values
                result += item.FirstCountCost
                result += item.SecondCountCost
                result += item.OverGreenPenalty
                result += item.UnderGreenPenalty
            Next

            Return result
        End Function

        Private Function calculateAndCheckConvergence(ByVal PercentageOfFlowDiff As Double) As Boolean
            Dim valueToReturn = True

            ' Every connection is visited even after a failure, so all entry flows are refreshed
            ' on each call.
            For Each entryNework In _inputData.NetworkConnections
                ' Uses the default Links property, which searches the simulators for the stopline
                ' set of this approach.
                Dim networkInstance = Me(entryNework.Item1)
                Dim averageinflow = networkInstance.InputData.GetCurrentEntryFlow().AverageFlow
                Dim uniformflow = FrameworkModelUnits.Flow.UnitFlowPCU.Zero
                For Each entryNeighbour In entryNework.Item2
                    ' Each neighbour contributes its average outflow scaled by the weight stored
                    ' with it.
                    Dim db = FrameworkModelUnits.Flow.UnitFlowPCU.Multiply(Me(entryNeighbour.Item1).Results.AverageOutFlow, entryNeighbour.Item2)
                    uniformflow = FrameworkModelUnits.Flow.UnitFlowPCU.Add(uniformflow, db)
                Next entryNeighbour
                ' The network's own uniform flow is added on top of the neighbours' share before
                ' the new value is written back.
                uniformflow = FrameworkModelUnits.Flow.UnitFlowPCU.Add(uniformflow, networkInstance.InputData.UniformFlow)
                networkInstance.InputData.SetEntryFlow(uniformflow)

                Dim difference As Double = (averageinflow.hour - uniformflow.hour)
                If (difference < 0) Then
                    difference *= -1
                End If
                ' Relative change against the larger flow, e.g. old 500 and new 450 give 50 / 500
                ' = 0.1, which fails a 0.05 criterion.
                Dim db2 = (difference / Math.Max(averageinflow.hour, uniformflow.hour))
                ' Changes of 1e-6 or less never count as a failure, whatever their relative size.
                If (difference > 0.000001 And db2 > PercentageOfFlowDiff) Then
                    valueToReturn = False
                    ' A failed connection also switches this feature flag off for the rest of the
                    ' run.
                    FeatureFlags.EnableFeature4 = False
                End If
            Next entryNework

            Return valueToReturn
        End Function

        Sub Prepare() _
            Implements ISimulationRunner.Execute
            ' Runs Execute on each simulator in list order.
            For Each item As INetwork In Me._networks
                item.Execute()
            Next
        End Sub

        Private Sub dispose() _
            Implements ISimulationRunner.Dispose
            For Each n As INetwork In Me._networks
                n.Dispose()
            Next
        End Sub

        Default Public ReadOnly Property Links(ByVal linkID As Approach) As IStoplineSet _
            Implements INetwork.Links
            Get
                ' Returns the first non-Nothing stopline set, or Nothing if no network has this
                ' approach.
                For Each network As INetwork In Me._networks
                    Dim item As IStoplineSet = network(linkID)
                    If (Not item Is Nothing) Then
                        Return item
                    End If
                Next
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property Stoplines(ByVal linkID As CtmLink) As IStopline _
            Implements INetwork.Stoplines
            Get
                For Each network As INetwork In Me._networks
                    ' Same first-match search as Links, keyed by link instead of approach.
                    Dim item As IStopline = network.Stoplines(linkID)
                    If (Not item Is Nothing) Then
                        Return item
                    End If
                Next
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Each network is wrapped in a NetworkSimulator built from its data.
        ''' </summary>
        Private Shared Function Solve(ByVal inputDataIn As SignalizedNetwork) As INetwork
            For Each stopline As CtmLink In inputDataIn.stoplines.Values
                Dim stoplineType = stopline._modelType
            Next

            Return New NetworkSimulator(inputDataIn)
        End Function


    End Class
End Namespace
