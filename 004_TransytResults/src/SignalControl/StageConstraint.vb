' Holds one link between a stage of one controller stream and a stage of another, recording
' whether their starts, their ends or both are locked, and the offset given for each lock.
Namespace SignalControl

Public Class StageConstraint

    Public ReadOnly Stage1 As Stage
    Public ReadOnly Stage2 As Stage
    Public ReadOnly HasStartConstraint As Boolean = False
    Public ReadOnly HasEndConstraint As Boolean = False
    Public ReadOnly StartOffset As Integer = -1
    Public ReadOnly EndOffset As Integer = -1
    Public Sub New(ByVal stage1In As Stage, ByVal stage2In As Stage, ByVal hasStartContraintIn As Boolean, ByVal hasEndConstrainIn As Boolean, ByVal startOffsetIn As Integer, ByVal endOffsetIn As Integer)
        Stage1 = stage1In
        Stage2 = stage2In
        HasStartConstraint = hasStartContraintIn
        HasEndConstraint = hasEndConstrainIn
        StartOffset = startOffsetIn
        EndOffset = endOffsetIn
    End Sub
End Class
End Namespace
