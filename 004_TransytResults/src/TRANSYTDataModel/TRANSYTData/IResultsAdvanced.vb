' Diagnostic and penalty results for a time segment: penalty terms, warm-up and convergence
' checks, end-of-time-segment queues, a controller value with a validity flag, the PCU factor, and
' weighted and unweighted performance indexes.
Imports TRANSYTDataModel.Utilities
Imports TRANSYTDataModel.TRANSYTData
Imports Framework.DataModel.Types
Imports Framework.DataModel
Imports Framework.DataModel.DataModelAttributes

Namespace TRANSYTDataModel.TRANSYTData

  Public Interface IResultsAdvanced
    Inherits Core.IModelObject


    ReadOnly Property DegreeOfSaturationPenalty As DataTypes.DoubleField
    ReadOnly Property PedGapAcceptingPenalty As DataTypes.DoubleField
    ''' <summary>
    ''' Warm-up and convergence each pair a boolean outcome with a double that measures it, so a
    ''' false flag can be read against its error or measure value.
    ''' </summary>
    ReadOnly Property WarmedUp As DataTypes.BoolDataItem
    ReadOnly Property WarmedUpError As DataTypes.DoubleField
    ReadOnly Property Converged As DataTypes.BoolDataItem
    ReadOnly Property ConvergenceMeasure As DataTypes.DoubleField
    ''' <summary>
    ''' These three queues carry an EoTS suffix. Queues without the suffix appear in the queues and
    ''' blocking group.
    ''' </summary>
    ReadOnly Property MeanMaxQueueEoTS As DataTypes.ScalarNode
    ReadOnly Property MaxEndOfGreenQueueEoTS As DataTypes.ScalarNode
    ReadOnly Property MaxEndOfRedQueueEoTS As DataTypes.ScalarNode

    ReadOnly Property TxC As DataTypes.IntNode

    ''' <summary>
    ''' TxCValid is a boolean that goes with the integer TxC above.
    ''' </summary>
    ReadOnly Property TxCValid As DataTypes.BoolDataItem


    ReadOnly Property PCUFactor As DataTypes.DoubleField
    ReadOnly Property CostOfPenalties As DataTypes.DoubleField
    ReadOnly Property ControllerStreamPenalties As DataTypes.DoubleField


    ''' <summary>
    ''' The performance index comes in two forms, unweighted and weighted.
    ''' </summary>
    ReadOnly Property UnweightedPerformanceIndex As DataTypes.DoubleField
    ReadOnly Property PerformanceIndex As DataTypes.DoubleField
  End Interface
End Namespace
