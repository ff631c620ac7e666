' Keeps an ordered list of selectable nodes, loaded by a subclass, and moves the data file's
' active item backward or forward through it with wrap-around. The current item is found through
' IsCurrent, and selecting one sets the active item from its validator's data item.
Imports DiagramNodes


Namespace Framework.Netcon.DiagramDataNS

    Public MustInherit Class DiagramObjectEditableTextCollection(Of T As SelectableNode)
        Implements IEditableTextCollection

        Private _items As New List(Of T)
        Protected _world As DiagramSheet

        Protected MustOverride Function LoadItems() As List(Of T)
        Public MustOverride Sub Initialize() Implements IEditableTextCollection.Initialize

        ''' <summary>
        ''' LoadItems runs inside the base constructor, before a subclass constructor body, so it
        ''' can rely only on _world.
        ''' </summary>
        Public Sub New(worldIn As DiagramSheet)
            _world = worldIn
            _items = LoadItems()
        End Sub

        Public ReadOnly Property Current As T
            Get
                Return _items.Where(Function(item) item.IsCurrent).FirstOrDefault()
            End Get
        End Property

        Public Sub SelectPrevious() Implements IEditableTextCollection.SelectPrevious
            ' With no current item, Current is Nothing and IndexOf gives -1, so nothing changes.
            ' The loop wraps below 0 to the last index and ends only when CanSelect accepts an
            ' item, so an override must accept at least one.
            Dim index As Integer = _items.IndexOf(Current)
            If index <> -1 Then
                Do
                    index -= 1
                    If index < 0 Then
                        index = _items.Count - 1
                    End If
                Loop While Not CanSelect(_items(index), True)
                SelectItem(_items(index))
            End If
        End Sub

        Public Sub SelectNext() Implements IEditableTextCollection.SelectNext
            Dim index As Integer = _items.IndexOf(Current)
            If index <> -1 Then
                Do
                    ' Mod wraps forward: with 3 items and current index 2, the next index is 0.
                    index = (index + 1) Mod _items.Count
                Loop While Not CanSelect(_items(index), True)
                SelectItem(_items(index))
            End If
        End Sub

        Public Overridable Sub SelectItem(node As DiagramNode) Implements IEditableTextCollection.SelectItem
            Dim item As T = DirectCast(node, T)
            _world.DiagramData.DataFile.SelectedItems.SetActiveItem(Me, item.InputValidator.DataItem)
        End Sub

        Public Overridable Function CanSelect(node As DiagramNode, forNavigation As Boolean) As Boolean Implements IEditableTextCollection.CanSelect
            Return TypeOf node Is T
        End Function

        Public Sub Refresh() Implements IEditableTextCollection.Refresh
            _items = LoadItems()
            For Each item As T In _items
                item.Rebuild()
            Next
        End Sub

    End Class

End Namespace
