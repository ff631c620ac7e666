' Change arguments that also report the node that was added.
Namespace Core

    Friend Interface IItemAddedNotifier
        Inherits IDataChangeArgs

        ReadOnly Property ItemAdded() As IHierarchyNode

    End Interface

End Namespace
