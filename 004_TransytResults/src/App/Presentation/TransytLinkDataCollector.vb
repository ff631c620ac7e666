' Adds per-time-segment flow values to the base reference-property dependencies of a model object.
' It does this for link sources, link flows and pedestrian entry-link flows, each chosen by an
' exact schema lookup path. It also strips the Excel file reference from file descriptions. The
' result is the same collection the base returns, changed in place.
Namespace App.Presentation

    Friend Class TransytLinkDataCollector
        Inherits App.Base.DataItemCollectorBase

        Public Overrides Function CollectItems(ByVal dataFile As Framework.DataFileNS.DataFile, ByVal dataObject As Core.IModelObject) As ICollection(Of Core.IDataItem)
            Dim dependencies As ICollection(Of Core.IDataItem) = MyBase.CollectItems(dataFile, dataObject)
            If dataObject.Schema.Lookup = "*/TRANSYTNetwork/Links/Link/Sources/Source" Then
                ' The loop runs from 0 to NumberOfTimeSegments inclusive and skips index 0 only
                ' when there is exactly one segment. With 1 segment only index 1 is added; with 3
                ' segments, indexes 0 to 3 give four pairs.
                For i As Integer = 0 To dataFile.TimeSegmentManager.NumberOfTimeSegments
                    If Not (i = 0 And dataFile.TimeSegmentManager.NumberOfTimeSegments = 1) Then
                        dependencies.Add(CType(dataObject, TRANSYTDataModel.TRANSYTData.LinkSourcesSource)(i).TotalFlow)
                        dependencies.Add(CType(dataObject, TRANSYTDataModel.TRANSYTData.LinkSourcesSource)(i).PCUFactor)

                    End If

                Next
            End If


            If dataObject.Schema.Lookup = "*/TRANSYTNetwork/Links/Link/Flows" Then
                For i As Integer = 0 To dataFile.TimeSegmentManager.NumberOfTimeSegments
                    If Not (i = 0 And dataFile.TimeSegmentManager.NumberOfTimeSegments = 1) Then

                        dependencies.Add(CType(dataObject, TransytResults.LinkFlowSet).getFlowsObj(i).TotalFlow)
                        dependencies.Add(CType(dataObject, TransytResults.LinkFlowSet).getFlowsObj(i).PCUFactor)

                    End If

                Next
            End If

            If dataObject.Schema.Lookup = "*/TRANSYTNetwork/PedestrianCrossings/PedestrianCrossing/Side/EntryLink/Flows" Then
                For i As Integer = 0 To dataFile.TimeSegmentManager.NumberOfTimeSegments
                    If Not (i = 0 And dataFile.TimeSegmentManager.NumberOfTimeSegments = 1) Then
                        ' Entry-link flows add only TotalFlow, with no PCUFactor.
                        dependencies.Add(CType(dataObject, TransytResults.EntryLinkFlowSet)(i).TotalFlow)

                    End If
                Next
            End If

            ' remove the source data from dependencies
            If TypeOf (dataObject) Is TransytResults.FileDescription Then
                Dim description As TransytResults.FileDescription = CType(dataObject, TransytResults.FileDescription)
                ' The removal is guarded, so a description whose Excel file was not collected is
                ' returned unchanged.
                If dependencies.Contains(description.ExcelFile) Then
                    dependencies.Remove(description.ExcelFile)
                End If
            End If
            Return dependencies
        End Function
    End Class

End Namespace
