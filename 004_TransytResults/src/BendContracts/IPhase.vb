' Contract for one signal phase. It holds a name, minimum, controller-minimum and maximum greens,
' start and end displacements, a phase type, blackout, red-with-amber and amber times, its green
' periods, and an analysis-set data group.
Imports Core
Imports DataTypes
Imports Framework.DataModel.Types

Namespace BendContracts

    Public Interface IPhase
        Inherits IModelObject

        ReadOnly Property Name As MetaString
        ReadOnly Property MinimumGreen As IntNode
        ReadOnly Property ControllerMinimumGreen As IntNode
        ReadOnly Property MaximumGreen As IntNode
        ReadOnly Property RelativeStartDisplacement As IntNode
        ReadOnly Property RelativeEndDisplacement As IntNode
        ReadOnly Property Type As Framework.FrameworkData.MetaEnumerationPhaseTypes
        ReadOnly Property BlackoutTime As IntNode
        ReadOnly Property StartingRedWithAmber As IntNode
        ReadOnly Property AmberTime As IntNode
        ''' <summary>
        ''' Each phase owns its green periods through IGreenPeriods, not a shared list.
        ''' </summary>
        ReadOnly Property GreenPeriods As IGreenPeriods

        ReadOnly Property AnalysisSetDataGroup As SimpleDataItem

    End Interface

End Namespace
