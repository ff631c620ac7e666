Imports Framework.DataFileNS
Imports TRANSYT.DataFileNS

Namespace TRANSYT_GUI.Forms
''' <summary>
''' The TRANSYT summary results window: the network and the collections marked for reports, with
''' the columns and sets chosen in the file's summary results options.
''' </summary>
Friend Class frmSummaryResultsAPP
    Inherits FrameworkGui.Forms.frmSummaryResults

    Public Sub New(ByVal dataFileIn As DataFile)
        MyBase.New(dataFileIn)
    End Sub

    Protected Overrides Function CreateTable() As Framework.SummaryResults.SummaryResultsTable
        Return New SummaryResultsTables.TransytSummaryResultsTable()
    End Function

    Protected Overrides ReadOnly Property ShowAllSets As Boolean
        Get
            Return CType(dataFile, DataFileTransyt).TransytData.Options.SummaryResults.SummaryResultsShowAllSets.IsTrue
        End Get
    End Property

    Protected Overrides ReadOnly Property ShowCollections As Boolean
        Get
            Return CType(dataFile, DataFileTransyt).TransytData.Options.SummaryResults.SummaryResultsShowCollections.IsTrue
        End Get
    End Property

End Class
End Namespace
