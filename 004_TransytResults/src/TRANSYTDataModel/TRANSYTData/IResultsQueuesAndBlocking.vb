' Queue and blocking results for a time segment: initial, mean maximum, end-of-green and
' end-of-red queues, storage capacity and use, excess-queue averages with a penalty, time wasted
' through starvation and blocking back, and an estimated blocking flag.
Imports TRANSYTDataModel.Utilities
Imports TRANSYTDataModel.TRANSYTData
Imports Framework.DataModel.Types
Imports Framework.DataModel
Imports Framework.DataModel.DataModelAttributes

Namespace TRANSYTDataModel.TRANSYTData

  Public Interface IResultsQueuesAndBlocking
    Inherits Core.IModelObject

    ReadOnly Property InitialQueue As DataTypes.ScalarNode
    ReadOnly Property MeanMaxQueue As DataTypes.ScalarNode
    ''' <summary>
    ''' Calculated of the input item MaxQueue 
    ''' </summary>
    ReadOnly Property MaxQueueStorage As DataTypes.ScalarNode
    ''' <summary>
    ''' As input item U at LinkItemsQD) 
    ''' </summary>
    ReadOnly Property UtilisedStorage As DataTypes.DoubleField
    ''' <summary>
    ''' Excess queue is reported two ways, one average for the link and one for the limit.
    ''' ExcessQueuePenalty sits beside them.
    ''' </summary>
    ReadOnly Property AverageLinkExcessQueue As DataTypes.ScalarNode
    ReadOnly Property AverageLimitExcessQueue As DataTypes.ScalarNode
    ReadOnly Property ExcessQueuePenalty As DataTypes.DoubleField 'calc
    ReadOnly Property MaxEndOfGreenQueue As DataTypes.ScalarNode
    ReadOnly Property MaxEndOfRedQueue As DataTypes.ScalarNode
    ''' <summary>
    ''' Wasted time is split into starvation and blocking back, plus a total.
    ''' </summary>
    ReadOnly Property WastedTimeStarvation As DataTypes.DoubleField
    ReadOnly Property WastedTimeBlockingBack As DataTypes.DoubleField
    ReadOnly Property WastedTimeTotal As DataTypes.DoubleField
    ''' <summary>
    ''' EstimatedBlocking is a boolean flag, separate from the numeric wasted-time values.
    ''' </summary>
    ReadOnly Property EstimatedBlocking As DataTypes.BoolDataItem
  End Interface
End Namespace
