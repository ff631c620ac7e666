' Contract for a graph input addressed by an XPath string and bounded by double minimum, maximum
' and step-size fields.
Imports Core
Imports DataTypes
Imports Framework.DataModel.Types

Namespace BendContracts

    Public Interface IGraphInput
        Inherits IModelObject

        ReadOnly Property XPath As MetaString
        ReadOnly Property Minimum As DoubleField
        ReadOnly Property Maximum As DoubleField
        ReadOnly Property StepSize As DoubleField

    End Interface

End Namespace
