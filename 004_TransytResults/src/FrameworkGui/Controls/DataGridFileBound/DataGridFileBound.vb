' A grid control that shows the items of a filtered item set as rows (or, in table mode, as
' columns after a header row), with one column per field of a field layout. Bind supplies the data
' file and item set, and SetDatagridFields supplies the layout, so Bind must run first.
' RefreshGridCore turns the layout and the active items into SchemaColumn and DataNodeRow lists,
' drops what the presentation rules hide, and passes them to the base grid's LoadDataModel. Events
' from the data file and the filtered items start that refresh again. Header context menus edit
' the data model (add a copy, add new, delete) or the layout (add or remove a field), and most
' handlers do nothing while _pasteBlocked is set.
Imports Localisation
Imports Framework.DataFileNS
Imports Core
Imports Utilities
Imports SchemaModel
Imports CellFormatting
Imports GridControls
Imports DataGridLayouts
Imports App.Base
Imports App.Common
Imports DataEditorFields
Imports DataFileRules
Imports ActiveDataNavigation
Imports DataGridFiltering

Namespace FrameworkGui.Controls.DataGridFileBound

Partial Public Class DataGridFileBound
    Inherits FrameworkGui.Controls.DataGrid.DataGrid

#Region "DataMembers"

    ''' <summary>
    ''' Declared WithEvents so that OnFilteredItemsChanged follows whichever item set Bind last
    ''' supplied; setting it to Nothing in ReleaseBindings detaches that handler.
    ''' </summary>
    Private WithEvents _filteredItems As ActiveDataBase

    ''' <summary>
    ''' Holds the item set whose FilteredItems feed the rows. SetDatagridFields also writes the
    ''' layout into it, so it must be bound before a layout is set.
    ''' </summary>
    Private _currentItemSet As FilteredGridItems
    ''' <summary>
    ''' Nothing until SetDatagridFields runs; while it is Nothing, RefreshGridCore loads empty
    ''' column and row lists.
    ''' </summary>
    Private _datagridFields As FieldLayout

    ''' <summary>
    ''' A totals row appears only when this is True and the layout's schema is a results path.
    ''' </summary>
    Private _allowShowTotalRow As Boolean = True
    ''' <summary>
    ''' Recomputed at the end of every RefreshGridCore from the columns actually loaded.
    ''' </summary>
    Private _containsComboField As Boolean

#End Region
#Region "Constr/Destr"

    Public Sub New()
        MyBase.New()
        Me.InitializeComponent()
    End Sub

    ''' <summary>
    ''' Captures FilteredItems at bind time, so the WithEvents subscription is attached to the item
    ''' set's current filtered data.
    ''' </summary>
    Public Sub Bind(ByVal file As DataFile, ByVal itemSet As FilteredGridItems)
        Me.SetDataFile(file)
        _currentItemSet = itemSet
        Me._filteredItems = Me._currentItemSet.FilteredItems
    End Sub

    ''' <summary>
    ''' Clears the add-field submenu first, which also removes its click handlers, and then drops
    ''' every reference. Clearing _dataFile and _filteredItems also detaches the Handles
    ''' subscriptions on them.
    ''' </summary>
    Private Sub ReleaseBindings()
        Me.ResetAddFieldMenu()

        Me._currentItemSet = Nothing
        Me._datagridFields = Nothing
        Me._filteredItems = Nothing
        Me._dataFile = Nothing

    End Sub
#End Region
#Region "Datagrid Configuration"
#Region "Properties"

    Public ReadOnly Property GetColumns() As DataGridViewColumnCollection
        Get
            Return Me._datagridview.Columns
        End Get
    End Property
    Public ReadOnly Property DatagridFields() As FieldLayout
        Get
            Return Me._datagridFields
        End Get
    End Property

    Public ReadOnly Property CurrentItemSet() As FilteredGridItems
        Get
            Return Me._currentItemSet
        End Get
    End Property

    ''' <summary>
    ''' Narrows the layout to the fields that currently have a grid column, matched by XPath and
    ''' kept in layout order. For example, layout A,B,C with B hidden by the visibility rules gives
    ''' a new layout A,C. In table mode the full layout is returned unchanged, and a missing layout
    ''' passes through as Nothing.
    ''' </summary>
    Public ReadOnly Property DatagridFieldsVisible() As FieldLayout
        Get
            If Me.DatagridFields Is Nothing Then
                Return Me.DatagridFields
            Else
                Dim fields As New List(Of DataGridXmlField)()
                If Me.TableMode Then
                    Return Me.DatagridFields
                End If
                For Each field As DataGridXmlField In Me.DatagridFields.Fields
                    For Each column As DataGridViewColumn In Me.GetColumns
                        If CType(column.Tag, SchemaColumn)._xPath = field.XPath Then
                            fields.Add(field)
                        End If
                    Next
                Next
                Dim datagridtmp As New FieldLayout(Me._dataFile, Me.DatagridFields.xschema) With {
                    .Fields = fields
                }
                Return datagridtmp
            End If
        End Get
    End Property

    Public Property AllowShowTotalRow() As Boolean
        Get
            Return Me._allowShowTotalRow
        End Get
        Set(ByVal value As Boolean)
            Me._allowShowTotalRow = value
        End Set
    End Property

    Public ReadOnly Property ContainsComboField() As Boolean
        Get
            Return Me._containsComboField
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Stores the layout both here and on the item set, then rebuilds the grid in full.
    ''' </summary>
    Public Sub SetDatagridFields(ByVal fields As FieldLayout)
        Me._datagridFields = fields
        Me._currentItemSet.DataGridFields = fields
        Me.RefreshGridCore(True)
    End Sub

#End Region
#Region "DATAGRID SETUP"


    ''' <summary>
    ''' Each node is reduced to the removable target from its ancestor chain. The tag is then set to
    ''' a list rather than a single node, which is how CtxDel_Click chooses RemoveNodes.
    ''' </summary>
    Private Sub ShowMultiRowContextMenu(ByVal nodes As List(Of IModelObject), ByVal mouseArgs As MouseEventArgs)
        Dim toolStripItem As ToolStripItem = Me._contextMenuRowHeader.Items.Item("ctx_Del")
        Dim addItem As ToolStripItem = Me._contextMenuRowHeader.Items.Item("ctx_Add")
        Dim addNewItem As ToolStripItem = Me._contextMenuRowHeader.Items.Item("ctx_AddNew")
        Dim removableNodes As New List(Of IModelObject)()
        For Each node As IModelObject In nodes
            ' Each node is replaced by the last entry GetAncestorChain returns, as in the single-row
            ' menu. Nodes with an empty result, or that CanRemove rejects, are left out.
            Dim ancestorChain As List(Of IModelObject) = DataModelUtilities.UtilDataModelDisplay.GetAncestorChain(node, False)
            If ancestorChain.Count > 0 Then
                Dim targetNode As IModelObject = ancestorChain.Item(ancestorChain.Count - 1)
                If RuleRegistry.AddRemoveRules.CanRemove(Me._dataFile, targetNode) Then
                    removableNodes.Add(targetNode)
                End If
            End If
        Next
        ' When no target can be removed, the delete item is disabled and its Tag is cleared, so a
        ' click on it does nothing.
        Dim removeitems As Boolean = (removableNodes.Count > 0)
        If Not removeitems Then
            toolStripItem.Enabled = False
            toolStripItem.Text = Translator.Translate("Unable to delete")
            toolStripItem.Tag = Nothing
        Else
            toolStripItem.Enabled = True
            toolStripItem.Text = Translator.Translate("Delete multiple")
            toolStripItem.Tag = removableNodes
        End If
        ' The add items are hidden only for the multi-row menu. ConfigureRowMenuItems makes them
        ' visible again the next time a single-row menu opens.
        addNewItem.Visible = False
        addItem.Visible = False
        Me._contextMenuRowHeader.Show(CType(Me._datagridview, Windows.Forms.Control), mouseArgs.X, mouseArgs.Y)
    End Sub

    ''' <summary>
    ''' Handles a right-click event in the Row Header by showing the row menu.
    ''' Checks to see whether the rule protects against add-duplication etc
    ''' </summary>
    ''' <param name="node"></param>
    ''' <param name="mouseArgs"></param>
    Private Sub ShowRowContextMenu(ByVal node As IModelObject, ByVal mouseArgs As MouseEventArgs)
        Dim toolStripItem As ToolStripItem = Me._contextMenuRowHeader.Items.Item("ctx_Add")
        Dim addNewItem As ToolStripItem = Me._contextMenuRowHeader.Items.Item("ctx_AddNew")
        Dim deleteItem As ToolStripItem = Me._contextMenuRowHeader.Items.Item("ctx_Del")
        Me.ConfigureRowMenuItems(node, toolStripItem, addNewItem, deleteItem)

        Me._contextMenuRowHeader.Show(CType(Me._datagridview, Windows.Forms.Control), mouseArgs.X, mouseArgs.Y)

    End Sub

    ''' <summary>
    ''' Sets the label, enabled state and Tag of the three row-menu items for one node. The Tag
    ''' carries the node to the click handlers and is Nothing whenever an item is disabled. The
    ''' Visible state of the delete item is never changed here.
    ''' </summary>
    Private Sub ConfigureRowMenuItems(ByVal node As IModelObject, ByVal addItem As ToolStripItem, ByVal addNewItem As ToolStripItem, ByVal deleteItem As ToolStripItem)
        'temporary fix until we get multiselect on row headers working
        Dim list As List(Of IModelObject) = DataModelUtilities.UtilDataModelDisplay.GetAncestorChain(node, False)
        If list.Count > 0 Then
            node = list.Item(list.Count - 1)
        End If


        ' Read after the ancestor substitution, so "Add a new" names the substituted node's
        ' element and not the clicked one.
        Dim schema As SchemaElement = node.Schema
        Dim text As String = DataModelUtilities.UtilDataModelDisplay.GetSectionPresentationStyle(Me._dataFile, node, True)
        ' Both add items depend on CanAdd; only delete uses CanRemove.
        Dim copies_ok As Boolean = RuleRegistry.AddRemoveRules.CanAdd(Me._dataFile, node)
        Dim flag As Boolean = RuleRegistry.AddRemoveRules.CanRemove(Me._dataFile, node)
        'Add a copy menu item

        If copies_ok Then
            addItem.Enabled = True
            addItem.Visible = True
            addItem.Text = String.Format(Translator.Translate("Add a copy of {0}"), text)
            addItem.Tag = node
        Else
            addItem.Enabled = False
            addItem.Visible = True
            addItem.Text = Translator.Translate("Unable to add copy")
            addItem.Tag = Nothing
        End If

        'Add a new item menu item
        If copies_ok Then
            addNewItem.Enabled = True
            addNewItem.Visible = True
            addNewItem.Text = String.Format(Translator.Translate("Add a new {0}"), schema.DisplayName)
            addNewItem.Tag = node
        Else
            addNewItem.Enabled = False
            addNewItem.Visible = True
            addNewItem.Text = Translator.Translate("Unable to add new")
            addNewItem.Tag = Nothing
        End If

        'Delete menu item
        If flag Then
            deleteItem.Enabled = True
            deleteItem.Text = String.Format(Translator.Translate("Delete {0}"), text)
            deleteItem.Tag = node
        Else
            deleteItem.Enabled = False
            deleteItem.Text = Translator.Translate("Unable to delete")
            deleteItem.Tag = Nothing
        End If
    End Sub
    ''' <summary>
    ''' The tagged node is first resolved through ResolveNodeFromParent, and that result is what
    ''' AddNode copies.
    ''' </summary>
    Private Sub CtxAdd_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ctxAdd.Click
        Dim node As IModelObject = CType(CType(sender, ToolStripItem).Tag, IModelObject)
        Dim copy_from As IModelObject = DataModelUtilities.UtilDataModelGenericModification.ResolveNodeFromParent(node)
        DataModelUtilities.UtilDataModelGenericModification.AddNode(Me._dataFile, copy_from, False, True, True, True, Nothing)
    End Sub
    ''' <summary>
    ''' Creates a new node of the tagged node's schema under the tagged node's own parent, making it
    ''' a sibling of the node.
    ''' </summary>
    Private Sub CtxAddNew_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ctxAddNew.Click
        Dim node As IModelObject = CType(CType(sender, ToolStripItem).Tag, IModelObject)
        Dim schema As SchemaElement = node.Schema
        DataModelUtilities.UtilDataModelGenericModification.CreateAndAddNode(Me._dataFile, node.Parent, schema, False, True)
    End Sub

    ''' <summary>
    ''' The Tag is either a single node from the single-row menu or a list from the multi-row menu.
    ''' A Tag of Nothing from a disabled item matches neither case, so nothing is removed.
    ''' </summary>
    Private Sub CtxDel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ctxDel.Click
        Dim toolStripItem As ToolStripItem = DirectCast(sender, ToolStripItem)
        Dim node As IModelObject = TryCast(toolStripItem.Tag, IModelObject)
        If node IsNot Nothing Then
            DataModelUtilities.UtilDataModelGenericModification.RemoveNode(Me._dataFile, node, False)
        Else
            Dim list As List(Of IModelObject) = TryCast(toolStripItem.Tag, List(Of IModelObject))
            If list IsNot Nothing Then
                DataModelUtilities.UtilDataModelGenericModification.RemoveNodes(Me._dataFile, list, False)
            End If
        End If
    End Sub

#End Region
#Region "Column Management"


    ''' <summary>
    ''' The remove-field item is shown only for a column tagged with a SchemaColumn that has a
    ''' non-empty XPath. Its Tag then holds that XPath for CtxDelField_Click. The add submenu is
    ''' rebuilt from scratch on every opening, which requires a layout to have been set.
    ''' </summary>
    Private Sub ShowColumnContextMenu( _
                           ByVal column As DataGridViewColumn, _
                           ByVal mouseArgs As MouseEventArgs)

        Dim toolStripItem As ToolStripItem = Me._contextMenuColumnHeader.Items.Item("ctx_DelField")
        Dim addFieldItem As ToolStripMenuItem = CType(Me._contextMenuColumnHeader.Items.Item("ctx_AddField"), ToolStripMenuItem)

        If Not column.Tag Is Nothing Then
            Dim dataGridField As SchemaColumn = DirectCast(column.Tag, SchemaColumn)
            If dataGridField._xPath <> "" Then

                Dim text As String = column.Name
                toolStripItem.Tag = dataGridField._xPath
                toolStripItem.Text = String.Format(Translator.Translate("Remove '{0}'"), dataGridField._title)
                toolStripItem.Visible = True
            Else
                toolStripItem.Visible = False
            End If
        Else
            toolStripItem.Visible = False
        End If

        Me.ResetAddFieldMenu()
        Dim schema As SchemaElement = DatagridFields.xschema
        Me.BuildAddFieldMenu(schema, True, Nothing, addFieldItem)
        'Define the "add new" column menu
        addFieldItem.Visible = UtilityRegistry.UtilDataGrid.CanAddColumns(Me._dataFile)
        Me._contextMenuColumnHeader.Show(CType(Me._datagridview, Windows.Forms.Control), mouseArgs.X, mouseArgs.Y)

    End Sub

    ''' <summary>
    ''' Builds the add-field submenu recursively. When includeParent is True and a parent exists, a
    ''' "[Parent item]" entry is built from the parent schema, with the current schema excluded so
    ''' that it does not list itself. Because that call again passes True, the entries nest up
    ''' through every ancestor. Child elements that have children become section submenus without a
    ''' parent entry. Leaf elements become clickable items tagged with their SchemaElement.
    ''' </summary>
    Private Sub BuildAddFieldMenu(ByVal schema As SchemaElement, ByVal includeParent As Boolean, ByVal excludedChild As SchemaElement, ByVal parentMenu As ToolStripMenuItem)
        'Should I show the parent tag in here?
        If includeParent And Not schema.Parent Is Nothing Then
            'Yes show it as an extra option
            Dim parentMenuItem As ToolStripMenuItem = New ToolStripMenuItem()
            parentMenuItem.Text = Translator.Translate("[Parent item]")
            parentMenu.DropDownItems.Add(parentMenuItem)
            Me.BuildAddFieldMenu(schema.Parent, True, schema, parentMenuItem)
        End If
        For Each child As SchemaElement In schema.Children.Values
            ' Children flagged MinMaxPresent and the excluded child are never offered.
            If (Not child.MinMaxPresent AndAlso (Not child.Equals(excludedChild))) Then
                If child.Children.Count > 0 Then
                    Dim rule_object As ReportSection = PresentationRulesProvider.SectionPresentationStyleRules.BuildOutlineNode(Me._dataFile, child)
                    ' A section gets a submenu only when its report presentation is visible.
                    If rule_object.VisibleInReport Then
                        Dim sectionMenuItem As ToolStripMenuItem = New ToolStripMenuItem()
                        sectionMenuItem.Text = rule_object.Heading
                        parentMenu.DropDownItems.Add(sectionMenuItem)
                        Me.BuildAddFieldMenu(child, False, Nothing, sectionMenuItem)
                    End If
                Else
                    Dim rule_object As FieldDisplayState = PresentationRulesProvider.FieldPresentationStyleRules.BuildField(Me._dataFile, child)
                    ' A leaf field is offered only when its field presentation is visible. The
                    ' handler attached here is removed again by ClearAddFieldMenu.
                    If rule_object.IsVisible Then
                        Dim fieldMenuItem As ToolStripMenuItem = New ToolStripMenuItem()
                        fieldMenuItem.Text = String.Format(Translator.Translate("Add '{0}'"), rule_object.DisplayName)
                        fieldMenuItem.Tag = child
                        parentMenu.DropDownItems.Add(fieldMenuItem)
                        AddHandler fieldMenuItem.Click, AddressOf Me.AddFieldMenuItem_Click
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Runs before each rebuild of the add menu and on release, so old entries and their handlers
    ''' do not build up.
    ''' </summary>
    Private Sub ResetAddFieldMenu()
        Dim toolStripMenuItem As ToolStripMenuItem = CType(Me._contextMenuColumnHeader.Items.Item("ctx_AddField"), ToolStripMenuItem)
        toolStripMenuItem.Text = Translator.Translate("Add")
        Me.ClearAddFieldMenu(toolStripMenuItem)
    End Sub

    ''' <summary>
    ''' Walks the submenu tree: entries that have sub-items are cleared recursively, and leaf
    ''' entries have their click handler removed. The cast to ToolStripMenuItem holds because
    ''' BuildAddFieldMenu adds only that type.
    ''' </summary>
    Private Sub ClearAddFieldMenu(ByVal parentMenu As ToolStripMenuItem)
        'List of possible methods to add.
        'Remove all of the toolstripmenuitems
        ' HasDropDownItems makes no drop-down where there is none (reading DropDownItems does): one
        ' made while the main window is being disposed (File > Exit) fails under Mono.
        If Not parentMenu Is Nothing AndAlso parentMenu.HasDropDownItems Then
            For Each toolStripMenuItem As ToolStripMenuItem In parentMenu.DropDownItems
                If toolStripMenuItem.HasDropDownItems Then
                    Me.ClearAddFieldMenu(toolStripMenuItem)
                Else
                    RemoveHandler toolStripMenuItem.Click, AddressOf AddFieldMenuItem_Click
                End If
            Next
            ' The collection is cleared after the loop, not while it is being enumerated, so the
            ' For Each is not invalidated.
            parentMenu.DropDownItems.Clear()
        End If
    End Sub

    Private Sub CtxDelField_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ctxDelField.Click

        ' The Tag holds the XPath that ShowColumnContextMenu stored for the clicked column.
        Dim field As String = CStr(CType(sender, ToolStripItem).Tag)
        Me._datagridFields.RemoveField(field)
        Me.RefreshGrid()

    End Sub

    ''' <summary>
    ''' Any failure in AddSchemaElement is shown in a message box, and the grid is refreshed whether
    ''' or not the add succeeded.
    ''' </summary>
    Private Sub AddFieldMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs)

        Dim schema As SchemaElement = DirectCast(CType(sender, ToolStripItem).Tag, SchemaElement)
        Try
            Me._datagridFields.AddSchemaElement(schema)
        Catch ex As Exception
            Dim exc As Exception = ex
            MsgBox(exc.Message, MsgBoxStyle.Critical, Translator.Translate("Error Adding Field"))
        End Try
        Me.RefreshGrid()

    End Sub

#End Region
#Region "Refresh"

    ''' <summary>
    ''' Ignored while a paste is in progress. The current column order is written back into the
    ''' layout before columns are rebuilt, so user column moves survive the refresh. Detached items
    ''' are removed before rows are built from them.
    ''' </summary>
    Private Sub OnRefreshFileData(ByVal removeDetached As Boolean, ByVal source As Object) Handles _dataFile.RefreshFileData
        If Not Me._pasteBlocked Then
            Me.OrderFieldsByColumns()
            Me._currentItemSet.RemoveDetachedItems(removeDetached)
            Me.RefreshGridCore(True)
        End If
    End Sub

    Public Sub RefreshGrid()
        Me.RefreshGridCore(True)
    End Sub

    ''' <summary>
    ''' Rows are the active items whose schema Lookup equals the layout schema's Lookup. Each
    ''' field's schema node is found at Lookup &amp; "/" &amp; XPath; for example, Lookup "a/b" with
    ''' XPath "c" looks up "a/b/c". Unless ForceShow is set, hidden rows are removed first. Then any
    ''' column whose value is hidden in every remaining row is removed, so with zero remaining rows
    ''' every column is dropped.
    ''' </summary>
    Private Sub RefreshGridCore(ByVal fullRefresh As Boolean)

        Dim schemaColumns As New List(Of SchemaColumn)
        Dim dataRows As New List(Of DataNodeRow)
        Dim showTotals As Boolean = False

        If Not _datagridFields Is Nothing Then
            For Each activeItem As ActiveElement In Me._currentItemSet.FilteredItems.ActiveDataItems
                If activeItem.DataNode.Schema.Lookup = Me._datagridFields.xschema.Lookup Then
                    dataRows.Add(New DataNodeRow(activeItem.DataNode))
                End If
            Next
            For Each field As DataGridXmlField In Me._datagridFields.Fields
                Dim text As String = Me._datagridFields.xschema.Lookup & "/" & field.XPath
                Dim schema As SchemaElement = AppHost.ElvitroApplication.Schema.FindSchemaNode(text)
                schemaColumns.Add(New SchemaColumn(
                                  _dataFile,
                                  schema,
                                  field.XPath,
                                  field.Title
                                 ))
            Next
            showTotals = UtilityRegistry.UtilGrid.IsResultsXPath(_datagridFields.xschema.Lookup)
            If Not Me._datagridFields.ForceShow Then
                ' Iterates over a copy so that removing from dataRows does not break the
                ' enumeration.
                For Each item As DataNodeRow In New List(Of DataNodeRow)(dataRows)
                    Dim rule_object As ReportSection = PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(Me._dataFile, item._dataNode)
                    If Not rule_object.VisibleInReport Then
                        dataRows.Remove(item)
                    End If
                Next
                ' Also iterates a copy. A column survives if at least one remaining row shows its
                ' value.
                For Each column As SchemaColumn In New List(Of SchemaColumn)(schemaColumns)
                    Dim flag As Boolean = False
                    For Each row As DataNodeRow In dataRows
                        Dim child As IXmlTextSerializable = DataModelUtilities.UtilDataModelXPathHelper.SelectValue(row._dataNode, column._xPath)
                        Dim rule_object As FieldDisplayState = PresentationRulesProvider.FieldPresentationStyleRules.BuildFieldFromItem(Me._dataFile, child)
                        If rule_object.IsVisible Then
                            flag = True
                        End If
                    Next
                    If Not flag Then
                        schemaColumns.Remove(column)
                    End If
                Next
            End If
        End If


        ' The base grid receives the same marker style in both branches except for the first
        ' argument, which selects ShowTotals only when both conditions hold.
        If showTotals And Me.AllowShowTotalRow Then
            MyBase.LoadDataModel(schemaColumns, dataRows, MarkerStyle.ShowTotals, MarkerStyle.HideTotals)
        Else
            MyBase.LoadDataModel(schemaColumns, dataRows, MarkerStyle.HideTotals, MarkerStyle.HideTotals)
        End If

        Me._containsComboField = False
        For Each column As SchemaColumn In schemaColumns
            ' The flag is set when any loaded column's schema has the Combo internal type.
            If column._schema.GetInternalType = ReportKind.Combo Then
                Me._containsComboField = True
            End If
        Next

    End Sub

    ''' <summary>
    ''' Runs whenever the filtered item set changes, including filter and selection-filter changes.
    ''' </summary>
    Private Sub OnFilteredItemsChanged(ByVal sender As Object) Handles _filteredItems.ActiveDataItemsChanged
        'If the filter has changed, force a refresh of the grid. 
        'This is essential for user selection filters to work.
        Me._pendingRefresh = True 'FORCE REFRESH, eg when cell color changed
        Me.RefreshGridCore(False)
    End Sub

#End Region

#Region "Event Handlers"

    ''' <summary>
    ''' Shares the MouseUp event with OnGridRowHeaderMouseUp, and each handler acts only on its own
    ''' hit type. Only right clicks count, and nothing happens while a paste is in progress.
    ''' </summary>
    Private Sub OnGridColumnHeaderMouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles _datagridview.MouseUp
        If Me._pasteBlocked Then Exit Sub
        If e.Button = MouseButtons.Right Then
            Dim hti As DataGridView.HitTestInfo = DirectCast(sender, DataGridView).HitTest(e.X, e.Y)
            If hti.Type = DataGridViewHitTestType.ColumnHeader Then
                Dim index As Integer = hti.ColumnIndex
                Dim column As DataGridViewColumn = Me._datagridview.Columns(index)
                Me.ShowColumnContextMenu(column, e)
            End If
            If hti.Type = DataGridViewHitTestType.TopLeftHeader Then
                'Display a right-click menu for the top left corner
                Me.ShowTopLeftContextMenu(e)
            End If
        End If
    End Sub
    Private Sub ShowTopLeftContextMenu(ByVal mouseArgs As MouseEventArgs)
        Me._contextMenuTopLeftHeader.Show(CType(Me._datagridview, Windows.Forms.Control), mouseArgs.X, mouseArgs.Y)
    End Sub

    ''' <summary>
    ''' In table mode items run across the columns after a header row. A right click on row 0 at
    ''' column c, where c runs from 1 to the item count, opens the menu for ActiveDataItems(c - 1);
    ''' column 0 and clicks outside that range are ignored.
    ''' </summary>
    Private Sub OnGridRowHeaderMouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles _datagridview.MouseUp
        If Me._pasteBlocked Then Exit Sub
        If e.Button = MouseButtons.Right Then 'The datagridview in this case is called sender
            Dim hti As DataGridView.HitTestInfo = DirectCast(sender, DataGridView).HitTest(e.X, e.Y)
            If Me.TableMode Then

                ' For example, a right click on row 0, column 3 maps to ActiveDataItems(2).
                If hti.RowIndex = 0 And hti.ColumnIndex > 0 And hti.ColumnIndex <= Me._currentItemSet.FilteredItems.ActiveDataItems.Count Then
                    Dim clickedNode As IModelObject = Me._currentItemSet.FilteredItems.ActiveDataItems(hti.ColumnIndex - 1).DataNode
                    Me.ShowRowContextMenu(clickedNode, e)
                End If
            Else
                ' The clicked item is read from the row's own DataNodeRow tag, so grid rows need
                ' not follow the order of ActiveDataItems.
                If hti.Type = DataGridViewHitTestType.RowHeader Then
                    'Get the originating item
                    Dim clickedRow As DataNodeRow = TryCast(DirectCast(sender, DataGridView).Rows(hti.RowIndex).Tag, DataNodeRow)
                    If clickedRow Is Nothing OrElse clickedRow._dataNode Is Nothing Then Exit Sub
                    Dim clickedNode As IModelObject = clickedRow._dataNode
                    'Is this part of a multiple section?
                    Dim list As New List(Of IModelObject)
                    For Each row As DataGridViewRow In DirectCast(sender, DataGridView).SelectedRows
                        list.Add(DirectCast(row.Tag, DataNodeRow)._dataNode)
                    Next
                    ' The multi-row menu is used only when more than one row is selected and the
                    ' clicked row is one of them. Otherwise only the clicked row is offered, even
                    ' if other rows are selected.
                    If list.Count > 1 AndAlso list.Contains(clickedNode) Then
                        'Show a different context menu
                        Me.ShowMultiRowContextMenu(list, e)
                    Else
                        Me.ShowRowContextMenu(clickedNode, e)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Skipped during paste, suppressed selection or grid updates. In table mode, each selected
    ''' header cell (row 0, column above 0) that maps to an item pushes that item's node to the data
    ''' file's selected items, but only when program updates are allowed.
    ''' </summary>
    Protected Sub OnSelectionChanged2(sender As Object, e As EventArgs) Handles _datagridview.SelectionChanged
        If Me._pasteBlocked OrElse Me._suppressSelection OrElse Me._updatingGrid Then Exit Sub
        MyBase.OnSelectionChanged(sender, e)

        If Me.TableMode Then
            For Each dataGridViewCell As DataGridViewCell In Me._datagridview.SelectedCells
                If dataGridViewCell.RowIndex = 0 And dataGridViewCell.ColumnIndex > 0 AndAlso Me._currentItemSet.ActiveDataItems.Count > dataGridViewCell.ColumnIndex - 1 Then
                    Dim node As IModelObject = Me._currentItemSet.FilteredItems.ActiveDataItems(dataGridViewCell.ColumnIndex - 1).DataNode
                    If Me.AllowProgramUpdates Then
                        Me._dataFile.SelectedItems.SetActiveDataNode(Me, node)
                    End If
                End If
            Next
        End If
    End Sub

#End Region
#Region "Alter Sort Order"

    ''' <summary>
    ''' In non-table mode, reorders layout fields to match the columns' DisplayIndex. A field with
    ''' no column is reinserted just after the field that precedes it in the layout. For example,
    ''' fields A,B,C,D with columns C=0, D=1, A=2 and B hidden sort to C,D,A. B then goes after A,
    ''' giving C,D,A,B. A leading field with no column goes to the front, because index starts at
    ''' -1.
    ''' </summary>
    Public Sub OrderFieldsByColumns()
        If Not Me.DatagridFields Is Nothing Then
            If Not Me.TableMode Then
                Dim orderList As IList(Of GridItemOrder) = New List(Of GridItemOrder)
                For Each field As DataGridXmlField In Me.DatagridFields.Fields
                    For Each column As DataGridViewColumn In Me.GetColumns
                        If CType(column.Tag, SchemaColumn)._xPath = field.XPath Then
                            orderList.Add(New GridItemOrder(field, column.DisplayIndex))
                        End If
                    Next
                Next

                ' Name holds the DataGridXmlField itself, so this is the list of fields sorted by
                ' column position. LINQ ordering is stable, so equal indexes keep layout order.
                Dim orderedFields As List(Of DataGridXmlField) = (From k In orderList Order By k.Index Select k.Name).ToList()
                Dim index As Integer = -1
                For Each field As DataGridXmlField In Me.DatagridFields.Fields
                    Dim found As Boolean = False
                    For i As Integer = 0 To orderedFields.Count - 1
                        If orderedFields(i).XPath.Equals(field.XPath) Then
                            found = True
                            index = i
                            Exit For
                        End If
                    Next
                    If Not found Then
                        index += 1
                        orderedFields.Insert(index, field)
                    End If
                Next

                ' In debug mode, a change in the field count after reordering is raised as an
                ' exception rather than silently saving a shorter or longer layout.
                If AppState.DebugMode Then
                    If Me.DatagridFields.Fields.Count <> orderedFields.Count Then
                        Throw New System.Exception("SOME FIELDS HAVE GONE MISSING")
                    End If
                End If
                Me.DatagridFields.Fields = orderedFields

            End If
        End If
    End Sub

#End Region
#Region "Copy Paste Code To Select"
    ''' <summary>
    ''' Multi-cell editing needs more than one selected cell, all in the current cell's row in table
    ''' mode or in its column otherwise. Any selected cell whose ValidatedCellFormatter marks it as
    ''' not editable, as a result, or with a schema UniqueId flag blocks the edit. Cells without
    ''' that formatter do not block it.
    ''' </summary>
    Protected Overrides Function CanEditAll() As Boolean
        If Me._pasteBlocked Then
            Return False
        ElseIf Me._datagridview.SelectedCells.Count <= 1 Then
            Return False
        End If
        For Each dataGridViewCell As DataGridViewCell In Me._datagridview.SelectedCells
            If Not (Me.TableMode AndAlso dataGridViewCell.RowIndex = Me._datagridview.CurrentCell.RowIndex OrElse Me.TableMode = False AndAlso dataGridViewCell.ColumnIndex = Me._datagridview.CurrentCell.ColumnIndex) Then
                Return False
            ElseIf TypeOf dataGridViewCell.Tag Is ValidatedCellFormatter Then
                Dim formatter As ValidatedCellFormatter = DirectCast(dataGridViewCell.Tag, ValidatedCellFormatter)
                If Not formatter.validator.State.IsEditable Or formatter.validator.State.IsResult Or formatter.validator.DataItem.Schema.UniqueId Then
                    Return False
                End If
            End If
        Next
        Return True
    End Function

#End Region

End Class
End Namespace
