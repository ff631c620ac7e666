' Gives interaction handlers a base in which every IDragDropHandler member, along with Activate
' and Deactivate, does nothing and can be overridden, so a derived handler overrides only the
' input events it reacts to. Derived classes also supply the NetconData they work on.
Imports ArrowStyling

Namespace DiagramRendering
Public MustInherit Class InteractionBase
    Implements IDragDropHandler

    ''' <summary>
    ''' Derived classes return the data object their handlers act on; nothing in this base reads it.
    ''' </summary>
    Protected MustOverride ReadOnly Property NetconData As NetconDataBase

    Protected Sub New()

    End Sub

    Public Overridable Sub Dispose() Implements IDragDropHandler.Dispose

    End Sub

    ''' <summary>
    ''' Activate and Deactivate only forward to the protected OnActivated and OnDeactivated hooks,
    ''' so a subclass can react to the change through a hook while callers keep using the public
    ''' pair.
    ''' </summary>
    Public Overridable Sub Activate()
        Me.OnActivated()
    End Sub

    Public Overridable Sub Deactivate()
        Me.OnDeactivated()
    End Sub

    Protected Overridable Sub OnActivated()
    End Sub

    Protected Overridable Sub OnDeactivated()
    End Sub

    Public Overridable Sub OnDataDrop(dataObject As IDataObject, previousInput As PickInput, currentInput As PickInput) Implements IDragDropHandler.OnDataDrop
    End Sub

    Public Overridable Sub OnDragLeave(previousInput As PickInput, currentInput As PickInput) Implements IDragDropHandler.OnDragLeave
    End Sub

    Public Overridable Sub OnDragEnd(previousInput As PickInput, currentInput As PickInput) Implements IDragDropHandler.OnDragEnd
    End Sub

    Public Overridable Sub OnDragStart(previousInput As PickInput, currentInput As PickInput) Implements IDragDropHandler.OnDragStart
    End Sub

    Public Overridable Sub OnMove(previousInput As PickInput, currentInput As PickInput) Implements IDragDropHandler.OnMove
    End Sub

    Public Overridable Sub OnDrop(previousInput As PickInput, currentInput As PickInput) Implements IDragDropHandler.OnDrop
    End Sub

    Public Overridable Sub OnDragOver(previousInput As PickInput, currentInput As PickInput) Implements IDragDropHandler.OnDragOver
    End Sub

    Public Overridable Sub OnPreviewKeyDown(e As PreviewKeyDownEventArgs) Implements IDragDropHandler.OnPreviewKeyDown
    End Sub

    Public Overridable Sub OnKeyDown(e As KeyEventArgs) Implements IDragDropHandler.OnKeyDown
    End Sub
End Class
End Namespace
