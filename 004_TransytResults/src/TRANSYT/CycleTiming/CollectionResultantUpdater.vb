Imports App.TransytHelpers
Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel.TRANSYTData

Namespace Transyt.CycleTiming
Friend Class CollectionResultantUpdater

    ''' <summary>
    ''' Fills each collection's resultant lists, which the results totals (ResultsCalculator) read.
    ''' Its controller streams are those it lists and, when IncludeAssociatedControllerStreams is
    ''' set, those that signal its items (CollectionItems); its crossings are those signalled by
    ''' these controller streams. IDs that name nothing in the network are left out.
    ''' </summary>
    Public Shared Sub UpdateResultantItems(dataFile As DataFileTransyt)
        Dim network As TRANSYTDataModel.TRANSYTData.Network = dataFile.TransytData.Network
        For Each collection As TRANSYTDataModel.TRANSYTData.Collection In network.Collections.Collections
            Dim controllers As New List(Of ControllerStream)
            For Each controllerId As String In collection.ControllerStreams.ValueCsv
                controllers.Add(network.GetControllerStream(controllerId))
            Next
            If collection.IncludeAssociatedControllerStreams.IsTrue Then
                For Each item As String In collection.CollectionItems.ValueCsv
                    If ArmTrafficStreamId.HasSeparator(item) Then
                        Dim stream As TrafficStream = network.FindTrafficStream(New ArmTrafficStreamId(item))
                        If stream IsNot Nothing Then controllers.Add(stream.ControllerStreamObj)
                    Else
                        Dim link As Link = network.FindLink(item)
                        If link IsNot Nothing Then controllers.Add(link.ControllerStreamObj)
                    End If
                Next
            End If
            controllers = controllers.Where(Function(controller) controller IsNot Nothing).Distinct().ToList()
            collection.ResultantControllerStreams.ValueCsv = controllers.Select(Function(controller) controller.UniqueID.Value).ToList()
            collection.ResultantPedCrossings.ValueCsv = (From crossing As PedestrianCrossing In network.PedestrianCrossings.PedestrianCrossings
                                                        Where controllers.Contains(crossing.ControllerStreamObj)
                                                        Select crossing.UniqueID.Value).ToList()
        Next
    End Sub

End Class
End Namespace
