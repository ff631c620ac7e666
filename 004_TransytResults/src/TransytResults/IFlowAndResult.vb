Imports Core
Imports DataTypes
Imports TRANSYTDataModel.TRANSYTData
Imports Framework.DataModel.Types

Namespace TransytResults

    ''' <summary>
    ''' Flows and results of an assignment path in one time segment.
    ''' </summary>
    Public Interface IFlowAndResult
        Inherits ITimeSegmentItem

    End Interface

End Namespace
