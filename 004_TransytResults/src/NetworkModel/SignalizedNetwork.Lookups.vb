Imports App.TransytHelpers
Imports TRANSYTDataModel.TRANSYTData

Namespace NetworkModel
Partial Public Class SignalizedNetwork

    ''' <summary>
    ''' A single network is its own only network.
    ''' </summary>
    Private ReadOnly Property INetworkModel_networks As Generic.ICollection(Of SignalizedNetwork) Implements INetworkModel.networks
        Get
            Return New Generic.List(Of SignalizedNetwork) From {Me}
        End Get
    End Property

    ''' <summary>
    ''' A single network is fed from no other network.
    ''' </summary>
    Private ReadOnly Property INetworkModel_NetworkConnections As Generic.List(Of Tuple(Of Approach, Generic.List(Of Tuple(Of Approach, Double)))) Implements INetworkModel.NetworkConnections
        Get
            Return New Generic.List(Of Tuple(Of Approach, Generic.List(Of Tuple(Of Approach, Double))))
        End Get
    End Property

    ''' <summary>
    ''' The approach built from a link or path segment, following merges; Nothing when it is not
    ''' in this network.
    ''' </summary>
    Public Function FindLink(ByVal link As ILink) As Approach Implements INetworkModel.FindLink
        If link Is Nothing Then Return Nothing
        Return LinksUnmerged(GetLinkId(link))
    End Function

    ''' <summary>
    ''' The stopline the approach built from a link or path segment stops at.
    ''' </summary>
    Public Function FindStopline(ByVal link As ILink) As CtmLink Implements INetworkModel.FindStopline
        Dim approach As Approach = FindLink(link)
        If approach Is Nothing Then Return Nothing
        Return approach.Stopline
    End Function

    ''' <summary>
    ''' The stopline shared by a traffic stream's path segments.
    ''' </summary>
    Public Function FindStoplineByStream(ByVal stream As TrafficStream) As CtmLink Implements INetworkModel.FindStoplineByStream
        If stream Is Nothing Then Return Nothing
        Return stoplinesByID(GetTrafficStreamId(stream))
    End Function

    ''' <summary>
    ''' The "arm/stream" ID of a traffic stream.
    ''' </summary>
    Friend Shared Function GetTrafficStreamId(ByVal stream As TrafficStream) As String
        Dim arm As Arm = Utilities.DataModelUtilities.UtilDataModel.FindAncestorByType(Of Arm)(stream)
        Return New ArmTrafficStreamId(DirectCast(arm, Core.IUniquelyIdentified).UniqueID.Value, DirectCast(stream, Core.IUniquelyIdentified).UniqueID.Value).ToString()
    End Function

    ''' <summary>
    ''' Approach IDs: a path segment or feeder is "arm/stream/segment" under its traffic stream, any
    ''' other link its own ID.
    ''' </summary>
    Friend Shared Function GetLinkId(ByVal link As ILink) As String
        Dim linkId As String = DirectCast(link, Core.IUniquelyIdentified).UniqueID.Value
        If TypeOf link Is PathSegmentsPathSegment Or TypeOf link Is TransytResults.FeederPathSegment Then
            Dim stream As New ArmTrafficStreamId(GetTrafficStreamId(Utilities.DataModelUtilities.UtilDataModel.FindAncestorByType(Of TrafficStream)(link)))
            Return ArmTrafficStreamId.BuildThreePartId(stream.Arm, stream.TrafficStream, linkId)
        End If
        Return linkId
    End Function

    ''' <summary>
    ''' Stopline IDs: path segments stop at their traffic stream ("arm/stream"), a feeder at
    ''' "arm/stream/FeederMajor", a minor shared link at its major link and any other link at
    ''' itself.
    ''' </summary>
    Friend Shared Function GetStoplineId(ByVal link As ILink) As String
        If TypeOf link Is PathSegmentsPathSegment Or TypeOf link Is TransytResults.FeederPathSegment Then
            Dim stream As New ArmTrafficStreamId(GetTrafficStreamId(Utilities.DataModelUtilities.UtilDataModel.FindAncestorByType(Of TrafficStream)(link)))
            Return ArmTrafficStreamId.BuildFeederId(stream.Arm, stream.TrafficStream, TypeOf link Is TransytResults.FeederPathSegment)
        End If
        If link.IsMinorShared.Value AndAlso link.MajorLink.Value <> "" Then
            Return link.MajorLink.Value
        End If
        Return GetLinkId(link)
    End Function

End Class
End Namespace
