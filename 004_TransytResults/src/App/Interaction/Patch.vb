' Two immutable holders that pair a MetaString holding an XPath with a BoolDataItem show flag.
' DisplayXPathBinding adds the display text and two schema elements, the display root and the
' overall root. Every field is ReadOnly, so a binding is fixed once its constructor has run, and
' the constructors only assign what they are given.
Namespace App.Interaction
    Friend Class XPathBinding
        Public ReadOnly XPathStorage As Framework.DataModel.Types.MetaString
        Public ReadOnly XPathShow As Global.DataTypes.BoolDataItem


        Public Sub New(ByVal xPathStorageIn As Framework.DataModel.Types.MetaString, ByVal xPathShowIn As Global.DataTypes.BoolDataItem)
            XPathStorage = xPathStorageIn
            XPathShow = xPathShowIn
        End Sub

    End Class

    Friend Class DisplayXPathBinding
        Inherits XPathBinding

        Public ReadOnly DisplayText As String
        Public ReadOnly DisplayRootSchema As Global.SchemaModel.SchemaElement
        Public ReadOnly RootSchema As Global.SchemaModel.SchemaElement


        Public Sub New(ByVal displayTextIn As String, ByVal displayRootSchemaIn As Global.SchemaModel.SchemaElement, ByVal rootSchemaIn As Global.SchemaModel.SchemaElement, ByVal xPathStorageIn As Framework.DataModel.Types.MetaString, ByVal xPathShowIn As Global.DataTypes.BoolDataItem)
            MyBase.New(xPathStorageIn, xPathShowIn)
            DisplayText = displayTextIn
            DisplayRootSchema = displayRootSchemaIn
            RootSchema = rootSchemaIn
        End Sub

    End Class
End Namespace
