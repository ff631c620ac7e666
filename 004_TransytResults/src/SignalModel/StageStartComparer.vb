' Sorts resultant stages by start time measured from the controller's first stage start, with
' earlier starts pushed forward one cycle.
Imports System.Collections.Generic
Imports TransytSignals.Model

Namespace SignalModel

    Class StageStartComparer
        Implements IComparer(Of GuiResultantStage)

        Private signalsIn As SignalControllerModel

        Sub New(ByVal signalsIn As SignalControllerModel)
            Me.signalsIn = signalsIn
        End Sub

        Private Function Compare(ByVal x As GuiResultantStage, ByVal y As GuiResultantStage) As Integer Implements IComparer(Of GuiResultantStage).Compare
            If x.Equals(y) Then
                Return 0
            Else
                ' With a cycle of 90 and a first start of 30, a stage starting at 10 gives -20,
                ' which wraps to 70. It therefore sorts after a stage starting at 50, whose offset
                ' is 20.
                Dim s1 As Integer = x.StartTime - Me.signalsIn.FirstStageStart
                Dim s2 As Integer = y.StartTime - Me.signalsIn.FirstStageStart
                If s1 < 0 Then
                    s1 += Me.signalsIn.Cycletime
                End If
                If s2 < 0 Then
                    s2 += Me.signalsIn.Cycletime
                End If

                Return s1 - s2
            End If
        End Function

    End Class

End Namespace
