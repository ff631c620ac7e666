' Top-level network file contract. Three string attributes hold version and origin, and child
' objects give the operating mode, file description, analysis, demand and result sets, and graphs.
Imports Core
Imports Framework.DataModel.Types

Namespace BendContracts

    Public Interface INetworkFile
        Inherits IModelObject

        ReadOnly Property AttVersion As DataTypes.StringDataItem
        ReadOnly Property AttVersionLastSavedFrom As DataTypes.StringDataItem
        ReadOnly Property AttFileOrigin As DataTypes.StringDataItem

        ReadOnly Property Mode As IOperatingMode
        ReadOnly Property FileDescription As IFileDescription
        ReadOnly Property AnalysisSets As IAnalysisSets
        ReadOnly Property DemandSets As IDemandSets
        ReadOnly Property ResultSets As IResultSets
        ReadOnly Property Graphs As IGraphs

        ''' <summary>
        ''' The current analysis and demand sets are plain integer nodes, and this contract does not
        ''' link them to the set collections above.
        ''' </summary>
        ReadOnly Property CurrentAnalysisSet As DataTypes.IntNode
        ReadOnly Property CurrentDemandSet As DataTypes.IntNode

        ''' <summary>
        ''' Named Netcon but typed as IScene, so it returns the whole scene, not the INetcon
        ''' position object.
        ''' </summary>
        ReadOnly Property Netcon As IScene
    End Interface

End Namespace
