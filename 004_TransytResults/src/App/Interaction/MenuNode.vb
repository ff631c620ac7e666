' Pairs a display label and a list of schema elements with the storage and show settings handed to
' the XPathBinding base constructor.
Namespace App.Interaction
Friend Class MenuNode
    Inherits XPathBinding

    Public ReadOnly DisplayText As String

    Public ReadOnly Items As System.Collections.Generic.List(Of SchemaModel.SchemaElement)

    Public Sub New(displayTextIn As String, itemsIn As System.Collections.Generic.List(Of SchemaModel.SchemaElement), xPathStorageIn As Framework.DataModel.Types.MetaString, xPathShowIn As DataTypes.BoolDataItem)
        MyBase.New(xPathStorageIn, xPathShowIn)
        DisplayText = displayTextIn
        ' Keeps the caller's list reference itself, so later changes to that list are visible
        ' through Items.
        Items = itemsIn
    End Sub

End Class
End Namespace
