' Contract for one indexed event-log entry. It holds name, description, user, data-set and
' event-type strings and a date-time item, and [Date] is bracketed because Date is a VB keyword.
Imports Core
Imports DataTypes
Imports Framework.DataModel.Types


Namespace BendContracts

    Public Interface IEventLog
        Inherits IModelObject
        Inherits Framework.DataModel.IHasIndex

        ReadOnly Property EventName As MetaString
        ReadOnly Property Description As MetaString
        ReadOnly Property UserName As MetaString
        ReadOnly Property DataSets As MetaString
        ReadOnly Property [Date] As DateTimeDataItem
        ReadOnly Property EventType As MetaString

    End Interface

End Namespace
