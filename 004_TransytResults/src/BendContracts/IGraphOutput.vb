' Contract for one graph output: an XPath string and the colour item used for it.
Imports Core
Imports DataTypes
Imports Framework.DataModel.Types

Namespace BendContracts

    Public Interface IGraphOutput
        Inherits IModelObject

        ReadOnly Property XPath As MetaString
        ReadOnly Property Colour As ColourDataItem

    End Interface

End Namespace
