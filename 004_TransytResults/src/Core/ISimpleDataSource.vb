' Serializable source whose data maps an integer key to string-to-string dictionaries.
Namespace Core

    Public Interface ISimpleDataSource
        Inherits IXmlTextSerializable

        ReadOnly Property dataSimple As Generic.Dictionary(Of Integer, Generic.Dictionary(Of String, String))

    End Interface

End Namespace
