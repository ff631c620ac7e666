' Lists the data file's assignment matrices in a tree, with child groups for each matrix's
' locations and paths, and keeps the tree and the file's active selection in step both ways.
' FillTree rebuilds the whole tree and the _nodes lookup on construction and on every refresh. A
' user's selection of a node makes its model object the active data node. SelectNode goes the
' other way: it finds the nearest shown ancestor of an item and selects that item's node.
Imports Core
Imports Framework.DataFileNS
Imports TRANSYT.DataFileNS

Namespace TRANSYT_GUI.Forms.AssignmentTool
''' <summary>
''' Flow assignment over the wide-area matrices: the file's assignment matrices with their
''' locations and paths. Choosing one makes it the active item, so the data editor shows it.
''' </summary>
Friend Class frmAssignmentTool
    Inherits FrameworkGui.Forms.frmTemplateMDIChild

    Private WithEvents tvMatrices As TreeView
    ''' <summary>
    ''' Maps each matrix, location and path to its tree node. The "Locations" and "Paths" group
    ''' nodes have no entry. It is cleared and refilled together with the tree, so it never holds
    ''' nodes from an earlier fill.
    ''' </summary>
    Private ReadOnly _nodes As New Dictionary(Of IModelObject, TreeNode)

    Public Sub New(ByVal dataFileIn As DataFile)
        MyBase.New(dataFileIn)
        Me.Size = New Size(360, 480)
        SetTitle(Localisation.Translator.Translate("Flow Assignment (Wide-Area Matrices)"))
        tvMatrices = New TreeView With {.Dock = DockStyle.Fill, .HideSelection = False}
        Me.Controls.Add(tvMatrices)
        FillTree()
    End Sub

    Protected Overrides Sub OnRefresh(ByVal shouldActivate As Boolean, ByVal sender As Object)
        MyBase.OnRefresh(shouldActivate, sender)
        FillTree()
    End Sub

    Private Function AddNode(ByVal nodes As TreeNodeCollection, ByVal item As IModelObject, ByVal text As String) As TreeNode
        Dim node As TreeNode = nodes.Add(text)
        node.Tag = item
        ' Indexer assignment, so a repeated item overwrites its earlier entry instead of throwing.
        _nodes(item) = node
        Return node
    End Function

    Private Sub FillTree()
        tvMatrices.BeginUpdate()
        tvMatrices.Nodes.Clear()
        _nodes.Clear()
        For Each matrix As TRANSYTDataModel.TRANSYTData.AssignmentMatrix In DirectCast(dataFile, DataFileTransyt).TransytData.Network.AssignmentMatrices.AssignmentMatrixs
            Dim matrixNode As TreeNode = AddNode(tvMatrices.Nodes, matrix, String.Format(Localisation.Translator.Translate("Matrix {0} {1}"), matrix.UniqueID.Value, matrix.Name.Value))
            Dim locationsNode As TreeNode = matrixNode.Nodes.Add(Localisation.Translator.Translate("Locations"))
            For Each location As TRANSYTDataModel.TRANSYTData.AssignmentMatrixLocationsLocation In matrix.Locations.Locations
                AddNode(locationsNode.Nodes, location, String.Format(Localisation.Translator.Translate("Location {0} {1}"), location.UniqueID.Value, location.Name.Value))
            Next
            Dim pathsNode As TreeNode = matrixNode.Nodes.Add(Localisation.Translator.Translate("Paths"))
            For Each path As TRANSYTDataModel.TRANSYTData.AssignmentMatrixPathsPath In matrix.Paths.Paths
                AddNode(pathsNode.Nodes, path, String.Format(Localisation.Translator.Translate("Path {0}: {1} to {2}"), path.UniqueID.Value, path.FromLocation.Value, path.ToLocation.Value))
            Next
        Next
        tvMatrices.EndUpdate()
    End Sub

    ''' <summary>
    ''' Shows the matrix, location or path holding dataItem; specificDataInterface, a field of it,
    ''' becomes the active field.
    ''' </summary>
    Public Sub SelectNode(ByVal dataItem As IModelObject, Optional ByVal specificDataInterface As IXmlTextSerializable = Nothing)
        Dim item As IModelObject = dataItem
        ' Climbs Parent links until an item with a node is found, so a field inside a path
        ' resolves to that path's node. If no ancestor is in the tree, item ends as Nothing and
        ' the tree selection is left unchanged.
        While item IsNot Nothing AndAlso Not _nodes.ContainsKey(item)
            item = item.Parent
        End While
        If item IsNot Nothing Then
            tvMatrices.SelectedNode = _nodes(item)
            _nodes(item).EnsureVisible()
        End If
        ' Runs even when no tree node was found for dataItem.
        If TypeOf specificDataInterface Is IDataItem Then dataFile.SelectedItems.SetActiveDataField(Me, DirectCast(specificDataInterface, IDataItem))
    End Sub

    Private Sub tvMatrices_AfterSelect(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles tvMatrices.AfterSelect
        ' Action is Unknown when the selection is set in code, as SelectNode does, so only user
        ' clicks or keys push a new active node and SelectNode does not feed back into the file's
        ' selection. Group nodes have no Tag and are ignored.
        If TypeOf e.Node.Tag Is IModelObject AndAlso e.Action <> TreeViewAction.Unknown Then
            dataFile.SelectedItems.SetActiveDataNode(Me, DirectCast(e.Node.Tag, IModelObject))
        End If
    End Sub

End Class
End Namespace
