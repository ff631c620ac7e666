' Resolves the nine traffic streams of a T-junction from the IDs stored on the junction node: two
' entry turns and one exit for each arm. Each ID is wrapped in an ArmTrafficStreamId before
' lookup. Streams that a one-way arm setting rules out are then set to Nothing. Entry and exit
' streams are handed out as separate, fixed-order lists. The clearing follows the same arm logic
' as JunctionLinks, with the arm's exit stream added.
Namespace GiveWayConflicts
    Class JunctionStreams
        Public ReadOnly _entryABStream As TRANSYTDataModel.TRANSYTData.TrafficStream = Nothing
        Public ReadOnly _entryACStream As TRANSYTDataModel.TRANSYTData.TrafficStream = Nothing
        Public ReadOnly _exitAStream As TRANSYTDataModel.TRANSYTData.TrafficStream = Nothing
        Public ReadOnly _entryBAStream As TRANSYTDataModel.TRANSYTData.TrafficStream = Nothing
        Public ReadOnly _entryBCStream As TRANSYTDataModel.TRANSYTData.TrafficStream = Nothing
        Public ReadOnly _exitBStream As TRANSYTDataModel.TRANSYTData.TrafficStream = Nothing
        Public ReadOnly _entryCAStream As TRANSYTDataModel.TRANSYTData.TrafficStream = Nothing
        Public ReadOnly _entryCBStream As TRANSYTDataModel.TRANSYTData.TrafficStream = Nothing
        Public ReadOnly _exitCStream As TRANSYTDataModel.TRANSYTData.TrafficStream = Nothing
        ''' <summary>
        ''' All nine lookups run before any restriction is applied. The three Select blocks only
        ''' ever clear fields, so restrictions on several arms combine regardless of their order.
        ''' The None case leaves every stream as found.
        ''' </summary>
        Public Sub New(ByVal dataFile As TRANSYT.DataFileNS.DataFileTransyt, ByVal xTJunction As TRANSYTDataModel.TRANSYTData.TJunction)
            Dim entryAB As App.TransytHelpers.ArmTrafficStreamId = New App.TransytHelpers.ArmTrafficStreamId(xTJunction.EntryAB.Value)
            Dim entryAC As App.TransytHelpers.ArmTrafficStreamId = New App.TransytHelpers.ArmTrafficStreamId(xTJunction.EntryAC.Value)
            Dim exitA As App.TransytHelpers.ArmTrafficStreamId = New App.TransytHelpers.ArmTrafficStreamId(xTJunction.ExitA.Value)
            Dim entryBA As App.TransytHelpers.ArmTrafficStreamId = New App.TransytHelpers.ArmTrafficStreamId(xTJunction.EntryBA.Value)
            Dim entryBC As App.TransytHelpers.ArmTrafficStreamId = New App.TransytHelpers.ArmTrafficStreamId(xTJunction.EntryBC.Value)
            Dim exitB As App.TransytHelpers.ArmTrafficStreamId = New App.TransytHelpers.ArmTrafficStreamId(xTJunction.ExitB.Value)
            Dim entryCA As App.TransytHelpers.ArmTrafficStreamId = New App.TransytHelpers.ArmTrafficStreamId(xTJunction.EntryCA.Value)
            Dim entryCB As App.TransytHelpers.ArmTrafficStreamId = New App.TransytHelpers.ArmTrafficStreamId(xTJunction.EntryCB.Value)
            Dim exitC As App.TransytHelpers.ArmTrafficStreamId = New App.TransytHelpers.ArmTrafficStreamId(xTJunction.ExitC.Value)
            Me._entryABStream = dataFile.TransytData.Network.FindTrafficStream(entryAB)
            Me._entryACStream = dataFile.TransytData.Network.FindTrafficStream(entryAC)
            Me._exitAStream = dataFile.TransytData.Network.FindTrafficStream(exitA)
            Me._entryBAStream = dataFile.TransytData.Network.FindTrafficStream(entryBA)
            Me._entryBCStream = dataFile.TransytData.Network.FindTrafficStream(entryBC)
            Me._exitBStream = dataFile.TransytData.Network.FindTrafficStream(exitB)
            Me._entryCAStream = dataFile.TransytData.Network.FindTrafficStream(entryCA)
            Me._entryCBStream = dataFile.TransytData.Network.FindTrafficStream(entryCB)
            Me._exitCStream = dataFile.TransytData.Network.FindTrafficStream(exitC)
            Select Case xTJunction.TrafficRestrictionsArmA.Value
                ' OneWayEntry on arm A clears the exit stream at A as well as the turns ending at
                ' A (BA, CA). JunctionLinks has no exit field, so it clears only the two turns.
                Case TransytResults.ArmADirectionSetting.ArmADirection.OneWayEntry
                    Me._exitAStream = Nothing
                    Me._entryBAStream = Nothing
                    Me._entryCAStream = Nothing
                ' OneWayExit on arm A drops only the turns leaving A (AB, AC). The exit stream at
                ' A is kept, because traffic still leaves the junction through it.
                Case TransytResults.ArmADirectionSetting.ArmADirection.OneWayExit
                    Me._entryABStream = Nothing
                    Me._entryACStream = Nothing
                Case TransytResults.ArmADirectionSetting.ArmADirection.None
            End Select
            Select Case xTJunction.TrafficRestrictionsArmB.Value
                ' Follows the same rule for arm B: its exit stream and the turns ending at B (AB,
                ' CB) are cleared.
                Case TransytResults.ArmADirectionSetting.ArmADirection.OneWayEntry
                    Me._exitBStream = Nothing
                    Me._entryABStream = Nothing
                    Me._entryCBStream = Nothing
                Case TransytResults.ArmADirectionSetting.ArmADirection.OneWayExit
                    Me._entryBAStream = Nothing
                    Me._entryBCStream = Nothing
                Case TransytResults.ArmADirectionSetting.ArmADirection.None
            End Select
            Select Case xTJunction.TrafficRestrictionsArmC.Value
                ' Follows the same rule for arm C: its exit stream and the turns ending at C (AC,
                ' BC) are cleared.
                Case TransytResults.ArmADirectionSetting.ArmADirection.OneWayEntry
                    Me._exitCStream = Nothing
                    Me._entryACStream = Nothing
                    Me._entryBCStream = Nothing
                Case TransytResults.ArmADirectionSetting.ArmADirection.OneWayExit
                    Me._entryCAStream = Nothing
                    Me._entryCBStream = Nothing
                Case TransytResults.ArmADirectionSetting.ArmADirection.None
            End Select
        End Sub
        Public Function GetEntryStreams() As List(Of TRANSYTDataModel.TRANSYTData.TrafficStream)
            ' The order is fixed (AB, AC, BA, BC, CA, CB), and restricted streams remain as
            ' Nothing entries, so positions stay stable but callers must skip Nothing.
            Return New List(Of TRANSYTDataModel.TRANSYTData.TrafficStream) From {_entryABStream, _entryACStream, _entryBAStream, _entryBCStream, _entryCAStream, _entryCBStream}
        End Function
        Public Function GetExitStreams() As List(Of TRANSYTDataModel.TRANSYTData.TrafficStream)
            ' The order is fixed (A, B, C). A slot is Nothing when that arm is OneWayEntry or when
            ' the lookup found no stream.
            Return New List(Of TRANSYTDataModel.TRANSYTData.TrafficStream) From {_exitAStream, _exitBStream, _exitCStream}
        End Function
    End Class
End Namespace
