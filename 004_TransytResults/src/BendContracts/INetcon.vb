' Contract that places the Netcon element through a single MetaVector position.
Imports Core
Imports Framework.DataModel.Types

Namespace BendContracts

    Public Interface INetcon
        Inherits IModelObject

        ReadOnly Property Position As MetaVector

    End Interface

End Namespace
