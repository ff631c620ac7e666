' Turns a per-vehicle average delay into a letter grade from A to F, using separate second
' thresholds for arterial and freeway roads, and maps a grade to a display color. GradeFromMinutes
' wraps a minute value in a delay object and defers to GradeFromWaitTime, whose result can be
' passed to GradeToColor.
Namespace LevelOfService
    Class LevelOfServiceGrader
        Enum RoadClass
            Arterial = 0
            Freeway = 1
        End Enum

        Public Shared Function GradeFromMinutes(ByVal road As RoadClass, ByVal minutes As Double) As String
            Return GradeFromWaitTime(road, New DelayMetrics.AverageDelayPerVeh(minutes, Cpdm.Units.Kind.Minutes))
        End Function

        Public Shared Function GradeFromWaitTime(ByVal road As RoadClass, ByVal waitTime As DelayMetrics.AverageDelayPerVeh) As String
            Dim calc As String
            ' The delay is read in minutes and scaled to seconds, and each threshold is an
            ' inclusive upper bound. For example, 0.3 minutes is 18 seconds, a B on a freeway but
            ' a C on an arterial, and exactly 10 seconds is still an A.
            Dim c_seconds As Double = waitTime.minute * 60
            If road = RoadClass.Freeway Then
                ' Negative delays grade as ?, as does any road value outside the two enum members.
                If c_seconds < 0 Then
                    calc = "?"
                ElseIf c_seconds <= 10 Then
                    calc = "A"
                ElseIf c_seconds <= 20 Then
                    calc = "B"
                ElseIf c_seconds <= 35 Then
                    calc = "C"
                ElseIf c_seconds <= 55 Then
                    calc = "D"
                ElseIf c_seconds <= 80 Then
                    calc = "E"
                Else
                    calc = "F"
                End If
            ElseIf road = RoadClass.Arterial Then
                If c_seconds < 0 Then
                    calc = "?"
                ElseIf c_seconds <= 10 Then
                    calc = "A"
                ElseIf c_seconds <= 15 Then
                    calc = "B"
                ElseIf c_seconds <= 25 Then
                    calc = "C"
                ElseIf c_seconds <= 35 Then
                    calc = "D"
                ElseIf c_seconds <= 50 Then
                    calc = "E"
                Else
                    calc = "F"
                End If
            Else
                calc = "?"
            End If
            Return calc
        End Function

        ''' <summary>
        ''' A and B map to green, C and D to dark orange, and E and F to red; anything else,
        ''' including ?, maps to black.
        ''' </summary>
        Public Shared Function GradeToColor(ByVal grade As String) As Color
            Dim calc As Color
            Select Case grade
                Case "A", "B"
                    calc = Color.Green
                Case "C", "D"
                    calc = Color.DarkOrange
                Case "E"
                    calc = Color.Red
                Case "F"
                    calc = Color.Red
                Case Else
                    calc = Color.Black
            End Select
            Return calc
        End Function
    End Class
End Namespace
