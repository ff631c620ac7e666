Imports TRANSYTDataModel.Utilities
Imports TRANSYTDataModel.TRANSYTData
Imports Framework.DataModel.Types
Imports Framework.DataModel
Imports Framework.DataModel.DataModelAttributes

Namespace TRANSYTDataModel.TRANSYTData

  Public Interface IResultsFlowsAndSignals
    Inherits Core.IModelObject


    ''' <summary>
    ''' Area II.15.2.1 and calculated in II.15.2.6
    '''F of II.15.2.6 may be adjusted if F&lt;FMIN(1) II.15.2.12 so do not "use in LoS"
    ''' </summary>
    ReadOnly Property CalculatedFlowEnteringLTS As DataTypes.FlowPcuNode 'calculated
    ''' <summary>
    ''' Flows entering and leaving are both kept, with FlowDiscrepancy and AdjustedFlowWarning
    ''' beside them.
    ''' </summary>
    ReadOnly Property CalculatedFlowOutOfLTS As DataTypes.FlowPcuNode 'calculated
    ReadOnly Property FlowDiscrepancy As DataTypes.FlowPcuNode 'calc
    ReadOnly Property AdjustedFlowWarning As DataTypes.BoolDataItem 'calc

    ''' <summary>
    ''' Saturation flow, capacity and degree of saturation are grouped, and DOSThresholdExceeded is
    ''' a flag next to them.
    ''' </summary>
    ReadOnly Property CalculatedSatFlow As DataTypes.FlowPcuNode 'calculated
    ReadOnly Property CalculatedCapacity As DataTypes.FlowPcuNode 'calculated
    ReadOnly Property DegreeOfSaturation As DataTypes.DoubleField 'calc
    ReadOnly Property DOSThresholdExceeded As DataTypes.BoolDataItem 'calc

    ReadOnly Property PracticalReserveCapacity As DataTypes.DoubleField 'calc
    ReadOnly Property MeanModulusOfError As DataTypes.DoubleField 'calc

    ''' <summary>
    ''' FlowOnRed is a ScalarNode, while the other flow-by-period fields are FlowPcuNode.
    ''' </summary>
    ReadOnly Property FlowOnRed As DataTypes.ScalarNode 'calc
    ReadOnly Property FlowDuringGreen As DataTypes.FlowPcuNode 'calc
    ReadOnly Property FlowDuringAfterGreen As DataTypes.FlowPcuNode 'calc
    ReadOnly Property FlowDuringGapAccepting As DataTypes.FlowPcuNode 'calc
    ReadOnly Property FlowDuringBeforeGreen As DataTypes.FlowPcuNode ' calc

    ''' <summary>
    ''' Actual and effective green are stored as separate values.
    ''' </summary>
    ReadOnly Property ActualGreen As DataTypes.DoubleField 'calc
    ReadOnly Property EffectiveGreen As DataTypes.DoubleField 'calc

  End Interface
End Namespace
