' Bundles a data file for comparison with its display colour and its analysis and demand set, all
' four fixed at construction. ComparisonGroup reads a Nothing set as running all sets.
Namespace App.RunSets

Public Class ComparisonFile

    Public ReadOnly DataFile As Framework.DataFileNS.DataFile
    Public ReadOnly Color As System.Drawing.Color
    Public ReadOnly AnalysisSet As Framework.FrameworkData.IFrameworkAnalysisSet
    Public ReadOnly DemandSet As Framework.FrameworkData.IFrameworkDemandSet


    Public Sub New(dataFileIn As Framework.DataFileNS.DataFile,
                   colourIn As System.Drawing.Color,
                   analysisSetIn As Framework.FrameworkData.IFrameworkAnalysisSet,
                   demandSetIn As Framework.FrameworkData.IFrameworkDemandSet)

        DataFile = dataFileIn
        Color = colourIn
        AnalysisSet = analysisSetIn
        DemandSet = demandSetIn


    End Sub

End Class
End Namespace
