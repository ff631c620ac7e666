Imports TRANSYT.DataFileNS

Namespace App.Transyt.Filters

''' <summary>
''' Traffic streams set to an automatic length take the length of their line in the diagram.
''' </summary>
Friend Class StreamLengthCalculator

    Public Shared Sub ApplyAutoLengths(ByVal dataFile As DataFileTransyt)
        If dataFile.DiagramDataTransyt Is Nothing Then Exit Sub
        For Each arm As TransytDiagram.ArmDiagramItem In dataFile.DiagramDataTransyt.WorldTransyt.Arms
            For Each stream As TransytDiagram.TrafficstreamDiagramItem In arm.TrafficStreams
                If stream.xDataNodeItemTrafficstream.AutoLength.Value AndAlso stream.Line IsNot Nothing Then
                    stream.xDataNodeItemTrafficstream.Length.Value = App.Geometry.PolylineGeometry.ToScaledDistance(stream.Line.GraphicalLength, dataFile.DiagramData)
                End If
            Next
        Next
    End Sub

End Class
End Namespace
