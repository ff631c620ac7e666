' Contract for operating-mode state: an advanced-mode flag, a student-version flag and an integer
' count node.
Imports Core
Imports DataTypes
Imports Framework.DataModel.Types

Namespace BendContracts

    Public Interface IOperatingMode
        Inherits IModelObject

        ReadOnly Property AdvancedMode() As BoolDataItem
        ReadOnly Property StudentVersion() As BoolDataItem
        ReadOnly Property FileChangedForDemoRunsCount() As IntNode

    End Interface
End Namespace
