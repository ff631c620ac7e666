' A model object exposing its name as a MetaString.
Imports Framework.DataModel.Types

Namespace Core
    Friend Interface INamedItem
        Inherits IModelObject

#Region "Properties"
        ReadOnly Property Name() As MetaString
#End Region

    End Interface

End Namespace
