' Estimates one lane's flow in passenger car units per hour from its gradient, width, nearside
' position and turning traffic.
Namespace PassengerCarUnits
    Class PcuFlowCalculator
        Public Shared Function CalculateFlowPcu(ByVal gradient As Integer, ByVal laneWidth As FrameworkModelUnits.UnitDistance, ByVal turningPercent As Integer, ByVal turningRadius As FrameworkModelUnits.UnitDistance, ByVal nearsideLane As Boolean) As FrameworkModelUnits.Flow.UnitFlowPCU
            Dim c_radius As Double = turningRadius.metre
            ' Width adds 100 per metre above 3.25, so a 3.0 m lane loses 25.
            Dim c_width As Double = laneWidth.metre

            Dim c_nearside As Integer = 0
            If nearsideLane Then
                c_nearside = 1
            End If

            Dim c_uphill As Integer = 0
            If gradient > 0 Then
                c_uphill = 1
            End If

            ' This avoids dividing by zero. With turningPercent 0 the turning term is 0 anyway.
            If c_radius = 0 Or turningPercent = 0 Then
                ' A zero radius with nonzero turning makes c_turning turningPercent / 10, so 20%
                ' turning gives 2 and divides the flow by 4.
                c_radius = 0.1
            End If

            Dim c_turning As Double = turningPercent / 100 / c_radius
            ' Downhill gradients add nothing. Example: gradient 2 uphill, width 3.65, nearside,
            ' 25% turning at radius 10 gives 1896 / 1.0375 = 1827.
            Dim c_flow As Double = (2080 - 42 * c_uphill * Math.Abs(gradient) + 100 * (c_width - 3.25) - 140 * c_nearside) / (1 + 1.5 * c_turning)
            ' CInt rounds to the nearest integer rather than truncating, with halves going to the
            ' even number.
            Return New FrameworkModelUnits.Flow.UnitFlowPCU(CInt(c_flow), Cpdm.Units.Kind.Hours)
        End Function
    End Class
End Namespace
