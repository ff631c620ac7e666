' A model object carrying a MetaUniqueID that identifies it.
Imports Framework.DataModel.Types

Namespace Core

    Public Interface IUniquelyIdentified
        Inherits IModelObject

#Region "Properties"
        ReadOnly Property UniqueID() As MetaUniqueID
#End Region

    End Interface

End Namespace
