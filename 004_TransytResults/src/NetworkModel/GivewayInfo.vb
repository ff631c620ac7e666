' Read-only record of a stopline's giveway settings: opposing percentage, slope, offset, duration,
' controlling link and whether upstream signals are visible. The one constructor overwrites the
' -1.0 and default Duration initialisers. Conflicts is the only member the constructor leaves
' alone. It starts empty, and although the field is ReadOnly, the list's contents can still be
' changed.
Namespace NetworkModel
Public Class GivewayInfo
    Public ReadOnly GivewayOffset As New Cpdm.Units.Duration()
    Public ReadOnly GivewayDuration As New Cpdm.Units.Duration()
    Public ReadOnly PercentOpposing As Double = -1.0
    Public ReadOnly Slope As Double = -1.0
    Public ReadOnly ControllingLink As NetworkModel.Approach = Nothing
    Public ReadOnly UpstreamSignalsVisible As Boolean = False
    Public ReadOnly Conflicts As New System.Collections.Generic.List(Of NetworkModel.CtmLink)()
    Public Sub New(ByVal givewayPercentOpposingIn As Double, ByVal givewaySlopeIn As Double, ByVal givewayOffsetIn As Cpdm.Units.Duration, ByVal givewayDurationIn As Cpdm.Units.Duration, ByVal givewayControllingLinkIn As NetworkModel.Approach, ByVal givewayUpstreamSignalsVisibleIn As Boolean)
        Me.PercentOpposing = givewayPercentOpposingIn
        Me.Slope = givewaySlopeIn
        Me.GivewayOffset = givewayOffsetIn
        Me.GivewayDuration = givewayDurationIn
        Me.ControllingLink = givewayControllingLinkIn
        Me.UpstreamSignalsVisible = givewayUpstreamSignalsVisibleIn
    End Sub
End Class
End Namespace
