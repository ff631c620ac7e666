' A connectable model object exposes a string ID plus two read-only sequences, one of downstream
' and one of upstream connectables, so callers can walk connections in either direction.
Namespace Framework.DataModel
  Public Interface IisConnectableObject

    ReadOnly Property ID As String

    ReadOnly Property Downstreams As System.Collections.Generic.IEnumerable(Of Core.IConnectable)
    ReadOnly Property Upstreams As System.Collections.Generic.IEnumerable(Of Core.IConnectable)

  End Interface
End Namespace
