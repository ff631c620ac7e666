' Change arguments that also report the node that was removed.
Namespace Core

    Friend Interface IItemRemovedNotifier
        Inherits IDataChangeArgs

        ReadOnly Property ItemRemoved() As IHierarchyNode

    End Interface

End Namespace
