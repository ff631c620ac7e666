' Exposes the connectable objects at the upstream and downstream ends of a connection.
Namespace Core

    Public Interface IConnectable

        ReadOnly Property Upstream() As Framework.DataModel.IisConnectableObject
        ReadOnly Property Downstream() As Framework.DataModel.IisConnectableObject

    End Interface

End Namespace
