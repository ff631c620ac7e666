' Contract for a model object that exposes its analysis sets as a schema enumerable of framework
' analysis-set objects, with no setter for callers.
Imports Core
Imports DataTypes
Imports Framework.DataModel.Types
Imports Framework.DataModel

Namespace BendContracts

    Public Interface IAnalysisSets
        Inherits IModelObject

        ReadOnly Property AnalysisSet() As ISchemaEnumerable(Of Framework.FrameworkData.IFrameworkAnalysisSet)

    End Interface

End Namespace
