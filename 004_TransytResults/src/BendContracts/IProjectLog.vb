' Contract for project-log state: custom status and event-log lists under the names CustomStatuss
' and EventLogss, a show-comment-on-save flag and a log-events flag.
Imports Core
Imports DataTypes
Imports Framework.DataModel.Types
Namespace BendContracts

    Public Interface IProjectLog
        Inherits IModelObject

        ReadOnly Property CustomStatuss As ICustomStatusList
        ReadOnly Property ShowCommentScreenOnSave As BoolDataItem
        ReadOnly Property EventLogss As IEventLogList
        ReadOnly Property LogEvents As BoolDataItem

    End Interface

End Namespace
