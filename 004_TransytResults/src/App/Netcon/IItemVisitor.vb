' Declares a visitor that receives diagram elements one at a time through Visit.
Namespace App.Netcon
    Friend Interface IItemVisitor
        Sub Visit(ByVal element As DiagramRendering.DiagramElement)
    End Interface
End Namespace
