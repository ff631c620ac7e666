' Holds the three tuning values that GapDetector.FindGapStart reads to split a cyclic flow profile
' into runs of flow and gaps; FindGapStart rejects any negative value.
Namespace GapAnalysis
    Friend Class GapDetectionOptions
        Private _zeroFlowThreshold As Double

        Private _averageFlowThreshold As Double

        Private _maximumAllowedHeadway As Integer

        Public Sub New()
            ' Only the zero-flow threshold gets a default, so the other two start at 0: one
            ' below-threshold cell ends a run, and any run with positive flow qualifies.
            ZeroFlowThreshold = 20.0
        End Sub

        Public Property ZeroFlowThreshold As Double
            Get
                Return _zeroFlowThreshold
            End Get
            Set
                _zeroFlowThreshold = Value
            End Set
        End Property

        Public Property AverageFlowThreshold As Double
            Get
                Return _averageFlowThreshold
            End Get
            Set
                _averageFlowThreshold = Value
            End Set
        End Property

        Public Property MaximumAllowedHeadway As Integer
            Get
                Return _maximumAllowedHeadway
            End Get
            Set
                _maximumAllowedHeadway = Value
            End Set
        End Property
    End Class
End Namespace
