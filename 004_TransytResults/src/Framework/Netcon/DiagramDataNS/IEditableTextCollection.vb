Imports DiagramNodes


Namespace Framework.Netcon.DiagramDataNS

    ''' <summary>
    ''' Keyboard navigation over the editable text items of a diagram: step back and forward,
    ''' select one node, and reload the items.
    ''' </summary>
    Public Interface IEditableTextCollection

        Sub Initialize()
        Sub SelectPrevious()
        Sub SelectNext()
        Sub SelectItem(node As DiagramNode)
        Function CanSelect(node As DiagramNode, forNavigation As Boolean) As Boolean
        Sub Refresh()

    End Interface

End Namespace
