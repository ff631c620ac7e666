' Collects the Position values of drawn network items into one flat list of MetaVector. For links,
' arms, link sources, traffic stream sources and pedestrian crossings it takes only bend
' positions. For traffic nodes, controller streams, timing wheels, OD and assignment matrices and
' matrix locations it takes each item's single position.
Imports Framework.DataModel.Types


Namespace TRANSYTDataModel

Partial Module ReportPartialHelpers

    ''' <summary>
    ''' Builds a new list on each call, grouped in the order of the AddRange calls with no
    ''' deduplication; a link with three bends adds three entries, and one with none adds nothing.
    ''' </summary>
    Public Function GetNetworkMetaVectors(transytdata As TRANSYTDataModel.TRANSYTData.TRANSYTDATA) As ICollection(Of MetaVector)
        Dim result As New List(Of MetaVector)

        result.AddRange((From link In transytdata.Network.Links.Links 
                         From bend In link.Netcon.Bends.Bends 
                         Select bend.Position))
        result.AddRange((From a In transytdata.Network.Arms.Arms 
                         From bend In a.Netcon.Bends.Bends
                         Select bend.Position))
        result.AddRange((From node In transytdata.Network.TrafficNodes.TrafficNodes Select node.Netcon.Position))
        ' Each controller stream adds two entries: its own position here and its timing wheel's
        ' position next.
        result.AddRange((From s As TRANSYTData.ControllerStream In transytdata.Network.ControllerStreams.ControllerStreams Select s.Netcon.Position))
        result.AddRange((From s As TRANSYTData.ControllerStream In transytdata.Network.ControllerStreams.ControllerStreams Select s.TimingWheel.Netcon.Position))
        result.AddRange((From matrix In transytdata.Network.ODMatrices.ODMatrixs Select matrix.Netcon.Position))
        ' Location positions are added separately from their matrix's position, so a matrix with
        ' two locations adds three entries.
        result.AddRange((From matrix In transytdata.Network.ODMatrices.ODMatrixs
                         From location In  matrix.Locations.Locations
                         Select location.Netcon.Position))
        result.AddRange((From matrix In transytdata.Network.AssignmentMatrices.AssignmentMatrixs Select matrix.Netcon.Position))

        result.AddRange((From matrix In transytdata.Network.AssignmentMatrices.AssignmentMatrixs
                         From location In matrix.Locations.Locations
                         Select location.Netcon.Position))
        result.AddRange((From l In transytdata.Network.Links.Links
                         From s In l.Sources.Sources
                         From bend In s.Netcon.Bends.Bends
                         Select bend.Position))
        ' Arm bends are reached through arm, then traffic stream, then source, while link sources
        ' hang directly off the link.
        result.AddRange((From a In transytdata.Network.Arms.Arms
                         From s In a.TrafficStreams.TrafficStreams
                         From source In s.Sources.Sources
                         From bend In source.Netcon.Bends.Bends
                         Select bend.Position))

        result.AddRange((From c In transytdata.Network.PedestrianCrossings.PedestrianCrossings
                         From bend In c.Netcon.Bends.Bends
                         Select bend.Position))

        Return result
    End Function

End Module

End Namespace
