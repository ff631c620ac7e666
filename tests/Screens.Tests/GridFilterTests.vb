Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel.TRANSYTData

''' <summary>
''' A data grid's item filter keeps the rows that fall under what the filter picks out.
''' </summary>
Public Class GridFilterTests

    Public Sub New()
        ProgramServices.Start()
    End Sub

    ''' <summary>
    ''' On the starter network's traffic streams (one on each of four arms), a query builder filter
    ''' keeps the stream of the arm its XPath picks out.
    ''' </summary>
    <Fact>
    Public Sub AQueryBuilderFilterKeepsTheRowsUnderTheArmItsXPathPicks()
        Dim armId As String = "1"
        Dim file As New DataFileTransyt(True)
        Dim items As New DataGridFiltering.FilteredGridItems(file)
        items.AddDataNodes(items, file.TransytData.Network.GetAllTrafficStreams().Cast(Of Core.IModelObject)().ToList(), True)

        items.Filter = New DataGridFiltering.FilterDefinition(DataGridFiltering.DisplayStyle.Dotted, 0, "*/TRANSYTDATA/TRANSYTNetwork/Arms/Arm[ID='" & armId & "']")

        Dim arm As Arm = file.TransytData.Network.Arms.Arms.Single(Function(a) a.Framework_ID.Value = armId)
        Assert.Equal(arm.TrafficStreams.TrafficStreams.Cast(Of Core.IModelObject)(), items.FilteredItems.ActiveDataItems.Select(Function(item) item.DataNode))
    End Sub

End Class
