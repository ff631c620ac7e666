' Supplies the item-search subclass hook for controller streams and traffic streams, reaching them
' through model relationships rather than schema paths.
Imports Core
Imports Utilities
Imports App.FileLoading

Namespace App.Presentation

    Friend Class TransytItemFinder
        Inherits ItemFinderBase

        Protected Overrides Function FindCustomItem(item As IModelObject, kind As DataItemKind, searchUp As Boolean) As IModelObject
            ' A controller stream is found through the signal-controlled link or traffic stream
            ' that encloses the item, with the link taking precedence. Its ControllerStream value
            ' is resolved by GetControllerStream on an ancestor.
            If kind.Equals(DataItemKind.ControllerStream) Then
                Dim parentLink = DataModelUtilities.UtilDataModel.FindAncestorByType(Of TRANSYTDataModel.TRANSYTData.Link)(item)
                If parentLink IsNot Nothing AndAlso parentLink.IsSignalControlled.Value Then
                    Dim linkControllerStream = parentLink.Signals.ControllerStream.Value
                    ' These parent depths (two above a link, four above a traffic stream) must
                    ' match the data model's nesting to reach the item that holds
                    ' GetControllerStream.
                    Return parentLink.Parent.Parent.GetControllerStream(linkControllerStream)
                End If
                Dim parentStream = DataModelUtilities.UtilDataModel.FindAncestorByType(Of TRANSYTDataModel.TRANSYTData.TrafficStream)(item)
                If parentStream IsNot Nothing AndAlso parentStream.IsSignalControlled.Value Then
                    Dim streamControllerStream = parentStream.Signals.ControllerStream.Value
                    Return parentStream.Parent.Parent.Parent.Parent.GetControllerStream(streamControllerStream)
                End If
            End If

            ' For a traffic stream, the nearest enclosing arm answers with its first stream,
            ' whichever stream was selected.
            If kind.Equals(DataItemKind.TrafficStream) Then
                Dim parentArm = DataModelUtilities.UtilDataModel.FindAncestorByType(Of TRANSYTDataModel.TRANSYTData.Arm)(item)
                If parentArm IsNot Nothing Then Return parentArm.TrafficStreams.TrafficStreams.First()
            End If

            ' Any other kind, or a missing ancestor, returns Nothing so ResolveItem carries on.
            Return Nothing
        End Function

    End Class

End Namespace
