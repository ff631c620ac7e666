Namespace App.FileLoading

    ''' <summary>
    ''' A kind of model item, named by the schema lookup of its element ("*" for the root, then "/"
    ''' and each element name). Two kinds are equal when their lookups are. The item finders resolve
    ''' a kind from a selected item by walking up or down to the element with that lookup.
    ''' </summary>
    Friend Class DataItemKind

        Private ReadOnly _lookup As String

        Public Sub New(ByVal lookup As String)
            _lookup = lookup
        End Sub

        Public ReadOnly Property Lookup As String
            Get
                Return _lookup
            End Get
        End Property

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Dim other As DataItemKind = TryCast(obj, DataItemKind)
            Return other IsNot Nothing AndAlso other._lookup = _lookup
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return _lookup.GetHashCode()
        End Function

        Public Overrides Function ToString() As String
            Return _lookup
        End Function

        Public Shared ReadOnly Network As New DataItemKind("*/TRANSYTNetwork")
        Public Shared ReadOnly Collection As New DataItemKind("*/TRANSYTNetwork/Collections/Collection")
        Public Shared ReadOnly Link As New DataItemKind("*/TRANSYTNetwork/Links/Link")
        Public Shared ReadOnly TrafficStream As New DataItemKind("*/TRANSYTNetwork/Arms/Arm/TrafficStreams/TrafficStream")
        Public Shared ReadOnly PathSegment As New DataItemKind("*/TRANSYTNetwork/Arms/Arm/TrafficStreams/TrafficStream/PathSegments/PathSegment")
        Public Shared ReadOnly Movement As New DataItemKind("*/TRANSYTNetwork/Arms/Arm/TrafficStreams/TrafficStream/GiveWayData/Movement")
        Public Shared ReadOnly AllMovements As New DataItemKind("*/TRANSYTNetwork/Arms/Arm/TrafficStreams/TrafficStream/GiveWayData/AllMovements")
        Public Shared ReadOnly PedestrianCrossing As New DataItemKind("*/TRANSYTNetwork/PedestrianCrossings/PedestrianCrossing")
        Public Shared ReadOnly ControllerStream As New DataItemKind("*/TRANSYTNetwork/ControllerStreams/ControllerStream")
        Public Shared ReadOnly ODMatrix As New DataItemKind("*/TRANSYTNetwork/ODMatrices/ODMatrix")
        Public Shared ReadOnly ODMatrixPath As New DataItemKind("*/TRANSYTNetwork/ODMatrices/ODMatrix/Paths/Path")
        Public Shared ReadOnly AssignmentMatrixPath As New DataItemKind("*/TRANSYTNetwork/AssignmentMatrices/AssignmentMatrix/Paths/Path")

        ' Signal library items. Those this program's files hold are named by their element under the
        ' controller stream; the others have no element in these files, so nothing is found for them.
        Public Shared ReadOnly LibraryStage As New DataItemKind("*/TRANSYTNetwork/ControllerStreams/ControllerStream/StageLibrary/LibraryStage")
        Public Shared ReadOnly LibraryDelay As New DataItemKind("*/TRANSYTNetwork/ControllerStreams/ControllerStream/Delays/Delay")
        Public Shared ReadOnly LibrarySignalGroup As New DataItemKind("*/TRANSYTNetwork/ControllerStreams/ControllerStream/Phases/Phase")
        Public Shared ReadOnly LibraryAreaWideInterGreen As New DataItemKind("*/TRANSYTNetwork/ControllerStreams/ControllerStream/IntergreenMatrix")
        Public Shared ReadOnly LibraryCycleTime As New DataItemKind("*/Library/CycleTime")
        Public Shared ReadOnly LibraryAreaWideForAllStageCyclePhase As New DataItemKind("*/Library/AreaWideForAllStageCyclePhase")
        Public Shared ReadOnly LibrarySignalGroupCyclePhasedScaling As New DataItemKind("*/Library/SignalGroupCyclePhasedScaling")
        Public Shared ReadOnly UserClass As New DataItemKind("*/Library/UserClass")

    End Class

End Namespace
