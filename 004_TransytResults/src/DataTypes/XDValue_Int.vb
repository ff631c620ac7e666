Option Explicit On
Option Strict On

Imports Core
Imports SchemaModel

Namespace DataTypes

    ''' <summary>This DataType subclasses the base type and adds validation for cross dataset values</summary>
    Public Class ResultIntField : Inherits IntValueField

        ''' <summary>The Value stored within this Metadata Item</summary>
        ''' <returns>The integer value stored at this location</returns>
        Public Overrides Property Value As Integer
            Get
                Return MyBase.Value
            End Get
            Set(ByVal value As Integer)

                ' The base setter stores the value first, so the re-key below sees the new value.
                ' The collection is looked up by the parent's schema name under the grandparent,
                ' and the result must implement IInterface3Processor or DirectCast throws. The
                ' re-key runs on every set, even when the value is unchanged.
                MyBase.Value = value

                'The kind of validation that should be appear here would be when the change to one setting would impinge on the validity of the 
                'same setting in a different dataset (the most common is the number of a certain type of object) , a call for a Global Revalidate
                'would be called here.
                Call DirectCast(Utilities.DataModelUtilities.UtilDataModelExploring.GetCollectionByName(Parent.Parent, Parent.Schema.Name), IInterface3Processor).RefreshIndex(Parent)

            End Set
        End Property

#Region "Constructor"
        Public Sub New(ByVal parentIn As IModelObject, ByVal schemaNameIn As String)
            MyBase.New(parentIn, schemaNameIn)
        End Sub
        ''' <summary>Here is a Standard Constructor Call</summary>
        ''' <param name="parentIn">The Parent Object of the above should be within the same dataset</param>
        ''' <param name="schemaIn">This must be the schema for the collection</param>
        Public Sub New(ByVal parentIn As IModelObject, ByVal schemaIn As SchemaElement)
            ' schemaIn is used as given and is not looked up under the parent.
            MyBase.New(parentIn, schemaIn)
        End Sub
#End Region

    End Class

    ''' <summary>The Base Metadata Type called Integer </summary>
    ''' <remarks>This can use the standard import export code within the collections which supports sub types of
    ''' this is one as well. Each of the subsequent overriden functionality controls the validation processing of this type</remarks>
    Public Class IntValueField : Implements IAttributeValue
        'We want the members of this class to be explicitly cast to the strong type 

#Region "Declarations"
        ''' <summary>The DataChanged Event attached by the Display Layer</summary>
        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IAttributeValue.DataChangedEvent
        Private _parent As IModelObject

        ''' <summary>The parent node of this Data Model element</summary>
        Public ReadOnly Property Parent() As IModelObject Implements IAttributeValue.Parent
            Get
                Return _parent
            End Get
        End Property

        Private _schema As SchemaElement = Nothing

        ''' <summary>The Schema object which describes this Data Model Element</summary>
        Public ReadOnly Property Schema() As SchemaElement Implements IAttributeValue.Schema
            Get
                Return _schema
            End Get
        End Property

        Private _value As Integer

        ''' <summary>The Value stored within this Metadata Item</summary>
        ''' <returns>The integer value stored at this location</returns>
        Public Overridable Property Value() As Integer
            Get
                Return _value
            End Get
            Set(ByVal value As Integer)
                'Set the Value and potentially send a DataChanged Event to the Interface Screens
                If Not _value.Equals(value) Then

                    ' The event is raised before _value is updated, so handlers reading Value
                    ' still see the old number; the ValueChange carries both values. Setting an
                    ' equal value raises no event.
                    RaiseEvent DataChangedEvent(Me, New ValueChange(Of Integer)(_value, value))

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
            _schema = Parent.Schema.Children(schemaNameIn)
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
        Public Sub Dispose() Implements IAttributeValue.Dispose
            ' Only the parent link is cleared. Handlers attached to DataChangedEvent stay
            ' attached.
            _parent = Nothing
        End Sub

#End Region
        ''' <summary>Loads Data from the XmlNode</summary>
        ''' <param name="node">The XmlNode which has been extracted before calling this function.</param>
        Public Sub LoadFromXml(ByVal node As System.Xml.XmlNode) Implements IAttributeValue.ReadXml
            ' Loading writes the field directly, so no change event is raised and subclasses do
            ' not re-key.
            _value = App.Serialization.XmlHelpers.UtilXmlIO.ReadInteger(node)
        End Sub

        ''' <summary>Gives the value as it should be saved</summary>
        ''' <returns>The String Representation of the Xml Data which should be saved</returns>
        Public Function ToXmlValue() As String Implements IAttributeValue.GetXmlText
            Return App.Serialization.XmlHelpers.UtilXmlIO.WriteInteger(_value)
        End Function


        ''' <summary>A Function to copy the data from another equivalent object to this object.</summary>
        ''' <param name="source">The source object. This must be of the same Type as this object</param>
        Public Sub CopyFrom(ByVal source As IHierarchyNode) Implements IAttributeValue.AddChild
            Dim dcv As IntValueField = DirectCast(source, IntValueField)
            ' Copies the field directly, so no event is raised and the subclass re-key is skipped.
            ' Throws InvalidCastException unless source is an IntValueField.
            _value = dcv._value
        End Sub

    End Class

    ''' <summary>This DataType subclasses the base type and adds validation for cross dataset values</summary>
    Public Class ReportedIntField : Inherits IntValueField

        ''' <summary>The Value stored within this Metadata Item</summary>
        ''' <returns>The integer value stored at this location</returns>
        Public Overrides Property Value As Integer
            Get
                Return MyBase.Value
            End Get
            Set(ByVal value As Integer)

                ' Same order as the result field: store the value, then ask the collection holding
                ' the parent to re-key it. This also runs when the value is unchanged.
                MyBase.Value = value

                'The kind of validation that should be appear here would be when the change to one setting would impinge on the validity of the 
                'same setting in a different dataset (the most common is the number of a certain type of object) , a call for a Global Revalidate
                'would be called here.
                Call DirectCast(Utilities.DataModelUtilities.UtilDataModelExploring.GetCollectionByName(Parent.Parent, Parent.Schema.Name), IInterface3Processor).RefreshIndex(Parent)

            End Set
        End Property

#Region "Constructor"
        Public Sub New(ByVal parentIn As IModelObject, ByVal schemaNameIn As String)
            MyBase.New(parentIn, schemaNameIn)
        End Sub
        ''' <summary>Here is a Standard Constructor Call</summary>
        ''' <param name="parentIn">The Parent Object of the above should be within the same dataset</param>
        ''' <param name="schemaIn">This must be the schema for the collection</param>
        Public Sub New(ByVal parentIn As IModelObject, ByVal schemaIn As SchemaElement)
            MyBase.New(parentIn, schemaIn)
        End Sub
#End Region

    End Class

End Namespace
