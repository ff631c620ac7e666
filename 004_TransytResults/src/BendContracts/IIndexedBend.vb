' Contract for a bend that carries an index, through IHasIndex, and a single MetaVector position.
Imports Core
Imports Framework.DataModel.Types


Namespace BendContracts

    Public Interface IIndexedBend
        Inherits IModelObject
        Inherits Framework.DataModel.IHasIndex

        ReadOnly Property Position As MetaVector

    End Interface

End Namespace
