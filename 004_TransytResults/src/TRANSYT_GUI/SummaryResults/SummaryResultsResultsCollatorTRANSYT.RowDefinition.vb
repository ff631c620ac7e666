Imports Framework.DataFileNS
Imports SummaryTables

Namespace TRANSYT_GUI.SummaryResults
    Partial Public Class SummaryResultsResultsCollatorTRANSYT

        ''' <summary>
        ''' The table row of a results summary: the network, or the collection the results belong
        ''' to. The row header leads to the results.
        ''' </summary>
        Private Function BuildRowDefinition(ByVal dataFile As DataFile, ByVal summary As TransytResults.IRunSummary) As NetworkElementDefinition
            Dim owner As Core.IModelObject = summary.Parent
            Dim name As String = Localisation.Translator.Translate("Network")
            If TypeOf owner Is Core.IUniquelyIdentified AndAlso TypeOf owner Is TRANSYTDataModel.TRANSYTData.Collection Then
                name = String.Format(Localisation.Translator.Translate("Collection {0}"), CType(owner, Core.IUniquelyIdentified).UniqueID.Value)
            End If
            Return New NetworkElementDefinition(name, name, Global.Utilities.DataModelUtilities.UtilDataModelXPathHelper.GetNodeXPath(owner), Global.Utilities.DataModelUtilities.UtilDataModelXPathHelper.GetNodeXPath(summary))
        End Function

    End Class
End Namespace
