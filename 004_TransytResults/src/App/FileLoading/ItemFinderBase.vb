' Locates a data-model item of a requested kind relative to a starting item, usually the file's
' current selection. Every public search ends in ResolveItem, which first climbs the starting
' item's own ancestors, then tries the FindCustomItem hook, and only when climbing is allowed
' looks below the item and then repeats from each ancestor in turn. FindItem and FindRequiredItem
' run a list of kinds in a fixed order: first a pass that does not climb, in list order, and then
' a climbing pass in reverse order.
Imports Framework.DataFileNS
Imports Core
Imports ActiveDataNavigation
Imports Utilities

Namespace App.FileLoading

    Friend Class ItemFinderBase

        ''' <summary>
        ''' Subclass hook that ResolveItem calls after the ancestor walk fails and before it checks
        ''' searchUp, so it runs even for searches that do not climb; the base finds nothing.
        ''' </summary>
        Protected Overridable Function FindCustomItem(item As IModelObject, kind As DataItemKind, searchUp As Boolean) As IModelObject
            Return Nothing
        End Function

        Public Function FindItem(dataFile As DataFile, activeElement As ActiveElement, kinds As List(Of DataItemKind), flag As Boolean) As IModelObject
            Dim found As IModelObject = Nothing
            ' The starting points come from the file's selection. Nodes detached from the root or
            ' outside the data root are discarded, and a missing node falls back to the file's
            ' root data.
            Dim currentNode As IModelObject = dataFile.SelectedItems.FirstElement.DataNode
            Dim activeField As IXmlTextSerializable = dataFile.SelectedItems.ActiveDataField
            If DataModelUtilities.UtilDataModel.IsDetachedFromRoot(dataFile, currentNode) Then currentNode = Nothing
            If DataModelUtilities.UtilDataModel.IsOutsideDataRoot(dataFile, activeField) Then activeField = Nothing
            If currentNode Is Nothing Then currentNode = dataFile.Data

            ' With no kinds to look for, the starting node itself is the answer.
            If kinds.Count = 0 Then Return currentNode

            ' First pass, without climbing: for each kind in list order, try the selected node and
            ' then the item that holds the active field.
            For Each kind In kinds
                If currentNode IsNot Nothing Then found = FindItemByKey(currentNode, kind, False, False)
                If found IsNot Nothing Then Return found
                If activeField IsNot Nothing Then found = FindItemByKey(activeField.Parent, kind, False, False)
                If found IsNot Nothing Then Return found
            Next

            ' The active element is tried, still without climbing, only after both selection-based
            ' starts have failed for every kind.
            If activeElement IsNot Nothing Then
                For Each kind In kinds
                    found = FindItemByKey(activeElement.DataNode, kind, False, False)
                    If found IsNot Nothing Then Return found
                Next
            End If

            ' The last pass climbs and runs the kinds in reverse, so the final kind in the list
            ' gets the first wider search.
            For index = kinds.Count - 1 To 0 Step -1
                Dim kind = kinds(index)
                If currentNode IsNot Nothing Then found = FindItemByKey(currentNode, kind, True, False)
                If found IsNot Nothing Then Return found
                If activeField IsNot Nothing Then found = FindItemByKey(activeField.Parent, kind, True, False)
                If found IsNot Nothing Then Return found
            Next

            Return Nothing
        End Function

        ''' <summary>
        ''' Uses the same two passes as FindItem but from one given item. The climbing pass runs
        ''' only when searchUp is set, and mustReturn turns a miss into an exception instead of
        ''' Nothing.
        ''' </summary>
        Public Function FindRequiredItem(dataFile As DataFile, item As IModelObject, kinds As List(Of DataItemKind), searchUp As Boolean, mustReturn As Boolean) As IModelObject
            If item Is Nothing Then Throw New Exception("ERROR: Current XNode Must not be nothing!")
            If kinds.Count = 0 Then Throw New Exception("ERROR: Some Required Items are required!")

            For Each kind In kinds
                Dim found = FindItemByKey(item, kind, False, False)
                If found IsNot Nothing Then Return found
            Next

            If searchUp Then
                For index = kinds.Count - 1 To 0 Step -1
                    Dim found = FindItemByKey(item, kinds(index), True, False)
                    If found IsNot Nothing Then Return found
                Next
            End If

            If mustReturn Then Throw New Exception("ERROR! Item Must be returned from this function!")
            Return Nothing
        End Function

        Public Function FindItemByKey(item As IModelObject, kind As DataItemKind, searchUp As Boolean, mustReturn As Boolean) As IModelObject
            Dim found = ResolveItem(kind, item, searchUp)
            If found IsNot Nothing Then Return found
            If mustReturn Then Throw New Exception("ERROR! Item Must be returned from this function!")
            Return Nothing
        End Function

        ''' <summary>
        ''' Uses the old item's schema lookup as the kind and resolves it from newItem with climbing
        ''' on, which gives the item at that schema position nearest to newItem.
        ''' </summary>
        Public Function FindEquivalentItem(oldItem As IModelObject, newItem As IModelObject) As IModelObject
            If oldItem Is Nothing Then Throw New ArgumentException("xold is nothing!")
            Return ResolveItem(New DataItemKind(oldItem.Schema.Lookup), newItem, True)
        End Function

        Public Function ResolveItem(kind As DataItemKind, item As IModelObject, searchUp As Boolean) As IModelObject
            If kind Is Nothing Then Throw New ArgumentException("Missing refresh item")
            If item Is Nothing Then Return Nothing

            ' Lookups are slash-separated paths. When the item's lookup begins with the kind's,
            ' the target may be the item or one of its ancestors: for item A/B/C and kind A/B, the
            ' loop walks up until a lookup equals A/B exactly. If none matches, the search falls
            ' through.
            If item.Schema.Lookup.StartsWith(kind.Lookup) Then
                Dim current = item
                Do While current IsNot Nothing
                    If current.Schema.Lookup = kind.Lookup Then Return current
                    current = current.Parent
                Loop
            End If

            Dim custom = FindCustomItem(item, kind, searchUp)
            If custom IsNot Nothing Then Return custom
            If Not searchUp Then Return Nothing

            ' When the kind lies below the item, it is selected by relative path. For item A/B and
            ' kind A/B/C/D, removing A/B leaves /C/D, which is trimmed to C/D, and the first match
            ' is returned.
            If kind.Lookup.StartsWith(item.Schema.Lookup) Then
                Dim path = kind.Lookup.Replace(item.Schema.Lookup, "")
                path = path.Trim("/"c)
                Dim matches = DataModelUtilities.UtilDataModelXPathHelper.SelectNodes(item, path)
                If matches.Count > 0 Then Return matches.ElementAtOrDefault(0)
            End If

            ' Otherwise the search retries from the parent, so each ancestor's subtree is searched
            ' in turn, nearest first; the recursion ends at an item with no parent.
            If item.Parent IsNot Nothing Then Return ResolveItem(kind, item.Parent, searchUp)
            Return Nothing
        End Function

    End Class

End Namespace
