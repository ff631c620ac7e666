' Handles identifiers of the form "arm/stream", with an optional third "FeederMajor" part. The
' text constructor splits an id into arm and traffic stream, and ToString joins those two parts
' back together. The Build functions produce the same slash-separated text from its parts. The two
' Get functions pass their argument straight to the network's finders.
Namespace App.TransytHelpers
Public Class ArmTrafficStreamId
    Public ReadOnly Property Arm As String
    Public ReadOnly Property TrafficStream As String

    Public Sub New(id As String)

        ' An id with no slash yields empty Arm and TrafficStream, so ToString then returns just
        ' "/".
        If id.Contains("/") = False Then
            Arm = ""
            TrafficStream = ""
            Return
        End If

        ' Only the first two parts are kept. For example, "A/B/FeederMajor" gives Arm "A" and
        ' TrafficStream "B", and ToString then returns "A/B".
        Dim idSplit = id.Split("/")
        Arm = idSplit(0)
        TrafficStream = idSplit(1)
    End Sub

    Public Sub New(armIn As String, trafficStreamIn As String)
        Arm = armIn
        TrafficStream = trafficStreamIn
    End Sub

    Public Overrides Function ToString() As String
        Return Arm & "/" & TrafficStream
    End Function

    Public Shared Function HasSeparator(id As String) As Boolean

        If id.Contains("/") Then
            Return True
        End If
        Return False
    End Function

    Public Shared Function BuildFeederId(arm As String, trafficStream As String, isFeederMajor As Boolean) As String

        If isFeederMajor = False Then
            Return arm & "/" & trafficStream
        End If

        ' The feeder-major form adds a fixed third part, so arm "A" and stream "B" give
        ' "A/B/FeederMajor".
        Return arm & "/" & trafficStream & "/FeederMajor"
    End Function

    ''' <summary>
    ''' The id of a traffic stream from its arm's ID and its own, as BuildFeederId gives it.
    ''' </summary>
    Public Shared Function BuildTrafficStreamId(stream As TRANSYTDataModel.TRANSYTData.TrafficStream, isFeederMajor As Boolean) As String
        Return BuildFeederId(CType(stream.Parent.Parent, Core.IUniquelyIdentified).UniqueID.Value, CType(stream, Core.IUniquelyIdentified).UniqueID.Value, isFeederMajor)
    End Function

    Public Shared Function BuildThreePartId(arm As String, trafficStream As String, feederMajor As String) As String

        Return arm & "/" & trafficStream & "/" & feederMajor
    End Function

    Public Shared Function GetTrafficStream(td As TRANSYTDataModel.TRANSYTData.TRANSYTDATA, a_t As ArmTrafficStreamId) As TRANSYTDataModel.TRANSYTData.TrafficStream
        Return td.Network.FindTrafficStream(a_t)


    End Function

    Public Shared Function GetLink(td As TRANSYTDataModel.TRANSYTData.TRANSYTDATA, ID As String) As TRANSYTDataModel.TRANSYTData.Link
        Return td.Network.FindLink(ID)
    End Function
End Class
End Namespace
