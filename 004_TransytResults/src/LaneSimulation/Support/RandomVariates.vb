' Draws exponential gaps as −ln(U)/rate, with U in (0,1) so Log never sees zero, and Poisson
' counts by multiplying uniforms until the product drops to e^−mean.
Imports System.Math
Imports LaneSimulationModel.Maths

Namespace LaneSimulation.Support
	Friend Class RandomVariates
		Public Shared Function SampleExponential(random As MTRandom, rate As Double) As Double
			Return -Log(random.NextDoubleOpen()) / rate
		End Function

		Public Shared Function SamplePoisson(random As MTRandom, mean As Double) As Integer
			Dim l As Double = Exp(-mean)

			Dim k As Integer = 0

			Dim p_k As Double = 1
			Do
				k += 1
				p_k *= random.NextDoubleClosed()
			Loop While p_k > l

			Return k - 1
		End Function
	End Class
End Namespace
