Imports Core
Imports SchemaModel

Namespace DataTypes
''' <summary>
''' Subclasses choose where the text lives. Loading, saving, copying and Value all go through
''' ReadValue and WriteValue, so whatever the subclass does on write also applies on load.
''' </summary>
Public MustInherit Class StringNodeBase
    Implements IDataItem


    Private _parent As IModelObject
    Protected _schemaNode As SchemaElement = Nothing

    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IDataItem.DataChangedEvent

    ''' <summary>
    ''' Gets the parent of this type instance.
    ''' </summary>
    Public ReadOnly Property Parent() As IModelObject Implements IDataItem.Parent

        Get
            Return _parent
        End Get

    End Property

    ''' <summary>
    ''' Gets the schema of this type instance.
    ''' </summary>
    Public ReadOnly Property Schema() As SchemaElement Implements IDataItem.Schema

        Get
            Return _schemaNode
        End Get

    End Property

    ''' <summary>
    ''' Gets or sets the value of this type instance.
    ''' </summary>
    Public Property Value() As String

        Get
            Return ReadValue()
        End Get

        Set(ByVal value As String)
            WriteValue(value)
        End Set
    End Property

    Protected MustOverride Function ReadValue() As String
    Protected MustOverride Sub WriteValue(ByVal text As String)

    ''' <summary>
    ''' Creates a new instance of this type.
    ''' </summary>
    Public Sub New(ByVal parentIn As IModelObject, ByVal schemaNameIn As String)

        _parent = parentIn
        ' Parent is read back from _parent, so the assignment above must come first, and parentIn
        ' must not be Nothing.
        _schemaNode = Parent.Schema.Children(schemaNameIn)

    End Sub

    ''' <summary>
    ''' Creates a new instance of this type.
    ''' </summary>
    Public Sub New(ByVal parentIn As IModelObject, ByVal schemaIn As SchemaElement)

        _parent = parentIn
        _schemaNode = schemaIn

    End Sub

    ''' <summary>
    ''' Releases all the resources used by this instance.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        _parent = Nothing
    End Sub

    ' Basic clone techniques follow.

    ''' <summary>
    ''' Reads an XML node to initialise this object.
    ''' </summary>
    Public Sub LoadFromXml(ByVal node As System.Xml.XmlNode) Implements IDataItem.ReadXml

        ' The node's InnerText goes straight to WriteValue, the same path the Value setter uses.
        WriteValue(node.InnerText)

    End Sub

    ''' <summary>
    ''' Writes this object to an archive string.
    ''' </summary>
    Public Function SaveToXml() As String Implements IDataItem.GetXmlText

        ' The saved text is exactly what ReadValue returns.
        Return ReadValue()

    End Function

    Public Sub CopyFrom(ByVal source As IHierarchyNode) Implements IDataItem.AddChild

        Dim other As StringNodeBase = source
        ' The copy goes through Value rather than a field, so source and target may be different
        ' subclasses. The cast fails for anything that is not a StringNodeBase.
        Value = other.Value

    End Sub

End Class
End Namespace
