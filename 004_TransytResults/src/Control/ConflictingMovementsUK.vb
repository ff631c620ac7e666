Namespace Control
''' <summary>
''' Plain data holder with no logic; Conflicts starts as Nothing, so a list must be assigned before
''' entries are added.
''' </summary>
Public Class StreamConflict
    Public Property DestinationTrafficStream As String
    Public Property MaxFlowOpposed As FrameworkModelUnits.Flow.UnitFlowPCU
    Public Property MaxFlowUnopposed As FrameworkModelUnits.Flow.UnitFlowPCU
    Public Property PercentOpposed As Integer
    Public Property Conflicts As List(Of ConflictDetail)
End Class
''' <summary>
''' Describes one conflict between two streams; instances are held in StreamConflict.Conflicts.
''' </summary>
Public Class ConflictDetail
    Public Property ControllingType As PathState
    Public Property FromStream As String
    Public Property ToStream As String
    Public Property PercentOpposing As Integer
    Public Property SlopeCoefficient As Double
End Class
End Namespace
