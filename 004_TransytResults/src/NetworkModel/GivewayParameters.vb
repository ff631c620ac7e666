' Bundles the giveway settings of an approach: opposed and unopposed maximum flows, the opposed
' percentages, a congested maximum flow and the list of conflicts.
Namespace NetworkModel
Public Class GivewayParameters

    Public ReadOnly MaxFlowOpposed As FrameworkModelUnits.Flow.UnitFlowPCU

    Public ReadOnly MaxFlowUnopposed As FrameworkModelUnits.Flow.UnitFlowPCU

    Public ReadOnly PercentOpposed As Double = -1.0

    Public ReadOnly OpposedByConflict1Only As Double = -1.0


    Public ReadOnly CtmMaxFlowCongested As FrameworkModelUnits.Flow.UnitFlowPCU

    Public ReadOnly Conflicts As IList(Of GivewayInfo)

    Public Sub New(givewayMaxFlowOpposedIn As FrameworkModelUnits.Flow.UnitFlowPCU, givewayMaxFlowUnopposedIn As FrameworkModelUnits.Flow.UnitFlowPCU, givewayPercentOpposedIn As Double, opposedByConflict1OnlyIn As Double, givewayCtmMaxFlowCongestedIn As FrameworkModelUnits.Flow.UnitFlowPCU, conflictsIn As List(Of GivewayInfo))
        MaxFlowOpposed = givewayMaxFlowOpposedIn
        MaxFlowUnopposed = givewayMaxFlowUnopposedIn
        PercentOpposed = givewayPercentOpposedIn
        OpposedByConflict1Only = opposedByConflict1OnlyIn
        CtmMaxFlowCongested = givewayCtmMaxFlowCongestedIn
        ' The conflict list is stored as passed, not copied, so later changes to the caller's list
        ' show through Conflicts.
        Conflicts = conflictsIn
    End Sub
End Class
End Namespace
