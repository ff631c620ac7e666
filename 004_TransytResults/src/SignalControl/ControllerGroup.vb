' Bundles one or more controller streams that are optimised together as a single unit. The
' constructor rejects an empty list, and it rejects streams whose cycle time differs from the
' first stream's. Group-level values are derived from the members: the id joins their ids, and the
' level takes the most restrictive member level. Stream start times can be collected per stream id
' and later restored from that snapshot.
Namespace SignalControl


Public Class ControllerGroup

    Public ReadOnly Property ID As String
        Get
            ' Joins member ids with commas, so streams A and B give "A,B". Cutting the trailing
            ' comma relies on the constructor's guarantee of at least one stream.
            Dim idStr As String = ""
            For Each cntr As ControllerStreamModel In streamList
                idStr += cntr.Id & ","
            Next
            idStr = idStr.Substring(0, idStr.Length - 1)
            Return idStr
        End Get
    End Property
    Public ReadOnly Property OptimisationLevel As TypeC
        Get
            ' The level starts at Splits and only moves down. Any None member makes the result
            ' None, while an Offset2 member lowers Splits to Offset2 but never lifts None back. So
            ' {Splits, Offset2} gives Offset2 and {Offset2, None} gives None.
            Dim optVal As TypeC = TypeC.Splits
            For Each cntr As ControllerStreamModel In streamList
                If optVal = TypeC.Splits And cntr.OptimisationLevel = TypeC.Offset2 Then
                    optVal = TypeC.Offset2
                End If
                If cntr.OptimisationLevel = TypeC.None Then
                    optVal = TypeC.None
                End If
            Next
            Return optVal
        End Get
    End Property

    Public ReadOnly Property FirstControllerStream As ControllerStreamModel
        Get
            Return streamList(0)
        End Get
    End Property

    Public ReadOnly Property ControllerStreams As ICollection(Of ControllerStreamModel)
        Get
            Return streamList
        End Get
    End Property
    Public ReadOnly Property Stages As IDictionary(Of Integer, Stage)
        Get
            ' Only a group whose combined level is Splits may expose stages. A group of several
            ' streams gets a fresh empty dictionary, and a single stream returns its own stage
            ' dictionary.
            If Me.OptimisationLevel <> TypeC.Splits Then
                Throw New Exception("ERROR: This Signal Group is not allowed to have green splits optimised!")
            End If
            If streamList.Count <> 1 Then
                Return New Dictionary(Of Integer, Stage)
            Else
                Return Me.FirstControllerStream.TRANSYTStages
            End If
        End Get
    End Property
    Private streamList As New List(Of ControllerStreamModel)

    Public Sub New(ByVal controllerStreamsIn As List(Of ControllerStreamModel))
        streamList = controllerStreamsIn
        If streamList.Count = 0 Then
            Throw New Exception("Error: No Signal Controllers in Group")
        End If
        Dim CycleTime As Integer = Me.FirstControllerStream.CycleTime
        For Each controller As ControllerStreamModel In streamList
            If controller.CycleTime <> CycleTime Then
                Throw New Exception("Error: Group Signal Controllers Must have Common Cycletime")
            End If
        Next
    End Sub

    Public Function AllControllersMatch(ByVal checkValue As Boolean) As Boolean
        For Each SCS As ControllerStreamModel In streamList
            If SCS.CheckSignals(checkValue) = False Then
                Return False
            End If
        Next
        Return True
    End Function

    Public Function CollectStreamOffsets() As Dictionary(Of String, Dictionary(Of Integer, Integer))
        Dim result As New Dictionary(Of String, Dictionary(Of Integer, Integer))
        For Each SCS As ControllerStreamModel In streamList
            result.Add(SCS.Id, SCS.GetStartTimes)
        Next
        Return result
    End Function
    Public Sub ApplyStreamOffsets(ByVal offsets As Dictionary(Of String, Dictionary(Of Integer, Integer)))
        For Each SCS As ControllerStreamModel In streamList
            ' Expects a dictionary shaped like the result of CollectStreamOffsets; a member id
            ' missing from it throws KeyNotFoundException.
            SCS.RestoreStartTimes(offsets(SCS.Id))
        Next
    End Sub

End Class

End Namespace
