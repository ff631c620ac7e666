' A context menu for picking which schema field a diagram binding displays. ShowForField builds a
' nested menu by walking the schema tree, adding a "Parent item" branch that climbs towards the
' display root. ShowForList builds a flat menu from a list of elements. Both clear the previous
' items, remember the data file and binding, and then show the menu. Clicking a leaf writes the
' element's Lookup into the binding's XPathStorage, sets XPathShow to True and raises a refresh.
' The two shared methods do the same from the field active in the Data Editor, without showing the
' menu.
Namespace Diagram.Menus
Partial Friend Class FieldSelectionMenu
    Inherits System.Windows.Forms.ContextMenuStrip


    Private _dataFile As Framework.DataFileNS.DataFile
    ''' <summary>
    ''' Holds the binding from the last Show call; DropDownMenuItemClicked writes the chosen field
    ''' into it.
    ''' </summary>
    Private _propertyGridEntry As App.Interaction.XPathBinding

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Sub ShowForField(ByVal dataFile As Framework.DataFileNS.DataFile, ByVal propertyGridEntry As App.Interaction.DisplayXPathBinding, ByVal control As System.Windows.Forms.Control, ByVal point As System.Drawing.Point)
        ' Clearing first removes the old items and their click handlers, so a second show does not
        ' add to the first menu.
        CleanupContextMenu()
        ' The walk starts at DisplayRootSchema and climbs until it reaches RootSchema, which is
        ' passed as the display schema.
        BuildMenuFromSchema(dataFile, propertyGridEntry.DisplayRootSchema, propertyGridEntry.RootSchema, Nothing, propertyGridEntry.DisplayText, Items)
        ' Set before Show so that any item the user clicks finds the current data file and
        ' binding.
        _dataFile = dataFile
        _propertyGridEntry = propertyGridEntry
        Show(control, point)
    End Sub

    Public Sub ShowForList(ByVal dataFile As Framework.DataFileNS.DataFile, ByVal propertyGridEntry As App.Interaction.MenuNode, ByVal control As System.Windows.Forms.Control, ByVal point As System.Drawing.Point)
        CleanupContextMenu()
        BuildMenuFromSchemaList(dataFile, propertyGridEntry.Items, propertyGridEntry.DisplayText, Items)
        _dataFile = dataFile
        _propertyGridEntry = propertyGridEntry
        Me.Show(control, point)
    End Sub


#Region "Menu construction"

    Private Sub CleanupOnDispose()
        CleanupContextMenu()
    End Sub

    Private Sub BuildMenuFromSchemaList(ByVal dataFile As Framework.DataFileNS.DataFile, ByVal xmlSchemaList As System.Collections.Generic.List(Of SchemaModel.SchemaElement), ByVal displayFormat As String, ByVal contextMenuItems As System.Windows.Forms.ToolStripItemCollection)
        ' Each element becomes one item labelled with its grandparent section heading and its
        ' field name. For example, displayFormat "Show {0}" with heading "Arm 1" and field "Flow"
        ' gives "Show Arm 1 - Flow".
        For Each xmlSchema In xmlSchemaList
            Dim fieldStyle = DataEditorFields.PresentationRulesProvider.FieldPresentationStyleRules.BuildField(dataFile, xmlSchema)
            Dim sectionStyle = DataEditorFields.PresentationRulesProvider.SectionPresentationStyleRules.BuildOutlineNode(dataFile, xmlSchema.Parent.Parent)


            Dim menuItem As New System.Windows.Forms.ToolStripMenuItem
            menuItem.Text = String.Format(displayFormat, String.Format("{0} - {1}", sectionStyle.Heading, fieldStyle.DisplayName))
            menuItem.Tag = xmlSchema
            contextMenuItems.Add(menuItem)
            AddHandler menuItem.Click, AddressOf DropDownMenuItemClicked
        Next
    End Sub

    Private Sub BuildMenuFromSchema(ByVal dataFile As Framework.DataFileNS.DataFile, ByVal xmlSchema As SchemaModel.SchemaElement, ByVal displaySchema As SchemaModel.SchemaElement, ByVal skipDisplaySchema As SchemaModel.SchemaElement, ByVal displayFormat As String, ByVal contextMenuItems As System.Windows.Forms.ToolStripItemCollection)
        ' While the current node is not the display schema and has a parent, an italic submenu is
        ' built from the parent. The current node is passed as skipDisplaySchema so that it is not
        ' listed again beneath its parent.
        If displaySchema IsNot Nothing AndAlso (Not xmlSchema.Equals(displaySchema)) AndAlso Not xmlSchema.Parent Is Nothing Then
            Dim parentMenuItem As New System.Windows.Forms.ToolStripMenuItem
            parentMenuItem.Text = String.Format(Localisation.Translator.Translate("Parent item [{0}]"), xmlSchema.Parent.DisplayName)
            parentMenuItem.Font = New System.Drawing.Font(parentMenuItem.Font, Drawing.FontStyle.Italic)
            contextMenuItems.Add(parentMenuItem)
            BuildMenuFromSchema(dataFile, xmlSchema.Parent, displaySchema, xmlSchema, displayFormat, parentMenuItem.DropDownItems)
        End If
        ' Children named Flows or TotalFlow are kept even when they carry MinMaxPresent or their
        ' presentation rules hide them.
        Dim minMaxNode As Boolean = False
        For Each childTest In xmlSchema.Children.Values
            If childTest.Name = "Flows" Or childTest.Name = "TotalFlow" Then
                minMaxNode = True
            Else
                minMaxNode = False
            End If
            ' Other children are dropped if they carry MinMaxPresent, or if their only child does;
            ' a Flows child with MinMaxPresent still passes.
            If Not (childTest.MinMaxPresent And Not minMaxNode) Then
                If childTest.Children.Count = 1 Then
                    If childTest.Children.First.Value.MinMaxPresent And Not minMaxNode Then
                        Continue For
                    End If

                End If
                ' skipDisplaySchema is the node the walk came up from; when it is Nothing, no
                ' child matches and all are kept.
                If Not childTest.Equals(skipDisplaySchema) Then
                    If childTest.Children.Count > 0 Then
                        'build a menuList for this
                        Dim sectionStyle = DataEditorFields.PresentationRulesProvider.SectionPresentationStyleRules.BuildOutlineNode(dataFile, childTest)
                        If sectionStyle.VisibleInReport = False And minMaxNode = False Then
                            Continue For
                        End If
                        Dim parentMenuItem As New System.Windows.Forms.ToolStripMenuItem
                        parentMenuItem.Text = sectionStyle.Heading
                        parentMenuItem.Font = New System.Drawing.Font(parentMenuItem.Font, Drawing.FontStyle.Regular)
                        contextMenuItems.Add(parentMenuItem)
                        ' The recursion into a section passes Nothing for both the display and
                        ' skip schemas, so nested sections get no parent branches of their own.
                        BuildMenuFromSchema(dataFile, childTest, Nothing, Nothing, displayFormat, parentMenuItem.DropDownItems)
                    Else
                        'build a single menu option for this

                        Dim fieldStyle = DataEditorFields.PresentationRulesProvider.FieldPresentationStyleRules.BuildField(dataFile, childTest)
                        If fieldStyle.IsVisible = False And minMaxNode = False Then
                            Continue For
                        End If
                        Dim menuItem As New System.Windows.Forms.ToolStripMenuItem
                        menuItem.Text = String.Format(displayFormat, fieldStyle.DisplayName)
                        menuItem.Font = New System.Drawing.Font(menuItem.Font, Drawing.FontStyle.Regular)
                        ' The schema element rides in Tag, so the click handler needs no lookup;
                        ' only leaf items get a Tag and a handler.
                        menuItem.Tag = childTest
                        contextMenuItems.Add(menuItem)
                        AddHandler menuItem.Click, AddressOf DropDownMenuItemClicked
                    End If
                End If
            End If
        Next
    End Sub

    Private Sub DropDownMenuItemClicked(ByVal sender As Object, ByVal e As EventArgs)
        Dim schema As SchemaModel.SchemaElement = DirectCast(DirectCast(sender, System.Windows.Forms.ToolStripItem).Tag, SchemaModel.SchemaElement)

        Dim propGridEntry = _propertyGridEntry
        ' Either slot of the binding may be absent, and each one is written only when present.
        If propGridEntry.XPathStorage IsNot Nothing Then
            propGridEntry.XPathStorage.Value = schema.Lookup
        End If
        If propGridEntry.XPathShow IsNot Nothing Then
            propGridEntry.XPathShow.Value = True
        End If

        ' Passes this menu as the refresh source, whereas the shared methods pass Nothing.
        _dataFile.RaiseRefresh(True, Me)

    End Sub


#End Region

#Region "CleanupContextMenu()"

    Private Sub CleanupContextMenu()
        CleanupContextMenu(Items)
    End Sub

    ''' <summary>
    ''' Recurses into submenus and removes the handler only from leaves, which are the only items
    ''' given one, then clears each collection. The loop variable casts every item, which holds for
    ''' all the items this class adds.
    ''' </summary>
    Private Sub CleanupContextMenu(ByVal contextMenuItems As System.Windows.Forms.ToolStripItemCollection)
        If Not contextMenuItems Is Nothing Then
            For Each tsmi As System.Windows.Forms.ToolStripMenuItem In contextMenuItems
                If tsmi.DropDownItems.Count > 0 Then
                    CleanupContextMenu(tsmi.DropDownItems)
                Else
                    RemoveHandler tsmi.Click, AddressOf DropDownMenuItemClicked
                End If
            Next
            contextMenuItems.Clear()
        End If
    End Sub

#End Region

#Region "ApplyFromToSelection"

    ''' <summary>
    ''' Picks the first list element whose Lookup is a prefix of the active field's Lookup; for
    ''' example, a field at "A/B/C" matches an element at "A/B". List order decides between
    ''' overlapping prefixes.
    ''' </summary>
    Public Shared Sub ApplyFromToSelection(ByVal dataFile As Framework.DataFileNS.DataFile, ByVal propertyGridEntry As App.Interaction.MenuNode)
        Dim dataField As Core.IXmlTextSerializable = dataFile.SelectedItems.ActiveDataField
        ' With no active field, nothing happens and no message is shown.
        If Not dataField Is Nothing Then
            Dim identifierXMLSchema As SchemaModel.SchemaElement = dataField.Schema
            For Each possibleXMLSchema In propertyGridEntry.Items
                If identifierXMLSchema.Lookup.StartsWith(possibleXMLSchema.Lookup) Then
                    If propertyGridEntry.XPathStorage IsNot Nothing Then
                        propertyGridEntry.XPathStorage.Value = possibleXMLSchema.Lookup
                    End If
                    If propertyGridEntry.XPathShow IsNot Nothing Then
                        propertyGridEntry.XPathShow.Value = True
                    End If
                    dataFile.RaiseRefresh(True, Nothing)
                    Exit Sub
                End If
            Next
            ' Reached only when no element matched.
            MsgBox(Localisation.Translator.Translate("This is not a valid From/To grid element. Try clicking on an item like Turning Counts."))
        End If

    End Sub

#End Region

    Public Shared Sub ApplyDisplayTextSelection(ByVal dataFile As Framework.DataFileNS.DataFile, ByVal propertyGridEntry As App.Interaction.DisplayXPathBinding)
        Dim dataField As Core.IXmlTextSerializable = dataFile.SelectedItems.ActiveDataField
        If Not dataField Is Nothing Then
            Dim identifierXMLSchema As SchemaModel.SchemaElement = dataField.Schema

            ' The field must lie under the binding's root schema, tested by Lookup prefix, before
            ' the user is asked to confirm it.
            If identifierXMLSchema.Lookup.StartsWith(propertyGridEntry.RootSchema.Lookup) Then
                If MsgBox(String.Format(Localisation.Translator.Translate("Field currently selected in Data Editor is: '{0}'{1}{1}Use this field as a display text in the diagram?"), identifierXMLSchema.DisplayName, Environment.NewLine), MsgBoxStyle.Question Or MsgBoxStyle.OkCancel, Localisation.Translator.Translate("Select field to display")) = MsgBoxResult.Ok Then
                    propertyGridEntry.XPathStorage.Value = identifierXMLSchema.Lookup
                    propertyGridEntry.XPathShow.Value = True
                    dataFile.RaiseRefresh(False, Nothing)
                End If
            Else
                MsgBox(Localisation.Translator.Translate("This is not a valid item. Try selecting an item on the type specified."))
            End If
        End If

    End Sub


End Class
End Namespace
