' Contract that wraps the event-log entries as a schema enumerable of IEventLog.
Imports Core
Imports Framework.DataModel.Types
Namespace BendContracts

    Public Interface IEventLogList
        Inherits IModelObject

        ReadOnly Property EventLogs As ISchemaEnumerable(Of IEventLog)

    End Interface

End Namespace
