' The base model object: disposable, part of the hierarchy, able to report whether it is disposed,
' merge with another object and write itself as XML or text.
Option Explicit On

Namespace Core

    Public Interface IModelObject
        Inherits IDisposable
        Inherits IHierarchyNode

        ReadOnly Property IsDisposed() As Boolean

        Overloads Function Merge(ByVal connectTo As IModelObject) As IModelObject

        ' XML I/O
        Sub WriteXml(ByVal element As System.Xml.XmlNode)
        Sub WriteText(ByVal oStreamWriter As System.IO.StreamWriter)

    End Interface

End Namespace
