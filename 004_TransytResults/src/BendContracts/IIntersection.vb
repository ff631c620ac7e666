' Root contract for one intersection. It holds name, description and sequence strings and a cycle
' time with its source setting and a controller-stream string, plus child objects for controller
' properties, offsets, optimisation, advanced settings, phases, delays, stage library, sequences
' and stages, the intergreen and interstage matrices, a Netcon position and a timing wheel. Two
' data-group items mark analysis-set and result-set grouping.
Imports Core
Imports DataTypes
Imports Framework.DataModel.Types
Namespace BendContracts

    Public Interface IIntersection
        Inherits IModelObject

        ReadOnly Property Name As MetaString
        ReadOnly Property Description As MetaString
        ReadOnly Property UseSequence As MetaString
        ReadOnly Property CycleTimeSource As CycleTimeSetting
        ReadOnly Property CycleTimeControllerStream As MetaString
        ReadOnly Property CycleTime As IntNode

        ReadOnly Property Properties As IControllerDetails
        ReadOnly Property Offsets As IOffsets
        ReadOnly Property Optimisation As IOptimisation
        ReadOnly Property Advanced As IAdvancedSettings
        ReadOnly Property Phases As IPhases
        ReadOnly Property Delays As IDelays
        ReadOnly Property StageLibrary As ILibraryStages
        ReadOnly Property StageSequences As IStageSequences
        ReadOnly Property Stages As IStages
        ReadOnly Property IntergreenMatrix As IIntergreenMatrix
        ReadOnly Property InterstageMatrix As IInterstageMatrix
        ReadOnly Property Netcon As INetcon
        ReadOnly Property TimingWheel As ITimingWheel
        ''' <summary>
        ''' Results are a direct enumerable of IResult, whereas the other collections sit behind a
        ''' wrapper object.
        ''' </summary>
        ReadOnly Property Results As ISchemaEnumerable(Of IResult)

        ReadOnly Property AnalysisSetDataGroup As SimpleDataItem
        ReadOnly Property ResultSetDataGroup As ResultSetField

    End Interface

End Namespace
