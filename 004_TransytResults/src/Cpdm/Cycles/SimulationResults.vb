' Per-timestep results of a stopline, adding to FlowStateBase a start index, a demand array, an
' accumulated queue, a potential flow and a period colour. Reset clears these together with the
' base flows.
Namespace Cpdm.Cycles
    Public Class SimulationResults
        Inherits Cpdm.Stoplines.FlowStateBase
        ''' <summary>
        ''' PedestrianStopline.ComputeQueueDelay starts summing demands from this index.
        ''' </summary>
        Public StartIndex As Integer = 0  '0 based counter

        Public Demands As Double() '0 based

        '== For Queue prediction ==
        Public AccumulatedQueue As Double = 0
        ''' <summary>
        ''' StoplineModel reads this as the previous step's arrivals when deciding whether a queue
        ''' hold starts.
        ''' </summary>
        Public PotentialFlow As Double = 0

        ' Extra calculation parameters 
        Public Period As OpposingFlowCapacity.PeriodColour = OpposingFlowCapacity.PeriodColour.Black

        Public Sub New(inputDataIn As NetworkModel.ResettableFlowState)
            MyBase.New(inputDataIn)
        End Sub

        Public Overrides Sub Reset()
            MyBase.Reset()
            StartIndex = 0
            AccumulatedQueue = 0
            PotentialFlow = 0

            ' Zeroes the demand array in place, keeping its length, and skips it while it is still
            ' unallocated. Period is left as it is.
            If Me.Demands IsNot Nothing Then
                For i As Integer = 0 To Me.Demands.Count - 1
                    Me.Demands(i) = 0
                Next
            End If
        End Sub

    End Class

End Namespace
