' Groups phases that share one signal controller. For a timestep, it reports whether any phase is
' effective (green) or actual (clearance).
Namespace SignalControl


Public Class CompositeController
    Public ReadOnly _phases As List(Of ControllerStreamPhase)

    Public ReadOnly Property ControllerStream As ControllerStreamModel
        Get
            Return _phases(0).Controller
        End Get
    End Property

    Public ReadOnly Property FirstPhase As ControllerStreamPhase
        Get
            Return _phases(0)
        End Get
    End Property


    Public Sub New(phasesIn As List(Of ControllerStreamPhase))
        Me._phases = phasesIn
        ' An empty list throws, and a Nothing list fails on .Count with NullReferenceException.
        ' The list is kept by reference, not copied.
        If Me._phases.Count < 1 Then
            Throw New Exception("Error, Cannot create composite controller with no phases!")
        End If
        For Each phase In Me._phases
            ' Every phase's controller must equal the first one's, which is why ControllerStream
            ' and FirstPhase can read index 0 alone.
            If Not phase.Controller.Equals(Me._phases(0).Controller) Then
                Throw New Exception("Error, Phases must all have the same signal controller. technically no real reason other than PI Offset graphs would fail as it wouldnt know which node to rotate!")
            End If
        Next

    End Sub

    ''' <summary>
    ''' Returns True as soon as any phase is effective at the timestep, and False when none is.
    ''' </summary>
    Public Function IsGreenAt(timestep As Integer) As Boolean

        For Each phase In Me._phases
            If phase.IsEffectiveAt(timestep) Then
                Return True
            End If
        Next

        Return False

    End Function

    Public Function IsClearanceAt(timestep As Integer) As Boolean
        For Each phase In Me._phases
            If phase.IsActualAt(timestep) Then
                Return True
            End If
        Next

        Return False
    End Function

End Class
End Namespace
