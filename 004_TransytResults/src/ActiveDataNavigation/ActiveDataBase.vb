' Keeps the ordered set of selected model objects for one DataFile, with each object wrapped in an
' ActiveElement. Every method that changes the selection edits f_DataList and then calls
' UpdateActiveItems. That method removes duplicate nodes, compares the result with a snapshot of
' the nodes from the previous update, and raises ActiveDataItemsChanged only when the set of nodes
' differs. Subclasses react to selection changes by overriding UpdateActiveItems.
' RemoveDetachedItems and PruneDeadItems refresh each element against the file and drop those
' whose node can no longer be found.
Imports Framework.DataFileNS
Imports App.FileLoading
Imports Core
Imports App.Common

Namespace ActiveDataNavigation
    Public Class ActiveDataBase
        Public Event ActiveDataItemsChanged As ActiveDataItemsChangedHandler
        Protected CurrentDataFile As DataFile
        Private f_DataList As List(Of ActiveElement)
        ''' <summary>
        ''' Snapshot of the DataNodes held after the last UpdateActiveItems; it is used only to
        ''' decide whether the selection really changed.
        ''' </summary>
        Private f_DataListObjects As List(Of IModelObject)
        ''' <summary>
        ''' Returns the live list itself, so callers can remove from it directly, as
        ''' RemoveDetachedItems does. UpdateActiveItems swaps in a new list object, so a reference
        ''' kept across an update goes stale.
        ''' </summary>
        Public ReadOnly Property ActiveDataItems() As ICollection(Of ActiveElement)
            Get
                Return f_DataList
            End Get
        End Property

        Public ReadOnly Property FirstElement() As ActiveElement
            Get
                If f_DataList.Count > 0 Then
                    Return f_DataList.Item(0)
                Else
                    Return Nothing
                End If
            End Get
        End Property

        ''' <summary>
        ''' With an empty selection this falls back to the data file's root Data object, so callers
        ''' get an object whenever CurrentDataFile is set.
        ''' </summary>
        Public ReadOnly Property FirstElementOrDefaultElement() As IModelObject
            Get
                If f_DataList.Count > 0 Then
                    Return f_DataList.Item(0).DataNode
                Else
                    Return CurrentDataFile.Data
                End If
            End Get
        End Property

        Public Sub New(ByVal dataFileIn As DataFile)
            f_DataList = New List(Of ActiveElement)
            f_DataListObjects = New List(Of IModelObject)
            CurrentDataFile = dataFileIn
        End Sub

        Protected Overridable Sub UpdateActiveItems(ByVal sender As Object)
            Dim list As String = ""
            ' XPath throws for an element whose node is gone, so the list must hold only alive
            ' elements when this runs.
            For Each Item In f_DataList
                list &= Item.XPath & ", "
            Next
            AppHost.ElvitroApplication.Log.WriteEntry(String.Format("Active Data Items Changed: {0}", list), True)

            Dim fullNodeObjectList As New List(Of IModelObject)
            Dim fullNodeList As New List(Of ActiveElement)
            ' Keeps the first element for each node and drops later ones, preserving order; for
            ' example [A, B, A] becomes [A, B].
            For Each item In f_DataList
                If Not fullNodeObjectList.Contains(item.DataNode) Then
                    fullNodeList.Add(item)
                    fullNodeObjectList.Add(item.DataNode)
                End If
            Next
            f_DataList = fullNodeList


            ' Both lists hold distinct nodes here, so equal counts plus containment mean the same
            ' set. A reorder such as [A, B] to [B, A] therefore raises no event.
            Dim changed = False
            If f_DataListObjects.Count <> f_DataList.Count Then
                changed = True
            Else
                For Each item In f_DataList
                    If Not f_DataListObjects.Contains(item.DataNode) Then
                        changed = True
                        Exit For
                    End If
                Next
            End If
            ' The snapshot is rebuilt even when nothing changed, so it always mirrors the
            ' deduplicated list.
            f_DataListObjects.Clear()
            For Each item In f_DataList
                f_DataListObjects.Add(item.DataNode)
            Next
            If changed Then RaiseEvent ActiveDataItemsChanged(sender)
        End Sub

        ''' <summary>
        ''' Adds an active data item
        ''' </summary>
        ''' <param name="element">Element Selected</param>
        Public Sub Add(ByVal sender As Object, ByVal element As IModelObject)

            Add(Me, New ActiveElement(CurrentDataFile, element))
        End Sub

        ''' <summary>
        ''' Adds an active data item
        ''' </summary>
        ''' <param name="element">Element Selected</param>
        ''' <remarks>
        ''' element selected is added to the activeitemlist and the sender is also passed
        ''' </remarks>
        Public Sub Add(ByVal sender As Object, ByVal element As ActiveElement)

            ' Duplicates are accepted here and later removed by UpdateActiveItems.
            f_DataList.Add(element)
            Logger.Log(String.Format("XML_ActiveElement{0}Adding (Single) Active Element {0}({1})", vbNewLine, element.DataNode.Schema.Name))
            UpdateActiveItems(sender)
        End Sub

        ''' <summary>
        ''' Adds a list of active data items
        ''' </summary>
        Public Sub AddDataNodes(ByVal sender As Object, ByVal collection As ICollection(Of IModelObject), Optional ByVal Clear As Boolean = False)
            Dim activeElementCollection As New List(Of ActiveElement)
            For Each element As IModelObject In collection
                activeElementCollection.Add(New ActiveElement(CurrentDataFile, element))
            Next
            AddItems(Me, activeElementCollection, Clear)
        End Sub
        Public Sub AddItems(ByVal sender As Object, ByVal collection As ICollection(Of ActiveElement), Optional ByVal Clear As Boolean = False)

            ' With Clear, the incoming collection replaces the selection in a single update, so
            ' listeners see one event rather than one for the clear and another for the add.
            If Clear Then
                f_DataList.Clear()
                Logger.Log("XML_ActiveElement - Adding (Range) of Active Elements (With Clear)")
            Else
                Logger.Log("XML_ActiveElement - Adding (Range) of Active Elements (No Clear)")

            End If
            f_DataList.AddRange(collection)
            UpdateActiveItems(sender)
        End Sub

        ''' <summary>
        ''' Removes an active data item
        ''' </summary>
        ''' <param name="element">Element selected</param>
        Public Sub RemoveItem(ByVal sender As Object, ByVal element As ActiveElement)
            ' The lookup uses the list's equality on ActiveElement, so a new wrapper around an
            ' already selected node may not be found and will raise the exception.
            If Not f_DataList.Contains(element) Then
                Throw New Exception("Error, Element not found")
            Else
                f_DataList.Remove(element)
                Logger.Log(String.Format("Removing Active Element ({0})", element.DataNode.Schema.Name))
                UpdateActiveItems(sender)
            End If
        End Sub

        ''' <summary>
        ''' Clears the active data items
        ''' </summary>
        Public Sub ClearItems(ByVal sender As Object)
            f_DataList.Clear()
            Logger.Log("XML_ActiveElement - Clearing Active Elements")
            UpdateActiveItems(sender)
        End Sub

        ''' <summary>
        ''' Sets an active data item
        ''' </summary>
        Public Sub SetActiveItem(ByVal sender As Object, ByVal element As ActiveElement)
            ' Skips all work, including the event and the status reset, when the selection is
            ' already exactly this one node. For example, a list holding only node A plus a new
            ' element for A changes nothing.
            If f_DataList.Count <> 1 OrElse Not f_DataList.Item(0).DataNode.Equals(element.DataNode) Then
                f_DataList.Clear()
                f_DataList.Add(element)

                Logger.Log("XML_ActiveElement - Setting Active Element")
                UpdateActiveItems(sender)

                AppState.StatusManager.ResetStatus()
            End If
        End Sub

        ''' <summary>
        ''' Sets an active data item
        ''' </summary>
        Public Sub SetActiveDataNode(ByVal sender As Object, ByVal element As IModelObject)

            If element Is Nothing Then
                Throw New Exception("Empty Data Item")
            Else
                SetActiveItem(sender, New ActiveElement(CurrentDataFile, element))
            End If

        End Sub

        Public Overridable Sub RemoveDetachedItems(ByVal remove As Boolean)
            Dim object_cleared = False

            ' Iterates over a copy because matching elements are removed from the live list inside
            ' the loop.
            For Each Item In New List(Of ActiveElement)(ActiveDataItems)
                ' Refresh returns True when the element's node was lost or re-resolved. Only
                ' elements left without a node are removed, but any True result triggers an update
                ' because a re-resolved node may differ.
                If Item.Refresh() Then
                    object_cleared = True
                    If Not Item.Alive Then ActiveDataItems.Remove(Item)
                End If
            Next
            If object_cleared Then UpdateActiveItems(Nothing)
        End Sub

        Public Overridable Sub PruneDeadItems(ByVal dispose As Boolean)
            ' Performs the same pruning as RemoveDetachedItems but does not call
            ' UpdateActiveItems, so no event is raised and the node snapshot is left as it was.
            For Each Item In New List(Of ActiveElement)(ActiveDataItems)
                If Item.Refresh() AndAlso (Not Item.Alive) Then ActiveDataItems.Remove(Item)
            Next
        End Sub

        Public Sub RaiseActiveDataItemsChanged(ByVal sender As Object)
            RaiseEvent ActiveDataItemsChanged(Me)
        End Sub

        Public Delegate Sub ActiveDataItemsChangedHandler(ByVal sender As Object)
    End Class
End Namespace
