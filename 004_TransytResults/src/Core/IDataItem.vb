Namespace Core

    ''' <summary>
    ''' A data field of the model: serialised as XML text and disposed with its owner.
    ''' </summary>
    Public Interface IDataItem
        Inherits IXmlTextSerializable
        Inherits IDisposable

    End Interface

End Namespace
