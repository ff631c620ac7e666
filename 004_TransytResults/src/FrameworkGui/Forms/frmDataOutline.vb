' The tree starts with one node for the file's root data object and grows lazily. CreateNode gives
' a node a single untagged placeholder child when its object has children, and BeforeExpand swaps
' that placeholder for real nodes the first time the branch opens. Every real node keeps its model
' object in Tag, which the selection and double-click handlers read, while a Tag of Nothing marks
' the placeholder. Moving the selection up or down walks the visible nodes, and each move reaches
' the file's selection through AfterSelect.
Imports Framework.DataFileNS
Imports App.Base
Imports App.Common
Imports Core
Imports Utilities

Namespace FrameworkGui.Forms
''' <summary>
''' The data file as a tree, filled as branches are opened. The item picked becomes the file's
''' selection; a double click opens it in the default editor. Items the outline provider puts at
''' the top level are shown in bold.
''' </summary>
Partial Public Class frmDataOutline
    Inherits FrameworkGui.Forms.frmTemplateMDIChild

    Public Enum OutlineLevel
        None
        TopLevel
    End Enum

    ''' <summary>
    ''' While SetActiveDataNode runs, this flag makes any AfterSelect raised in the meantime return
    ''' at once instead of re-entering.
    ''' </summary>
    Private _selecting As Boolean = False

    Public Sub New(ByVal dataFileIn As DataFile)
        MyBase.New(dataFileIn)
        InitializeComponent()
        Localisation.Translator.TranslateFormAndComponents(Me, Nothing)
        tvMain.Nodes.Add(CreateNode(dataFile.Data))
        ' Expanding the root here raises BeforeExpand, which fills in the first level of children.
        tvMain.Nodes(0).Expand()
    End Sub

    Private Sub InitializeComponent()
        Me.tvMain = New System.Windows.Forms.TreeView()
        Me.SuspendLayout()
        Me.tvMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvMain.HideSelection = False
        Me.tvMain.Name = "tvMain"
        Me.ClientSize = New System.Drawing.Size(280, 480)
        Me.Controls.Add(Me.tvMain)
        Me.Name = "frmDataOutline"
        Me.Text = "Data Outline"
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents tvMain As System.Windows.Forms.TreeView

    Private Function CreateNode(ByVal item As IModelObject) As System.Windows.Forms.TreeNode
        Dim text As String = item.Schema.DisplayName
        If TypeOf item Is IUniquelyIdentified Then
            ' A uniquely identified item gets its ID appended, so display name "Link" with ID 12
            ' shows as "Link 12".
            text &= " " & CType(item, IUniquelyIdentified).UniqueID.Value
        End If
        Dim node As New System.Windows.Forms.TreeNode(text)
        node.Tag = item
        If UtilityRegistry.UtilDataOutline.GetOutlineLevel(dataFile, item) = OutlineLevel.TopLevel Then
            node.NodeFont = New System.Drawing.Font(tvMain.Font, System.Drawing.FontStyle.Bold)
        End If
        ' A placeholder child lets the branch be opened; its real children are made then.
        If DataModelUtilities.UtilDataModelExploring.GetChildObjects(item).Count > 0 Then
            node.Nodes.Add(New System.Windows.Forms.TreeNode())
        End If
        Return node
    End Function

    Private Sub OnBeforeExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles tvMain.BeforeExpand
        ' A lone child with no Tag can only be the placeholder. Once it has been replaced, the
        ' branch holds tagged nodes, so later expansions change nothing.
        If e.Node.Nodes.Count = 1 AndAlso e.Node.Nodes(0).Tag Is Nothing Then
            e.Node.Nodes.Clear()
            For Each child As IModelObject In DataModelUtilities.UtilDataModelExploring.GetChildObjects(CType(e.Node.Tag, IModelObject))
                e.Node.Nodes.Add(CreateNode(child))
            Next
        End If
    End Sub

    Private Sub OnAfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvMain.AfterSelect
        ' A node whose Tag is Nothing has no model object to select.
        If _selecting OrElse e.Node.Tag Is Nothing Then Return
        _selecting = True
        Try
            dataFile.SelectedItems.SetActiveDataNode(Me, CType(e.Node.Tag, IModelObject))
        Finally
            _selecting = False
        End Try
    End Sub

    Private Sub OnNodeDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvMain.NodeMouseDoubleClick
        If e.Node.Tag Is Nothing Then Return
        UtilityRegistry.UtilFormDisplayer.OpenItem(dataFile, AppHost.SettingsFramework.DefaultEditor, CType(e.Node.Tag, IModelObject), Nothing)
    End Sub

    Public ReadOnly Property CanMoveUpDown As Boolean
        Get
            ' Any selected node can move, even one with nothing above or below it; the move
            ' methods then leave the selection where it is.
            Return tvMain.SelectedNode IsNot Nothing
        End Get
    End Property

    Public Sub SelectMoveDown()
        If tvMain.SelectedNode IsNot Nothing AndAlso tvMain.SelectedNode.NextVisibleNode IsNot Nothing Then
            ' Setting SelectedNode raises AfterSelect, so stepping down also changes the file's
            ' active data node.
            tvMain.SelectedNode = tvMain.SelectedNode.NextVisibleNode
        End If
    End Sub

    Public Sub SelectMoveUp()
        If tvMain.SelectedNode IsNot Nothing AndAlso tvMain.SelectedNode.PrevVisibleNode IsNot Nothing Then
            tvMain.SelectedNode = tvMain.SelectedNode.PrevVisibleNode
        End If
    End Sub

    Public Overrides ReadOnly Property CanSyncDataOutline As Boolean
        Get
            Return False
        End Get
    End Property

End Class
End Namespace
