Imports Core
Imports SchemaModel
Imports App.Serialization

Namespace DataTypes
Public Class IntNode
    Implements IDataItem


    Private _parent As IModelObject
    Private _schema As SchemaElement = Nothing
    Private _value As Integer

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
            Return _schema
        End Get

    End Property

    Public Property Value() As Integer
        Get
            Return _value
        End Get
        Set(value As Integer)
            ' The event fires before the store, so handlers still see the old value in _value.
            ' ValueChange carries both the old and new values. Assigning an equal value raises
            ' nothing.
            If _value.Equals(value) = False Then
                RaiseEvent DataChangedEvent(Me, New ValueChange(Of Integer)(_value, value))
            End If
            _value = value
        End Set
    End Property

    ''' <summary>
    ''' Creates a new instance of this type.
    ''' </summary>
    Public Sub New(ByVal parentIn As IModelObject, ByVal schemaNameIn As String)

        _parent = parentIn
        ' Parent is read back from _parent, so the assignment above must come first.
        _schema = Parent.Schema.Children(schemaNameIn)

    End Sub

    ''' <summary>
    ''' Creates a new instance of this type.
    ''' </summary>
    Public Sub New(ByVal parentIn As IModelObject, ByVal schemaIn As SchemaElement)

        _parent = parentIn
        _schema = schemaIn

    End Sub

    ''' <summary>
    ''' Releases all the resources used by this instance.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        _parent = Nothing
    End Sub

    ' Simple clone techniques follow.

    ''' <summary>
    ''' Reads an XML node to initialise this object.
    ''' </summary>
    Public Sub LoadFromXml(ByVal node As System.Xml.XmlNode) Implements IDataItem.ReadXml
        ' Loading writes the field directly, so no DataChangedEvent is raised.
        _value = XmlHelpers.UtilXmlIO.ReadInteger(node)
    End Sub

    ''' <summary>
    ''' Writes this object to an archive string.
    ''' </summary>
    Public Function SaveToXml() As String Implements IDataItem.GetXmlText
        ' Zero is saved as empty text, unlike IntValueNode and InverseIntNode, which always write
        ' the number.
        If _value = 0 Then
            Return ""
        Else
            Return XmlHelpers.UtilXmlIO.WriteInteger(_value)
        End If
    End Function

    Public Sub CopyFrom(ByVal source As IHierarchyNode) Implements IDataItem.AddChild
        ' The source must be an IntNode or the cast throws. The field is copied directly, so no
        ' DataChangedEvent is raised.
        Dim other As IntNode = source
        _value = other._value
    End Sub
End Class
End Namespace
