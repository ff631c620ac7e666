' Contract for one custom status entry that holds a single string Status value.
Imports Core
Imports Framework.DataModel.Types
Namespace BendContracts

    Public Interface ICustomStatus
        Inherits IModelObject

        ReadOnly Property Status As MetaString

    End Interface

End Namespace
