' Declares an empty Friend class with no fields, properties or methods.
Namespace Graphing
Friend Class GraphRendererBar

End Class
End Namespace
