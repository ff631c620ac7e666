' Declares a link's give-way settings and its conflicts as read-only nodes, for implementers that
' also carry the IModelObject members used to merge, load and write the model.
Imports Core
Imports DataTypes
Imports TRANSYTDataModel.TRANSYTData
Imports Framework.DataModel.Types

Namespace TransytResults

    ''' <summary>
    ''' Give-way data of a link: the give-way settings and its conflicts.
    ''' </summary>
    Public Interface IConflictHolder
        Inherits IModelObject

        ReadOnly Property SameAsMajorLink As BoolDataItem
        ReadOnly Property PercentageOpposed As IntNode
        ReadOnly Property OpposedByConflict1Only As IntNode
        ''' <summary>
        ''' The three capacity limits are all held in PCU flow nodes.
        ''' </summary>
        ReadOnly Property MaxFlowAtGiveWay As FlowPcuNode
        ReadOnly Property MaxFlowAtGiveWayUnopposed As FlowPcuNode
        ReadOnly Property MaxCongestedCapacity As FlowPcuNode
        ReadOnly Property UseRR67 As BoolDataItem
        ReadOnly Property NumberOfStorageSpaces As IntNode
        ReadOnly Property RadiusOfTurn As DistanceNode
        ReadOnly Property VisibilityRestricted As BoolDataItem
        ''' <summary>
        ''' The restriction is described by a kind plus two string references, one to a link and one
        ''' to a traffic stream.
        ''' </summary>
        ReadOnly Property VisibilityRestrictedBy As VisibilityRestrictedByType
        ReadOnly Property VisibilityRestrictedByLink As MetaString
        ReadOnly Property VisibilityRestrictedByTrafficStream As MetaString
        ReadOnly Property Conflict As ISchemaEnumerable(Of IConflict)

    End Interface

End Namespace
