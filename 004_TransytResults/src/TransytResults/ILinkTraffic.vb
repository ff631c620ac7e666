' Contract for a link's traffic settings: traffic model and active-model values, stop, delay and
' assignment-delay weightings, an exclude-from-results flag, max queue storage, limits with
' penalties, start and end displacements, advanced options and an analysis-set data group.
Imports Core
Imports DataTypes
Imports TRANSYTDataModel.TRANSYTData

Namespace TransytResults

    Public Interface ILinkTraffic
        Inherits IModelObject

        ReadOnly Property TrafficModel As TrafficModelSetting
        ReadOnly Property TrafficModelActive As MetaEnumerationLinkTrafficModelActive
        ReadOnly Property StopWeighting As IntNode
        ReadOnly Property DelayWeighting As IntNode
        ReadOnly Property AssignmentDelayWeighting As IntNode
        ReadOnly Property ExcludeFromResultsCalculation As BoolDataItem
        ReadOnly Property MaxQueueStorage As ScalarNode
        ''' <summary>
        ''' Queue, degree-of-saturation and pedestrian gap-accepting limits each use a Has flag and
        ''' an excess penalty, and the first two also have a limit value.
        ''' </summary>
        ReadOnly Property HasQueueLimit As BoolDataItem
        ReadOnly Property QueueLimit As ScalarNode
        ReadOnly Property ExcessQueuePenalty As DoubleField
        ReadOnly Property HasDegreeOfSaturationLimit As BoolDataItem
        ReadOnly Property DegreeOfSaturationLimit As IntNode
        ReadOnly Property ExcessDegreeOfSaturationPenalty As DoubleField
        ''' <summary>
        ''' LowDegreeOfSaturationPenalty has no flag or limit value of its own in this contract.
        ''' </summary>
        ReadOnly Property LowDegreeOfSaturationPenalty As DoubleField
        ReadOnly Property HasPedGapAcceptingPenalty As BoolDataItem
        ReadOnly Property GapAcceptingLimit As FlowPcuNode
        ReadOnly Property ExcessGapAcceptingPenalty As DoubleField
        ReadOnly Property RelativeStartDisplacement As IntNode
        ReadOnly Property RelativeEndDisplacement As IntNode
        ReadOnly Property Advanced As IAdvancedOptions
        ReadOnly Property AnalysisSetDataGroup As SimpleDataItem

    End Interface

End Namespace
