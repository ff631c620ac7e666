Namespace ArrowStyling
    ''' <summary>
    ''' An item held in the view's octree: it can be hit by a pick ray, shows a cursor while hovered
    ''' and can be selected and deselected.
    ''' </summary>
    Public Interface IPickable
        ''' <summary>
        ''' Distance along the ray to the nearest hit; zero or less is no hit.
        ''' </summary>
        Function GetRayDistance(ByVal ray As App.Graphics.Ray) As Double
        ReadOnly Property MouseCursor As Cursor
        Sub SelectElement(ByVal hitSelected As Boolean)
        Sub DeselectElement()
    End Interface
End Namespace
