Imports TRANSYTDataModel.TRANSYTData
Imports App.RouteCreation
Imports App.Utilities
Imports ItemEditors
Imports Framework.DataModel.Types
Imports TransytResults

Namespace TRANSYT.Utilities

Partial Public Class AutomaticNamer

    ''' <summary>
    ''' The network's items gathered for naming, with their proposed names. Nodes and controller
    ''' streams are always gathered, since other items are named after them; arms with their
    ''' traffic streams and links only when asked for. With the Manual scope only the file's
    ''' selected items are included.
    ''' </summary>
    Public Function CreateRenamingList() As SortableBindingList(Of RenamingItem)
        Dim network As TRANSYTDataModel.TRANSYTData.Network = transytFile.TransytData.Network
        Dim selectedOnly As Boolean = options.Scope = RenamingScope.Manual
        Dim selected As New HashSet(Of Core.IModelObject)(transytFile.SelectedItems.ActiveDataItems.Select(Function(element) element.DataNode))
        Dim itemsByRegion As New Dictionary(Of RenamingItemType, List(Of RenamingItem))

        itemsByRegion.Add(RenamingItemType.Node, network.TrafficNodes.TrafficNodes.Select(Function(node) New RenamingItem(node, node.Netcon, selectedOnly, selected, RenamingItemType.Node, node.UniqueID.Value)).ToList())
        itemsByRegion.Add(RenamingItemType.Controller, network.ControllerStreams.ControllerStreams.Select(Function(controller) New RenamingItem(controller, controller.Netcon, selectedOnly, selected, RenamingItemType.Controller, controller.UniqueID.Value)).ToList())
        If options.IncludeArmIds Then
            itemsByRegion.Add(RenamingItemType.Arm, network.Arms.Arms.Select(Function(arm) New RenamingItem(arm, DirectCast(arm.Netcon, IMovementSettings).Bends.Bend, selectedOnly, selected, RenamingItemType.Arm, CType(arm, Core.IUniquelyIdentified).UniqueID.Value)).ToList())
            Dim streams As New List(Of RenamingItem)
            For Each arm As Arm In network.Arms.Arms
                For Each stream As TrafficStream In arm.TrafficStreams.TrafficStreams
                    streams.Add(New RenamingItem(stream, DirectCast(arm.Netcon, IMovementSettings).Bends.Bend, selectedOnly, selected, RenamingItemType.TrafficStream, CType(stream, Core.IUniquelyIdentified).UniqueID.Value))
                Next
            Next
            itemsByRegion.Add(RenamingItemType.TrafficStream, streams)
        End If
        If options.IncludeLinkIds Then
            itemsByRegion.Add(RenamingItemType.Link, network.Links.Links.Select(Function(link) New RenamingItem(link, DirectCast(link.Netcon, IMovementSettings).Bends.Bend, selectedOnly, selected, RenamingItemType.Link, link.UniqueID.Value)).ToList())
        End If
        If options.ParentForNaming = RenamingItemType.RoadUserClass AndAlso itemsByRegion.ContainsKey(RenamingItemType.TrafficStream) Then
            itemsByRegion.Add(RenamingItemType.RoadUserClass, itemsByRegion(RenamingItemType.TrafficStream))
        End If

        Return BuildRenamingList(itemsByRegion)
    End Function

    ''' <summary>
    ''' Gives each included item its proposed name, through the item's ID editor so that every
    ''' reference to the old ID in the network follows. Items with no proposed name, or one equal to
    ''' their name, are left alone.
    ''' </summary>
    Public Sub ApplyNames(ByVal items As IEnumerable(Of RenamingItem))
        For Each item As RenamingItem In items
            If Not item.IsIncluded OrElse String.IsNullOrEmpty(item.ProposedName) Then Continue For
            Dim itemId As MetaUniqueID = DirectCast(item.Item, Core.IUniquelyIdentified).UniqueID
            If itemId.Value = item.ProposedName Then Continue For
            DataItemEditorFactory.Create(transytFile, itemId).ParseAndSet(item.ProposedName, True, True, False, DataItemEditor.ChangeLogMode.Automatic, False)
        Next
    End Sub

End Class

End Namespace
