' Contract for one intersection result tagged with an AttTimesegment field. It holds four double
' penalty values: phase min/max, intergreen broken, stage constraint broken and cost of penalties.
Imports Core
Imports DataTypes
Imports Framework.DataModel.Types

Namespace BendContracts

    Public Interface IResult
        Inherits IModelObject

        ReadOnly Property AttTimesegment As ReportedIntField
        ReadOnly Property PhaseMinMaxPenalty As DoubleField
        ReadOnly Property IntergreenBrokenPenalty As DoubleField
        ReadOnly Property StageConstraintBrokenPenalty As DoubleField
        ReadOnly Property CostOfPenalties As DoubleField

    End Interface

End Namespace
