' Lets the user pick which report sections and report styles are included, and save, load, rename,
' delete or set as default named configurations of those choices. The sections tree and the styles
' list are built by reflection over the data file's reporting options, and each BoolDataItem
' becomes a checkable node or item whose check is written straight back to that item. A
' configuration is stored as a run of Field/Name/Value fragments keyed by node and item names.
' Loading a configuration reads one boolean per name back through the shared layout manager, whose
' LayoutsChanged event rebuilds both the grid and the combo. The _isLoading flag blocks
' dirty-marking and check cascading while the form fills or applies a layout, and the tree's
' expanded state is kept between openings in a shared dictionary.
Imports System.ComponentModel
Imports System.Xml
Imports System.Text
Imports System.Windows.Forms.VisualStyles
Imports Localisation.Translator
Imports Utilities.DataModelUtilities
Imports App.Startup
Imports App.Managers
Imports App.Utilities
Imports Annotations
Imports DataTypes
Imports Core
Imports TRANSYTDataModel.TRANSYTData.MetaEnumerationTrafficModel

Namespace TRANSYT_GUI.Forms
Friend Class frmReportConfigurator

    ''' <summary>
    ''' Either wraps a BoolDataItem, so its check mirrors that item's Value, or is a plain grouping
    ''' node with only a display name and name. Name is the schema name, which is the key used when
    ''' configurations are written and read.
    ''' </summary>
    Private Class ReportTreeNode
        Inherits TreeNode

        Public ReadOnly Property datafileobject As BoolDataItem

        Public Sub New(ByVal datafileobject As BoolDataItem)
            Me.Name = datafileobject.Schema.Name
            Me.Text = datafileobject.Schema.DisplayName
            _datafileobject = datafileobject
            Me.Checked = datafileobject.Value
        End Sub

        ''' <summary>
        ''' Grouping constructor: datafileobject stays Nothing, so SetNodeChecked has no data item
        ''' to write for these nodes.
        ''' </summary>
        Public Sub New(ByVal displayname As String, ByVal name As String)
            MyBase.New(displayname)
            Me.Name = name
        End Sub

        ''' <summary>
        ''' Uses no state of the node it is called on; the caller passes the target collection,
        ''' usually that node's own Nodes.
        ''' </summary>
        Public Function AddChildNode(ByVal treeNodeCollection As TreeNodeCollection, ByVal displayname As String, ByVal name As String) As ReportTreeNode
            Dim newChildNode As New ReportTreeNode(displayname, name)
            treeNodeCollection.Add(newChildNode)
            Return newChildNode
        End Function

        Public Function AddDataNode(ByVal treeNodeCollection As TreeNodeCollection, ByVal datafileobject As BoolDataItem) As ReportTreeNode
            Dim newChildNode As New ReportTreeNode(datafileobject)
            Dim indx As Integer = treeNodeCollection.Add(newChildNode)

            Return newChildNode
        End Function
    End Class

    ''' <summary>
    ''' One report style flag in the styles list. Name is the schema name, the key used by
    ''' GetStyleFields and ApplyLayoutToStyles.
    ''' </summary>
    Private Class ReportStyleItem
        Inherits System.Windows.Forms.ListViewItem
        Public ReadOnly Property DatafileObject As BoolDataItem

        Public Sub New(ByVal datafileobjectIn As BoolDataItem)
            MyBase.New(datafileobjectIn.Schema.DisplayName)
            Me.Name = datafileobjectIn.Schema.Name
            _datafileobject = datafileobjectIn
            Me.Checked = datafileobjectIn.Value
        End Sub
    End Class

    ''' <summary>
    ''' One row of the layouts grid. LayoutName is hidden from the grid, so the visible columns are
    ''' the display name and IsDefault.
    ''' </summary>
    Private Class LayoutEntry

        <Browsable(False)>
        Public Property LayoutName As String

        ''' <summary>
        ''' Adds a translated "[Default]" marker, so a default layout named "Peak" shows as "Peak
        ''' [Default]". The setter discards assignments, so the text always comes from LayoutName
        ''' and IsDefault.
        ''' </summary>
        <LocalisedDisplayName("My saved configurations")>
        Public Property LayoutNameDisplay As String
            Get
                If IsDefault Then
                    Return String.Format(Translate("{0} [Default]"), LayoutName)
                Else
                    Return LayoutName
                End If
            End Get
            Set(value As String)

            End Set
        End Property

        <LocalisedDisplayName("Is Default")>
        Public Property IsDefault As Boolean
    End Class

    ''' <summary>
    ''' Returned by UpdateNodeStates. These values do not match the state image indices (image 1 is
    ''' checked, image 2 is mixed), so every use maps them to images explicitly.
    ''' </summary>
    Private Enum NodeCheckState As Integer
        Unchecked = 0
        PartiallyChecked = 1
        Checked = 2
    End Enum

    ''' <summary>
    ''' Rebuilds the grid from the manager's current list, one entry per layout with its default
    ''' flag, each time it runs. Binding raises DataBindingComplete, which tints the external
    ''' layouts.
    ''' </summary>
    Private Sub LoadLayoutsGrid()
        Dim tempScenario = New SortableBindingList(Of LayoutEntry)
        For Each layoutName In AppState.ReportConfiguratorLayoutManager.AllLayouts
            Dim scenObj As New LayoutEntry
            tempScenario.Add(scenObj)

            scenObj.LayoutName = layoutName
            scenObj.IsDefault = AppState.ReportConfiguratorLayoutManager.IsLayoutDefault(layoutName)
        Next

        Me.gdView.RowHeadersVisible = False

        Me.gdView.AllowUserToAddRows = False
        Me.gdView.AllowUserToOrderColumns = False
        Me.gdView.AllowUserToDeleteRows = False
        Me.gdView.AllowUserToResizeRows = False

        Me.gdView.ReadOnly = True

        Me.gdView.DefaultCellStyle.Font = _gridCellFont
        Me.gdView.ColumnHeadersDefaultCellStyle.Font = _gridHeaderFont

        Me.gdView.DataSource = tempScenario
        Me.gdView.RowTemplate.Height = 18

        ' Link enablement depends on the selection that exists after rebinding, so it is refreshed
        ' last.
        UpdateLayoutLinks()

    End Sub

    Private Sub gdView_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles gdView.CellClick
        ' A row index of -1 means the column header was clicked, which has no layout behind it.
        If e.RowIndex = -1 Then Exit Sub

        Dim scenarioName As String = DirectCast(Me.gdView.Rows(e.RowIndex).DataBoundItem, LayoutEntry).LayoutName
        _isLoading = True
        _isLoading = False
        Me.gdView.Rows(e.RowIndex).Selected = True
        UpdateLayoutLinks()
    End Sub

    ''' <summary>
    ''' One of two LayoutsChanged handlers; OnLayoutsChangedRefreshCombo rebuilds the combo from the
    ''' same event.
    ''' </summary>
    Private Sub OnLayoutsChangedRefreshGrid() Handles _reportConfiguratorLayoutManager.LayoutsChanged
        LoadLayoutsGrid()
    End Sub

    ''' <summary>
    ''' Overwrites the selected configuration with the current tree and style checks. Default
    ''' configurations are refused, and the user must confirm. The row index is taken first so the
    ''' same grid position can be selected again after the update.
    ''' </summary>
    Private Sub llblSaveLayout_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles llblSaveLayout.Click
        If Me.gdView.SelectedRows.Count > 0 Then
            Dim rowIndex = Me.gdView.SelectedRows(0).Index
            Dim settings = DirectCast(Me.gdView.SelectedRows(0).DataBoundItem, LayoutEntry)
            
            If settings.IsDefault Then
                MessageBox.Show(
                    Translate("Default configuration cannot be overwritten."),
                    Translate("Report Layout"), MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            Dim result = MsgBox(String.Format(Translate("Configuration '{0}' will be overwritten with current settings."), settings.LayoutName),
                MsgBoxStyle.OkCancel, Translate("Report Layout"))
            If result = MsgBoxResult.Cancel Then Exit Sub
            _reportConfiguratorLayoutManager.UpdateLayout(GetCurrentSettingsXml(), settings.LayoutName)
            Me.gdView.Rows(rowIndex).Selected = True
        End If
    End Sub

    ''' <summary>
    ''' An empty name after SanitiseId, including a cancelled InputBox, which returns an empty
    ''' string, saves nothing. Selecting the new name in the combo runs
    ''' drpReportLayouts_SelectedIndexChanged, which applies that layout and shows it as the last
    ''' layout.
    ''' </summary>
    Private Sub btnSaveAs_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSaveAs.Click
        Dim newLayoutName As String = InputBox(
            Translate("Enter a new configuration name to use for the current settings:"),
            Translate("Report Layout"))
        newLayoutName = UtilDataModelId.SanitiseId(newLayoutName, False)
        If newLayoutName.Length = 0 Then Exit Sub
        _reportConfiguratorLayoutManager.AddLayout(GetCurrentSettingsXml(), newLayoutName)
        Me.drpReportLayouts.SelectedItem = newLayoutName
    End Sub

    ''' <summary>
    ''' Offers the current name as the default answer. The new name is sanitised like in Save As,
    ''' and any exception from the manager, such as one raised by RenameLayout, is shown to the user
    ''' instead of being passed on.
    ''' </summary>
    Private Sub llblRename_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles llblRename.Click
        If Me.gdView.SelectedRows.Count > 0 Then
            Dim selectedRowName As String = DirectCast(Me.gdView.SelectedRows(0).DataBoundItem, LayoutEntry).LayoutName

            Dim newLayoutName As String = InputBox(
                String.Format(Translate("Enter a new name for configuration '{0}'"), selectedRowName),
                Translate("Report Layout"), selectedRowName)
            newLayoutName = UtilDataModelId.SanitiseId(newLayoutName, False)
            If newLayoutName.Length = 0 Then Exit Sub
            Try
                _reportConfiguratorLayoutManager.RenameLayout(selectedRowName, newLayoutName)
            Catch df As Exception
                MsgBox(df.Message)
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Default configurations cannot be deleted, and any other deletion needs confirmation. Errors
    ''' raised by the manager are shown as a message.
    ''' </summary>
    Private Sub llblDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles llblDelete.Click
        If Me.gdView.SelectedRows.Count > 0 Then
            Dim settings = DirectCast(Me.gdView.SelectedRows(0).DataBoundItem, LayoutEntry)
            Try
                If settings.IsDefault Then
                    MessageBox.Show(Translate("Default configuration cannot be deleted."), 
                                    Translate("Report Layout"), MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
                Dim result = MessageBox.Show(
                    String.Format(Translate("Are you sure you would like to delete configuration '{0}'?"), settings.LayoutName),
                    Translate("Report Layout"), MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
                If result = DialogResult.Cancel Then Exit Sub
                _reportConfiguratorLayoutManager.RemoveLayout(settings.LayoutName)
            Catch df As Exception
                MsgBox(df.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Rename, delete and overwrite are only enabled for a selected layout that the manager does
    ''' not report as external. Set-default needs only a selection. With nothing selected, all four
    ''' links are disabled.
    ''' </summary>
    Private Sub UpdateLayoutLinks()
        Dim deleteLinkEnabled As Boolean
        If Me.gdView.SelectedRows.Count > 0 Then
            Dim layoutNameIn As String = DirectCast(Me.gdView.Rows(Me.gdView.SelectedRows(0).Index).DataBoundItem, LayoutEntry).LayoutName
            deleteLinkEnabled = Not _reportConfiguratorLayoutManager.IsExternalLayout(layoutNameIn)
        End If

        llblRename.Enabled = deleteLinkEnabled
        llblDelete.Enabled = deleteLinkEnabled
        llblSaveLayout.Enabled = deleteLinkEnabled
        llSetDefault.Enabled = Me.gdView.SelectedRows.Count > 0

    End Sub

    ''' <summary>
    ''' Tints the rows of external layouts light blue. The row index is the entry's position in the
    ''' bound list.
    ''' </summary>
    Private Sub HighlightExternalLayouts()
        Dim scenarios = DirectCast(Me.gdView.DataSource, SortableBindingList(Of LayoutEntry))

        For Each layout As LayoutEntry In scenarios
            If _reportConfiguratorLayoutManager.IsExternalLayout(layout.LayoutName) Then
                Me.gdView.Rows(scenarios.IndexOf(layout)).DefaultCellStyle.BackColor = Color.FromArgb(255, 220, 240, 255)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reads the entry through the bound list at the selected row index, then selects that row
    ''' again and refreshes the links.
    ''' </summary>
    Private Sub llSetDefault_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llSetDefault.LinkClicked
        If Me.gdView.SelectedRows.Count > 0 Then
            Dim selRowIndex As Integer = Me.gdView.SelectedRows(0).Index
            Dim settings As LayoutEntry = DirectCast(Me.gdView.DataSource, SortableBindingList(Of LayoutEntry))(selRowIndex)

            _reportConfiguratorLayoutManager.SetDefaultLayout(settings.LayoutName)
            Me.gdView.Rows(selRowIndex).Selected = True
            UpdateLayoutLinks()
        End If
    End Sub

    ''' <summary>
    ''' Opens the grid layout manager for this data file as an MDI child. The double-click handler
    ''' also calls it, passing Nothing for the event args.
    ''' </summary>
    Private Sub llCustomDgViewManager_Click(ByVal sender As Object, ByVal e As EventArgs) Handles llCustomDgViewManager.Click
        FrameworkGui.Forms.frmTemplateMDIChild.ShowForm(Me._dataFile, GetType(FrameworkGui.Forms.frmGridLayoutManager), True, True)
    End Sub

    ''' <summary>
    ''' The data file whose reporting options the tree and the styles list edit directly.
    ''' </summary>
    Private _dataFile As TRANSYT.DataFileNS.DataFileTransyt


    ''' <summary>
    ''' The manager is assigned to a WithEvents field, so that assignment connects both
    ''' LayoutsChanged handlers. The views manager wraps the Netcon views so that clicks under the
    ''' Netcon views section can toggle their inclusion in reports.
    ''' </summary>
    Public Sub New(ByVal datafileTransyt As TRANSYT.DataFileNS.DataFileTransyt)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        Me._dataFile = datafileTransyt

        ' Add any initialization after the InitializeComponent() call.
        Localisation.Translator.TranslateFormAndComponents(Me, components)
        _reportConfiguratorLayoutManager = AppState.ReportConfiguratorLayoutManager

        _viewsManager = New Framework.Netcon.ViewsManager(Me._dataFile, Me._dataFile.TransytData.Netcon.Views)
    End Sub
    Private WithEvents _reportConfiguratorLayoutManager As ReportLayouts
    ''' <summary>
    ''' Starts as True so that events raised while the form builds do not mark the file dirty or
    ''' cascade checks. The Load handler sets it to False once loading finishes.
    ''' </summary>
    Private _isLoading As Boolean = True
    Private _viewsManager As Framework.Netcon.ViewsManager
    Private Shared ReadOnly _gridCellFont As New System.Drawing.Font("Tahoma", 8)
    Private Shared ReadOnly _gridHeaderFont As New System.Drawing.Font("Tahoma", 9, FontStyle.Bold)


    ''' <summary>
    ''' Draws three 16x16 checkbox images with the visual-style renderer: index 0 is unchecked, 1 is
    ''' checked and 2 is mixed. The tree shows these state images instead of its built-in
    ''' checkboxes, which Load turns off, so a group can show a mixed state.
    ''' </summary>
    Private Sub CreateStateImages()
        Dim icl As New ImageList

        For i As Integer = 0 To 2
            Dim checkImage As New Bitmap(16, 16)
            Dim tmpGrphs As Graphics = Graphics.FromImage(checkImage)
            Select Case i
                Case 0
                    CheckBoxRenderer.DrawCheckBox(tmpGrphs, New Point(0, 1), CheckBoxState.UncheckedNormal)
                Case 1
                    CheckBoxRenderer.DrawCheckBox(tmpGrphs, New Point(0, 1), CheckBoxState.CheckedNormal)
                Case 2
                    CheckBoxRenderer.DrawCheckBox(tmpGrphs, New Point(0, 1), CheckBoxState.MixedNormal)
            End Select
            tmpGrphs.Dispose()

            icl.Images.Add(checkImage)
        Next
        Me.tvReportSections.StateImageList = icl
    End Sub

    Private Sub BuildSectionsTree()
        ' The VISSIM traffic model gets a smaller tree with a fixed section order. Every other
        ' model gets the full reflection of ReportSections.
        Select Case _dataFile.TransytData.Network.NetworkOptions.TrafficOptions.TrafficModel.Value
            Case MetaEnumTrafficModel.VISSIM
                AddSimulationSections()
            Case Else
                AddAllSections()
        End Select
    End Sub

    Private Sub BuildStylesList()
       AddStyleItems(_dataFile.TransytData.Options.Reporting.ReportStyles)
    End Sub


    ''' <summary>
    ''' Index 0 is a translated prompt, and the layouts follow in the same AllLayouts order as the
    ''' grid. So combo index n matches grid row n - 1, which drpReportLayouts_SelectedIndexChanged
    ''' relies on.
    ''' </summary>
    Private Sub LoadLayoutsCombo()
        Dim combollist As New List(Of String)
        combollist.Add(Translate("Load configuration..."))
        combollist.InsertRange(1, _reportConfiguratorLayoutManager.AllLayouts)

        Me.drpReportLayouts.DataSource = combollist
    End Sub


    Private Sub AddAllSections()
        Me.tvReportSections.Nodes.Add(AddSectionNode(_dataFile.TransytData.Options.Reporting.ReportSections))
    End Sub

    ''' <summary>
    ''' Builds a root group named "AllSection" whose children come in this order: summary, the
    ''' Netcon subtree, VISSIM input, the signals subtree, and VISSIM output.
    ''' </summary>
    Private Sub AddSimulationSections()
        Dim reportSummaryNode = New ReportTreeNode("All Sections", "AllSection")
        reportSummaryNode.AddDataNode(reportSummaryNode.Nodes, _dataFile.TransytData.Options.Reporting.ReportSections.ReportSummary)
        AddSectionNode(_dataFile.TransytData.Options.Reporting.ReportSections.ReportNetCon, reportSummaryNode)

        reportSummaryNode.AddDataNode(reportSummaryNode.Nodes, _dataFile.TransytData.Options.Reporting.ReportVISSIMInput)
        AddSectionNode(_dataFile.TransytData.Options.Reporting.ReportSections.ReportSignals, reportSummaryNode)
        reportSummaryNode.AddDataNode(reportSummaryNode.Nodes, _dataFile.TransytData.Options.Reporting.ReportVISSIMOutput)

        Me.tvReportSections.Nodes.Add(reportSummaryNode)
    End Sub

    ''' <summary>
    ''' Every public property holding a BoolDataItem becomes one checkable style item. Properties of
    ''' any other type are skipped.
    ''' </summary>
    Private Sub AddStyleItems(ByVal datamodelStructure As IModelObject)
        Dim fieldsCollection = datamodelStructure.GetType.GetProperties
        For Each field In fieldsCollection
            If TypeOf field.GetValue(datamodelStructure, Nothing) Is BoolDataItem Then
                Me.lvStyles.Items.Add(New ReportStyleItem(DirectCast(field.GetValue(datamodelStructure, Nothing), BoolDataItem)))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Works recursively. With no parent it makes a detached root that the caller adds to the tree;
    ''' with a parent it adds a group child. Each BoolDataItem property becomes a leaf, and each
    ''' IModelObject property becomes a nested group.
    ''' </summary>
    Private Function AddSectionNode(ByVal datamodelStructure As IModelObject, Optional ByVal treeNode As ReportTreeNode = Nothing) As ReportTreeNode
        Dim tmpTreeNode As ReportTreeNode
        If treeNode Is Nothing Then
            tmpTreeNode = New ReportTreeNode(datamodelStructure.Schema.DisplayName, datamodelStructure.Schema.Name)
        Else
            tmpTreeNode = treeNode.AddChildNode(treeNode.Nodes, datamodelStructure.Schema.DisplayName, datamodelStructure.Schema.Name)
        End If

        Dim fieldsCollection = datamodelStructure.GetType.GetProperties
        For Each field In fieldsCollection
            If TypeOf field.GetValue(datamodelStructure, Nothing) Is BoolDataItem Then
                Dim ScenarioObject As BoolDataItem = DirectCast(field.GetValue(datamodelStructure, Nothing), BoolDataItem)
                Dim tmpNode2 = New ReportTreeNode(ScenarioObject)

                ' IncludeNonCollectionItems only applies together with its sibling Collections, so
                ' it is greyed when it starts unchecked.
                If field.Name = "IncludeNonCollectionItems" Then
                    If tmpNode2.Checked = False Then
                        tmpNode2.ForeColor = Color.Gray
                    End If
                End If

                ' The two hints are chosen by comparing references to specific data items, not by
                ' name.
                If ScenarioObject Is _dataFile.TransytData.Options.Reporting.ReportSections.ReportCustomGrids Then
                    tmpNode2.Text += Translate(" (double click to edit)")
                End If
                If ScenarioObject Is _dataFile.TransytData.Options.Reporting.ReportSections.ReportOutput.CFPGraphs Then
                    tmpNode2.Text += Translate(" (edit using Tools menu)")
                End If

                tmpTreeNode.Nodes.Add(tmpNode2)

            ElseIf TypeOf field.GetValue(datamodelStructure, Nothing) Is IModelObject Then
                Dim datamodelstructureborg = DirectCast(field.GetValue(datamodelStructure, Nothing), IModelObject)
                ' A child whose schema name equals this object's or its parent's is skipped, which
                ' keeps the recursion from walking back into an object it is already inside.
                If datamodelstructureborg.Schema.Name = datamodelStructure.Schema.Name Or datamodelstructureborg.Schema.Name = datamodelStructure.Parent.Schema.Name Then
                    Continue For
                Else
                    AddSectionNode(datamodelstructureborg, tmpTreeNode)
                End If
            End If
        Next


        Return tmpTreeNode
    End Function

    ''' <summary>
    ''' Joins Field fragments for every node below the root, but not the root itself, followed by
    ''' the style items, with no enclosing element. For example, a checked ReportSummary node gives
    ''' "&lt;Field&gt;&lt;Name&gt;ReportSummary&lt;/Name&gt;&lt;Value&gt;True&lt;/Value&gt;&lt;/Field&gt;".
    ''' </summary>
    Private Function GetCurrentSettingsXml() As StringBuilder
        Dim field = New StringBuilder()
        AppendSectionFields(tvReportSections.Nodes(0), field)
        field.Append(GetStyleFields)
        Return field
    End Function
    ''' <summary>
    ''' Walks the tree depth-first, writing each node before its children, and appends to the
    ''' builder it was given and returns.
    ''' </summary>
    Private Function AppendSectionFields(ByVal treeNode As TreeNode, ByVal field2 As StringBuilder) As StringBuilder
        For Each node As TreeNode In treeNode.Nodes
            If node.Parent.Name <> _dataFile.TransytData.Options.Reporting.ReportSections.ReportCustomGrids.Schema.Name Or node.Parent.Name <> _dataFile.TransytData.Options.Reporting.ReportSections.ReportNetCon.Schema.Name Then
                field2.Append("<Field><Name>" & node.Name & "</Name><Value>" & (CBool(node.Checked)) & "</Value></Field>")
                If node.Nodes.Count > 0 Then
                    field2 = AppendSectionFields(node, field2)
                End If
            End If

        Next
        Return field2
    End Function
    Private Function GetStyleFields() As StringBuilder
        Dim field2 = New StringBuilder()
        For Each Node2 As ListViewItem In Me.lvStyles.Items
            field2.Append("<Field><Name>" & Node2.Name & "</Name><Value>" & (CBool(Node2.Checked)) & "</Value></Field>")
        Next
        Return field2
    End Function

    ''' <summary>
    ''' Works recursively. When layoutName is not empty, it first sets each child from that layout
    ''' by node name through SetNodeChecked, which also updates the data item. It then sets the
    ''' state images bottom-up: a leaf counts only if checked, and a group counts by the state its
    ''' own recursion returns.
    ''' </summary>
    Private Function UpdateNodeStates(ByVal layoutName As String, ByVal parentNode As TreeNode) As NodeCheckState
        Dim count As Integer = 0, count2 As Integer = 0
        ' An exception for one child is swallowed and that child adds nothing to either count,
        ' which pulls the parent towards partial or unchecked.
        For Each childNode As TreeNode In parentNode.Nodes
            Try
                If layoutName <> "" Then
                    SetNodeChecked(childNode, _reportConfiguratorLayoutManager.ReadBooleanValue(layoutName, childNode.Name))
                End If


                If childNode.Nodes.Count = 0 Then
                    If childNode.Checked Then
                        childNode.StateImageIndex = 1
                        count += 1
                    Else
                        childNode.StateImageIndex = 0
                    End If
                Else
                    Select Case UpdateNodeStates(layoutName, childNode)
                        Case NodeCheckState.Unchecked
                            childNode.StateImageIndex = 0

                        Case NodeCheckState.PartiallyChecked
                            childNode.StateImageIndex = 2
                            count2 += 1

                        Case NodeCheckState.Checked
                            childNode.StateImageIndex = 1
                            count += 1

                    End Select
                End If

            Catch
            End Try
        Next

        ' For example, three children with two checked and one unchecked give count 2, which is
        ' not 3, so the parent is partial and gets image 2. A node with no children has 0 = 0 and
        ' is reported as Checked. Group Checked properties are not changed here; only the images
        ' are.
        If count = parentNode.Nodes.Count Then
            parentNode.StateImageIndex = 1
            Return NodeCheckState.Checked
        ElseIf (count2 > 0 Or count > 0) Then
            parentNode.StateImageIndex = 2
            Return NodeCheckState.PartiallyChecked
        Else
            parentNode.StateImageIndex = 0
            Return NodeCheckState.Unchecked
        End If
    End Function
    ''' <summary>
    ''' Setting Checked raises lvStyles_ItemChecked, which writes each value into the style's data
    ''' item. The caller holds _isLoading, so the file is not marked dirty.
    ''' </summary>
    Private Sub ApplyLayoutToStyles(ByVal layout As String, ByVal node As XmlNode)
        For Each Item As ListViewItem In lvStyles.Items
            Item.Checked = _reportConfiguratorLayoutManager.ReadBooleanValue(layout, Item.Name)
        Next
    End Sub
    ''' <summary>
    ''' Works depth-first, so nested groups are settled before the groups that contain them.
    ''' </summary>
    Private Sub SyncParentChecks(ByVal treeNode As TreeNode)
        For Each node As TreeNode In treeNode.Nodes
            If node.Nodes.Count > 0 Then
                SyncParentChecks(node)
            End If
            SyncNodeCheck(treeNode)
        Next
    End Sub
    ''' <summary>
    ''' Sets a group's Checked to its children's common value only when every child agrees with the
    ''' first; on the first mismatch the group is left unchanged. This matters because a click
    ''' toggles a group from its own Checked value.
    ''' </summary>
    Private Sub SyncNodeCheck(ByVal treeNode As TreeNode)
        For Each node As TreeNode In treeNode.Nodes
            If treeNode.FirstNode.Checked <> node.Checked Then Exit Sub
        Next
        treeNode.Checked = treeNode.FirstNode.Checked
    End Sub

    ''' <summary>
    ''' Shared, so the expanded state survives from one dialog instance to the next. It is Nothing
    ''' until Generate Report is first clicked.
    ''' </summary>
    Private Shared _expandedNodes As Dictionary(Of String, Boolean)

    ''' <summary>
    ''' Keyed by node Name, so the state can be matched onto a tree that is rebuilt on the next
    ''' opening.
    ''' </summary>
    Private Sub SaveExpandedState(ByVal treeNode As TreeNode)
        For Each node As TreeNode In treeNode.Nodes
            _expandedNodes.Add(node.Name, node.IsExpanded)
           
            If node.Nodes.Count > 0 Then
                SaveExpandedState(node)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Makes only the direct children of the given node bold, which are the top-level sections.
    ''' </summary>
    Private Sub SetTopLevelBold(ByVal treeNode As TreeNode)
        For Each node As TreeNode In treeNode.Nodes
            node.NodeFont = New Drawing.Font(Me.tvReportSections.Font.FontFamily.Name, Me.tvReportSections.Font.Size, FontStyle.Bold)
        Next

    End Sub
    ''' <summary>
    ''' Applies every layout flagged as default to the tree only; the style checks are left
    ''' unchanged.
    ''' </summary>
    Private Sub ApplyDefaultLayout()
        For Each layoutname In _reportConfiguratorLayoutManager.AllLayouts
            If _reportConfiguratorLayoutManager.IsLayoutDefault(layoutname) Then
                UpdateNodeStates(layoutname, tvReportSections.Nodes(0))
            End If
        Next

    End Sub

    Private Sub frmReportConfigurator_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            Me._isLoading = True

            ' The state images must exist before nodes get image indices.
            CreateStateImages()

            Me.tvReportSections.CheckBoxes = False
            BuildSectionsTree()

            SetTopLevelBold(Me.tvReportSections.Nodes(0))

            BuildStylesList()

            'initialise the height of the listview items
            Dim tmpImageList As New ImageList
            ' Images 1 pixel wide and 16 high force the style rows to a 16-pixel height without
            ' showing an icon.
            tmpImageList.ImageSize = New Size(1, 16)
            Me.lvStyles.SmallImageList = tmpImageList

            LoadLayoutsCombo()
            LoadLayoutsGrid()

            Me.tvReportSections.Nodes(0).Expand()
            ' The default layout is applied only to a file that has no file name and has not been
            ' modified, meaning a fresh file.
            If _dataFile.FileName.FileName Is Nothing Then
                If _dataFile.Dirty = False Then
                    ApplyDefaultLayout()
                End If
            End If
            If Not _expandedNodes Is Nothing Then
                RestoreExpandedState(Me.tvReportSections.Nodes(0))
            End If
            ' Group checks are aligned with their children before the images are refreshed. An
            ' empty layout name makes UpdateNodeStates recompute the images without reading any
            ' layout. Any exception in Load is swallowed, which leaves _isLoading True.
            SyncParentChecks(Me.tvReportSections.Nodes(0))
            UpdateNodeStates("", tvReportSections.Nodes(0))

            Me._isLoading = False

        Catch

        End Try
    End Sub

    Private Sub tvReportSections_NodeMouseDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tvReportSections.NodeMouseDoubleClick
        ' Only the custom grids node reacts to a double-click: it toggles the node, redraws the
        ' states and opens the grid layout manager.
        If Me.tvReportSections.SelectedNode IsNot Nothing AndAlso CType(Me.tvReportSections.SelectedNode, ReportTreeNode).datafileobject Is _dataFile.TransytData.Options.Reporting.ReportSections.ReportCustomGrids Then
            SetNodeChecked(Me.tvReportSections.SelectedNode, Not Me.tvReportSections.SelectedNode.Checked)
            UpdateNodeStates("", Me.tvReportSections.Nodes(0))
            llCustomDgViewManager_Click(Me, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Sets the node's check and writes it through to the wrapped data item if there is one.
    ''' IncludeNonCollectionItems follows its Collections sibling in colour, which requires exactly
    ''' one sibling with that name because Single is used. Outside loading, the new value cascades
    ''' to all descendants.
    ''' </summary>
    Private Sub SetNodeChecked(ByVal node As TreeNode, ByVal isChecked As Boolean)
        node.Checked = isChecked

        Dim localscenarioObject As ReportTreeNode = TryCast(node, ReportTreeNode)
        If localscenarioObject IsNot Nothing AndAlso localscenarioObject.datafileobject IsNot Nothing Then
            localscenarioObject.datafileobject.Value = isChecked
        End If

        If node.Name = "IncludeNonCollectionItems" Then
            If node.Parent.Nodes.Find("Collections", False).Single.Checked Then node.ForeColor = Color.Black Else node.ForeColor = Color.Gray
        End If

        If Not _isLoading Then
            For Each childNode As TreeNode In node.Nodes
                SetNodeChecked(childNode, isChecked)
            Next
        End If
    End Sub

    Private Sub tvReportSections_NodeMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvReportSections.NodeMouseClick
        Dim treeNodeBounds As Drawing.Rectangle = e.Node.Bounds
        ' Widens the hit area 16 pixels to the left so the state image counts as part of the node.
        ' For example, bounds X=40 and Width=60 become an area from X=24 to X=100.
        treeNodeBounds.X = treeNodeBounds.X - 16
        treeNodeBounds.Width = treeNodeBounds.Width + 16
        If treeNodeBounds.Contains(e.Location) Then
            SetNodeChecked(e.Node, Not e.Node.Checked)
            If Not _isLoading Then
                _dataFile.SetDirty()
            End If
            If Not e.Node.Parent Is Nothing Then
                ' Children of the custom grids and Netcon views sections stand for external grid
                ' layouts or views. Their names are passed to the matching manager to toggle
                ' inclusion, and the handler returns before the image refresh below.
                If e.Node.Parent.Name = _dataFile.TransytData.Options.Reporting.ReportSections.ReportCustomGrids.Schema.Name Then
                    AppManagers.GridLayoutManager.ToggleUseInReports(e.Node.Name)
                    Exit Sub
                ElseIf e.Node.Parent.Name = _dataFile.TransytData.Options.Reporting.ReportSections.ReportNetCon.ReportNetConViews.Schema.Name Then
                    _viewsManager.ToggleUseInReports(e.Node.Name)
                    Exit Sub
                ElseIf e.Node.Parent.Name = _dataFile.TransytData.Options.Reporting.ReportSections.ReportCollections.Schema.Name Then
                    ' Keeps IncludeNonCollectionItems off and grey whenever Collections is off,
                    ' whichever of the two was clicked.
                    If e.Node.Name = "Collections" Then
                        Dim localTreeNode As TreeNode = e.Node.Parent.Nodes.Find("IncludeNonCollectionItems", False).Single
                        If e.Node.Checked = False Then
                            SetNodeChecked(localTreeNode, False)
                            localTreeNode.ForeColor = Color.Gray
                        Else
                            localTreeNode.ForeColor = Color.Black
                        End If
                    End If
                    If e.Node.Name = "IncludeNonCollectionItems" Then
                        If e.Node.Parent.Nodes.Find("Collections", False).Single.Checked = False Then
                            SetNodeChecked(e.Node, False)
                            e.Node.ForeColor = Color.Gray
                        End If
                    End If
                End If
            End If
            UpdateNodeStates("", Me.tvReportSections.Nodes(0))
        End If

    End Sub

    ''' <summary>
    ''' Writes the item's check into its style data item straight away. Only changes made after
    ''' loading mark the file dirty.
    ''' </summary>
    Private Sub lvStyles_ItemChecked(ByVal sender As Object, ByVal e As ItemCheckedEventArgs) Handles lvStyles.ItemChecked
        If Not e.Item Is Nothing Then
            Dim tmpItem As ReportStyleItem = CType(e.Item, ReportStyleItem)
            tmpItem.DatafileObject.Value = CType(tmpItem, ReportStyleItem).Checked
            If Not _isLoading Then
                _dataFile.SetDirty()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Takes a fresh snapshot of the expanded state so the next dialog opens the same way. Setting
    ''' DialogResult closes the modal form with OK.
    ''' </summary>
    Private Sub btnGenerateReport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGenerateReport.Click
        _dataFile.ReportConfigurationInitialised = True

        _expandedNodes = New Dictionary(Of String, Boolean)
        SaveExpandedState(tvReportSections.Nodes(0))

        DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    ''' <summary>
    ''' Ignored while loading and when the prompt is selected. For example, combo index 3 is the
    ''' third layout and selects grid row 2. Holding _isLoading stops cascading and dirty-marking
    ''' while the layout is applied.
    ''' </summary>
    Private Sub drpReportLayouts_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles drpReportLayouts.SelectedIndexChanged
        If Me._isLoading = True Then Return
        If CStr(drpReportLayouts.SelectedItem) = Translate("Load configuration...") Then Return

        gdView.Rows(drpReportLayouts.SelectedIndex - 1).Selected = True

        ' load this particular layout
        _isLoading = True
        UpdateNodeStates(CStr(drpReportLayouts.SelectedItem), Me.tvReportSections.Nodes(0))
        ApplyLayoutToStyles(CStr(drpReportLayouts.SelectedItem), _reportConfiguratorLayoutManager.GetLayoutFields(CStr(drpReportLayouts.SelectedItem)))
        _isLoading = False

        lblLastLayout.Text = Translate("Last Layout: ") & CStr(drpReportLayouts.SelectedItem)
        ' Resetting to the prompt raises this handler again, but it returns at the prompt check.
        drpReportLayouts.SelectedItem = Translate("Load configuration...")

    End Sub

    Private Sub OnLayoutsChangedRefreshCombo() Handles _reportConfiguratorLayoutManager.LayoutsChanged
        LoadLayoutsCombo()
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        ' Check changes have already been written to the data items as they were made; this only
        ' sets the dialog result.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub RestoreExpandedState(ByVal treeNode As TreeNode)
        For Each node As TreeNode In treeNode.Nodes
            ' A node not found in the saved state is recorded as collapsed.
            If _expandedNodes.ContainsKey(node.Name) = False Then
                _expandedNodes.Add(node.Name, False)
            End If
            If _expandedNodes.Item(node.Name) Then
                node.Expand()
            End If
            If node.Nodes.Count > 0 Then
                RestoreExpandedState(node)
            End If
        Next

    End Sub


    Private Sub tabReportControl_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tabReportControl.SelectedIndexChanged
        ' On the layouts tab, Generate Report and Panel1 are hidden. Entering that tab clears the
        ' grid selection, which disables the links until a row is picked.
        btnGenerateReport.Visible = tabReportControl.SelectedTab IsNot tabLayouts

        Me.Panel1.Visible = tabReportControl.SelectedTab IsNot tabLayouts

        If tabReportControl.SelectedTab Is tabLayouts Then
            Me.gdView.ClearSelection()
            UpdateLayoutLinks()
        End If
    End Sub

    Private Sub gdView_DataBindingComplete(ByVal sender As Object, ByVal e As DataGridViewBindingCompleteEventArgs) Handles gdView.DataBindingComplete
        ' Binding recreates the grid rows, so the tint for external layouts is applied again after
        ' each binding.
        HighlightExternalLayouts()
    End Sub
End Class
End Namespace
