' Provides shared helpers for building give-way conflicts on a TRANSYT data model, and keeps no
' state of its own. IsTurnRestricted checks whether an entry or exit node is barred by the one-way
' setting of an arm. ContainsDisplayedStream tests whether one traffic stream feeds another. The
' three Setup methods resize a conflict collection on a link, a movement or an all-movements node
' to a requested count and give every conflict the same description, controlling kind and 100
' percent opposing. UpdateAnalysisSets moves the give-way max-flow pair into or out of the current
' analysis set together. The three nested read-only classes carry the inputs from which conflicts
' are built.
Namespace GiveWayConflicts
    Class GiveWayHelper
        ''' <summary>
        ''' Decides from the node's schema name alone, so the arm letters must sit at fixed
        ''' character positions. Entry names need at least seven characters and Exit names at least
        ''' five, or Substring throws. The parent must expose a TrafficRestrictionsArm field for
        ''' each arm letter read. The result is True as soon as one arm forbids the movement.
        ''' </summary>
        Public Shared Function IsTurnRestricted(ByVal networkData As Core.IXmlTextSerializable) As Boolean
            If networkData.Schema.Name.StartsWith("Entry") Then
                Dim arm As String
                ' The character at index 5 is the arm the entry starts from; for "EntryBC" it is
                ' "B". A turn cannot start on an arm set to OneWayExit.
                arm = networkData.Schema.Name.Substring(5, 1)
                If CType(Utilities.DataModelUtilities.UtilDataModelXPathHelper.SelectValue(networkData.Parent, "TrafficRestrictionsArm" + arm), TransytResults.ArmADirectionSetting).Value = TransytResults.ArmADirectionSetting.ArmADirection.OneWayExit Then
                    Return True
                End If
                ' The character at index 6 is the arm the entry goes to; for "EntryBC" it is "C".
                ' A turn cannot end on an arm set to OneWayEntry.
                arm = networkData.Schema.Name.Substring(6, 1)
                If CType(Utilities.DataModelUtilities.UtilDataModelXPathHelper.SelectValue(networkData.Parent, "TrafficRestrictionsArm" + arm), TransytResults.ArmADirectionSetting).Value = TransytResults.ArmADirectionSetting.ArmADirection.OneWayEntry Then
                    Return True
                End If
            End If

            If networkData.Schema.Name.StartsWith("Exit") Then
                Dim arm As String
                ' For "ExitB" the arm letter at index 4 is "B". An exit node is restricted when
                ' its arm is OneWayEntry.
                arm = networkData.Schema.Name.Substring(4, 1)
                If CType(Utilities.DataModelUtilities.UtilDataModelXPathHelper.SelectValue(networkData.Parent, "TrafficRestrictionsArm" + arm), TransytResults.ArmADirectionSetting).Value = TransytResults.ArmADirectionSetting.ArmADirection.OneWayEntry Then
                    Return True
                End If
            End If
            ' Names starting with neither "Entry" nor "Exit", and turns with no barring arm, are
            ' treated as unrestricted.
            Return False
        End Function
        ''' <summary>
        ''' True when the consequence stream has a source whose display ID equals the cause stream's
        ''' DisplayID, meaning the cause stream feeds the consequence stream.
        ''' </summary>
        Public Shared Function ContainsDisplayedStream(ByVal trafficStreamCause As TRANSYTDataModel.TRANSYTData.TrafficStream, ByVal trafficStreamConsequence As TRANSYTDataModel.TRANSYTData.TrafficStream) As Boolean
            If trafficStreamConsequence.FindSourceByDisplayId(trafficStreamCause.DisplayID) Is Nothing Then
                Return False
            End If
            Return True
        End Function
        ''' <summary>
        ''' Adds or removes conflict nodes one at a time through the data file until the count
        ''' matches, then overwrites the description, controlling kind and opposing percentage on
        ''' every conflict, including ones that already existed. numberOfConflicts is expected to be
        ''' zero or more. The returned list follows the collection's order. For example, with two
        ''' existing conflicts and a target of 3, one node is created and all three are stamped.
        ''' </summary>
        Public Shared Function SetupLinkConflicts(ByVal linkGiveWayData As TRANSYTDataModel.TRANSYTData.LinkGiveWayData, ByVal numberOfConflicts As Integer, ByVal description As String, ByVal eControllingType As TransytResults.ControllingTypeNode.ControllingKind, ByVal dataFile As Framework.DataFileNS.DataFile) As List(Of TransytResults.IConflict)
            While linkGiveWayData.Conflicts.Count <> numberOfConflicts
                If linkGiveWayData.Conflicts.Count < numberOfConflicts Then
                    Utilities.DataModelUtilities.UtilDataModelModification.CreateAndAttachNode(Of TRANSYTDataModel.TRANSYTData.LinkGiveWayDataConflict)(dataFile, linkGiveWayData, True, False)
                End If
                ' Re-checked after a possible add in the same pass. Only one of the two branches
                ' can ever run, because the count moves toward the target from one side.
                If linkGiveWayData.Conflicts.Count > numberOfConflicts Then
                    ' Removes from the front of the collection, so the conflicts that survive a
                    ' shrink are the last ones.
                    Utilities.DataModelUtilities.UtilDataModelModification.RemoveNode(Of TRANSYTDataModel.TRANSYTData.LinkGiveWayDataConflict)(dataFile, linkGiveWayData.Conflicts.Item(0), True)
                End If
            End While
            Dim conflictList As New List(Of TransytResults.IConflict)
            For Each conflict As TransytResults.IConflict In linkGiveWayData.Conflicts
                ' Every conflict is set to fully opposing (100); callers that need another value
                ' must change it afterwards.
                conflict.PercentageOpposing.Value = 100
                conflict.Description.Value = description
                conflict.ControllingType.Value = eControllingType
                conflictList.Add(conflict)
            Next
            Return conflictList
        End Function
        ''' <summary>
        ''' Uses the same resize-then-stamp steps as SetupLinkConflicts, applied to a movement's
        ''' conflict collection.
        ''' </summary>
        Public Shared Function SetupMovementConflicts(ByVal movement As TRANSYTDataModel.TRANSYTData.Movement, ByVal numberOfConflicts As Integer, ByVal description As String, ByVal eControllingType As TransytResults.ControllingTypeNode.ControllingKind, ByVal dataFile As Framework.DataFileNS.DataFile) As List(Of TransytResults.IConflict)
            While movement.Conflicts.Count <> numberOfConflicts
                If movement.Conflicts.Count < numberOfConflicts Then
                    Utilities.DataModelUtilities.UtilDataModelModification.CreateAndAttachNode(Of TRANSYTDataModel.TRANSYTData.MovementConflict)(dataFile, movement, True, False)
                End If
                If movement.Conflicts.Count > numberOfConflicts Then
                    Utilities.DataModelUtilities.UtilDataModelModification.RemoveNode(Of TRANSYTDataModel.TRANSYTData.MovementConflict)(dataFile, movement.Conflicts.Item(0), True)
                End If
            End While
            Dim conflictList As New List(Of TransytResults.IConflict)
            For Each conflict As TransytResults.IConflict In movement.Conflicts
                conflict.PercentageOpposing.Value = 100
                conflict.Description.Value = description
                conflict.ControllingType.Value = eControllingType
                conflictList.Add(conflict)
            Next
            Return conflictList
        End Function
        ''' <summary>
        ''' Uses the same resize-then-stamp steps as SetupLinkConflicts, applied to an all-movements
        ''' node's conflicts.
        ''' </summary>
        Public Shared Function SetupAllMovementsConflicts(ByVal allMovements As TransytResults.AllMovements, ByVal numberOfConflicts As Integer, ByVal description As String, ByVal eControllingType As TransytResults.ControllingTypeNode.ControllingKind, ByVal dataFile As Framework.DataFileNS.DataFile) As List(Of TransytResults.IConflict)
            While allMovements.Conflicts.Count <> numberOfConflicts
                If allMovements.Conflicts.Count < numberOfConflicts Then
                    Utilities.DataModelUtilities.UtilDataModelModification.CreateAndAttachNode(Of TRANSYTDataModel.TRANSYTData.AllMovementsConflict)(dataFile, allMovements, True, False)
                End If
                If allMovements.Conflicts.Count > numberOfConflicts Then
                    Utilities.DataModelUtilities.UtilDataModelModification.RemoveNode(Of TRANSYTDataModel.TRANSYTData.AllMovementsConflict)(dataFile, allMovements.Conflicts.Item(0), True)
                End If
            End While
            Dim conflictList As New List(Of TransytResults.IConflict)
            For Each conflict As TransytResults.IConflict In allMovements.Conflicts
                conflict.PercentageOpposing.Value = 100
                conflict.Description.Value = description
                conflict.ControllingType.Value = eControllingType
                conflictList.Add(conflict)
            Next
            Return conflictList
        End Function

        ''' <summary>
        ''' Membership is judged from MaxFlowAtGiveWay alone, and MaxFlowAtGiveWayUnopposed always
        ''' follows it, so the two stay in step. When the current state already matches
        ''' isInAnalysisSet, nothing changes. VB's And evaluates both operands, so the membership
        ''' query runs on every call.
        ''' </summary>
        Public Shared Sub UpdateAnalysisSets(ByVal dataFileTransyt As TRANSYT.DataFileNS.DataFileTransyt, ByVal linkGiveWayMaxFlowAtGiveWay As TRANSYTDataModel.TRANSYTData.LinkGiveWayData, ByVal isInAnalysisSet As Boolean)
            If dataFileTransyt.AnalysisSetManager.IsItemInCurrentAnalysisSet(linkGiveWayMaxFlowAtGiveWay.MaxFlowAtGiveWay) = False And isInAnalysisSet = True Then
                dataFileTransyt.AnalysisSetManager.ActivateIndependence(linkGiveWayMaxFlowAtGiveWay.MaxFlowAtGiveWay)
                dataFileTransyt.AnalysisSetManager.ActivateIndependence(linkGiveWayMaxFlowAtGiveWay.MaxFlowAtGiveWayUnopposed)
            ElseIf dataFileTransyt.AnalysisSetManager.IsItemInCurrentAnalysisSet(linkGiveWayMaxFlowAtGiveWay.MaxFlowAtGiveWay) = True And isInAnalysisSet = False Then
                dataFileTransyt.AnalysisSetManager.SetDefault(linkGiveWayMaxFlowAtGiveWay.MaxFlowAtGiveWay)
                dataFileTransyt.AnalysisSetManager.SetDefault(linkGiveWayMaxFlowAtGiveWay.MaxFlowAtGiveWayUnopposed)
            End If
        End Sub

        ''' <summary>
        ''' Holds a read-only record of a link that controls a give-way, with its controlling kind,
        ''' its slope coefficient and whether it sits in the analysis set. The analysis-set flag
        ''' defaults to False.
        ''' </summary>
        Public Class ControllingLinkInfo
            Public ReadOnly _controllingType As TransytResults.ControllingTypeNode.ControllingKind
            Public ReadOnly _controllingItem As TRANSYTDataModel.TRANSYTData.Link
            Public ReadOnly _slopeCoefficient As Double
            Public ReadOnly _isInAnalysisSet As Boolean
            Public Sub New(ByVal controllingTypeIn As TransytResults.ControllingTypeNode.ControllingKind, ByVal controllingItemIn As TRANSYTDataModel.TRANSYTData.Link, ByVal slopeCoefficientIn As Double, Optional ByVal isInAnalysisSetIn As Boolean = False)
                _controllingType = controllingTypeIn
                _controllingItem = controllingItemIn
                _slopeCoefficient = slopeCoefficientIn
                _isInAnalysisSet = isInAnalysisSetIn
            End Sub
        End Class

        ''' <summary>
        ''' Groups the streams that conflict at one destination stream together with its give-way
        ''' maximum flow. ReadOnly only stops reassignment, so the stored list is the caller's list,
        ''' and later changes to it remain visible here.
        ''' </summary>
        Public Class ConflictGroup
            Public ReadOnly _destinationStream As TRANSYTDataModel.TRANSYTData.TrafficStream
            Public ReadOnly _maxFlowAtGiveWay As FrameworkModelUnits.Flow.UnitFlowPCU
            Public ReadOnly _conflicts As List(Of GiveWayHelper.StreamConflict)
            Public Sub New(ByVal destinationStreamIn As TRANSYTDataModel.TRANSYTData.TrafficStream, ByVal maxFlowAtGivewayIn As FrameworkModelUnits.Flow.UnitFlowPCU, ByVal conflictsIn As List(Of GiveWayHelper.StreamConflict))
                _destinationStream = destinationStreamIn
                _maxFlowAtGiveWay = maxFlowAtGivewayIn
                _conflicts = conflictsIn
            End Sub
        End Class

        ''' <summary>
        ''' Holds one controlling movement, given as a from stream and a to stream, with its slope
        ''' coefficient and an analysis-set flag that defaults to False.
        ''' </summary>
        Public Class StreamConflict
            Public ReadOnly _controllingFromStream As TRANSYTDataModel.TRANSYTData.TrafficStream
            Public ReadOnly _controllingToStream As TRANSYTDataModel.TRANSYTData.TrafficStream
            Public ReadOnly _slopeCoefficient As Double
            Public ReadOnly _isInAnalysisSet As Boolean
            Public Sub New(ByVal controllingFromStreamIn As TRANSYTDataModel.TRANSYTData.TrafficStream, ByVal controllingToStreamIn As TRANSYTDataModel.TRANSYTData.TrafficStream, ByVal slopeCoefficientIn As Double, Optional ByVal isInAnalysisSetIn As Boolean = False)
                _controllingFromStream = controllingFromStreamIn
                _controllingToStream = controllingToStreamIn
                _slopeCoefficient = slopeCoefficientIn
                _isInAnalysisSet = isInAnalysisSetIn
            End Sub
        End Class
    End Class
End Namespace
