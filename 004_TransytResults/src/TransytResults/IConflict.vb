' Contract for one indexed conflict. It holds a description, a controlling type node, and the
' controlling link and traffic streams as strings, including a from/to stream pair. It also
' carries an integer percentage opposing, a double slope coefficient, an upstream-signals-visible
' flag, integer shift and duration, and an analysis-set data group.
Imports Core
Imports DataTypes
Imports TRANSYTDataModel.TRANSYTData
Imports Framework.DataModel.Types

Namespace TransytResults

    Public Interface IConflict
        Inherits IModelObject
        Inherits Framework.DataModel.IHasIndex

        ReadOnly Property Description As MetaString
        ReadOnly Property ControllingType As ControllingTypeNode
        ReadOnly Property ControllingLink As MetaString
        ReadOnly Property ControllingTrafficStream As MetaString
        ReadOnly Property ControllingFromTrafficStream As MetaString
        ReadOnly Property ControllingToTrafficStream As MetaString
        ReadOnly Property PercentageOpposing As IntNode
        ReadOnly Property SlopeCoefficient As DoubleField
        ReadOnly Property UpstreamSignalsVisible As BoolDataItem
        ReadOnly Property ConflictShift As IntNode
        ReadOnly Property ConflictDuration As IntNode
        ReadOnly Property AnalysisSetDataGroup As SimpleDataItem

    End Interface

End Namespace
