' Resolves the six turning links of a T-junction from the link IDs stored on the junction node. It
' then clears each link that a one-way arm setting makes impossible. The surviving links are
' exposed in a fixed A, B, C order.
Namespace GiveWayConflicts
    Class JunctionLinks
        Public ReadOnly _entryABLink As TRANSYTDataModel.TRANSYTData.Link = Nothing
        Public ReadOnly _entryACLink As TRANSYTDataModel.TRANSYTData.Link = Nothing
        Public ReadOnly _entryBALink As TRANSYTDataModel.TRANSYTData.Link = Nothing
        Public ReadOnly _entryBCLink As TRANSYTDataModel.TRANSYTData.Link = Nothing
        Public ReadOnly _entryCALink As TRANSYTDataModel.TRANSYTData.Link = Nothing
        Public ReadOnly _entryCBLink As TRANSYTDataModel.TRANSYTData.Link = Nothing
        ''' <summary>
        ''' Every link is looked up first, and the three arm restrictions only ever set fields to
        ''' Nothing, so their effects add up and their order does not matter. For example, arm A
        ''' OneWayEntry together with arm B OneWayExit leaves only AB, AC, CB and possibly others
        ''' untouched by both, and clears BA, CA and BC.
        ''' </summary>
        Public Sub New(ByVal dataFile As TRANSYT.DataFileNS.DataFileTransyt, ByVal xTJunction As TRANSYTDataModel.TRANSYTData.TJunction)
            Dim entryAB As String = xTJunction.EntryAB.Value
            Dim entryAC As String = xTJunction.EntryAC.Value
            Dim entryBA As String = xTJunction.EntryBA.Value
            Dim entryBC As String = xTJunction.EntryBC.Value
            Dim entryCA As String = xTJunction.EntryCA.Value
            Dim entryCB As String = xTJunction.EntryCB.Value
            Me._entryBCLink = dataFile.TransytData.Network.FindLink(entryBC)
            Me._entryBALink = dataFile.TransytData.Network.FindLink(entryBA)
            Me._entryCBLink = dataFile.TransytData.Network.FindLink(entryCB)
            Me._entryABLink = dataFile.TransytData.Network.FindLink(entryAB)
            Me._entryACLink = dataFile.TransytData.Network.FindLink(entryAC)
            Me._entryCALink = dataFile.TransytData.Network.FindLink(entryCA)
            Select Case xTJunction.TrafficRestrictionsArmA.Value
                ' Under OneWayEntry, traffic may only enter arm A, so turns ending at A (BA, CA)
                ' are dropped.
                Case TransytResults.ArmADirectionSetting.ArmADirection.OneWayEntry
                    Me._entryBALink = Nothing
                    Me._entryCALink = Nothing
                ' Under OneWayExit, traffic may only leave arm A, so turns starting at A (AB, AC)
                ' are dropped.
                Case TransytResults.ArmADirectionSetting.ArmADirection.OneWayExit
                    Me._entryABLink = Nothing
                    Me._entryACLink = Nothing
                Case TransytResults.ArmADirectionSetting.ArmADirection.None
            End Select
            Select Case xTJunction.TrafficRestrictionsArmB.Value
                Case TransytResults.ArmADirectionSetting.ArmADirection.OneWayEntry
                    Me._entryABLink = Nothing
                    Me._entryCBLink = Nothing
                Case TransytResults.ArmADirectionSetting.ArmADirection.OneWayExit
                    Me._entryBALink = Nothing
                    Me._entryBCLink = Nothing
                Case TransytResults.ArmADirectionSetting.ArmADirection.None
            End Select
            Select Case xTJunction.TrafficRestrictionsArmC.Value
                Case TransytResults.ArmADirectionSetting.ArmADirection.OneWayEntry
                    Me._entryACLink = Nothing
                    Me._entryBCLink = Nothing
                Case TransytResults.ArmADirectionSetting.ArmADirection.OneWayExit
                    Me._entryCALink = Nothing
                    Me._entryCBLink = Nothing
                Case TransytResults.ArmADirectionSetting.ArmADirection.None
            End Select
        End Sub
        Public Function GetEntryLinks() As List(Of TRANSYTDataModel.TRANSYTData.Link)
            ' The order is fixed (AB, AC, BA, BC, CA, CB), and cleared links stay in the list as
            ' Nothing, so callers must skip Nothing entries.
            Return New List(Of TRANSYTDataModel.TRANSYTData.Link) From {_entryABLink, _entryACLink, _entryBALink, _entryBCLink, _entryCALink, _entryCBLink}
        End Function
        Public Function GetExitLinks() As List(Of TRANSYTDataModel.TRANSYTData.Link)
            ' Always returns an empty list.
            Return New List(Of TRANSYTDataModel.TRANSYTData.Link)
        End Function
    End Class
End Namespace
