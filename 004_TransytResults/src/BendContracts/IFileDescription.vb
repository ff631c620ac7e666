' Contract for the file description read by INetworkFile: a title string and a template image
' string.
Imports Core
Imports Framework.DataModel.Types

Namespace BendContracts

    Public Interface IFileDescription
        Inherits IModelObject

        ReadOnly Property Title() As MetaString
        ReadOnly Property TemplateImage() As MetaString

    End Interface
End Namespace
