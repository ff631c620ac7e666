Namespace Core

    ''' <summary>
    ''' A value held as an XML attribute of its owner: serialised as XML text and disposed with its
    ''' owner.
    ''' </summary>
    Public Interface IAttributeValue
        Inherits IXmlTextSerializable
        Inherits IDisposable

    End Interface

End Namespace
