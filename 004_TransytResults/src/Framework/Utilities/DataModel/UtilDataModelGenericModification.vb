' Adds, removes, creates and orders model nodes in a parent's named child collection, and keeps
' the siblings' Index values consistent afterwards. CreateNode builds a node by reflection, and
' AddNode attaches it with a placeholder index that SetIndexes then replaces. RemoveNodes and
' RemoveNode both pass each node to RemoveNodeCore, which detaches, renumbers and disposes it.
' Unless a call is silent, additions and removals write an audit entry and raise a refresh on the
' data file, and overridable hooks run at fixed points around each change. SortNodesForDisplay
' stands apart from the rest and only orders a copy of its input.
Namespace Framework.Utilities.DataModel
Public Class UtilDataModelGenericModification

    Protected Friend Sub New()
    End Sub

    ''' <summary>
    ''' Renumbers the IHasIndex items of one sibling collection, and each element must be an
    ''' IModelObject because both loops cast to it. When any element is an analysis set or a demand
    ''' set, only the first item whose index equals targetIndex changes: it becomes one more than
    ''' the highest index seen before it, or 1. Otherwise every indexed item is renumbered 1..n in
    ''' index order, and targetIndex is ignored.
    ''' </summary>
    Public Sub SetIndexes(ByVal items As IEnumerable, Optional ByVal targetIndex As Integer = 0)
        Dim isSet As Boolean = False
        For Each item As Core.IModelObject In items
            If TypeOf item Is Framework.FrameworkData.IFrameworkAnalysisSet Then
                isSet = True
            End If
            If TypeOf item Is Framework.FrameworkData.IFrameworkDemandSet Then
                isSet = True
            End If
        Next
        If isSet Then
            ' Example: indexes 1, 3, 99999 with targetIndex 99999 move nextIndex to 2 and then 4,
            ' so the target gets 4. Items after the target are not examined. With targetIndex 0,
            ' nothing changes unless an item holds 0, so removing 2 from 1, 2, 3 leaves 1, 3.
            Dim nextIndex As Integer = 1
            For Each item As Core.IModelObject In items
                If TypeOf item Is Framework.DataModel.IHasIndex Then
                    Dim index As Integer = DirectCast(item, Framework.DataModel.IHasIndex).Index.Value
                    If index = targetIndex Then
                        DirectCast(item, Framework.DataModel.IHasIndex).Index.Value = nextIndex
                        Exit For
                    ElseIf index >= nextIndex Then
                        nextIndex = index + 1
                    End If
                End If
            Next
        Else
            Dim indexed As New List(Of Framework.DataModel.IHasIndex)
            For Each item As Core.IModelObject In items
                If TypeOf item Is Framework.DataModel.IHasIndex Then
                    indexed.Add(DirectCast(item, Framework.DataModel.IHasIndex))
                End If
            Next
            ' Order By is stable, so items with equal indexes keep their collection order, and a
            ' placeholder of 99999 sorts after smaller indexes: 1, 2, 3, 99999 becomes 1, 2, 3, 4.
            Dim sorted As List(Of Framework.DataModel.IHasIndex) = (From w As Framework.DataModel.IHasIndex In indexed Order By w.Index.Value).ToList
            ' Mismatched entries are parked at negative values first, so in the second pass no
            ' entry is given a number that a later entry still holds. For example, indexes 0, 1
            ' become -1, -2 and then 1, 2, and never pass through 1, 1.
            For i As Integer = 1 To sorted.Count
                Dim entry As Framework.DataModel.IHasIndex = sorted.Item(i - 1)
                If entry.Index.Value <> i Then
                    entry.Index.Value = -i
                End If
            Next
            For j As Integer = 1 To sorted.Count
                sorted.Item(j - 1).Index.Value = j
            Next
        End If
    End Sub

    ''' <summary>
    ''' Builds a child for the collection that parent holds under schema.Name. The element type is
    ''' the list's first generic argument, created through its public constructor that takes the
    ''' parent's runtime type, with parent passed in. Any failure inside the Try is logged and
    ''' yields Nothing: no generic argument, no such constructor, the constructor throwing, or the
    ''' Schema lookup throwing. The collection lookup sits outside the Try, and the node is not
    ''' added to the list here.
    ''' </summary>
    Public Function CreateNode(ByVal parent As Core.IModelObject, ByVal schema As SchemaModel.SchemaElement) As Core.IModelObject
        Dim types As System.Type() = New System.Type(0) {}
        types(0) = parent.GetType
        Dim parameters As Object() = New Object(0) {}
        parameters(0) = parent
        Dim list As IList = Global.Utilities.DataModelUtilities.UtilDataModelExploring.GetCollectionByName(parent, schema.Name)
        Dim node As Core.IModelObject
        Try
            node = DirectCast(list.GetType.GetGenericArguments(0).GetConstructor(types).Invoke(parameters), Core.IModelObject)
            App.Common.AppHost.ElvitroApplication.Log.WriteEntry(String.Format("Creating Class: {0}", node.Schema.Lookup), True)
            Return node
        Catch ex As Exception
            App.Common.AppHost.ElvitroApplication.Log.WriteEntry(String.Format("FAILED Creating Class"), True)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Attaches node to the collection found on node.Parent, so the parent must already be set on
    ''' the node. Silent mode skips the undo snapshot, the add hooks, the refresh, the audit entry
    ''' and the selection, so selectNode only has an effect when the call is not silent.
    ''' </summary>
    Public Sub AddNode(ByVal dataFile As Framework.DataFileNS.DataFile, ByVal node As Core.IModelObject, ByVal silent As Boolean, Optional ByVal assignId As Boolean = True, Optional ByVal notifyInserted As Boolean = False, Optional ByVal selectNode As Boolean = True, Optional ByVal sourceNode As Core.IModelObject = Nothing)
        Dim parent As Core.IModelObject = node.Parent
        Dim undoSnapshot As BendContracts.INetworkFile = Nothing
        If Not (silent OrElse dataFile.ValidationSuppressed) Then
            ' The result of Merge(Nothing) is taken before any change and later passed to the
            ' audit log as the undo state. It stays Nothing when the call is silent or validation
            ' is suppressed.
            undoSnapshot = DirectCast(dataFile.Data.Merge(Nothing), BendContracts.INetworkFile)
        End If
        ' The placeholder marks the new node as the target of SetIndexes. In the full renumber, it
        ' also sorts the node after any sibling with a smaller index.
        Dim tempIndex As Integer = 99999
        If TypeOf node Is Framework.DataModel.IHasIndex Then
            DirectCast(node, Framework.DataModel.IHasIndex).Index.Value = tempIndex
        End If
        ' The id is assigned and OnNodeInserted runs before the node joins the collection.
        If assignId Then
            Global.Utilities.DataModelUtilities.UtilDataModelId.AssignUniqueId(parent, node)
        End If
        If notifyInserted Then
            Me.OnNodeInserted(node, sourceNode)
        End If
        Dim list As IList = Global.Utilities.DataModelUtilities.UtilDataModelExploring.GetCollectionByName(parent, node.Schema.Name)
        list.Add(node)
        ' SetIndexes runs after the add so that the new node is counted among its siblings.
        Me.SetIndexes(list, tempIndex)
        If Not silent Then
            Me.OnBeforeNodeAdded(dataFile, node)
            dataFile.RaiseRefresh(True, Nothing)
            Me.OnNodeAdded(dataFile, node)
            ' A node that ends up detached returns here, after the hooks and the refresh. No audit
            ' entry is written, and the snapshot taken above is dropped.
            If Global.Utilities.DataModelUtilities.UtilDataModel.IsDetachedFromRoot(dataFile, node) Then
                App.FileLoading.Logger.Log("WARNING!!!, The New Xnode was detached so will not be made active!")
                Return
            End If
            Dim description As String = String.Format(Localisation.Translator.Translate("Add: {0}"), Global.Utilities.DataModelUtilities.UtilDataModelDisplay.GetAncestorDisplayPath(dataFile, node, True, False))
            Dim details As String = String.Format("{0}", Global.Utilities.DataModelUtilities.UtilDataModelDisplay.GetAncestorDisplayPath(dataFile, node, True, False))
            AuditTrail.EventLogHelper.LogEventWithUndo(dataFile, description, details, undoSnapshot)
            If selectNode Then
                dataFile.SelectedItems.SetActiveItem(Nothing, New ActiveDataNavigation.ActiveElement(dataFile, node, False))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Throws when CreateNode returns Nothing. Otherwise it adds the node with a fresh id, and
    ''' selects it when the call is not silent.
    ''' </summary>
    Public Function CreateAndAddNode(ByVal dataFile As Framework.DataFileNS.DataFile, ByVal parent As Core.IModelObject, ByVal schema As SchemaModel.SchemaElement, ByVal silent As Boolean, Optional ByVal notifyInserted As Boolean = False) As Core.IModelObject
        Dim node As Core.IModelObject = Me.CreateNode(parent, schema)
        If node Is Nothing Then
            Throw New Exception("Error, Error Creating new node.")
        End If
        Me.AddNode(dataFile, node, silent, True, notifyInserted, True, Nothing)
        Return node
    End Function

    ''' <summary>
    ''' Writes one audit entry for the whole batch, before any removal and even if none succeeds.
    ''' Nodes that are detached or refused by CanRemove are skipped silently. Refresh runs once at
    ''' the end.
    ''' </summary>
    Public Sub RemoveNodes(ByVal dataFile As Framework.DataFileNS.DataFile, ByVal nodes As List(Of Core.IModelObject), ByVal silent As Boolean)
        If Not silent Then
            AuditTrail.EventLogHelper.LogEvent(dataFile, Localisation.Translator.Translate("Remove items"), "", Framework.DataFileNS.EventLogging.EnumEventType.None)
        End If
        For Each node As Core.IModelObject In nodes
            If Not Global.Utilities.DataModelUtilities.UtilDataModel.IsDetachedFromRoot(dataFile, node) AndAlso DataFileRules.RuleRegistry.AddRemoveRules.CanRemove(dataFile, node) Then
                Me.RemoveNodeCore(dataFile, node)
            End If
        Next
        If Not silent Then
            dataFile.RaiseRefresh(True, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Unlike RemoveNodes, this does no detached or CanRemove check. The audit entry is written
    ''' before RemoveNodeCore, which throws when the node has no parent.
    ''' </summary>
    Public Sub RemoveNode(ByVal dataFile As Framework.DataFileNS.DataFile, ByVal node As Core.IModelObject, ByVal silent As Boolean)
        If Not silent Then
            AuditTrail.EventLogHelper.LogEvent(dataFile, String.Format(Localisation.Translator.Translate("Remove: {0}"), Global.Utilities.DataModelUtilities.UtilDataModelDisplay.GetAncestorDisplayPath(dataFile, node, True, False)), "", Framework.DataFileNS.EventLogging.EnumEventType.None)
        End If
        Me.RemoveNodeCore(dataFile, node)
        If Not silent Then
            dataFile.RaiseRefresh(True, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' OnBeforeNodeRemoved sees the node while it is still listed. The siblings are then renumbered
    ''' with target 0, which means a full 1..n renumber unless the remaining collection holds
    ''' analysis or demand sets. OnNodeRemoved follows, and Dispose comes last so that both hooks
    ''' see an undisposed node. Nothing here refreshes or writes to the audit log.
    ''' </summary>
    Private Sub RemoveNodeCore(ByVal dataFile As Framework.DataFileNS.DataFile, ByVal node As Core.IModelObject)
        App.Common.AppHost.ElvitroApplication.Log.LogDataNodeXPath(String.Format("Removing Element"), App.Common.AppHost.ElvitroApplication.Schema, node, True)
        Dim parent As Core.IModelObject = node.Parent
        If parent Is Nothing Then
            Throw New Exception("Missing Parent Node")
        End If
        Me.OnBeforeNodeRemoved(dataFile, node)
        Dim list As IList = Global.Utilities.DataModelUtilities.UtilDataModelExploring.GetCollectionByName(parent, node.Schema.Name)
        list.Remove(node)
        Me.SetIndexes(list, 0)
        Me.OnNodeRemoved(dataFile, node)
        node.Dispose()
    End Sub

    ''' <summary>
    ''' Same as ResolveNode, with the node's own Parent as the target.
    ''' </summary>
    Public Function ResolveNodeFromParent(ByVal node As Core.IModelObject) As Core.IModelObject
        Return Me.ResolveNode(node, node.Parent)
    End Function

    Public Function ResolveNode(ByVal node As Core.IModelObject, ByVal parent As Core.IModelObject) As Core.IModelObject
        Return node.Merge(parent)
    End Function

    ''' <summary>
    ''' Always returns a new list. An explicit comparer sorts everything. Otherwise, unless the sort
    ''' mode is the one the File Order setting selects (Alphabetic), the items SplitByLookupValue marks as unsortable are appended unsorted after the
    ''' sorted ones. List.Sort is not stable. items is enumerated twice.
    ''' </summary>
    Public Function SortNodesForDisplay(Of T As Core.IModelObject)(ByVal items As IEnumerable(Of T), Optional ByVal comparer As IComparer(Of Core.IModelObject) = Nothing) As List(Of T)
        Dim list As New List(Of Core.IModelObject)(items.Count)
        For Each item As T In items
            list.Add(item)
        Next
        If comparer Is Nothing Then
            If App.Common.AppState.Comparer.SortMode <> Framework.Utilities.Sorting.GenericComparer.SortStrategy.Alphabetic Then
                Dim sortable As New List(Of Core.IModelObject)
                Dim unsortable As New List(Of Core.IModelObject)
                App.Common.AppHost.ElvitroApplication.ComparerUniversal.SplitByLookupValue(list, sortable, unsortable)
                list = sortable
                list.Sort(App.Common.AppHost.ElvitroApplication.ComparerUniversal)
                list.AddRange(unsortable)
            End If
        Else
            list.Sort(comparer)
        End If
        Dim result As New List(Of T)
        For Each node As Core.IModelObject In list
            ' Every element came from items, so the cast back to T succeeds.
            result.Add(DirectCast(node, T))
        Next
        Return result
    End Function

    ''' <summary>
    ''' These hooks do nothing in this class. AddNode calls OnNodeInserted before the node joins its
    ''' collection, and calls OnBeforeNodeAdded and OnNodeAdded around the refresh only when not
    ''' silent. RemoveNodeCore calls OnBeforeNodeRemoved while the node is still listed, and
    ''' OnNodeRemoved after renumbering but before Dispose.
    ''' </summary>
    Protected Overridable Sub OnBeforeNodeAdded(ByVal dataFile As Framework.DataFileNS.DataFile, ByVal node As Core.IModelObject)
    End Sub

    Protected Overridable Sub OnNodeAdded(ByVal dataFile As Framework.DataFileNS.DataFile, ByVal node As Core.IModelObject)
    End Sub

    Protected Overridable Sub OnBeforeNodeRemoved(ByVal dataFile As Framework.DataFileNS.DataFile, ByVal node As Core.IModelObject)
    End Sub

    Protected Overridable Sub OnNodeRemoved(ByVal dataFile As Framework.DataFileNS.DataFile, ByVal node As Core.IModelObject)
    End Sub

    Protected Overridable Sub OnNodeChanged(ByVal dataFile As Framework.DataFileNS.DataFile, ByVal node As Core.IModelObject)
    End Sub

    Protected Overridable Sub OnNodeInserted(ByVal node As Core.IModelObject, Optional ByVal sourceNode As Core.IModelObject = Nothing)
    End Sub

End Class
End Namespace
