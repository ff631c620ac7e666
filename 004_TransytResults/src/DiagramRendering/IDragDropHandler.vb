' Disposable handler for pointer and keyboard input on the diagram: each drag, drop, leave, move
' and drag-over call receives both the current pick input and the previous one, so an implementer
' can compare the two without keeping its own history.
Namespace DiagramRendering
    Friend Interface IDragDropHandler
        Inherits IDisposable
        Sub OnDragStart(ByVal current As ArrowStyling.PickInput, ByVal previous As ArrowStyling.PickInput)
        Sub OnDrop(ByVal current As ArrowStyling.PickInput, ByVal previous As ArrowStyling.PickInput)
        Sub OnDragLeave(ByVal current As ArrowStyling.PickInput, ByVal previous As ArrowStyling.PickInput)
        Sub OnDragEnd(ByVal current As ArrowStyling.PickInput, ByVal previous As ArrowStyling.PickInput)
        Sub OnMove(ByVal current As ArrowStyling.PickInput, ByVal previous As ArrowStyling.PickInput)
        Sub OnDragOver(ByVal current As ArrowStyling.PickInput, ByVal previous As ArrowStyling.PickInput)
        ''' <summary>
        ''' OnDataDrop also carries the dropped IDataObject; the two key handlers take Windows Forms
        ''' key event arguments instead of pick inputs.
        ''' </summary>
        Sub OnDataDrop(ByVal data As IDataObject, ByVal current As ArrowStyling.PickInput, ByVal previous As ArrowStyling.PickInput)
        Sub OnPreviewKeyDown(ByVal e As PreviewKeyDownEventArgs)
        Sub OnKeyDown(ByVal e As KeyEventArgs)
    End Interface
End Namespace
