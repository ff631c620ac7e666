' Declares the entry settings shared by a link's sources as read-only nodes under the IModelObject
' contract.
Imports Core
Imports DataTypes
Imports TRANSYTDataModel.TRANSYTData
Imports Framework.DataModel.Types

Namespace TransytResults

    ''' <summary>
    ''' Entry settings shared by the sources of a link.
    ''' </summary>
    Public Interface IEntry
        Inherits IModelObject

        ReadOnly Property SourceTrafficType As MetaEnumerationSourceTrafficType
        ''' <summary>
        ''' Cruise time and cruise speed are held side by side as separate nodes.
        ''' </summary>
        ReadOnly Property CruiseTime As DoubleField
        ReadOnly Property CruiseSpeed As SpeedNode
        ReadOnly Property FreeRunningSpeed As SpeedNode
        ReadOnly Property StationaryTime As DoubleField
        ReadOnly Property AnalysisSetDataGroup As SimpleDataItem

    End Interface

End Namespace
