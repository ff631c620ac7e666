Imports FrameworkModelUnits.Flow

Namespace FlareCalculation
    Friend Class FlareCalculator

        ''' <summary>
        ''' Percentage by which the flow could grow before the degree of saturation (a percentage)
        ''' reaches the threshold; no flow gives 999999.
        ''' </summary>
        Public Shared Function GetPracticalReserveCapacity(ByVal capacity As UnitFlowPCU, ByVal degreeOfSaturation As Double, ByVal threshold As Double) As Double
            If degreeOfSaturation <= 0.0 Then Return 999999.0
            Return (threshold / degreeOfSaturation - 1.0) * 100.0
        End Function

    End Class
End Namespace
