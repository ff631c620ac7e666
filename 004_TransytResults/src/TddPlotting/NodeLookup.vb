Imports TRANSYTDataModel.TRANSYTData
Imports App.TransytHelpers

Namespace TddPlotting
''' <summary>
''' Finds how traffic reaches one plotted item from another.
''' </summary>
Friend Class NodeLookup

    ''' <summary>
    ''' The source of the downstream link or traffic stream (named by its ID, "arm/stream" for a
    ''' stream) that takes traffic from the upstream one; Nothing when they are not joined.
    ''' </summary>
    Public Shared Function FindSource(ByVal dataFile As TRANSYT.DataFileNS.DataFileTransyt, ByVal downstreamId As String, ByVal upstreamId As String) As Core.IModelObject
        If ArmTrafficStreamId.HasSeparator(downstreamId) Then
            Dim stream As TrafficStream = ArmTrafficStreamId.GetTrafficStream(dataFile.TransytData, New ArmTrafficStreamId(downstreamId))
            If stream Is Nothing Then Return Nothing
            Return stream.Sources.Sources.FirstOrDefault(Function(source) source.SourceLink.Value = upstreamId OrElse source.SourceTrafficStream.Value = upstreamId)
        End If
        Dim link As Link = ArmTrafficStreamId.GetLink(dataFile.TransytData, downstreamId)
        If link Is Nothing Then Return Nothing
        Return link.Sources.Sources.FirstOrDefault(Function(source) source.SourceLink.Value = upstreamId OrElse source.SourceTrafficStream.Value = upstreamId)
    End Function

End Class
End Namespace
