' Wraps a toolstrip menu item with a filter entry and relays the item's Click as its own click
' event. Handlers receive this wrapper, so they can read the entry's section, mode flag and filter
' directly. Call Dispose before dropping the wrapper, or the menu item keeps referencing it.
Namespace App.GridLayouts
    Friend Class FilterMenuItem

        '   Represents one top level dropdown menu item

        Public Delegate Sub ItemClickHandler(item As FilterMenuItem)

        Public Event click As ItemClickHandler

        Private _menuItem As ToolStripMenuItem

        Private _filterEntry As App.Base.FilterProviderBase.FilterEntry

        Public ReadOnly Property MenuItem As ToolStripMenuItem
            Get
                Return _menuItem
            End Get
        End Property

        Public ReadOnly Property section As String
            Get
                Return _filterEntry.Section
            End Get
        End Property

        Public ReadOnly Property HasMode As Boolean
            Get
                Return _filterEntry.HasMode
            End Get
        End Property

        Public ReadOnly Property Filter As DataGridFiltering.FilterDefinition
            Get
                Return _filterEntry.Filter
            End Get
        End Property

        Sub New(itemIn As ToolStripMenuItem, filterItem As App.Base.FilterProviderBase.FilterEntry)

            _menuItem = itemIn
            _filterEntry = filterItem

            AddHandler _menuItem.Click, AddressOf MenuItem_Click

        End Sub

        Public Sub MenuItem_Click(sender As Object, e As EventArgs)
            ' Passes Me rather than sender, so listeners get the filter entry instead of the bare
            ' menu item.
            RaiseEvent click(Me)
        End Sub

        Public Sub Dispose()
            ' Undoes the constructor's subscription.
            RemoveHandler _menuItem.Click, AddressOf MenuItem_Click
        End Sub

    End Class 'End Class FilterMenuItem

End Namespace 'End Namespace App.GridLayouts
