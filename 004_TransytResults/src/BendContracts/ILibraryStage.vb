' Contract for a library stage that lists its phases as a MetaCSV and holds a user stage minimum.
Imports Core
Imports DataTypes
Imports Framework.DataModel.Types

Namespace BendContracts

    Public Interface ILibraryStage
        Inherits IModelObject

        ReadOnly Property PhasesInStage As MetaCSV
        ReadOnly Property UserStageMinimum As IntNode

    End Interface

End Namespace
