Imports App.Utilities
Imports Framework.DataFileNS
Imports OptimiserAnalysis

Namespace App.Base
''' <summary>
''' Default analyser-graph hook: it accepts every data file and adds no graphs. Subclasses override
''' both members.
''' </summary>
Friend Class AnalyserGraphsBase

    Protected Friend Sub New()
    End Sub

    ' Handles new data file being loaded
    Public Overridable Function IsAvailableFor(ByVal dataFile As DataFile) As Boolean
        ' Returning False would stop the file from loading.
        Return True 'Proceed with loading the file
    End Function

    ' Analysis Set has been completed. Add Graphs to data set here.
    Public Overridable Sub PopulateGraphs(ByVal dataFile As DataFile, ByVal resultsName As String, ByRef graphs As SortableBindingList(Of ResultTarget))
    End Sub

End Class
End Namespace
