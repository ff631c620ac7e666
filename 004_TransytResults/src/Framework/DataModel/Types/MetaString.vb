Option Explicit On
Option Strict On

Imports Core
Imports SchemaModel

Namespace Framework.DataModel.Types

    ''' <summary>The Base Metadata Type called String </summary>
    ''' <remarks>This can use the standard import export code within the collections which supports sub types of
    ''' this is one as well. Each of the subsequent overriden functionality controls the validation processing of this type</remarks>
    Public Class MetaString : Implements IDataItem
        'We want the members of this class to be explicitly cast to the strong type 

#Region "Declarations"
        ''' <summary>The DataChanged Event attached by the Display Layer</summary>
        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IDataItem.DataChangedEvent
        Private _parent As IModelObject

        ''' <summary>The parent node of this Data Model element</summary>
        Public ReadOnly Property Parent() As IModelObject Implements IDataItem.Parent
            Get
                Return _parent
            End Get
        End Property

        Private _schema As SchemaElement = Nothing

        ''' <summary>The Schema object which describes this Data Model Element</summary>
        Public ReadOnly Property Schema() As SchemaElement Implements IDataItem.Schema
            Get
                Return _schema
            End Get
        End Property

        Private _value As String

        ''' <summary>The Value stored within this Metadata Item</summary>
        ''' <returns>The String value stored at this location</returns>
        Public Overridable Property Value() As String
            Get
                Return _value
            End Get
            Set(ByVal value As String)
                'Set the Value and potentially send a DataChanged Event to the Interface Screens
                If _value <> value Then

                    ' The test above uses VB string comparison, in which Nothing equals an empty
                    ' string, so a change between those two raises no event. The event fires
                    ' before _value is updated.
                    RaiseEvent DataChangedEvent(Me, New ValueChange(Of String)(_value, value))

                End If

                _value = value
            End Set
        End Property


#End Region

#Region "Constructor"

        ''' <summary>Here is a Standard Constructor Call</summary>
        ''' <param name="parentIn">The Parent Object of the above should be within the same dataset</param>
        ''' <param name="schemaNameIn">This is a string of the child name of the above element i.e. the name of the class</param>
        Public Sub New(ByVal parentIn As IModelObject, ByVal schemaNameIn As String)
            _parent = parentIn
            ' The parent must already have its Schema, and schemaNameIn must name one of its
            ' children.
            _schema = _parent.Schema.Children(schemaNameIn)
        End Sub
        ''' <summary>Here is a Standard Constructor Call</summary>
        ''' <param name="parentIn">The Parent Object of the above should be within the same dataset</param>
        ''' <param name="schemaIn">This must be the schema for the collection</param>
        Public Sub New(ByVal parentIn As IModelObject, ByVal schemaIn As SchemaElement)
            _parent = parentIn
            _schema = schemaIn
        End Sub

#End Region


#Region "Dispose"
        ''' <summary>Disposes of This Data Model Branch Element deleting it from the Data Model</summary>
        Public Sub Dispose() Implements IDataItem.Dispose
            _parent = Nothing
        End Sub

#End Region

#Region "Data Cycle Functions"

        ''' <summary>Loads Data from the child of the XmlNode named by the Schema</summary>
        ''' <param name="node">The XmlNode which has been extracted before calling this function.</param>
        Public Sub LoadFromChildNode(ByVal node As System.Xml.XmlNode)
            ' SelectSingleNode returns Nothing when there is no child with the schema name, and
            ' InnerText then throws NullReferenceException.
            Me._value = node.SelectSingleNode(_schema.Name).InnerText
        End Sub

        ''' <summary>Saves Data to the child of the XmlNode named by the Schema</summary>
        ''' <param name="node">The XmlNode to be written to</param>
        Public Sub SaveToChildNode(ByVal node As System.Xml.XmlNode)
            ' The child element must already exist or this throws. Text set through InnerText is
            ' escaped by the DOM when written.
            node.SelectSingleNode(_schema.Name).InnerText = Me._value
        End Sub

        ''' <summary>Loads Data from the XmlNode</summary>
        ''' <param name="node">The XmlNode which has been extracted before calling this function.</param>
        Public Sub ReadXml(ByVal node As System.Xml.XmlNode) Implements IDataItem.ReadXml
            ' Reads the whole node's text, unlike LoadFromChildNode, which reads a named child. No
            ' change event is raised.
            _value = node.InnerText

        End Sub

        ''' <summary>Gives the value as it should be saved</summary>
        ''' <returns>The String Representation of the Xml Data which should be saved</returns>
        Public Function GetXmlText() As String Implements IDataItem.GetXmlText
            ' Replaces <, >, &, " and ' with entities so the text can sit inside XML. Example: a<b
            ' becomes a&lt;b.
            Return System.Security.SecurityElement.Escape(_value)

        End Function

        ''' <summary>A Function to copy the data from another equivalent object to this object.</summary>
        ''' <param name="source">The source object. This must be of the same Type as this object</param>
        Public Sub CopyFrom(ByVal source As IHierarchyNode) Implements IDataItem.AddChild
            Dim dcv As MetaString = DirectCast(source, MetaString)
            ' Direct field copy, so no event is raised and MetaUniqueID does not re-key. Throws
            ' unless source is a MetaString.
            _value = dcv._value

        End Sub

#End Region

    End Class

End Namespace
