Imports Core
Imports SchemaModel
Imports App.Serialization

Namespace Framework.DataModel.Types

Public Class MetaVector
    Implements IDataItem


    Private _parent As IModelObject
    Private _schema As SchemaElement = Nothing
    Private _value As Framework.GenericClasses.Geometry.Vector3D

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

    ''' <summary>
    ''' Unlike the other fields, this setter raises no DataChangedEvent.
    ''' </summary>
    Public Property Value() As Framework.GenericClasses.Geometry.Vector3D
        Get
            Return _value
        End Get
        Set(value As Framework.GenericClasses.Geometry.Vector3D)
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

    ''' <summary>
    ''' Reads an XML node to initialise this object.
    ''' </summary>
    Public Sub LoadFromXml(ByVal node As System.Xml.XmlNode) Implements IDataItem.ReadXml
        ' Coordinates are archived as integers in ten-thousandths, so a saved 12345 loads as
        ' 1.2345.
        Const scale As Double = 10000.0

        ' A missing point element makes the child lookups below throw. Saving leaves out zero
        ' coordinates, so x, y or z may be absent, and ReadInteger is then handed Nothing.
        Dim pointNode As Xml.XmlNode = node.SelectSingleNode("point")
        Dim x As Double = XmlHelpers.UtilXmlIO.ReadInteger(pointNode.SelectSingleNode("x")) / scale
        Dim y As Double = XmlHelpers.UtilXmlIO.ReadInteger(pointNode.SelectSingleNode("y")) / scale
        Dim z As Double = XmlHelpers.UtilXmlIO.ReadInteger(pointNode.SelectSingleNode("z")) / scale

        _value = New Framework.GenericClasses.Geometry.Vector3D(x, y, z)

    End Sub

    ''' <summary>
    ''' Writes this object to an archive string.
    ''' </summary>
    Public Function SaveToXml() As String Implements IDataItem.GetXmlText
        Const scale As Double = 10000.0
        ' A point at the origin is saved as an empty element with no coordinate children.
        If _value.x = 0.0 AndAlso _value.y = 0.0 AndAlso _value.z = 0.0 Then Return "<point/>"
        ' CInt rounds half to even, so 1.23456 is saved as 12346 and any precision beyond four
        ' decimals is lost. A coordinate above about 214748.36 overflows Int32 and throws. Only an
        ' exact 0.0 is left out, so 0.00001 still writes an x of 0.
        Return String.Format("<point>{0}{1}{2}</point>",
                             If(_value.x = 0.0, "", String.Format("<x>{0}</x>", XmlHelpers.UtilXmlIO.WriteInteger(CInt(_value.x * scale)))),
                             If(_value.y = 0.0, "", String.Format("<y>{0}</y>", XmlHelpers.UtilXmlIO.WriteInteger(CInt(_value.y * scale)))),
                             If(_value.z = 0.0, "", String.Format("<z>{0}</z>", XmlHelpers.UtilXmlIO.WriteInteger(CInt(_value.z * scale))))
                             )
    End Function

    ''' <summary>
    ''' The source must be a MetaVector or the cast throws. No DataChangedEvent is raised.
    ''' </summary>
    Public Sub CopyFrom(ByVal source As IHierarchyNode) Implements IDataItem.AddChild
        Dim other As MetaVector = source
        _value = other.Value
        _value = New Framework.GenericClasses.Geometry.Vector3D(other._value)
    End Sub

End Class

End Namespace
