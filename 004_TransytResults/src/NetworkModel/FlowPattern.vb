' Keeps a per-step flow series together with its mean, which is recomputed after every
' construction and every change.
Namespace NetworkModel
Public Class FlowPattern
    Private _flows() As FrameworkModelUnits.Flow.UnitFlowPCU

    Private _averageFlow As FrameworkModelUnits.Flow.UnitFlowPCU

    Public ReadOnly Property AverageFlow() As FrameworkModelUnits.Flow.UnitFlowPCU
        Get
            Return _averageFlow
        End Get
    End Property

    ''' <summary>
    ''' Throws IndexOutOfRangeException for an index outside the series.
    ''' </summary>
    Public Function GetFlow(index As Integer) As FrameworkModelUnits.Flow.UnitFlowPCU
        Return _flows(index)
    End Function

    Public Sub New(flowPatternIn As List(Of FrameworkModelUnits.Flow.UnitFlowPCU))
        ReDim _flows(flowPatternIn.Count - 1)
        For i = 0 To flowPatternIn.Count - 1
            _flows(i) = flowPatternIn(i)
        Next
        ComputeAverage()
    End Sub

    Public Sub New(flowPatterIn As FlowPattern, flowIn As FrameworkModelUnits.Flow.UnitFlowPCU)
        ' A zero source average or a zero target makes every step equal to the target instead of
        ' scaling, so this ratio is not used when either one is zero.
        Dim scaleFactor As Double = flowIn.hour / flowPatterIn.AverageFlow.hour
        Dim hasZeroFlow As Boolean = flowPatterIn.AverageFlow.hour = 0.0 Or flowIn.hour = 0.0

        ReDim _flows(flowPatterIn._flows.Count - 1)
        For i = 0 To flowPatterIn._flows.Count - 1
            If hasZeroFlow Then
                _flows(i) = flowIn
            Else
                _flows(i) = flowPatterIn._flows(i) * scaleFactor
            End If
        Next
        ComputeAverage()
    End Sub

    Public Sub AddPattern(other As FlowPattern)
        ' Steps are added pairwise, so both series must have the same length.
        If _flows.Count <> other._flows.Count Then
            Throw New Exception("Both Flow items must have the same number")
        End If
        For i As Integer = 0 To _flows.Count - 1
            _flows(i) = _flows(i) + other._flows(i)
        Next
        ComputeAverage()
    End Sub

    Private Sub ComputeAverage()
        ' Sums in Decimal. An empty series, such as a pattern built from an empty list, makes
        ' Decimal.Divide throw DivideByZeroException.
        Dim num As Decimal = 0D
        For i As Integer = 0 To _flows.Count - 1
            num += New Decimal(_flows(i).hour)
        Next
        _averageFlow = New FrameworkModelUnits.Flow.UnitFlowPCU(Decimal.Divide(num, New Decimal(_flows.Count)), Cpdm.Units.Kind.Hours)
    End Sub

End Class
End Namespace
