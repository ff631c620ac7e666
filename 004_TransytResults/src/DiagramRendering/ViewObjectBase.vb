Namespace DiagramRendering
''' <summary>
''' Base of the view objects that draw in layers. In the flat pass the item draws its flat content
''' (when HasDisplayList2D) and then its flat overlay; in the lit 3D pass it draws its 3D content
''' (when HasDisplayList3D) and then its 3D overlay. Overlays are drawn every frame, so they carry
''' what changes from frame to frame: selection outlines, animated arrows, labels.
''' </summary>
Public MustInherit Class ViewObjectBase
    Inherits DiagramElement

    Protected Sub New(ByVal netconDataIn As NetconDataBase, ByVal diagramObjectIn As DiagramNodes.DiagramNode)
        MyBase.New(netconDataIn, diagramObjectIn)
    End Sub

    ''' <summary>
    ''' Whether the item has flat content to draw.
    ''' </summary>
    Protected MustOverride ReadOnly Property HasDisplayList2D As Boolean

    ''' <summary>
    ''' Whether the item has 3D content to draw.
    ''' </summary>
    Protected MustOverride ReadOnly Property HasDisplayList3D As Boolean

    Protected NotOverridable Overrides Sub Draw()
        If HasDisplayList2D Then
            DrawDisplayList2D()
        End If
        DrawOverlay()
    End Sub

    Protected NotOverridable Overrides Sub Update()
        If HasDisplayList3D Then
            DrawDisplayList3D()
        End If
        DrawOverlay3D()
    End Sub

    Protected Overridable Sub DrawDisplayList2D()
    End Sub

    Protected Overridable Sub DrawOverlay()
    End Sub

    Protected Overridable Sub DrawDisplayList3D()
    End Sub

    Protected Overridable Sub DrawOverlay3D()
    End Sub

End Class
End Namespace
