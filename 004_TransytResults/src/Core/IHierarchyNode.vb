' A node in the model tree with a parent, a schema element, a way to add a child, and a change
' event.
Namespace Core

    Public Interface IHierarchyNode

        ''' <summary>
        ''' Handlers receive the node that changed and an IDataChangeArgs describing the change.
        ''' </summary>
        Event DataChangedEvent As DataChangedHandler

        ReadOnly Property Parent() As IModelObject
        ReadOnly Property Schema() As SchemaModel.SchemaElement

        Overloads Sub AddChild(parent As IHierarchyNode)

        Delegate Sub DataChangedHandler(ByVal item As IHierarchyNode, ByVal eventArgs As IDataChangeArgs)

    End Interface

End Namespace
