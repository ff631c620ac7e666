' Hierarchy node that reads itself from an XML node and returns its XML as text.
Namespace Core

    Public Interface IXmlTextSerializable
        Inherits IHierarchyNode

        Overloads Sub ReadXml(ByVal element As System.Xml.XmlNode)
        Overloads Function GetXmlText() As String

    End Interface

End Namespace
