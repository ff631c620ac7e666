' Accumulates sum, sum of squares and count to give a running mean, population variance and
' standard error, reported as a relative error percentage for stopping checks.
Namespace LaneSimulation.Support
	Friend Class ConvergenceTracker
		Public Sum As Double
		Public SumOfSquares As Double
		Public Count As Integer
		Public Mean As Double

		Public Sub Reset()
			Sum = 0
			SumOfSquares = 0
			Count = 0
		End Sub

		Public Sub AddSample(sample As Double)
			Count += 1
			Sum += sample
			SumOfSquares += sample * sample
			Mean = Sum / Count
		End Sub

		Public Function GetVariance() As Double
			Return (SumOfSquares - Sum * Mean) / Count
		End Function

		Public Function GetStandardDeviation() As Double
			Return Math.Sqrt(GetVariance())
		End Function

		Public Function GetStandardError() As Double
			Return GetStandardDeviation() / Math.Sqrt(Count)
		End Function

		Public Function GetRelativeErrorPercent() As Double
			' A single sample gives 99999 and a mean at or below 0.1 gives 0, so very small means
			' count as converged.
			If Count = 1 Then Return 99999
			If Mean > 0.1 Then
				Return GetStandardError() / Mean * 100
			Else
				Return 0
			End If
		End Function
	End Class
End Namespace
