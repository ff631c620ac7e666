' Holds the grid's rows for one data file and derives a second, filtered set from them. Assigning
' DataGridFields loads this object with nodes found by the layout's schema lookup, keeping only
' those in the current time segment and sorting them. Assigning FilterItems, assigning a different
' Filter, or an update of the active items reruns ApplyFilter. ApplyFilter rebuilds FilteredItems
' from the active rows according to the filter mode. The filter items are the nodes that manual
' and app-specific filters test rows against.
Imports Framework.DataFileNS
Imports Core
Imports Utilities
Imports App.Base
Imports App.Common
Imports ActiveDataNavigation
Imports DataGridLayouts

Namespace DataGridFiltering
Public Class FilteredGridItems
    Inherits ActiveDataBase

    ''' <summary>
    ''' Starts unfiltered, so ApplyFilter copies every active row until another definition is
    ''' assigned.
    ''' </summary>
    Dim _filter As FilterDefinition = FilterDefinition.NoFilter
    ''' <summary>
    ''' A separate collection on the same data file, refilled by each ApplyFilter call.
    ''' </summary>
    Dim _filteredItems As ActiveDataBase

    Dim _filterItems As New List(Of IModelObject)
    Dim _dataGridFields As FieldLayout

    Public Property DataGridFields() As FieldLayout
        Get
            Return _dataGridFields
        End Get
        Set(value As FieldLayout)
            _dataGridFields = value
            ' A new layout reloads the rows at once; assigning Nothing leaves the current rows in
            ' place, because LoadItemsFromLayout returns early.
            Me.LoadItemsFromLayout()
        End Set
    End Property

    Public WriteOnly Property FilterItemsNodeList() As IEnumerable(Of IModelObject)
        Set(value As IEnumerable(Of IModelObject))
            ' The sequence is copied into one list, so the FilterItems setter runs, and the filter
            ' is applied, only once.
            Dim items As New List(Of IModelObject)
            For Each d In value
                items.Add(d)
            Next
            Me.FilterItems = items
        End Set
    End Property

    Public Property FilterItems() As IList(Of IModelObject)
        Get
            Return _filterItems
        End Get
        Set(value As IList(Of IModelObject))
            ' The incoming items are copied before Clear runs, so assigning back the list this
            ' getter returned keeps its contents.
            Dim items As New List(Of IModelObject)(value)
            Me._filterItems.Clear()
            Me._filterItems.AddRange(items)
            Me.ApplyFilter()
        End Set
    End Property

    Public ReadOnly Property FilteredItems() As ActiveDataBase
        Get
            Return _filteredItems
        End Get
    End Property

    Public Property Filter() As FilterDefinition
        Get
            Return Me._filter
        End Get
        Set(value As FilterDefinition)
            ' The value must not be Nothing, because Equals reads its fields; an equal definition
            ' changes nothing and costs no re-filter.
            If Not Me._filter.Equals(value) Then
                Me._filter = value
                Me.ApplyFilter()
            End If
        End Set
    End Property

    Public Sub New(ByVal dataFileIn As DataFile)
        MyBase.New(dataFileIn)
        _filteredItems = New ActiveDataBase(dataFileIn)
    End Sub

    Protected Overrides Sub UpdateActiveItems(ByVal source As Object)
        ' Rebuilds the filtered set here so that changes to the active rows also reach
        ' FilteredItems.
        Me.ApplyFilter()
        MyBase.UpdateActiveItems(source)
    End Sub

    Private Sub LoadItemsFromLayout()
        If _dataGridFields Is Nothing Then Return
        Dim items As New List(Of IModelObject)

        If Not _dataGridFields Is Nothing Then
            For Each item In DataModelUtilities.UtilDataModelExploring.FindByLookupPath(CurrentDataFile.Data, _dataGridFields.xschema.Lookup)
                ' Only items in the current time segment are kept.
                If Me.CurrentDataFile.TimeSegmentManager.IsInCurrentSegment(item) Then items.Add(item)
            Next
        End If

        ' Sorting with the application's universal comparer makes row order independent of the
        ' order the lookup returned the nodes in.
        items.Sort(AppHost.ElvitroApplication.ComparerUniversal)
        Me.AddDataNodes(Me, items, True)
    End Sub


    Public Overrides Sub RemoveDetachedItems(ByVal refresh As Boolean)
        ' A refresh rebuilds the whole row set from the layout instead of only dropping detached
        ' items; without a refresh the base behaviour applies.
        If refresh Then
            Me.LoadItemsFromLayout()
            Return
        End If
        MyBase.RemoveDetachedItems(refresh)
    End Sub

    Public Sub ApplyFilter()
        ' Calls the base version directly, not the override, so applying a filter never reloads
        ' the rows from the layout.
        MyBase.RemoveDetachedItems(True)

        ' Solid mode means no filter: every active row is copied across.
        If Me._filter.FilterMode = DisplayStyle.Solid Then
            Me._filteredItems.AddItems(Me, Me.ActiveDataItems, True)
            Return
        End If

        Dim filterList As New List(Of IModelObject)
        Dim returnList As List(Of IModelObject)
        ' Dashed mode treats the filter items as given.
        If Me._filter.FilterMode = DisplayStyle.Dashed Then
            For Each filterItem In _filterItems
                filterList.Add(filterItem)
            Next
        End If

        If Me._filter.FilterMode = DisplayStyle.Hidden Then
            ' Hidden mode lets the data grid utility choose nodes from the filter items according
            ' to the app-specific number.
            filterList = UtilityRegistry.UtilDataGrid.GetSelectedItems(CurrentDataFile, _filter.AppSpecificMode, _filterItems)
        End If

        If Me._filter.FilterMode = DisplayStyle.Dotted AndAlso Me._filter.QueryBuilderXpath <> "" Then
            ' The query builder's matches are found from the file's root.
            filterList.AddRange(DataModelUtilities.UtilDataModelXPathHelper.SelectNodes(CurrentDataFile.Data, _filter.QueryBuilderXpath))
        End If

        returnList = New List(Of IModelObject)
        ' In the non-query modes a row is kept when its node lies under a filter node; a row under
        ' two filter nodes is added once per match.
        If Me._filter.FilterMode <> DisplayStyle.Dotted Then
            For Each tvd As ActiveElement In ActiveDataItems
                For Each filternode In filterList
                    If DataModelUtilities.UtilDataModel.IsDescendantOf(tvd.DataNode, filternode) Then
                        returnList.Add(tvd.DataNode)
                    End If
                Next
            Next
        ElseIf Me._filter.QueryBuilderXpath = "" Then
            ' Dotted mode with an empty XPath keeps every active row.
            For Each tvd As ActiveElement In ActiveDataItems
                returnList.Add(tvd.DataNode)
            Next
        ElseIf ActiveDataItems.Count > 0 And filterList.Count > 0 Then
            Dim useDataNode As IModelObject = Nothing
            For Each tvd As ActiveElement In ActiveDataItems
                useDataNode = tvd.DataNode
                Exit For
            Next
            Dim useFilterItem As IModelObject = filterList(0)

            ' The first row and the first match pick an insertion point, and that node's schema
            ' name sets the element level at which rows and matches are compared.
            Dim NSBuild As IModelObject = DataModelUtilities.UtilDataModel.FindInsertionPoint(Me.CurrentDataFile, AppHost.ElvitroApplication.Schema, useFilterItem, useDataNode, True)
            If Not NSBuild Is Nothing Then
                For Each tvd As ActiveElement In ActiveDataItems
                    For Each filternode In filterList
                        ' Each row climbs to its nearest ancestor-or-self of that element type and
                        ' is kept when a match lies under it; for a level named X, a row inside
                        ' X#1 is kept if any match is inside X#1.
                        If DataModelUtilities.UtilDataModel.IsDescendantOf(filternode, DataModelUtilities.UtilDataModelXPathHelper.SelectNode(tvd.DataNode, "ancestor-or-self::" & NSBuild.Schema.Name)) Then
                            returnList.Add(tvd.DataNode)
                        End If
                    Next
                Next
            End If
        End If
        ' Every non-Solid branch ends here, so FilteredItems holds exactly what returnList
        ' collected.
        Me._filteredItems.AddDataNodes(Me, returnList, True)

    End Sub

End Class
End Namespace
